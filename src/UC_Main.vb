' Provides panel button handlers that work on the active AutoCAD drawing: they freeze or isolate
' layers by picking entities (including entities inside blocks), list the chain of containers of a
' picked entity, and rewrite the files of attached external references. Most handlers lock the
' document, do their work in a transaction, commit, and then release the lock. The xref handlers
' each open an xref's DWG in a side database, change it, save it under a new name next to the
' source, point the xref definition at the new file and reload it. Before prompting, the
' pick-based handlers create the layer "ISHTEMP" and make it current, because AutoCAD cannot
' freeze the current layer. The detail grid is bound to a list built from one pick, clicks on the
' grid freeze layers, and an UNDO clears the grid.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOAcadConn
Imports System.IO
Imports System.Collections.Specialized
Imports System.ComponentModel
Public Class UC_Main

    ''' <summary>
    ''' Freezes every layer except the ones the user picks. The picks are collected first, in a
    ''' loop, and one freeze pass runs after the loop ends. A nested pick reports the innermost
    ''' entity, so a layer used only inside a block or xref can be kept.
    ''' </summary>
    Private Sub cmdIsolateLayer_Click(sender As Object, e As EventArgs) Handles cmdIsolateLayer.Click
        Dim lay As String

        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing
        Try
            lay = "ISHTEMP"

            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

            DocLock = doc.LockDocument

            ' This transaction is committed before any prompt, so "ISHTEMP" is already current
            ' when the freeze pass runs. The layer that was current before can therefore be frozen
            ' if it was not picked.
            trans = doc.TransactionManager.StartTransaction
            TORTERIOAcTools.createLayer(trans, doc.Database, lay, 7, -1, 0, "", True, True, 0)
            ''Temporären Layer zum Darstellen aktuell machen
            TORTERIOAcTools.setActiveLayer(trans, doc.Database, lay, True, True)
            trans.Commit()

            Dim bContinue = True
            ' StringDictionary keys are case-insensitive, so "Walls" and "WALLS" count as one
            ' picked layer.
            Dim pickedLayers As New StringDictionary

            ' This single transaction stays open across all prompts and the freeze loop. During
            ' picking, entities are only read.
            trans = doc.TransactionManager.StartTransaction

            While bContinue

                Dim res As PromptNestedEntityResult = doc.Editor.GetNestedEntity("Element auf zu frierendem Layer wählen")

                If res.Status = PromptStatus.OK Then
                    Dim nId As ObjectId = res.ObjectId
                    Dim ent As Entity = trans.GetObject(nId, OpenMode.ForRead)
                    If Not pickedLayers.ContainsKey(ent.Layer) Then
                        pickedLayers.Add(ent.Layer, ent.Layer)
                    End If
                Else
                    ' Any status other than OK ends picking, for example Esc, an empty Enter or an
                    ' error. If nothing was picked, every layer except the current "ISHTEMP" is
                    ' frozen.
                    bContinue = False
                End If
            End While

            Dim layTable As LayerTable = trans.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite)
            ' Every layer not picked is frozen; picked layers and the current layer, which cannot be
            ' frozen, are left as they are.
            For Each layid As ObjectId In layTable
                Dim layRec As LayerTableRecord = trans.GetObject(layid, OpenMode.ForWrite)
                ' Example: the layers are 0, A, B and ISHTEMP, with ISHTEMP current, and the user
                ' picks an entity on A. A and ISHTEMP are kept, and 0 and B are frozen.
                If Not pickedLayers.ContainsKey(layRec.Name) AndAlso layid <> doc.Database.Clayer Then
                    layRec.IsFrozen = True
                End If
            Next

            trans.Commit()

            ' The lock is released here only on success. The catch block releases it on failure.
            DocLock.Dispose()

        Catch ex As Exception
            ' Disposing the uncommitted transaction discards every freeze made in it.
            MsgBox("Es ist ein Fehler aufgetreten" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)
            If Not trans Is Nothing Then
                trans.Dispose()
            End If
            If Not DocLock Is Nothing Then DocLock.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Delegates entirely to cMain; no layer or transaction is touched here.
    ''' </summary>
    Private Sub cmdUnIsolate_Click(sender As Object, e As EventArgs) Handles cmdUnIsolate.Click
        cMain.torterio_HighLight.ClearHighlight()
    End Sub

    ''' <summary>
    ''' Runs ImportXRef.LoadViewFromXRefs before taking any lock or transaction. It then unloads
    ''' every xref block definition in one call and regenerates the display.
    ''' </summary>
    Private Sub cmdImportView_Click(sender As Object, e As EventArgs) Handles cmdImportView.Click
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing

        Try
            ImportXRef.LoadViewFromXRefs()

            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            trans = doc.Database.TransactionManager.StartTransaction
            DocLock = doc.LockDocument()

            Dim ids As New ObjectIdCollection
            Dim BT As BlockTable = trans.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
            For Each bid As ObjectId In BT
                Dim bTR As BlockTableRecord = trans.GetObject(bid, OpenMode.ForWrite)
                ' Every block definition that comes from an external reference is collected,
                ' including nested xrefs that appear in this block table.
                If bTR.IsFromExternalReference Then
                    ids.Add(bTR.Id)
                End If
            Next

            doc.Database.UnloadXrefs(ids)

            trans.Commit()
            trans.Dispose()

            DocLock.Dispose()

            ' The regen runs after the lock is released, so the unloaded xrefs disappear from the
            ' view.
            doc.Editor.Regen()
        Catch ex As Exception
            MsgBox("Es ist ein Fehler aufgetreten" & ControlChars.CrLf & ControlChars.CrLf & ex.Message, MsgBoxStyle.Critical)
            If Not DocLock Is Nothing Then DocLock.Dispose()
            If Not trans Is Nothing Then trans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Freezes layers one pick at a time, and the "Zurück" keyword undoes the latest freeze. Each
    ''' successful pick commits its own transaction, so the layer vanishes at once. layerlist works
    ''' as a stack. Example: picks on A and then B give [A, B]. The first "Zurück" thaws B and
    ''' leaves [A], the next thaws A, and a further one does nothing.
    ''' </summary>
    Private Sub cmd_DetailLayerFreeze_Click(sender As Object, e As EventArgs) Handles cmd_DetailLayerFreeze.Click
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing

        Try
            Dim lay As String

            lay = "ISHTEMP"

            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

            DocLock = doc.LockDocument

            trans = doc.TransactionManager.StartTransaction
            TORTERIOAcTools.createLayer(trans, doc.Database, lay, 7, -1, 0, "", True, True, 0)
            'ob layer sichtbar ist (falls temporär vorher vergessen) 
            TORTERIOAcTools.setActiveLayer(trans, doc.Database, lay, True, True)
            trans.Commit()

            Dim layerlist As New StringCollection
            Dim bContinue = True
            While bContinue

                Dim pNestOp As New PromptNestedEntityOptions("Element wählen:")

                pNestOp.Keywords.Add("Zurück")
                ' Appending the keywords shows the "Zurück" option in the prompt text.
                pNestOp.AppendKeywordsToMessage = True

                Dim res As PromptNestedEntityResult = doc.Editor.GetNestedEntity(pNestOp)

                If res.Status = PromptStatus.OK Then
                    trans = doc.TransactionManager.StartTransaction
                    Dim nId As ObjectId = res.ObjectId
                    Dim ent As Entity = trans.GetObject(nId, OpenMode.ForRead)

                    ' This freezes the layer of the innermost picked entity. A line inside a block
                    ' therefore freezes the line's layer, not the layer of the block insert.
                    Dim laRec As LayerTableRecord = trans.GetObject(ent.LayerId, OpenMode.ForWrite)

                    laRec.IsFrozen = True

                    layerlist.Add(laRec.Name)
                    trans.Commit()

                Else
                    ' A keyword comes back as PromptStatus.Keyword, not OK, so it needs its own
                    ' branch. Every other status ends the loop.
                    If res.Status = PromptStatus.Keyword Then
                        Dim KWResult As String = res.StringResult

                        Select Case KWResult
                            Case "Zurück"
                                If Not layerlist Is Nothing Then
                                    If layerlist.Count > 0 Then
                                        trans = doc.TransactionManager.StartTransaction
                                        ' The name on top of the stack is looked up again, because
                                        ' each pick's transaction has already ended.
                                        Dim laRec As LayerTableRecord = TORTERIOAcTools.getLayerDef(trans, doc.Database, layerlist(layerlist.Count - 1), OpenMode.ForWrite)
                                        laRec.IsFrozen = False
                                        trans.Commit()
                                        layerlist.RemoveAt(layerlist.Count - 1)
                                        ' Thawing only shows the entities again after a regen.
                                        doc.Editor.Regen()
                                        doc.Editor.UpdateScreen()
                                    End If
                                End If

                        End Select

                    Else
                        bContinue = False
                    End If

                End If
            End While
            ' Leaving the loop normally releases the lock. On failure the catch releases the last
            ' transaction and the lock.
            DocLock.Dispose()
        Catch ex As Exception
            MsgBox("Es ist ein Fehler aufgetreten" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)
            If Not trans Is Nothing Then


                trans.Dispose()

            End If

            If Not DocLock Is Nothing Then DocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Asks for two window corners, orders them into lower-left and upper-right, and passes them to
    ''' CutXRefs. If either prompt is cancelled, nothing happens.
    ''' </summary>
    Private Sub cmd_CutXRef_Click(sender As Object, e As EventArgs) Handles cmd_CutXRef.Click
        Try
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

            Dim p1res As PromptPointResult = doc.Editor.GetPoint("Ersten Punkt wählen")

            If p1res.Status = PromptStatus.OK Then

                ' GetCorner draws a rubber-band rectangle from the first point while the user
                ' picks the second.
                Dim p2res As PromptPointResult = doc.Editor.GetCorner("Zweiten Punkt wählen", p1res.Value)

                If p2res.Status = PromptStatus.OK Then

                    ' Example: picks at (10,50) and then (30,20) give LL (10,20) and UR (30,50). Z
                    ' is set to 0 because IsInFilter compares only X and Y.
                    Dim fLL As New Point3d(If(p1res.Value.X < p2res.Value.X, p1res.Value.X, p2res.Value.X), If(p1res.Value.Y < p2res.Value.Y, p1res.Value.Y, p2res.Value.Y), 0)
                    Dim fUR As New Point3d(If(p1res.Value.X > p2res.Value.X, p1res.Value.X, p2res.Value.X), If(p1res.Value.Y > p2res.Value.Y, p1res.Value.Y, p2res.Value.Y), 0)

                    CutXRefs(fLL, fUR)

                End If
            End If

        Catch ex As Exception
            MsgBox("Fehler beim beschneiden von XRef" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each xref insert in model space whose file can be found, builds a new drawing. It holds
    ''' only the xref model-space entities that sit on unfrozen layers and overlap the window. The
    ''' drawing is saved as "&lt;name&gt;_CUT.dwg" beside the source, the xref is pointed at it, and
    ''' all changed xrefs are reloaded at the end. If a definition is inserted a second time, that
    ''' insert reads the already repointed _CUT file and writes a _CUT_CUT file from it.
    ''' </summary>
    Private Sub CutXRefs(LL As Point3d, UR As Point3d)
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing
        Dim doc As Document = Nothing
        Try
            doc = Core.Application.DocumentManager.MdiActiveDocument

            DocLock = doc.LockDocument()

            trans = doc.Database.TransactionManager.StartTransaction

            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(trans, doc.Database, OpenMode.ForWrite)
            Dim xrefIDs As New ObjectIdCollection
            For Each Id As ObjectId In ms
                Dim ent As Entity = trans.GetObject(Id, OpenMode.ForWrite)
                If TypeOf ent Is BlockReference Then
                    Dim bref As BlockReference = ent
                    Dim bTR As BlockTableRecord = trans.GetObject(bref.BlockTableRecord, OpenMode.ForWrite)
                    If bTR.IsFromExternalReference Then
                        ' Xref definitions with an empty path are skipped.
                        If bTR.PathName.Length > 0 Then
                            Dim nPath = bTR.PathName

                            ' A path that is not found as given is resolved against the host
                            ' drawing's folder. Example: "Sub\A.dwg" becomes the host folder plus
                            ' "Sub\A.dwg". If the file is still not found, the insert is skipped.
                            If Not File.Exists(nPath) Then
                                nPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(doc.Name), nPath)
                            End If

                            If File.Exists(nPath) Then

                                ' Database(True, False) builds a drawing with default content as
                                ' the target. Database(False, True) below is an empty shell that
                                ' the source file is read into, with no document attached.
                                Dim mdb As New Database(True, False)

                                Dim mTrans = mdb.TransactionManager.StartTransaction
                                Dim msM As BlockTableRecord = TORTERIOAcTools.getModelSpace(mTrans, mdb, OpenMode.ForWrite)

                                Dim xdb As New Database(False, True)
                                xdb.ReadDwgFile(nPath, IO.FileShare.Read, False, "")

                                Dim xTrans = xdb.TransactionManager.StartTransaction

                                Dim msSource As BlockTableRecord = TORTERIOAcTools.getModelSpace(xTrans, xdb, OpenMode.ForWrite)

                                Dim layTable As LayerTable = xTrans.GetObject(xdb.LayerTableId, OpenMode.ForWrite)
                                ' Each source layer is recreated by name in the target, with its
                                ' color index, lineweight and plot flag, before any entity is
                                ' cloned.
                                For Each layid In layTable
                                    Dim layRec As LayerTableRecord = xTrans.GetObject(layid, OpenMode.ForWrite)
                                    TORTERIOAcTools.createLayer(mTrans, mdb, layRec.Name, layRec.Color.ColorIndex, -1, layRec.LineWeight, "", layRec.IsPlottable, True, 0)
                                Next

                                Dim clids As New ObjectIdCollection

                                For Each entId As ObjectId In msSource
                                    ' Erased ids are skipped. The inner Try skips any entity whose
                                    ' object or layer cannot be read, and that entity is left out
                                    ' of the cut.
                                    If entId.IsValid = True Then
                                        If entId.IsErased = False Then
                                            If entId.IsEffectivelyErased = False Then
                                                Try
                                                    Dim lent As Entity = xTrans.GetObject(entId, OpenMode.ForRead)
                                                    Dim layRc As LayerTableRecord = xTrans.GetObject(lent.LayerId, OpenMode.ForRead)
                                                    ' Only the frozen state is checked. Entities on
                                                    ' layers that are off but not frozen still pass to
                                                    ' the window test.
                                                    If Not layRc.IsFrozen Then
                                                        If IsInFilter(lent, LL, UR, bref.BlockTransform) Then
                                                            clids.Add(lent.ObjectId)
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try

                                            End If
                                        End If
                                    End If
                                Next

                                For Each sID As ObjectId In clids

                                    Try

                                        ' Each entity is cloned on its own with a fresh IdMapping,
                                        ' so one failed clone drops only that entity. With
                                        ' Replace, same-named records that the clone brings along,
                                        ' such as layers, overwrite the ones created above.
                                        Dim map As New IdMapping
                                        Dim ems As New ObjectIdCollection
                                        ems.Add(sID)

                                        mdb.WblockCloneObjects(ems, msM.ObjectId, map, DuplicateRecordCloning.Replace, False)

                                    Catch ex As Exception
                                        ' On failure, a block reference's name is written to the
                                        ' debug output. Other entity types fail without any
                                        ' output.
                                        Dim sEnt As Entity = xTrans.GetObject(sID, OpenMode.ForRead)
                                        If TypeOf sEnt Is BlockReference Then
                                            System.Diagnostics.Debug.Print(ex.Message & "----" & CType(sEnt, BlockReference).Name)
                                        End If
                                    End Try
                                Next

                                ' The target is committed before it is saved. xTrans is disposed
                                ' without a commit, so nothing is written back to the source
                                ' drawing.
                                mTrans.Commit()
                                mTrans.Dispose()
                                xTrans.Dispose()
                                xdb.Dispose()

                                ' Example: a source "...\A.dwg" gives "A_CUT.dwg" in the source's
                                ' full folder.
                                Dim path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(nPath)), System.IO.Path.GetFileNameWithoutExtension(nPath) & "_CUT.dwg")
                                mdb.SaveAs(path, DwgVersion.AC1027)
                                mdb.Dispose()

                                ' The definition was opened for write, so the new path is stored
                                ' when the host transaction commits.
                                bTR.PathName = path

                                If Not xrefIDs.Contains(bTR.Id) Then
                                    xrefIDs.Add(bTR.Id)
                                End If

                            End If
                        End If
                    End If
                End If
            Next

            trans.Commit()
            trans.Dispose()

            ' Reloading runs after the commit, so each xref picks up its new file.
            doc.Database.ReloadXrefs(xrefIDs)

            doc.Editor.UpdateScreen()

            DocLock.Dispose()


        Catch ex As Exception
            MsgBox("Fehler beim beschneiden von XRef" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)
            If Not trans Is Nothing Then trans.Dispose()
            If Not DocLock Is Nothing Then DocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Tests whether the entity's X/Y bounding box, moved by the xref transform, overlaps the
    ''' window. Touching edges count as overlap. Example: extents (5,5)-(12,8) against window
    ''' (10,0)-(20,20) return True, because max X 12 ≥ 10 and min X 5 ≤ 20. If the extents cannot be
    ''' computed, it returns True, so the entity is kept. DebuggerHidden stops the debugger from
    ''' breaking inside this function.
    ''' </summary>
    <DebuggerHidden>
    Private Function IsInFilter(ent As Entity, LL As Point3d, UR As Point3d, XRefmat As Matrix3d) As Boolean
        Try

            Dim eu = ent.GeometricExtents
            ' The extents are in the xref's own coordinates; its transform brings them to where the
            ' window was picked.
            eu.TransformBy(XRefmat)
            If eu.MaxPoint.X < LL.X OrElse eu.MaxPoint.Y < LL.Y OrElse eu.MinPoint.X > UR.X OrElse eu.MinPoint.Y > UR.Y Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Only the command whose global name is exactly "UNDO" clears the grid, whatever the user's
    ''' language. This stops rows built before an undo from being used to change layers afterward.
    ''' </summary>
    Private Sub AcadCommandEnded(sender As Object, e As CommandEventArgs)
        If e.GlobalCommandName = "UNDO" Then
            dg_DetaiInfo.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Picks one entity and fills the grid. The first row is the entity itself, followed by one row
    ''' per container returned by GetContainers, with the block name filled in for block references.
    ''' Removing the handler before adding it keeps a single CommandEnded subscription however often
    ''' the button is clicked.
    ''' </summary>
    Private Sub cmd_DetailInfo_Click(sender As Object, e As EventArgs) Handles cmd_DetailInfo.Click
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing

        Try
            Dim lay As String

            lay = "ISHTEMP"

            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            RemoveHandler doc.CommandEnded, AddressOf AcadCommandEnded
            AddHandler doc.CommandEnded, AddressOf AcadCommandEnded
            DocLock = doc.LockDocument

            trans = doc.TransactionManager.StartTransaction
            TORTERIOAcTools.createLayer(trans, doc.Database, lay, 7, -1, 0, "", True, True, 0)

            'ob layer sichtbar ist (falls temporär vorher vergessen) 
            TORTERIOAcTools.setActiveLayer(trans, doc.Database, lay, True, True)
            trans.Commit()

            Dim res As PromptNestedEntityResult = doc.Editor.GetNestedEntity("Element zum anzeigen wählen")

            If res.Status = PromptStatus.OK Then
                trans = doc.TransactionManager.StartTransaction
                Dim nId As ObjectId = res.ObjectId
                Dim ent As Entity = trans.GetObject(nId, OpenMode.ForRead)

                Dim laRec As LayerTableRecord = trans.GetObject(ent.LayerId, OpenMode.ForWrite)

                ' Each entry holds ObjectIds, not open objects, so the grid stays usable after
                ' this transaction ends.
                Dim EntityList As New BindingList(Of cEntityInfo)
                EntityList.Add(New cEntityInfo(ent.ToString, ent.ObjectId, laRec.Name, laRec.ObjectId))
                Dim conids = res.GetContainers
                For Each cId As ObjectId In conids
                    Dim nnent As Entity = trans.GetObject(cId, OpenMode.ForRead)
                    Dim nnlaRec As LayerTableRecord = trans.GetObject(nnent.LayerId, OpenMode.ForWrite)
                    Dim bname As String = ""
                    If TypeOf nnent Is BlockReference Then
                        bname = CType(nnent, BlockReference).Name
                    End If
                    EntityList.Add(New cEntityInfo(nnent.ToString, nnent.ObjectId, nnlaRec.Name, nnlaRec.ObjectId, bname))
                Next

                ' With automatic column generation off, only the designer columns appear. Columns
                ' 0 and 1 drive the click actions in dg_DetaiInfo_CellMouseClick.
                dg_DetaiInfo.AutoGenerateColumns = False

                EntityList.AllowEdit = True
                EntityList.AllowNew = True

                dg_DetaiInfo.DataSource = EntityList


                trans.Commit()
            End If

            DocLock.Dispose()
        Catch ex As Exception
            ' Errors in this handler are not shown. Only the transaction and the lock are
            ' released.
            If Not trans Is Nothing Then
                trans.Dispose()
            End If
            If Not DocLock Is Nothing Then DocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Clicking column 0 toggles the freeze state of the row's layer. Clicking column 1 on a row
    ''' with a block name moves every reference to that block onto a frozen layer
    ''' "ISHFRZLayer_&lt;name&gt;", which hides them. The GetObject calls pass
    ''' forceOpenOnLockedLayer True, so entities on locked layers can still be changed.
    ''' </summary>
    Private Sub dg_DetaiInfo_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dg_DetaiInfo.CellMouseClick
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing

        Try

            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

            DocLock = doc.LockDocument


            trans = doc.TransactionManager.StartTransaction

            ' A RowIndex of -1 is a header click and is ignored. The empty transaction is still
            ' committed.
            If e.RowIndex >= 0 AndAlso e.RowIndex < dg_DetaiInfo.Rows.Count Then
                If e.ColumnIndex = 0 Then
                    Dim el As cEntityInfo = dg_DetaiInfo.Rows(e.RowIndex).DataBoundItem
                    Dim laRec As LayerTableRecord = trans.GetObject(el.LayerID, OpenMode.ForWrite, False, True)
                    ' Example: a frozen layer is thawed and a thawed one is frozen. LayerFrozen is
                    ' set from the new value so the row stays in sync with the drawing.
                    laRec.IsFrozen = Not laRec.IsFrozen
                    el.LayerFrozen = laRec.IsFrozen
                ElseIf e.ColumnIndex = 1 Then
                    Dim el As cEntityInfo = dg_DetaiInfo.Rows(e.RowIndex).DataBoundItem
                    If Not el.Blockname = String.Empty Then
                        Dim lay = "ISHFRZLayer_" & el.Blockname
                        ' Example: block "Door" gives the layer "ISHFRZLayer_Door". It is frozen
                        ' before any reference is moved onto it.
                        Dim ID As ObjectId = TORTERIOAcTools.createLayer(trans, doc.Database, lay, 7, -1, 0, "", True, True, 0)
                        Dim laRec As LayerTableRecord = trans.GetObject(ID, OpenMode.ForWrite, False, True)
                        laRec.IsFrozen = True

                        Dim ss As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor, el.Blockname, "*", False, False, "")
                        If ss.Count > 0 Then
                            Dim mids As DBObjectCollection = TORTERIOAcTools.SelectionSet_to_DBObjectCollection(ss, trans, OpenMode.ForWrite)
                            For Each nent As Entity In mids
                                nent.LayerId = ID
                            Next
                        End If

                        ' This pass reaches inserts nested inside other block definitions and in
                        ' every layout, which the selection above does not. The two passes overlap
                        ' on the top-level inserts.
                        Dim BT As BlockTable = trans.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite, False, True)
                        For Each bid As ObjectId In BT
                            Dim bTR As BlockTableRecord = trans.GetObject(bid, OpenMode.ForWrite, False, True)
                            For Each id2 As ObjectId In bTR
                                Dim nent As Entity = trans.GetObject(id2, OpenMode.ForWrite, False, True)
                                If TypeOf nent Is BlockReference Then
                                    ' Both names are lowered, so the match ignores case.
                                    If CType(nent, BlockReference).Name.ToLower() = el.Blockname.ToLower() Then
                                        nent.LayerId = ID
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If

            End If
            trans.Commit()
            doc.Editor.UpdateScreen()



        Catch ex As Exception
            MsgBox("Es ist ein Fehler aufgetreten" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)

        Finally
            ' Finally releases the transaction and the lock on every path, including after a
            ' commit.
            If Not trans Is Nothing Then
                trans.Dispose()
            End If
            If Not DocLock Is Nothing Then DocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' For each xref file that can be found, moves block references on layer "0" in model space
    ''' onto a layer per block name. It then moves every entity whose own linetype is not
    ''' "Continuous" onto the layer returned by createLayerCopy. The result is saved as
    ''' "&lt;name&gt;_LAY.dwg" and the xref is pointed at it.
    ''' </summary>
    Private Sub cmdGenLayerByBlockName_Click(sender As Object, e As EventArgs) Handles cmdGenLayerByBlockName.Click
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing
        Dim doc As Document = Nothing

        Try
            doc = Core.Application.DocumentManager.MdiActiveDocument
            DocLock = doc.LockDocument()

            trans = doc.Database.TransactionManager.StartTransaction

            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(trans, doc.Database, OpenMode.ForWrite)

            Dim xrefIDs As New ObjectIdCollection
            For Each Id As ObjectId In ms
                Dim ent As Entity = trans.GetObject(Id, OpenMode.ForWrite)
                If TypeOf ent Is BlockReference Then
                    Dim bref As BlockReference = ent
                    Dim bTR As BlockTableRecord = trans.GetObject(bref.BlockTableRecord, OpenMode.ForWrite)
                    If bTR.IsFromExternalReference Then
                        If bTR.PathName.Length > 0 Then
                            Dim nPath = bTR.PathName

                            If Not File.Exists(nPath) Then
                                nPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(doc.Name), nPath)
                            End If

                            If File.Exists(nPath) Then


                                Dim xdb As New Database(False, True)
                                xdb.ReadDwgFile(nPath, IO.FileShare.ReadWrite, False, "")

                                Dim xTrans = xdb.TransactionManager.StartTransaction

                                Dim xms As BlockTableRecord = TORTERIOAcTools.getModelSpace(xTrans, xdb, OpenMode.ForWrite)

                                For Each Id2 As ObjectId In xms
                                    If Id2.IsValid = True Then
                                        If Id2.IsErased = False Then
                                            If Id2.IsEffectivelyErased = False Then
                                                Dim nEnt As Entity = xTrans.GetObject(Id2, OpenMode.ForWrite, False, True)
                                                ' Only block references on layer "0" are moved.
                                                ' Example: an insert of "Chair" goes to layer
                                                ' "TORTERIO_BLK_Chair".
                                                If TypeOf nEnt Is BlockReference AndAlso nEnt.Layer = "0" Then
                                                    Dim lay = "TORTERIO_BLK_" & CType(nEnt, BlockReference).Name
                                                    Dim layID As ObjectId = TORTERIOAcTools.createLayer(xTrans, xdb, lay, 7, -1, 0, "", True, True, 0)
                                                    nEnt.LayerId = layID
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                                For Each Id2 As ObjectId In xms
                                    If Id2.IsValid = True Then
                                        If Id2.IsErased = False Then
                                            If Id2.IsEffectivelyErased = False Then
                                                Dim nEnt As Entity = xTrans.GetObject(Id2, OpenMode.ForWrite)
                                                ' Linetype holds the entity's own setting, so
                                                ' "ByLayer" and "ByBlock" also differ from
                                                ' "Continuous", and those entities are moved as
                                                ' well.
                                                If nEnt.Linetype <> "Continuous" Then
                                                    Dim lRec As LayerTableRecord = xTrans.GetObject(nEnt.LayerId, OpenMode.ForRead)
                                                    Dim lID = TORTERIOAcTools.createLayerCopy(xTrans, xdb, lRec, False)
                                                    nEnt.LayerId = lID
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                                ' Model space is also a record in the block table, so its entities
                                ' go through this loop too, after the model-space loop above.
                                Dim BT As BlockTable = xTrans.GetObject(xdb.BlockTableId, OpenMode.ForWrite, False, True)
                                For Each bid As ObjectId In BT
                                    Dim xBTR As BlockTableRecord = xTrans.GetObject(bid, OpenMode.ForWrite, False, True)
                                    For Each id2 As ObjectId In xBTR
                                        Dim nEnt As Entity = xTrans.GetObject(id2, OpenMode.ForWrite, False, True)
                                        If nEnt.Linetype <> "Continuous" Then
                                            Dim lRec As LayerTableRecord = xTrans.GetObject(nEnt.LayerId, OpenMode.ForRead)
                                            Dim lID = TORTERIOAcTools.createLayerCopy(xTrans, xdb, lRec, False)
                                            nEnt.LayerId = lID
                                        End If
                                    Next
                                Next

                                ' Unlike the cut, this side transaction is committed, because the
                                ' changed source database itself is what gets saved under the new
                                ' name.
                                xTrans.Commit()
                                xTrans.Dispose()
                                ' Example: "A.dwg" gives "A_LAY.dwg" in the same folder. The
                                ' source file on disk is left unchanged.
                                Dim path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(nPath)), System.IO.Path.GetFileNameWithoutExtension(nPath) & "_LAY.dwg")
                                xdb.SaveAs(path, DwgVersion.AC1027)
                                xdb.Dispose()
                                bTR.PathName = path

                                If Not xrefIDs.Contains(bTR.Id) Then
                                    xrefIDs.Add(bTR.Id)
                                End If

                            End If

                        End If
                    End If
                End If
            Next

            trans.Commit()
            trans.Dispose()

            doc.Database.ReloadXrefs(xrefIDs)

            doc.Editor.UpdateScreen()

            DocLock.Dispose()

        Catch ex As Exception
            MsgBox("Fehler beim erstellen von Layer" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)
            If Not trans Is Nothing Then trans.Dispose()
            If Not DocLock Is Nothing Then DocLock.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Erases proxy entities in every block definition of each xref file that can be found. Proxies
    ''' that refuse to erase are replaced afterward, and the result is saved as a timestamped
    ''' "_NoProxy" copy that the xref is pointed at.
    ''' </summary>
    Private Sub cmd_DeleteProxyFromXRef_Click(sender As Object, e As EventArgs) Handles cmd_DeleteProxyFromXRef.Click
        Dim trans As Transaction = Nothing
        Dim DocLock As DocumentLock = Nothing
        Dim doc As Document = Nothing

        Try
            doc = Core.Application.DocumentManager.MdiActiveDocument
            DocLock = doc.LockDocument()

            trans = doc.Database.TransactionManager.StartTransaction

            Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(trans, doc.Database, OpenMode.ForWrite)

            Dim xrefIDs As New ObjectIdCollection
            For Each Id As ObjectId In ms
                Dim ent As Entity = trans.GetObject(Id, OpenMode.ForWrite)
                If TypeOf ent Is BlockReference Then
                    Dim bref As BlockReference = ent
                    Dim bTR As BlockTableRecord = trans.GetObject(bref.BlockTableRecord, OpenMode.ForWrite)
                    If bTR.IsFromExternalReference Then
                        If bTR.PathName.Length > 0 Then
                            Dim nPath = bTR.PathName

                            If Not File.Exists(nPath) Then
                                nPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(doc.Name), nPath)
                            End If

                            If File.Exists(nPath) Then

                                Dim failedIDs As New ObjectIdCollection

                                Dim xdb As New Database(False, True)
                                xdb.ReadDwgFile(nPath, IO.FileShare.ReadWrite, False, "")

                                Dim xTrans = xdb.TransactionManager.StartTransaction

                                Dim BT As BlockTable = xTrans.GetObject(xdb.BlockTableId, OpenMode.ForWrite, False, True)
                                For Each bid As ObjectId In BT
                                    Dim xBTR As BlockTableRecord = xTrans.GetObject(bid, OpenMode.ForWrite, False, True)
                                    For Each id2 As ObjectId In xBTR
                                        Dim nEnt As Entity = xTrans.GetObject(id2, OpenMode.ForWrite, False, True)
                                        If nEnt.IsAProxy Then

                                            Try

                                                ' If Erase throws, the entity's id is collected
                                                ' instead, and it is handled after the transaction.
                                                nEnt.Erase()

                                            Catch ex As Exception
                                                failedIDs.Add(id2)
                                            End Try

                                        End If
                                    Next
                                Next

                                xTrans.Commit()
                                xTrans.Dispose()

                                If failedIDs.Count > 0 Then
                                    For Each fID As ObjectId In failedIDs
                                        ' HandOverTo gives the empty DBPoint the proxy's ObjectId
                                        ' and handle, so the proxy leaves the database while
                                        ' references to that id stay valid. Close finishes the
                                        ' Open done outside any transaction.
                                        Dim dbObj As DBObject = fID.Open(OpenMode.ForWrite)
                                        Dim pt As New DBPoint
                                        dbObj.HandOverTo(pt, False, False)
                                        pt.Close()
                                    Next
                                End If

                                ' The suffix is "_NoProxy" followed by the date and the hour and
                                ' minute. Repeated runs therefore write new files, except within
                                ' the same minute.
                                Dim path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(nPath), System.IO.Path.GetFileNameWithoutExtension(nPath) & "_NoProxy" & Now.ToString("yyyyMMdd_HHmm") & ".dwg")
                                xdb.SaveAs(path, DwgVersion.AC1027)
                                xdb.Dispose()
                                bTR.PathName = path

                                If Not xrefIDs.Contains(bTR.Id) Then
                                    xrefIDs.Add(bTR.Id)
                                End If

                            End If

                        End If
                    End If
                End If
            Next

            trans.Commit()
            trans.Dispose()

            doc.Database.ReloadXrefs(xrefIDs)

            doc.Editor.UpdateScreen()

            DocLock.Dispose()

        Catch ex As Exception
            MsgBox("Fehler beim löschen von Proxyobjekten" & ControlChars.CrLf & ControlChars.CrLf & ex.Message)
            If Not trans Is Nothing Then trans.Dispose()
            If Not DocLock Is Nothing Then DocLock.Dispose()
        End Try
    End Sub

    Private Sub cmd_LayerFreezeXRefs_Click(sender As Object, e As EventArgs) Handles cmd_LayerFreezeXRefs.Click
        ' Freezing across all xrefs is done by cMain.TORTERIO_XRefLayerFreeze.
        cMain.TORTERIO_XRefLayerFreeze()
    End Sub
End Class
