Partial Class MeasurementForm
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MeasurementForm))
        Me.TabGestStrum = New System.Windows.Forms.TabControl()
        Me.TabMisura = New System.Windows.Forms.TabPage()
        Me.OpAggPtoLibMis = New System.Windows.Forms.CheckBox()
        Me.ListStaz = New System.Windows.Forms.ComboBox()
        Me.OpImg = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txt_basso = New System.Windows.Forms.TextBox()
        Me.txt_Alto = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txt_sx = New System.Windows.Forms.TextBox()
        Me.txt_indietro = New System.Windows.Forms.TextBox()
        Me.txt_avanti = New System.Windows.Forms.TextBox()
        Me.pic_punto = New System.Windows.Forms.PictureBox()
        Me.txt_dx = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.BtnStop = New System.Windows.Forms.Button()
        Me.LabMis = New System.Windows.Forms.Label()
        Me.btn_mis_ang = New System.Windows.Forms.Button()
        Me.btn_mis_tot = New System.Windows.Forms.Button()
        Me.BtnRifiuta = New System.Windows.Forms.Button()
        Me.BtnAccetta = New System.Windows.Forms.Button()
        Me.ListCode = New System.Windows.Forms.ComboBox()
        Me.ListDescriz = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHpr = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblZen = New System.Windows.Forms.Label()
        Me.TxtDist = New System.Windows.Forms.TextBox()
        Me.TxtZenit = New System.Windows.Forms.TextBox()
        Me.TxtAzim = New System.Windows.Forms.TextBox()
        Me.LblNomeP = New System.Windows.Forms.Label()
        Me.TxtNomePto = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtHstaz = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LblAzim = New System.Windows.Forms.Label()
        Me.TabListStrum = New System.Windows.Forms.TabPage()
        Me.BtnHelp = New System.Windows.Forms.Button()
        Me.OpMisAuto = New System.Windows.Forms.CheckBox()
        Me.lst_stop = New System.Windows.Forms.ComboBox()
        Me.lst_dati = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LstAttesa = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.op_init_com = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Op_crlf = New System.Windows.Forms.CheckBox()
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
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ListStrum = New System.Windows.Forms.ListBox()
        Me.TabDebug = New System.Windows.Forms.TabPage()
        Me.OpSaveFile = New System.Windows.Forms.CheckBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TxtDebug = New System.Windows.Forms.TextBox()
        Me.TimerAtt = New System.Windows.Forms.Timer(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.LblNomeLib = New System.Windows.Forms.Label()
        Me.TabGestStrum.SuspendLayout()
        Me.TabMisura.SuspendLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_punto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabListStrum.SuspendLayout()
        Me.TabDebug.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabGestStrum
        '
        Me.TabGestStrum.Controls.Add(Me.TabMisura)
        Me.TabGestStrum.Controls.Add(Me.TabListStrum)
        Me.TabGestStrum.Controls.Add(Me.TabDebug)
        Me.TabGestStrum.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabGestStrum.Location = New System.Drawing.Point(6, 6)
        Me.TabGestStrum.Name = "TabGestStrum"
        Me.TabGestStrum.SelectedIndex = 0
        Me.TabGestStrum.Size = New System.Drawing.Size(672, 352)
        Me.TabGestStrum.TabIndex = 0
        '
        'TabMisura
        '
        Me.TabMisura.Controls.Add(Me.OpAggPtoLibMis)
        Me.TabMisura.Controls.Add(Me.ListStaz)
        Me.TabMisura.Controls.Add(Me.OpImg)
        Me.TabMisura.Controls.Add(Me.Label18)
        Me.TabMisura.Controls.Add(Me.PictureBox7)
        Me.TabMisura.Controls.Add(Me.PictureBox6)
        Me.TabMisura.Controls.Add(Me.PictureBox5)
        Me.TabMisura.Controls.Add(Me.Label24)
        Me.TabMisura.Controls.Add(Me.Label23)
        Me.TabMisura.Controls.Add(Me.txt_basso)
        Me.TabMisura.Controls.Add(Me.txt_Alto)
        Me.TabMisura.Controls.Add(Me.Label22)
        Me.TabMisura.Controls.Add(Me.Label21)
        Me.TabMisura.Controls.Add(Me.Label20)
        Me.TabMisura.Controls.Add(Me.Label19)
        Me.TabMisura.Controls.Add(Me.PictureBox4)
        Me.TabMisura.Controls.Add(Me.PictureBox3)
        Me.TabMisura.Controls.Add(Me.PictureBox2)
        Me.TabMisura.Controls.Add(Me.PictureBox1)
        Me.TabMisura.Controls.Add(Me.txt_sx)
        Me.TabMisura.Controls.Add(Me.txt_indietro)
        Me.TabMisura.Controls.Add(Me.txt_avanti)
        Me.TabMisura.Controls.Add(Me.pic_punto)
        Me.TabMisura.Controls.Add(Me.txt_dx)
        Me.TabMisura.Controls.Add(Me.Label17)
        Me.TabMisura.Controls.Add(Me.BtnStop)
        Me.TabMisura.Controls.Add(Me.LabMis)
        Me.TabMisura.Controls.Add(Me.btn_mis_ang)
        Me.TabMisura.Controls.Add(Me.btn_mis_tot)
        Me.TabMisura.Controls.Add(Me.BtnRifiuta)
        Me.TabMisura.Controls.Add(Me.BtnAccetta)
        Me.TabMisura.Controls.Add(Me.ListCode)
        Me.TabMisura.Controls.Add(Me.ListDescriz)
        Me.TabMisura.Controls.Add(Me.Label4)
        Me.TabMisura.Controls.Add(Me.Label2)
        Me.TabMisura.Controls.Add(Me.TxtHpr)
        Me.TabMisura.Controls.Add(Me.Label7)
        Me.TabMisura.Controls.Add(Me.Label6)
        Me.TabMisura.Controls.Add(Me.LblZen)
        Me.TabMisura.Controls.Add(Me.TxtDist)
        Me.TabMisura.Controls.Add(Me.TxtZenit)
        Me.TabMisura.Controls.Add(Me.TxtAzim)
        Me.TabMisura.Controls.Add(Me.LblNomeP)
        Me.TabMisura.Controls.Add(Me.TxtNomePto)
        Me.TabMisura.Controls.Add(Me.Label9)
        Me.TabMisura.Controls.Add(Me.TxtHstaz)
        Me.TabMisura.Controls.Add(Me.Label16)
        Me.TabMisura.Controls.Add(Me.LblAzim)
        Me.TabMisura.Location = New System.Drawing.Point(4, 29)
        Me.TabMisura.Name = "TabMisura"
        Me.TabMisura.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMisura.Size = New System.Drawing.Size(664, 319)
        Me.TabMisura.TabIndex = 1
        Me.TabMisura.Text = "Esegui misura"
        Me.TabMisura.UseVisualStyleBackColor = True
        '
        'OpAggPtoLibMis
        '
        Me.OpAggPtoLibMis.AutoSize = True
        Me.OpAggPtoLibMis.Location = New System.Drawing.Point(253, 288)
        Me.OpAggPtoLibMis.Name = "OpAggPtoLibMis"
        Me.OpAggPtoLibMis.Size = New System.Drawing.Size(222, 24)
        Me.OpAggPtoLibMis.TabIndex = 126
        Me.OpAggPtoLibMis.Text = "Aggiungi il punto nel libretto"
        Me.OpAggPtoLibMis.UseVisualStyleBackColor = True
        Me.OpAggPtoLibMis.Visible = False
        '
        'ListStaz
        '
        Me.ListStaz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListStaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListStaz.FormattingEnabled = True
        Me.ListStaz.Location = New System.Drawing.Point(151, 24)
        Me.ListStaz.Name = "ListStaz"
        Me.ListStaz.Size = New System.Drawing.Size(176, 26)
        Me.ListStaz.TabIndex = 125
        '
        'OpImg
        '
        Me.OpImg.AutoSize = True
        Me.OpImg.Location = New System.Drawing.Point(11, 288)
        Me.OpImg.Name = "OpImg"
        Me.OpImg.Size = New System.Drawing.Size(213, 24)
        Me.OpImg.TabIndex = 124
        Me.OpImg.Text = "Associa schizzo/immagine"
        Me.OpImg.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label18.Location = New System.Drawing.Point(335, 3)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(324, 18)
        Me.Label18.TabIndex = 123
        Me.Label18.Text = " Offset - Posizione del prisma rispetto al punto"
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(594, 99)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox7.TabIndex = 109
        Me.PictureBox7.TabStop = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(594, 120)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox6.TabIndex = 110
        Me.PictureBox6.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(594, 79)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox5.TabIndex = 111
        Me.PictureBox5.TabStop = False
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(569, 168)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(58, 16)
        Me.Label24.TabIndex = 112
        Me.Label24.Text = "Sotto"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(572, 31)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(55, 18)
        Me.Label23.TabIndex = 113
        Me.Label23.Text = "Sopra"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txt_basso
        '
        Me.txt_basso.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_basso.Location = New System.Drawing.Point(572, 141)
        Me.txt_basso.Name = "txt_basso"
        Me.txt_basso.Size = New System.Drawing.Size(58, 22)
        Me.txt_basso.TabIndex = 108
        Me.txt_basso.Text = "0"
        '
        'txt_Alto
        '
        Me.txt_Alto.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Alto.Location = New System.Drawing.Point(572, 52)
        Me.txt_Alto.Name = "txt_Alto"
        Me.txt_Alto.Size = New System.Drawing.Size(58, 22)
        Me.txt_Alto.TabIndex = 107
        Me.txt_Alto.Text = "0"
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(494, 79)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(58, 16)
        Me.Label22.TabIndex = 114
        Me.Label22.Text = "Destra"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(359, 78)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(65, 16)
        Me.Label21.TabIndex = 115
        Me.Label21.Text = "Sinistra"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(428, 168)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(61, 16)
        Me.Label20.TabIndex = 116
        Me.Label20.Text = "Avanti"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(428, 31)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(60, 16)
        Me.Label19.TabIndex = 117
        Me.Label19.Text = "Indietro"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(451, 120)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox4.TabIndex = 118
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(430, 99)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox3.TabIndex = 119
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(451, 79)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox2.TabIndex = 120
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(473, 99)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox1.TabIndex = 121
        Me.PictureBox1.TabStop = False
        '
        'txt_sx
        '
        Me.txt_sx.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_sx.Location = New System.Drawing.Point(362, 97)
        Me.txt_sx.Name = "txt_sx"
        Me.txt_sx.Size = New System.Drawing.Size(58, 22)
        Me.txt_sx.TabIndex = 106
        Me.txt_sx.Text = "0"
        '
        'txt_indietro
        '
        Me.txt_indietro.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_indietro.Location = New System.Drawing.Point(430, 52)
        Me.txt_indietro.Name = "txt_indietro"
        Me.txt_indietro.Size = New System.Drawing.Size(58, 22)
        Me.txt_indietro.TabIndex = 105
        Me.txt_indietro.Text = "0"
        '
        'txt_avanti
        '
        Me.txt_avanti.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_avanti.Location = New System.Drawing.Point(430, 141)
        Me.txt_avanti.Name = "txt_avanti"
        Me.txt_avanti.Size = New System.Drawing.Size(58, 22)
        Me.txt_avanti.TabIndex = 104
        Me.txt_avanti.Text = "0"
        '
        'pic_punto
        '
        Me.pic_punto.Image = CType(resources.GetObject("pic_punto.Image"), System.Drawing.Image)
        Me.pic_punto.Location = New System.Drawing.Point(451, 99)
        Me.pic_punto.Name = "pic_punto"
        Me.pic_punto.Size = New System.Drawing.Size(15, 15)
        Me.pic_punto.TabIndex = 122
        Me.pic_punto.TabStop = False
        '
        'txt_dx
        '
        Me.txt_dx.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_dx.Location = New System.Drawing.Point(494, 97)
        Me.txt_dx.Name = "txt_dx"
        Me.txt_dx.Size = New System.Drawing.Size(58, 22)
        Me.txt_dx.TabIndex = 103
        Me.txt_dx.Text = "0"
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(3, 3)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(324, 18)
        Me.Label17.TabIndex = 88
        Me.Label17.Text = " Esegue misura da strumento"
        '
        'BtnStop
        '
        Me.BtnStop.Enabled = False
        Me.BtnStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnStop.Image = CType(resources.GetObject("BtnStop.Image"), System.Drawing.Image)
        Me.BtnStop.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnStop.Location = New System.Drawing.Point(178, 250)
        Me.BtnStop.Name = "BtnStop"
        Me.BtnStop.Size = New System.Drawing.Size(150, 30)
        Me.BtnStop.TabIndex = 73
        Me.BtnStop.Text = "Stop"
        '
        'LabMis
        '
        Me.LabMis.BackColor = System.Drawing.SystemColors.Info
        Me.LabMis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabMis.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabMis.ForeColor = System.Drawing.Color.Red
        Me.LabMis.Location = New System.Drawing.Point(339, 256)
        Me.LabMis.Name = "LabMis"
        Me.LabMis.Size = New System.Drawing.Size(312, 25)
        Me.LabMis.TabIndex = 74
        Me.LabMis.Text = "Misura in corso ..."
        Me.LabMis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabMis.Visible = False
        '
        'btn_mis_ang
        '
        Me.btn_mis_ang.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_mis_ang.Image = CType(resources.GetObject("btn_mis_ang.Image"), System.Drawing.Image)
        Me.btn_mis_ang.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_mis_ang.Location = New System.Drawing.Point(178, 204)
        Me.btn_mis_ang.Name = "btn_mis_ang"
        Me.btn_mis_ang.Size = New System.Drawing.Size(150, 40)
        Me.btn_mis_ang.TabIndex = 72
        Me.btn_mis_ang.Text = "Solo angoli"
        '
        'btn_mis_tot
        '
        Me.btn_mis_tot.BackColor = System.Drawing.SystemColors.Control
        Me.btn_mis_tot.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_mis_tot.Image = CType(resources.GetObject("btn_mis_tot.Image"), System.Drawing.Image)
        Me.btn_mis_tot.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_mis_tot.Location = New System.Drawing.Point(11, 204)
        Me.btn_mis_tot.Name = "btn_mis_tot"
        Me.btn_mis_tot.Size = New System.Drawing.Size(150, 76)
        Me.btn_mis_tot.TabIndex = 71
        Me.btn_mis_tot.Text = "Misura ..."
        Me.btn_mis_tot.UseVisualStyleBackColor = False
        '
        'BtnRifiuta
        '
        Me.BtnRifiuta.BackColor = System.Drawing.SystemColors.Control
        Me.BtnRifiuta.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnRifiuta.Image = CType(resources.GetObject("BtnRifiuta.Image"), System.Drawing.Image)
        Me.BtnRifiuta.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRifiuta.Location = New System.Drawing.Point(499, 199)
        Me.BtnRifiuta.Name = "BtnRifiuta"
        Me.BtnRifiuta.Size = New System.Drawing.Size(152, 50)
        Me.BtnRifiuta.TabIndex = 70
        Me.BtnRifiuta.Text = "Rifiuta"
        Me.BtnRifiuta.UseVisualStyleBackColor = False
        '
        'BtnAccetta
        '
        Me.BtnAccetta.BackColor = System.Drawing.SystemColors.Control
        Me.BtnAccetta.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAccetta.Image = CType(resources.GetObject("BtnAccetta.Image"), System.Drawing.Image)
        Me.BtnAccetta.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAccetta.Location = New System.Drawing.Point(339, 199)
        Me.BtnAccetta.Name = "BtnAccetta"
        Me.BtnAccetta.Size = New System.Drawing.Size(152, 50)
        Me.BtnAccetta.TabIndex = 69
        Me.BtnAccetta.Text = "Accetta"
        Me.BtnAccetta.UseVisualStyleBackColor = False
        '
        'ListCode
        '
        Me.ListCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListCode.Location = New System.Drawing.Point(228, 174)
        Me.ListCode.Name = "ListCode"
        Me.ListCode.Size = New System.Drawing.Size(100, 24)
        Me.ListCode.TabIndex = 68
        '
        'ListDescriz
        '
        Me.ListDescriz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListDescriz.Location = New System.Drawing.Point(119, 174)
        Me.ListDescriz.Name = "ListDescriz"
        Me.ListDescriz.Size = New System.Drawing.Size(100, 24)
        Me.ListDescriz.TabIndex = 67
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(228, 156)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 16)
        Me.Label4.TabIndex = 75
        Me.Label4.Text = "Codice :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(118, 156)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 16)
        Me.Label2.TabIndex = 76
        Me.Label2.Text = "Descrizione :"
        '
        'TxtHpr
        '
        Me.TxtHpr.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHpr.Location = New System.Drawing.Point(11, 174)
        Me.TxtHpr.MaxLength = 20
        Me.TxtHpr.Name = "TxtHpr"
        Me.TxtHpr.Size = New System.Drawing.Size(100, 24)
        Me.TxtHpr.TabIndex = 66
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(11, 156)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 16)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "H. Prisma :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(228, 113)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 16)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Distanza :"
        '
        'LblZen
        '
        Me.LblZen.AutoSize = True
        Me.LblZen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblZen.Location = New System.Drawing.Point(118, 113)
        Me.LblZen.Name = "LblZen"
        Me.LblZen.Size = New System.Drawing.Size(43, 16)
        Me.LblZen.TabIndex = 79
        Me.LblZen.Text = "Zenit :"
        '
        'TxtDist
        '
        Me.TxtDist.BackColor = System.Drawing.SystemColors.Info
        Me.TxtDist.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtDist.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDist.Location = New System.Drawing.Point(228, 131)
        Me.TxtDist.MaxLength = 20
        Me.TxtDist.Name = "TxtDist"
        Me.TxtDist.Size = New System.Drawing.Size(100, 24)
        Me.TxtDist.TabIndex = 65
        '
        'TxtZenit
        '
        Me.TxtZenit.BackColor = System.Drawing.SystemColors.Info
        Me.TxtZenit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtZenit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtZenit.Location = New System.Drawing.Point(119, 131)
        Me.TxtZenit.MaxLength = 20
        Me.TxtZenit.Name = "TxtZenit"
        Me.TxtZenit.Size = New System.Drawing.Size(100, 24)
        Me.TxtZenit.TabIndex = 64
        '
        'TxtAzim
        '
        Me.TxtAzim.BackColor = System.Drawing.SystemColors.Info
        Me.TxtAzim.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtAzim.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtAzim.Location = New System.Drawing.Point(11, 131)
        Me.TxtAzim.MaxLength = 20
        Me.TxtAzim.Name = "TxtAzim"
        Me.TxtAzim.Size = New System.Drawing.Size(100, 24)
        Me.TxtAzim.TabIndex = 63
        '
        'LblNomeP
        '
        Me.LblNomeP.AutoSize = True
        Me.LblNomeP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNomeP.Location = New System.Drawing.Point(8, 84)
        Me.LblNomeP.Name = "LblNomeP"
        Me.LblNomeP.Size = New System.Drawing.Size(88, 16)
        Me.LblNomeP.TabIndex = 80
        Me.LblNomeP.Text = "Nome Punto :"
        '
        'TxtNomePto
        '
        Me.TxtNomePto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtNomePto.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNomePto.Location = New System.Drawing.Point(151, 81)
        Me.TxtNomePto.MaxLength = 20
        Me.TxtNomePto.Name = "TxtNomePto"
        Me.TxtNomePto.Size = New System.Drawing.Size(176, 24)
        Me.TxtNomePto.TabIndex = 62
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(129, 16)
        Me.Label9.TabIndex = 81
        Me.Label9.Text = "Altezza strumentale :"
        '
        'TxtHstaz
        '
        Me.TxtHstaz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtHstaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHstaz.Location = New System.Drawing.Point(151, 53)
        Me.TxtHstaz.MaxLength = 20
        Me.TxtHstaz.Name = "TxtHstaz"
        Me.TxtHstaz.Size = New System.Drawing.Size(176, 24)
        Me.TxtHstaz.TabIndex = 61
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(8, 28)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(106, 16)
        Me.Label16.TabIndex = 82
        Me.Label16.Text = "Nome Stazione :"
        '
        'LblAzim
        '
        Me.LblAzim.AutoSize = True
        Me.LblAzim.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAzim.Location = New System.Drawing.Point(11, 113)
        Me.LblAzim.Name = "LblAzim"
        Me.LblAzim.Size = New System.Drawing.Size(53, 16)
        Me.LblAzim.TabIndex = 83
        Me.LblAzim.Text = "Azimut :"
        '
        'TabListStrum
        '
        Me.TabListStrum.Controls.Add(Me.BtnHelp)
        Me.TabListStrum.Controls.Add(Me.OpMisAuto)
        Me.TabListStrum.Controls.Add(Me.lst_stop)
        Me.TabListStrum.Controls.Add(Me.lst_dati)
        Me.TabListStrum.Controls.Add(Me.Label1)
        Me.TabListStrum.Controls.Add(Me.LstAttesa)
        Me.TabListStrum.Controls.Add(Me.Label25)
        Me.TabListStrum.Controls.Add(Me.op_init_com)
        Me.TabListStrum.Controls.Add(Me.Label15)
        Me.TabListStrum.Controls.Add(Me.Op_crlf)
        Me.TabListStrum.Controls.Add(Me.op_xon)
        Me.TabListStrum.Controls.Add(Me.op_rts)
        Me.TabListStrum.Controls.Add(Me.op_dtr)
        Me.TabListStrum.Controls.Add(Me.TxtTimeOut)
        Me.TabListStrum.Controls.Add(Me.lst_par)
        Me.TabListStrum.Controls.Add(Me.Label13)
        Me.TabListStrum.Controls.Add(Me.Label12)
        Me.TabListStrum.Controls.Add(Me.Label11)
        Me.TabListStrum.Controls.Add(Me.lst_baud)
        Me.TabListStrum.Controls.Add(Me.lst_porta)
        Me.TabListStrum.Controls.Add(Me.Label8)
        Me.TabListStrum.Controls.Add(Me.Label10)
        Me.TabListStrum.Controls.Add(Me.Label14)
        Me.TabListStrum.Controls.Add(Me.Label5)
        Me.TabListStrum.Controls.Add(Me.ListStrum)
        Me.TabListStrum.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabListStrum.Location = New System.Drawing.Point(4, 29)
        Me.TabListStrum.Name = "TabListStrum"
        Me.TabListStrum.Padding = New System.Windows.Forms.Padding(3)
        Me.TabListStrum.Size = New System.Drawing.Size(664, 319)
        Me.TabListStrum.TabIndex = 0
        Me.TabListStrum.Text = "Strumentazione"
        Me.TabListStrum.UseVisualStyleBackColor = True
        '
        'BtnHelp
        '
        Me.BtnHelp.Image = CType(resources.GetObject("BtnHelp.Image"), System.Drawing.Image)
        Me.BtnHelp.Location = New System.Drawing.Point(622, 282)
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.Size = New System.Drawing.Size(30, 30)
        Me.BtnHelp.TabIndex = 118
        Me.BtnHelp.UseVisualStyleBackColor = True
        '
        'OpMisAuto
        '
        Me.OpMisAuto.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpMisAuto.Location = New System.Drawing.Point(332, 289)
        Me.OpMisAuto.Name = "OpMisAuto"
        Me.OpMisAuto.Size = New System.Drawing.Size(282, 24)
        Me.OpMisAuto.TabIndex = 117
        Me.OpMisAuto.Text = "Avvia misura automaticamente"
        '
        'lst_stop
        '
        Me.lst_stop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_stop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_stop.Location = New System.Drawing.Point(400, 99)
        Me.lst_stop.Name = "lst_stop"
        Me.lst_stop.Size = New System.Drawing.Size(90, 24)
        Me.lst_stop.TabIndex = 100
        '
        'lst_dati
        '
        Me.lst_dati.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_dati.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_dati.Location = New System.Drawing.Point(400, 65)
        Me.lst_dati.Name = "lst_dati"
        Me.lst_dati.Size = New System.Drawing.Size(90, 24)
        Me.lst_dati.TabIndex = 98
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(320, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(340, 18)
        Me.Label1.TabIndex = 116
        Me.Label1.Text = " Parametri di comunicazione"
        '
        'LstAttesa
        '
        Me.LstAttesa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LstAttesa.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LstAttesa.Location = New System.Drawing.Point(475, 195)
        Me.LstAttesa.Name = "LstAttesa"
        Me.LstAttesa.Size = New System.Drawing.Size(166, 24)
        Me.LstAttesa.TabIndex = 107
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(328, 198)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(170, 20)
        Me.Label25.TabIndex = 108
        Me.Label25.Text = "Tempo attesa dati :"
        '
        'op_init_com
        '
        Me.op_init_com.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_init_com.Location = New System.Drawing.Point(332, 229)
        Me.op_init_com.Name = "op_init_com"
        Me.op_init_com.Size = New System.Drawing.Size(258, 24)
        Me.op_init_com.TabIndex = 106
        Me.op_init_com.Text = "Inizializza comunicazione"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(328, 135)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(82, 16)
        Me.Label15.TabIndex = 109
        Me.Label15.Text = "Flusso :"
        '
        'Op_crlf
        '
        Me.Op_crlf.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Op_crlf.Location = New System.Drawing.Point(332, 259)
        Me.Op_crlf.Name = "Op_crlf"
        Me.Op_crlf.Size = New System.Drawing.Size(282, 24)
        Me.Op_crlf.TabIndex = 105
        Me.Op_crlf.Text = "Aggiungi CRLF a sequenze ASCII"
        '
        'op_xon
        '
        Me.op_xon.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_xon.Location = New System.Drawing.Point(554, 162)
        Me.op_xon.Name = "op_xon"
        Me.op_xon.Size = New System.Drawing.Size(110, 20)
        Me.op_xon.TabIndex = 104
        Me.op_xon.Text = "Xon/Xoff"
        '
        'op_rts
        '
        Me.op_rts.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_rts.Location = New System.Drawing.Point(448, 162)
        Me.op_rts.Name = "op_rts"
        Me.op_rts.Size = New System.Drawing.Size(100, 20)
        Me.op_rts.TabIndex = 103
        Me.op_rts.Text = "RTS/CTS"
        '
        'op_dtr
        '
        Me.op_dtr.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_dtr.Location = New System.Drawing.Point(338, 162)
        Me.op_dtr.Name = "op_dtr"
        Me.op_dtr.Size = New System.Drawing.Size(104, 20)
        Me.op_dtr.TabIndex = 102
        Me.op_dtr.Text = "DTR/DSR"
        '
        'TxtTimeOut
        '
        Me.TxtTimeOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtTimeOut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTimeOut.Location = New System.Drawing.Point(579, 99)
        Me.TxtTimeOut.Name = "TxtTimeOut"
        Me.TxtTimeOut.Size = New System.Drawing.Size(74, 22)
        Me.TxtTimeOut.TabIndex = 101
        Me.TxtTimeOut.Text = "30"
        '
        'lst_par
        '
        Me.lst_par.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_par.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_par.Location = New System.Drawing.Point(562, 64)
        Me.lst_par.Name = "lst_par"
        Me.lst_par.Size = New System.Drawing.Size(90, 24)
        Me.lst_par.TabIndex = 99
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(504, 68)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(62, 20)
        Me.Label13.TabIndex = 110
        Me.Label13.Text = "Parità :"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(328, 102)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(85, 25)
        Me.Label12.TabIndex = 111
        Me.Label12.Text = "Bit stop :"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(328, 68)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 20)
        Me.Label11.TabIndex = 112
        Me.Label11.Text = "Bit dati :"
        '
        'lst_baud
        '
        Me.lst_baud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_baud.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_baud.Location = New System.Drawing.Point(562, 31)
        Me.lst_baud.Name = "lst_baud"
        Me.lst_baud.Size = New System.Drawing.Size(90, 24)
        Me.lst_baud.TabIndex = 97
        '
        'lst_porta
        '
        Me.lst_porta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_porta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_porta.Location = New System.Drawing.Point(400, 31)
        Me.lst_porta.Name = "lst_porta"
        Me.lst_porta.Size = New System.Drawing.Size(90, 24)
        Me.lst_porta.TabIndex = 96
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(328, 34)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 20)
        Me.Label8.TabIndex = 113
        Me.Label8.Text = "Porta :"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(504, 34)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(69, 18)
        Me.Label10.TabIndex = 114
        Me.Label10.Text = "Baud :"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(504, 101)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(93, 20)
        Me.Label14.TabIndex = 115
        Me.Label14.Text = "Timeout :"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label5.Location = New System.Drawing.Point(3, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(311, 18)
        Me.Label5.TabIndex = 87
        Me.Label5.Text = " Lista strumenti supportati"
        '
        'ListStrum
        '
        Me.ListStrum.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListStrum.FormattingEnabled = True
        Me.ListStrum.ItemHeight = 20
        Me.ListStrum.Location = New System.Drawing.Point(3, 28)
        Me.ListStrum.Name = "ListStrum"
        Me.ListStrum.Size = New System.Drawing.Size(311, 284)
        Me.ListStrum.TabIndex = 0
        '
        'TabDebug
        '
        Me.TabDebug.Controls.Add(Me.OpSaveFile)
        Me.TabDebug.Controls.Add(Me.Label26)
        Me.TabDebug.Controls.Add(Me.TxtDebug)
        Me.TabDebug.Location = New System.Drawing.Point(4, 29)
        Me.TabDebug.Name = "TabDebug"
        Me.TabDebug.Size = New System.Drawing.Size(664, 319)
        Me.TabDebug.TabIndex = 2
        Me.TabDebug.Text = "Debug"
        Me.TabDebug.UseVisualStyleBackColor = True
        '
        'OpSaveFile
        '
        Me.OpSaveFile.AutoSize = True
        Me.OpSaveFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpSaveFile.Location = New System.Drawing.Point(6, 295)
        Me.OpSaveFile.Name = "OpSaveFile"
        Me.OpSaveFile.Size = New System.Drawing.Size(147, 20)
        Me.OpSaveFile.TabIndex = 89
        Me.OpSaveFile.Text = "Crea file di ricezione"
        Me.OpSaveFile.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label26.Location = New System.Drawing.Point(3, 3)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(658, 18)
        Me.Label26.TabIndex = 88
        Me.Label26.Text = " Dati trasmissione da comunicare all'assistenza"
        '
        'TxtDebug
        '
        Me.TxtDebug.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDebug.Location = New System.Drawing.Point(3, 26)
        Me.TxtDebug.Multiline = True
        Me.TxtDebug.Name = "TxtDebug"
        Me.TxtDebug.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtDebug.Size = New System.Drawing.Size(656, 266)
        Me.TxtDebug.TabIndex = 0
        '
        'BtnClose
        '
        Me.BtnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(538, 364)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(140, 50)
        Me.BtnClose.TabIndex = 1
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'LblNomeLib
        '
        Me.LblNomeLib.AutoSize = True
        Me.LblNomeLib.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNomeLib.Location = New System.Drawing.Point(7, 364)
        Me.LblNomeLib.Name = "LblNomeLib"
        Me.LblNomeLib.Size = New System.Drawing.Size(187, 18)
        Me.LblNomeLib.TabIndex = 111
        Me.LblNomeLib.Text = "Libretto delle misure attivo :"
        '
        'MeasurementForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(689, 420)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblNomeLib)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.TabGestStrum)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "MeasurementForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Misura TPS"
        Me.TabGestStrum.ResumeLayout(False)
        Me.TabMisura.ResumeLayout(False)
        Me.TabMisura.PerformLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_punto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabListStrum.ResumeLayout(False)
        Me.TabListStrum.PerformLayout()
        Me.TabDebug.ResumeLayout(False)
        Me.TabDebug.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
