' Collects a cACADElementInfo for each entity of the active drawing, after a registration check
' tied to the last write date of the assembly file. Model space is read first, then the other
' non-xref blocks of the block table. All of it happens in one read transaction that is disposed
' without a commit.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Module mReadLayerInfos

    ''' <summary>
    ''' Returns Nothing when not registered or when an error occurs. Otherwise it returns one
    ''' cACADElementInfo for each model-space entity, and one for each entity of every other
    ''' non-xref block in the document's database.
    ''' </summary>
    Function ReadLayerinfos() As List(Of cACADElementInfo)

        Dim mFileInfo As New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' A failed check returns Nothing before any document is opened or locked.
        If TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered("ZalnoVel", "50", "1", mFileInfo.LastWriteTime.ToString("yyyyMMdd"), False, True, "", False) = False Then
            ReadLayerinfos = Nothing
            Exit Function
        End If
        '================Aufruf Phase

        Dim mTransaction As Transaction = Nothing
        Dim mDocumentLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Try
            Dim mDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument()
            ' The transaction starts before the lock is taken; the Finally block releases both,
            ' transaction first.
            mTransaction = mDocument.Database.TransactionManager.StartTransaction
            mDocumentLock = mDocument.LockDocument
            Dim mBTR As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(mTransaction, mDocument.Database, OpenMode.ForRead)
            Dim mElementInfos As New List(Of cACADElementInfo)
            For Each mEntID As ObjectId In mBTR
                Dim mEntity As Entity = mTransaction.GetObject(mEntID, OpenMode.ForRead)
                Dim mElementInfo As New cACADElementInfo(mEntity)
                mElementInfos.Add(mElementInfo)
            Next


            Dim mBT As BlockTable = mTransaction.GetObject(mDocument.Database.BlockTableId, OpenMode.ForRead)
            For Each mBTId As ObjectId In mBT
                Dim mBlock As BlockTableRecord = mTransaction.GetObject(mBTId, OpenMode.ForRead)

                ' Xref block records are skipped entirely.
                If Not mBlock.IsFromExternalReference AndAlso mBTId <> mBTR.ObjectId Then
                    If mBlock.Database.Filename = mDocument.Database.Filename Then
                        If mBlock.Database.Filename.Contains("R041") Then
                            Diagnostics.Debug.Print("")
                        End If
                        ' Model space, read above, is left out here. Entities of paper space and block
                        ' definitions are included.
                        For Each mEntID As ObjectId In mBlock
                            Dim mEntity As Entity = mTransaction.GetObject(mEntID, OpenMode.ForRead)
                            Dim mElementInfo As New cACADElementInfo(mEntity)
                            mElementInfos.Add(mElementInfo)
                        Next
                    End If
                End If
            Next

            ReadLayerinfos = mElementInfos

        Catch ex As Exception
            ' The full exception text, stack included, is shown. The function then returns
            ' Nothing, because its return value was never assigned.
            MsgBox("Es ist folgender Fehler aufgetreten:" & vbCrLf & ex.ToString)
        Finally
            ' Disposing without Commit is enough, since nothing was opened for write.
            If mTransaction IsNot Nothing Then mTransaction.Dispose()
            If mDocumentLock IsNot Nothing Then mDocumentLock.Dispose()
        End Try

    End Function

End Module
