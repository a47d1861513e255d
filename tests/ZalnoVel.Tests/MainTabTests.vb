Imports Autodesk.AutoCAD.DatabaseServices
''' <summary>The "Main" tab: each job through its real button on a UC_Main.</summary>
Public Class MainTabTests

    ''' <summary>A drawing with layers WALL and DOOR and the xref A (relative path) at 100,0.</summary>
    Private Function HostWithXref(folder As String) As String
        WriteDrawing(Path.Combine(folder, "xref", "a.dwg"),
            "LAYER WALL 2 Continuous -3 -", "LAYER DOOR 3 DASHED 25 -",
            "LINE WALL 256 ByLayer -1 0,0,0 5,0,0", "LINE DOOR 256 ByLayer -1 20,0,0 25,0,0")
        Return WriteDrawing(Path.Combine(folder, "host.dwg"),
            "CLAYER 0", "LAYER WALL 1 Continuous 25 -", "LAYER DOOR 4 Continuous 25 -", "XREF A xref/a.dwg",
            "LINE WALL 256 ByLayer -1 0,0,0 10,0,0", "LINE DOOR 256 ByLayer -1 0,10,0 10,10,0", "INSERT 0 256 ByLayer -1 100,0,0 A")
    End Function

    <Fact>
    Public Sub DetailLayerFreeze_FreezesPickedLayers_ZurueckThawsTheLast()
        Dim doc = OpenWithAnswers(HostWithXref(NewFolder()), "1,0", "102,0", "5,10", "Zurück", "")
        Dim ui As New UC_Main()
        ui.cmd_DetailLayerFreeze.PerformClick()
        Assert.True(Layer(doc, "WALL").IsFrozen)
        Assert.True(Layer(doc, "A|WALL").IsFrozen)
        Assert.False(Layer(doc, "DOOR").IsFrozen)
        Assert.Equal("ISHTEMP", CType(doc.Database.Clayer.Open(OpenMode.ForRead), LayerTableRecord).Name)
    End Sub

End Class
