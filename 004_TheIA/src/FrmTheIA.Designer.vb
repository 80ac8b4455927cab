Partial Class FrmTheIA
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTheIA))
        Me.MenuTabTheIA = New TheIA.MenuTabControl()
        Me.TabImmagini = New System.Windows.Forms.TabPage()
        Me.PanelPunti = New System.Windows.Forms.Panel()
        Me.LblTit6 = New System.Windows.Forms.Label()
        Me.TxtTollIperdet = New System.Windows.Forms.TextBox()
        Me.LblTit5 = New System.Windows.Forms.Label()
        Me.TxtCodeP = New System.Windows.Forms.TextBox()
        Me.LblTit4 = New System.Windows.Forms.Label()
        Me.TxtDescrP = New System.Windows.Forms.TextBox()
        Me.TxtNomeP = New System.Windows.Forms.TextBox()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.LblTit3 = New System.Windows.Forms.Label()
        Me.LblTit2 = New System.Windows.Forms.Label()
        Me.TbGCP = New System.Windows.Forms.ToolStrip()
        Me.BtnInsPunto = New System.Windows.Forms.ToolStripButton()
        Me.BtnCancPunto = New System.Windows.Forms.ToolStripButton()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.ListMarker = New System.Windows.Forms.ListView()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.LblProgetto = New System.Windows.Forms.Label()
        Me.LblInitTheIA = New System.Windows.Forms.Label()
        Me.ProgLoad = New System.Windows.Forms.ProgressBar()
        Me.LblNumImg = New System.Windows.Forms.Label()
        Me.PanelImg = New System.Windows.Forms.FlowLayoutPanel()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.BtnLoadProject = New System.Windows.Forms.Button()
        Me.LblDirImg = New System.Windows.Forms.Label()
        Me.TbImg = New System.Windows.Forms.ToolStrip()
        Me.BtnSelNorm = New System.Windows.Forms.ToolStripButton()
        Me.BtnPan = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnZoomPiu = New System.Windows.Forms.ToolStripButton()
        Me.BtnZoomMeno = New System.Windows.Forms.ToolStripButton()
        Me.BtnZoomLim = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnEditImg = New System.Windows.Forms.ToolStripButton()
        Me.LblNomeFileImg = New System.Windows.Forms.Label()
        Me.LblCoord = New System.Windows.Forms.Label()
        Me.PicCad = New System.Windows.Forms.PictureBox()
        Me.TabGrid = New System.Windows.Forms.TabPage()
        Me.GridPunti = New System.Windows.Forms.DataGridView()
        Me.TbCmdGrid = New System.Windows.Forms.ToolStrip()
        Me.BtnCancPti = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnAnalisiIperdet = New System.Windows.Forms.ToolStripButton()
        Me.BtnAnalisiImg = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnExpPunti = New System.Windows.Forms.ToolStripButton()
        Me.BtnExpGrid = New System.Windows.Forms.ToolStripButton()
        Me.TabMappa = New System.Windows.Forms.TabPage()
        Me.GMapControl = New GMap.NET.WindowsForms.GMapControl()
        Me.TbCmdMappa = New System.Windows.Forms.ToolStrip()
        Me.BtnZoomP = New System.Windows.Forms.ToolStripButton()
        Me.BtnZoomM = New System.Windows.Forms.ToolStripButton()
        Me.ListMappe = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.LblLL = New System.Windows.Forms.ToolStripLabel()
        Me.BtnExpMappa = New System.Windows.Forms.ToolStripButton()
        Me.LblTitLib = New System.Windows.Forms.Label()
        Me.MenuTabTheIA.SuspendLayout()
        Me.TabImmagini.SuspendLayout()
        Me.PanelPunti.SuspendLayout()
        Me.TbGCP.SuspendLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.TbImg.SuspendLayout()
        CType(Me.PicCad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabGrid.SuspendLayout()
        CType(Me.GridPunti, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TbCmdGrid.SuspendLayout()
        Me.TabMappa.SuspendLayout()
        Me.TbCmdMappa.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuTabTheIA
        '
        Me.MenuTabTheIA.BorderColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.MenuTabTheIA.Controls.Add(Me.TabImmagini)
        Me.MenuTabTheIA.Controls.Add(Me.TabGrid)
        Me.MenuTabTheIA.Controls.Add(Me.TabMappa)
        Me.MenuTabTheIA.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.MenuTabTheIA.HoverBorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(21, Byte), Integer))
        Me.MenuTabTheIA.ItemSize = New System.Drawing.Size(140, 22)
        Me.MenuTabTheIA.Location = New System.Drawing.Point(0, 22)
        Me.MenuTabTheIA.Name = "MenuTabTheIA"
        Me.MenuTabTheIA.SelectedFontColor = System.Drawing.Color.White
        Me.MenuTabTheIA.SelectedIndex = 0
        Me.MenuTabTheIA.SelectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.MenuTabTheIA.Size = New System.Drawing.Size(1163, 732)
        Me.MenuTabTheIA.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.MenuTabTheIA.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.MenuTabTheIA.TabIndex = 0
        Me.MenuTabTheIA.UnselectedFontColor = System.Drawing.Color.White
        Me.MenuTabTheIA.UnselectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        '
        'TabImmagini
        '
        Me.TabImmagini.Controls.Add(Me.PanelPunti)
        Me.TabImmagini.Controls.Add(Me.SplitContainer)
        Me.TabImmagini.Location = New System.Drawing.Point(4, 26)
        Me.TabImmagini.Name = "TabImmagini"
        Me.TabImmagini.Padding = New System.Windows.Forms.Padding(3)
        Me.TabImmagini.Size = New System.Drawing.Size(1155, 702)
        Me.TabImmagini.TabIndex = 0
        Me.TabImmagini.Text = "Immagini"
        Me.TabImmagini.UseVisualStyleBackColor = True
        '
        'PanelPunti
        '
        Me.PanelPunti.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelPunti.Controls.Add(Me.LblTit6)
        Me.PanelPunti.Controls.Add(Me.TxtTollIperdet)
        Me.PanelPunti.Controls.Add(Me.LblTit5)
        Me.PanelPunti.Controls.Add(Me.TxtCodeP)
        Me.PanelPunti.Controls.Add(Me.LblTit4)
        Me.PanelPunti.Controls.Add(Me.TxtDescrP)
        Me.PanelPunti.Controls.Add(Me.TxtNomeP)
        Me.PanelPunti.Controls.Add(Me.BtnConf)
        Me.PanelPunti.Controls.Add(Me.BtnClose)
        Me.PanelPunti.Controls.Add(Me.LblTit3)
        Me.PanelPunti.Controls.Add(Me.LblTit2)
        Me.PanelPunti.Controls.Add(Me.TbGCP)
        Me.PanelPunti.Controls.Add(Me.LblTit1)
        Me.PanelPunti.Controls.Add(Me.ListMarker)
        Me.PanelPunti.Location = New System.Drawing.Point(902, 1)
        Me.PanelPunti.Name = "PanelPunti"
        Me.PanelPunti.Size = New System.Drawing.Size(250, 699)
        Me.PanelPunti.TabIndex = 11
        '
        'LblTit6
        '
        Me.LblTit6.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblTit6.ForeColor = System.Drawing.Color.White
        Me.LblTit6.Location = New System.Drawing.Point(3, 606)
        Me.LblTit6.Name = "LblTit6"
        Me.LblTit6.Size = New System.Drawing.Size(242, 18)
        Me.LblTit6.TabIndex = 16
        Me.LblTit6.Text = "Modalità di selezione :"
        Me.LblTit6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtTollIperdet
        '
        Me.TxtTollIperdet.Location = New System.Drawing.Point(3, 580)
        Me.TxtTollIperdet.Name = "TxtTollIperdet"
        Me.TxtTollIperdet.Size = New System.Drawing.Size(242, 20)
        Me.TxtTollIperdet.TabIndex = 15
        Me.TxtTollIperdet.Text = "0.10"
        '
        'LblTit5
        '
        Me.LblTit5.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblTit5.ForeColor = System.Drawing.Color.White
        Me.LblTit5.Location = New System.Drawing.Point(3, 559)
        Me.LblTit5.Name = "LblTit5"
        Me.LblTit5.Size = New System.Drawing.Size(242, 18)
        Me.LblTit5.TabIndex = 14
        Me.LblTit5.Text = "Tolleranza iperdeterminazioni :"
        Me.LblTit5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtCodeP
        '
        Me.TxtCodeP.Location = New System.Drawing.Point(3, 532)
        Me.TxtCodeP.Name = "TxtCodeP"
        Me.TxtCodeP.Size = New System.Drawing.Size(242, 20)
        Me.TxtCodeP.TabIndex = 13
        '
        'LblTit4
        '
        Me.LblTit4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblTit4.ForeColor = System.Drawing.Color.White
        Me.LblTit4.Location = New System.Drawing.Point(3, 511)
        Me.LblTit4.Name = "LblTit4"
        Me.LblTit4.Size = New System.Drawing.Size(242, 18)
        Me.LblTit4.TabIndex = 12
        Me.LblTit4.Text = "Codice del punto :"
        Me.LblTit4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtDescrP
        '
        Me.TxtDescrP.Location = New System.Drawing.Point(3, 484)
        Me.TxtDescrP.Name = "TxtDescrP"
        Me.TxtDescrP.Size = New System.Drawing.Size(242, 20)
        Me.TxtDescrP.TabIndex = 11
        '
        'TxtNomeP
        '
        Me.TxtNomeP.Location = New System.Drawing.Point(3, 436)
        Me.TxtNomeP.Name = "TxtNomeP"
        Me.TxtNomeP.Size = New System.Drawing.Size(242, 20)
        Me.TxtNomeP.TabIndex = 10
        Me.TxtNomeP.Text = "P1"
        '
        'BtnConf
        '
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(3, 660)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(120, 35)
        Me.BtnConf.TabIndex = 9
        Me.BtnConf.Text = "Aggiungi"
        Me.BtnConf.UseVisualStyleBackColor = True
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(125, 660)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(120, 35)
        Me.BtnClose.TabIndex = 8
        Me.BtnClose.Text = "&Annulla"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'LblTit3
        '
        Me.LblTit3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblTit3.ForeColor = System.Drawing.Color.White
        Me.LblTit3.Location = New System.Drawing.Point(3, 463)
        Me.LblTit3.Name = "LblTit3"
        Me.LblTit3.Size = New System.Drawing.Size(242, 18)
        Me.LblTit3.TabIndex = 6
        Me.LblTit3.Text = "Descrizione del punto :"
        Me.LblTit3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblTit2
        '
        Me.LblTit2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblTit2.ForeColor = System.Drawing.Color.White
        Me.LblTit2.Location = New System.Drawing.Point(3, 415)
        Me.LblTit2.Name = "LblTit2"
        Me.LblTit2.Size = New System.Drawing.Size(242, 18)
        Me.LblTit2.TabIndex = 5
        Me.LblTit2.Text = "Nome punto iniziale :"
        Me.LblTit2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TbGCP
        '
        Me.TbGCP.Dock = System.Windows.Forms.DockStyle.None
        Me.TbGCP.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnInsPunto, Me.BtnCancPunto})
        Me.TbGCP.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.TbGCP.Location = New System.Drawing.Point(3, 627)
        Me.TbGCP.Name = "TbGCP"
        Me.TbGCP.Size = New System.Drawing.Size(166, 23)
        Me.TbGCP.TabIndex = 2
        Me.TbGCP.Text = "ToolStrip1"
        '
        'BtnInsPunto
        '
        Me.BtnInsPunto.Checked = True
        Me.BtnInsPunto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.BtnInsPunto.Image = CType(resources.GetObject("BtnInsPunto.Image"), System.Drawing.Image)
        Me.BtnInsPunto.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnInsPunto.Name = "BtnInsPunto"
        Me.BtnInsPunto.Size = New System.Drawing.Size(93, 20)
        Me.BtnInsPunto.Text = "Rileva punto"
        Me.BtnInsPunto.ToolTipText = "Inserisci marker"
        '
        'BtnCancPunto
        '
        Me.BtnCancPunto.Image = CType(resources.GetObject("BtnCancPunto.Image"), System.Drawing.Image)
        Me.BtnCancPunto.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCancPunto.Name = "BtnCancPunto"
        Me.BtnCancPunto.Size = New System.Drawing.Size(72, 20)
        Me.BtnCancPunto.Text = "Cancella"
        Me.BtnCancPunto.ToolTipText = "Cancella marker"
        '
        'LblTit1
        '
        Me.LblTit1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblTit1.ForeColor = System.Drawing.Color.White
        Me.LblTit1.Location = New System.Drawing.Point(3, 3)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Size = New System.Drawing.Size(242, 18)
        Me.LblTit1.TabIndex = 1
        Me.LblTit1.Text = " Lista dei punti"
        Me.LblTit1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ListMarker
        '
        Me.ListMarker.HideSelection = False
        Me.ListMarker.Location = New System.Drawing.Point(3, 24)
        Me.ListMarker.Name = "ListMarker"
        Me.ListMarker.Size = New System.Drawing.Size(242, 386)
        Me.ListMarker.TabIndex = 0
        Me.ListMarker.UseCompatibleStateImageBehavior = False
        '
        'SplitContainer
        '
        Me.SplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer.Name = "SplitContainer"
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.LblProgetto)
        Me.SplitContainer.Panel1.Controls.Add(Me.LblInitTheIA)
        Me.SplitContainer.Panel1.Controls.Add(Me.ProgLoad)
        Me.SplitContainer.Panel1.Controls.Add(Me.LblNumImg)
        Me.SplitContainer.Panel1.Controls.Add(Me.PanelImg)
        Me.SplitContainer.Panel1.Controls.Add(Me.buttonCancel)
        Me.SplitContainer.Panel1.Controls.Add(Me.BtnLoadProject)
        Me.SplitContainer.Panel1.Controls.Add(Me.LblDirImg)
        Me.SplitContainer.Panel1MinSize = 250
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.TbImg)
        Me.SplitContainer.Panel2.Controls.Add(Me.LblNomeFileImg)
        Me.SplitContainer.Panel2.Controls.Add(Me.LblCoord)
        Me.SplitContainer.Panel2.Controls.Add(Me.PicCad)
        Me.SplitContainer.Panel2MinSize = 250
        Me.SplitContainer.Size = New System.Drawing.Size(900, 700)
        Me.SplitContainer.SplitterDistance = 299
        Me.SplitContainer.TabIndex = 10
        '
        'LblProgetto
        '
        Me.LblProgetto.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.LblProgetto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblProgetto.ForeColor = System.Drawing.Color.Black
        Me.LblProgetto.Location = New System.Drawing.Point(3, 25)
        Me.LblProgetto.Name = "LblProgetto"
        Me.LblProgetto.Size = New System.Drawing.Size(290, 18)
        Me.LblProgetto.TabIndex = 16
        Me.LblProgetto.Text = ". . ."
        Me.LblProgetto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblInitTheIA
        '
        Me.LblInitTheIA.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblInitTheIA.ForeColor = System.Drawing.Color.White
        Me.LblInitTheIA.Location = New System.Drawing.Point(3, 3)
        Me.LblInitTheIA.Name = "LblInitTheIA"
        Me.LblInitTheIA.Size = New System.Drawing.Size(290, 18)
        Me.LblInitTheIA.TabIndex = 15
        Me.LblInitTheIA.Text = "TheIA versione ..."
        Me.LblInitTheIA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgLoad
        '
        Me.ProgLoad.Location = New System.Drawing.Point(3, 90)
        Me.ProgLoad.Name = "ProgLoad"
        Me.ProgLoad.Size = New System.Drawing.Size(290, 17)
        Me.ProgLoad.TabIndex = 8
        Me.ProgLoad.Visible = False
        '
        'LblNumImg
        '
        Me.LblNumImg.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblNumImg.ForeColor = System.Drawing.Color.White
        Me.LblNumImg.Location = New System.Drawing.Point(3, 676)
        Me.LblNumImg.Name = "LblNumImg"
        Me.LblNumImg.Size = New System.Drawing.Size(180, 18)
        Me.LblNumImg.TabIndex = 9
        Me.LblNumImg.Text = "0 Immagini"
        Me.LblNumImg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelImg
        '
        Me.PanelImg.AutoScroll = True
        Me.PanelImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelImg.Location = New System.Drawing.Point(3, 111)
        Me.PanelImg.Name = "PanelImg"
        Me.PanelImg.Size = New System.Drawing.Size(290, 561)
        Me.PanelImg.TabIndex = 7
        '
        'buttonCancel
        '
        Me.buttonCancel.Image = CType(resources.GetObject("buttonCancel.Image"), System.Drawing.Image)
        Me.buttonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonCancel.Location = New System.Drawing.Point(167, 48)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(126, 40)
        Me.buttonCancel.TabIndex = 6
        Me.buttonCancel.Text = "Interrompi"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'BtnLoadProject
        '
        Me.BtnLoadProject.Image = CType(resources.GetObject("BtnLoadProject.Image"), System.Drawing.Image)
        Me.BtnLoadProject.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnLoadProject.Location = New System.Drawing.Point(3, 48)
        Me.BtnLoadProject.Name = "BtnLoadProject"
        Me.BtnLoadProject.Size = New System.Drawing.Size(160, 40)
        Me.BtnLoadProject.TabIndex = 1
        Me.BtnLoadProject.Text = "Carica progetto"
        Me.BtnLoadProject.UseVisualStyleBackColor = True
        '
        'LblDirImg
        '
        Me.LblDirImg.BackColor = System.Drawing.SystemColors.Info
        Me.LblDirImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblDirImg.Location = New System.Drawing.Point(3, 90)
        Me.LblDirImg.Name = "LblDirImg"
        Me.LblDirImg.Size = New System.Drawing.Size(290, 15)
        Me.LblDirImg.TabIndex = 3
        Me.LblDirImg.Text = "..."
        '
        'TbImg
        '
        Me.TbImg.Dock = System.Windows.Forms.DockStyle.None
        Me.TbImg.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnSelNorm, Me.BtnPan, Me.ToolStripSeparator1, Me.BtnZoomPiu, Me.BtnZoomMeno, Me.BtnZoomLim, Me.ToolStripSeparator4, Me.BtnEditImg})
        Me.TbImg.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.TbImg.Location = New System.Drawing.Point(401, 672)
        Me.TbImg.Name = "TbImg"
        Me.TbImg.Size = New System.Drawing.Size(151, 23)
        Me.TbImg.TabIndex = 2
        Me.TbImg.Text = "ToolStrip1"
        '
        'BtnSelNorm
        '
        Me.BtnSelNorm.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnSelNorm.Image = CType(resources.GetObject("BtnSelNorm.Image"), System.Drawing.Image)
        Me.BtnSelNorm.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSelNorm.Name = "BtnSelNorm"
        Me.BtnSelNorm.Size = New System.Drawing.Size(23, 20)
        Me.BtnSelNorm.Text = "ToolStripButton1"
        Me.BtnSelNorm.ToolTipText = "Selezione normale"
        '
        'BtnPan
        '
        Me.BtnPan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnPan.Image = CType(resources.GetObject("BtnPan.Image"), System.Drawing.Image)
        Me.BtnPan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnPan.Name = "BtnPan"
        Me.BtnPan.Size = New System.Drawing.Size(23, 20)
        Me.BtnPan.Text = "ToolStripButton2"
        Me.BtnPan.ToolTipText = "Pan dinamico"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'BtnZoomPiu
        '
        Me.BtnZoomPiu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnZoomPiu.Image = CType(resources.GetObject("BtnZoomPiu.Image"), System.Drawing.Image)
        Me.BtnZoomPiu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomPiu.Name = "BtnZoomPiu"
        Me.BtnZoomPiu.Size = New System.Drawing.Size(23, 20)
        Me.BtnZoomPiu.Text = "ToolStripButton3"
        Me.BtnZoomPiu.ToolTipText = "Zoom +"
        '
        'BtnZoomMeno
        '
        Me.BtnZoomMeno.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnZoomMeno.Image = CType(resources.GetObject("BtnZoomMeno.Image"), System.Drawing.Image)
        Me.BtnZoomMeno.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomMeno.Name = "BtnZoomMeno"
        Me.BtnZoomMeno.Size = New System.Drawing.Size(23, 20)
        Me.BtnZoomMeno.Text = "ToolStripButton4"
        Me.BtnZoomMeno.ToolTipText = "Zoom -"
        '
        'BtnZoomLim
        '
        Me.BtnZoomLim.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnZoomLim.Image = CType(resources.GetObject("BtnZoomLim.Image"), System.Drawing.Image)
        Me.BtnZoomLim.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomLim.Name = "BtnZoomLim"
        Me.BtnZoomLim.Size = New System.Drawing.Size(23, 20)
        Me.BtnZoomLim.Text = "Zoom limiti"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 23)
        '
        'BtnEditImg
        '
        Me.BtnEditImg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnEditImg.Image = CType(resources.GetObject("BtnEditImg.Image"), System.Drawing.Image)
        Me.BtnEditImg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnEditImg.Name = "BtnEditImg"
        Me.BtnEditImg.Size = New System.Drawing.Size(23, 20)
        Me.BtnEditImg.Text = "Edita immagine con programma di grafica esterno"
        '
        'LblNomeFileImg
        '
        Me.LblNomeFileImg.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblNomeFileImg.ForeColor = System.Drawing.Color.White
        Me.LblNomeFileImg.Location = New System.Drawing.Point(3, 3)
        Me.LblNomeFileImg.Name = "LblNomeFileImg"
        Me.LblNomeFileImg.Size = New System.Drawing.Size(589, 18)
        Me.LblNomeFileImg.TabIndex = 1
        Me.LblNomeFileImg.Text = "..."
        Me.LblNomeFileImg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCoord
        '
        Me.LblCoord.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblCoord.ForeColor = System.Drawing.Color.White
        Me.LblCoord.Location = New System.Drawing.Point(3, 676)
        Me.LblCoord.Name = "LblCoord"
        Me.LblCoord.Size = New System.Drawing.Size(180, 18)
        Me.LblCoord.TabIndex = 0
        Me.LblCoord.Text = "... ; ..."
        Me.LblCoord.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PicCad
        '
        Me.PicCad.Location = New System.Drawing.Point(3, 24)
        Me.PicCad.Name = "PicCad"
        Me.PicCad.Size = New System.Drawing.Size(589, 647)
        Me.PicCad.TabIndex = 0
        Me.PicCad.TabStop = False
        '
        'TabGrid
        '
        Me.TabGrid.Controls.Add(Me.GridPunti)
        Me.TabGrid.Controls.Add(Me.TbCmdGrid)
        Me.TabGrid.Location = New System.Drawing.Point(4, 26)
        Me.TabGrid.Name = "TabGrid"
        Me.TabGrid.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGrid.Size = New System.Drawing.Size(1155, 702)
        Me.TabGrid.TabIndex = 1
        Me.TabGrid.Text = "Punti rilevati"
        Me.TabGrid.UseVisualStyleBackColor = True
        '
        'GridPunti
        '
        Me.GridPunti.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridPunti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPunti.Location = New System.Drawing.Point(3, 42)
        Me.GridPunti.Name = "GridPunti"
        Me.GridPunti.Size = New System.Drawing.Size(1149, 657)
        Me.GridPunti.TabIndex = 5
        '
        'TbCmdGrid
        '
        Me.TbCmdGrid.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TbCmdGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnCancPti, Me.ToolStripSeparator3, Me.BtnAnalisiIperdet, Me.BtnAnalisiImg, Me.ToolStripSeparator2, Me.BtnExpPunti, Me.BtnExpGrid})
        Me.TbCmdGrid.Location = New System.Drawing.Point(3, 3)
        Me.TbCmdGrid.Name = "TbCmdGrid"
        Me.TbCmdGrid.Size = New System.Drawing.Size(1149, 39)
        Me.TbCmdGrid.TabIndex = 4
        '
        'BtnCancPti
        '
        Me.BtnCancPti.Image = CType(resources.GetObject("BtnCancPti.Image"), System.Drawing.Image)
        Me.BtnCancPti.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnCancPti.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCancPti.Name = "BtnCancPti"
        Me.BtnCancPti.Size = New System.Drawing.Size(88, 36)
        Me.BtnCancPti.Text = "Cancella"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'BtnAnalisiIperdet
        '
        Me.BtnAnalisiIperdet.Image = CType(resources.GetObject("BtnAnalisiIperdet.Image"), System.Drawing.Image)
        Me.BtnAnalisiIperdet.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnAnalisiIperdet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAnalisiIperdet.Name = "BtnAnalisiIperdet"
        Me.BtnAnalisiIperdet.Size = New System.Drawing.Size(112, 36)
        Me.BtnAnalisiIperdet.Text = "Verifica scarti"
        '
        'BtnAnalisiImg
        '
        Me.BtnAnalisiImg.Image = CType(resources.GetObject("BtnAnalisiImg.Image"), System.Drawing.Image)
        Me.BtnAnalisiImg.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnAnalisiImg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAnalisiImg.Name = "BtnAnalisiImg"
        Me.BtnAnalisiImg.Size = New System.Drawing.Size(135, 36)
        Me.BtnAnalisiImg.Text = "Verifica immagini"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'BtnExpPunti
        '
        Me.BtnExpPunti.Image = CType(resources.GetObject("BtnExpPunti.Image"), System.Drawing.Image)
        Me.BtnExpPunti.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnExpPunti.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnExpPunti.Name = "BtnExpPunti"
        Me.BtnExpPunti.Size = New System.Drawing.Size(116, 36)
        Me.BtnExpPunti.Text = "Esporta su file"
        Me.BtnExpPunti.ToolTipText = "Zoom +"
        '
        'BtnExpGrid
        '
        Me.BtnExpGrid.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.BtnExpGrid.Image = CType(resources.GetObject("BtnExpGrid.Image"), System.Drawing.Image)
        Me.BtnExpGrid.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnExpGrid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnExpGrid.Name = "BtnExpGrid"
        Me.BtnExpGrid.Size = New System.Drawing.Size(142, 36)
        Me.BtnExpGrid.Text = "Aggiungi a libretto"
        '
        'TabMappa
        '
        Me.TabMappa.Controls.Add(Me.GMapControl)
        Me.TabMappa.Controls.Add(Me.TbCmdMappa)
        Me.TabMappa.Location = New System.Drawing.Point(4, 26)
        Me.TabMappa.Name = "TabMappa"
        Me.TabMappa.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMappa.Size = New System.Drawing.Size(1155, 702)
        Me.TabMappa.TabIndex = 2
        Me.TabMappa.Text = "Mappa"
        Me.TabMappa.UseVisualStyleBackColor = True
        '
        'GMapControl
        '
        Me.GMapControl.Bearing = 0!
        Me.GMapControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GMapControl.CanDragMap = True
        Me.GMapControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GMapControl.EmptyTileColor = System.Drawing.Color.Navy
        Me.GMapControl.GrayScaleMode = False
        Me.GMapControl.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShow
        Me.GMapControl.LevelsKeepInMemory = 5
        Me.GMapControl.Location = New System.Drawing.Point(3, 42)
        Me.GMapControl.MarkersEnabled = True
        Me.GMapControl.MaxZoom = 2
        Me.GMapControl.MinZoom = 2
        Me.GMapControl.MouseWheelZoomEnabled = True
        Me.GMapControl.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionAndCenter
        Me.GMapControl.Name = "GMapControl"
        Me.GMapControl.NegativeMode = False
        Me.GMapControl.PolygonsEnabled = True
        Me.GMapControl.RetryLoadTile = 0
        Me.GMapControl.RoutesEnabled = True
        Me.GMapControl.ScaleMode = GMap.NET.WindowsForms.ScaleModes.[Integer]
        Me.GMapControl.SelectedAreaFillColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GMapControl.ShowTileGridLines = False
        Me.GMapControl.Size = New System.Drawing.Size(1149, 657)
        Me.GMapControl.TabIndex = 4
        Me.GMapControl.Zoom = 0R
        '
        'TbCmdMappa
        '
        Me.TbCmdMappa.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TbCmdMappa.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnZoomP, Me.BtnZoomM, Me.ListMappe, Me.ToolStripSeparator5, Me.LblLL, Me.BtnExpMappa})
        Me.TbCmdMappa.Location = New System.Drawing.Point(3, 3)
        Me.TbCmdMappa.Name = "TbCmdMappa"
        Me.TbCmdMappa.Size = New System.Drawing.Size(1149, 39)
        Me.TbCmdMappa.TabIndex = 3
        Me.TbCmdMappa.Text = "ToolStrip1"
        '
        'BtnZoomP
        '
        Me.BtnZoomP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnZoomP.Image = CType(resources.GetObject("BtnZoomP.Image"), System.Drawing.Image)
        Me.BtnZoomP.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnZoomP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomP.Name = "BtnZoomP"
        Me.BtnZoomP.Size = New System.Drawing.Size(36, 36)
        Me.BtnZoomP.Text = "ToolStripButton1"
        Me.BtnZoomP.ToolTipText = "Zoom +"
        '
        'BtnZoomM
        '
        Me.BtnZoomM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnZoomM.Image = CType(resources.GetObject("BtnZoomM.Image"), System.Drawing.Image)
        Me.BtnZoomM.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnZoomM.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomM.Name = "BtnZoomM"
        Me.BtnZoomM.Size = New System.Drawing.Size(36, 36)
        Me.BtnZoomM.Text = "ToolStripButton1"
        Me.BtnZoomM.ToolTipText = "Zoom -"
        '
        'ListMappe
        '
        Me.ListMappe.Name = "ListMappe"
        Me.ListMappe.Size = New System.Drawing.Size(140, 39)
        Me.ListMappe.ToolTipText = "Lista delle mappe"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 39)
        '
        'LblLL
        '
        Me.LblLL.Name = "LblLL"
        Me.LblLL.Size = New System.Drawing.Size(82, 36)
        Me.LblLL.Text = "Lat: ... ; Lon: ..."
        '
        'BtnExpMappa
        '
        Me.BtnExpMappa.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.BtnExpMappa.Image = CType(resources.GetObject("BtnExpMappa.Image"), System.Drawing.Image)
        Me.BtnExpMappa.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnExpMappa.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnExpMappa.Name = "BtnExpMappa"
        Me.BtnExpMappa.Size = New System.Drawing.Size(142, 36)
        Me.BtnExpMappa.Text = "Aggiungi a libretto"
        '
        'LblTitLib
        '
        Me.LblTitLib.BackColor = System.Drawing.SystemColors.Info
        Me.LblTitLib.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblTitLib.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitLib.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTitLib.Location = New System.Drawing.Point(0, 0)
        Me.LblTitLib.Name = "LblTitLib"
        Me.LblTitLib.Size = New System.Drawing.Size(1162, 22)
        Me.LblTitLib.TabIndex = 1
        Me.LblTitLib.Text = "I punti rilevati saranno aggiunti al libretto delle misure :"
        Me.LblTitLib.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmTheIA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1162, 755)
        Me.Controls.Add(Me.LblTitLib)
        Me.Controls.Add(Me.MenuTabTheIA)
        Me.Name = "FrmTheIA"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rilievo da immagini"
        Me.MenuTabTheIA.ResumeLayout(False)
        Me.TabImmagini.ResumeLayout(False)
        Me.PanelPunti.ResumeLayout(False)
        Me.PanelPunti.PerformLayout()
        Me.TbGCP.ResumeLayout(False)
        Me.TbGCP.PerformLayout()
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        Me.SplitContainer.Panel2.PerformLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.TbImg.ResumeLayout(False)
        Me.TbImg.PerformLayout()
        CType(Me.PicCad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabGrid.ResumeLayout(False)
        Me.TabGrid.PerformLayout()
        CType(Me.GridPunti, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TbCmdGrid.ResumeLayout(False)
        Me.TbCmdGrid.PerformLayout()
        Me.TabMappa.ResumeLayout(False)
        Me.TabMappa.PerformLayout()
        Me.TbCmdMappa.ResumeLayout(False)
        Me.TbCmdMappa.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
