<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRilMap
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRilMap))
        Me.PosizGoogle = New System.Windows.Forms.Button()
        Me.TabMappe = New TheIA.MenuTabControl()
        Me.TabGoogle = New System.Windows.Forms.TabPage()
        Me.ListaWMS_Google = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BtnInfo = New System.Windows.Forms.Button()
        Me.TxtLocGoogle = New System.Windows.Forms.TextBox()
        Me.BtnFinLocGoogle = New System.Windows.Forms.Button()
        Me.BtnReloadGoogle = New System.Windows.Forms.Button()
        Me.BtnFindRicGoogle = New System.Windows.Forms.Button()
        Me.LblG3 = New System.Windows.Forms.Label()
        Me.lbl_img_google = New System.Windows.Forms.Label()
        Me.OpEGM2008 = New System.Windows.Forms.CheckBox()
        Me.BtnEndGoogle = New System.Windows.Forms.Button()
        Me.LblG4 = New System.Windows.Forms.Label()
        Me.ListPtoGoogle = New System.Windows.Forms.ListBox()
        Me.LblG2 = New System.Windows.Forms.Label()
        Me.TxtDescrizGoogle = New System.Windows.Forms.TextBox()
        Me.LblG1 = New System.Windows.Forms.Label()
        Me.TxtNomeGogle = New System.Windows.Forms.TextBox()
        Me.TabBing = New System.Windows.Forms.TabPage()
        Me.ListaWMS_Bing = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxtLocBing = New System.Windows.Forms.TextBox()
        Me.BtnFindLocBing = New System.Windows.Forms.Button()
        Me.BtnReloadBing = New System.Windows.Forms.Button()
        Me.BtnFindRicBing = New System.Windows.Forms.Button()
        Me.LblB3 = New System.Windows.Forms.Label()
        Me.lbl_img_bing = New System.Windows.Forms.Label()
        Me.BtnEndBing = New System.Windows.Forms.Button()
        Me.LblB4 = New System.Windows.Forms.Label()
        Me.ListPtoBing = New System.Windows.Forms.ListBox()
        Me.LblB2 = New System.Windows.Forms.Label()
        Me.TxtDescrizBing = New System.Windows.Forms.TextBox()
        Me.LblB1 = New System.Windows.Forms.Label()
        Me.TxtNomeBing = New System.Windows.Forms.TextBox()
        Me.PosizBing = New System.Windows.Forms.Button()
        Me.TabPunti = New System.Windows.Forms.TabPage()
        Me.BtnEsp = New System.Windows.Forms.Button()
        Me.OpEll = New System.Windows.Forms.RadioButton()
        Me.op_slm = New System.Windows.Forms.RadioButton()
        Me.BtnCancRow = New System.Windows.Forms.Button()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GridMisLatLong = New System.Windows.Forms.DataGridView()
        Me.TabMappe.SuspendLayout()
        Me.TabGoogle.SuspendLayout()
        Me.TabBing.SuspendLayout()
        Me.TabPunti.SuspendLayout()
        CType(Me.GridMisLatLong, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PosizGoogle
        '
        Me.PosizGoogle.Image = CType(resources.GetObject("PosizGoogle.Image"), System.Drawing.Image)
        Me.PosizGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PosizGoogle.Location = New System.Drawing.Point(935, 30)
        Me.PosizGoogle.Name = "PosizGoogle"
        Me.PosizGoogle.Size = New System.Drawing.Size(130, 50)
        Me.PosizGoogle.TabIndex = 1
        Me.PosizGoogle.Text = "Rileva punto"
        Me.PosizGoogle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PosizGoogle.UseVisualStyleBackColor = True
        '
        'TabMappe
        '
        Me.TabMappe.BorderColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TabMappe.Controls.Add(Me.TabGoogle)
        Me.TabMappe.Controls.Add(Me.TabBing)
        Me.TabMappe.Controls.Add(Me.TabPunti)
        Me.TabMappe.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabMappe.HoverBorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(21, Byte), Integer))
        Me.TabMappe.ItemSize = New System.Drawing.Size(150, 25)
        Me.TabMappe.Location = New System.Drawing.Point(3, 3)
        Me.TabMappe.Name = "TabMappe"
        Me.TabMappe.SelectedFontColor = System.Drawing.Color.White
        Me.TabMappe.SelectedIndex = 0
        Me.TabMappe.SelectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.TabMappe.Size = New System.Drawing.Size(1078, 685)
        Me.TabMappe.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabMappe.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.TabMappe.TabIndex = 2
        Me.TabMappe.UnselectedFontColor = System.Drawing.Color.White
        Me.TabMappe.UnselectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        '
        'TabGoogle
        '
        Me.TabGoogle.Controls.Add(Me.ListaWMS_Google)
        Me.TabGoogle.Controls.Add(Me.Label10)
        Me.TabGoogle.Controls.Add(Me.BtnInfo)
        Me.TabGoogle.Controls.Add(Me.TxtLocGoogle)
        Me.TabGoogle.Controls.Add(Me.BtnFinLocGoogle)
        Me.TabGoogle.Controls.Add(Me.BtnReloadGoogle)
        Me.TabGoogle.Controls.Add(Me.BtnFindRicGoogle)
        Me.TabGoogle.Controls.Add(Me.LblG3)
        Me.TabGoogle.Controls.Add(Me.lbl_img_google)
        Me.TabGoogle.Controls.Add(Me.OpEGM2008)
        Me.TabGoogle.Controls.Add(Me.BtnEndGoogle)
        Me.TabGoogle.Controls.Add(Me.LblG4)
        Me.TabGoogle.Controls.Add(Me.ListPtoGoogle)
        Me.TabGoogle.Controls.Add(Me.LblG2)
        Me.TabGoogle.Controls.Add(Me.TxtDescrizGoogle)
        Me.TabGoogle.Controls.Add(Me.LblG1)
        Me.TabGoogle.Controls.Add(Me.TxtNomeGogle)
        Me.TabGoogle.Controls.Add(Me.PosizGoogle)
        Me.TabGoogle.Location = New System.Drawing.Point(4, 29)
        Me.TabGoogle.Name = "TabGoogle"
        Me.TabGoogle.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGoogle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabGoogle.Size = New System.Drawing.Size(1070, 652)
        Me.TabGoogle.TabIndex = 0
        Me.TabGoogle.Text = "Google Maps"
        Me.TabGoogle.UseVisualStyleBackColor = True
        '
        'ListaWMS_Google
        '
        Me.ListaWMS_Google.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaWMS_Google.FormattingEnabled = True
        Me.ListaWMS_Google.Location = New System.Drawing.Point(521, 5)
        Me.ListaWMS_Google.Name = "ListaWMS_Google"
        Me.ListaWMS_Google.Size = New System.Drawing.Size(120, 21)
        Me.ListaWMS_Google.TabIndex = 140
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(479, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 13)
        Me.Label10.TabIndex = 139
        Me.Label10.Text = "WMS :"
        '
        'BtnInfo
        '
        Me.BtnInfo.Image = CType(resources.GetObject("BtnInfo.Image"), System.Drawing.Image)
        Me.BtnInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfo.Location = New System.Drawing.Point(815, 2)
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Size = New System.Drawing.Size(250, 26)
        Me.BtnInfo.TabIndex = 114
        Me.BtnInfo.Text = "Attenzione: Google API Key non inserita"
        Me.BtnInfo.UseVisualStyleBackColor = True
        '
        'TxtLocGoogle
        '
        Me.TxtLocGoogle.Location = New System.Drawing.Point(262, 5)
        Me.TxtLocGoogle.Name = "TxtLocGoogle"
        Me.TxtLocGoogle.Size = New System.Drawing.Size(200, 20)
        Me.TxtLocGoogle.TabIndex = 113
        Me.TxtLocGoogle.Text = "Inserire località"
        '
        'BtnFinLocGoogle
        '
        Me.BtnFinLocGoogle.Image = CType(resources.GetObject("BtnFinLocGoogle.Image"), System.Drawing.Image)
        Me.BtnFinLocGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFinLocGoogle.Location = New System.Drawing.Point(139, 2)
        Me.BtnFinLocGoogle.Name = "BtnFinLocGoogle"
        Me.BtnFinLocGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnFinLocGoogle.TabIndex = 112
        Me.BtnFinLocGoogle.Text = "Cerca località"
        Me.BtnFinLocGoogle.UseVisualStyleBackColor = True
        '
        'BtnReloadGoogle
        '
        Me.BtnReloadGoogle.Image = CType(resources.GetObject("BtnReloadGoogle.Image"), System.Drawing.Image)
        Me.BtnReloadGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReloadGoogle.Location = New System.Drawing.Point(3, 2)
        Me.BtnReloadGoogle.Name = "BtnReloadGoogle"
        Me.BtnReloadGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnReloadGoogle.TabIndex = 111
        Me.BtnReloadGoogle.Text = "Ricarica"
        Me.BtnReloadGoogle.UseVisualStyleBackColor = True
        '
        'BtnFindRicGoogle
        '
        Me.BtnFindRicGoogle.Location = New System.Drawing.Point(935, 213)
        Me.BtnFindRicGoogle.Name = "BtnFindRicGoogle"
        Me.BtnFindRicGoogle.Size = New System.Drawing.Size(130, 40)
        Me.BtnFindRicGoogle.TabIndex = 105
        Me.BtnFindRicGoogle.Text = "Trova ricevitore"
        Me.BtnFindRicGoogle.UseVisualStyleBackColor = True
        '
        'LblG3
        '
        Me.LblG3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblG3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblG3.Location = New System.Drawing.Point(935, 259)
        Me.LblG3.Name = "LblG3"
        Me.LblG3.Size = New System.Drawing.Size(130, 16)
        Me.LblG3.TabIndex = 104
        Me.LblG3.Text = "Ultimo punto rilevato :"
        '
        'lbl_img_google
        '
        Me.lbl_img_google.Location = New System.Drawing.Point(935, 277)
        Me.lbl_img_google.Name = "lbl_img_google"
        Me.lbl_img_google.Size = New System.Drawing.Size(130, 130)
        Me.lbl_img_google.TabIndex = 103
        '
        'OpEGM2008
        '
        Me.OpEGM2008.AutoSize = True
        Me.OpEGM2008.Checked = True
        Me.OpEGM2008.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OpEGM2008.Location = New System.Drawing.Point(938, 164)
        Me.OpEGM2008.Name = "OpEGM2008"
        Me.OpEGM2008.Size = New System.Drawing.Size(116, 43)
        Me.OpEGM2008.TabIndex = 102
        Me.OpEGM2008.Text = "Calcola quota" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ellissoidica con" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "grigliato EGM 2008"
        Me.OpEGM2008.UseVisualStyleBackColor = True
        '
        'BtnEndGoogle
        '
        Me.BtnEndGoogle.Image = CType(resources.GetObject("BtnEndGoogle.Image"), System.Drawing.Image)
        Me.BtnEndGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEndGoogle.Location = New System.Drawing.Point(935, 598)
        Me.BtnEndGoogle.Name = "BtnEndGoogle"
        Me.BtnEndGoogle.Size = New System.Drawing.Size(130, 50)
        Me.BtnEndGoogle.TabIndex = 101
        Me.BtnEndGoogle.Text = "Fine rilievo"
        Me.BtnEndGoogle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEndGoogle.UseVisualStyleBackColor = True
        '
        'LblG4
        '
        Me.LblG4.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblG4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblG4.Location = New System.Drawing.Point(935, 414)
        Me.LblG4.Name = "LblG4"
        Me.LblG4.Size = New System.Drawing.Size(130, 16)
        Me.LblG4.TabIndex = 100
        Me.LblG4.Text = "Lista punti rilevati :"
        '
        'ListPtoGoogle
        '
        Me.ListPtoGoogle.FormattingEnabled = True
        Me.ListPtoGoogle.Location = New System.Drawing.Point(935, 431)
        Me.ListPtoGoogle.Name = "ListPtoGoogle"
        Me.ListPtoGoogle.Size = New System.Drawing.Size(130, 160)
        Me.ListPtoGoogle.TabIndex = 12
        '
        'LblG2
        '
        Me.LblG2.AutoSize = True
        Me.LblG2.Location = New System.Drawing.Point(935, 124)
        Me.LblG2.Name = "LblG2"
        Me.LblG2.Size = New System.Drawing.Size(115, 13)
        Me.LblG2.TabIndex = 11
        Me.LblG2.Text = "Descrizione del punto :"
        '
        'TxtDescrizGoogle
        '
        Me.TxtDescrizGoogle.Location = New System.Drawing.Point(938, 140)
        Me.TxtDescrizGoogle.Name = "TxtDescrizGoogle"
        Me.TxtDescrizGoogle.Size = New System.Drawing.Size(127, 20)
        Me.TxtDescrizGoogle.TabIndex = 10
        '
        'LblG1
        '
        Me.LblG1.AutoSize = True
        Me.LblG1.Location = New System.Drawing.Point(935, 84)
        Me.LblG1.Name = "LblG1"
        Me.LblG1.Size = New System.Drawing.Size(88, 13)
        Me.LblG1.TabIndex = 9
        Me.LblG1.Text = "Nome del punto :"
        '
        'TxtNomeGogle
        '
        Me.TxtNomeGogle.Location = New System.Drawing.Point(938, 100)
        Me.TxtNomeGogle.Name = "TxtNomeGogle"
        Me.TxtNomeGogle.Size = New System.Drawing.Size(127, 20)
        Me.TxtNomeGogle.TabIndex = 8
        Me.TxtNomeGogle.Text = "101"
        '
        'TabBing
        '
        Me.TabBing.Controls.Add(Me.ListaWMS_Bing)
        Me.TabBing.Controls.Add(Me.Label11)
        Me.TabBing.Controls.Add(Me.TxtLocBing)
        Me.TabBing.Controls.Add(Me.BtnFindLocBing)
        Me.TabBing.Controls.Add(Me.BtnReloadBing)
        Me.TabBing.Controls.Add(Me.BtnFindRicBing)
        Me.TabBing.Controls.Add(Me.LblB3)
        Me.TabBing.Controls.Add(Me.lbl_img_bing)
        Me.TabBing.Controls.Add(Me.BtnEndBing)
        Me.TabBing.Controls.Add(Me.LblB4)
        Me.TabBing.Controls.Add(Me.ListPtoBing)
        Me.TabBing.Controls.Add(Me.LblB2)
        Me.TabBing.Controls.Add(Me.TxtDescrizBing)
        Me.TabBing.Controls.Add(Me.LblB1)
        Me.TabBing.Controls.Add(Me.TxtNomeBing)
        Me.TabBing.Controls.Add(Me.PosizBing)
        Me.TabBing.Location = New System.Drawing.Point(4, 26)
        Me.TabBing.Name = "TabBing"
        Me.TabBing.Padding = New System.Windows.Forms.Padding(3)
        Me.TabBing.Size = New System.Drawing.Size(1070, 655)
        Me.TabBing.TabIndex = 1
        Me.TabBing.Text = "Bing Maps"
        Me.TabBing.UseVisualStyleBackColor = True
        '
        'ListaWMS_Bing
        '
        Me.ListaWMS_Bing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaWMS_Bing.FormattingEnabled = True
        Me.ListaWMS_Bing.Location = New System.Drawing.Point(521, 5)
        Me.ListaWMS_Bing.Name = "ListaWMS_Bing"
        Me.ListaWMS_Bing.Size = New System.Drawing.Size(120, 21)
        Me.ListaWMS_Bing.TabIndex = 142
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(479, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 13)
        Me.Label11.TabIndex = 141
        Me.Label11.Text = "WMS :"
        '
        'TxtLocBing
        '
        Me.TxtLocBing.Location = New System.Drawing.Point(262, 5)
        Me.TxtLocBing.Name = "TxtLocBing"
        Me.TxtLocBing.Size = New System.Drawing.Size(200, 20)
        Me.TxtLocBing.TabIndex = 110
        Me.TxtLocBing.Text = "Inserire località"
        '
        'BtnFindLocBing
        '
        Me.BtnFindLocBing.Image = CType(resources.GetObject("BtnFindLocBing.Image"), System.Drawing.Image)
        Me.BtnFindLocBing.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFindLocBing.Location = New System.Drawing.Point(139, 2)
        Me.BtnFindLocBing.Name = "BtnFindLocBing"
        Me.BtnFindLocBing.Size = New System.Drawing.Size(120, 26)
        Me.BtnFindLocBing.TabIndex = 109
        Me.BtnFindLocBing.Text = "Cerca località"
        Me.BtnFindLocBing.UseVisualStyleBackColor = True
        '
        'BtnReloadBing
        '
        Me.BtnReloadBing.Image = CType(resources.GetObject("BtnReloadBing.Image"), System.Drawing.Image)
        Me.BtnReloadBing.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReloadBing.Location = New System.Drawing.Point(3, 2)
        Me.BtnReloadBing.Name = "BtnReloadBing"
        Me.BtnReloadBing.Size = New System.Drawing.Size(120, 26)
        Me.BtnReloadBing.TabIndex = 108
        Me.BtnReloadBing.Text = "Ricarica"
        Me.BtnReloadBing.UseVisualStyleBackColor = True
        '
        'BtnFindRicBing
        '
        Me.BtnFindRicBing.Location = New System.Drawing.Point(935, 213)
        Me.BtnFindRicBing.Name = "BtnFindRicBing"
        Me.BtnFindRicBing.Size = New System.Drawing.Size(130, 40)
        Me.BtnFindRicBing.TabIndex = 107
        Me.BtnFindRicBing.Text = "Trova ricevitore"
        Me.BtnFindRicBing.UseVisualStyleBackColor = True
        '
        'LblB3
        '
        Me.LblB3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblB3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblB3.Location = New System.Drawing.Point(935, 259)
        Me.LblB3.Name = "LblB3"
        Me.LblB3.Size = New System.Drawing.Size(130, 16)
        Me.LblB3.TabIndex = 106
        Me.LblB3.Text = "Ultimo punto rilevato :"
        '
        'lbl_img_bing
        '
        Me.lbl_img_bing.Location = New System.Drawing.Point(935, 277)
        Me.lbl_img_bing.Name = "lbl_img_bing"
        Me.lbl_img_bing.Size = New System.Drawing.Size(130, 130)
        Me.lbl_img_bing.TabIndex = 105
        '
        'BtnEndBing
        '
        Me.BtnEndBing.Image = CType(resources.GetObject("BtnEndBing.Image"), System.Drawing.Image)
        Me.BtnEndBing.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEndBing.Location = New System.Drawing.Point(935, 598)
        Me.BtnEndBing.Name = "BtnEndBing"
        Me.BtnEndBing.Size = New System.Drawing.Size(130, 50)
        Me.BtnEndBing.TabIndex = 102
        Me.BtnEndBing.Text = "Fine rilievo"
        Me.BtnEndBing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEndBing.UseVisualStyleBackColor = True
        '
        'LblB4
        '
        Me.LblB4.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblB4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblB4.Location = New System.Drawing.Point(935, 414)
        Me.LblB4.Name = "LblB4"
        Me.LblB4.Size = New System.Drawing.Size(130, 16)
        Me.LblB4.TabIndex = 99
        Me.LblB4.Text = "Lista punti rilevati :"
        '
        'ListPtoBing
        '
        Me.ListPtoBing.FormattingEnabled = True
        Me.ListPtoBing.Location = New System.Drawing.Point(935, 431)
        Me.ListPtoBing.Name = "ListPtoBing"
        Me.ListPtoBing.Size = New System.Drawing.Size(130, 160)
        Me.ListPtoBing.TabIndex = 8
        '
        'LblB2
        '
        Me.LblB2.AutoSize = True
        Me.LblB2.Location = New System.Drawing.Point(935, 124)
        Me.LblB2.Name = "LblB2"
        Me.LblB2.Size = New System.Drawing.Size(115, 13)
        Me.LblB2.TabIndex = 7
        Me.LblB2.Text = "Descrizione del punto :"
        '
        'TxtDescrizBing
        '
        Me.TxtDescrizBing.Location = New System.Drawing.Point(938, 140)
        Me.TxtDescrizBing.Name = "TxtDescrizBing"
        Me.TxtDescrizBing.Size = New System.Drawing.Size(127, 20)
        Me.TxtDescrizBing.TabIndex = 6
        '
        'LblB1
        '
        Me.LblB1.AutoSize = True
        Me.LblB1.Location = New System.Drawing.Point(935, 84)
        Me.LblB1.Name = "LblB1"
        Me.LblB1.Size = New System.Drawing.Size(88, 13)
        Me.LblB1.TabIndex = 5
        Me.LblB1.Text = "Nome del punto :"
        '
        'TxtNomeBing
        '
        Me.TxtNomeBing.Location = New System.Drawing.Point(938, 100)
        Me.TxtNomeBing.Name = "TxtNomeBing"
        Me.TxtNomeBing.Size = New System.Drawing.Size(127, 20)
        Me.TxtNomeBing.TabIndex = 4
        Me.TxtNomeBing.Text = "101"
        '
        'PosizBing
        '
        Me.PosizBing.Image = CType(resources.GetObject("PosizBing.Image"), System.Drawing.Image)
        Me.PosizBing.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PosizBing.Location = New System.Drawing.Point(935, 30)
        Me.PosizBing.Name = "PosizBing"
        Me.PosizBing.Size = New System.Drawing.Size(130, 50)
        Me.PosizBing.TabIndex = 3
        Me.PosizBing.Text = "Rileva punto"
        Me.PosizBing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PosizBing.UseVisualStyleBackColor = True
        '
        'TabPunti
        '
        Me.TabPunti.Controls.Add(Me.BtnEsp)
        Me.TabPunti.Controls.Add(Me.OpEll)
        Me.TabPunti.Controls.Add(Me.op_slm)
        Me.TabPunti.Controls.Add(Me.BtnCancRow)
        Me.TabPunti.Controls.Add(Me.BtnClose)
        Me.TabPunti.Controls.Add(Me.Label5)
        Me.TabPunti.Controls.Add(Me.GridMisLatLong)
        Me.TabPunti.Location = New System.Drawing.Point(4, 26)
        Me.TabPunti.Name = "TabPunti"
        Me.TabPunti.Size = New System.Drawing.Size(1070, 655)
        Me.TabPunti.TabIndex = 2
        Me.TabPunti.Text = "Punti rilevati"
        Me.TabPunti.UseVisualStyleBackColor = True
        '
        'BtnEsp
        '
        Me.BtnEsp.Image = CType(resources.GetObject("BtnEsp.Image"), System.Drawing.Image)
        Me.BtnEsp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEsp.Location = New System.Drawing.Point(935, 83)
        Me.BtnEsp.Name = "BtnEsp"
        Me.BtnEsp.Size = New System.Drawing.Size(130, 50)
        Me.BtnEsp.TabIndex = 107
        Me.BtnEsp.Text = "Esporta punti"
        Me.BtnEsp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEsp.UseVisualStyleBackColor = True
        '
        'OpEll
        '
        Me.OpEll.AutoSize = True
        Me.OpEll.Checked = True
        Me.OpEll.Location = New System.Drawing.Point(935, 139)
        Me.OpEll.Name = "OpEll"
        Me.OpEll.Size = New System.Drawing.Size(107, 17)
        Me.OpEll.TabIndex = 106
        Me.OpEll.TabStop = True
        Me.OpEll.Text = "Quota ellissoidica"
        Me.OpEll.UseVisualStyleBackColor = True
        '
        'op_slm
        '
        Me.op_slm.AutoSize = True
        Me.op_slm.Location = New System.Drawing.Point(935, 162)
        Me.op_slm.Name = "op_slm"
        Me.op_slm.Size = New System.Drawing.Size(72, 17)
        Me.op_slm.TabIndex = 105
        Me.op_slm.Text = "Quota slm"
        Me.op_slm.UseVisualStyleBackColor = True
        '
        'BtnCancRow
        '
        Me.BtnCancRow.Image = CType(resources.GetObject("BtnCancRow.Image"), System.Drawing.Image)
        Me.BtnCancRow.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancRow.Location = New System.Drawing.Point(935, 27)
        Me.BtnCancRow.Name = "BtnCancRow"
        Me.BtnCancRow.Size = New System.Drawing.Size(130, 50)
        Me.BtnCancRow.TabIndex = 104
        Me.BtnCancRow.Text = "Cancella punti"
        Me.BtnCancRow.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCancRow.UseVisualStyleBackColor = True
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(935, 595)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(130, 50)
        Me.BtnClose.TabIndex = 103
        Me.BtnClose.Text = "Fine rilievo"
        Me.BtnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label5.Location = New System.Drawing.Point(6, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(923, 18)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = " Lista dei punti rilevati dalle mappe"
        '
        'GridMisLatLong
        '
        Me.GridMisLatLong.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridMisLatLong.Location = New System.Drawing.Point(5, 27)
        Me.GridMisLatLong.Name = "GridMisLatLong"
        Me.GridMisLatLong.Size = New System.Drawing.Size(924, 618)
        Me.GridMisLatLong.TabIndex = 1
        '
        'FrmRilMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1084, 690)
        Me.Controls.Add(Me.TabMappe)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmRilMap"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rilievo GPS da mappe Internet"
        Me.TabMappe.ResumeLayout(False)
        Me.TabGoogle.ResumeLayout(False)
        Me.TabGoogle.PerformLayout()
        Me.TabBing.ResumeLayout(False)
        Me.TabBing.PerformLayout()
        Me.TabPunti.ResumeLayout(False)
        Me.TabPunti.PerformLayout()
        CType(Me.GridMisLatLong, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PosizGoogle As System.Windows.Forms.Button
    Friend WithEvents TabGoogle As System.Windows.Forms.TabPage
    Friend WithEvents TabBing As System.Windows.Forms.TabPage
    Friend WithEvents PosizBing As System.Windows.Forms.Button
    Friend WithEvents TabPunti As System.Windows.Forms.TabPage
    Friend WithEvents LblB2 As System.Windows.Forms.Label
    Friend WithEvents TxtDescrizBing As System.Windows.Forms.TextBox
    Friend WithEvents LblB1 As System.Windows.Forms.Label
    Friend WithEvents TxtNomeBing As System.Windows.Forms.TextBox
    Friend WithEvents LblG2 As System.Windows.Forms.Label
    Friend WithEvents TxtDescrizGoogle As System.Windows.Forms.TextBox
    Friend WithEvents LblG1 As System.Windows.Forms.Label
    Friend WithEvents TxtNomeGogle As System.Windows.Forms.TextBox
    Friend WithEvents GridMisLatLong As System.Windows.Forms.DataGridView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ListPtoGoogle As System.Windows.Forms.ListBox
    Friend WithEvents ListPtoBing As System.Windows.Forms.ListBox
    Friend WithEvents LblG4 As System.Windows.Forms.Label
    Friend WithEvents LblB4 As System.Windows.Forms.Label
    Friend WithEvents BtnEndGoogle As System.Windows.Forms.Button
    Friend WithEvents BtnEndBing As System.Windows.Forms.Button
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents BtnCancRow As System.Windows.Forms.Button
    Friend WithEvents OpEGM2008 As System.Windows.Forms.CheckBox
    Friend WithEvents BtnEsp As System.Windows.Forms.Button
    Friend WithEvents OpEll As System.Windows.Forms.RadioButton
    Friend WithEvents op_slm As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_img_google As System.Windows.Forms.Label
    Friend WithEvents LblG3 As System.Windows.Forms.Label
    Friend WithEvents LblB3 As System.Windows.Forms.Label
    Friend WithEvents lbl_img_bing As System.Windows.Forms.Label
    Friend WithEvents BtnFindRicGoogle As System.Windows.Forms.Button
    Friend WithEvents BtnFindRicBing As System.Windows.Forms.Button
    Friend WithEvents BtnReloadBing As System.Windows.Forms.Button
    Friend WithEvents BtnFindLocBing As System.Windows.Forms.Button
    Friend WithEvents TxtLocBing As System.Windows.Forms.TextBox
    Friend WithEvents TabMappe As TheIA.MenuTabControl
    Friend WithEvents TxtLocGoogle As System.Windows.Forms.TextBox
    Friend WithEvents BtnFinLocGoogle As System.Windows.Forms.Button
    Friend WithEvents BtnReloadGoogle As System.Windows.Forms.Button
    Friend WithEvents BtnInfo As System.Windows.Forms.Button
    ''' <summary>
    ''' Lista WMS
    ''' </summary>
    Friend WithEvents ListaWMS_Google As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    ''' <summary>
    ''' Lista WMS
    ''' </summary>
    Friend WithEvents ListaWMS_Bing As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
End Class
