<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAbout
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblVersion As System.Windows.Forms.Label
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Label8 As System.Windows.Forms.Label
	Public WithEvents Label9 As System.Windows.Forms.Label
	Public WithEvents lblSignsysTitle As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.lblVersion = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.lblSignsysTitle = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.dgrAboutInfo = New System.Windows.Forms.DataGridView()
    Me.KeyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.ValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.DtAboutGridBindingSource = New System.Windows.Forms.BindingSource(Me.components)
    Me.AboutGrid = New AboutGrid()
    Me.lblWebSite = New System.Windows.Forms.LinkLabel()
    CType(Me.dgrAboutInfo, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DtAboutGridBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.AboutGrid, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'lblVersion
    '
    Me.lblVersion.AutoSize = True
    Me.lblVersion.BackColor = System.Drawing.Color.Transparent
    Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblVersion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblVersion.Location = New System.Drawing.Point(12, 31)
    Me.lblVersion.Name = "lblVersion"
    Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblVersion.Size = New System.Drawing.Size(49, 13)
    Me.lblVersion.TabIndex = 26
    Me.lblVersion.Text = "Version"
    '
    'Label6
    '
    Me.Label6.BackColor = System.Drawing.Color.Transparent
    Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
    Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label6.ForeColor = System.Drawing.SystemColors.WindowText
    Me.Label6.Location = New System.Drawing.Point(12, 107)
    Me.Label6.Name = "Label6"
    Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Label6.Size = New System.Drawing.Size(267, 16)
    Me.Label6.TabIndex = 10
    Me.Label6.Text = "Ejemplo Sistemas S.A."
    '
    'Label7
    '
    Me.Label7.BackColor = System.Drawing.Color.Transparent
    Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
    Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label7.ForeColor = System.Drawing.SystemColors.WindowText
    Me.Label7.Location = New System.Drawing.Point(12, 123)
    Me.Label7.Name = "Label7"
    Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Label7.Size = New System.Drawing.Size(267, 16)
    Me.Label7.TabIndex = 9
    Me.Label7.Text = "Calle Ejemplo 100 Piso 1 Of 1"
    '
    'Label8
    '
    Me.Label8.BackColor = System.Drawing.Color.Transparent
    Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
    Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label8.ForeColor = System.Drawing.SystemColors.WindowText
    Me.Label8.Location = New System.Drawing.Point(12, 139)
    Me.Label8.Name = "Label8"
    Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Label8.Size = New System.Drawing.Size(267, 16)
    Me.Label8.TabIndex = 8
    Me.Label8.Text = "C1000AAA - Ciudad Ejemplo - Argentina"
    '
    'Label9
    '
    Me.Label9.BackColor = System.Drawing.Color.Transparent
    Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
    Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label9.ForeColor = System.Drawing.SystemColors.WindowText
    Me.Label9.Location = New System.Drawing.Point(12, 155)
    Me.Label9.Name = "Label9"
    Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Label9.Size = New System.Drawing.Size(267, 16)
    Me.Label9.TabIndex = 7
    Me.Label9.Text = "+54 (11) 0000-0000"
    '
    'lblSignsysTitle
    '
    Me.lblSignsysTitle.AutoSize = True
    Me.lblSignsysTitle.BackColor = System.Drawing.Color.Transparent
    Me.lblSignsysTitle.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblSignsysTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSignsysTitle.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblSignsysTitle.Location = New System.Drawing.Point(12, 9)
    Me.lblSignsysTitle.Name = "lblSignsysTitle"
    Me.lblSignsysTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblSignsysTitle.Size = New System.Drawing.Size(239, 13)
    Me.lblSignsysTitle.TabIndex = 1
    Me.lblSignsysTitle.Text = "Sistema de Digitalización de Documentos"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.BackColor = System.Drawing.Color.Transparent
    Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
    Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Label3.Location = New System.Drawing.Point(12, 58)
    Me.Label3.Name = "Label3"
    Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.Label3.Size = New System.Drawing.Size(256, 13)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Copyright © 1994-2008 by Ejemplo Sistemas S.A. Rep. Argentina"
    '
    'dgrAboutInfo
    '
    Me.dgrAboutInfo.AllowUserToAddRows = False
    Me.dgrAboutInfo.AllowUserToDeleteRows = False
    Me.dgrAboutInfo.AllowUserToResizeColumns = False
    Me.dgrAboutInfo.AllowUserToResizeRows = False
    Me.dgrAboutInfo.AutoGenerateColumns = False
    Me.dgrAboutInfo.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
    Me.dgrAboutInfo.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
    Me.dgrAboutInfo.BackgroundColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.dgrAboutInfo.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
    Me.dgrAboutInfo.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
    Me.dgrAboutInfo.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
    Me.dgrAboutInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.dgrAboutInfo.ColumnHeadersVisible = False
    Me.dgrAboutInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.KeyDataGridViewTextBoxColumn, Me.ValueDataGridViewTextBoxColumn})
    Me.dgrAboutInfo.DataSource = Me.DtAboutGridBindingSource
    Me.dgrAboutInfo.Enabled = False
    Me.dgrAboutInfo.Location = New System.Drawing.Point(5, 196)
    Me.dgrAboutInfo.MultiSelect = False
    Me.dgrAboutInfo.Name = "dgrAboutInfo"
    Me.dgrAboutInfo.ReadOnly = True
    Me.dgrAboutInfo.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
    Me.dgrAboutInfo.RowHeadersVisible = False
    Me.dgrAboutInfo.ScrollBars = System.Windows.Forms.ScrollBars.None
    Me.dgrAboutInfo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
    Me.dgrAboutInfo.ShowCellErrors = False
    Me.dgrAboutInfo.ShowCellToolTips = False
    Me.dgrAboutInfo.ShowEditingIcon = False
    Me.dgrAboutInfo.ShowRowErrors = False
    Me.dgrAboutInfo.Size = New System.Drawing.Size(453, 155)
    Me.dgrAboutInfo.TabIndex = 62
    '
    'KeyDataGridViewTextBoxColumn
    '
    Me.KeyDataGridViewTextBoxColumn.DataPropertyName = "Key"
    Me.KeyDataGridViewTextBoxColumn.FillWeight = 4.0!
    Me.KeyDataGridViewTextBoxColumn.HeaderText = "Key"
    Me.KeyDataGridViewTextBoxColumn.Name = "KeyDataGridViewTextBoxColumn"
    Me.KeyDataGridViewTextBoxColumn.ReadOnly = True
    '
    'ValueDataGridViewTextBoxColumn
    '
    Me.ValueDataGridViewTextBoxColumn.DataPropertyName = "Value"
    Me.ValueDataGridViewTextBoxColumn.FillWeight = 15.0!
    Me.ValueDataGridViewTextBoxColumn.HeaderText = "Value"
    Me.ValueDataGridViewTextBoxColumn.Name = "ValueDataGridViewTextBoxColumn"
    Me.ValueDataGridViewTextBoxColumn.ReadOnly = True
    '
    'DtAboutGridBindingSource
    '
    Me.DtAboutGridBindingSource.DataMember = "dtAboutGrid"
    Me.DtAboutGridBindingSource.DataSource = Me.AboutGrid
    Me.DtAboutGridBindingSource.Position = 0
    '
    'AboutGrid
    '
    Me.AboutGrid.DataSetName = "AboutGrid"
    Me.AboutGrid.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
    '
    'lblWebSite
    '
    Me.lblWebSite.AutoSize = True
    Me.lblWebSite.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblWebSite.Location = New System.Drawing.Point(12, 171)
    Me.lblWebSite.Name = "lblWebSite"
    Me.lblWebSite.Size = New System.Drawing.Size(106, 13)
    Me.lblWebSite.TabIndex = 63
    Me.lblWebSite.TabStop = True
    Me.lblWebSite.Text = "www.vendor.example"
    '
    'frmAbout
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(468, 356)
    Me.Controls.Add(Me.lblWebSite)
    Me.Controls.Add(Me.dgrAboutInfo)
    Me.Controls.Add(Me.lblVersion)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.Label7)
    Me.Controls.Add(Me.Label8)
    Me.Controls.Add(Me.Label9)
    Me.Controls.Add(Me.lblSignsysTitle)
    Me.Controls.Add(Me.Label3)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ForeColor = System.Drawing.SystemColors.WindowText
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Location = New System.Drawing.Point(362, 195)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmAbout"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "About DocScan"
    CType(Me.dgrAboutInfo, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DtAboutGridBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.AboutGrid, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents dgrAboutInfo As System.Windows.Forms.DataGridView
  Friend WithEvents DtAboutGridBindingSource As System.Windows.Forms.BindingSource
  Friend WithEvents AboutGrid As AboutGrid
  Friend WithEvents lblWebSite As System.Windows.Forms.LinkLabel
  Friend WithEvents KeyDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents ValueDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
#End Region
End Class
