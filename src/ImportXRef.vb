' Copies the content of xrefs referenced from model space into the active drawing, keeping only
' entities on layers that are not frozen in the host. LoadViewFromXRefs first records the thawed
' layer names and the blocks that already exist. It then passes each xref instance's path and
' transform to LoadFromFile, which reads the file into a side database and clones the matching
' entities. Afterwards, blocks that appeared during the import lose their entities on layers
' outside the recorded list, and layers unlocked at the start are locked again.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Public Module ImportXRef

    ''' <summary>
    ''' Returns True once the loads and the cleanup are committed. An exception shows a message box,
    ''' disposes the open transaction and lock, and returns False. The one document lock spans every
    ''' transaction the method starts.
    ''' </summary>
    Public Function LoadViewFromXRefs() As Boolean
        Dim mTransaction As Transaction = Nothing
        Dim mDocumentLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Try
            Dim mDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument()
            mDocumentLock = mDocument.LockDocument
            mTransaction = mDocument.Database.TransactionManager.StartTransaction
            Dim mBTR As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(mTransaction, mDocument.Database, OpenMode.ForWrite)
            Dim mLayerTable As Autodesk.AutoCAD.DatabaseServices.LayerTable = mTransaction.GetObject(mDocument.Database.LayerTableId, OpenMode.ForWrite)
            '============================Alle Layer temporär entsperren und die aktiven layer merken.
            Dim mLockedLayer As New System.Collections.Specialized.StringCollection
            ' Semicolon-separated names of layers that are not frozen; layers that are only
            ' switched off still count. For an xref-dependent name the segment after the first bar
            ' is kept, so Plan|Walls adds Walls; and can match the unprefixed layer names of the
            ' file read later.
            Dim mActLayer As String = ""
            For Each mLayerTabellenID As Autodesk.AutoCAD.DatabaseServices.ObjectId In mLayerTable
                Dim mLayerTabellenRecord As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord = mTransaction.GetObject(mLayerTabellenID, OpenMode.ForWrite)
                '---- Layer Sperrung temporär auflösen
                If mLayerTabellenRecord.IsLocked Then
                    mLayerTabellenRecord.IsLocked = False
                    mLockedLayer.Add(mLayerTabellenRecord.Name)
                End If
                '----- Status merken
                If mLayerTabellenRecord.IsFrozen = False Then
                    If mLayerTabellenRecord.Name.Contains("|") Then
                        mActLayer &= mLayerTabellenRecord.Name.Split("|")(1) & ";"
                    Else
                        mActLayer &= mLayerTabellenRecord.Name & ";"
                    End If
                End If
            Next
            '=========================== Eine Liste aller Bloecke, auserhalb von Xreferences erstellen
            Dim mBlkLst As New System.Collections.Specialized.StringDictionary
            Dim mBT As BlockTable = mTransaction.GetObject(mDocument.Database.BlockTableId, OpenMode.ForRead)
            '1. Alle Bloecke Listen, die nicht in einer XRef sind
            For Each mBTId As ObjectId In mBT
                Dim mBlock As BlockTableRecord = mTransaction.GetObject(mBTId, OpenMode.ForRead)
                If mBlock.IsFromExternalReference = False Then
                    mBlkLst.Add(mBlock.Name, mBlock.Name)
                End If
            Next


            ' The ids are taken first: the transaction that opened model space is committed below.
            For Each mEntID As ObjectId In mBTR.Cast(Of ObjectId).ToArray()
                Dim mEnt As Entity = mTransaction.GetObject(mEntID, OpenMode.ForWrite, False, True)
                If TypeOf (mEnt) Is BlockReference Then
                    Dim mBR As BlockReference = mEnt
                    If mBR.BlockTableRecord.IsNull = False Then
                        Dim mRefBlock As BlockTableRecord = mTransaction.GetObject(mBR.BlockTableRecord, OpenMode.ForRead)
                        ' Each reference is loaded on its own, so an xref inserted twice is
                        ' imported twice, once with each transform.
                        If mRefBlock.IsFromExternalReference AndAlso mRefBlock.PathName.Length > 0 Then
                            ' Each xref load runs in its own transaction. Earlier changes are
                            ' committed first, and the load is committed right after, so path and
                            ' transform are read while the reference is still open.
                            Dim mString2Load As String = mRefBlock.PathName
                            ' BlockTransform maps the xref's coordinates into model space.
                            ' LoadFromFile applies it to the clones so that they sit where the
                            ' reference is shown.
                            Dim mXRefMat As Matrix3d = mBR.BlockTransform
                            mTransaction.Commit()
                            mTransaction.Dispose()
                            mTransaction = mDocument.Database.TransactionManager.StartTransaction
                            '<<< Hier muss die prüfung auf relativen Pfad erfolgen
                            '===========
                            ' A path that does not exist as given is treated as relative to the
                            ' folder of the open drawing.
                            If System.IO.File.Exists(mString2Load) = False Then
                                ' Example: for a drawing in folder D with the stored path
                                ' Sub\Part.dwg, the file D\Sub\Part.dwg is read. If that read also
                                ' fails, LoadFromFile swallows the error and this xref adds
                                ' nothing.
                                mString2Load = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(mDocument.Name), mString2Load)
                            End If
                            '<<<<<=================
                            LoadFromFile(mTransaction, mDocument, mString2Load, mActLayer, "", mXRefMat)
                            mTransaction.Commit()
                            mTransaction.Dispose()
                            mTransaction = mDocument.Database.TransactionManager.StartTransaction
                            ' Forcing collection and finalizers releases what the load left behind
                            ' before the next xref file is read.
                            System.GC.Collect()
                            System.GC.WaitForPendingFinalizers()
                            System.GC.Collect()
                            System.GC.WaitForPendingFinalizers()
                        End If
                    End If
                End If
            Next
            '================================
            mBT = mTransaction.GetObject(mDocument.Database.BlockTableId, OpenMode.ForWrite)
            ' Outer semicolons let each name, first and last included, match as ;Name;. Example:
            ' Walls;Doors; becomes ;Walls;Doors;;, which contains ;Doors; but not ;Door;.
            mActLayer = ";" & mActLayer & ";"
            For Each mBTId As ObjectId In mBT
                Dim mBlock As BlockTableRecord = mTransaction.GetObject(mBTId, OpenMode.ForWrite)
                ' Only blocks created by the import: the xrefs themselves keep their content.
                If mBlkLst.ContainsKey(mBlock.Name) = False AndAlso Not mBlock.IsFromExternalReference Then
                    ' A block whose name existed before the import is left as it is, even if
                    ' cloning changed it. The layer test here is case-sensitive.
                    For Each mEntId As ObjectId In mBlock
                        Dim mENT As Entity = mTransaction.GetObject(mEntId, OpenMode.ForWrite, False, True)
                        If mActLayer.Contains(";" & mENT.Layer & ";") = False Then
                            mENT.Erase()
                        End If
                    Next
                End If
            Next
            '============
            mLayerTable = mTransaction.GetObject(mDocument.Database.LayerTableId, OpenMode.ForWrite)
            ' StringCollection.Contains matches the exact name, and a layer created by the import
            ' stays unlocked.
            For Each mLayerTableRecID As ObjectId In mLayerTable
                Dim mLayerTableRec As LayerTableRecord = mTransaction.GetObject(mLayerTableRecID, OpenMode.ForWrite)
                If mLockedLayer.Contains(mLayerTableRec.Name) Then
                    mLayerTableRec.IsLocked = True
                End If
            Next
            mTransaction.Commit()
            mTransaction.Dispose()
            If mDocumentLock IsNot Nothing Then mDocumentLock.Dispose()
            Return True
        Catch ex As Exception
            MsgBox("Fehler beim Importieren" & vbCrLf & vbCrLf & ex.Message)
            If mTransaction IsNot Nothing Then mTransaction.Dispose()
            If mDocumentLock IsNot Nothing Then mDocumentLock.Dispose()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads filename into a separate database, clones the model-space entities on layers listed in
    ''' Layers into the host's model space, and transforms each clone by XRefmat within ta. Any
    ''' error is caught and ends the method quietly, so the caller moves on to the next xref.
    ''' </summary>
    Private Sub LoadFromFile(ByVal ta As Transaction, ByVal doc As Document, ByVal filename As String, ByVal Layers As String, ByVal LayersDest As String, ByVal XRefmat As Matrix3d)
        Dim db As Database = Nothing
        Dim tr As Transaction = Nothing
        Try
            Layers = ";" & Layers & ";"
            LayersDest = ";" & LayersDest & ";"
            ' Host model space only supplies its ObjectId as the owner of the clones, so read
            ' access is enough.
            Dim mSpace As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(ta, doc.Database, OpenMode.ForRead)

            ' An empty database with no document of its own, ready for ReadDwgFile.
            db = New Database(False, True)
            db.ReadDwgFile(filename, IO.FileShare.ReadWrite, False, "")
            tr = db.TransactionManager.StartTransaction()
            Dim btr As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForRead)
            '         Eine Layer Transformation durchführen

            Dim LayerDictionary As New System.Collections.Specialized.StringDictionary
            Dim LayerLstDest() As String = LayersDest.Split(";")
            Dim LayerLstOrg() As String = Layers.Split(";")
            For i As Integer = 0 To LayerLstOrg.Length - 1
                If LayerLstOrg(i) <> String.Empty Then
                    If LayerLstDest.Length > i Then
                        '<Ziellayer ist definiert
                        LayerDictionary.Add(LayerLstOrg(i), LayerLstDest(i))
                    Else
                        '<Ziel Layer nicht definiert
                        If Not LayerDictionary.ContainsKey(LayerLstOrg(i)) Then
                            LayerDictionary.Add(LayerLstOrg(i), "")
                        End If
                    End If
                End If
            Next



            Dim sourceIds As New ObjectIdCollection()
            ' An entity is selected when its lowercased layer, wrapped in semicolons, occurs in
            ' the lowercased list. Example: Walls matches ;walls; in ;walls;doors;;.
            For Each entId As ObjectId In btr
                If entId.IsValid Then
                    If Not entId.IsErased AndAlso Not entId.IsEffectivelyErased Then

                        Dim ent As Entity = tr.GetObject(entId, OpenMode.ForRead)
                        If (Layers.ToLower.Contains(";" & ent.Layer.ToLower & ";") OrElse (Layers = String.Empty)) Then
                            sourceIds.Add(ent.ObjectId)
                        Else
                            Diagnostics.Debug.Print("")
                        End If
                    End If
                End If
            Next

            Dim map As New IdMapping()
            ' Replace lets same-named symbol table records from the file, such as layers,
            ' overwrite those in the host. The mapping gives the clone of each source id.
            db.WblockCloneObjects(sourceIds, mSpace.ObjectId, map, DuplicateRecordCloning.Replace, False)
            ' Clones are opened in ta, so the transforms are stored with the caller's next Commit.
            ' An id that cannot be mapped or opened is skipped.
            For Each sourceId As ObjectId In sourceIds
                Try
                    Dim dben As Entity = ta.GetObject(map.Lookup(sourceId).Value, OpenMode.ForWrite, False, True)
                    dben.TransformBy(XRefmat)
                Catch ex As Exception

                End Try
            Next
            ' The side transaction is disposed without Commit, since the side database is only
            ' read.
            tr.Dispose()
            db.Dispose()
        Catch ex As Exception
            If tr IsNot Nothing Then tr.Dispose()
            If db IsNot Nothing Then db.Dispose()
        End Try
    End Sub

End Module
