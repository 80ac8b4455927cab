Partial Class ThImport
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ThImport))
        Me.TabImport = New ImportDll.MenuTabControl()
        Me.TabFormato = New System.Windows.Forms.TabPage()
        Me.BtnProcGuid = New System.Windows.Forms.Button()
        Me.ListMarche = New System.Windows.Forms.ComboBox()
        Me.OpAgg7 = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.LblLogo = New System.Windows.Forms.Label()
        Me.OpAgg6 = New System.Windows.Forms.CheckBox()
        Me.OpAgg5 = New System.Windows.Forms.CheckBox()
        Me.OpAgg4 = New System.Windows.Forms.CheckBox()
        Me.LblNessuna = New System.Windows.Forms.Label()
        Me.OpAgg3 = New System.Windows.Forms.CheckBox()
        Me.LblOpForm = New System.Windows.Forms.Label()
        Me.OpAgg2 = New System.Windows.Forms.CheckBox()
        Me.LblFormato = New System.Windows.Forms.Label()
        Me.LblInOut = New System.Windows.Forms.Label()
        Me.OpAgg1 = New System.Windows.Forms.CheckBox()
        Me.BtnEsempio = New System.Windows.Forms.Button()
        Me.BtnHelp = New System.Windows.Forms.Button()
        Me.BtnImpFile = New System.Windows.Forms.Button()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.ListFormat = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabStrum = New System.Windows.Forms.TabPage()
        Me.BtnCfgDir = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OPNoEndLine = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ListEndFile = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListStartFile = New System.Windows.Forms.ComboBox()
        Me.ListEndRiga = New System.Windows.Forms.ComboBox()
        Me.LabelCh = New System.Windows.Forms.Label()
        Me.BtnImpStrum = New System.Windows.Forms.Button()
        Me.ListStrum = New System.Windows.Forms.ListBox()
        Me.LblTit3 = New System.Windows.Forms.Label()
        Me.lst_stop = New System.Windows.Forms.ComboBox()
        Me.lst_dati = New System.Windows.Forms.ComboBox()
        Me.LblTit2 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.op_xon = New System.Windows.Forms.CheckBox()
        Me.op_rts = New System.Windows.Forms.CheckBox()
        Me.op_dtr = New System.Windows.Forms.CheckBox()
        Me.TxtTimeOut = New System.Windows.Forms.TextBox()
        Me.lst_par = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lst_baud = New System.Windows.Forms.ComboBox()
        Me.lst_porta = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabScarico = New System.Windows.Forms.TabPage()
        Me.OpScaricoFile = New System.Windows.Forms.CheckBox()
        Me.LblTit4 = New System.Windows.Forms.Label()
        Me.TxtDatiCOM = New System.Windows.Forms.TextBox()
        Me.BtnInterr = New System.Windows.Forms.Button()
        Me.BtnScarico = New System.Windows.Forms.Button()
        Me.TabRicarico = New System.Windows.Forms.TabPage()
        Me.OpDescr = New System.Windows.Forms.CheckBox()
        Me.LblOut = New System.Windows.Forms.Label()
        Me.ProgBarOut = New System.Windows.Forms.ProgressBar()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxtNomeJob = New System.Windows.Forms.TextBox()
        Me.OpInvertXY = New System.Windows.Forms.CheckBox()
        Me.BtnEspFile = New System.Windows.Forms.Button()
        Me.BtnInterrOut = New System.Windows.Forms.Button()
        Me.BtnRicarica = New System.Windows.Forms.Button()
        Me.ListOut = New System.Windows.Forms.ListBox()
        Me.LblTit5 = New System.Windows.Forms.Label()
        Me.TabProfili = New System.Windows.Forms.TabPage()
        Me.BtnImpProf = New System.Windows.Forms.Button()
        Me.BtnCancProf = New System.Windows.Forms.Button()
        Me.BtnSaveProf = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxtNoteProf = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxtNomeProf = New System.Windows.Forms.TextBox()
        Me.ListProfili = New System.Windows.Forms.ListView()
        Me.LblTit6 = New System.Windows.Forms.Label()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.TabImport.SuspendLayout()
        Me.TabFormato.SuspendLayout()
        Me.TabStrum.SuspendLayout()
        Me.TabScarico.SuspendLayout()
        Me.TabRicarico.SuspendLayout()
        Me.TabProfili.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabImport
        '
        Me.TabImport.BorderColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TabImport.Controls.Add(Me.TabFormato)
        Me.TabImport.Controls.Add(Me.TabStrum)
        Me.TabImport.Controls.Add(Me.TabScarico)
        Me.TabImport.Controls.Add(Me.TabRicarico)
        Me.TabImport.Controls.Add(Me.TabProfili)
        Me.TabImport.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabImport.HotTrack = True
        Me.TabImport.HoverBorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(21, Byte), Integer))
        Me.TabImport.ItemSize = New System.Drawing.Size(130, 35)
        Me.TabImport.Location = New System.Drawing.Point(6, 6)
        Me.TabImport.Name = "TabImport"
        Me.TabImport.SelectedFontColor = System.Drawing.Color.White
        Me.TabImport.SelectedIndex = 0
        Me.TabImport.SelectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.TabImport.Size = New System.Drawing.Size(700, 505)
        Me.TabImport.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabImport.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.TabImport.TabIndex = 0
        Me.TabImport.UnselectedFontColor = System.Drawing.Color.White
        Me.TabImport.UnselectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        '
        'TabFormato
        '
        Me.TabFormato.Controls.Add(Me.BtnProcGuid)
        Me.TabFormato.Controls.Add(Me.ListMarche)
        Me.TabFormato.Controls.Add(Me.OpAgg7)
        Me.TabFormato.Controls.Add(Me.Label20)
        Me.TabFormato.Controls.Add(Me.LblLogo)
        Me.TabFormato.Controls.Add(Me.OpAgg6)
        Me.TabFormato.Controls.Add(Me.OpAgg5)
        Me.TabFormato.Controls.Add(Me.OpAgg4)
        Me.TabFormato.Controls.Add(Me.LblNessuna)
        Me.TabFormato.Controls.Add(Me.OpAgg3)
        Me.TabFormato.Controls.Add(Me.LblOpForm)
        Me.TabFormato.Controls.Add(Me.OpAgg2)
        Me.TabFormato.Controls.Add(Me.LblFormato)
        Me.TabFormato.Controls.Add(Me.LblInOut)
        Me.TabFormato.Controls.Add(Me.OpAgg1)
        Me.TabFormato.Controls.Add(Me.BtnEsempio)
        Me.TabFormato.Controls.Add(Me.BtnHelp)
        Me.TabFormato.Controls.Add(Me.BtnImpFile)
        Me.TabFormato.Controls.Add(Me.LblTit1)
        Me.TabFormato.Controls.Add(Me.ListFormat)
        Me.TabFormato.Controls.Add(Me.Label1)
        Me.TabFormato.Location = New System.Drawing.Point(4, 39)
        Me.TabFormato.Name = "TabFormato"
        Me.TabFormato.Padding = New System.Windows.Forms.Padding(3)
        Me.TabFormato.Size = New System.Drawing.Size(692, 462)
        Me.TabFormato.TabIndex = 0
        Me.TabFormato.Text = "Formato dati"
        Me.TabFormato.UseVisualStyleBackColor = True
        '
        'BtnProcGuid
        '
        Me.BtnProcGuid.Image = CType(resources.GetObject("BtnProcGuid.Image"), System.Drawing.Image)
        Me.BtnProcGuid.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnProcGuid.Location = New System.Drawing.Point(434, 397)
        Me.BtnProcGuid.Name = "BtnProcGuid"
        Me.BtnProcGuid.Size = New System.Drawing.Size(230, 50)
        Me.BtnProcGuid.TabIndex = 108
        Me.BtnProcGuid.Text = "Avvia procedura guidata"
        Me.BtnProcGuid.UseVisualStyleBackColor = True
        Me.BtnProcGuid.Visible = False
        '
        'ListMarche
        '
        Me.ListMarche.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListMarche.FormattingEnabled = True
        Me.ListMarche.Location = New System.Drawing.Point(179, 6)
        Me.ListMarche.Name = "ListMarche"
        Me.ListMarche.Size = New System.Drawing.Size(225, 23)
        Me.ListMarche.TabIndex = 106
        '
        'OpAgg7
        '
        Me.OpAgg7.AutoSize = True
        Me.OpAgg7.Location = New System.Drawing.Point(417, 263)
        Me.OpAgg7.Name = "OpAgg7"
        Me.OpAgg7.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg7.TabIndex = 105
        Me.OpAgg7.Text = "Opzionie Aggiuntiva 7"
        Me.OpAgg7.UseVisualStyleBackColor = True
        Me.OpAgg7.Visible = False
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(197, 393)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(123, 17)
        Me.Label20.TabIndex = 104
        Me.Label20.Text = "Modalità di utilizzo :"
        '
        'LblLogo
        '
        Me.LblLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLogo.Location = New System.Drawing.Point(50, 396)
        Me.LblLogo.Name = "LblLogo"
        Me.LblLogo.Size = New System.Drawing.Size(98, 50)
        Me.LblLogo.TabIndex = 103
        '
        'OpAgg6
        '
        Me.OpAgg6.AutoSize = True
        Me.OpAgg6.Location = New System.Drawing.Point(417, 244)
        Me.OpAgg6.Name = "OpAgg6"
        Me.OpAgg6.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg6.TabIndex = 102
        Me.OpAgg6.Text = "Opzionie Aggiuntiva 6"
        Me.OpAgg6.UseVisualStyleBackColor = True
        Me.OpAgg6.Visible = False
        '
        'OpAgg5
        '
        Me.OpAgg5.AutoSize = True
        Me.OpAgg5.Location = New System.Drawing.Point(417, 225)
        Me.OpAgg5.Name = "OpAgg5"
        Me.OpAgg5.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg5.TabIndex = 101
        Me.OpAgg5.Text = "Opzionie Aggiuntiva 5"
        Me.OpAgg5.UseVisualStyleBackColor = True
        Me.OpAgg5.Visible = False
        '
        'OpAgg4
        '
        Me.OpAgg4.AutoSize = True
        Me.OpAgg4.Location = New System.Drawing.Point(417, 206)
        Me.OpAgg4.Name = "OpAgg4"
        Me.OpAgg4.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg4.TabIndex = 100
        Me.OpAgg4.Text = "Opzionie Aggiuntiva 4"
        Me.OpAgg4.UseVisualStyleBackColor = True
        Me.OpAgg4.Visible = False
        '
        'LblNessuna
        '
        Me.LblNessuna.AutoSize = True
        Me.LblNessuna.Location = New System.Drawing.Point(489, 206)
        Me.LblNessuna.Name = "LblNessuna"
        Me.LblNessuna.Size = New System.Drawing.Size(70, 15)
        Me.LblNessuna.TabIndex = 99
        Me.LblNessuna.Text = "( Nessuna )"
        Me.LblNessuna.Visible = False
        '
        'OpAgg3
        '
        Me.OpAgg3.AutoSize = True
        Me.OpAgg3.Location = New System.Drawing.Point(417, 187)
        Me.OpAgg3.Name = "OpAgg3"
        Me.OpAgg3.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg3.TabIndex = 98
        Me.OpAgg3.Text = "Opzionie Aggiuntiva 3"
        Me.OpAgg3.UseVisualStyleBackColor = True
        Me.OpAgg3.Visible = False
        '
        'LblOpForm
        '
        Me.LblOpForm.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblOpForm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblOpForm.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblOpForm.Location = New System.Drawing.Point(410, 129)
        Me.LblOpForm.Name = "LblOpForm"
        Me.LblOpForm.Size = New System.Drawing.Size(276, 18)
        Me.LblOpForm.TabIndex = 97
        Me.LblOpForm.Text = "Opzioni formato :"
        '
        'OpAgg2
        '
        Me.OpAgg2.AutoSize = True
        Me.OpAgg2.Location = New System.Drawing.Point(417, 168)
        Me.OpAgg2.Name = "OpAgg2"
        Me.OpAgg2.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg2.TabIndex = 96
        Me.OpAgg2.Text = "Opzionie Aggiuntiva 2"
        Me.OpAgg2.UseVisualStyleBackColor = True
        Me.OpAgg2.Visible = False
        '
        'LblFormato
        '
        Me.LblFormato.BackColor = System.Drawing.SystemColors.Info
        Me.LblFormato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblFormato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblFormato.Location = New System.Drawing.Point(3, 364)
        Me.LblFormato.Name = "LblFormato"
        Me.LblFormato.Size = New System.Drawing.Size(401, 21)
        Me.LblFormato.TabIndex = 95
        Me.LblFormato.Text = "formato"
        Me.LblFormato.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblInOut
        '
        Me.LblInOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInOut.Image = My.Resources.Resources.formato_in
        Me.LblInOut.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblInOut.Location = New System.Drawing.Point(194, 411)
        Me.LblInOut.Name = "LblInOut"
        Me.LblInOut.Size = New System.Drawing.Size(210, 35)
        Me.LblInOut.TabIndex = 94
        Me.LblInOut.Text = "(solo ingresso)"
        Me.LblInOut.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OpAgg1
        '
        Me.OpAgg1.AutoSize = True
        Me.OpAgg1.Location = New System.Drawing.Point(417, 149)
        Me.OpAgg1.Name = "OpAgg1"
        Me.OpAgg1.Size = New System.Drawing.Size(144, 19)
        Me.OpAgg1.TabIndex = 93
        Me.OpAgg1.Text = "Opzionie Aggiuntiva 1"
        Me.OpAgg1.UseVisualStyleBackColor = True
        Me.OpAgg1.Visible = False
        '
        'BtnEsempio
        '
        Me.BtnEsempio.Image = CType(resources.GetObject("BtnEsempio.Image"), System.Drawing.Image)
        Me.BtnEsempio.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEsempio.Location = New System.Drawing.Point(434, 343)
        Me.BtnEsempio.Name = "BtnEsempio"
        Me.BtnEsempio.Size = New System.Drawing.Size(230, 50)
        Me.BtnEsempio.TabIndex = 92
        Me.BtnEsempio.Text = "File esempio"
        Me.BtnEsempio.UseVisualStyleBackColor = True
        '
        'BtnHelp
        '
        Me.BtnHelp.Image = CType(resources.GetObject("BtnHelp.Image"), System.Drawing.Image)
        Me.BtnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnHelp.Location = New System.Drawing.Point(434, 289)
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.Size = New System.Drawing.Size(230, 50)
        Me.BtnHelp.TabIndex = 91
        Me.BtnHelp.Text = "Istruzioni"
        Me.BtnHelp.UseVisualStyleBackColor = True
        Me.BtnHelp.Visible = False
        '
        'BtnImpFile
        '
        Me.BtnImpFile.Image = CType(resources.GetObject("BtnImpFile.Image"), System.Drawing.Image)
        Me.BtnImpFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImpFile.Location = New System.Drawing.Point(434, 397)
        Me.BtnImpFile.Name = "BtnImpFile"
        Me.BtnImpFile.Size = New System.Drawing.Size(230, 50)
        Me.BtnImpFile.TabIndex = 90
        Me.BtnImpFile.Text = "Importa file su libretto"
        Me.BtnImpFile.UseVisualStyleBackColor = True
        '
        'LblTit1
        '
        Me.LblTit1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit1.Location = New System.Drawing.Point(3, 32)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Size = New System.Drawing.Size(401, 18)
        Me.LblTit1.TabIndex = 89
        Me.LblTit1.Text = "Lista dei formati dati supportati"
        '
        'ListFormat
        '
        Me.ListFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListFormat.FormattingEnabled = True
        Me.ListFormat.ItemHeight = 18
        Me.ListFormat.Location = New System.Drawing.Point(3, 51)
        Me.ListFormat.Name = "ListFormat"
        Me.ListFormat.Size = New System.Drawing.Size(401, 310)
        Me.ListFormat.TabIndex = 88
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(170, 15)
        Me.Label1.TabIndex = 107
        Me.Label1.Text = "Marca della strumentazione ="
        '
        'TabStrum
        '
        Me.TabStrum.Controls.Add(Me.BtnCfgDir)
        Me.TabStrum.Controls.Add(Me.Label2)
        Me.TabStrum.Controls.Add(Me.OPNoEndLine)
        Me.TabStrum.Controls.Add(Me.Label9)
        Me.TabStrum.Controls.Add(Me.ListEndFile)
        Me.TabStrum.Controls.Add(Me.Label7)
        Me.TabStrum.Controls.Add(Me.ListStartFile)
        Me.TabStrum.Controls.Add(Me.ListEndRiga)
        Me.TabStrum.Controls.Add(Me.LabelCh)
        Me.TabStrum.Controls.Add(Me.BtnImpStrum)
        Me.TabStrum.Controls.Add(Me.ListStrum)
        Me.TabStrum.Controls.Add(Me.LblTit3)
        Me.TabStrum.Controls.Add(Me.lst_stop)
        Me.TabStrum.Controls.Add(Me.lst_dati)
        Me.TabStrum.Controls.Add(Me.LblTit2)
        Me.TabStrum.Controls.Add(Me.Label15)
        Me.TabStrum.Controls.Add(Me.op_xon)
        Me.TabStrum.Controls.Add(Me.op_rts)
        Me.TabStrum.Controls.Add(Me.op_dtr)
        Me.TabStrum.Controls.Add(Me.TxtTimeOut)
        Me.TabStrum.Controls.Add(Me.lst_par)
        Me.TabStrum.Controls.Add(Me.Label13)
        Me.TabStrum.Controls.Add(Me.Label12)
        Me.TabStrum.Controls.Add(Me.Label11)
        Me.TabStrum.Controls.Add(Me.lst_baud)
        Me.TabStrum.Controls.Add(Me.lst_porta)
        Me.TabStrum.Controls.Add(Me.Label8)
        Me.TabStrum.Controls.Add(Me.Label10)
        Me.TabStrum.Controls.Add(Me.Label14)
        Me.TabStrum.Controls.Add(Me.Label6)
        Me.TabStrum.Location = New System.Drawing.Point(4, 39)
        Me.TabStrum.Name = "TabStrum"
        Me.TabStrum.Padding = New System.Windows.Forms.Padding(3)
        Me.TabStrum.Size = New System.Drawing.Size(692, 462)
        Me.TabStrum.TabIndex = 1
        Me.TabStrum.Text = "Strumentazione e parametri"
        Me.TabStrum.UseVisualStyleBackColor = True
        '
        'BtnCfgDir
        '
        Me.BtnCfgDir.Location = New System.Drawing.Point(500, 423)
        Me.BtnCfgDir.Name = "BtnCfgDir"
        Me.BtnCfgDir.Size = New System.Drawing.Size(134, 30)
        Me.BtnCfgDir.TabIndex = 149
        Me.BtnCfgDir.Text = "Configura"
        Me.BtnCfgDir.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 431)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(494, 16)
        Me.Label2.TabIndex = 148
        Me.Label2.Text = "Configura percorsi file (cartelle) per scarico e ricarico diretto da TPS o GNSS -" &
    "->"
        '
        'OPNoEndLine
        '
        Me.OPNoEndLine.AutoSize = True
        Me.OPNoEndLine.Location = New System.Drawing.Point(14, 179)
        Me.OPNoEndLine.Name = "OPNoEndLine"
        Me.OPNoEndLine.Size = New System.Drawing.Size(151, 19)
        Me.OPNoEndLine.TabIndex = 147
        Me.OPNoEndLine.Text = "Ricevi record completo"
        Me.OPNoEndLine.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(10, 121)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(229, 16)
        Me.Label9.TabIndex = 146
        Me.Label9.Text = "Parametri del file strumentale :"
        '
        'ListEndFile
        '
        Me.ListEndFile.FormattingEnabled = True
        Me.ListEndFile.Location = New System.Drawing.Point(464, 176)
        Me.ListEndFile.Name = "ListEndFile"
        Me.ListEndFile.Size = New System.Drawing.Size(170, 23)
        Me.ListEndFile.TabIndex = 142
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(377, 179)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(105, 16)
        Me.Label7.TabIndex = 145
        Me.Label7.Text = "Fine file ="
        '
        'ListStartFile
        '
        Me.ListStartFile.FormattingEnabled = True
        Me.ListStartFile.Location = New System.Drawing.Point(464, 147)
        Me.ListStartFile.Name = "ListStartFile"
        Me.ListStartFile.Size = New System.Drawing.Size(170, 23)
        Me.ListStartFile.TabIndex = 143
        '
        'ListEndRiga
        '
        Me.ListEndRiga.FormattingEnabled = True
        Me.ListEndRiga.Location = New System.Drawing.Point(82, 145)
        Me.ListEndRiga.Name = "ListEndRiga"
        Me.ListEndRiga.Size = New System.Drawing.Size(170, 23)
        Me.ListEndRiga.TabIndex = 141
        '
        'LabelCh
        '
        Me.LabelCh.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCh.Location = New System.Drawing.Point(10, 148)
        Me.LabelCh.Name = "LabelCh"
        Me.LabelCh.Size = New System.Drawing.Size(105, 16)
        Me.LabelCh.TabIndex = 139
        Me.LabelCh.Text = "Fine riga ="
        '
        'BtnImpStrum
        '
        Me.BtnImpStrum.Location = New System.Drawing.Point(487, 225)
        Me.BtnImpStrum.Name = "BtnImpStrum"
        Me.BtnImpStrum.Size = New System.Drawing.Size(147, 52)
        Me.BtnImpStrum.TabIndex = 136
        Me.BtnImpStrum.Text = "Importa parametri comunicazione"
        Me.BtnImpStrum.UseVisualStyleBackColor = True
        '
        'ListStrum
        '
        Me.ListStrum.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListStrum.FormattingEnabled = True
        Me.ListStrum.ItemHeight = 16
        Me.ListStrum.Location = New System.Drawing.Point(3, 225)
        Me.ListStrum.Name = "ListStrum"
        Me.ListStrum.Size = New System.Drawing.Size(424, 196)
        Me.ListStrum.TabIndex = 135
        '
        'LblTit3
        '
        Me.LblTit3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit3.Location = New System.Drawing.Point(3, 206)
        Me.LblTit3.Name = "LblTit3"
        Me.LblTit3.Size = New System.Drawing.Size(424, 18)
        Me.LblTit3.TabIndex = 134
        Me.LblTit3.Text = "Lista strumenti topografici"
        '
        'lst_stop
        '
        Me.lst_stop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_stop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_stop.Location = New System.Drawing.Point(82, 89)
        Me.lst_stop.Name = "lst_stop"
        Me.lst_stop.Size = New System.Drawing.Size(90, 23)
        Me.lst_stop.TabIndex = 121
        '
        'lst_dati
        '
        Me.lst_dati.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_dati.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_dati.Location = New System.Drawing.Point(82, 60)
        Me.lst_dati.Name = "lst_dati"
        Me.lst_dati.Size = New System.Drawing.Size(90, 23)
        Me.lst_dati.TabIndex = 119
        '
        'LblTit2
        '
        Me.LblTit2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit2.Location = New System.Drawing.Point(3, 3)
        Me.LblTit2.Name = "LblTit2"
        Me.LblTit2.Size = New System.Drawing.Size(686, 18)
        Me.LblTit2.TabIndex = 133
        Me.LblTit2.Text = " Parametri di comunicazione e formato file"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(462, 30)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(133, 16)
        Me.Label15.TabIndex = 126
        Me.Label15.Text = "Controllo di flusso :"
        '
        'op_xon
        '
        Me.op_xon.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_xon.Location = New System.Drawing.Point(472, 92)
        Me.op_xon.Name = "op_xon"
        Me.op_xon.Size = New System.Drawing.Size(110, 20)
        Me.op_xon.TabIndex = 125
        Me.op_xon.Text = "Xon/Xoff"
        '
        'op_rts
        '
        Me.op_rts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_rts.Location = New System.Drawing.Point(472, 71)
        Me.op_rts.Name = "op_rts"
        Me.op_rts.Size = New System.Drawing.Size(100, 20)
        Me.op_rts.TabIndex = 124
        Me.op_rts.Text = "RTS/CTS"
        '
        'op_dtr
        '
        Me.op_dtr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_dtr.Location = New System.Drawing.Point(472, 50)
        Me.op_dtr.Name = "op_dtr"
        Me.op_dtr.Size = New System.Drawing.Size(104, 20)
        Me.op_dtr.TabIndex = 123
        Me.op_dtr.Text = "DTR/DSR"
        '
        'TxtTimeOut
        '
        Me.TxtTimeOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtTimeOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTimeOut.Location = New System.Drawing.Point(317, 90)
        Me.TxtTimeOut.Name = "TxtTimeOut"
        Me.TxtTimeOut.Size = New System.Drawing.Size(74, 21)
        Me.TxtTimeOut.TabIndex = 122
        Me.TxtTimeOut.Text = "30"
        '
        'lst_par
        '
        Me.lst_par.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_par.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_par.Location = New System.Drawing.Point(301, 60)
        Me.lst_par.Name = "lst_par"
        Me.lst_par.Size = New System.Drawing.Size(90, 23)
        Me.lst_par.TabIndex = 120
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(243, 63)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(62, 20)
        Me.Label13.TabIndex = 127
        Me.Label13.Text = "Parità :"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(10, 92)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(85, 25)
        Me.Label12.TabIndex = 128
        Me.Label12.Text = "Bit stop :"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(10, 63)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 20)
        Me.Label11.TabIndex = 129
        Me.Label11.Text = "Bit dati :"
        '
        'lst_baud
        '
        Me.lst_baud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_baud.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_baud.Location = New System.Drawing.Point(301, 31)
        Me.lst_baud.Name = "lst_baud"
        Me.lst_baud.Size = New System.Drawing.Size(90, 23)
        Me.lst_baud.TabIndex = 118
        '
        'lst_porta
        '
        Me.lst_porta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_porta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_porta.Location = New System.Drawing.Point(82, 31)
        Me.lst_porta.Name = "lst_porta"
        Me.lst_porta.Size = New System.Drawing.Size(90, 23)
        Me.lst_porta.TabIndex = 117
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(11, 34)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 20)
        Me.Label8.TabIndex = 130
        Me.Label8.Text = "Porta :"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(243, 34)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(69, 18)
        Me.Label10.TabIndex = 131
        Me.Label10.Text = "Baud :"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(243, 92)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(93, 20)
        Me.Label14.TabIndex = 132
        Me.Label14.Text = "Timeout :"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(377, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(105, 16)
        Me.Label6.TabIndex = 144
        Me.Label6.Text = "Inizio file ="
        '
        'TabScarico
        '
        Me.TabScarico.Controls.Add(Me.OpScaricoFile)
        Me.TabScarico.Controls.Add(Me.LblTit4)
        Me.TabScarico.Controls.Add(Me.TxtDatiCOM)
        Me.TabScarico.Controls.Add(Me.BtnInterr)
        Me.TabScarico.Controls.Add(Me.BtnScarico)
        Me.TabScarico.Location = New System.Drawing.Point(4, 39)
        Me.TabScarico.Name = "TabScarico"
        Me.TabScarico.Padding = New System.Windows.Forms.Padding(3)
        Me.TabScarico.Size = New System.Drawing.Size(692, 462)
        Me.TabScarico.TabIndex = 2
        Me.TabScarico.Text = "Scarico dati"
        Me.TabScarico.UseVisualStyleBackColor = True
        '
        'OpScaricoFile
        '
        Me.OpScaricoFile.AutoSize = True
        Me.OpScaricoFile.Location = New System.Drawing.Point(449, 423)
        Me.OpScaricoFile.Name = "OpScaricoFile"
        Me.OpScaricoFile.Size = New System.Drawing.Size(124, 19)
        Me.OpScaricoFile.TabIndex = 137
        Me.OpScaricoFile.Text = "Salva copia su file"
        Me.OpScaricoFile.UseVisualStyleBackColor = True
        '
        'LblTit4
        '
        Me.LblTit4.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit4.Location = New System.Drawing.Point(3, 3)
        Me.LblTit4.Name = "LblTit4"
        Me.LblTit4.Size = New System.Drawing.Size(683, 18)
        Me.LblTit4.TabIndex = 134
        Me.LblTit4.Text = "Dati ricevuti dallo strumento"
        '
        'TxtDatiCOM
        '
        Me.TxtDatiCOM.Location = New System.Drawing.Point(3, 22)
        Me.TxtDatiCOM.Multiline = True
        Me.TxtDatiCOM.Name = "TxtDatiCOM"
        Me.TxtDatiCOM.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtDatiCOM.Size = New System.Drawing.Size(683, 380)
        Me.TxtDatiCOM.TabIndex = 0
        '
        'BtnInterr
        '
        Me.BtnInterr.Enabled = False
        Me.BtnInterr.Image = CType(resources.GetObject("BtnInterr.Image"), System.Drawing.Image)
        Me.BtnInterr.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInterr.Location = New System.Drawing.Point(212, 410)
        Me.BtnInterr.Name = "BtnInterr"
        Me.BtnInterr.Size = New System.Drawing.Size(200, 40)
        Me.BtnInterr.TabIndex = 136
        Me.BtnInterr.Text = "Interrompi scarico"
        Me.BtnInterr.UseVisualStyleBackColor = True
        '
        'BtnScarico
        '
        Me.BtnScarico.Image = CType(resources.GetObject("BtnScarico.Image"), System.Drawing.Image)
        Me.BtnScarico.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnScarico.Location = New System.Drawing.Point(6, 410)
        Me.BtnScarico.Name = "BtnScarico"
        Me.BtnScarico.Size = New System.Drawing.Size(200, 40)
        Me.BtnScarico.TabIndex = 135
        Me.BtnScarico.Text = "Avvia scarico"
        Me.BtnScarico.UseVisualStyleBackColor = True
        '
        'TabRicarico
        '
        Me.TabRicarico.Controls.Add(Me.OpDescr)
        Me.TabRicarico.Controls.Add(Me.LblOut)
        Me.TabRicarico.Controls.Add(Me.ProgBarOut)
        Me.TabRicarico.Controls.Add(Me.Label16)
        Me.TabRicarico.Controls.Add(Me.TxtNomeJob)
        Me.TabRicarico.Controls.Add(Me.OpInvertXY)
        Me.TabRicarico.Controls.Add(Me.BtnEspFile)
        Me.TabRicarico.Controls.Add(Me.BtnInterrOut)
        Me.TabRicarico.Controls.Add(Me.BtnRicarica)
        Me.TabRicarico.Controls.Add(Me.ListOut)
        Me.TabRicarico.Controls.Add(Me.LblTit5)
        Me.TabRicarico.Location = New System.Drawing.Point(4, 39)
        Me.TabRicarico.Name = "TabRicarico"
        Me.TabRicarico.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRicarico.Size = New System.Drawing.Size(692, 462)
        Me.TabRicarico.TabIndex = 3
        Me.TabRicarico.Text = "Ricarico dati"
        Me.TabRicarico.UseVisualStyleBackColor = True
        '
        'OpDescr
        '
        Me.OpDescr.AutoSize = True
        Me.OpDescr.Checked = True
        Me.OpDescr.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OpDescr.Location = New System.Drawing.Point(519, 385)
        Me.OpDescr.Name = "OpDescr"
        Me.OpDescr.Size = New System.Drawing.Size(128, 19)
        Me.OpDescr.TabIndex = 145
        Me.OpDescr.Text = "Includi descrizione"
        Me.OpDescr.UseVisualStyleBackColor = True
        '
        'LblOut
        '
        Me.LblOut.BackColor = System.Drawing.SystemColors.Info
        Me.LblOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblOut.Location = New System.Drawing.Point(3, 334)
        Me.LblOut.Name = "LblOut"
        Me.LblOut.Size = New System.Drawing.Size(686, 20)
        Me.LblOut.TabIndex = 144
        Me.LblOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgBarOut
        '
        Me.ProgBarOut.Location = New System.Drawing.Point(6, 359)
        Me.ProgBarOut.Name = "ProgBarOut"
        Me.ProgBarOut.Size = New System.Drawing.Size(680, 16)
        Me.ProgBarOut.TabIndex = 143
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 385)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(107, 15)
        Me.Label16.TabIndex = 142
        Me.Label16.Text = "Nome del lavoro ="
        '
        'TxtNomeJob
        '
        Me.TxtNomeJob.Location = New System.Drawing.Point(119, 382)
        Me.TxtNomeJob.Name = "TxtNomeJob"
        Me.TxtNomeJob.Size = New System.Drawing.Size(255, 21)
        Me.TxtNomeJob.TabIndex = 141
        '
        'OpInvertXY
        '
        Me.OpInvertXY.AutoSize = True
        Me.OpInvertXY.Location = New System.Drawing.Point(397, 385)
        Me.OpInvertXY.Name = "OpInvertXY"
        Me.OpInvertXY.Size = New System.Drawing.Size(102, 19)
        Me.OpInvertXY.TabIndex = 139
        Me.OpInvertXY.Text = "Inverti X con Y"
        Me.OpInvertXY.UseVisualStyleBackColor = True
        '
        'BtnEspFile
        '
        Me.BtnEspFile.Image = CType(resources.GetObject("BtnEspFile.Image"), System.Drawing.Image)
        Me.BtnEspFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEspFile.Location = New System.Drawing.Point(245, 409)
        Me.BtnEspFile.Name = "BtnEspFile"
        Me.BtnEspFile.Size = New System.Drawing.Size(200, 40)
        Me.BtnEspFile.TabIndex = 138
        Me.BtnEspFile.Text = "&Esporta su file"
        Me.BtnEspFile.UseVisualStyleBackColor = True
        '
        'BtnInterrOut
        '
        Me.BtnInterrOut.Enabled = False
        Me.BtnInterrOut.Image = CType(resources.GetObject("BtnInterrOut.Image"), System.Drawing.Image)
        Me.BtnInterrOut.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInterrOut.Location = New System.Drawing.Point(486, 409)
        Me.BtnInterrOut.Name = "BtnInterrOut"
        Me.BtnInterrOut.Size = New System.Drawing.Size(200, 40)
        Me.BtnInterrOut.TabIndex = 140
        Me.BtnInterrOut.Text = "&Interrompi invio"
        Me.BtnInterrOut.UseVisualStyleBackColor = True
        '
        'BtnRicarica
        '
        Me.BtnRicarica.Image = CType(resources.GetObject("BtnRicarica.Image"), System.Drawing.Image)
        Me.BtnRicarica.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRicarica.Location = New System.Drawing.Point(6, 409)
        Me.BtnRicarica.Name = "BtnRicarica"
        Me.BtnRicarica.Size = New System.Drawing.Size(200, 40)
        Me.BtnRicarica.TabIndex = 137
        Me.BtnRicarica.Text = "&Invia a strumento"
        Me.BtnRicarica.UseVisualStyleBackColor = True
        '
        'ListOut
        '
        Me.ListOut.FormattingEnabled = True
        Me.ListOut.ItemHeight = 15
        Me.ListOut.Location = New System.Drawing.Point(3, 24)
        Me.ListOut.Name = "ListOut"
        Me.ListOut.Size = New System.Drawing.Size(686, 274)
        Me.ListOut.TabIndex = 136
        '
        'LblTit5
        '
        Me.LblTit5.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit5.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit5.Location = New System.Drawing.Point(3, 5)
        Me.LblTit5.Name = "LblTit5"
        Me.LblTit5.Size = New System.Drawing.Size(686, 18)
        Me.LblTit5.TabIndex = 135
        Me.LblTit5.Text = "Lista delle coordinate da ricaricare sullo strumento o esportare su file"
        '
        'TabProfili
        '
        Me.TabProfili.Controls.Add(Me.BtnImpProf)
        Me.TabProfili.Controls.Add(Me.BtnCancProf)
        Me.TabProfili.Controls.Add(Me.BtnSaveProf)
        Me.TabProfili.Controls.Add(Me.Label19)
        Me.TabProfili.Controls.Add(Me.TxtNoteProf)
        Me.TabProfili.Controls.Add(Me.Label18)
        Me.TabProfili.Controls.Add(Me.TxtNomeProf)
        Me.TabProfili.Controls.Add(Me.ListProfili)
        Me.TabProfili.Controls.Add(Me.LblTit6)
        Me.TabProfili.Location = New System.Drawing.Point(4, 39)
        Me.TabProfili.Name = "TabProfili"
        Me.TabProfili.Size = New System.Drawing.Size(692, 462)
        Me.TabProfili.TabIndex = 4
        Me.TabProfili.Text = "Profili strumenti"
        Me.TabProfili.UseVisualStyleBackColor = True
        '
        'BtnImpProf
        '
        Me.BtnImpProf.Image = CType(resources.GetObject("BtnImpProf.Image"), System.Drawing.Image)
        Me.BtnImpProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImpProf.Location = New System.Drawing.Point(440, 124)
        Me.BtnImpProf.Name = "BtnImpProf"
        Me.BtnImpProf.Size = New System.Drawing.Size(212, 50)
        Me.BtnImpProf.TabIndex = 149
        Me.BtnImpProf.Text = "&Imposta profilo"
        Me.BtnImpProf.UseVisualStyleBackColor = True
        '
        'BtnCancProf
        '
        Me.BtnCancProf.Image = CType(resources.GetObject("BtnCancProf.Image"), System.Drawing.Image)
        Me.BtnCancProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancProf.Location = New System.Drawing.Point(440, 180)
        Me.BtnCancProf.Name = "BtnCancProf"
        Me.BtnCancProf.Size = New System.Drawing.Size(212, 50)
        Me.BtnCancProf.TabIndex = 148
        Me.BtnCancProf.Text = "&Cancella profilo"
        Me.BtnCancProf.UseVisualStyleBackColor = True
        '
        'BtnSaveProf
        '
        Me.BtnSaveProf.Image = CType(resources.GetObject("BtnSaveProf.Image"), System.Drawing.Image)
        Me.BtnSaveProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSaveProf.Location = New System.Drawing.Point(440, 236)
        Me.BtnSaveProf.Name = "BtnSaveProf"
        Me.BtnSaveProf.Size = New System.Drawing.Size(212, 50)
        Me.BtnSaveProf.TabIndex = 147
        Me.BtnSaveProf.Text = "&Salva profilo"
        Me.BtnSaveProf.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(3, 354)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(146, 16)
        Me.Label19.TabIndex = 146
        Me.Label19.Text = "Descrizione del profilo :"
        '
        'TxtNoteProf
        '
        Me.TxtNoteProf.Location = New System.Drawing.Point(3, 373)
        Me.TxtNoteProf.Multiline = True
        Me.TxtNoteProf.Name = "TxtNoteProf"
        Me.TxtNoteProf.Size = New System.Drawing.Size(401, 81)
        Me.TxtNoteProf.TabIndex = 145
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(3, 331)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(107, 17)
        Me.Label18.TabIndex = 144
        Me.Label18.Text = "Nome del profilo ="
        '
        'TxtNomeProf
        '
        Me.TxtNomeProf.Location = New System.Drawing.Point(116, 328)
        Me.TxtNomeProf.Name = "TxtNomeProf"
        Me.TxtNomeProf.Size = New System.Drawing.Size(288, 21)
        Me.TxtNomeProf.TabIndex = 143
        '
        'ListProfili
        '
        Me.ListProfili.HideSelection = False
        Me.ListProfili.Location = New System.Drawing.Point(3, 24)
        Me.ListProfili.Name = "ListProfili"
        Me.ListProfili.Size = New System.Drawing.Size(401, 297)
        Me.ListProfili.TabIndex = 91
        Me.ListProfili.UseCompatibleStateImageBehavior = False
        '
        'LblTit6
        '
        Me.LblTit6.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit6.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit6.Location = New System.Drawing.Point(3, 5)
        Me.LblTit6.Name = "LblTit6"
        Me.LblTit6.Size = New System.Drawing.Size(401, 18)
        Me.LblTit6.TabIndex = 90
        Me.LblTit6.Text = "Lista dei profili strumento salvati"
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(556, 517)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(150, 46)
        Me.BtnClose.TabIndex = 1
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'ThImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(712, 568)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.TabImport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "ThImport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drasanex Import / Export"
        Me.TabImport.ResumeLayout(False)
        Me.TabFormato.ResumeLayout(False)
        Me.TabFormato.PerformLayout()
        Me.TabStrum.ResumeLayout(False)
        Me.TabStrum.PerformLayout()
        Me.TabScarico.ResumeLayout(False)
        Me.TabScarico.PerformLayout()
        Me.TabRicarico.ResumeLayout(False)
        Me.TabRicarico.PerformLayout()
        Me.TabProfili.ResumeLayout(False)
        Me.TabProfili.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
