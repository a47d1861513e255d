' A jig that acquires a point on each sample and reports OK whatever the input, and draws its line
' in WorldDraw only when one has been set. The acquired point itself is not kept.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.EditorInput

Public Class cWorldDraw
    Inherits Autodesk.AutoCAD.EditorInput.DrawJig

    Private TestLine As Autodesk.AutoCAD.DatabaseServices.Line
    Protected Overrides Function Sampler(ByVal prompts As Autodesk.AutoCAD.EditorInput.JigPrompts) As Autodesk.AutoCAD.EditorInput.SamplerStatus
        prompts.AcquirePoint()

        Return Autodesk.AutoCAD.EditorInput.SamplerStatus.OK
    End Function

    Protected Overrides Function WorldDraw(ByVal draw As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        If Me.TestLine IsNot Nothing Then draw.Geometry.Draw(Me.TestLine)
        Return True
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
End Class
