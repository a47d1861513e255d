Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>The "Layer" tab: each job through its real control on a UC_Layertrans.</summary>
Public Class LayerTabTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so each test writes its drawings
    ''' and name files into a fresh folder of its own.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()

    ''' <summary>On L1: two lines alike (one in block B), a red dashed line and a point; on L2 a line and an
    ''' insert of B; layer UNUSED holds nothing.</summary>
    Private Function OpenDrawing(ParamArray answers As String()) As Document
        ' WriteDrawing turns each record into a tab-separated line, and the answers are queued on
        ' standard input before the document opens, so they are ready for the first prompt.
        Return OpenWithAnswers(WriteDrawing(Path.Combine(Folder, "layers.dwg"), "LAYER L1 1 Continuous 25 -", "LAYER L2 2 DASHED -3 -",
            "LAYER UNUSED 3 Continuous -3 -", "BLOCK B", "LINE L1 256 ByLayer -1 0,0,0 1,0,0", "ENDBLOCK",
            "LINE L1 256 ByLayer -1 0,0,0 10,0,0", "LINE L1 1 DASHED 25 20,0,0 30,0,0", "POINT L1 256 ByLayer -1 50,50,0",
            "LINE L2 256 ByLayer -1 0,20,0 10,20,0", "INSERT L2 256 ByLayer -1 100,100,0 B"), answers)
    End Function

    ''' <summary>Fills the grid by "Elemente wählen" with the lines on L1 and the point.</summary>
    Private Function Selected(ui As UC_Layertrans) As Document
        ' The pick at 5,0 lands on the L1 line from 0,0 to 10,0 and the pick at 50,50 on the
        ' point, and the empty answer ends picking. The dashed line is never picked, so it reaches
        ' the grid only through its type and layer.
        Dim doc = OpenDrawing("5,0", "50,50", "")
        Click(AddressOf ui.cmdSelectElementForList.PerformClick)
        Return doc
    End Function

    ''' <summary>
    ''' The grid must already be filled: with no DataSource the cast gives Nothing and ToList
    ''' throws.
    ''' </summary>
    Private Function Rows(ui As UC_Layertrans) As List(Of cACADElementInfoGroup)
        Return CType(ui.dg_Layertable.DataSource, IEnumerable(Of cACADElementInfoGroup)).ToList()
    End Function

    ''' <summary>
    ''' Color and LineWeight print as BYLAYER and ByLayer for unset values, which is the form the
    ''' expected strings are written in.
    ''' </summary>
    Private Function Describe(ent As Entity) As String
        Return String.Join(" ", ent.GetType().Name, ent.Layer, ent.Color, ent.Linetype, ent.LineWeight)
    End Function

    <Fact>
    Public Sub SelectElements_GroupsEveryEntityOfThePickedTypeAndLayer()
        Dim ui As New UC_Layertrans()
        Dim doc = Selected(ui)
        ' Color, linetype and lineweight are part of the grouping, so the red dashed line gets its
        ' own row even though it shares the layer and type with row 0.
        Assert.Equal({"L1 Line BYLAYER ByLayer ByLayer", "L1 Line 1 DASHED LineWeight025", "L1 DBPoint BYLAYER ByLayer ByLayer"},
                     Rows(ui).Select(Function(r) String.Join(" ", r.Layername, r.Objecttype, r.Color, r.Linetype, r.Lineweight)))
        Dim alike = Rows(ui)(0).Elements.Select(Function(e) e.ObjectID)
        Assert.Equal(2, alike.Count())
        ' One of the two alike lines sits inside block B, so the gathering also searches block
        ' definitions and not only model space.
        Assert.Contains(Block(doc, "B").Single().ObjectId, alike)
    End Sub

    <Fact>
    Public Sub ClearList_EmptiesTheGrid()
        Dim ui As New UC_Layertrans()
        Selected(ui)
        ' The grid is expected to be unbound (Nothing) rather than bound to an empty list.
        Click(AddressOf ui.cmdClearList.PerformClick)
        Assert.Null(ui.dg_Layertable.DataSource)
    End Sub

    <Fact>
    Public Sub Generate_NamesRowsWithoutNameFromTheCode()
        Dim ui As New UC_Layertrans()
        Selected(ui)
        ' The point's row is given a name before generating, which shows that rows already named
        ' are skipped.
        Rows(ui)(2).NewLayerName = "KEEP"
        ' %X% is not one of the known placeholders, so it is expected to pass through literally.
        ' Row 0, for example, gives L1-Line-BYLAYER-ByLayer-ByLayer-%X%.
        ui.txt_LayerCode.Text = "%LAYERNAME%-%OBJECTTYPE%-%COLOR%-%LINETYPE%-%LINEWEIGHT%-%X%"
        Click(AddressOf ui.cmd_GenLayerName.PerformClick)
        Assert.Equal({"L1-Line-BYLAYER-ByLayer-ByLayer-%X%", "L1-Line-1-DASHED-LineWeight025-%X%", "KEEP"}, Rows(ui).Select(Function(r) r.NewLayerName))
    End Sub

    ''' <summary>Row 0 moves to NEU with ByLayer properties, row 1 is deleted, the point's row is left alone.</summary>
    Private Function Execute(purge As Boolean) As Document
        Dim ui As New UC_Layertrans()
        Dim doc = Selected(ui)
        Rows(ui)(0).NewLayerName = "NEU"
        Rows(ui)(1).Deleteobjects = True
        ui.chk_Color2ByLayer.Checked = True
        ui.chk_Linetype2ByLayer.Checked = True
        ui.chk_Lineweight2ByLayer.Checked = True
        ui.chk_DoPurge.Checked = purge
        Click(AddressOf ui.cmd_GenLayers.PerformClick)
        Return doc
    End Function

    <Fact>
    Public Sub Execute_MovesAndDeletes_LeavesUnmarkedRowsAlone()
        Dim doc = Execute(False)
        ' The plain line moves to NEU, the dashed line is gone, and the point, the L2 line and the
        ' insert keep their layers.
        Assert.Equal({"Line NEU BYLAYER ByLayer ByLayer", "DBPoint L1 BYLAYER ByLayer ByLayer", "Line L2 BYLAYER ByLayer ByLayer", "BlockReference L2 BYLAYER ByLayer ByLayer"},
                     Block(doc, BlockTableRecord.ModelSpace).Select(AddressOf Describe))
        ' The copy of the row-0 line inside block B moves as well, because the row holds that
        ' element.
        Assert.Equal("NEU", Block(doc, "B").Single().Layer)
        Assert.NotNull(Layer(doc, "UNUSED"))
    End Sub

    <Fact>
    Public Sub Execute_PurgesOnlyWhenTheBoxIsTicked()
        ' NEU now holds entities, so a purge removes only layers that are empty, such as UNUSED.
        Dim doc = Execute(True)
        Assert.Null(Layer(doc, "UNUSED"))
        Assert.NotNull(Layer(doc, "NEU"))
    End Sub

    <Fact>
    Public Sub SaveAndLoad_BringNamesBackOntoMatchingRows()
        Dim ui As New UC_Layertrans()
        Selected(ui)
        Rows(ui)(0).NewLayerName = "NEU"
        Rows(ui)(1).Deleteobjects = True
        Dim file = Path.Combine(Folder, "names.TORTERIOLay")
        ' Answering types the path into the save dialog, and the empty result means no message box
        ' opened.
        Assert.Equal("", Answering(AddressOf ui.cmd_SaveLayerNames.PerformClick, file))
        Assert.Equal(Folder, Global.ZalnoVel.My.MySettings.Default.as_LastLayerSavePath)
        Dim other As New UC_Layertrans()
        ' A second control and a fresh selection of the same drawing show that names are matched
        ' back onto rows by their content, not carried by the control.
        Selected(other)
        Assert.Equal("", Answering(AddressOf other.cmd_LoadLayerNames.PerformClick, file))
        ' NewLayerName of Nothing concatenates as an empty string, so "|True" means no name was
        ' stored for that row.
        Assert.Equal({"NEU|False", "|True", "|False"}, Rows(other).Select(Function(r) r.NewLayerName & "|" & r.Deleteobjects))
    End Sub

    <Fact>
    Public Sub Load_RefusesTypesTheBinderDoesNotPermit()
        Dim ui As New UC_Layertrans()
        Selected(ui)
        Dim file = Path.Combine(Folder, "bad.TORTERIOLay")
        Using stream = IO.File.Create(file)
            ' The file holds a valid serialized System.Version. This object type is not a row
            ' list, so the load is expected to report it in a message box and not apply it.
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(stream, New Version(1, 0))
        End Using
        Assert.Contains("Type not permitted: System.Version", Answering(AddressOf ui.cmd_LoadLayerNames.PerformClick, file))
        Assert.All(Rows(ui), Sub(r) Assert.Null(r.NewLayerName))
    End Sub

    <Fact>
    Public Sub Update_StaysBehindTheLicenceCheck()
        OpenDrawing()
        Dim ui As New UC_Layertrans()
        ' With ReadLayerinfos returning Nothing, the Update button must leave the grid unbound.
        Assert.Null(mReadLayerInfos.ReadLayerinfos())
        ' Record.Exception swallows whatever the click throws, so the test checks only the grid
        ' state afterwards.
        Record.Exception(AddressOf ui.cmdUpdate.PerformClick)
        Assert.Null(ui.dg_Layertable.DataSource)
    End Sub

    <Fact>
    Public Sub SelectionInTheDrawing_SelectsItsRows_PurgesNothingUnticked()
        Dim ui As New UC_Layertrans()
        ui.chk_DoPurge.Checked = False
        Dim doc = Selected(ui)
        ' The test connects the drawing's selection event to the control itself, which stands in
        ' for the hookup the control would otherwise need.
        AddHandler doc.ImpliedSelectionChanged, AddressOf ui.SelectionChanged
        Dim dashed = Block(doc, BlockTableRecord.ModelSpace).First(Function(e) e.Linetype = "DASHED").ObjectId
        ' Setting the implied selection raises ImpliedSelectionChanged, and Click fails the test
        ' if a message box appears.
        Click(Sub() doc.Editor.SetImpliedSelection({dashed}))
        Assert.Equal({1}, ui.dg_Layertable.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index))
        ' The purge box was cleared before selecting, so reacting to the drawing selection must
        ' not remove the empty layer.
        Assert.NotNull(Layer(doc, "UNUSED"))
    End Sub

    <Fact>
    Public Sub HeaderClick_SortsAscendingThenDescending()
        Dim ui As New UC_Layertrans()
        Selected(ui)
        ' OnColumnHeaderMouseClick is protected, so reflection is the only way to send a header
        ' click without a real mouse.
        Dim headerClick = GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim column = ui.dg_Layertable.Columns("Linetype").Index
        ' The linetypes start as ByLayer, DASHED, ByLayer. The first click sorts them ascending
        ' and the second click descending.
        For Each expected In {({"ByLayer", "ByLayer", "DASHED"}), ({"DASHED", "ByLayer", "ByLayer"})}
            headerClick.Invoke(ui.dg_Layertable, {New DataGridViewCellMouseEventArgs(column, -1, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
            Assert.Equal(expected, ui.dg_Layertable.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(column).Value)))
        Next
        ' Then by a column of another type.
        Rows(ui)(2).Deleteobjects = True
        ' Sorting by a Boolean column in descending order puts True first, so the point row, now
        ' ticked, rises to the top.
        CType(ui.dg_Layertable.DataSource, ComponentModel.IBindingList).ApplySort(ComponentModel.TypeDescriptor.GetProperties(GetType(cACADElementInfoGroup))("Deleteobjects"), ComponentModel.ListSortDirection.Descending)
        Assert.True(Rows(ui)(0).Deleteobjects)
    End Sub

End Class
