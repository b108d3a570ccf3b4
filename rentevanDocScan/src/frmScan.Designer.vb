<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmScan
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.lblInputFolder = New System.Windows.Forms.Label()
    Me.txtInputFolder = New System.Windows.Forms.TextBox()
    Me.btnInputFolder = New System.Windows.Forms.Button()
    Me.lblOutputFolder = New System.Windows.Forms.Label()
    Me.txtOutputFolder = New System.Windows.Forms.TextBox()
    Me.btnOutputFolder = New System.Windows.Forms.Button()
    Me.btnAbout = New System.Windows.Forms.Button()
    Me.btnClose = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'lblInputFolder
    '
    Me.lblInputFolder.AutoSize = True
    Me.lblInputFolder.Location = New System.Drawing.Point(12, 15)
    Me.lblInputFolder.Name = "lblInputFolder"
    Me.lblInputFolder.Size = New System.Drawing.Size(67, 13)
    Me.lblInputFolder.TabIndex = 0
    Me.lblInputFolder.Text = "Input folder"
    '
    'txtInputFolder
    '
    Me.txtInputFolder.Location = New System.Drawing.Point(95, 12)
    Me.txtInputFolder.Name = "txtInputFolder"
    Me.txtInputFolder.ReadOnly = True
    Me.txtInputFolder.Size = New System.Drawing.Size(320, 21)
    Me.txtInputFolder.TabIndex = 1
    '
    'btnInputFolder
    '
    Me.btnInputFolder.Location = New System.Drawing.Point(421, 11)
    Me.btnInputFolder.Name = "btnInputFolder"
    Me.btnInputFolder.Size = New System.Drawing.Size(30, 23)
    Me.btnInputFolder.TabIndex = 2
    Me.btnInputFolder.Text = "..."
    Me.btnInputFolder.UseVisualStyleBackColor = True
    '
    'lblOutputFolder
    '
    Me.lblOutputFolder.AutoSize = True
    Me.lblOutputFolder.Location = New System.Drawing.Point(12, 44)
    Me.lblOutputFolder.Name = "lblOutputFolder"
    Me.lblOutputFolder.Size = New System.Drawing.Size(75, 13)
    Me.lblOutputFolder.TabIndex = 3
    Me.lblOutputFolder.Text = "Output folder"
    '
    'txtOutputFolder
    '
    Me.txtOutputFolder.Location = New System.Drawing.Point(95, 41)
    Me.txtOutputFolder.Name = "txtOutputFolder"
    Me.txtOutputFolder.ReadOnly = True
    Me.txtOutputFolder.Size = New System.Drawing.Size(320, 21)
    Me.txtOutputFolder.TabIndex = 4
    '
    'btnOutputFolder
    '
    Me.btnOutputFolder.Location = New System.Drawing.Point(421, 40)
    Me.btnOutputFolder.Name = "btnOutputFolder"
    Me.btnOutputFolder.Size = New System.Drawing.Size(30, 23)
    Me.btnOutputFolder.TabIndex = 5
    Me.btnOutputFolder.Text = "..."
    Me.btnOutputFolder.UseVisualStyleBackColor = True
    '
    'btnAbout
    '
    Me.btnAbout.Location = New System.Drawing.Point(295, 78)
    Me.btnAbout.Name = "btnAbout"
    Me.btnAbout.Size = New System.Drawing.Size(75, 23)
    Me.btnAbout.TabIndex = 6
    Me.btnAbout.Text = "About"
    Me.btnAbout.UseVisualStyleBackColor = True
    '
    'btnClose
    '
    Me.btnClose.Location = New System.Drawing.Point(376, 78)
    Me.btnClose.Name = "btnClose"
    Me.btnClose.Size = New System.Drawing.Size(75, 23)
    Me.btnClose.TabIndex = 7
    Me.btnClose.Text = "Close"
    Me.btnClose.UseVisualStyleBackColor = True
    '
    'frmScan
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnClose
    Me.ClientSize = New System.Drawing.Size(463, 113)
    Me.Controls.Add(Me.lblInputFolder)
    Me.Controls.Add(Me.txtInputFolder)
    Me.Controls.Add(Me.btnInputFolder)
    Me.Controls.Add(Me.lblOutputFolder)
    Me.Controls.Add(Me.txtOutputFolder)
    Me.Controls.Add(Me.btnOutputFolder)
    Me.Controls.Add(Me.btnAbout)
    Me.Controls.Add(Me.btnClose)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmScan"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "DocScan"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblInputFolder As System.Windows.Forms.Label
  Friend WithEvents txtInputFolder As System.Windows.Forms.TextBox
  Friend WithEvents btnInputFolder As System.Windows.Forms.Button
  Friend WithEvents lblOutputFolder As System.Windows.Forms.Label
  Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
  Friend WithEvents btnOutputFolder As System.Windows.Forms.Button
  Friend WithEvents btnAbout As System.Windows.Forms.Button
  Friend WithEvents btnClose As System.Windows.Forms.Button
#End Region
End Class
