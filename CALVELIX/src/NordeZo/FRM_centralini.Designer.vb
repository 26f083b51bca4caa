Namespace NordeZo
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_centralini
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
	Public WithEvents ProgressBarCent As System.Windows.Forms.ProgressBar
	Public WithEvents List4 As System.Windows.Forms.ListBox
	Public WithEvents List3 As System.Windows.Forms.ListBox
	Public WithEvents lIST2 As System.Windows.Forms.ListBox
	Public WithEvents List1 As System.Windows.Forms.ListBox
	Public WithEvents list As System.Windows.Forms.ListBox
	Public WithEvents Text1 As System.Windows.Forms.TextBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_centralini))
		Me.ProgressBarCent = New System.Windows.Forms.ProgressBar
		Me.List4 = New System.Windows.Forms.ListBox
		Me.List3 = New System.Windows.Forms.ListBox
		Me.lIST2 = New System.Windows.Forms.ListBox
		Me.List1 = New System.Windows.Forms.ListBox
		Me.list = New System.Windows.Forms.ListBox
		Me.Text1 = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.Annulla1 = New System.Windows.Forms.Button
		Me.CmdPCP1 = New System.Windows.Forms.Button
		Me.Txt1 = New System.Windows.Forms.TextBox
		Me.SuspendLayout()
		'
		'ProgressBarCent
		'
		Me.ProgressBarCent.Location = New System.Drawing.Point(15, 3)
		Me.ProgressBarCent.Name = "ProgressBarCent"
		Me.ProgressBarCent.Size = New System.Drawing.Size(625, 20)
		Me.ProgressBarCent.TabIndex = 10
		'
		'List4
		'
		Me.List4.BackColor = System.Drawing.SystemColors.Window
		Me.List4.Cursor = System.Windows.Forms.Cursors.Default
		Me.List4.ForeColor = System.Drawing.SystemColors.WindowText
		Me.List4.Location = New System.Drawing.Point(544, 48)
		Me.List4.Name = "List4"
		Me.List4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.List4.Size = New System.Drawing.Size(105, 30)
		Me.List4.TabIndex = 9
		Me.List4.Visible = False
		'
		'List3
		'
		Me.List3.BackColor = System.Drawing.SystemColors.Window
		Me.List3.Cursor = System.Windows.Forms.Cursors.Default
		Me.List3.ForeColor = System.Drawing.SystemColors.WindowText
		Me.List3.Location = New System.Drawing.Point(416, 32)
		Me.List3.Name = "List3"
		Me.List3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.List3.Size = New System.Drawing.Size(105, 30)
		Me.List3.TabIndex = 8
		Me.List3.Visible = False
		'
		'lIST2
		'
		Me.lIST2.BackColor = System.Drawing.SystemColors.Window
		Me.lIST2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lIST2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lIST2.Location = New System.Drawing.Point(264, 0)
		Me.lIST2.Name = "lIST2"
		Me.lIST2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lIST2.Size = New System.Drawing.Size(145, 43)
		Me.lIST2.TabIndex = 4
		Me.lIST2.Visible = False
		'
		'List1
		'
		Me.List1.BackColor = System.Drawing.SystemColors.Window
		Me.List1.Cursor = System.Windows.Forms.Cursors.Default
		Me.List1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.List1.Location = New System.Drawing.Point(416, 0)
		Me.List1.Name = "List1"
		Me.List1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.List1.Size = New System.Drawing.Size(169, 95)
		Me.List1.TabIndex = 3
		Me.List1.Visible = False
		'
		'list
		'
		Me.list.BackColor = System.Drawing.SystemColors.Window
		Me.list.Cursor = System.Windows.Forms.Cursors.Default
		Me.list.ForeColor = System.Drawing.SystemColors.WindowText
		Me.list.Location = New System.Drawing.Point(344, 80)
		Me.list.Name = "list"
		Me.list.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.list.Size = New System.Drawing.Size(129, 17)
		Me.list.TabIndex = 2
		Me.list.Visible = False
		'
		'Text1
		'
		Me.Text1.AcceptsReturn = True
		Me.Text1.BackColor = System.Drawing.SystemColors.Window
		Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text1.Location = New System.Drawing.Point(12, 24)
		Me.Text1.MaxLength = 0
		Me.Text1.Name = "Text1"
		Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text1.Size = New System.Drawing.Size(265, 20)
		Me.Text1.TabIndex = 0
		Me.Text1.Visible = False
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(152, 56)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(169, 17)
		Me.Label3.TabIndex = 6
		Me.Label3.Text = "Attributi PLNT"
		Me.Label3.Visible = False
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(8, 56)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(121, 17)
		Me.Label2.TabIndex = 5
		Me.Label2.Text = "Attributi PRJD"
		Me.Label2.Visible = False
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(12, 8)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(637, 17)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Ricerca file da elaborare"
		Me.Label1.Visible = False
		'
		'Annulla1
		'
		Me.Annulla1.Location = New System.Drawing.Point(272, 30)
		Me.Annulla1.Name = "Annulla1"
		Me.Annulla1.Size = New System.Drawing.Size(110, 20)
		Me.Annulla1.TabIndex = 17
		Me.Annulla1.Text = "Annulla"
		Me.Annulla1.UseVisualStyleBackColor = True
		'
		'CmdPCP1
		'
		Me.CmdPCP1.Location = New System.Drawing.Point(12, 80)
		Me.CmdPCP1.Name = "CmdPCP1"
		Me.CmdPCP1.Size = New System.Drawing.Size(165, 20)
		Me.CmdPCP1.TabIndex = 16
		Me.CmdPCP1.Text = "TROVA  ELABORA  "
		Me.CmdPCP1.UseVisualStyleBackColor = True
		Me.CmdPCP1.Visible = False
		'
		'Txt1
		'
		Me.Txt1.Location = New System.Drawing.Point(354, -3)
		Me.Txt1.Multiline = True
		Me.Txt1.Name = "Txt1"
		Me.Txt1.Size = New System.Drawing.Size(295, 65)
		Me.Txt1.TabIndex = 18
		Me.Txt1.Visible = False
		'
		'FRM_centralini
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(654, 53)
		Me.Controls.Add(Me.Annulla1)
		Me.Controls.Add(Me.ProgressBarCent)
		Me.Controls.Add(Me.Txt1)
		Me.Controls.Add(Me.CmdPCP1)
		Me.Controls.Add(Me.List4)
		Me.Controls.Add(Me.List3)
		Me.Controls.Add(Me.lIST2)
		Me.Controls.Add(Me.List1)
		Me.Controls.Add(Me.list)
		Me.Controls.Add(Me.Text1)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FRM_centralini"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Creazione prog. centralini"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents Annulla1 As System.Windows.Forms.Button
	Friend WithEvents CmdPCP1 As System.Windows.Forms.Button
	Friend WithEvents Txt1 As System.Windows.Forms.TextBox
#End Region 
End Class
End Namespace
