Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>The commands behind the licence check, and the highlight overrule.</summary>
Public Class CommandTests

    ''' <summary>A line on each of L1, L2 and L3, and an insert on L3 of block B (a line on L3); the
    ''' highlight starts cleared.</summary>
    Private Function OpenDrawing(ParamArray answers As String()) As Document
        ' The top-level lines span X 0 to 10 at Y 0 (L1), Y 10 (L2) and Y 20 (L3), and the insert
        ' puts B's line at X 50 to 51, Y 50. The answers are the lines the prompts read in turn.
        Dim doc = OpenWithAnswers(WriteDrawing(Path.Combine(NewFolder(), "lines.dwg"), "LAYER L1 1 Continuous -3 -", "LAYER L2 2 Continuous -3 -", "LAYER L3 3 Continuous -3 -",
            "BLOCK B", "LINE L3 256 ByLayer -1 0,0,0 1,0,0", "ENDBLOCK", "LINE L1 256 ByLayer -1 0,0,0 10,0,0", "LINE L2 256 ByLayer -1 0,10,0 10,10,0",
            "LINE L3 256 ByLayer -1 0,20,0 10,20,0", "INSERT L3 256 ByLayer -1 50,50,0 B"), answers)
        ' Clearing here keeps each test's expected drawing from depending on what an earlier test
        ' left highlighted.
        cMain.torterio_HighLight.ClearHighlight()
        Return doc
    End Function

    Private Function Drawn(doc As Document) As IEnumerable(Of String)
        doc.Editor.Regen()
        ' Regen refills DrawnIds through the registered overrules, so the list names only what the
        ' highlight lets through, each entry as type name and layer.
        Return doc.Editor.DrawnIds.Select(Function(id) CType(id.Open(OpenMode.ForRead), Entity)).Select(Function(e) e.GetType().Name & " " & e.Layer)
    End Function

    <Fact>
    Public Sub LayerIsolate_DrawsOnlyPickedLayersAndInserts_ClearDrawsAll()
        ' Picks are checked last-drawn first. 5,0 misses the insert, L3 and L2, then falls inside
        ' L1's extents widened by 0.5. 5,10 hits L2 the same way, and the empty answer ends
        ' picking.
        Dim doc = OpenDrawing("5,0", "5,10", "")
        cMain.torterio_HighLight.LayerIsolate()
        ' L3's line is hidden while the insert on L3 stays drawn, and the line inside B is not
        ' drawn either.
        Assert.Equal({"Line L1", "Line L2", "BlockReference L3"}, Drawn(doc))
        cMain.torterio_HighLight.ClearHighlight()
        ' After clearing, B's line appears right after its BlockReference, because it is drawn
        ' through the insert.
        Assert.Equal({"Line L1", "Line L2", "Line L3", "BlockReference L3", "Line L3"}, Drawn(doc))
    End Sub

    <Fact>
    Public Sub RemoveLayer2Hightlight_HidesThatLayerAgain()
        Dim doc = OpenDrawing("5,0", "5,10", "")
        cMain.torterio_HighLight.LayerIsolate()
        cMain.torterio_HighLight.RemoveLayer2Hightlight("L2")
        ' Only L2 drops out; L1 and the insert remain from the isolation.
        Assert.Equal({"Line L1", "BlockReference L3"}, Drawn(doc))
    End Sub

    ''' <summary>The drawing as the host's QSAVE would write it.</summary>
    Private Function Saved(doc As Document) As String
        Dim file = Path.Combine(NewFolder(), "saved.dwg")
        doc.Database.SaveAs(file, DwgVersion.AC1027)
        Return IO.File.ReadAllText(file)
    End Function

    <Fact>
    Public Sub CommandsAndFreezeButton_DoNothingWhileTheLicenceRefuses()
        ' No command may prompt: the last assertion finds the first answer, 5,0, still unread.
        Dim doc = OpenDrawing("5,0", "", "5,0", "")
        Dim before = Saved(doc)
        Dim forms = Application.OpenForms.Count
        Host.RunCommand(GetType(cMain).Assembly, "ZalnoVelLoad")
        Host.RunCommand(GetType(cMain).Assembly, "torterio_xreflayerfreeze")
        Click(AddressOf New UC_Main().cmd_LayerFreezeXRefs.PerformClick)
        ' Identical saved text shows the database untouched, and the unchanged form count below
        ' shows that no dialog opened.
        Assert.Equal(before, Saved(doc))
        Assert.Equal(forms, Application.OpenForms.Count)
        Assert.Equal("5,0", Console.In.ReadLine())
    End Sub

End Class
