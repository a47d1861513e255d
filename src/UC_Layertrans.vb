Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports Acadapp = Autodesk.AutoCAD.ApplicationServices.Core.Application
''' <summary>
''' Lists the current drawing's entities grouped by layer, object type, color, linetype and
''' lineweight, so each group can be moved to a new layer or erased. Grid selection follows the
''' drawing selection, and the per-group settings can be saved to a file and loaded back.
''' </summary>
Public Class UC_Layertrans
    ''' <summary>
    ''' Flat list of per-entity records that the grid's groups are built from; UpdateInfos replaces
    ''' it, while cmdSelectElementForList_Click creates it when Nothing and otherwise appends to it.
    ''' </summary>
    Private CurElements As List(Of cACADElementInfo)
    ''' <summary>
    ''' Saved or loaded mapping records (five key fields plus new layer name and delete mark); stays
    ''' Nothing until a save or load, save merges grid rows into it and load replaces it.
    ''' </summary>
    Private LoadedLayernames As List(Of cACADElementInfo)
    ''' <summary>
    ''' Rebuilds the grid from a fresh read of the drawing and (re)attaches the document and
    ''' selection handlers, so the grid only tracks selections after this has run once.
    ''' </summary>
    Public Sub UpdateInfos()

        CurElements = mReadLayerInfos.ReadLayerinfos

        ' Example: two lines on layer A with equal color, linetype and lineweight form one group
        ' of two elements; a circle with the same properties forms its own group because
        ' Objecttype is part of the key.
        Dim group_list As IEnumerable(Of cACADElementInfoGroup) = From entinfo In CurElements
                                                                   Group By entinfo.Layername, entinfo.Objecttype, entinfo.Color, entinfo.Linetype, entinfo.Lineweight Into Elemente = Group
                                                                   Select New cACADElementInfoGroup(Layername, Color, Linetype, Lineweight, Objecttype, Elemente.ToArray)

        Dim tab_list As List(Of cACADElementInfoGroup) = group_list.ToList


        ' The sortable binding list lets the grid columns sort; AutoGenerateColumns is turned off
        ' so only the columns defined on the grid are shown.
        Dim layerlist As New SortableBindingList(Of cACADElementInfoGroup)(tab_list)

        Me.dg_Layertable.AutoGenerateColumns = False
        Me.dg_Layertable.DataSource = layerlist


        ' Each handler is removed before it is added, so pressing Update repeatedly does not
        ' attach it twice; in .NET removing a handler that is not attached does nothing.
        RemoveHandler Acadapp.DocumentManager.DocumentActivated, AddressOf DocumentActivated
        AddHandler Acadapp.DocumentManager.DocumentActivated, AddressOf DocumentActivated
        ' This reaches only the document active right now; documents activated later get the
        ' handler through DocumentActivated.
        RemoveHandler Acadapp.DocumentManager.MdiActiveDocument.ImpliedSelectionChanged, AddressOf SelectionChanged
        AddHandler Acadapp.DocumentManager.MdiActiveDocument.ImpliedSelectionChanged, AddressOf SelectionChanged



    End Sub

    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        Me.UpdateInfos()
    End Sub

    ''' <summary>
    ''' Moves the selection handler onto each newly activated document, again removing first to
    ''' avoid a double subscription.
    ''' </summary>
    Sub DocumentActivated(sender As Object, e As DocumentCollectionEventArgs)
        If Not e.Document Is Nothing Then
            RemoveHandler e.Document.ImpliedSelectionChanged, AddressOf SelectionChanged
            AddHandler e.Document.ImpliedSelectionChanged, AddressOf SelectionChanged
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the drawing's pickfirst selection in the grid: each selected entity selects every
    ''' row whose group accepts it, and the grid scrolls to the last matching row.
    ''' </summary>
    Sub SelectionChanged(sender As Object, e As EventArgs)

        Dim AcadDoc As Document = Acadapp.DocumentManager.MdiActiveDocument
        Dim AcadTrans As Transaction = Nothing
        Dim AcadLock As DocumentLock = Nothing

        Try
            ' Objects can only be opened inside a transaction, and the document is locked because
            ' this runs from an event rather than a command; both are disposed in Finally whatever
            ' happens.
            AcadTrans = AcadDoc.Database.TransactionManager.StartTransaction
            AcadLock = AcadDoc.LockDocument()


            ' SelectImplied returns the current pickfirst set without prompting the user.
            Dim selDoc As PromptSelectionResult = AcadDoc.Editor.SelectImplied

            If selDoc.Status = PromptStatus.OK Then
                If selDoc.Value.Count > 0 Then

                    Dim selset As SelectionSet = selDoc.Value
                    Dim Elements As DBObjectCollection = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.SelectionSet_to_DBObjectCollection(selset, AcadTrans, OpenMode.ForRead)

                    ' Clearing first makes the grid show only rows for the current selection, not
                    ' rows left from the previous one.
                    Me.dg_Layertable.ClearSelection()

                    ' Every entity is tested against every row, so the cost grows with entities
                    ' times rows; several rows can end up selected.
                    For Each ent As Entity In Elements
                        System.Diagnostics.Debug.Print("")

                        For Each DGViewRow As DataGridViewRow In Me.dg_Layertable.Rows
                            Dim curGroup As cACADElementInfoGroup = CType(DGViewRow.DataBoundItem, cACADElementInfoGroup)
                            If curGroup.CheckElement(ent) Then
                                DGViewRow.Selected = True
                                Me.dg_Layertable.FirstDisplayedScrollingRowIndex = DGViewRow.Index
                            End If
                        Next
                    Next
                Else
                    ' An empty pickfirst set clears the grid selection.
                    Me.dg_Layertable.ClearSelection()
                End If

            End If
            AcadTrans.Commit()

            ' With the purge box checked, even a selection change runs PurgeAll through the COM
            ' document, after the transaction has been committed.
            If Me.chk_DoPurge.Checked Then
                Dim axDoc As Autodesk.AutoCAD.Interop.AcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, True)
                axDoc.PurgeAll()
            End If
        Catch ex As Exception
            MsgBox("Es ist folgender Fehler aufgetreten:" & vbNewLine & ex.ToString)
        Finally
            If Not AcadTrans Is Nothing Then AcadTrans.Dispose()
            If Not AcadLock Is Nothing Then AcadLock.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Merges every row that has a new layer name or a delete mark into LoadedLayernames and writes
    ''' the whole list as one binary array, so entries from an earlier load are kept alongside the
    ''' current rows.
    ''' </summary>
    Private Sub cmd_SaveLayerNames_Click(sender As Object, e As EventArgs) Handles cmd_SaveLayerNames.Click
        Try

            Dim dlgSaveFile As New Windows.Forms.SaveFileDialog

            ' The remembered folder is used only while it still exists on disk.
            If Not My.Settings.as_LastLayerSavePath = String.Empty AndAlso IO.Directory.Exists(My.Settings.as_LastLayerSavePath) Then dlgSaveFile.InitialDirectory = My.Settings.as_LastLayerSavePath
            dlgSaveFile.Filter = "Layerkonfig|*.TORTERIOLay"

            Dim res As DialogResult = dlgSaveFile.ShowDialog

            If res = Windows.Forms.DialogResult.OK Then
                Dim savedirectory As String = IO.Path.GetDirectoryName(dlgSaveFile.FileName)
                My.Settings.as_LastLayerSavePath = savedirectory
                Dim savefilename As String = IO.Path.GetFileName(dlgSaveFile.FileName)
                ' The extension is appended only when the file name has no dot at all; a name such
                ' as plan.v2 is kept as it is.
                If Not savefilename.Contains(".") Then savefilename &= ".ISHLAY"
                Dim savefullfilename As String = IO.Path.Combine(savedirectory, savefilename)


                ' Unmarked rows are skipped, so a row cleared since the last load leaves its older
                ' entry in the list unchanged.
                For Each entgroup As cACADElementInfoGroup In Me.dg_Layertable.DataSource
                    If Not entgroup.NewLayerName = String.Empty OrElse entgroup.Deleteobjects Then
                        If LoadedLayernames Is Nothing Then
                            LoadedLayernames = New List(Of cACADElementInfo)
                            LoadedLayernames.Add(entgroup.GetAcadElementInfo)

                        Else

                            Dim addnewLayer As Boolean = True
                            For Each entLayer As cACADElementInfo In LoadedLayernames
                                ' Rows and entries are matched on the same five fields the grid is
                                ' grouped by.
                                If entLayer.Layername = entgroup.Layername AndAlso entLayer.Linetype = entgroup.Linetype AndAlso entLayer.Lineweight = entgroup.Lineweight AndAlso entLayer.Objecttype = entgroup.Objecttype AndAlso entLayer.Color = entgroup.Color Then
                                    ' Already in the list: it takes the row's current name and mark.
                                    entLayer.NewLayerName = entgroup.NewLayerName
                                    entLayer.Deleteobjects = entgroup.Deleteobjects
                                    addnewLayer = False
                                    Exit For
                                End If
                            Next

                            If addnewLayer = True Then
                                LoadedLayernames.Add(entgroup.GetAcadElementInfo)

                            End If

                        End If


                    End If
                Next


                ' With nothing marked and nothing loaded, an empty array is written.
                If LoadedLayernames Is Nothing Then LoadedLayernames = New List(Of cACADElementInfo)
                ' The old file is deleted because FileMode.CreateNew throws when the file already
                ' exists.
                If IO.File.Exists(savefullfilename) Then IO.File.Delete(savefullfilename)

                Using filestream As New IO.FileStream(savefullfilename, IO.FileMode.CreateNew)
                    Dim binformatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    binformatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

                    ' The array type written here is the type load casts the result back to.
                    binformatter.Serialize(filestream, LoadedLayernames.ToArray)
                End Using

            End If
        Catch ex As Exception
            MsgBox("Fehler beim Speichern der Layereinstellungen (" & ex.Message & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Reads a saved array back, keeps every entry in LoadedLayernames and copies new name and
    ''' delete mark onto each grid row with matching key fields.
    ''' </summary>
    Private Sub cmd_LoadLayerNames_Click(sender As Object, e As EventArgs) Handles cmd_LoadLayerNames.Click
        Dim filestream As IO.FileStream = Nothing

        Try
            Dim dlgOpenFile As New Windows.Forms.OpenFileDialog

            If Not My.Settings.as_LastLayerSavePath = String.Empty AndAlso IO.Directory.Exists(My.Settings.as_LastLayerSavePath) Then dlgOpenFile.InitialDirectory = My.Settings.as_LastLayerSavePath
            dlgOpenFile.Filter = "Layerkonfig|*.TORTERIOLay"

            Dim res As DialogResult = dlgOpenFile.ShowDialog

            If res = Windows.Forms.DialogResult.OK Then

                My.Settings.as_LastLayerSavePath = IO.Path.GetDirectoryName(dlgOpenFile.FileName)
                filestream = New IO.FileStream(dlgOpenFile.FileName, IO.FileMode.Open)
                Dim binformatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                binformatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

                filestream.Flush()
                ' Reading starts at the beginning of the stream.
                filestream.Position = 0

                ' The formatter consults this binder to map stored type names to types while
                ' deserializing.
                binformatter.Binder = New acadelementBinder
                Dim loaddata() As cACADElementInfo = DirectCast(binformatter.Deserialize(filestream), cACADElementInfo())


                ' The previous list is replaced, and entries matching no row are still kept, so
                ' the next save writes them again.
                LoadedLayernames = New List(Of cACADElementInfo)
                For Each entinfo As cACADElementInfo In loaddata
                    LoadedLayernames.Add(entinfo)
                    ' A row that matches no entry keeps its current name and mark.
                    For Each entgroup As cACADElementInfoGroup In Me.dg_Layertable.DataSource
                        If entgroup.Layername = entinfo.Layername AndAlso entgroup.Linetype = entinfo.Linetype AndAlso entgroup.Lineweight = entinfo.Lineweight AndAlso entgroup.Objecttype = entinfo.Objecttype AndAlso entgroup.Color = entinfo.Color Then
                            entgroup.NewLayerName = entinfo.NewLayerName
                            entgroup.Deleteobjects = entinfo.Deleteobjects
                        End If
                    Next

                Next


            End If
        Catch ex As Exception
            MsgBox("Fehler beim laden der Layereinstellungen (" & ex.Message & ")")
        Finally
            If Not filestream Is Nothing Then filestream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Applies every marked group within one transaction; if an exception occurs before Commit,
    ''' disposing the transaction discards all changes of this run.
    ''' </summary>
    Private Sub cmd_GenLayers_Click(sender As Object, e As EventArgs) Handles cmd_GenLayers.Click
        Dim AcadDoc As Document = Acadapp.DocumentManager.MdiActiveDocument
        Dim acadTrans As Transaction = Nothing
        Dim AcadLock As DocumentLock = Nothing

        Try


            acadTrans = AcadDoc.Database.TransactionManager.StartTransaction
            AcadLock = AcadDoc.LockDocument()

            For Each EntityGroup As cACADElementInfoGroup In Me.dg_Layertable.DataSource
                If Not EntityGroup.NewLayerName = String.Empty OrElse EntityGroup.Deleteobjects Then

                    ChangeElements(AcadDoc, acadTrans, EntityGroup, Me.chk_Color2ByLayer.Checked, Me.chk_Linetype2ByLayer.Checked, Me.chk_Lineweight2ByLayer.Checked)
                End If
            Next

            acadTrans.Commit()
            If Me.chk_DoPurge.Checked Then
                Dim axDoc As Autodesk.AutoCAD.Interop.AcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, True)
                axDoc.PurgeAll()
            End If

        Catch ex As Exception
            MsgBox("Es ist folgender Fehler aufgetreten:" & vbNewLine & ex.ToString)
        Finally
            If Not acadTrans Is Nothing Then acadTrans.Dispose()
            If Not AcadLock Is Nothing Then AcadLock.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' For one group, erases its elements or moves them to the group's new layer, optionally
    ''' resetting color, linetype and lineweight to ByLayer.
    ''' </summary>
    Private Sub ChangeElements(AcadDoc As Document, ta As Transaction, EntityGroup As cACADElementInfoGroup, Color2ByLayer As Boolean, Linetype2ByLayer As Boolean, Lineweight2ByLayer As Boolean)


        ' The target layer's ObjectId is obtained once per group from the createLayer helper,
        ' before any element is opened.
        Dim newLayerOID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(ta, AcadDoc.Database, EntityGroup.NewLayerName, 7, -1, 0, "", True, True, 0)

        For Each ent As cACADElementInfo In EntityGroup.Elements

            ' Elements already erased, for example by an earlier run with the delete mark, are
            ' skipped.
            If Not ent.ObjectID.IsErased Then

                ' The last argument True opens the entity for write even when it is on a locked
                ' layer.
                Dim Element As Autodesk.AutoCAD.DatabaseServices.Entity = DirectCast(ta.GetObject(ent.ObjectID, OpenMode.ForWrite, False, True), Entity)

                ' The delete mark takes precedence over a new layer name.
                If EntityGroup.Deleteobjects Then
                    Element.Erase()
                Else
                    If Not EntityGroup.NewLayerName = String.Empty Then

                        ' Proxy entities are left untouched.
                        If Not Element.IsAProxy Then
                            ' Failures are caught per element, so a message is shown and the loop
                            ' goes on with the next element; the other changes still commit.
                            Try
                                Element.LayerId = newLayerOID
                                ' Color index 256 with the ByLayer method makes the entity take
                                ' its color from its layer.
                                If Color2ByLayer Then Element.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                                If Linetype2ByLayer Then Element.LinetypeId = AcadDoc.Database.ByLayerLinetype
                                If Lineweight2ByLayer Then Element.LineWeight = Autodesk.AutoCAD.DatabaseServices.LineWeight.ByLayer
                            Catch ex As Exception
                                MsgBox("Fehler beim setzen der Eigenschaften. " & vbNewLine & ex.Message)
                            End Try
                        End If


                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills in generated names only for rows without a name, so names typed by hand are kept, then
    ''' repaints the grid.
    ''' </summary>
    Private Sub cmd_GenLayerName_Click(sender As Object, e As EventArgs) Handles cmd_GenLayerName.Click
        Try
            If Not Me.dg_Layertable.DataSource Is Nothing Then
                For Each EntityGroup As cACADElementInfoGroup In Me.dg_Layertable.DataSource
                    If EntityGroup.NewLayerName = String.Empty Then
                        EntityGroup.GenNewLayerName(Me.txt_LayerCode.Text)
                    End If
                Next
                Me.dg_Layertable.Update()
            End If
        Catch ex As Exception
            MsgBox("Fehler beim generieren der Layernamen (" & ex.Message & ")")
        End Try
    End Sub

    Private Sub cmdClearList_Click(sender As Object, e As EventArgs) Handles cmdClearList.Click
        ' Only the grid is unbound; CurElements keeps its records, so the next pick appends to
        ' them.
        Me.dg_Layertable.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Repeatedly prompts for an entity and adds every entity of the same runtime type on the same
    ''' layer, from model space and every other block table record, then regroups and rebinds the
    ''' grid.
    ''' </summary>
    Private Sub cmdSelectElementForList_Click(sender As Object, e As EventArgs) Handles cmdSelectElementForList.Click

        Dim AcadTrans As Transaction = Nothing
        Dim AcadLock As DocumentLock = Nothing

        Try


            Dim goOn As Boolean = True
            Dim AcadDoc As Document = Acadapp.DocumentManager.MdiActiveDocument
            ' One transaction spans all picks of the loop and is disposed in Finally.
            AcadTrans = AcadDoc.TransactionManager.StartTransaction

            ' Created only when Nothing, so picks work before any UpdateInfos and otherwise add to
            ' the existing records.
            If CurElements Is Nothing Then CurElements = New List(Of cACADElementInfo)
            AcadLock = AcadDoc.LockDocument


            While goOn

                ' The loop ends on any status other than OK, such as cancelling the prompt.
                Dim PrSelObjRes As PromptEntityResult = AcadDoc.Editor.GetEntity("Element wählen")

                If PrSelObjRes.Status = PromptStatus.OK Then
                    Dim selectedEntity As Entity = DirectCast(AcadTrans.GetObject(PrSelObjRes.ObjectId, OpenMode.ForRead), Entity)

                    Dim modelSpace As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(AcadTrans, AcadDoc.Database, OpenMode.ForWrite)
                    ' Entities are matched by full type name and layer name; picking a second
                    ' entity of the same type and layer adds all matches again, so they appear
                    ' twice in their group.
                    For Each objID As ObjectId In modelSpace
                        Dim ent As Entity = DirectCast(AcadTrans.GetObject(objID, OpenMode.ForWrite, False, True), Entity)
                        If ent.GetType.ToString = selectedEntity.GetType.ToString AndAlso ent.Layer = selectedEntity.Layer Then
                            CurElements.Add(New cACADElementInfo(ent))
                        End If
                    Next

                    ' The block table also holds paper space and block definitions, so matching
                    ' entities inside those are collected as well.
                    Dim oBlockTable As BlockTable = DirectCast(AcadTrans.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForWrite, False, True), BlockTable)

                    For Each id As ObjectId In oBlockTable
                        ' Model space was scanned above.
                        If id = modelSpace.ObjectId Then Continue For
                        Dim oBlockTableRecord As BlockTableRecord = DirectCast(AcadTrans.GetObject(id, OpenMode.ForWrite, False, True), BlockTableRecord)

                        For Each blockObjId As ObjectId In oBlockTableRecord
                            Dim ent As Entity = DirectCast(AcadTrans.GetObject(blockObjId, OpenMode.ForWrite, False, True), Entity)
                            If ent.GetType.ToString = selectedEntity.GetType.ToString AndAlso ent.Layer = selectedEntity.Layer Then
                                CurElements.Add(New cACADElementInfo(ent))

                            End If
                        Next
                    Next

                    ' Everything in CurElements is regrouped after each pick, so the grid grows
                    ' while the user keeps picking.
                    Dim group_list As IEnumerable(Of cACADElementInfoGroup) = From entinfo In CurElements
                                                                               Group By entinfo.Layername, entinfo.Objecttype, entinfo.Color, entinfo.Linetype, entinfo.Lineweight Into Elemente = Group
                                                                               Select New cACADElementInfoGroup(Layername, Color, Linetype, Lineweight, Objecttype, Elemente.ToArray)

                    Dim tab_list As List(Of cACADElementInfoGroup) = group_list.ToList

                    Dim layerlist As New SortableBindingList(Of cACADElementInfoGroup)(tab_list)

                    Me.dg_Layertable.AutoGenerateColumns = False
                    Me.dg_Layertable.DataSource = layerlist

                Else
                    goOn = False
                End If
            End While

        Catch ex As Exception
            MsgBox("Fehler beim hinzufügen aufgetreten." & vbNewLine & ex.Message)
        Finally
            If Not AcadTrans Is Nothing Then AcadTrans.Dispose()
            If Not AcadLock Is Nothing Then AcadLock.Dispose()
        End Try

    End Sub
End Class
