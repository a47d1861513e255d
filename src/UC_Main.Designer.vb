<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_Main
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdIsolateLayer = New System.Windows.Forms.Button()
        Me.cmdUnIsolate = New System.Windows.Forms.Button()
        Me.cmdImportView = New System.Windows.Forms.Button()
        Me.cmd_DetailLayerFreeze = New System.Windows.Forms.Button()
        Me.cmd_CutXRef = New System.Windows.Forms.Button()
        Me.cmd_DetailInfo = New System.Windows.Forms.Button()
        Me.dg_DetaiInfo = New System.Windows.Forms.DataGridView()
        Me.colLayerFrozen = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.BlockFreeze = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Objecttype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Layername = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Blockname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdGenLayerByBlockName = New System.Windows.Forms.Button()
        Me.cmd_DeleteProxyFromXRef = New System.Windows.Forms.Button()
        Me.cmd_LayerFreezeXRefs = New System.Windows.Forms.Button()
        CType(Me.dg_DetaiInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdIsolateLayer
        '
        Me.cmdIsolateLayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdIsolateLayer.BackColor = System.Drawing.Color.DarkRed
        Me.cmdIsolateLayer.Location = New System.Drawing.Point(0, 404)
        Me.cmdIsolateLayer.Name = "cmdIsolateLayer"
        Me.cmdIsolateLayer.Size = New System.Drawing.Size(273, 23)
        Me.cmdIsolateLayer.TabIndex = 0
        Me.cmdIsolateLayer.Text = "Layer isolieren"
        Me.cmdIsolateLayer.UseVisualStyleBackColor = False
        Me.cmdIsolateLayer.Visible = False
        '
        'cmdUnIsolate
        '
        Me.cmdUnIsolate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUnIsolate.BackColor = System.Drawing.Color.DarkRed
        Me.cmdUnIsolate.Location = New System.Drawing.Point(0, 433)
        Me.cmdUnIsolate.Name = "cmdUnIsolate"
        Me.cmdUnIsolate.Size = New System.Drawing.Size(273, 23)
        Me.cmdUnIsolate.TabIndex = 1
        Me.cmdUnIsolate.Text = "Isolierung aufheben"
        Me.cmdUnIsolate.UseVisualStyleBackColor = False
        Me.cmdUnIsolate.Visible = False
        '
        'cmdImportView
        '
        Me.cmdImportView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdImportView.Location = New System.Drawing.Point(0, 375)
        Me.cmdImportView.Name = "cmdImportView"
        Me.cmdImportView.Size = New System.Drawing.Size(273, 23)
        Me.cmdImportView.TabIndex = 2
        Me.cmdImportView.Text = "Elemente aus XRef importieren(Ansicht)"
        Me.cmdImportView.UseVisualStyleBackColor = True
        '
        'cmd_DetailLayerFreeze
        '
        Me.cmd_DetailLayerFreeze.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_DetailLayerFreeze.Location = New System.Drawing.Point(0, 90)
        Me.cmd_DetailLayerFreeze.Name = "cmd_DetailLayerFreeze"
        Me.cmd_DetailLayerFreeze.Size = New System.Drawing.Size(273, 23)
        Me.cmd_DetailLayerFreeze.TabIndex = 3
        Me.cmd_DetailLayerFreeze.Text = "Detaillayer frieren"
        Me.cmd_DetailLayerFreeze.UseVisualStyleBackColor = True
        '
        'cmd_CutXRef
        '
        Me.cmd_CutXRef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_CutXRef.Location = New System.Drawing.Point(0, 32)
        Me.cmd_CutXRef.Name = "cmd_CutXRef"
        Me.cmd_CutXRef.Size = New System.Drawing.Size(273, 23)
        Me.cmd_CutXRef.TabIndex = 4
        Me.cmd_CutXRef.Text = "XRef beschneiden und neu einfügen"
        Me.cmd_CutXRef.UseVisualStyleBackColor = True
        '
        'cmd_DetailInfo
        '
        Me.cmd_DetailInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_DetailInfo.Location = New System.Drawing.Point(0, 148)
        Me.cmd_DetailInfo.Name = "cmd_DetailInfo"
        Me.cmd_DetailInfo.Size = New System.Drawing.Size(273, 23)
        Me.cmd_DetailInfo.TabIndex = 5
        Me.cmd_DetailInfo.Text = "Info DetailObject"
        Me.cmd_DetailInfo.UseVisualStyleBackColor = True
        '
        'dg_DetaiInfo
        '
        Me.dg_DetaiInfo.AllowUserToAddRows = False
        Me.dg_DetaiInfo.AllowUserToDeleteRows = False
        Me.dg_DetaiInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dg_DetaiInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg_DetaiInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLayerFrozen, Me.BlockFreeze, Me.Objecttype, Me.Layername, Me.Blockname})
        Me.dg_DetaiInfo.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dg_DetaiInfo.Location = New System.Drawing.Point(4, 177)
        Me.dg_DetaiInfo.Name = "dg_DetaiInfo"
        Me.dg_DetaiInfo.Size = New System.Drawing.Size(269, 192)
        Me.dg_DetaiInfo.TabIndex = 6
        '
        'colLayerFrozen
        '
        Me.colLayerFrozen.DataPropertyName = "LayerFrozen"
        Me.colLayerFrozen.HeaderText = "Layer Gefroren"
        Me.colLayerFrozen.Name = "colLayerFrozen"
        Me.colLayerFrozen.ReadOnly = True
        Me.colLayerFrozen.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colLayerFrozen.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'BlockFreeze
        '
        Me.BlockFreeze.HeaderText = "Block frieren"
        Me.BlockFreeze.Name = "BlockFreeze"
        Me.BlockFreeze.Text = "Frieren"
        '
        'Objecttype
        '
        Me.Objecttype.DataPropertyName = "Objecttype"
        Me.Objecttype.HeaderText = "Objecttype"
        Me.Objecttype.Name = "Objecttype"
        Me.Objecttype.ReadOnly = True
        '
        'Layername
        '
        Me.Layername.DataPropertyName = "Layername"
        Me.Layername.HeaderText = "Layername"
        Me.Layername.Name = "Layername"
        Me.Layername.ReadOnly = True
        '
        'Blockname
        '
        Me.Blockname.DataPropertyName = "Blockname"
        Me.Blockname.HeaderText = "Blockname"
        Me.Blockname.Name = "Blockname"
        Me.Blockname.ReadOnly = True
        '
        'cmdGenLayerByBlockName
        '
        Me.cmdGenLayerByBlockName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdGenLayerByBlockName.Location = New System.Drawing.Point(0, 61)
        Me.cmdGenLayerByBlockName.Name = "cmdGenLayerByBlockName"
        Me.cmdGenLayerByBlockName.Size = New System.Drawing.Size(273, 23)
        Me.cmdGenLayerByBlockName.TabIndex = 7
        Me.cmdGenLayerByBlockName.Text = "Layer für Blöcke auf Layer 0 erstellen"
        Me.cmdGenLayerByBlockName.UseVisualStyleBackColor = True
        '
        'cmd_DeleteProxyFromXRef
        '
        Me.cmd_DeleteProxyFromXRef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_DeleteProxyFromXRef.Location = New System.Drawing.Point(0, 3)
        Me.cmd_DeleteProxyFromXRef.Name = "cmd_DeleteProxyFromXRef"
        Me.cmd_DeleteProxyFromXRef.Size = New System.Drawing.Size(273, 23)
        Me.cmd_DeleteProxyFromXRef.TabIndex = 8
        Me.cmd_DeleteProxyFromXRef.Text = "Proxyobjekte in XRefs löschen"
        Me.cmd_DeleteProxyFromXRef.UseVisualStyleBackColor = True
        '
        'cmd_LayerFreezeXRefs
        '
        Me.cmd_LayerFreezeXRefs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_LayerFreezeXRefs.Location = New System.Drawing.Point(0, 119)
        Me.cmd_LayerFreezeXRefs.Name = "cmd_LayerFreezeXRefs"
        Me.cmd_LayerFreezeXRefs.Size = New System.Drawing.Size(273, 23)
        Me.cmd_LayerFreezeXRefs.TabIndex = 9
        Me.cmd_LayerFreezeXRefs.Text = "Detaillayer frieren(Alle XRefs)"
        Me.cmd_LayerFreezeXRefs.UseVisualStyleBackColor = True
        '
        'UC_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmd_LayerFreezeXRefs)
        Me.Controls.Add(Me.cmd_DeleteProxyFromXRef)
        Me.Controls.Add(Me.cmdGenLayerByBlockName)
        Me.Controls.Add(Me.dg_DetaiInfo)
        Me.Controls.Add(Me.cmd_DetailInfo)
        Me.Controls.Add(Me.cmd_CutXRef)
        Me.Controls.Add(Me.cmd_DetailLayerFreeze)
        Me.Controls.Add(Me.cmdImportView)
        Me.Controls.Add(Me.cmdUnIsolate)
        Me.Controls.Add(Me.cmdIsolateLayer)
        Me.Name = "UC_Main"
        Me.Size = New System.Drawing.Size(276, 594)
        CType(Me.dg_DetaiInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdIsolateLayer As System.Windows.Forms.Button
    Friend WithEvents cmdUnIsolate As System.Windows.Forms.Button
    Friend WithEvents cmdImportView As System.Windows.Forms.Button
    Friend WithEvents cmd_DetailLayerFreeze As System.Windows.Forms.Button
    Friend WithEvents cmd_CutXRef As System.Windows.Forms.Button
    Friend WithEvents cmd_DetailInfo As System.Windows.Forms.Button
    Friend WithEvents dg_DetaiInfo As System.Windows.Forms.DataGridView
    Friend WithEvents cmdGenLayerByBlockName As System.Windows.Forms.Button
    Friend WithEvents cmd_DeleteProxyFromXRef As System.Windows.Forms.Button
    Friend WithEvents colLayerFrozen As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents BlockFreeze As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents Objecttype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Layername As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Blockname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmd_LayerFreezeXRefs As System.Windows.Forms.Button
End Class
