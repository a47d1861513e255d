' Stand-in for AutoCAD's .NET API, namespace DatabaseServices: the drawing database, held in memory and
' read from / written to the stand-in's text drawing files (see README). Not Autodesk's code: only the
' members that ZalnoVel and the other stand-ins call.
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Enum DwgVersion
        AC1027 = 29
    End Enum

    Public Enum DuplicateRecordCloning
        Ignore = 1
        Replace = 2
    End Enum

    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    ''' <summary>A database and a handle; the object behind it is looked up in that database.</summary>
    Public Structure ObjectId
        Friend ReadOnly Db As Database
        Friend ReadOnly Handle As Long
        Public Shared ReadOnly Null As ObjectId

        Friend Sub New(db As Database, handle As Long)
            Me.Db = db
            Me.Handle = handle
        End Sub

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Db Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Db IsNot Nothing AndAlso Db.Objects.ContainsKey(Handle)
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return IsValid AndAlso Obj.IsErased
            End Get
        End Property

        ''' <summary>Erased itself, or owned by something erased (an entity of an erased block).</summary>
        Public ReadOnly Property IsEffectivelyErased As Boolean
            Get
                Return IsErased OrElse (IsValid AndAlso Obj.OwnerId.IsEffectivelyErased)
            End Get
        End Property

        Friend ReadOnly Property Obj As DBObject
            Get
                Return Db.Objects(Handle)
            End Get
        End Property

        Public Function Open(mode As OpenMode) As DBObject
            Return New Transaction().GetObject(Me, mode)
        End Function

        Public Overrides Function Equals(other As Object) As Boolean
            Return TypeOf other Is ObjectId AndAlso CType(other, ObjectId).Db Is Db AndAlso CType(other, ObjectId).Handle = Handle
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Handle.GetHashCode()
        End Function

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a.Equals(b)
        End Operator
    End Structure

    Public Class ObjectIdCollection
        Inherits System.Collections.ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class DBObjectCollection
        Inherits System.Collections.ObjectModel.Collection(Of DBObject)
    End Class

    Public Structure IdPair
        Public ReadOnly Property Key As ObjectId
        Public ReadOnly Property Value As ObjectId

        Friend Sub New(key As ObjectId, value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub
    End Structure

    Public Class IdMapping
        Friend ReadOnly Pairs As New Dictionary(Of ObjectId, ObjectId)

        Public Function Lookup(key As ObjectId) As IdPair
            Return New IdPair(key, Pairs(key))
        End Function
    End Class

    Public Structure Extents3d
        Public Property MinPoint As Point3d
        Public Property MaxPoint As Point3d

        Friend Sub New(points As IEnumerable(Of Point3d))
            If Not points.Any() Then Throw New InvalidOperationException("eNullExtents")
            MinPoint = New Point3d(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Min(Function(p) p.Z))
            MaxPoint = New Point3d(points.Max(Function(p) p.X), points.Max(Function(p) p.Y), points.Max(Function(p) p.Z))
        End Sub

        ''' <summary>Moves both corners (Matrix3d is a translation here).</summary>
        Public Sub TransformBy(transform As Matrix3d)
            MinPoint = MinPoint.TransformBy(transform)
            MaxPoint = MaxPoint.TransformBy(transform)
        End Sub
    End Structure

    ''' <summary>Transactions open objects in place: there is no undo, so Commit and Dispose do nothing.</summary>
    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction()
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable

        ''' <summary>
        ''' This stub ignores mode and forceOpenOnLockedLayer and returns the live object, which can
        ''' then be changed even when opened ForRead or on a locked layer. AutoCAD throws
        ''' eNotOpenForWrite on such changes, and eOnLockedLayer unless forceOpenOnLockedLayer is
        ''' set.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False, Optional forceOpenOnLockedLayer As Boolean = False) As DBObject
            If Not id.IsValid Then Throw New ArgumentException("eInvalidObjectId")
            If id.IsErased AndAlso Not openErased Then Throw New InvalidOperationException("eWasErased")
            Return id.Obj
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub

        Public Sub Commit()
        End Sub

        ''' <summary>
        ''' Disposing without Commit keeps every change in this stub, whereas AutoCAD aborts an
        ''' uncommitted transaction on Dispose and undoes its changes.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public MustInherit Class DBObject
        Inherits Drawable

        Friend Db As Database
        Friend Handle As Long
        Friend OwnerId As ObjectId
        Friend Erased As Boolean

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Db Is Nothing, ObjectId.Null, New ObjectId(Db, Handle))
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Erased
            End Get
        End Property

        Public Overridable ReadOnly Property IsAProxy As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Sub [Erase]()
            Erased = True
        End Sub

        ''' <summary>newObject takes this object's id and place; this object leaves the database.</summary>
        Public Sub HandOverTo(newObject As DBObject, keepXData As Boolean, keepExtDict As Boolean)
            ' keepXData and keepExtDict are ignored in this stub, which has no xdata or extension
            ' dictionaries; in AutoCAD they decide whether those move to newObject.
            newObject.Db = Db
            newObject.Handle = Handle
            newObject.OwnerId = OwnerId
            Db.Objects(Handle) = newObject
            Db = Nothing
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject
        Public Property Name As String = ""
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Friend Linetype As String = "Continuous"
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Public Property LineWeight As LineWeight = LineWeight.ByLineWeightDefault
        Private Frozen As Boolean
        Public Property IsLocked As Boolean
        Public Property IsOff As Boolean
        Public Property IsPlottable As Boolean = True

        Public Property LinetypeObjectId As ObjectId
            Get
                Return Db.Table(Db.LinetypeTableId).Find(Linetype)
            End Get
            Set(value As ObjectId)
                Linetype = CType(value.Obj, LinetypeTableRecord).Name
            End Set
        End Property

        ''' <summary>The current layer cannot be frozen.</summary>
        Public Property IsFrozen As Boolean
            Get
                Return Frozen
            End Get
            Set(value As Boolean)
                If value AndAlso Db IsNot Nothing AndAlso Db.Clayer = ObjectId Then Throw New InvalidOperationException("eInvalidLayer")
                Frozen = value
            End Set
        End Property

        Friend Sub CopyFrom(other As LayerTableRecord)
            Linetype = other.Linetype
            Color = other.Color
            LineWeight = other.LineWeight
            IsFrozen = other.IsFrozen
            IsLocked = other.IsLocked
            IsOff = other.IsOff
            IsPlottable = other.IsPlottable
        End Sub
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)

        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Friend ReadOnly Ids As New List(Of ObjectId)
        Friend IsXref As Boolean
        Public Property PathName As String = ""

        Public ReadOnly Property IsFromExternalReference As Boolean
            Get
                Return IsXref
            End Get
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                ' Any name starting with * counts as a layout here, so anonymous blocks count too;
                ' in AutoCAD only layout blocks such as model and paper space do, and anonymous
                ' blocks report IsAnonymous instead.
                Return Name.StartsWith("*")
            End Get
        End Property

        Public Function AppendEntity(ent As Entity) As ObjectId
            ' This stub appends even an entity that is already in a database, whereas AutoCAD
            ' throws eAlreadyInDb.
            Dim id As ObjectId = Db.Add(ent)
            ent.OwnerId = ObjectId
            Ids.Add(id)
            Return id
        End Function

        ''' <summary>Erases every entity, proxies too (used by unloading and resolving xrefs).</summary>
        Friend Sub Clear()
            For Each id As ObjectId In Me
                id.Obj.Erased = True
            Next
            Ids.Clear()
        End Sub

        ''' <summary>A snapshot of the ids that are not erased.</summary>
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Ids.Where(Function(i) Not i.IsErased).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)

        Friend ReadOnly Ids As New List(Of ObjectId)

        ''' <summary>
        ''' This stub does not check names, so a record with an existing name is still added and
        ''' Find returns the first match; AutoCAD throws eDuplicateRecordName instead.
        ''' </summary>
        Public Function Add(record As SymbolTableRecord) As ObjectId
            Dim id As ObjectId = Db.Add(record)
            record.OwnerId = ObjectId
            Ids.Add(id)
            Return id
        End Function

        Public Function Has(name As String) As Boolean
            Return Not Find(name).IsNull
        End Function

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim id As ObjectId = Find(name)
                If id.IsNull Then Throw New KeyNotFoundException("eKeyNotFound: " & name)
                Return id
            End Get
        End Property

        ''' <summary>Names ignore case, as in AutoCAD. ObjectId.Null where there is none.</summary>
        Friend Function Find(name As String) As ObjectId
            Return Me.FirstOrDefault(Function(i) String.Equals(CType(i.Obj, SymbolTableRecord).Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Ids.Where(Function(i) Not i.IsErased).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public MustInherit Class Entity
        Inherits DBObject

        ''' <summary>The defining points: two for a line, the position for the others.</summary>
        Friend Pts As Point3d() = {New Point3d(0, 0, 0)}
        Public Property Color As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        Public Property LineWeight As LineWeight = LineWeight.ByLayer

        ''' <summary>
        ''' Layer and Linetype accept any name in this stub, even one missing from the tables, in
        ''' which case LayerId or LinetypeId returns ObjectId.Null; AutoCAD throws eKeyNotFound for
        ''' a name that is not defined.
        ''' </summary>
        Public Property Layer As String = "0"
        Public Property Linetype As String = "ByLayer"

        Public Property LayerId As ObjectId
            Get
                Return Db.Table(Db.LayerTableId).Find(Layer)
            End Get
            Set(value As ObjectId)
                Layer = CType(value.Obj, LayerTableRecord).Name
            End Set
        End Property

        Public Property LinetypeId As ObjectId
            Get
                Return Db.Table(Db.LinetypeTableId).Find(Linetype)
            End Get
            Set(value As ObjectId)
                Linetype = CType(value.Obj, LinetypeTableRecord).Name
            End Set
        End Property

        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                Return New Extents3d(Pts)
            End Get
        End Property

        Public Sub TransformBy(transform As Matrix3d)
            Pts = Pts.Select(Function(p) p.TransformBy(transform)).ToArray()
        End Sub

        Friend Overrides Sub DrawSelf(cd As CommonDraw)
            cd.Drawn.Add(ObjectId)
        End Sub

        ''' <summary>The record keyword of the drawing file.</summary>
        Friend MustOverride ReadOnly Property Kind As String

        Friend Overridable Function ToRecord() As String
            Return String.Join(vbTab, {Kind, Layer, Color.ColorIndex.ToString(), Linetype, CInt(LineWeight).ToString()}.Concat(Pts.Select(Function(p) p.ToString())))
        End Function

        ''' <summary>Builds an entity from the TAB-separated fields of one record, or Nothing.</summary>
        Friend Shared Function FromRecord(f As String()) As Entity
            Dim ent As Entity
            Select Case f(0)
                Case "LINE" : ent = New Line()
                Case "POINT" : ent = New DBPoint()
                Case "INSERT" : ent = New BlockReference(Point3d.Parse(f(5)), f(6))
                Case "PROXY" : ent = New ProxyEntity() With {.EraseAllowed = f(6) = "E"}
                Case Else : Return Nothing
            End Select
            ent.Layer = f(1)
            ent.Color = Color.FromColorIndex(ColorMethod.ByAci, Short.Parse(f(2), CultureInfo.InvariantCulture))
            ent.Linetype = f(3)
            ent.LineWeight = CType(Integer.Parse(f(4), CultureInfo.InvariantCulture), LineWeight)
            ent.Pts = f.Skip(5).Take(ent.Pts.Length).Select(AddressOf Point3d.Parse).ToArray()
            Return ent
        End Function

        Friend Function CloneEntity() As Entity
            Dim copy As Entity = CType(MemberwiseClone(), Entity)
            copy.Db = Nothing
            copy.Pts = CType(Pts.Clone(), Point3d())
            Return copy
        End Function
    End Class

    Public Class Line
        Inherits Entity

        Public Sub New()
            Pts = {New Point3d(0, 0, 0), New Point3d(0, 0, 0)}
        End Sub

        Friend Overrides ReadOnly Property Kind As String = "LINE"
    End Class

    Public Class DBPoint
        Inherits Entity

        Friend Overrides ReadOnly Property Kind As String = "POINT"
    End Class

    Public Class ProxyEntity
        Inherits Entity

        Friend EraseAllowed As Boolean

        Friend Overrides ReadOnly Property Kind As String = "PROXY"

        Public Overrides ReadOnly Property IsAProxy As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Sub [Erase]()
            If Not EraseAllowed Then Throw New InvalidOperationException("eNotAllowedForThisProxy")
            MyBase.Erase()
        End Sub

        Friend Overrides Function ToRecord() As String
            Return MyBase.ToRecord() & vbTab & If(EraseAllowed, "E", "-")
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity

        Friend BlockName As String

        ''' <summary>
        ''' The block is given by name here, whereas AutoCAD's constructor takes the block table
        ''' record's ObjectId. The name is resolved only when BlockTableRecord is read, which gives
        ''' ObjectId.Null for a missing block.
        ''' </summary>
        Public Sub New(position As Point3d, blockName As String)
            Pts = {position}
            Me.BlockName = blockName
        End Sub

        Friend Overrides ReadOnly Property Kind As String = "INSERT"

        Public ReadOnly Property Name As String
            Get
                Return BlockName
            End Get
        End Property

        Public ReadOnly Property Position As Point3d
            Get
                Return Pts(0)
            End Get
        End Property

        Public ReadOnly Property BlockTableRecord As ObjectId
            Get
                Return Db.Table(Db.BlockTableId).Find(BlockName)
            End Get
        End Property

        ''' <summary>Translation only: the block's origin goes to Position.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return New Matrix3d(Position.X, Position.Y, Position.Z)
            End Get
        End Property

        ''' <summary>The block's entities, or none where the block is missing.</summary>
        Friend ReadOnly Property Content As IEnumerable(Of Entity)
            Get
                Dim id As ObjectId = BlockTableRecord
                If id.IsNull Then Return {}
                Return CType(id.Obj, BlockTableRecord).Select(Function(i) CType(i.Obj, Entity))
            End Get
        End Property

        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim points As New List(Of Point3d)
                For Each ent As Entity In Content
                    Dim ext As Extents3d = ent.GeometricExtents
                    points.Add(ext.MinPoint.TransformBy(BlockTransform))
                    points.Add(ext.MaxPoint.TransformBy(BlockTransform))
                Next
                Return New Extents3d(points)
            End Get
        End Property

        Friend Overrides Sub DrawSelf(cd As CommonDraw)
            MyBase.DrawSelf(cd)
            For Each ent As Entity In Content
                Runtime.Overrule.DrawThrough(ent, cd)
            Next
        End Sub

        Friend Overrides Function ToRecord() As String
            Return MyBase.ToRecord() & vbTab & BlockName
        End Function
    End Class

    Public Class Database
        Implements IDisposable

        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Private NextHandle As Long = 1
        Private ClayerName As String = "0"
        Public ReadOnly Property LayerTableId As ObjectId
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property LinetypeTableId As ObjectId
        Public ReadOnly Property TransactionManager As New TransactionManager()
        Public Property Filename As String = ""

        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            LayerTableId = Add(New LayerTable())
            BlockTableId = Add(New BlockTable())
            LinetypeTableId = Add(New LinetypeTable())
            If buildDefaultDrawing Then AddDefaults()
        End Sub

        Friend Function Add(obj As DBObject) As ObjectId
            obj.Db = Me
            obj.Handle = NextHandle
            NextHandle += 1
            Objects(obj.Handle) = obj
            Return obj.ObjectId
        End Function

        ''' <summary>Layer 0, model and paper space, and the linetypes ByLayer, ByBlock and Continuous.</summary>
        Private Sub AddDefaults()
            GetRecord(Of LayerTableRecord)(LayerTableId, "0")
            GetRecord(Of BlockTableRecord)(BlockTableId, BlockTableRecord.ModelSpace)
            GetRecord(Of BlockTableRecord)(BlockTableId, "*Paper_Space")
            For Each name As String In {"ByLayer", "ByBlock", "Continuous"}
                GetRecord(Of LinetypeTableRecord)(LinetypeTableId, name)
            Next
        End Sub

        Friend Function Table(id As ObjectId) As SymbolTable
            Return CType(id.Obj, SymbolTable)
        End Function

        ''' <summary>The record of that name, added to the table where it is missing.</summary>
        Friend Function GetRecord(Of T As {SymbolTableRecord, New})(tableId As ObjectId, name As String) As T
            Dim id As ObjectId = Table(tableId).Find(name)
            If Not id.IsNull Then Return CType(id.Obj, T)
            Dim record As New T With {.Name = name}
            Table(tableId).Add(record)
            Return record
        End Function

        Friend Function Records(Of T As DBObject)(tableId As ObjectId) As IEnumerable(Of T)
            Return Table(tableId).Select(Function(i) CType(i.Obj, T))
        End Function

        Friend ReadOnly Property ModelSpaceRecord As BlockTableRecord
            Get
                Return GetRecord(Of BlockTableRecord)(BlockTableId, BlockTableRecord.ModelSpace)
            End Get
        End Property

        Public ReadOnly Property ByLayerLinetype As ObjectId
            Get
                Return Table(LinetypeTableId).Find("ByLayer")
            End Get
        End Property

        ''' <summary>
        ''' This stub stores the current layer as a name, so after that layer record is renamed,
        ''' Clayer returns ObjectId.Null; AutoCAD holds the current layer by its ObjectId.
        ''' </summary>
        Public Property Clayer As ObjectId
            Get
                Return Table(LayerTableId).Find(ClayerName)
            End Get
            Set(value As ObjectId)
                ClayerName = CType(value.Obj, LayerTableRecord).Name
            End Set
        End Property

        ''' <summary>Reads a stand-in drawing file. Xrefs are not resolved here.</summary>
        Public Sub ReadDwgFile(fileName As String, fileSharing As FileShare, allowCPConversion As Boolean, password As String)
            ' fileSharing, allowCPConversion and password are ignored in this stub, which reads
            ' its own tab-separated text format rather than DWG.
            AddDefaults()
            Me.Filename = fileName
            Dim owner As BlockTableRecord = ModelSpaceRecord
            For Each text As String In File.ReadAllLines(fileName)
                Dim f As String() = text.Split(CChar(vbTab))
                Select Case f(0)
                    Case "CLAYER" : ClayerName = f(1)
                    Case "LAYER"
                        Dim layer As LayerTableRecord = GetRecord(Of LayerTableRecord)(LayerTableId, f(1))
                        layer.Color = Color.FromColorIndex(ColorMethod.ByAci, Short.Parse(f(2), CultureInfo.InvariantCulture))
                        layer.Linetype = f(3)
                        layer.LineWeight = CType(Integer.Parse(f(4), CultureInfo.InvariantCulture), LineWeight)
                        layer.IsFrozen = f(5).Contains("F")
                        layer.IsLocked = f(5).Contains("L")
                        layer.IsPlottable = Not f(5).Contains("N")
                    Case "XREF"
                        Dim xref As BlockTableRecord = GetRecord(Of BlockTableRecord)(BlockTableId, f(1))
                        xref.IsXref = True
                        xref.PathName = f(2)
                    Case "BLOCK" : owner = GetRecord(Of BlockTableRecord)(BlockTableId, f(1))
                    Case "ENDBLOCK" : owner = ModelSpaceRecord
                    Case Else
                        Dim ent As Entity = Entity.FromRecord(f)
                        If ent IsNot Nothing Then owner.AppendEntity(ent)
                End Select
            Next
        End Sub

        ''' <summary>Writes layers, xrefs, the blocks of this drawing and model space; resolved xref content
        ''' and xref-dependent blocks are left out.</summary>
        Public Sub SaveAs(fileName As String, version As DwgVersion)
            ' version is ignored: this stub always writes its text format, whereas AutoCAD writes
            ' a DWG file of the given version.
            Dim lines As New List(Of String) From {"CLAYER" & vbTab & ClayerName}
            For Each layer As LayerTableRecord In Records(Of LayerTableRecord)(LayerTableId)
                Dim flags As String = If(layer.IsFrozen, "F", "") & If(layer.IsLocked, "L", "") & If(layer.IsPlottable, "", "N")
                lines.Add(String.Join(vbTab, "LAYER", layer.Name, layer.Color.ColorIndex, layer.Linetype, CInt(layer.LineWeight), If(flags = "", "-", flags)))
            Next
            For Each block As BlockTableRecord In Records(Of BlockTableRecord)(BlockTableId)
                If block.IsXref Then
                    lines.Add(String.Join(vbTab, "XREF", block.Name, block.PathName))
                ElseIf Not block.IsLayout AndAlso Not block.Name.Contains("|") Then
                    lines.Add("BLOCK" & vbTab & block.Name)
                    lines.AddRange(block.Select(Function(i) CType(i.Obj, Entity).ToRecord()))
                    lines.Add("ENDBLOCK")
                End If
            Next
            lines.AddRange(ModelSpaceRecord.Select(Function(i) CType(i.Obj, Entity).ToRecord()))
            File.WriteAllLines(fileName, lines)
            Me.Filename = fileName
        End Sub

        ''' <summary>Clones entities of another database into owner (a block of this database), with their
        ''' layers and blocks by name; Replace overwrites records of the same name.</summary>
        Public Sub WblockCloneObjects(identifiers As ObjectIdCollection, id As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            ' In this stub each source must be an entity, only the entities are entered in
            ' mapping, and deferTranslation is ignored; AutoCAD accepts any object, and its
            ' mapping also holds the layers, blocks and other records cloned along with them.
            Dim owner As BlockTableRecord = CType(id.Obj, BlockTableRecord)
            For Each source As ObjectId In identifiers
                mapping.Pairs(source) = owner.Db.Import(CType(source.Obj, Entity), owner, "", cloning = DuplicateRecordCloning.Replace)
            Next
        End Sub

        ''' <summary>Copies source into owner; its layer and block come along under prefix & name. Replace overwrites
        ''' existing layers and blocks of that name, replaceBlocks only the blocks.</summary>
        Friend Function Import(source As Entity, owner As BlockTableRecord, prefix As String, replace As Boolean, Optional replaceBlocks As Boolean = False) As ObjectId
            Dim copy As Entity = source.CloneEntity()
            copy.Layer = ImportLayer(source.Db, source.Layer, prefix, replace)
            Dim reference As BlockReference = TryCast(copy, BlockReference)
            If reference IsNot Nothing Then
                Dim sourceBlock As ObjectId = source.Db.Table(source.Db.BlockTableId).Find(reference.BlockName)
                Dim name As String = prefix & reference.BlockName
                If Not sourceBlock.IsNull AndAlso (replace OrElse replaceBlocks OrElse Table(BlockTableId).Find(name).IsNull) Then
                    Dim block As BlockTableRecord = GetRecord(Of BlockTableRecord)(BlockTableId, name)
                    block.Clear()
                    For Each ent As ObjectId In CType(sourceBlock.Obj, BlockTableRecord)
                        Import(CType(ent.Obj, Entity), block, prefix, replace, replaceBlocks)
                    Next
                End If
                reference.BlockName = name
            End If
            Return owner.AppendEntity(copy)
        End Function

        Private Function ImportLayer(source As Database, layerName As String, prefix As String, replace As Boolean) As String
            If layerName = "0" Then Return layerName
            Dim name As String = prefix & layerName
            Dim sourceId As ObjectId = source.Table(source.LayerTableId).Find(layerName)
            If Not sourceId.IsNull AndAlso (replace OrElse Table(LayerTableId).Find(name).IsNull) Then
                GetRecord(Of LayerTableRecord)(LayerTableId, name).CopyFrom(CType(sourceId.Obj, LayerTableRecord))
            End If
            Return name
        End Function

        ''' <summary>Loads the xref's file (as stored, else beside this drawing) into its block: layers become
        ''' XREF|LAYER (existing ones keep their state), blocks XREF|BLOCK (existing ones get the file's content again).</summary>
        Friend Sub ResolveXref(xref As BlockTableRecord)
            xref.Clear()
            Dim path As String = xref.PathName
            If Not File.Exists(path) AndAlso Filename <> "" Then path = IO.Path.Combine(IO.Path.GetDirectoryName(Filename), path)
            If Not File.Exists(path) Then Return
            Dim source As New Database(False, True)
            source.ReadDwgFile(path, FileShare.Read, False, "")
            For Each layer As LayerTableRecord In source.Records(Of LayerTableRecord)(source.LayerTableId)
                ImportLayer(source, layer.Name, xref.Name & "|", False)
            Next
            For Each id As ObjectId In source.ModelSpaceRecord
                Import(CType(id.Obj, Entity), xref, xref.Name & "|", False, True)
            Next
        End Sub

        Public Sub ReloadXrefs(xrefIds As ObjectIdCollection)
            For Each id As ObjectId In xrefIds
                ResolveXref(CType(id.Obj, BlockTableRecord))
            Next
        End Sub

        Public Sub UnloadXrefs(xrefIds As ObjectIdCollection)
            For Each id As ObjectId In xrefIds
                CType(id.Obj, BlockTableRecord).Clear()
            Next
        End Sub

        ''' <summary>
        ''' This does nothing in the stub, whereas AutoCAD's Dispose frees the database's native
        ''' object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
