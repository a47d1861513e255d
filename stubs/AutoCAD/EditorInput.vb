' Stand-in for AutoCAD's .NET API, namespace EditorInput: prompts write their message to standard output
' and read one line of standard input ("x,y[,z]" picks a point, a keyword answers with it, an empty line
' is None, the end of input Cancel). Not Autodesk's code: only the members that ZalnoVel calls.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        Keyword = -5005
        None = 5000
        OK = 5100
    End Enum

    Public Class PromptResult
        Public Property Status As PromptStatus
        Public Property StringResult As String
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptNestedEntityResult
        Inherits PromptEntityResult
        Friend Containers As ObjectId() = {}

        ''' <summary>The block references around the entity, innermost first.</summary>
        Public Function GetContainers() As ObjectId()
            Return Containers
        End Function
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public Property Value As Point3d
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public Property Value As SelectionSet
    End Class

    Public Class PromptNestedEntityOptions
        Public Property Message As String
        Public ReadOnly Property Keywords As New List(Of String)
        Public Property AppendKeywordsToMessage As Boolean

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class SelectionSet
        Private ReadOnly Ids As ObjectId()

        Private Sub New(ids As ObjectId())
            Me.Ids = ids
        End Sub

        Public Shared Function FromObjectIds(ids As ObjectId()) As SelectionSet
            Return New SelectionSet(ids)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Ids.Length
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return Ids
        End Function
    End Class

    Public Class Editor
        Public ReadOnly Property Document As Document
        ''' <summary>Stand-in only: the ids drawn by the last Regen, in drawing order.</summary>
        Public ReadOnly Property DrawnIds As New List(Of ObjectId)
        Private Implied As ObjectId() = {}

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub

        ''' <summary>Reads answers until one is a point, a keyword, empty (None) or the end of input (Cancel).</summary>
        Private Function Ask(message As String, keywords As IList(Of String), ByRef point As Point3d, ByRef keyword As String) As PromptStatus
            Do
                Console.Out.WriteLine(message & ": ")
                Dim answer As String = Console.In.ReadLine()
                If answer Is Nothing Then Return PromptStatus.Cancel
                answer = answer.Trim()
                If answer = "" Then Return PromptStatus.None
                ' In this stub only a whole keyword matches, with case ignored; AutoCAD also
                ' accepts a keyword's abbreviation.
                keyword = keywords.FirstOrDefault(Function(k) k.Equals(answer, StringComparison.OrdinalIgnoreCase))
                If keyword IsNot Nothing Then Return PromptStatus.Keyword
                Try
                    point = Point3d.Parse(answer)
                    Return PromptStatus.OK
                Catch ex As FormatException
                    Console.Out.WriteLine("Ungültige Eingabe: " & answer)
                End Try
            Loop
        End Function

        Public Function GetPoint(message As String) As PromptPointResult
            Dim point As Point3d
            Dim status As PromptStatus = Ask(message, {}, point, Nothing)
            Return New PromptPointResult With {.Status = status, .Value = point}
        End Function

        Public Function GetCorner(message As String, basePoint As Point3d) As PromptPointResult
            ' This stub ignores basePoint and asks just as GetPoint does; AutoCAD's GetCorner
            ' drags a rectangle from that point while the user picks.
            Return GetPoint(message)
        End Function

        Public Function GetEntity(message As String) As PromptEntityResult
            Dim found As PromptNestedEntityResult = PickEntity(message, {}, False)
            Return New PromptEntityResult With {.Status = found.Status, .StringResult = found.StringResult, .ObjectId = found.ObjectId}
        End Function

        Public Function GetNestedEntity(message As String) As PromptNestedEntityResult
            Return GetNestedEntity(New PromptNestedEntityOptions(message))
        End Function

        Public Function GetNestedEntity(options As PromptNestedEntityOptions) As PromptNestedEntityResult
            Dim message As String = options.Message
            If options.AppendKeywordsToMessage AndAlso options.Keywords.Count > 0 Then message &= " [" & String.Join("/", options.Keywords) & "]"
            Return PickEntity(message, options.Keywords, True)
        End Function

        ''' <summary>Asks for a point until it hits an entity (or the answer is no point).</summary>
        Private Function PickEntity(message As String, keywords As IList(Of String), nested As Boolean) As PromptNestedEntityResult
            Do
                Dim point As Point3d
                Dim keyword As String = Nothing
                Dim status As PromptStatus = Ask(message, keywords, point, keyword)
                If status <> PromptStatus.OK Then Return New PromptNestedEntityResult With {.Status = status, .StringResult = keyword}
                Dim path As List(Of ObjectId) = Pick(Document.Database.ModelSpaceRecord, point, nested)
                If path IsNot Nothing Then Return New PromptNestedEntityResult With {.Status = status, .ObjectId = path(0), .Containers = path.Skip(1).ToArray()}
                Console.Out.WriteLine("Kein Objekt gefunden.")
            Loop
        End Function

        ''' <summary>The last entity in drawing order whose extents, grown by 0.5, hold the point; nested, the
        ''' innermost such entity in block references, followed by its containers.</summary>
        Private Function Pick(ids As IEnumerable(Of ObjectId), point As Point3d, nested As Boolean) As List(Of ObjectId)
            For Each id As ObjectId In ids.Reverse()
                Dim ent As Entity = CType(id.Obj, Entity)
                Dim reference As BlockReference = TryCast(ent, BlockReference)
                If nested AndAlso reference IsNot Nothing AndAlso Not reference.BlockTableRecord.IsNull Then
                    Dim inner As List(Of ObjectId) = Pick(CType(reference.BlockTableRecord.Obj, BlockTableRecord), point.TransformBy(reference.BlockTransform.Inverse()), True)
                    If inner IsNot Nothing Then
                        inner.Add(id)
                        Return inner
                    End If
                End If
                Try
                    Dim ext As Extents3d = ent.GeometricExtents
                    ' In this stub a hit is any point inside the extents widened by 0.5 in X and
                    ' Y. AutoCAD tests the entity's own geometry against the pickbox, so a point
                    ' in an empty part of the extents hits here but not there.
                    If point.X >= ext.MinPoint.X - 0.5 AndAlso point.X <= ext.MaxPoint.X + 0.5 AndAlso point.Y >= ext.MinPoint.Y - 0.5 AndAlso point.Y <= ext.MaxPoint.Y + 0.5 Then Return New List(Of ObjectId) From {id}
                Catch ex As InvalidOperationException
                End Try
            Next
            Return Nothing
        End Function

        Public Function SelectImplied() As PromptSelectionResult
            Return New PromptSelectionResult With {.Status = If(Implied.Length > 0, PromptStatus.OK, PromptStatus.Error), .Value = SelectionSet.FromObjectIds(Implied)}
        End Function

        Public Sub SetImpliedSelection(selectedObjects As ObjectId())
            Implied = selectedObjects
            Document.OnImpliedSelectionChanged()
        End Sub

        ''' <summary>Draws model space again, through the registered overrules.</summary>
        Public Sub Regen()
            DrawnIds.Clear()
            Dim wd As New GraphicsInterface.WorldDraw(DrawnIds)
            For Each id As ObjectId In Document.Database.ModelSpaceRecord
                wd.Geometry.Draw(CType(id.Obj, Entity))
            Next
        End Sub

        ''' <summary>
        ''' This stub's body is empty; AutoCAD's UpdateScreen refreshes the display.
        ''' </summary>
        Public Sub UpdateScreen()
        End Sub
    End Class

    Public Enum SamplerStatus
        OK = 0
        NoChange = 1
        Cancel = 2
    End Enum

    Public MustInherit Class JigPrompts
        Public MustOverride Function AcquirePoint() As PromptPointResult
    End Class

    Public MustInherit Class DrawJig
        Protected MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus
        Protected MustOverride Function WorldDraw(draw As GraphicsInterface.WorldDraw) As Boolean
    End Class

End Namespace
