<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_Layertrans
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.dg_Layertable = New System.Windows.Forms.DataGridView()
        Me.Layername = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Lineweight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Color = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Linetype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Objecttype = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NewLayername = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeleteObjects = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.txt_LayerCode = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmd_GenLayerName = New System.Windows.Forms.Button()
        Me.cmd_GenLayers = New System.Windows.Forms.Button()
        Me.cmd_SaveLayerNames = New System.Windows.Forms.Button()
        Me.cmd_LoadLayerNames = New System.Windows.Forms.Button()
        Me.chk_Lineweight2ByLayer = New System.Windows.Forms.CheckBox()
        Me.chk_Linetype2ByLayer = New System.Windows.Forms.CheckBox()
        Me.chk_Color2ByLayer = New System.Windows.Forms.CheckBox()
        Me.chk_DoPurge = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdClearList = New System.Windows.Forms.Button()
        Me.cmdSelectElementForList = New System.Windows.Forms.Button()
        CType(Me.dg_Layertable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUpdate.Location = New System.Drawing.Point(389, 7)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(75, 23)
        Me.cmdUpdate.TabIndex = 2
        Me.cmdUpdate.Text = "Aktualisieren"
        Me.cmdUpdate.UseVisualStyleBackColor = True
        '
        'dg_Layertable
        '
        Me.dg_Layertable.AllowUserToAddRows = False
        Me.dg_Layertable.AllowUserToDeleteRows = False
        Me.dg_Layertable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dg_Layertable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg_Layertable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Layername, Me.Lineweight, Me.Color, Me.Linetype, Me.Objecttype, Me.NewLayername, Me.DeleteObjects})
        Me.dg_Layertable.Location = New System.Drawing.Point(3, 65)
        Me.dg_Layertable.Name = "dg_Layertable"
        Me.dg_Layertable.Size = New System.Drawing.Size(458, 660)
        Me.dg_Layertable.TabIndex = 3
        '
        'Layername
        '
        Me.Layername.DataPropertyName = "Layername"
        Me.Layername.HeaderText = "Layername"
        Me.Layername.Name = "Layername"
        '
        'Lineweight
        '
        Me.Lineweight.DataPropertyName = "Lineweight"
        Me.Lineweight.HeaderText = "Lineweight"
        Me.Lineweight.Name = "Lineweight"
        '
        'Color
        '
        Me.Color.DataPropertyName = "Color"
        Me.Color.HeaderText = "Color"
        Me.Color.Name = "Color"
        '
        'Linetype
        '
        Me.Linetype.DataPropertyName = "Linetype"
        Me.Linetype.HeaderText = "Linetype"
        Me.Linetype.Name = "Linetype"
        '
        'Objecttype
        '
        Me.Objecttype.DataPropertyName = "Objecttype"
        Me.Objecttype.HeaderText = "Objecttype"
        Me.Objecttype.Name = "Objecttype"
        '
        'NewLayername
        '
        Me.NewLayername.DataPropertyName = "NewLayername"
        Me.NewLayername.HeaderText = "NewLayername"
        Me.NewLayername.Name = "NewLayername"
        '
        'DeleteObjects
        '
        Me.DeleteObjects.DataPropertyName = "DeleteObjects"
        Me.DeleteObjects.HeaderText = "Löschen"
        Me.DeleteObjects.Name = "DeleteObjects"
        '
        'txt_LayerCode
        '
        Me.txt_LayerCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_LayerCode.Location = New System.Drawing.Point(83, 725)
        Me.txt_LayerCode.Name = "txt_LayerCode"
        Me.txt_LayerCode.Size = New System.Drawing.Size(292, 20)
        Me.txt_LayerCode.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 728)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Layercode"
        '
        'cmd_GenLayerName
        '
        Me.cmd_GenLayerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_GenLayerName.Location = New System.Drawing.Point(386, 725)
        Me.cmd_GenLayerName.Name = "cmd_GenLayerName"
        Me.cmd_GenLayerName.Size = New System.Drawing.Size(78, 23)
        Me.cmd_GenLayerName.TabIndex = 6
        Me.cmd_GenLayerName.Text = "Generieren"
        Me.cmd_GenLayerName.UseVisualStyleBackColor = True
        '
        'cmd_GenLayers
        '
        Me.cmd_GenLayers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmd_GenLayers.Location = New System.Drawing.Point(386, 818)
        Me.cmd_GenLayers.Name = "cmd_GenLayers"
        Me.cmd_GenLayers.Size = New System.Drawing.Size(75, 23)
        Me.cmd_GenLayers.TabIndex = 7
        Me.cmd_GenLayers.Text = "Ausführen"
        Me.cmd_GenLayers.UseVisualStyleBackColor = True
        '
        'cmd_SaveLayerNames
        '
        Me.cmd_SaveLayerNames.Location = New System.Drawing.Point(3, 7)
        Me.cmd_SaveLayerNames.Name = "cmd_SaveLayerNames"
        Me.cmd_SaveLayerNames.Size = New System.Drawing.Size(67, 23)
        Me.cmd_SaveLayerNames.TabIndex = 8
        Me.cmd_SaveLayerNames.Text = "Speichern"
        Me.cmd_SaveLayerNames.UseVisualStyleBackColor = True
        '
        'cmd_LoadLayerNames
        '
        Me.cmd_LoadLayerNames.Location = New System.Drawing.Point(76, 7)
        Me.cmd_LoadLayerNames.Name = "cmd_LoadLayerNames"
        Me.cmd_LoadLayerNames.Size = New System.Drawing.Size(67, 23)
        Me.cmd_LoadLayerNames.TabIndex = 10
        Me.cmd_LoadLayerNames.Text = "Laden"
        Me.cmd_LoadLayerNames.UseVisualStyleBackColor = True
        '
        'chk_Lineweight2ByLayer
        '
        Me.chk_Lineweight2ByLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_Lineweight2ByLayer.AutoSize = True
        Me.chk_Lineweight2ByLayer.Checked = My.MySettings.Default.as_Lineweight2ByLayer
        Me.chk_Lineweight2ByLayer.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "as_Lineweight2ByLayer", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chk_Lineweight2ByLayer.Location = New System.Drawing.Point(6, 795)
        Me.chk_Lineweight2ByLayer.Name = "chk_Lineweight2ByLayer"
        Me.chk_Lineweight2ByLayer.Size = New System.Drawing.Size(149, 17)
        Me.chk_Lineweight2ByLayer.TabIndex = 9
        Me.chk_Lineweight2ByLayer.Text = "Linienstärke auf VonLayer"
        Me.chk_Lineweight2ByLayer.UseVisualStyleBackColor = True
        '
        'chk_Linetype2ByLayer
        '
        Me.chk_Linetype2ByLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_Linetype2ByLayer.AutoSize = True
        Me.chk_Linetype2ByLayer.Checked = My.MySettings.Default.as_LineType2ByLayer
        Me.chk_Linetype2ByLayer.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "as_LineType2ByLayer", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chk_Linetype2ByLayer.Location = New System.Drawing.Point(6, 774)
        Me.chk_Linetype2ByLayer.Name = "chk_Linetype2ByLayer"
        Me.chk_Linetype2ByLayer.Size = New System.Drawing.Size(134, 17)
        Me.chk_Linetype2ByLayer.TabIndex = 9
        Me.chk_Linetype2ByLayer.Text = "Linientyp auf VonLayer"
        Me.chk_Linetype2ByLayer.UseVisualStyleBackColor = True
        '
        'chk_Color2ByLayer
        '
        Me.chk_Color2ByLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_Color2ByLayer.AutoSize = True
        Me.chk_Color2ByLayer.Checked = My.MySettings.Default.as_Color2ByLayer
        Me.chk_Color2ByLayer.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "as_Color2ByLayer", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chk_Color2ByLayer.Location = New System.Drawing.Point(6, 751)
        Me.chk_Color2ByLayer.Name = "chk_Color2ByLayer"
        Me.chk_Color2ByLayer.Size = New System.Drawing.Size(119, 17)
        Me.chk_Color2ByLayer.TabIndex = 9
        Me.chk_Color2ByLayer.Text = "Farbe auf VonLayer"
        Me.chk_Color2ByLayer.UseVisualStyleBackColor = True
        '
        'chk_DoPurge
        '
        Me.chk_DoPurge.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chk_DoPurge.AutoSize = True
        Me.chk_DoPurge.Checked = My.MySettings.Default.as_DoLayerPurge
        Me.chk_DoPurge.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "as_DoLayerPurge", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.chk_DoPurge.Location = New System.Drawing.Point(6, 818)
        Me.chk_DoPurge.Name = "chk_DoPurge"
        Me.chk_DoPurge.Size = New System.Drawing.Size(188, 17)
        Me.chk_DoPurge.TabIndex = 9
        Me.chk_DoPurge.Text = "Bereinigen nach Layerbearbeitung"
        Me.chk_DoPurge.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label2.Location = New System.Drawing.Point(280, 751)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 52)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "%LAYERNAME%" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "%LINEWEIGHT%" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "%LINETYPE%" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "%COLOR%"
        '
        'cmdClearList
        '
        Me.cmdClearList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClearList.Location = New System.Drawing.Point(308, 7)
        Me.cmdClearList.Name = "cmdClearList"
        Me.cmdClearList.Size = New System.Drawing.Size(75, 23)
        Me.cmdClearList.TabIndex = 12
        Me.cmdClearList.Text = "Liste Leeren"
        Me.cmdClearList.UseVisualStyleBackColor = True
        '
        'cmdSelectElementForList
        '
        Me.cmdSelectElementForList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectElementForList.Location = New System.Drawing.Point(308, 36)
        Me.cmdSelectElementForList.Name = "cmdSelectElementForList"
        Me.cmdSelectElementForList.Size = New System.Drawing.Size(153, 23)
        Me.cmdSelectElementForList.TabIndex = 13
        Me.cmdSelectElementForList.Text = "Elemente wählen"
        Me.cmdSelectElementForList.UseVisualStyleBackColor = True
        '
        'UC_Layertrans
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdSelectElementForList)
        Me.Controls.Add(Me.cmdClearList)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmd_LoadLayerNames)
        Me.Controls.Add(Me.chk_Lineweight2ByLayer)
        Me.Controls.Add(Me.chk_Linetype2ByLayer)
        Me.Controls.Add(Me.chk_Color2ByLayer)
        Me.Controls.Add(Me.chk_DoPurge)
        Me.Controls.Add(Me.cmd_SaveLayerNames)
        Me.Controls.Add(Me.cmd_GenLayers)
        Me.Controls.Add(Me.cmd_GenLayerName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt_LayerCode)
        Me.Controls.Add(Me.dg_Layertable)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Name = "UC_Layertrans"
        Me.Size = New System.Drawing.Size(464, 844)
        CType(Me.dg_Layertable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents dg_Layertable As System.Windows.Forms.DataGridView
    Friend WithEvents txt_LayerCode As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmd_GenLayerName As System.Windows.Forms.Button
    Friend WithEvents cmd_GenLayers As System.Windows.Forms.Button
    Friend WithEvents cmd_SaveLayerNames As System.Windows.Forms.Button
    Friend WithEvents chk_DoPurge As System.Windows.Forms.CheckBox
    Friend WithEvents cmd_LoadLayerNames As System.Windows.Forms.Button
    Friend WithEvents chk_Color2ByLayer As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Linetype2ByLayer As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Lineweight2ByLayer As System.Windows.Forms.CheckBox
    Friend WithEvents Layername As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Lineweight As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Color As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Linetype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Objecttype As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NewLayername As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeleteObjects As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdClearList As System.Windows.Forms.Button
    Friend WithEvents cmdSelectElementForList As System.Windows.Forms.Button

End Class
