Namespace CALVELIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_unifilare_bt
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'The other controls are declared in the form's code files.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
    Me.List9 = New System.Windows.Forms.ListBox()
    Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
    Me.List4 = New System.Windows.Forms.ListBox()
    Me.List3 = New System.Windows.Forms.ListBox()
    Me.lIST2 = New System.Windows.Forms.ListBox()
    Me.List1 = New System.Windows.Forms.ListBox()
    Me.list = New System.Windows.Forms.ListBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.CmdPCP = New System.Windows.Forms.Button()
    Me.Annulla = New System.Windows.Forms.Button()
    Me.Txt1 = New System.Windows.Forms.TextBox()
    Me.ListTipico = New System.Windows.Forms.ListBox()
    Me.SuspendLayout()
    '
    'List9
    '
    Me.List9.Location = New System.Drawing.Point(560, 8)
    Me.List9.Name = "List9"
    Me.List9.Size = New System.Drawing.Size(105, 82)
    Me.List9.TabIndex = 11
    Me.List9.Visible = False
    '
    'ProgressBar1
    '
    Me.ProgressBar1.Location = New System.Drawing.Point(17, 8)
    Me.ProgressBar1.Name = "ProgressBar1"
    Me.ProgressBar1.Size = New System.Drawing.Size(625, 20)
    Me.ProgressBar1.TabIndex = 10
    '
    'List4
    '
    Me.List4.Location = New System.Drawing.Point(448, 8)
    Me.List4.Name = "List4"
    Me.List4.Size = New System.Drawing.Size(105, 82)
    Me.List4.TabIndex = 9
    Me.List4.Visible = False
    '
    'List3
    '
    Me.List3.Location = New System.Drawing.Point(337, 14)
    Me.List3.Name = "List3"
    Me.List3.Size = New System.Drawing.Size(105, 82)
    Me.List3.TabIndex = 8
    Me.List3.Visible = False
    '
    'lIST2
    '
    Me.lIST2.Location = New System.Drawing.Point(305, 25)
    Me.lIST2.Name = "lIST2"
    Me.lIST2.Size = New System.Drawing.Size(105, 82)
    Me.lIST2.TabIndex = 4
    Me.lIST2.Visible = False
    '
    'List1
    '
    Me.List1.Location = New System.Drawing.Point(155, 0)
    Me.List1.Name = "List1"
    Me.List1.Size = New System.Drawing.Size(105, 82)
    Me.List1.TabIndex = 3
    Me.List1.Visible = False
    '
    'list
    '
    Me.list.Location = New System.Drawing.Point(525, 70)
    Me.list.Name = "list"
    Me.list.Size = New System.Drawing.Size(105, 82)
    Me.list.TabIndex = 2
    Me.list.Visible = False
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(12, 8)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(631, 17)
    Me.Label1.TabIndex = 1
    Me.Label1.Visible = False
    '
    'CmdPCP
    '
    Me.CmdPCP.Location = New System.Drawing.Point(11, 34)
    Me.CmdPCP.Name = "CmdPCP"
    Me.CmdPCP.Size = New System.Drawing.Size(165, 20)
    Me.CmdPCP.TabIndex = 14
    Me.CmdPCP.UseVisualStyleBackColor = True
    Me.CmdPCP.Visible = False
    '
    'Annulla
    '
    Me.Annulla.Location = New System.Drawing.Point(274, 34)
    Me.Annulla.Name = "Annulla"
    Me.Annulla.Size = New System.Drawing.Size(110, 20)
    Me.Annulla.TabIndex = 15
    Me.Annulla.Text = "Annulla"
    Me.Annulla.UseVisualStyleBackColor = True
    '
    'Txt1
    '
    Me.Txt1.Location = New System.Drawing.Point(355, 0)
    Me.Txt1.Multiline = True
    Me.Txt1.Name = "Txt1"
    Me.Txt1.Size = New System.Drawing.Size(295, 65)
    Me.Txt1.TabIndex = 19
    Me.Txt1.Visible = False
    '
    'ListTipico
    '
    Me.ListTipico.Location = New System.Drawing.Point(405, 52)
    Me.ListTipico.Name = "ListTipico"
    Me.ListTipico.Size = New System.Drawing.Size(225, 30)
    Me.ListTipico.TabIndex = 21
    Me.ListTipico.Visible = False
    '
    'frm_unifilare_bt
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.ClientSize = New System.Drawing.Size(658, 58)
    Me.Controls.Add(Me.Annulla)
    Me.Controls.Add(Me.ProgressBar1)
    Me.Controls.Add(Me.ListTipico)
    Me.Controls.Add(Me.Txt1)
    Me.Controls.Add(Me.CmdPCP)
    Me.Controls.Add(Me.List9)
    Me.Controls.Add(Me.List4)
    Me.Controls.Add(Me.List3)
    Me.Controls.Add(Me.lIST2)
    Me.Controls.Add(Me.List1)
    Me.Controls.Add(Me.list)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frm_unifilare_bt"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents CmdPCP As System.Windows.Forms.Button
End Class
End Namespace
