<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frm_setup
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_setup))
        Me.TabSetup = New System.Windows.Forms.TabControl()
        Me.TabProfili = New System.Windows.Forms.TabPage()
        Me.BtnModProf = New System.Windows.Forms.Button()
        Me.BtnRimuoviProf = New System.Windows.Forms.Button()
        Me.BtnProfCorr = New System.Windows.Forms.Button()
        Me.BtnAggProf = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListProfili = New System.Windows.Forms.ListView()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.BtnProgAntenna = New System.Windows.Forms.Button()
        Me.TabCOM = New System.Windows.Forms.TabPage()
        Me.PanWiFi = New System.Windows.Forms.GroupBox()
        Me.TxtWiFiTimeout = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TxtHostKey = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TxtPortaIp = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TxtMacAd = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.OpWiFi = New System.Windows.Forms.RadioButton()
        Me.OpBlue = New System.Windows.Forms.RadioButton()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.PanBlue = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lst_porta = New System.Windows.Forms.ComboBox()
        Me.lst_baud = New System.Windows.Forms.ComboBox()
        Me.TxtTimeout = New System.Windows.Forms.TextBox()
        Me.lst_dati = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.op_xon = New System.Windows.Forms.CheckBox()
        Me.lst_stop = New System.Windows.Forms.ComboBox()
        Me.op_rts = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.op_dtr = New System.Windows.Forms.CheckBox()
        Me.lst_par = New System.Windows.Forms.ComboBox()
        Me.TabNtrip = New System.Windows.Forms.TabPage()
        Me.BtnRemoveNtrip = New System.Windows.Forms.Button()
        Me.BtnAggNtrip = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxtPwdNtrip = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxtUserNtrip = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ListNTrip = New System.Windows.Forms.ListView()
        Me.BtnDownloadNtrip = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtPorta = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtIPNtrip = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtServerNtrip = New System.Windows.Forms.TextBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxtPin = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtUserID = New System.Windows.Forms.TextBox()
        Me.TxtAPN = New System.Windows.Forms.TextBox()
        Me.BtnCancProv = New System.Windows.Forms.Button()
        Me.BtnModifProv = New System.Windows.Forms.Button()
        Me.BtnAggProv = New System.Windows.Forms.Button()
        Me.ListProvider = New System.Windows.Forms.ListBox()
        Me.TxtNomeProv = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SerialPort = New ContrGPS.SerialPort(Me.components)
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.LblLog = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TabSetup.SuspendLayout()
        Me.TabProfili.SuspendLayout()
        Me.TabCOM.SuspendLayout()
        Me.PanWiFi.SuspendLayout()
        Me.PanBlue.SuspendLayout()
        Me.TabNtrip.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabSetup
        '
        Me.TabSetup.Controls.Add(Me.TabProfili)
        Me.TabSetup.Controls.Add(Me.TabCOM)
        Me.TabSetup.Controls.Add(Me.TabNtrip)
        Me.TabSetup.Controls.Add(Me.TabPage1)
        Me.TabSetup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabSetup.Location = New System.Drawing.Point(6, 6)
        Me.TabSetup.Name = "TabSetup"
        Me.TabSetup.SelectedIndex = 0
        Me.TabSetup.Size = New System.Drawing.Size(589, 249)
        Me.TabSetup.TabIndex = 1
        '
        'TabProfili
        '
        Me.TabProfili.Controls.Add(Me.BtnModProf)
        Me.TabProfili.Controls.Add(Me.BtnRimuoviProf)
        Me.TabProfili.Controls.Add(Me.BtnProfCorr)
        Me.TabProfili.Controls.Add(Me.BtnAggProf)
        Me.TabProfili.Controls.Add(Me.Label7)
        Me.TabProfili.Controls.Add(Me.ListProfili)
        Me.TabProfili.Controls.Add(Me.ProgBar)
        Me.TabProfili.Controls.Add(Me.BtnProgAntenna)
        Me.TabProfili.Location = New System.Drawing.Point(4, 25)
        Me.TabProfili.Name = "TabProfili"
        Me.TabProfili.Padding = New System.Windows.Forms.Padding(3)
        Me.TabProfili.Size = New System.Drawing.Size(581, 220)
        Me.TabProfili.TabIndex = 0
        Me.TabProfili.Text = "Profili antenna"
        Me.TabProfili.UseVisualStyleBackColor = True
        '
        'BtnModProf
        '
        Me.BtnModProf.Image = CType(resources.GetObject("BtnModProf.Image"), System.Drawing.Image)
        Me.BtnModProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnModProf.Location = New System.Drawing.Point(403, 103)
        Me.BtnModProf.Name = "BtnModProf"
        Me.BtnModProf.Size = New System.Drawing.Size(172, 32)
        Me.BtnModProf.TabIndex = 54
        Me.BtnModProf.Text = "Modifica profilo"
        Me.BtnModProf.UseVisualStyleBackColor = True
        '
        'BtnRimuoviProf
        '
        Me.BtnRimuoviProf.Image = CType(resources.GetObject("BtnRimuoviProf.Image"), System.Drawing.Image)
        Me.BtnRimuoviProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRimuoviProf.Location = New System.Drawing.Point(403, 65)
        Me.BtnRimuoviProf.Name = "BtnRimuoviProf"
        Me.BtnRimuoviProf.Size = New System.Drawing.Size(172, 32)
        Me.BtnRimuoviProf.TabIndex = 53
        Me.BtnRimuoviProf.Text = "Rimuovi profilo"
        Me.BtnRimuoviProf.UseVisualStyleBackColor = True
        '
        'BtnProfCorr
        '
        Me.BtnProfCorr.Image = CType(resources.GetObject("BtnProfCorr.Image"), System.Drawing.Image)
        Me.BtnProfCorr.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnProfCorr.Location = New System.Drawing.Point(403, 141)
        Me.BtnProfCorr.Name = "BtnProfCorr"
        Me.BtnProfCorr.Size = New System.Drawing.Size(172, 32)
        Me.BtnProfCorr.TabIndex = 52
        Me.BtnProfCorr.Text = "Profilo corrente"
        Me.BtnProfCorr.UseVisualStyleBackColor = True
        '
        'BtnAggProf
        '
        Me.BtnAggProf.Image = CType(resources.GetObject("BtnAggProf.Image"), System.Drawing.Image)
        Me.BtnAggProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAggProf.Location = New System.Drawing.Point(403, 27)
        Me.BtnAggProf.Name = "BtnAggProf"
        Me.BtnAggProf.Size = New System.Drawing.Size(172, 32)
        Me.BtnAggProf.TabIndex = 51
        Me.BtnAggProf.Text = "Aggiungi profilo"
        Me.BtnAggProf.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label7.Location = New System.Drawing.Point(6, 6)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(569, 18)
        Me.Label7.TabIndex = 50
        Me.Label7.Text = " Lista dei profili ricevitore configurati"
        '
        'ListProfili
        '
        Me.ListProfili.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListProfili.HideSelection = False
        Me.ListProfili.Location = New System.Drawing.Point(6, 27)
        Me.ListProfili.Name = "ListProfili"
        Me.ListProfili.Size = New System.Drawing.Size(385, 148)
        Me.ListProfili.TabIndex = 5
        Me.ListProfili.UseCompatibleStateImageBehavior = False
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(6, 185)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(385, 22)
        Me.ProgBar.TabIndex = 3
        '
        'BtnProgAntenna
        '
        Me.BtnProgAntenna.Image = CType(resources.GetObject("BtnProgAntenna.Image"), System.Drawing.Image)
        Me.BtnProgAntenna.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnProgAntenna.Location = New System.Drawing.Point(403, 179)
        Me.BtnProgAntenna.Name = "BtnProgAntenna"
        Me.BtnProgAntenna.Size = New System.Drawing.Size(172, 32)
        Me.BtnProgAntenna.TabIndex = 0
        Me.BtnProgAntenna.Text = "Programma GPS"
        Me.BtnProgAntenna.UseVisualStyleBackColor = True
        '
        'TabCOM
        '
        Me.TabCOM.Controls.Add(Me.PanWiFi)
        Me.TabCOM.Controls.Add(Me.OpWiFi)
        Me.TabCOM.Controls.Add(Me.OpBlue)
        Me.TabCOM.Controls.Add(Me.Label24)
        Me.TabCOM.Controls.Add(Me.Label21)
        Me.TabCOM.Controls.Add(Me.PanBlue)
        Me.TabCOM.Location = New System.Drawing.Point(4, 25)
        Me.TabCOM.Name = "TabCOM"
        Me.TabCOM.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCOM.Size = New System.Drawing.Size(581, 220)
        Me.TabCOM.TabIndex = 1
        Me.TabCOM.Text = "Parametri connessione"
        Me.TabCOM.UseVisualStyleBackColor = True
        '
        'PanWiFi
        '
        Me.PanWiFi.Controls.Add(Me.Label29)
        Me.PanWiFi.Controls.Add(Me.TxtWiFiTimeout)
        Me.PanWiFi.Controls.Add(Me.Label23)
        Me.PanWiFi.Controls.Add(Me.TxtHostKey)
        Me.PanWiFi.Controls.Add(Me.Label28)
        Me.PanWiFi.Controls.Add(Me.TxtPortaIp)
        Me.PanWiFi.Controls.Add(Me.Label27)
        Me.PanWiFi.Controls.Add(Me.Label26)
        Me.PanWiFi.Controls.Add(Me.TxtMacAd)
        Me.PanWiFi.Controls.Add(Me.Label25)
        Me.PanWiFi.Location = New System.Drawing.Point(180, 30)
        Me.PanWiFi.Name = "PanWiFi"
        Me.PanWiFi.Size = New System.Drawing.Size(390, 180)
        Me.PanWiFi.TabIndex = 82
        Me.PanWiFi.TabStop = False
        Me.PanWiFi.Text = "Connessione WiFi"
        '
        'TxtWiFiTimeout
        '
        Me.TxtWiFiTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtWiFiTimeout.Location = New System.Drawing.Point(178, 113)
        Me.TxtWiFiTimeout.MaxLength = 3
        Me.TxtWiFiTimeout.Name = "TxtWiFiTimeout"
        Me.TxtWiFiTimeout.Size = New System.Drawing.Size(103, 22)
        Me.TxtWiFiTimeout.TabIndex = 90
        Me.TxtWiFiTimeout.Text = "30"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(10, 116)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(162, 16)
        Me.Label23.TabIndex = 89
        Me.Label23.Text = "Timeout ricerca antenna ="
        '
        'TxtHostKey
        '
        Me.TxtHostKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHostKey.Location = New System.Drawing.Point(161, 84)
        Me.TxtHostKey.MaxLength = 32500
        Me.TxtHostKey.Name = "TxtHostKey"
        Me.TxtHostKey.Size = New System.Drawing.Size(120, 22)
        Me.TxtHostKey.TabIndex = 88
        Me.TxtHostKey.Text = "reach"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(10, 87)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(132, 16)
        Me.Label28.TabIndex = 87
        Me.Label28.Text = "Chiave ricerca host ="
        '
        'TxtPortaIp
        '
        Me.TxtPortaIp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPortaIp.Location = New System.Drawing.Point(161, 55)
        Me.TxtPortaIp.MaxLength = 32500
        Me.TxtPortaIp.Name = "TxtPortaIp"
        Me.TxtPortaIp.Size = New System.Drawing.Size(120, 22)
        Me.TxtPortaIp.TabIndex = 86
        Me.TxtPortaIp.Text = "9001"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(10, 58)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(145, 16)
        Me.Label27.TabIndex = 85
        Me.Label27.Text = "Porta connessione IP ="
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(287, 28)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(75, 16)
        Me.Label26.TabIndex = 84
        Me.Label26.Text = "(opzionale)"
        '
        'TxtMacAd
        '
        Me.TxtMacAd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMacAd.Location = New System.Drawing.Point(161, 25)
        Me.TxtMacAd.MaxLength = 32500
        Me.TxtMacAd.Name = "TxtMacAd"
        Me.TxtMacAd.Size = New System.Drawing.Size(120, 22)
        Me.TxtMacAd.TabIndex = 83
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(10, 28)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(149, 16)
        Me.Label25.TabIndex = 82
        Me.Label25.Text = "Indirizzo MAC antenna ="
        '
        'OpWiFi
        '
        Me.OpWiFi.AutoSize = True
        Me.OpWiFi.Location = New System.Drawing.Point(10, 93)
        Me.OpWiFi.Name = "OpWiFi"
        Me.OpWiFi.Size = New System.Drawing.Size(135, 20)
        Me.OpWiFi.TabIndex = 83
        Me.OpWiFi.Text = "Connessione WiFi"
        Me.OpWiFi.UseVisualStyleBackColor = True
        '
        'OpBlue
        '
        Me.OpBlue.AutoSize = True
        Me.OpBlue.Checked = True
        Me.OpBlue.Location = New System.Drawing.Point(10, 67)
        Me.OpBlue.Name = "OpBlue"
        Me.OpBlue.Size = New System.Drawing.Size(164, 20)
        Me.OpBlue.TabIndex = 82
        Me.OpBlue.TabStop = True
        Me.OpBlue.Text = "Connessione Bluetooth"
        Me.OpBlue.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(6, 39)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(136, 16)
        Me.Label24.TabIndex = 81
        Me.Label24.Text = "Tipo di connessione :"
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label21.Location = New System.Drawing.Point(6, 6)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(569, 18)
        Me.Label21.TabIndex = 78
        Me.Label21.Text = " Imposta i parametri di connessione con l'antenna GNSS"
        '
        'PanBlue
        '
        Me.PanBlue.Controls.Add(Me.Label8)
        Me.PanBlue.Controls.Add(Me.Label10)
        Me.PanBlue.Controls.Add(Me.Label22)
        Me.PanBlue.Controls.Add(Me.lst_porta)
        Me.PanBlue.Controls.Add(Me.lst_baud)
        Me.PanBlue.Controls.Add(Me.TxtTimeout)
        Me.PanBlue.Controls.Add(Me.lst_dati)
        Me.PanBlue.Controls.Add(Me.Label20)
        Me.PanBlue.Controls.Add(Me.Label11)
        Me.PanBlue.Controls.Add(Me.Label15)
        Me.PanBlue.Controls.Add(Me.Label12)
        Me.PanBlue.Controls.Add(Me.op_xon)
        Me.PanBlue.Controls.Add(Me.lst_stop)
        Me.PanBlue.Controls.Add(Me.op_rts)
        Me.PanBlue.Controls.Add(Me.Label13)
        Me.PanBlue.Controls.Add(Me.op_dtr)
        Me.PanBlue.Controls.Add(Me.lst_par)
        Me.PanBlue.Location = New System.Drawing.Point(180, 30)
        Me.PanBlue.Name = "PanBlue"
        Me.PanBlue.Size = New System.Drawing.Size(390, 180)
        Me.PanBlue.TabIndex = 4
        Me.PanBlue.TabStop = False
        Me.PanBlue.Text = "Connessione Bluetooth"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 29)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 16)
        Me.Label8.TabIndex = 74
        Me.Label8.Text = "Porta ="
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(161, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 16)
        Me.Label10.TabIndex = 75
        Me.Label10.Text = "Baud ="
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(315, 85)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(72, 16)
        Me.Label22.TabIndex = 79
        Me.Label22.Text = "secondi"
        '
        'lst_porta
        '
        Me.lst_porta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_porta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_porta.Location = New System.Drawing.Point(76, 24)
        Me.lst_porta.Name = "lst_porta"
        Me.lst_porta.Size = New System.Drawing.Size(75, 24)
        Me.lst_porta.TabIndex = 62
        '
        'lst_baud
        '
        Me.lst_baud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_baud.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_baud.Location = New System.Drawing.Point(234, 25)
        Me.lst_baud.Name = "lst_baud"
        Me.lst_baud.Size = New System.Drawing.Size(75, 24)
        Me.lst_baud.TabIndex = 63
        '
        'TxtTimeout
        '
        Me.TxtTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTimeout.Location = New System.Drawing.Point(234, 82)
        Me.TxtTimeout.MaxLength = 4
        Me.TxtTimeout.Name = "TxtTimeout"
        Me.TxtTimeout.Size = New System.Drawing.Size(75, 22)
        Me.TxtTimeout.TabIndex = 77
        '
        'lst_dati
        '
        Me.lst_dati.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_dati.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_dati.Location = New System.Drawing.Point(76, 52)
        Me.lst_dati.Name = "lst_dati"
        Me.lst_dati.Size = New System.Drawing.Size(75, 24)
        Me.lst_dati.TabIndex = 64
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(161, 85)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(67, 16)
        Me.Label20.TabIndex = 76
        Me.Label20.Text = "Timeout ="
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(8, 57)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 16)
        Me.Label11.TabIndex = 73
        Me.Label11.Text = "Bit dati ="
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 118)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(82, 16)
        Me.Label15.TabIndex = 70
        Me.Label15.Text = "Flusso :"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 85)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(62, 16)
        Me.Label12.TabIndex = 72
        Me.Label12.Text = "Bit stop ="
        '
        'op_xon
        '
        Me.op_xon.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_xon.Location = New System.Drawing.Point(178, 139)
        Me.op_xon.Name = "op_xon"
        Me.op_xon.Size = New System.Drawing.Size(78, 20)
        Me.op_xon.TabIndex = 69
        Me.op_xon.Text = "Xon/Xoff"
        '
        'lst_stop
        '
        Me.lst_stop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_stop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_stop.Location = New System.Drawing.Point(76, 80)
        Me.lst_stop.Name = "lst_stop"
        Me.lst_stop.Size = New System.Drawing.Size(75, 24)
        Me.lst_stop.TabIndex = 66
        '
        'op_rts
        '
        Me.op_rts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_rts.Location = New System.Drawing.Point(94, 139)
        Me.op_rts.Name = "op_rts"
        Me.op_rts.Size = New System.Drawing.Size(78, 20)
        Me.op_rts.TabIndex = 68
        Me.op_rts.Text = "RTS/CTS"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(161, 57)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(53, 16)
        Me.Label13.TabIndex = 71
        Me.Label13.Text = "Parità ="
        '
        'op_dtr
        '
        Me.op_dtr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.op_dtr.Location = New System.Drawing.Point(10, 139)
        Me.op_dtr.Name = "op_dtr"
        Me.op_dtr.Size = New System.Drawing.Size(78, 20)
        Me.op_dtr.TabIndex = 67
        Me.op_dtr.Text = "DTR/DSR"
        '
        'lst_par
        '
        Me.lst_par.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lst_par.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lst_par.Location = New System.Drawing.Point(234, 54)
        Me.lst_par.Name = "lst_par"
        Me.lst_par.Size = New System.Drawing.Size(75, 24)
        Me.lst_par.TabIndex = 65
        '
        'TabNtrip
        '
        Me.TabNtrip.Controls.Add(Me.BtnRemoveNtrip)
        Me.TabNtrip.Controls.Add(Me.BtnAggNtrip)
        Me.TabNtrip.Controls.Add(Me.Label19)
        Me.TabNtrip.Controls.Add(Me.TxtPwdNtrip)
        Me.TabNtrip.Controls.Add(Me.Label18)
        Me.TabNtrip.Controls.Add(Me.TxtUserNtrip)
        Me.TabNtrip.Controls.Add(Me.Label17)
        Me.TabNtrip.Controls.Add(Me.ListNTrip)
        Me.TabNtrip.Controls.Add(Me.BtnDownloadNtrip)
        Me.TabNtrip.Controls.Add(Me.Label3)
        Me.TabNtrip.Controls.Add(Me.TxtPorta)
        Me.TabNtrip.Controls.Add(Me.Label2)
        Me.TabNtrip.Controls.Add(Me.TxtIPNtrip)
        Me.TabNtrip.Controls.Add(Me.Label1)
        Me.TabNtrip.Controls.Add(Me.TxtServerNtrip)
        Me.TabNtrip.Location = New System.Drawing.Point(4, 25)
        Me.TabNtrip.Name = "TabNtrip"
        Me.TabNtrip.Padding = New System.Windows.Forms.Padding(3)
        Me.TabNtrip.Size = New System.Drawing.Size(581, 220)
        Me.TabNtrip.TabIndex = 2
        Me.TabNtrip.Text = "Server Ntrip"
        Me.TabNtrip.UseVisualStyleBackColor = True
        '
        'BtnRemoveNtrip
        '
        Me.BtnRemoveNtrip.Image = CType(resources.GetObject("BtnRemoveNtrip.Image"), System.Drawing.Image)
        Me.BtnRemoveNtrip.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRemoveNtrip.Location = New System.Drawing.Point(122, 178)
        Me.BtnRemoveNtrip.Name = "BtnRemoveNtrip"
        Me.BtnRemoveNtrip.Size = New System.Drawing.Size(110, 35)
        Me.BtnRemoveNtrip.TabIndex = 90
        Me.BtnRemoveNtrip.Text = "Cancella"
        Me.BtnRemoveNtrip.UseVisualStyleBackColor = True
        '
        'BtnAggNtrip
        '
        Me.BtnAggNtrip.Image = CType(resources.GetObject("BtnAggNtrip.Image"), System.Drawing.Image)
        Me.BtnAggNtrip.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAggNtrip.Location = New System.Drawing.Point(6, 178)
        Me.BtnAggNtrip.Name = "BtnAggNtrip"
        Me.BtnAggNtrip.Size = New System.Drawing.Size(110, 35)
        Me.BtnAggNtrip.TabIndex = 89
        Me.BtnAggNtrip.Text = "Aggiungi"
        Me.BtnAggNtrip.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(338, 137)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(78, 16)
        Me.Label19.TabIndex = 88
        Me.Label19.Text = "Password ="
        '
        'TxtPwdNtrip
        '
        Me.TxtPwdNtrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPwdNtrip.Location = New System.Drawing.Point(435, 134)
        Me.TxtPwdNtrip.Name = "TxtPwdNtrip"
        Me.TxtPwdNtrip.Size = New System.Drawing.Size(140, 22)
        Me.TxtPwdNtrip.TabIndex = 87
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(338, 111)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(81, 16)
        Me.Label18.TabIndex = 86
        Me.Label18.Text = "Username ="
        '
        'TxtUserNtrip
        '
        Me.TxtUserNtrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtUserNtrip.Location = New System.Drawing.Point(435, 108)
        Me.TxtUserNtrip.Name = "TxtUserNtrip"
        Me.TxtUserNtrip.Size = New System.Drawing.Size(140, 22)
        Me.TxtUserNtrip.TabIndex = 85
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(6, 6)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(569, 18)
        Me.Label17.TabIndex = 84
        Me.Label17.Text = " Lista dei server Ntrip configurati"
        '
        'ListNTrip
        '
        Me.ListNTrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListNTrip.HideSelection = False
        Me.ListNTrip.Location = New System.Drawing.Point(6, 27)
        Me.ListNTrip.Name = "ListNTrip"
        Me.ListNTrip.Size = New System.Drawing.Size(320, 145)
        Me.ListNTrip.TabIndex = 83
        Me.ListNTrip.UseCompatibleStateImageBehavior = False
        '
        'BtnDownloadNtrip
        '
        Me.BtnDownloadNtrip.Image = CType(resources.GetObject("BtnDownloadNtrip.Image"), System.Drawing.Image)
        Me.BtnDownloadNtrip.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnDownloadNtrip.Location = New System.Drawing.Point(395, 178)
        Me.BtnDownloadNtrip.Name = "BtnDownloadNtrip"
        Me.BtnDownloadNtrip.Size = New System.Drawing.Size(180, 35)
        Me.BtnDownloadNtrip.TabIndex = 80
        Me.BtnDownloadNtrip.Text = "Scarica Mountpoints"
        Me.BtnDownloadNtrip.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(338, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 16)
        Me.Label3.TabIndex = 79
        Me.Label3.Text = "Porta ="
        '
        'TxtPorta
        '
        Me.TxtPorta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPorta.Location = New System.Drawing.Point(435, 82)
        Me.TxtPorta.Name = "TxtPorta"
        Me.TxtPorta.Size = New System.Drawing.Size(140, 22)
        Me.TxtPorta.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(338, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 16)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Indirizzo IP ="
        '
        'TxtIPNtrip
        '
        Me.TxtIPNtrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtIPNtrip.Location = New System.Drawing.Point(435, 56)
        Me.TxtIPNtrip.Name = "TxtIPNtrip"
        Me.TxtIPNtrip.Size = New System.Drawing.Size(140, 22)
        Me.TxtIPNtrip.TabIndex = 76
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(338, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 75
        Me.Label1.Text = "Nome server ="
        '
        'TxtServerNtrip
        '
        Me.TxtServerNtrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtServerNtrip.Location = New System.Drawing.Point(435, 30)
        Me.TxtServerNtrip.Name = "TxtServerNtrip"
        Me.TxtServerNtrip.Size = New System.Drawing.Size(140, 22)
        Me.TxtServerNtrip.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.TxtPin)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.TxtPassword)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.TxtUserID)
        Me.TabPage1.Controls.Add(Me.TxtAPN)
        Me.TabPage1.Controls.Add(Me.BtnCancProv)
        Me.TabPage1.Controls.Add(Me.BtnModifProv)
        Me.TabPage1.Controls.Add(Me.BtnAggProv)
        Me.TabPage1.Controls.Add(Me.ListProvider)
        Me.TabPage1.Controls.Add(Me.TxtNomeProv)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(581, 220)
        Me.TabPage1.TabIndex = 3
        Me.TabPage1.Text = "Providers GPRS"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(339, 141)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(66, 16)
        Me.Label16.TabIndex = 84
        Me.Label16.Text = "PIN ="
        '
        'TxtPin
        '
        Me.TxtPin.Location = New System.Drawing.Point(435, 138)
        Me.TxtPin.Name = "TxtPin"
        Me.TxtPin.Size = New System.Drawing.Size(121, 22)
        Me.TxtPin.TabIndex = 83
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(339, 115)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 16)
        Me.Label14.TabIndex = 82
        Me.Label14.Text = "Password ="
        '
        'TxtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(435, 112)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.Size = New System.Drawing.Size(121, 22)
        Me.TxtPassword.TabIndex = 81
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(339, 89)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(66, 16)
        Me.Label9.TabIndex = 80
        Me.Label9.Text = "User ID ="
        '
        'TxtUserID
        '
        Me.TxtUserID.Location = New System.Drawing.Point(435, 86)
        Me.TxtUserID.Name = "TxtUserID"
        Me.TxtUserID.Size = New System.Drawing.Size(121, 22)
        Me.TxtUserID.TabIndex = 79
        '
        'TxtAPN
        '
        Me.TxtAPN.Location = New System.Drawing.Point(435, 60)
        Me.TxtAPN.Name = "TxtAPN"
        Me.TxtAPN.Size = New System.Drawing.Size(121, 22)
        Me.TxtAPN.TabIndex = 77
        '
        'BtnCancProv
        '
        Me.BtnCancProv.Image = CType(resources.GetObject("BtnCancProv.Image"), System.Drawing.Image)
        Me.BtnCancProv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancProv.Location = New System.Drawing.Point(238, 178)
        Me.BtnCancProv.Name = "BtnCancProv"
        Me.BtnCancProv.Size = New System.Drawing.Size(110, 35)
        Me.BtnCancProv.TabIndex = 76
        Me.BtnCancProv.Text = "Cancella"
        Me.BtnCancProv.UseVisualStyleBackColor = True
        '
        'BtnModifProv
        '
        Me.BtnModifProv.Image = CType(resources.GetObject("BtnModifProv.Image"), System.Drawing.Image)
        Me.BtnModifProv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnModifProv.Location = New System.Drawing.Point(122, 178)
        Me.BtnModifProv.Name = "BtnModifProv"
        Me.BtnModifProv.Size = New System.Drawing.Size(110, 35)
        Me.BtnModifProv.TabIndex = 75
        Me.BtnModifProv.Text = "Modifica"
        Me.BtnModifProv.UseVisualStyleBackColor = True
        '
        'BtnAggProv
        '
        Me.BtnAggProv.Image = CType(resources.GetObject("BtnAggProv.Image"), System.Drawing.Image)
        Me.BtnAggProv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAggProv.Location = New System.Drawing.Point(6, 178)
        Me.BtnAggProv.Name = "BtnAggProv"
        Me.BtnAggProv.Size = New System.Drawing.Size(110, 35)
        Me.BtnAggProv.TabIndex = 74
        Me.BtnAggProv.Text = "Aggiungi"
        Me.BtnAggProv.UseVisualStyleBackColor = True
        '
        'ListProvider
        '
        Me.ListProvider.FormattingEnabled = True
        Me.ListProvider.ItemHeight = 16
        Me.ListProvider.Location = New System.Drawing.Point(6, 28)
        Me.ListProvider.Name = "ListProvider"
        Me.ListProvider.Size = New System.Drawing.Size(312, 132)
        Me.ListProvider.TabIndex = 73
        '
        'TxtNomeProv
        '
        Me.TxtNomeProv.Location = New System.Drawing.Point(435, 34)
        Me.TxtNomeProv.Name = "TxtNomeProv"
        Me.TxtNomeProv.Size = New System.Drawing.Size(121, 22)
        Me.TxtNomeProv.TabIndex = 72
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(339, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 16)
        Me.Label5.TabIndex = 71
        Me.Label5.Text = "Nome ="
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label4.Location = New System.Drawing.Point(6, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(569, 18)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = " Lista dei providers GPRS utilizzabili per la modalità RTK"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(339, 63)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 16)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "APN server ="
        '
        'ImageList
        '
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.Add("selezionato", CType(resources.GetObject("selezionato.Image"), System.Drawing.Image))
        '
        'BtnClose
        '
        Me.BtnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(451, 261)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(140, 50)
        Me.BtnClose.TabIndex = 2
        Me.BtnClose.Text = "Chiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'LblLog
        '
        Me.LblLog.Location = New System.Drawing.Point(350, 261)
        Me.LblLog.Name = "LblLog"
        Me.LblLog.Size = New System.Drawing.Size(95, 50)
        Me.LblLog.TabIndex = 3
        Me.LblLog.Text = "LOG Attivo"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(287, 116)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(56, 16)
        Me.Label29.TabIndex = 91
        Me.Label29.Text = "secondi"
        '
        'frm_setup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(604, 318)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblLog)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.TabSetup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_setup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup antenna"
        Me.TabSetup.ResumeLayout(False)
        Me.TabProfili.ResumeLayout(False)
        Me.TabCOM.ResumeLayout(False)
        Me.TabCOM.PerformLayout()
        Me.PanWiFi.ResumeLayout(False)
        Me.PanWiFi.PerformLayout()
        Me.PanBlue.ResumeLayout(False)
        Me.PanBlue.PerformLayout()
        Me.TabNtrip.ResumeLayout(False)
        Me.TabNtrip.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabSetup As TabControl
    Friend WithEvents TabProfili As TabPage
    Friend WithEvents ProgBar As ProgressBar
    Friend WithEvents BtnProgAntenna As Button
    Friend WithEvents TabCOM As TabPage
    Friend WithEvents Label15 As Label
    Friend WithEvents op_xon As CheckBox
    Friend WithEvents op_rts As CheckBox
    Friend WithEvents op_dtr As CheckBox
    Friend WithEvents lst_par As ComboBox
    Friend WithEvents Label13 As Label
    Friend WithEvents lst_stop As ComboBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents lst_dati As ComboBox
    Friend WithEvents lst_baud As ComboBox
    Friend WithEvents lst_porta As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TabNtrip As TabPage
    Friend WithEvents BtnDownloadNtrip As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtPorta As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtIPNtrip As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtServerNtrip As TextBox
    Friend WithEvents SerialPort As ContrGPS.SerialPort
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents ListProfili As ListView
    Friend WithEvents Label7 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents ListProvider As ListBox
    Friend WithEvents TxtNomeProv As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents TxtPin As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents TxtPassword As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents TxtUserID As TextBox
    Friend WithEvents TxtAPN As TextBox
    Friend WithEvents BtnCancProv As Button
    Friend WithEvents BtnModifProv As Button
    Friend WithEvents BtnAggProv As Button
    Friend WithEvents Label6 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents TxtPwdNtrip As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents TxtUserNtrip As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents ListNTrip As ListView
    Friend WithEvents BtnRemoveNtrip As Button
    Friend WithEvents BtnAggNtrip As Button
    Friend WithEvents TxtTimeout As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents BtnAggProf As Button
    Friend WithEvents BtnProfCorr As Button
    Friend WithEvents ImageList As ImageList
    Friend WithEvents BtnRimuoviProf As Button
    Friend WithEvents Label21 As Label
    Friend WithEvents BtnModProf As Button
    Friend WithEvents BtnClose As Button
    Friend WithEvents Label22 As Label
    Friend WithEvents LblLog As Label
    Friend WithEvents OpWiFi As RadioButton
    Friend WithEvents OpBlue As RadioButton
    Friend WithEvents Label24 As Label
    Friend WithEvents PanBlue As GroupBox
    Friend WithEvents PanWiFi As GroupBox
    Friend WithEvents TxtMacAd As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents TxtHostKey As TextBox
    Friend WithEvents Label28 As Label
    Friend WithEvents TxtPortaIp As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents TxtWiFiTimeout As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents Label29 As Label
End Class
