Namespace NordeZo
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInizio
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
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInizio))
        Me.Cmd_cambiadir = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.CANCEL = New System.Windows.Forms.Button()
        Me.Chk_opne = New System.Windows.Forms.CheckBox()
        Me.CmdPCP1 = New System.Windows.Forms.Button()
        Me.List5 = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.File1 = New System.Windows.Forms.ListBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PictureInfo1 = New System.Windows.Forms.PictureBox()
        Me.ButtonAbout = New System.Windows.Forms.Button()
        Me.ListBoxDwgs = New System.Windows.Forms.ListBox()
        Me.GroupBoxDwgs = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CheckCarpAlt = New System.Windows.Forms.CheckBox()
        Me.PictureInfo2 = New System.Windows.Forms.PictureBox()
        Me.RadioPdf2 = New System.Windows.Forms.RadioButton()
        Me.RadioPdf3 = New System.Windows.Forms.RadioButton()
        Me.RadioPdf = New System.Windows.Forms.RadioButton()
        Me.RadioPdf1 = New System.Windows.Forms.RadioButton()
        Me.CheckBoxPDF = New System.Windows.Forms.CheckBox()
        Me.ComboBoxDWGVersion = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBoxCrossPointer = New System.Windows.Forms.CheckBox()
        Me.ComboLanguage = New System.Windows.Forms.ComboBox()
        Me.ChkLogo = New System.Windows.Forms.CheckBox()
        Me.CheckEleCAE = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ButtonDown = New System.Windows.Forms.Button()
        Me.ButtonUp = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.PictureInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxDwgs.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.PictureInfo2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmd_cambiadir
        '
        Me.Cmd_cambiadir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Cmd_cambiadir.Location = New System.Drawing.Point(787, 74)
        Me.Cmd_cambiadir.Name = "Cmd_cambiadir"
        Me.Cmd_cambiadir.Size = New System.Drawing.Size(40, 23)
        Me.Cmd_cambiadir.TabIndex = 0
        Me.Cmd_cambiadir.Text = "..."
        Me.Cmd_cambiadir.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 78)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Cartella di destinazione"
        '
        'Text1
        '
        Me.Text1.Location = New System.Drawing.Point(130, 76)
        Me.Text1.Name = "Text1"
        Me.Text1.ReadOnly = True
        Me.Text1.Size = New System.Drawing.Size(651, 20)
        Me.Text1.TabIndex = 7
        '
        'CANCEL
        '
        Me.CANCEL.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CANCEL.Location = New System.Drawing.Point(676, 428)
        Me.CANCEL.Name = "CANCEL"
        Me.CANCEL.Size = New System.Drawing.Size(150, 35)
        Me.CANCEL.TabIndex = 9
        Me.CANCEL.Text = "ESCI"
        Me.CANCEL.UseVisualStyleBackColor = True
        '
        'Chk_opne
        '
        Me.Chk_opne.Location = New System.Drawing.Point(167, 400)
        Me.Chk_opne.Name = "Chk_opne"
        Me.Chk_opne.Size = New System.Drawing.Size(185, 36)
        Me.Chk_opne.TabIndex = 10
        Me.Chk_opne.Text = "A fine elaborazione apri cartella di destinazione dei Dwg"
        Me.Chk_opne.UseVisualStyleBackColor = True
        '
        'CmdPCP1
        '
        Me.CmdPCP1.Enabled = False
        Me.CmdPCP1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdPCP1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CmdPCP1.Location = New System.Drawing.Point(503, 428)
        Me.CmdPCP1.Name = "CmdPCP1"
        Me.CmdPCP1.Size = New System.Drawing.Size(168, 35)
        Me.CmdPCP1.TabIndex = 11
        Me.CmdPCP1.Text = "&Elabora"
        Me.CmdPCP1.UseVisualStyleBackColor = True
        '
        'List5
        '
        Me.List5.FormattingEnabled = True
        Me.List5.Location = New System.Drawing.Point(9, 405)
        Me.List5.Name = "List5"
        Me.List5.Size = New System.Drawing.Size(285, 17)
        Me.List5.TabIndex = 12
        Me.List5.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(384, 393)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(115, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Cartella di destinazione"
        Me.Label3.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(154, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(115, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Cartella di destinazione"
        Me.Label2.Visible = False
        '
        'Button2
        '
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button2.Location = New System.Drawing.Point(9, 406)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(148, 23)
        Me.Button2.TabIndex = 19
        Me.Button2.Text = "Elimina File Selezionati"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'File1
        '
        Me.File1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.File1.FormattingEnabled = True
        Me.File1.Location = New System.Drawing.Point(21, 133)
        Me.File1.Margin = New System.Windows.Forms.Padding(4)
        Me.File1.Name = "File1"
        Me.File1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.File1.Size = New System.Drawing.Size(469, 260)
        Me.File1.TabIndex = 65
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(340, 440)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(150, 23)
        Me.Button3.TabIndex = 69
        Me.Button3.Text = "Crea PDF da DWG"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(-5, 0)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(843, 55)
        Me.TextBox1.TabIndex = 71
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.White
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.LinkLabel1.LinkColor = System.Drawing.Color.White
        Me.LinkLabel1.Location = New System.Drawing.Point(17, 16)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(109, 22)
        Me.LinkLabel1.TabIndex = 72
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "LinkLabel1"
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.White
        '
        'LinkLabel2
        '
        Me.LinkLabel2.ActiveLinkColor = System.Drawing.Color.White
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.LinkLabel2.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel2.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel2.LinkColor = System.Drawing.Color.White
        Me.LinkLabel2.Location = New System.Drawing.Point(227, 16)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(109, 22)
        Me.LinkLabel2.TabIndex = 73
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "LinkLabel2"
        Me.LinkLabel2.VisitedLinkColor = System.Drawing.Color.White
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(9, 102)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(488, 295)
        Me.GroupBox3.TabIndex = 78
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GroupBox3"
        '
        'PictureInfo1
        '
        Me.PictureInfo1.Image = My.Resources.Resources.info
        Me.PictureInfo1.Location = New System.Drawing.Point(93, 100)
        Me.PictureInfo1.Name = "PictureInfo1"
        Me.PictureInfo1.Size = New System.Drawing.Size(16, 16)
        Me.PictureInfo1.TabIndex = 83
        Me.PictureInfo1.TabStop = False
        '
        'ButtonAbout
        '
        Me.ButtonAbout.Image = My.Resources.Resources.betacad32
        Me.ButtonAbout.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonAbout.Location = New System.Drawing.Point(300, 407)
        Me.ButtonAbout.Name = "ButtonAbout"
        Me.ButtonAbout.Size = New System.Drawing.Size(112, 27)
        Me.ButtonAbout.TabIndex = 70
        Me.ButtonAbout.Text = "Informazioni su..."
        Me.ButtonAbout.UseVisualStyleBackColor = True
        Me.ButtonAbout.Visible = False
        '
        'ListBoxDwgs
        '
        Me.ListBoxDwgs.FormattingEnabled = True
        Me.ListBoxDwgs.Location = New System.Drawing.Point(16, 31)
        Me.ListBoxDwgs.Name = "ListBoxDwgs"
        Me.ListBoxDwgs.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBoxDwgs.Size = New System.Drawing.Size(120, 95)
        Me.ListBoxDwgs.TabIndex = 79
        Me.ListBoxDwgs.Visible = False
        '
        'GroupBoxDwgs
        '
        Me.GroupBoxDwgs.Controls.Add(Me.ListBoxDwgs)
        Me.GroupBoxDwgs.Location = New System.Drawing.Point(316, 96)
        Me.GroupBoxDwgs.Name = "GroupBoxDwgs"
        Me.GroupBoxDwgs.Size = New System.Drawing.Size(181, 149)
        Me.GroupBoxDwgs.TabIndex = 84
        Me.GroupBoxDwgs.TabStop = False
        Me.GroupBoxDwgs.Text = "GroupBoxDwgs"
        Me.GroupBoxDwgs.Visible = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CheckCarpAlt)
        Me.GroupBox4.Controls.Add(Me.PictureInfo2)
        Me.GroupBox4.Controls.Add(Me.RadioPdf2)
        Me.GroupBox4.Controls.Add(Me.RadioPdf3)
        Me.GroupBox4.Controls.Add(Me.RadioPdf)
        Me.GroupBox4.Controls.Add(Me.RadioPdf1)
        Me.GroupBox4.Controls.Add(Me.CheckBoxPDF)
        Me.GroupBox4.Controls.Add(Me.ComboBoxDWGVersion)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.CheckBoxCrossPointer)
        Me.GroupBox4.Controls.Add(Me.ComboLanguage)
        Me.GroupBox4.Controls.Add(Me.ChkLogo)
        Me.GroupBox4.Controls.Add(Me.CheckEleCAE)
        Me.GroupBox4.Controls.Add(Me.Button1)
        Me.GroupBox4.Location = New System.Drawing.Point(503, 102)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(324, 295)
        Me.GroupBox4.TabIndex = 80
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "GroupBox4"
        '
        'CheckCarpAlt
        '
        Me.CheckCarpAlt.AutoSize = True
        Me.CheckCarpAlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.CheckCarpAlt.Location = New System.Drawing.Point(9, 152)
        Me.CheckCarpAlt.Name = "CheckCarpAlt"
        Me.CheckCarpAlt.Size = New System.Drawing.Size(133, 17)
        Me.CheckCarpAlt.TabIndex = 84
        Me.CheckCarpAlt.Text = "Carpenteria Alternativa"
        Me.CheckCarpAlt.UseVisualStyleBackColor = True
        '
        'PictureInfo2
        '
        Me.PictureInfo2.Image = My.Resources.Resources.info
        Me.PictureInfo2.Location = New System.Drawing.Point(173, 98)
        Me.PictureInfo2.Name = "PictureInfo2"
        Me.PictureInfo2.Size = New System.Drawing.Size(16, 16)
        Me.PictureInfo2.TabIndex = 83
        Me.PictureInfo2.TabStop = False
        '
        'RadioPdf2
        '
        Me.RadioPdf2.AutoSize = True
        Me.RadioPdf2.Enabled = False
        Me.RadioPdf2.Location = New System.Drawing.Point(47, 200)
        Me.RadioPdf2.Name = "RadioPdf2"
        Me.RadioPdf2.Size = New System.Drawing.Size(176, 17)
        Me.RadioPdf2.TabIndex = 34
        Me.RadioPdf2.Text = "One File per DWG - Black&White"
        Me.RadioPdf2.UseMnemonic = False
        Me.RadioPdf2.UseVisualStyleBackColor = True
        '
        'RadioPdf3
        '
        Me.RadioPdf3.AutoSize = True
        Me.RadioPdf3.Enabled = False
        Me.RadioPdf3.Location = New System.Drawing.Point(47, 223)
        Me.RadioPdf3.Name = "RadioPdf3"
        Me.RadioPdf3.Size = New System.Drawing.Size(128, 17)
        Me.RadioPdf3.TabIndex = 33
        Me.RadioPdf3.Text = "One File - Black&White"
        Me.RadioPdf3.UseMnemonic = False
        Me.RadioPdf3.UseVisualStyleBackColor = True
        '
        'RadioPdf
        '
        Me.RadioPdf.AutoSize = True
        Me.RadioPdf.Enabled = False
        Me.RadioPdf.Location = New System.Drawing.Point(47, 246)
        Me.RadioPdf.Name = "RadioPdf"
        Me.RadioPdf.Size = New System.Drawing.Size(145, 17)
        Me.RadioPdf.TabIndex = 32
        Me.RadioPdf.Text = "One File per DWG - Color"
        Me.RadioPdf.UseVisualStyleBackColor = True
        '
        'RadioPdf1
        '
        Me.RadioPdf1.AutoSize = True
        Me.RadioPdf1.Enabled = False
        Me.RadioPdf1.Location = New System.Drawing.Point(47, 269)
        Me.RadioPdf1.Name = "RadioPdf1"
        Me.RadioPdf1.Size = New System.Drawing.Size(97, 17)
        Me.RadioPdf1.TabIndex = 31
        Me.RadioPdf1.Text = "One File - Color"
        Me.RadioPdf1.UseVisualStyleBackColor = True
        '
        'CheckBoxPDF
        '
        Me.CheckBoxPDF.AutoSize = True
        Me.CheckBoxPDF.Location = New System.Drawing.Point(9, 177)
        Me.CheckBoxPDF.Name = "CheckBoxPDF"
        Me.CheckBoxPDF.Size = New System.Drawing.Size(81, 17)
        Me.CheckBoxPDF.TabIndex = 30
        Me.CheckBoxPDF.Text = "Create PDF"
        Me.CheckBoxPDF.UseVisualStyleBackColor = True
        '
        'ComboBoxDWGVersion
        '
        Me.ComboBoxDWGVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDWGVersion.FormattingEnabled = True
        Me.ComboBoxDWGVersion.Location = New System.Drawing.Point(108, 42)
        Me.ComboBoxDWGVersion.Name = "ComboBoxDWGVersion"
        Me.ComboBoxDWGVersion.Size = New System.Drawing.Size(185, 21)
        Me.ComboBoxDWGVersion.TabIndex = 29
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 45)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Versione DWG:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Lingua :"
        '
        'CheckBoxCrossPointer
        '
        Me.CheckBoxCrossPointer.AutoSize = True
        Me.CheckBoxCrossPointer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.CheckBoxCrossPointer.Location = New System.Drawing.Point(9, 74)
        Me.CheckBoxCrossPointer.Name = "CheckBoxCrossPointer"
        Me.CheckBoxCrossPointer.Size = New System.Drawing.Size(166, 17)
        Me.CheckBoxCrossPointer.TabIndex = 27
        Me.CheckBoxCrossPointer.Text = "Nascondi Punti di Inserimento"
        Me.CheckBoxCrossPointer.UseVisualStyleBackColor = True
        '
        'ComboLanguage
        '
        Me.ComboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLanguage.FormattingEnabled = True
        Me.ComboLanguage.Items.AddRange(New Object() {"Italiano", "Inglese", "Tedesco"})
        Me.ComboLanguage.Location = New System.Drawing.Point(108, 15)
        Me.ComboLanguage.Name = "ComboLanguage"
        Me.ComboLanguage.Size = New System.Drawing.Size(185, 21)
        Me.ComboLanguage.TabIndex = 25
        '
        'ChkLogo
        '
        Me.ChkLogo.AutoSize = True
        Me.ChkLogo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ChkLogo.Location = New System.Drawing.Point(9, 100)
        Me.ChkLogo.Name = "ChkLogo"
        Me.ChkLogo.Size = New System.Drawing.Size(161, 17)
        Me.ChkLogo.TabIndex = 24
        Me.ChkLogo.Text = "Inserisco logo personalizzato"
        Me.ChkLogo.UseVisualStyleBackColor = True
        '
        'CheckEleCAE
        '
        Me.CheckEleCAE.AutoSize = True
        Me.CheckEleCAE.Location = New System.Drawing.Point(9, 126)
        Me.CheckEleCAE.Name = "CheckEleCAE"
        Me.CheckEleCAE.Size = New System.Drawing.Size(128, 17)
        Me.CheckEleCAE.TabIndex = 14
        Me.CheckEleCAE.Text = "Esporta in ZalmeRia"
        Me.CheckEleCAE.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button1.Location = New System.Drawing.Point(137, 123)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(25, 23)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "&?"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ButtonDown
        '
        Me.ButtonDown.Location = New System.Drawing.Point(512, 58)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(95, 23)
        Me.ButtonDown.TabIndex = 86
        Me.ButtonDown.Text = "ButtonDown"
        Me.ButtonDown.UseVisualStyleBackColor = True
        Me.ButtonDown.Visible = False
        '
        'ButtonUp
        '
        Me.ButtonUp.Location = New System.Drawing.Point(387, 58)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(95, 23)
        Me.ButtonUp.TabIndex = 85
        Me.ButtonUp.Text = "ButtonUp"
        Me.ButtonUp.UseVisualStyleBackColor = True
        Me.ButtonUp.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(804, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 20)
        Me.Label6.TabIndex = 88
        Me.Label6.Text = "X"
        '
        'FrmInizio
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(836, 473)
        Me.Controls.Add(Me.ButtonAbout)
        Me.Controls.Add(Me.Chk_opne)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ButtonDown)
        Me.Controls.Add(Me.ButtonUp)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.PictureInfo1)
        Me.Controls.Add(Me.LinkLabel2)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.File1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.List5)
        Me.Controls.Add(Me.CmdPCP1)
        Me.Controls.Add(Me.CANCEL)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cmd_cambiadir)
        Me.Controls.Add(Me.GroupBoxDwgs)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmInizio"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Generazione di file DWG"
        CType(Me.PictureInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxDwgs.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.PictureInfo2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmd_cambiadir As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents CANCEL As System.Windows.Forms.Button
    Friend WithEvents Chk_opne As System.Windows.Forms.CheckBox
    Friend WithEvents CmdPCP1 As System.Windows.Forms.Button
    Friend WithEvents List5 As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents File1 As System.Windows.Forms.ListBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ButtonAbout As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureInfo1 As System.Windows.Forms.PictureBox
    Friend WithEvents ListBoxDwgs As System.Windows.Forms.ListBox
    Friend WithEvents GroupBoxDwgs As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureInfo2 As System.Windows.Forms.PictureBox
    Friend WithEvents RadioPdf2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioPdf3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioPdf As System.Windows.Forms.RadioButton
    Friend WithEvents RadioPdf1 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxPDF As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBoxDWGVersion As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxCrossPointer As System.Windows.Forms.CheckBox
    Friend WithEvents ComboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents ChkLogo As System.Windows.Forms.CheckBox
    Friend WithEvents CheckEleCAE As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CheckCarpAlt As System.Windows.Forms.CheckBox

End Class
End Namespace
