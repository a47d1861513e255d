Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
''' <summary>The "Main" tab: each job through its real button on a UC_Main.</summary>
Public Class MainTabTests

    ''' <summary>A drawing with layers WALL and DOOR and the xref A (relative path) at 100,0.</summary>
    Private Function HostWithXref(folder As String) As String
        ' The xref's WALL and DOOR have other colours than the host's layers of the same names, so
        ' the two sets can be told apart.
        WriteDrawing(Path.Combine(folder, "xref", "a.dwg"),
            "LAYER WALL 2 Continuous -3 -", "LAYER DOOR 3 DASHED 25 -",
            "LINE WALL 256 ByLayer -1 0,0,0 5,0,0", "LINE DOOR 256 ByLayer -1 20,0,0 25,0,0")
        Return WriteDrawing(Path.Combine(folder, "host.dwg"),
            "CLAYER 0", "LAYER WALL 1 Continuous 25 -", "LAYER DOOR 4 Continuous 25 -", "XREF A xref/a.dwg",
            "LINE WALL 256 ByLayer -1 0,0,0 10,0,0", "LINE DOOR 256 ByLayer -1 0,10,0 10,10,0", "INSERT 0 256 ByLayer -1 100,0,0 A")
    End Function

    <Fact>
    Public Sub DetailLayerFreeze_FreezesPickedLayers_ZurueckThawsTheLast()
        ' 1,0 hits the host WALL line. 102,0 hits the xref WALL line, which is shifted from 0..5
        ' to 100..105 by the insert at 100,0. 5,10 hits the host DOOR line. "Zurück" thaws that
        ' last pick again, and the empty answer ends.
        Dim doc = OpenWithAnswers(HostWithXref(NewFolder()), "1,0", "102,0", "5,10", "Zurück", "")
        Dim ui As New UC_Main()
        Click(AddressOf ui.cmd_DetailLayerFreeze.PerformClick)
        Assert.True(Layer(doc, "WALL").IsFrozen)
        Assert.True(Layer(doc, "A|WALL").IsFrozen)
        Assert.False(Layer(doc, "DOOR").IsFrozen)
        ' AutoCAD cannot freeze the current layer, so the command is expected to switch the
        ' current layer to ISHTEMP before freezing WALL.
        Assert.Equal("ISHTEMP", CType(doc.Database.Clayer.Open(OpenMode.ForRead), LayerTableRecord).Name)
    End Sub

    ''' <summary>Xref A (relative path) with an erasable proxy, one that refuses erasing and one in a block;
    ''' xref M whose file is missing.</summary>
    <Fact>
    Public Sub DeleteProxies_ErasesOrReplacesByPoints_SkipsMissingXref()
        Dim folder = NewFolder()
        ' In the records for xref A, the proxy marked E can be erased and the one marked - refuses
        ' erasing. A third proxy sits inside block CHAIR.
        WriteDrawing(Path.Combine(folder, "xref", "a.dwg"), "LAYER P 1 Continuous -3 -", "BLOCK CHAIR", "PROXY P 256 ByLayer -1 1,1,0 E", "ENDBLOCK",
            "PROXY P 256 ByLayer -1 1,1,0 E", "PROXY P 256 ByLayer -1 2,2,0 -", "INSERT 0 256 ByLayer -1 0,0,0 CHAIR", "LINE P 256 ByLayer -1 0,0,0 1,0,0")
        Dim doc = OpenWithAnswers(WriteDrawing(Path.Combine(folder, "host.dwg"), "XREF A xref/a.dwg", "XREF M missing.dwg",
            "INSERT 0 256 ByLayer -1 0,0,0 A", "INSERT 0 256 ByLayer -1 0,0,0 M"))
        Dim ui As New UC_Main()
        Click(AddressOf ui.cmd_DeleteProxyFromXRef.PerformClick)
        ' Single also asserts that exactly one a_NoProxy file was written, even though two xrefs
        ' are attached.
        Dim written = Directory.GetFiles(Path.Combine(folder, "xref"), "a_NoProxy*.dwg").Single()
        Assert.Equal(written, Xref(doc, "A").PathName)
        ' The xref whose file is missing keeps its original path, so it was skipped and not
        ' rewritten.
        Assert.Equal("missing.dwg", Xref(doc, "M").PathName)
        Dim saved = File.ReadAllLines(written)
        Assert.DoesNotContain(saved, Function(l) l.StartsWith("PROXY"))
        Assert.Single(saved, Function(l) l.StartsWith("POINT"))
        ' The erasable proxy is gone, and the refusing proxy is replaced by a point in its place,
        ' ahead of the insert and the line.
        Assert.Equal({"DBPoint", "BlockReference", "Line"}, Block(doc, "A").Select(Function(e) e.GetType().Name))
        Assert.DoesNotContain(Block(doc, "A|CHAIR"), Function(e) TypeOf e Is ProxyEntity)
    End Sub

    ''' <summary>The xref lies in a folder with a dot in its name and is inserted at 100,0: the window is
    ''' picked in the drawing's coordinates.</summary>
    <Fact>
    Public Sub CutXRef_KeepsEntitiesTouchingTheWindowOnThawedLayers()
        Dim folder = NewFolder()
        ' The dot in xref.v2 makes sure that the path is cut at the file's extension and not at
        ' the first dot of the folder name.
        WriteDrawing(Path.Combine(folder, "xref.v2", "a.dwg"), "LAYER WALL 2 Continuous 25 -", "LAYER OFF 3 Continuous -3 F",
            "LINE WALL 256 ByLayer -1 -5,1,0 1,1,0", "LINE WALL 256 ByLayer -1 30,30,0 40,40,0", "LINE OFF 256 ByLayer -1 2,2,0 3,3,0", "POINT WALL 1 ByLayer -1 9,9,0")
        Dim doc = OpenWithAnswers(WriteDrawing(Path.Combine(folder, "host.dwg"), "XREF A " & Path.Combine(folder, "xref.v2", "a.dwg"),
            "INSERT 0 256 ByLayer -1 100,0,0 A"), "110,10", "100,0")
        Dim ui As New UC_Main()
        Click(AddressOf ui.cmd_CutXRef.PerformClick)
        Dim written = Path.Combine(folder, "xref.v2", "a_CUT.dwg")
        Assert.Equal(written, Xref(doc, "A").PathName)
        ' The line from -5,1 to 1,1 only crosses the window and is kept. The line at 30..40 is
        ' outside the window. The line on layer OFF is inside, but its layer is marked F and it is
        ' dropped.
        Assert.Equal({"LINE	WALL	256	ByLayer	-1	-5,1,0	1,1,0", "POINT	WALL	1	ByLayer	-1	9,9,0"}, File.ReadAllLines(written).Where(Function(l) Not l.StartsWith("LAYER") AndAlso Not l.StartsWith("CLAYER")))
        ' Layer definitions are copied unchanged, and only entities are filtered.
        Assert.Contains("LAYER	WALL	2	Continuous	25	-", File.ReadAllLines(written))
        Assert.Equal(2, Block(doc, "A").Count())
    End Sub

    ''' <summary>The xref path climbs out of the drawing's folder: ../xref/a.dwg.</summary>
    <Fact>
    Public Sub GenLayerByBlockName_MovesInsertsOnLayer0ToBlockLayers()
        Dim folder = NewFolder()
        WriteDrawing(Path.Combine(folder, "xref", "a.dwg"), "LAYER FURN 2 Continuous -3 -", "BLOCK CHAIR", "LINE 0 256 DASHED -1 0,0,0 1,0,0", "ENDBLOCK",
            "INSERT 0 256 ByLayer -1 0,0,0 CHAIR", "INSERT FURN 256 ByLayer -1 5,0,0 CHAIR", "LINE FURN 256 Continuous -1 0,0,0 1,1,0")
        ' The host sits in plan/, so ../xref/a.dwg must be resolved against the host's folder and
        ' not against the working directory.
        Dim doc = OpenWithAnswers(WriteDrawing(Path.Combine(folder, "plan", "host.dwg"), "XREF A ../xref/a.dwg", "INSERT 0 256 ByLayer -1 0,0,0 A"))
        Dim ui As New UC_Main()
        Click(AddressOf ui.cmdGenLayerByBlockName.PerformClick)
        Dim written = Path.Combine(folder, "xref", "a_LAY.dwg")
        Assert.Equal(written, Xref(doc, "A").PathName)
        ' AndAlso binds tighter than OrElse. The filter keeps non-LAYER lines that mention CHAIR
        ' plus FURN lines, then drops the BLOCK header. Field 1 is the layer: only the insert on
        ' layer 0 is expected to move.
        Assert.Equal({"TORTERIO_BLK_CHAIR", "FURN", "FURN"}, File.ReadAllLines(written).Where(Function(l) Not l.StartsWith("LAYER") AndAlso l.Contains("CHAIR") OrElse l.StartsWith("LINE	FURN")).
                     Where(Function(l) Not l.StartsWith("BLOCK")).Select(Function(l) l.Split(CChar(vbTab))(1)))
        ' The new layer reaches the host drawing prefixed with the xref name, which shows that the
        ' xref was reloaded from a_LAY.dwg.
        Assert.NotNull(Layer(doc, "A|TORTERIO_BLK_CHAIR"))
    End Sub

    ''' <summary>Block DOOR (a line on DL) inserted twice; the pick lists the line and its insert.</summary>
    Private Function DetailInfoOnDoor(ui As UC_Main) As Document
        ' 11,0 lies on the DOOR line of the insert at 10,0, because the line runs from 0 to 2 in
        ' the block.
        Dim doc = OpenWithAnswers(WriteDrawing(Path.Combine(NewFolder(), "host.dwg"), "LAYER DL 1 Continuous -3 -", "LAYER INS 2 Continuous -3 -",
            "BLOCK DOOR", "LINE DL 256 ByLayer -1 0,0,0 2,0,0", "ENDBLOCK", "INSERT INS 256 ByLayer -1 10,0,0 DOOR", "INSERT INS 256 ByLayer -1 50,0,0 DOOR"), "11,0")
        Click(AddressOf ui.cmd_DetailInfo.PerformClick)
        Return doc
    End Function

    ''' <summary>Raises the grid's CellMouseClick. Mono's grid raises it for cells only, so a header click
    ''' (row -1, as WinForms reports it) is handed to the control's handler directly.</summary>
    Private Sub ClickCell(ui As UC_Main, column As Integer, row As Integer)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim args = New DataGridViewCellMouseEventArgs(column, row, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        ' WinForms reports a header click as row -1.
        If row < 0 Then
            Click(Sub() GetType(UC_Main).GetMethod("dg_DetaiInfo_CellMouseClick", flags).Invoke(ui, {ui.dg_DetaiInfo, args}))
        Else
            Click(Sub() GetType(DataGridView).GetMethod("OnCellMouseClick", flags).Invoke(ui.dg_DetaiInfo, {args}))
        End If
    End Sub

    <Fact>
    Public Sub DetailInfo_ListsContainers_TogglesLayer_FreezesBlock_UndoClears()
        Dim ui As New UC_Main()
        Dim doc = DetailInfoOnDoor(ui)
        Dim rows = CType(ui.dg_DetaiInfo.DataSource, IEnumerable(Of cEntityInfo)).ToList()
        Assert.Equal({"Line|DL|", "BlockReference|INS|DOOR"}, rows.Select(Function(r) r.ObjectType & "|" & r.Layername & "|" & r.Blockname))
        ' Column 0 of the line's row freezes its layer in the drawing and updates the row's
        ' LayerFrozen flag.
        ClickCell(ui, 0, 0)
        Assert.True(Layer(doc, "DL").IsFrozen)
        Assert.True(rows(0).LayerFrozen)
        ClickCell(ui, 1, 1)
        ' Column 1 of the insert's row is expected to move every insert of DOOR onto a frozen
        ' layer named after the block.
        Assert.True(Layer(doc, "ISHFRZLayer_DOOR").IsFrozen)
        Assert.All(Block(doc, BlockTableRecord.ModelSpace), Sub(e) Assert.Equal("ISHFRZLayer_DOOR", e.Layer))
        ' Undoing through the host is expected to unbind the grid, since its rows may no longer
        ' match the drawing.
        Host.RunCommand(GetType(UC_Main).Assembly, "UNDO")
        Assert.Null(ui.dg_DetaiInfo.DataSource)
    End Sub

    <Fact>
    Public Sub DetailInfo_HeaderRowAndRowWithoutBlockDoNothing()
        Dim ui As New UC_Main()
        Dim doc = DetailInfoOnDoor(ui)
        ClickCell(ui, 0, -1)
        ' The line's row has an empty Blockname, and the check on ISHFRZLayer_ shows that no layer
        ' was made from the empty name.
        ClickCell(ui, 1, 0)
        Assert.False(Layer(doc, "DL").IsFrozen)
        Assert.Null(Layer(doc, "ISHFRZLayer_"))
        Assert.All(Block(doc, BlockTableRecord.ModelSpace), Sub(e) Assert.Equal("INS", e.Layer))
    End Sub

    ''' <summary>Xrefs A at 100,0 (its DOOR layer frozen in the host) and B at 0,50; WALL is locked.</summary>
    Private Function HostWithTwoXrefs() As Document
        Dim folder = NewFolder()
        WriteDrawing(Path.Combine(folder, "b.dwg"), "LAYER ROOF 5 Continuous -3 -", "LINE ROOF 256 ByLayer -1 0,0,0 1,0,0")
        ' host.dwg written by HostWithXrefFolder is overwritten here, and only its xref folder is
        ' reused. WALL is marked L and A|DOOR F. B is attached by absolute path.
        Return OpenWithAnswers(WriteDrawing(Path.Combine(HostWithXrefFolder(folder), "host.dwg"), "CLAYER 0", "LAYER WALL 1 Continuous 25 L", "LAYER A|DOOR 3 Continuous 25 F",
            "XREF A xref/a.dwg", "XREF B " & Path.Combine(folder, "b.dwg"), "LINE WALL 256 ByLayer -1 0,0,0 10,0,0", "INSERT 0 256 ByLayer -1 100,0,0 A", "INSERT 0 256 ByLayer -1 0,50,0 B"))
    End Function

    Private Function HostWithXrefFolder(folder As String) As String
        HostWithXref(folder)
        Return folder
    End Function

    Private Function ModelSpaceRecords(doc As Document) As IEnumerable(Of String)
        ' Inserts are left out, and each entity is identified by its type, layer and lower extents
        ' corner.
        Return Block(doc, BlockTableRecord.ModelSpace).Where(Function(e) Not TypeOf e Is BlockReference).Select(Function(e) e.GetType().Name & " " & e.Layer & " " & e.GeometricExtents.MinPoint.ToString())
    End Function

    <Fact>
    Public Sub ImportView_CopiesThawedXrefContentInPlace_ThenUnloads()
        Dim doc = HostWithTwoXrefs()
        Dim ui As New UC_Main()
        Click(AddressOf ui.cmdImportView.PerformClick)
        ' The xref WALL line arrives shifted to 100,0 and on the host layer WALL, not A|WALL. The
        ' DOOR line is missing because A|DOOR is frozen. B's line lands at 0,50.
        Assert.Equal({"Line WALL 0,0,0", "Line WALL 100,0,0", "Line ROOF 0,50,0"}, ModelSpaceRecords(doc))
        Assert.Empty(Block(doc, "A"))
        Assert.Empty(Block(doc, "B"))
        ' The copy onto WALL must leave that locked layer still locked.
        Assert.True(Layer(doc, "WALL").IsLocked)
    End Sub

    <Fact>
    Public Sub LoadViewFromXRefs_CopiesWithoutUnloading()
        Dim doc = HostWithTwoXrefs()
        Assert.True(ImportXRef.LoadViewFromXRefs())
        Assert.Equal({"Line WALL 0,0,0", "Line WALL 100,0,0", "Line ROOF 0,50,0"}, ModelSpaceRecords(doc))
        ' The xref A definition still holds both its entities, so nothing was unloaded.
        Assert.Equal({"A|WALL", "A|DOOR"}, Block(doc, "A").Select(Function(e) e.Layer))
    End Sub

End Class
