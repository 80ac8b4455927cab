Partial Class FrmEditNuv
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form o utilizzando l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEditNuv))
        Me.PicCAD3D = New System.Windows.Forms.PictureBox()
        Me.PopUpSelezione = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConfermaSelezioneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.LblNumP = New System.Windows.Forms.Label()
        Me.LblCmd = New System.Windows.Forms.Label()
        Me.TabMenu = New TheIA.MenuTabControl()
        Me.TabFile = New System.Windows.Forms.TabPage()
        Me.OpNewCloud = New System.Windows.Forms.RadioButton()
        Me.OpModifCloud = New System.Windows.Forms.RadioButton()
        Me.TbFile = New System.Windows.Forms.ToolStrip()
        Me.BtnAnnulla = New System.Windows.Forms.ToolStripButton()
        Me.BtnConferma = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnSalvaLAS = New System.Windows.Forms.ToolStripButton()
        Me.TabVista = New System.Windows.Forms.TabPage()
        Me.LblTrasp = New System.Windows.Forms.Label()
        Me.LblMax = New System.Windows.Forms.Label()
        Me.LblMin = New System.Windows.Forms.Label()
        Me.BarTraspSovr = New System.Windows.Forms.TrackBar()
        Me.TbVista = New System.Windows.Forms.ToolStrip()
        Me.BtnOrbit = New System.Windows.Forms.ToolStripButton()
        Me.BtnPAN = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnZoomLImiti = New System.Windows.Forms.ToolStripButton()
        Me.BtnZoomFin = New System.Windows.Forms.ToolStripButton()
        Me.BtnOrigVista3D = New System.Windows.Forms.ToolStripButton()
        Me.BtnViste3DMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.AltoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BassoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DestraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SinistraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FronteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RetroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AssonometricaSOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AssonometricaSEToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AssonometricaNEToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AssonometricaNOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnGridOnOff = New System.Windows.Forms.ToolStripButton()
        Me.BtnSfondoOnOff = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.LblColori = New System.Windows.Forms.ToolStripLabel()
        Me.ListColorNuv = New System.Windows.Forms.ToolStripComboBox()
        Me.LblPixel = New System.Windows.Forms.ToolStripLabel()
        Me.ListPixSizeNuv = New System.Windows.Forms.ToolStripComboBox()
        Me.TabSelezione = New System.Windows.Forms.TabPage()
        Me.TbSelezione = New System.Windows.Forms.ToolStrip()
        Me.BtnSelRett = New System.Windows.Forms.ToolStripButton()
        Me.BtnSelCerch = New System.Windows.Forms.ToolStripButton()
        Me.BtnSelLib = New System.Windows.Forms.ToolStripButton()
        Me.BtnselPerc = New System.Windows.Forms.ToolStripButton()
        Me.BtnInvertiSel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnAnnullaSel = New System.Windows.Forms.ToolStripButton()
        Me.BtnRipristinaNuv = New System.Windows.Forms.ToolStripButton()
        Me.BtnCancSel = New System.Windows.Forms.ToolStripButton()
        CType(Me.PicCAD3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PopUpSelezione.SuspendLayout()
        Me.TabMenu.SuspendLayout()
        Me.TabFile.SuspendLayout()
        Me.TbFile.SuspendLayout()
        Me.TabVista.SuspendLayout()
        CType(Me.BarTraspSovr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TbVista.SuspendLayout()
        Me.TabSelezione.SuspendLayout()
        Me.TbSelezione.SuspendLayout()
        Me.SuspendLayout()
        '
        'PicCAD3D
        '
        Me.PicCAD3D.BackColor = System.Drawing.Color.Black
        Me.PicCAD3D.Location = New System.Drawing.Point(12, 150)
        Me.PicCAD3D.Name = "PicCAD3D"
        Me.PicCAD3D.Size = New System.Drawing.Size(723, 382)
        Me.PicCAD3D.TabIndex = 0
        Me.PicCAD3D.TabStop = False
        '
        'PopUpSelezione
        '
        Me.PopUpSelezione.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem, Me.ToolStripMenuItem1, Me.ConfermaSelezioneToolStripMenuItem})
        Me.PopUpSelezione.Name = "PopUpSelezione"
        Me.PopUpSelezione.Size = New System.Drawing.Size(267, 86)
        '
        'AnnullaUltimoPuntoSelezionatoToolStripMenuItem
        '
        Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem.Image = CType(resources.GetObject("AnnullaUltimoPuntoSelezionatoToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem.Name = "AnnullaUltimoPuntoSelezionatoToolStripMenuItem"
        Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem.Size = New System.Drawing.Size(266, 38)
        Me.AnnullaUltimoPuntoSelezionatoToolStripMenuItem.Text = "Annulla ultimo punto selezionato"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(263, 6)
        '
        'ConfermaSelezioneToolStripMenuItem
        '
        Me.ConfermaSelezioneToolStripMenuItem.Image = CType(resources.GetObject("ConfermaSelezioneToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ConfermaSelezioneToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ConfermaSelezioneToolStripMenuItem.Name = "ConfermaSelezioneToolStripMenuItem"
        Me.ConfermaSelezioneToolStripMenuItem.Size = New System.Drawing.Size(266, 38)
        Me.ConfermaSelezioneToolStripMenuItem.Text = "Conferma selezione"
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(58, 161)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(300, 8)
        Me.ProgBar.TabIndex = 4
        Me.ProgBar.Visible = False
        '
        'LblNumP
        '
        Me.LblNumP.AutoSize = True
        Me.LblNumP.BackColor = System.Drawing.Color.Transparent
        Me.LblNumP.ForeColor = System.Drawing.Color.Gray
        Me.LblNumP.Location = New System.Drawing.Point(24, 156)
        Me.LblNumP.Name = "LblNumP"
        Me.LblNumP.Size = New System.Drawing.Size(16, 13)
        Me.LblNumP.TabIndex = 5
        Me.LblNumP.Text = "..."
        Me.LblNumP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCmd
        '
        Me.LblCmd.AutoSize = True
        Me.LblCmd.BackColor = System.Drawing.SystemColors.Info
        Me.LblCmd.Location = New System.Drawing.Point(12, 519)
        Me.LblCmd.Name = "LblCmd"
        Me.LblCmd.Size = New System.Drawing.Size(64, 13)
        Me.LblCmd.TabIndex = 15
        Me.LblCmd.Text = "Comando ..."
        Me.LblCmd.Visible = False
        '
        'TabMenu
        '
        Me.TabMenu.BorderColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TabMenu.Controls.Add(Me.TabFile)
        Me.TabMenu.Controls.Add(Me.TabVista)
        Me.TabMenu.Controls.Add(Me.TabSelezione)
        Me.TabMenu.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabMenu.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabMenu.HoverBorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(21, Byte), Integer))
        Me.TabMenu.ItemSize = New System.Drawing.Size(130, 25)
        Me.TabMenu.Location = New System.Drawing.Point(0, 0)
        Me.TabMenu.Name = "TabMenu"
        Me.TabMenu.SelectedFontColor = System.Drawing.Color.White
        Me.TabMenu.SelectedIndex = 0
        Me.TabMenu.SelectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.TabMenu.Size = New System.Drawing.Size(1324, 100)
        Me.TabMenu.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabMenu.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.TabMenu.TabIndex = 16
        Me.TabMenu.UnselectedFontColor = System.Drawing.Color.White
        Me.TabMenu.UnselectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        '
        'TabFile
        '
        Me.TabFile.Controls.Add(Me.OpNewCloud)
        Me.TabFile.Controls.Add(Me.OpModifCloud)
        Me.TabFile.Controls.Add(Me.TbFile)
        Me.TabFile.Location = New System.Drawing.Point(4, 29)
        Me.TabFile.Name = "TabFile"
        Me.TabFile.Padding = New System.Windows.Forms.Padding(3)
        Me.TabFile.Size = New System.Drawing.Size(1102, 67)
        Me.TabFile.TabIndex = 0
        Me.TabFile.Text = "FILE"
        Me.TabFile.UseVisualStyleBackColor = True
        '
        'OpNewCloud
        '
        Me.OpNewCloud.AutoSize = True
        Me.OpNewCloud.Location = New System.Drawing.Point(6, 31)
        Me.OpNewCloud.Name = "OpNewCloud"
        Me.OpNewCloud.Size = New System.Drawing.Size(136, 17)
        Me.OpNewCloud.TabIndex = 2
        Me.OpNewCloud.Text = "Crea una nuova nuvola"
        Me.OpNewCloud.UseVisualStyleBackColor = True
        '
        'OpModifCloud
        '
        Me.OpModifCloud.AutoSize = True
        Me.OpModifCloud.Checked = True
        Me.OpModifCloud.Location = New System.Drawing.Point(6, 6)
        Me.OpModifCloud.Name = "OpModifCloud"
        Me.OpModifCloud.Size = New System.Drawing.Size(145, 17)
        Me.OpModifCloud.TabIndex = 1
        Me.OpModifCloud.TabStop = True
        Me.OpModifCloud.Text = "Modifica nuvola esistente"
        Me.OpModifCloud.UseVisualStyleBackColor = True
        '
        'TbFile
        '
        Me.TbFile.Dock = System.Windows.Forms.DockStyle.None
        Me.TbFile.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TbFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnAnnulla, Me.BtnConferma, Me.ToolStripSeparator1, Me.BtnSalvaLAS})
        Me.TbFile.Location = New System.Drawing.Point(175, 3)
        Me.TbFile.Name = "TbFile"
        Me.TbFile.Size = New System.Drawing.Size(311, 54)
        Me.TbFile.TabIndex = 0
        Me.TbFile.Text = "ToolStrip1"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnAnnulla.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnAnnulla.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(109, 51)
        Me.BtnAnnulla.Text = "Annulla modifiche"
        Me.BtnAnnulla.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnAnnulla.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
        Me.BtnAnnulla.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnAnnulla.ToolTipText = "Annulla modifiche"
        '
        'BtnConferma
        '
        Me.BtnConferma.Image = CType(resources.GetObject("BtnConferma.Image"), System.Drawing.Image)
        Me.BtnConferma.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnConferma.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnConferma.Name = "BtnConferma"
        Me.BtnConferma.Size = New System.Drawing.Size(121, 51)
        Me.BtnConferma.Text = "Conferma modifiche"
        Me.BtnConferma.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnConferma.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnConferma.ToolTipText = "Conferma modifiche"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 54)
        '
        'BtnSalvaLAS
        '
        Me.BtnSalvaLAS.Image = CType(resources.GetObject("BtnSalvaLAS.Image"), System.Drawing.Image)
        Me.BtnSalvaLAS.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnSalvaLAS.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSalvaLAS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSalvaLAS.Name = "BtnSalvaLAS"
        Me.BtnSalvaLAS.Size = New System.Drawing.Size(72, 51)
        Me.BtnSalvaLAS.Text = "Salva su file"
        Me.BtnSalvaLAS.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSalvaLAS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'TabVista
        '
        Me.TabVista.Controls.Add(Me.LblTrasp)
        Me.TabVista.Controls.Add(Me.LblMax)
        Me.TabVista.Controls.Add(Me.LblMin)
        Me.TabVista.Controls.Add(Me.BarTraspSovr)
        Me.TabVista.Controls.Add(Me.TbVista)
        Me.TabVista.Location = New System.Drawing.Point(4, 29)
        Me.TabVista.Name = "TabVista"
        Me.TabVista.Size = New System.Drawing.Size(1316, 67)
        Me.TabVista.TabIndex = 2
        Me.TabVista.Text = "VISTA"
        Me.TabVista.UseVisualStyleBackColor = True
        '
        'LblTrasp
        '
        Me.LblTrasp.AutoSize = True
        Me.LblTrasp.Location = New System.Drawing.Point(984, 10)
        Me.LblTrasp.Name = "LblTrasp"
        Me.LblTrasp.Size = New System.Drawing.Size(104, 13)
        Me.LblTrasp.TabIndex = 117
        Me.LblTrasp.Text = "Trasparenza X-Ray :"
        '
        'LblMax
        '
        Me.LblMax.AutoSize = True
        Me.LblMax.Location = New System.Drawing.Point(1216, 32)
        Me.LblMax.Name = "LblMax"
        Me.LblMax.Size = New System.Drawing.Size(27, 13)
        Me.LblMax.TabIndex = 116
        Me.LblMax.Text = "Max"
        '
        'LblMin
        '
        Me.LblMin.AutoSize = True
        Me.LblMin.Location = New System.Drawing.Point(984, 32)
        Me.LblMin.Name = "LblMin"
        Me.LblMin.Size = New System.Drawing.Size(24, 13)
        Me.LblMin.TabIndex = 115
        Me.LblMin.Text = "Min"
        '
        'BarTraspSovr
        '
        Me.BarTraspSovr.AutoSize = False
        Me.BarTraspSovr.LargeChange = 10
        Me.BarTraspSovr.Location = New System.Drawing.Point(1010, 26)
        Me.BarTraspSovr.Maximum = 255
        Me.BarTraspSovr.Name = "BarTraspSovr"
        Me.BarTraspSovr.Size = New System.Drawing.Size(200, 30)
        Me.BarTraspSovr.TabIndex = 114
        Me.BarTraspSovr.TickFrequency = 20
        Me.BarTraspSovr.Value = 128
        '
        'TbVista
        '
        Me.TbVista.Dock = System.Windows.Forms.DockStyle.None
        Me.TbVista.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TbVista.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnOrbit, Me.BtnPAN, Me.ToolStripSeparator4, Me.BtnZoomLImiti, Me.BtnZoomFin, Me.BtnOrigVista3D, Me.BtnViste3DMenu, Me.ToolStripSeparator3, Me.BtnGridOnOff, Me.BtnSfondoOnOff, Me.ToolStripSeparator6, Me.LblColori, Me.ListColorNuv, Me.LblPixel, Me.ListPixSizeNuv})
        Me.TbVista.Location = New System.Drawing.Point(6, 6)
        Me.TbVista.Name = "TbVista"
        Me.TbVista.Size = New System.Drawing.Size(904, 54)
        Me.TbVista.TabIndex = 1
        Me.TbVista.Text = "ToolStrip1"
        '
        'BtnOrbit
        '
        Me.BtnOrbit.CheckOnClick = True
        Me.BtnOrbit.Image = CType(resources.GetObject("BtnOrbit.Image"), System.Drawing.Image)
        Me.BtnOrbit.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnOrbit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnOrbit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnOrbit.Name = "BtnOrbit"
        Me.BtnOrbit.Size = New System.Drawing.Size(61, 51)
        Me.BtnOrbit.Text = "Orbita 3D"
        Me.BtnOrbit.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnOrbit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnPAN
        '
        Me.BtnPAN.CheckOnClick = True
        Me.BtnPAN.Image = CType(resources.GetObject("BtnPAN.Image"), System.Drawing.Image)
        Me.BtnPAN.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnPAN.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnPAN.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnPAN.Name = "BtnPAN"
        Me.BtnPAN.Size = New System.Drawing.Size(36, 51)
        Me.BtnPAN.Text = "PAN"
        Me.BtnPAN.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnPAN.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 54)
        '
        'BtnZoomLImiti
        '
        Me.BtnZoomLImiti.Image = CType(resources.GetObject("BtnZoomLImiti.Image"), System.Drawing.Image)
        Me.BtnZoomLImiti.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnZoomLImiti.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnZoomLImiti.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomLImiti.Name = "BtnZoomLImiti"
        Me.BtnZoomLImiti.Size = New System.Drawing.Size(67, 51)
        Me.BtnZoomLImiti.Text = "Estensione"
        Me.BtnZoomLImiti.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnZoomLImiti.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnZoomLImiti.ToolTipText = "Zoom estensione"
        '
        'BtnZoomFin
        '
        Me.BtnZoomFin.Image = CType(resources.GetObject("BtnZoomFin.Image"), System.Drawing.Image)
        Me.BtnZoomFin.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnZoomFin.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnZoomFin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomFin.Name = "BtnZoomFin"
        Me.BtnZoomFin.Size = New System.Drawing.Size(52, 51)
        Me.BtnZoomFin.Text = "Finestra"
        Me.BtnZoomFin.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnZoomFin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnZoomFin.ToolTipText = "Zoom finestra"
        '
        'BtnOrigVista3D
        '
        Me.BtnOrigVista3D.Image = CType(resources.GetObject("BtnOrigVista3D.Image"), System.Drawing.Image)
        Me.BtnOrigVista3D.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnOrigVista3D.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnOrigVista3D.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnOrigVista3D.Name = "BtnOrigVista3D"
        Me.BtnOrigVista3D.Size = New System.Drawing.Size(70, 51)
        Me.BtnOrigVista3D.Text = "Punto vista"
        Me.BtnOrigVista3D.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnOrigVista3D.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnOrigVista3D.ToolTipText = "Modifica punto di osservazione"
        '
        'BtnViste3DMenu
        '
        Me.BtnViste3DMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AltoToolStripMenuItem, Me.BassoToolStripMenuItem, Me.DestraToolStripMenuItem, Me.SinistraToolStripMenuItem, Me.FronteToolStripMenuItem, Me.RetroToolStripMenuItem, Me.ToolStripSeparator5, Me.AssonometricaSOToolStripMenuItem, Me.AssonometricaSEToolStripMenuItem, Me.AssonometricaNEToolStripMenuItem, Me.AssonometricaNOToolStripMenuItem})
        Me.BtnViste3DMenu.Image = CType(resources.GetObject("BtnViste3DMenu.Image"), System.Drawing.Image)
        Me.BtnViste3DMenu.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnViste3DMenu.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnViste3DMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnViste3DMenu.Name = "BtnViste3DMenu"
        Me.BtnViste3DMenu.Size = New System.Drawing.Size(62, 51)
        Me.BtnViste3DMenu.Text = "Viste 3D"
        Me.BtnViste3DMenu.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnViste3DMenu.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnViste3DMenu.ToolTipText = "Seleziona vista 3D"
        '
        'AltoToolStripMenuItem
        '
        Me.AltoToolStripMenuItem.Image = CType(resources.GetObject("AltoToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AltoToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AltoToolStripMenuItem.Name = "AltoToolStripMenuItem"
        Me.AltoToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.AltoToolStripMenuItem.Text = "Alto"
        '
        'BassoToolStripMenuItem
        '
        Me.BassoToolStripMenuItem.Image = CType(resources.GetObject("BassoToolStripMenuItem.Image"), System.Drawing.Image)
        Me.BassoToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BassoToolStripMenuItem.Name = "BassoToolStripMenuItem"
        Me.BassoToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.BassoToolStripMenuItem.Text = "Basso"
        '
        'DestraToolStripMenuItem
        '
        Me.DestraToolStripMenuItem.Image = CType(resources.GetObject("DestraToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DestraToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DestraToolStripMenuItem.Name = "DestraToolStripMenuItem"
        Me.DestraToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.DestraToolStripMenuItem.Text = "Destra"
        '
        'SinistraToolStripMenuItem
        '
        Me.SinistraToolStripMenuItem.Image = CType(resources.GetObject("SinistraToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SinistraToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SinistraToolStripMenuItem.Name = "SinistraToolStripMenuItem"
        Me.SinistraToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.SinistraToolStripMenuItem.Text = "Sinistra"
        '
        'FronteToolStripMenuItem
        '
        Me.FronteToolStripMenuItem.Image = CType(resources.GetObject("FronteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.FronteToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FronteToolStripMenuItem.Name = "FronteToolStripMenuItem"
        Me.FronteToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.FronteToolStripMenuItem.Text = "Fronte"
        '
        'RetroToolStripMenuItem
        '
        Me.RetroToolStripMenuItem.Image = CType(resources.GetObject("RetroToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RetroToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RetroToolStripMenuItem.Name = "RetroToolStripMenuItem"
        Me.RetroToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.RetroToolStripMenuItem.Text = "Retro"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(187, 6)
        '
        'AssonometricaSOToolStripMenuItem
        '
        Me.AssonometricaSOToolStripMenuItem.Image = CType(resources.GetObject("AssonometricaSOToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AssonometricaSOToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AssonometricaSOToolStripMenuItem.Name = "AssonometricaSOToolStripMenuItem"
        Me.AssonometricaSOToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.AssonometricaSOToolStripMenuItem.Text = "Assonometrica SO"
        '
        'AssonometricaSEToolStripMenuItem
        '
        Me.AssonometricaSEToolStripMenuItem.Image = CType(resources.GetObject("AssonometricaSEToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AssonometricaSEToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AssonometricaSEToolStripMenuItem.Name = "AssonometricaSEToolStripMenuItem"
        Me.AssonometricaSEToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.AssonometricaSEToolStripMenuItem.Text = "Assonometrica SE"
        '
        'AssonometricaNEToolStripMenuItem
        '
        Me.AssonometricaNEToolStripMenuItem.Image = CType(resources.GetObject("AssonometricaNEToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AssonometricaNEToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AssonometricaNEToolStripMenuItem.Name = "AssonometricaNEToolStripMenuItem"
        Me.AssonometricaNEToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.AssonometricaNEToolStripMenuItem.Text = "Assonometrica NE"
        '
        'AssonometricaNOToolStripMenuItem
        '
        Me.AssonometricaNOToolStripMenuItem.Image = CType(resources.GetObject("AssonometricaNOToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AssonometricaNOToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AssonometricaNOToolStripMenuItem.Name = "AssonometricaNOToolStripMenuItem"
        Me.AssonometricaNOToolStripMenuItem.Size = New System.Drawing.Size(190, 38)
        Me.AssonometricaNOToolStripMenuItem.Text = "Assonometrica NO"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 54)
        '
        'BtnGridOnOff
        '
        Me.BtnGridOnOff.CheckOnClick = True
        Me.BtnGridOnOff.Image = CType(resources.GetObject("BtnGridOnOff.Image"), System.Drawing.Image)
        Me.BtnGridOnOff.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnGridOnOff.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnGridOnOff.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnGridOnOff.Name = "BtnGridOnOff"
        Me.BtnGridOnOff.Size = New System.Drawing.Size(86, 51)
        Me.BtnGridOnOff.Text = "Griglia On/Off"
        Me.BtnGridOnOff.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnGridOnOff.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnSfondoOnOff
        '
        Me.BtnSfondoOnOff.CheckOnClick = True
        Me.BtnSfondoOnOff.Image = CType(resources.GetObject("BtnSfondoOnOff.Image"), System.Drawing.Image)
        Me.BtnSfondoOnOff.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnSfondoOnOff.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSfondoOnOff.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSfondoOnOff.Name = "BtnSfondoOnOff"
        Me.BtnSfondoOnOff.Size = New System.Drawing.Size(90, 51)
        Me.BtnSfondoOnOff.Text = "Sfondo On/Off"
        Me.BtnSfondoOnOff.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSfondoOnOff.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 54)
        '
        'LblColori
        '
        Me.LblColori.Name = "LblColori"
        Me.LblColori.Size = New System.Drawing.Size(45, 51)
        Me.LblColori.Text = "Colori :"
        '
        'ListColorNuv
        '
        Me.ListColorNuv.Name = "ListColorNuv"
        Me.ListColorNuv.Size = New System.Drawing.Size(170, 54)
        '
        'LblPixel
        '
        Me.LblPixel.Name = "LblPixel"
        Me.LblPixel.Size = New System.Drawing.Size(34, 51)
        Me.LblPixel.Text = "Pixel:"
        '
        'ListPixSizeNuv
        '
        Me.ListPixSizeNuv.Name = "ListPixSizeNuv"
        Me.ListPixSizeNuv.Size = New System.Drawing.Size(75, 54)
        '
        'TabSelezione
        '
        Me.TabSelezione.Controls.Add(Me.TbSelezione)
        Me.TabSelezione.Location = New System.Drawing.Point(4, 29)
        Me.TabSelezione.Name = "TabSelezione"
        Me.TabSelezione.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSelezione.Size = New System.Drawing.Size(1102, 67)
        Me.TabSelezione.TabIndex = 1
        Me.TabSelezione.Text = "SELEZIONE"
        Me.TabSelezione.UseVisualStyleBackColor = True
        '
        'TbSelezione
        '
        Me.TbSelezione.Dock = System.Windows.Forms.DockStyle.None
        Me.TbSelezione.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TbSelezione.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnSelRett, Me.BtnSelCerch, Me.BtnSelLib, Me.BtnselPerc, Me.BtnInvertiSel, Me.ToolStripSeparator2, Me.BtnAnnullaSel, Me.BtnRipristinaNuv, Me.BtnCancSel})
        Me.TbSelezione.Location = New System.Drawing.Point(6, 6)
        Me.TbSelezione.Name = "TbSelezione"
        Me.TbSelezione.Size = New System.Drawing.Size(599, 54)
        Me.TbSelezione.TabIndex = 2
        Me.TbSelezione.Text = "ToolStrip1"
        '
        'BtnSelRett
        '
        Me.BtnSelRett.CheckOnClick = True
        Me.BtnSelRett.Image = CType(resources.GetObject("BtnSelRett.Image"), System.Drawing.Image)
        Me.BtnSelRett.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnSelRett.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSelRett.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelRett.Name = "BtnSelRett"
        Me.BtnSelRett.Size = New System.Drawing.Size(69, 51)
        Me.BtnSelRett.Text = "Rettangolo"
        Me.BtnSelRett.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSelRett.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSelRett.ToolTipText = "Selezione con rettangolo"
        '
        'BtnSelCerch
        '
        Me.BtnSelCerch.CheckOnClick = True
        Me.BtnSelCerch.Image = CType(resources.GetObject("BtnSelCerch.Image"), System.Drawing.Image)
        Me.BtnSelCerch.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnSelCerch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSelCerch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelCerch.Name = "BtnSelCerch"
        Me.BtnSelCerch.Size = New System.Drawing.Size(52, 51)
        Me.BtnSelCerch.Text = "Cerchio"
        Me.BtnSelCerch.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSelCerch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSelCerch.ToolTipText = "Selezione con cerchio"
        '
        'BtnSelLib
        '
        Me.BtnSelLib.CheckOnClick = True
        Me.BtnSelLib.Image = CType(resources.GetObject("BtnSelLib.Image"), System.Drawing.Image)
        Me.BtnSelLib.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnSelLib.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSelLib.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelLib.Name = "BtnSelLib"
        Me.BtnSelLib.Size = New System.Drawing.Size(43, 51)
        Me.BtnSelLib.Text = "Libera"
        Me.BtnSelLib.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSelLib.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSelLib.ToolTipText = "Selezione con poligono"
        '
        'BtnselPerc
        '
        Me.BtnselPerc.Image = CType(resources.GetObject("BtnselPerc.Image"), System.Drawing.Image)
        Me.BtnselPerc.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnselPerc.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnselPerc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnselPerc.Name = "BtnselPerc"
        Me.BtnselPerc.Size = New System.Drawing.Size(73, 51)
        Me.BtnselPerc.Text = "Percentuale"
        Me.BtnselPerc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnselPerc.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnselPerc.ToolTipText = "Selezione percentuale"
        '
        'BtnInvertiSel
        '
        Me.BtnInvertiSel.Image = CType(resources.GetObject("BtnInvertiSel.Image"), System.Drawing.Image)
        Me.BtnInvertiSel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnInvertiSel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnInvertiSel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnInvertiSel.Name = "BtnInvertiSel"
        Me.BtnInvertiSel.Size = New System.Drawing.Size(44, 51)
        Me.BtnInvertiSel.Text = "Inverti"
        Me.BtnInvertiSel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnInvertiSel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnInvertiSel.ToolTipText = "Inverti selezione"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 54)
        '
        'BtnAnnullaSel
        '
        Me.BtnAnnullaSel.Image = CType(resources.GetObject("BtnAnnullaSel.Image"), System.Drawing.Image)
        Me.BtnAnnullaSel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnAnnullaSel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnAnnullaSel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAnnullaSel.Name = "BtnAnnullaSel"
        Me.BtnAnnullaSel.Size = New System.Drawing.Size(103, 51)
        Me.BtnAnnullaSel.Text = "Annulla selezione"
        Me.BtnAnnullaSel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnAnnullaSel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnRipristinaNuv
        '
        Me.BtnRipristinaNuv.Image = CType(resources.GetObject("BtnRipristinaNuv.Image"), System.Drawing.Image)
        Me.BtnRipristinaNuv.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnRipristinaNuv.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnRipristinaNuv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnRipristinaNuv.Name = "BtnRipristinaNuv"
        Me.BtnRipristinaNuv.Size = New System.Drawing.Size(99, 51)
        Me.BtnRipristinaNuv.Text = "Ripristina nuvola"
        Me.BtnRipristinaNuv.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnRipristinaNuv.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BtnCancSel
        '
        Me.BtnCancSel.Image = CType(resources.GetObject("BtnCancSel.Image"), System.Drawing.Image)
        Me.BtnCancSel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BtnCancSel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnCancSel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCancSel.Name = "BtnCancSel"
        Me.BtnCancSel.Size = New System.Drawing.Size(107, 51)
        Me.BtnCancSel.Text = "Cancella selezione"
        Me.BtnCancSel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnCancSel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'FrmEditNuv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1324, 632)
        Me.Controls.Add(Me.TabMenu)
        Me.Controls.Add(Me.LblCmd)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.LblNumP)
        Me.Controls.Add(Me.PicCAD3D)
        Me.MinimizeBox = False
        Me.Name = "FrmEditNuv"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edita nuvola di punti"
        CType(Me.PicCAD3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PopUpSelezione.ResumeLayout(False)
        Me.TabMenu.ResumeLayout(False)
        Me.TabFile.ResumeLayout(False)
        Me.TabFile.PerformLayout()
        Me.TbFile.ResumeLayout(False)
        Me.TbFile.PerformLayout()
        Me.TabVista.ResumeLayout(False)
        Me.TabVista.PerformLayout()
        CType(Me.BarTraspSovr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TbVista.ResumeLayout(False)
        Me.TbVista.PerformLayout()
        Me.TabSelezione.ResumeLayout(False)
        Me.TabSelezione.PerformLayout()
        Me.TbSelezione.ResumeLayout(False)
        Me.TbSelezione.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
