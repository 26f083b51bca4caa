Imports seldeVia

Namespace CALVELIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_ROOMBOOX
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata mediante Progettazione Windows Form.  
    'Non modificarla con l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_ROOMBOOX))
        Me.Txt1 = New System.Windows.Forms.TextBox()
        Me.Annulla1 = New System.Windows.Forms.Button()
        Me.CmdPCP1 = New System.Windows.Forms.Button()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.list = New System.Windows.Forms.ListBox()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.List2 = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'Txt1
        '
        Me.Txt1.Location = New System.Drawing.Point(330, -4)
        Me.Txt1.Multiline = True
        Me.Txt1.Name = "Txt1"
        Me.Txt1.Size = New System.Drawing.Size(295, 65)
        Me.Txt1.TabIndex = 28
        Me.Txt1.Visible = False
        '
        'Annulla1
        '
        Me.Annulla1.Location = New System.Drawing.Point(266, 32)
        Me.Annulla1.Name = "Annulla1"
        Me.Annulla1.Size = New System.Drawing.Size(110, 20)
        Me.Annulla1.TabIndex = 27
        Me.Annulla1.Text = "Annulla"
        Me.Annulla1.UseVisualStyleBackColor = True
        '
        'CmdPCP1
        '
        Me.CmdPCP1.Location = New System.Drawing.Point(12, 41)
        Me.CmdPCP1.Name = "CmdPCP1"
        Me.CmdPCP1.Size = New System.Drawing.Size(165, 20)
        Me.CmdPCP1.TabIndex = 26
        Me.CmdPCP1.Text = "TROVA  ELABORA  "
        Me.CmdPCP1.UseVisualStyleBackColor = True
        Me.CmdPCP1.Visible = False
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(12, 6)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(625, 20)
        Me.ProgressBar2.TabIndex = 25
        '
        'list
        '
        Me.list.BackColor = System.Drawing.SystemColors.Window
        Me.list.Cursor = System.Windows.Forms.Cursors.Default
        Me.list.ForeColor = System.Drawing.SystemColors.WindowText
        Me.list.Location = New System.Drawing.Point(523, -4)
        Me.list.Name = "list"
        Me.list.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.list.Size = New System.Drawing.Size(129, 30)
        Me.list.TabIndex = 21
        Me.list.Visible = False
        '
        'Text1
        '
        Me.Text1.AcceptsReturn = True
        Me.Text1.BackColor = System.Drawing.SystemColors.Window
        Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text1.Location = New System.Drawing.Point(15, 29)
        Me.Text1.MaxLength = 0
        Me.Text1.Name = "Text1"
        Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text1.Size = New System.Drawing.Size(265, 20)
        Me.Text1.TabIndex = 20
        Me.Text1.Visible = False
        '
        'List1
        '
        Me.List1.BackColor = System.Drawing.SystemColors.Window
        Me.List1.Cursor = System.Windows.Forms.Cursors.Default
        Me.List1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List1.Location = New System.Drawing.Point(330, -4)
        Me.List1.Name = "List1"
        Me.List1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List1.Size = New System.Drawing.Size(129, 30)
        Me.List1.TabIndex = 30
        Me.List1.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(597, 17)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "Ricerca file da elaborare"
        Me.Label1.Visible = False
        '
        'List2
        '
        Me.List2.BackColor = System.Drawing.SystemColors.Window
        Me.List2.Cursor = System.Windows.Forms.Cursors.Default
        Me.List2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List2.Location = New System.Drawing.Point(382, 41)
        Me.List2.Name = "List2"
        Me.List2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List2.Size = New System.Drawing.Size(129, 30)
        Me.List2.TabIndex = 31
        Me.List2.Visible = False
        '
        'Frm_ROOMBOOX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(657, 56)
        Me.Controls.Add(Me.Annulla1)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.List2)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt1)
        Me.Controls.Add(Me.CmdPCP1)
        Me.Controls.Add(Me.list)
        Me.Controls.Add(Me.Text1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm_ROOMBOOX"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Creazione schema ROOMBOXUPS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Txt1 As System.Windows.Forms.TextBox
    Friend WithEvents Annulla1 As System.Windows.Forms.Button
    Friend WithEvents CmdPCP1 As System.Windows.Forms.Button
    Public WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar

    Public WithEvents list As System.Windows.Forms.ListBox
    Public WithEvents Text1 As System.Windows.Forms.TextBox
    Public WithEvents List1 As System.Windows.Forms.ListBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents List2 As System.Windows.Forms.ListBox
End Class
End Namespace
