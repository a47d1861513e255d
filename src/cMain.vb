' Registers two AutoCAD commands and a layer-highlight helper. ZalnoVelLoad builds the palette set
' with its main and layer panels once and shows it. TORTERIO_XRefLayerFreeze loops over nested
' picks and, for xref-dependent layers, freezes the picked layer and every same-named layer from
' any xref. Both commands first call the registration check and do nothing when it returns False.
' TORTERIOHighlightDetaillayer keeps one shared cOverruleXRef whose Layers2HighLight collection it
' fills from picks, trims or replaces, regenerating the drawing afterwards.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

Public Class cMain

    ''' <summary>
    ''' Shared so the palette and its controls survive between command calls; they are created at
    ''' most once while the assembly is loaded.
    ''' </summary>
    Private Shared WithEvents pZalnoVelPalette As PaletteSet
    Private Shared pUC_MainUI As UC_Main
    Private Shared pUC_Layertrans As UC_Layertrans
    ''' <summary>
    ''' Public shared instance, so other code reaches one highlight helper; its overrule is itself
    ''' held in a shared field.
    ''' </summary>
    Public Shared torterio_HighLight As New TORTERIOHighlightDetaillayer
    <CommandMethod("ZalnoVelLoad")> _
    Public Shared Sub ZalnoVelLoad()
        Dim fi As New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim lreg As Boolean
        ' The assembly file's last write date, formatted yyyyMMdd, goes to the registration check;
        ' when it returns False the command ends without a message.
        lreg = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered("ZalnoVel", "50", "1", fi.LastWriteTime.ToString("yyyyMMdd"), False, False, "", False)
        If lreg = True Then
            ' Built only on the first run; later runs just show the existing set again.
            If pZalnoVelPalette Is Nothing Then
                pZalnoVelPalette = New PaletteSet("ZalnoVel", New Guid("35C40A38-B314-464E-9FBA-F689BEB13550"))
                pZalnoVelPalette.MinimumSize = New System.Drawing.Size(250, 400)
                pUC_MainUI = New UC_Main()
                pZalnoVelPalette.Add("Main", pUC_MainUI)
                pUC_Layertrans = New UC_Layertrans
                pZalnoVelPalette.Add("Layer", pUC_Layertrans)
            End If
            pZalnoVelPalette.Visible = True
        Else
        End If
    End Sub
    <CommandMethod("TORTERIO_XRefLayerFreeze")> _
    Public Shared Sub TORTERIO_XRefLayerFreeze()
        Dim fi As New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim lreg As Boolean
        lreg = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered("ZalnoVel", "50", "1", fi.LastWriteTime.ToString("yyyyMMdd"), False, False, "", False)
        If lreg = True Then
            Dim tTransaction As Transaction = Nothing
            Dim tDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim tDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
            tDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Try
                ' Each pass handles one pick; the loop ends only when the prompt returns anything
                ' but OK, such as Escape or Enter.
                Dim tRunwhile As Boolean = True
                While tRunwhile = True
                    ' The lock is taken per pick and released at the end of the same pass.
                    tDocLock = tDoc.LockDocument

                    Dim tSelectionRes As Autodesk.AutoCAD.EditorInput.PromptNestedEntityResult
                    ' GetNestedEntity reaches entities inside block references and xrefs, whose
                    ' layers carry the xref prefix.
                    tSelectionRes = tDoc.Editor.GetNestedEntity("Zu frierenden Layer wählen")

                    If tSelectionRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                        tTransaction = tDoc.TransactionManager.StartTransaction()
                        Dim tEnt As Entity = CType(tTransaction.GetObject(tSelectionRes.ObjectId, OpenMode.ForRead), Entity)
                        ' openErased False and forceOpenOnLockedLayer True, so a locked layer can
                        ' still be opened and frozen.
                        Dim tLayer As LayerTableRecord = CType(tTransaction.GetObject(tEnt.LayerId, OpenMode.ForWrite, False, True), LayerTableRecord)
                        Dim tLayername As String = tLayer.Name
                        ' Xref-dependent names carry the xref name before "|", e.g. "Site|Walls";
                        ' a local layer name has no "|" and the transaction is committed
                        ' unchanged.
                        If tLayername.Contains("|") Then
                            ' Index 1 is the text after the first "|", "Walls" in the example.
                            Dim tLayernameNew As String = tLayer.Name.Split("|"c)(1)
                            tLayer.IsFrozen = True
                            Dim pLayerTable As LayerTable = CType(tTransaction.GetObject(tDoc.Database.LayerTableId, OpenMode.ForWrite, False, True), LayerTable)
                            For Each tLayerId As ObjectId In pLayerTable
                                Dim layer As LayerTableRecord = CType(tTransaction.GetObject(tLayerId, OpenMode.ForWrite, False, True), LayerTableRecord)
                                ' Like with "*|walls" matches every lower-cased name ending in
                                ' "|walls", so "Site|Walls" and "Plan|WALLS" freeze while a local
                                ' "Walls" does not.
                                If layer.Name.ToLower Like "*|" & tLayernameNew.ToLower Then
                                    layer.IsFrozen = True
                                End If
                            Next
                        End If
                        ' Committed and disposed per pick; setting the variable to Nothing keeps
                        ' the Catch and Finally from disposing it again.
                        tTransaction.Commit()
                        tTransaction.Dispose()
                        tTransaction = Nothing
                    Else
                        tRunwhile = False
                    End If
                    tDocLock.Dispose()
                    tDocLock = Nothing
                End While
            Catch ex As System.Exception
                ' An error ends the whole loop: the open transaction and lock are disposed and the
                ' message is shown.
                If tTransaction IsNot Nothing Then
                    tTransaction.Dispose()
                End If
                If tDocLock IsNot Nothing Then
                    tDocLock.Dispose()
                End If
                MsgBox("Es ist ein Fehler beim Frieren der Layer aufgetreten." & _
                vbNewLine & _
                vbNewLine & _
                vbNewLine & _
                ex.Message)
            Finally
                If tTransaction IsNot Nothing Then
                    tTransaction.Dispose()
                End If
                If tDocLock IsNot Nothing Then
                    tDocLock.Dispose()
                End If
            End Try
        Else
        End If
        
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when there is no active document.
    ''' </summary>
    Private Shared Function getEditor() As Editor
        getEditor = Nothing
        Try
            getEditor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Catch ex As System.Exception
            getEditor = Nothing
        End Try

    End Function

  
End Class

Public Class TORTERIOHighlightDetaillayer
    ''' <summary>
    ''' Shared across all instances; created lazily by LayerIsolate and replaced by ClearHighlight.
    ''' </summary>
    Private Shared pOverRule As cOverruleXRef


    ''' <summary>
    ''' Each pick adds the picked entity's layer name to the highlight set. Regen redraws the
    ''' drawing so the overrule shows the new layers. Returns the picked layer names.
    ''' </summary>
    Public Function LayerIsolate() As String()
        Dim tTransaction As Transaction = Nothing
        Dim tDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Try
            Dim tLayerNames As New System.Collections.Specialized.StringCollection()
            Dim tDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            ' One transaction spans every pick; entities are only opened for read within it, and
            ' it is committed after the loop.
            tTransaction = tDoc.TransactionManager.StartTransaction()
            If pOverRule Is Nothing Then
                pOverRule = New cOverruleXRef
            End If
            Dim tRunwhile As Boolean = True
            While tRunwhile = True
                Dim tSelectionRes As PromptNestedEntityResult = tDoc.Editor.GetNestedEntity("Element auf gewünschtem Layer wählen")
                If tSelectionRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                    Dim tEnt As Entity = CType(tTransaction.GetObject(tSelectionRes.ObjectId, OpenMode.ForRead), Entity)
                    pOverRule.Layers2HighLight.Add(tEnt.Layer)
                    ' StringCollection keeps duplicates, so picking the same layer twice returns
                    ' its name twice.
                    tLayerNames.Add(tEnt.Layer)
                Else
                    tRunwhile = False
                End If
            End While
            tDoc.Editor.Regen()

            tTransaction.Commit()
            tTransaction.Dispose()
            Return tLayerNames.Cast(Of String).ToArray()
        Catch ex As System.Exception
            If tTransaction IsNot Nothing Then
                tTransaction.Dispose()
            End If
            If tDocLock IsNot Nothing Then
                tDocLock.Dispose()
            End If
            MsgBox("Es ist ein Fehler beim Isolieren der Layer aufgetreten." & vbNewLine & vbNewLine & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Errors, including a Nothing overrule before any LayerIsolate call, are swallowed; no Return
    ''' is reached, so the result is always Nothing.
    ''' </summary>
    Public Function RemoveLayer2Hightlight(ByVal Lay2Remove As String) As String
        Try
            pOverRule.Layers2HighLight.Remove(Lay2Remove)
        Catch ex As System.Exception
        End Try
    End Function
    ''' <summary>
    ''' myFinalize runs on the old overrule before a fresh empty one replaces it, then a regen
    ''' redraws the drawing; this works even if LayerIsolate never ran, and the result is Nothing.
    ''' </summary>
    Public Function ClearHighlight()
        If pOverRule IsNot Nothing Then
            pOverRule.myFinalize()
        End If
        pOverRule = New cOverruleXRef
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()

    End Function
End Class
