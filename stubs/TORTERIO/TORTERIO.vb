' Stand-in for the maker's helper library (namespace TORTERIO) and its licence check. Not the maker's
' code: a small working replacement of the members that ZalnoVel calls, written from its callers.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace TORTERIO.TORTERIOAcadConn

    Public Class TORTERIOAcTools

        Public Shared Function getModelSpace(trans As Transaction, db As Database, mode As OpenMode) As BlockTableRecord
            Dim bt As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Return CType(trans.GetObject(bt(BlockTableRecord.ModelSpace), mode), BlockTableRecord)
        End Function

        ''' <summary>Creates the layer (linetype "" is Continuous) or returns the existing one. A layer needs a
        ''' name: for "" nothing is created and ObjectId.Null comes back. The two numbers and the second flag,
        ''' the same from every caller, are not used here.</summary>
        Public Shared Function createLayer(trans As Transaction, db As Database, layerName As String, colorIndex As Short, option1 As Integer, lineWeight As LineWeight, linetype As String, isPlottable As Boolean, flag As Boolean, option2 As Integer) As ObjectId
            Dim lt As LayerTable = CType(trans.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
            If layerName = "" Then Return ObjectId.Null
            If lt.Has(layerName) Then Return lt(layerName)
            Dim layer As New LayerTableRecord With {.Name = layerName, .Color = Color.FromColorIndex(ColorMethod.ByAci, colorIndex), .LineWeight = lineWeight, .IsPlottable = isPlottable}
            lt.Add(layer)
            trans.AddNewlyCreatedDBObject(layer, True)
            SetLinetype(trans, db, layer, If(linetype = "", "Continuous", linetype))
            Return layer.ObjectId
        End Function

        ''' <summary>Gives db a layer that copies layer by name; an existing one is returned, and changed only
        ''' when overwrite is True.</summary>
        Public Shared Function createLayerCopy(trans As Transaction, db As Database, layer As LayerTableRecord, overwrite As Boolean) As ObjectId
            Dim lt As LayerTable = CType(trans.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
            Dim copy As LayerTableRecord
            If lt.Has(layer.Name) Then
                If Not overwrite Then Return lt(layer.Name)
                copy = CType(trans.GetObject(lt(layer.Name), OpenMode.ForWrite), LayerTableRecord)
            Else
                copy = New LayerTableRecord With {.Name = layer.Name}
                lt.Add(copy)
                trans.AddNewlyCreatedDBObject(copy, True)
            End If
            copy.Color = layer.Color
            copy.LineWeight = layer.LineWeight
            copy.IsPlottable = layer.IsPlottable
            copy.IsFrozen = layer.IsFrozen
            copy.IsLocked = layer.IsLocked
            copy.IsOff = layer.IsOff
            SetLinetype(trans, db, copy, CType(layer.LinetypeObjectId.Open(OpenMode.ForRead), LinetypeTableRecord).Name)
            Return copy.ObjectId
        End Function

        Private Shared Sub SetLinetype(trans As Transaction, db As Database, layer As LayerTableRecord, linetype As String)
            Dim ltt As LinetypeTable = CType(trans.GetObject(db.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
            If ltt.Has(linetype) Then layer.LinetypeObjectId = ltt(linetype)
        End Sub

        ''' <summary>Makes the layer current; the flags thaw it and turn it on.</summary>
        Public Shared Sub setActiveLayer(trans As Transaction, db As Database, layerName As String, thaw As Boolean, turnOn As Boolean)
            Dim layer As LayerTableRecord = getLayerDef(trans, db, layerName, OpenMode.ForWrite)
            If thaw Then layer.IsFrozen = False
            If turnOn Then layer.IsOff = False
            db.Clayer = layer.ObjectId
        End Sub

        Public Shared Function getLayerDef(trans As Transaction, db As Database, layerName As String, mode As OpenMode) As LayerTableRecord
            Dim lt As LayerTable = CType(trans.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
            Return CType(trans.GetObject(lt(layerName), mode), LayerTableRecord)
        End Function

        ''' <summary>The inserts of that block (name case ignored) in the layouts whose record name is Like
        ''' layouts. The flags and the last text, the same from every caller, are not used here.</summary>
        Public Shared Function getSelectionSet_ByBlockNames(ed As Editor, blockName As String, layouts As String, flag1 As Boolean, flag2 As Boolean, filter As String) As SelectionSet
            Dim db As Database = ed.Document.Database
            Dim ids As New List(Of ObjectId)
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                For Each bid As ObjectId In CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim btr As BlockTableRecord = CType(trans.GetObject(bid, OpenMode.ForRead), BlockTableRecord)
                    If btr.IsLayout AndAlso btr.Name Like layouts Then
                        ids.AddRange(btr.Where(Function(id) TypeOf trans.GetObject(id, OpenMode.ForRead) Is BlockReference AndAlso
                            String.Equals(CType(trans.GetObject(id, OpenMode.ForRead), BlockReference).Name, blockName, StringComparison.OrdinalIgnoreCase)))
                    End If
                Next
            End Using
            Return SelectionSet.FromObjectIds(ids.ToArray())
        End Function

        Public Shared Function SelectionSet_to_DBObjectCollection(ss As SelectionSet, trans As Transaction, mode As OpenMode) As DBObjectCollection
            Dim objects As New DBObjectCollection()
            For Each id As ObjectId In ss.GetObjectIds()
                objects.Add(trans.GetObject(id, mode))
            Next
            Return objects
        End Function
    End Class

    Public Class AcadVersionSpecific
        Public Shared Function getAcadDocCOM(doc As Document, flag As Boolean) As Autodesk.AutoCAD.Interop.AcadDocument
            Return New Autodesk.AutoCAD.Interop.AcadDocument(doc)
        End Function
    End Class

End Namespace

Namespace TORTERIO.RegUpdate.Registration

    ''' <summary>Stand-in for the licence check: it always refuses, for every caller, setting and date.</summary>
    Public Class Registration
        Public Shared Function TORTERIO_isregistered(product As String, version As String, edition As String, buildStamp As String, flag1 As Boolean, flag2 As Boolean, key As String, flag3 As Boolean) As Boolean
            Return False
        End Function
    End Class

End Namespace
