Partial Class frm_arch
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_arch))
        Me.GridPunti = New System.Windows.Forms.DataGridView()
        Me.LabelTit2 = New System.Windows.Forms.Label()
        Me.LabelTit1 = New System.Windows.Forms.Label()
        Me.ListTabelle = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnAggTable = New System.Windows.Forms.Button()
        Me.BtnCancArch = New System.Windows.Forms.Button()
        Me.TxtNomeArch = New System.Windows.Forms.TextBox()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.BtnEspSel = New System.Windows.Forms.Button()
        Me.BtnEspCoord = New System.Windows.Forms.Button()
        Me.TxtFindPto = New System.Windows.Forms.TextBox()
        Me.BtnFindPto = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.TabControl = New TheIA.MenuTabControl()
        Me.TabArch = New System.Windows.Forms.TabPage()
        Me.OpExpLatLonGrid = New System.Windows.Forms.CheckBox()
        Me.TbGestArch = New System.Windows.Forms.ToolStrip()
        Me.BtnAggRec = New System.Windows.Forms.ToolStripButton()
        Me.BtnCancRec = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnInOut = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ImportaTAFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportaTabellaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EsportaTabellaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnLatLong = New System.Windows.Forms.ToolStripDropDownButton()
        Me.MnuLatLongWEB = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuLatLongMappa = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuLatLongManca = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnPtiGoogleEarth = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnAssImmagine = New System.Windows.Forms.ToolStripButton()
        Me.BtnAssMonografia = New System.Windows.Forms.ToolStripButton()
        Me.BtnRenameArch = New System.Windows.Forms.Button()
        Me.TabMappa = New System.Windows.Forms.TabPage()
        Me.GMapControl = New GMap.NET.WindowsForms.GMapControl()
        Me.ListMappe = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OpExpLatLon = New System.Windows.Forms.CheckBox()
        Me.ListPuntiMappa = New System.Windows.Forms.CheckedListBox()
        Me.BtnEspMappa = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelTit3 = New System.Windows.Forms.Label()
        Me.TxtLocFind = New System.Windows.Forms.TextBox()
        Me.BtnFinLoc = New System.Windows.Forms.Button()
        Me.BtnReload = New System.Windows.Forms.Button()
        CType(Me.GridPunti, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl.SuspendLayout()
        Me.TabArch.SuspendLayout()
        Me.TbGestArch.SuspendLayout()
        Me.TabMappa.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridPunti
        '
        Me.GridPunti.AllowUserToOrderColumns = True
        Me.GridPunti.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridPunti.Location = New System.Drawing.Point(6, 126)
        Me.GridPunti.Name = "GridPunti"
        Me.GridPunti.RowHeadersWidth = 51
        Me.GridPunti.Size = New System.Drawing.Size(994, 445)
        Me.GridPunti.TabIndex = 0
        '
        'LabelTit2
        '
        Me.LabelTit2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LabelTit2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTit2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelTit2.Location = New System.Drawing.Point(3, 60)
        Me.LabelTit2.Name = "LabelTit2"
        Me.LabelTit2.Size = New System.Drawing.Size(1001, 19)
        Me.LabelTit2.TabIndex = 23
        Me.LabelTit2.Text = "Tabella dei punti in archivio"
        '
        'LabelTit1
        '
        Me.LabelTit1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LabelTit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTit1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelTit1.Location = New System.Drawing.Point(3, 3)
        Me.LabelTit1.Name = "LabelTit1"
        Me.LabelTit1.Size = New System.Drawing.Size(1001, 19)
        Me.LabelTit1.TabIndex = 26
        Me.LabelTit1.Text = "Lista degli archivi dei punti topografici"
        '
        'ListTabelle
        '
        Me.ListTabelle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListTabelle.FormattingEnabled = True
        Me.ListTabelle.Location = New System.Drawing.Point(111, 31)
        Me.ListTabelle.Name = "ListTabelle"
        Me.ListTabelle.Size = New System.Drawing.Size(223, 21)
        Me.ListTabelle.TabIndex = 27
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Seleziona archivio"
        '
        'BtnAggTable
        '
        Me.BtnAggTable.Image = CType(resources.GetObject("BtnAggTable.Image"), System.Drawing.Image)
        Me.BtnAggTable.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAggTable.Location = New System.Drawing.Point(340, 25)
        Me.BtnAggTable.Name = "BtnAggTable"
        Me.BtnAggTable.Size = New System.Drawing.Size(150, 30)
        Me.BtnAggTable.TabIndex = 29
        Me.BtnAggTable.Text = "Nuovo archivio"
        Me.BtnAggTable.UseVisualStyleBackColor = True
        '
        'BtnCancArch
        '
        Me.BtnCancArch.Image = CType(resources.GetObject("BtnCancArch.Image"), System.Drawing.Image)
        Me.BtnCancArch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancArch.Location = New System.Drawing.Point(830, 25)
        Me.BtnCancArch.Name = "BtnCancArch"
        Me.BtnCancArch.Size = New System.Drawing.Size(150, 30)
        Me.BtnCancArch.TabIndex = 30
        Me.BtnCancArch.Text = "Cancella archivio"
        Me.BtnCancArch.UseVisualStyleBackColor = True
        '
        'TxtNomeArch
        '
        Me.TxtNomeArch.Location = New System.Drawing.Point(496, 31)
        Me.TxtNomeArch.MaxLength = 20
        Me.TxtNomeArch.Name = "TxtNomeArch"
        Me.TxtNomeArch.Size = New System.Drawing.Size(172, 20)
        Me.TxtNomeArch.TabIndex = 31
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(879, 577)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(115, 40)
        Me.BtnClose.TabIndex = 34
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'BtnEspSel
        '
        Me.BtnEspSel.Image = CType(resources.GetObject("BtnEspSel.Image"), System.Drawing.Image)
        Me.BtnEspSel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEspSel.Location = New System.Drawing.Point(723, 577)
        Me.BtnEspSel.Name = "BtnEspSel"
        Me.BtnEspSel.Size = New System.Drawing.Size(150, 40)
        Me.BtnEspSel.TabIndex = 39
        Me.BtnEspSel.Text = "&Esporta selezionati"
        Me.BtnEspSel.UseVisualStyleBackColor = True
        Me.BtnEspSel.Visible = False
        '
        'BtnEspCoord
        '
        Me.BtnEspCoord.Image = CType(resources.GetObject("BtnEspCoord.Image"), System.Drawing.Image)
        Me.BtnEspCoord.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEspCoord.Location = New System.Drawing.Point(723, 577)
        Me.BtnEspCoord.Name = "BtnEspCoord"
        Me.BtnEspCoord.Size = New System.Drawing.Size(150, 40)
        Me.BtnEspCoord.TabIndex = 40
        Me.BtnEspCoord.Text = "&Immetti coordinate"
        Me.BtnEspCoord.UseVisualStyleBackColor = True
        Me.BtnEspCoord.Visible = False
        '
        'TxtFindPto
        '
        Me.TxtFindPto.Location = New System.Drawing.Point(15, 587)
        Me.TxtFindPto.MaxLength = 20
        Me.TxtFindPto.Name = "TxtFindPto"
        Me.TxtFindPto.Size = New System.Drawing.Size(130, 20)
        Me.TxtFindPto.TabIndex = 41
        '
        'BtnFindPto
        '
        Me.BtnFindPto.Image = CType(resources.GetObject("BtnFindPto.Image"), System.Drawing.Image)
        Me.BtnFindPto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFindPto.Location = New System.Drawing.Point(151, 583)
        Me.BtnFindPto.Name = "BtnFindPto"
        Me.BtnFindPto.Size = New System.Drawing.Size(120, 28)
        Me.BtnFindPto.TabIndex = 42
        Me.BtnFindPto.Text = "Trova punto"
        Me.BtnFindPto.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Info
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.Red
        Me.lblInfo.Location = New System.Drawing.Point(281, 587)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(252, 20)
        Me.lblInfo.TabIndex = 45
        Me.lblInfo.Text = "Attendere il caricamento dei dati ..."
        Me.lblInfo.Visible = False
        '
        'TabControl
        '
        Me.TabControl.BorderColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TabControl.Controls.Add(Me.TabArch)
        Me.TabControl.Controls.Add(Me.TabMappa)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl.HoverBorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(21, Byte), Integer))
        Me.TabControl.ItemSize = New System.Drawing.Size(150, 25)
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedFontColor = System.Drawing.Color.White
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.SelectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.TabControl.Size = New System.Drawing.Size(1016, 658)
        Me.TabControl.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.TabControl.TabIndex = 46
        Me.TabControl.UnselectedFontColor = System.Drawing.Color.White
        Me.TabControl.UnselectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        '
        'TabArch
        '
        Me.TabArch.Controls.Add(Me.OpExpLatLonGrid)
        Me.TabArch.Controls.Add(Me.TbGestArch)
        Me.TabArch.Controls.Add(Me.BtnRenameArch)
        Me.TabArch.Controls.Add(Me.LabelTit1)
        Me.TabArch.Controls.Add(Me.lblInfo)
        Me.TabArch.Controls.Add(Me.LabelTit2)
        Me.TabArch.Controls.Add(Me.ListTabelle)
        Me.TabArch.Controls.Add(Me.BtnFindPto)
        Me.TabArch.Controls.Add(Me.Label3)
        Me.TabArch.Controls.Add(Me.TxtFindPto)
        Me.TabArch.Controls.Add(Me.BtnAggTable)
        Me.TabArch.Controls.Add(Me.BtnCancArch)
        Me.TabArch.Controls.Add(Me.TxtNomeArch)
        Me.TabArch.Controls.Add(Me.BtnClose)
        Me.TabArch.Controls.Add(Me.GridPunti)
        Me.TabArch.Controls.Add(Me.BtnEspCoord)
        Me.TabArch.Controls.Add(Me.BtnEspSel)
        Me.TabArch.Location = New System.Drawing.Point(4, 29)
        Me.TabArch.Name = "TabArch"
        Me.TabArch.Padding = New System.Windows.Forms.Padding(3)
        Me.TabArch.Size = New System.Drawing.Size(1008, 625)
        Me.TabArch.TabIndex = 0
        Me.TabArch.Text = "Archivio"
        Me.TabArch.UseVisualStyleBackColor = True
        '
        'OpExpLatLonGrid
        '
        Me.OpExpLatLonGrid.BackColor = System.Drawing.Color.Transparent
        Me.OpExpLatLonGrid.Location = New System.Drawing.Point(887, 87)
        Me.OpExpLatLonGrid.Name = "OpExpLatLonGrid"
        Me.OpExpLatLonGrid.Size = New System.Drawing.Size(117, 30)
        Me.OpExpLatLonGrid.TabIndex = 131
        Me.OpExpLatLonGrid.Text = "Inserisci Lat Long su libretto attivo"
        Me.OpExpLatLonGrid.UseVisualStyleBackColor = False
        '
        'TbGestArch
        '
        Me.TbGestArch.Dock = System.Windows.Forms.DockStyle.None
        Me.TbGestArch.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TbGestArch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnAggRec, Me.BtnCancRec, Me.ToolStripSeparator1, Me.BtnInOut, Me.ToolStripSeparator2, Me.BtnLatLong, Me.ToolStripSeparator3, Me.BtnPtiGoogleEarth, Me.ToolStripSeparator4, Me.BtnAssImmagine, Me.BtnAssMonografia})
        Me.TbGestArch.Location = New System.Drawing.Point(10, 88)
        Me.TbGestArch.Name = "TbGestArch"
        Me.TbGestArch.Size = New System.Drawing.Size(867, 25)
        Me.TbGestArch.TabIndex = 48
        Me.TbGestArch.Text = "ToolStrip1"
        '
        'BtnAggRec
        '
        Me.BtnAggRec.Image = CType(resources.GetObject("BtnAggRec.Image"), System.Drawing.Image)
        Me.BtnAggRec.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAggRec.Name = "BtnAggRec"
        Me.BtnAggRec.Size = New System.Drawing.Size(98, 22)
        Me.BtnAggRec.Text = "Nuovo Punto"
        Me.BtnAggRec.ToolTipText = "Inserisce un nuovo punto in archivio"
        '
        'BtnCancRec
        '
        Me.BtnCancRec.Image = CType(resources.GetObject("BtnCancRec.Image"), System.Drawing.Image)
        Me.BtnCancRec.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCancRec.Name = "BtnCancRec"
        Me.BtnCancRec.Size = New System.Drawing.Size(107, 22)
        Me.BtnCancRec.Text = "Cancella punto"
        Me.BtnCancRec.ToolTipText = "Cancella punto dall'archivio"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'BtnInOut
        '
        Me.BtnInOut.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportaTAFToolStripMenuItem, Me.ImportaTabellaToolStripMenuItem, Me.ToolStripMenuItem1, Me.EsportaTabellaToolStripMenuItem})
        Me.BtnInOut.Image = CType(resources.GetObject("BtnInOut.Image"), System.Drawing.Image)
        Me.BtnInOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnInOut.Name = "BtnInOut"
        Me.BtnInOut.Size = New System.Drawing.Size(77, 22)
        Me.BtnInOut.Text = "In / Out"
        Me.BtnInOut.ToolTipText = "Importa ed esporta tabelle"
        '
        'ImportaTAFToolStripMenuItem
        '
        Me.ImportaTAFToolStripMenuItem.Image = CType(resources.GetObject("ImportaTAFToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ImportaTAFToolStripMenuItem.Name = "ImportaTAFToolStripMenuItem"
        Me.ImportaTAFToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.ImportaTAFToolStripMenuItem.Text = "Importa TAF"
        '
        'ImportaTabellaToolStripMenuItem
        '
        Me.ImportaTabellaToolStripMenuItem.Image = CType(resources.GetObject("ImportaTabellaToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ImportaTabellaToolStripMenuItem.Name = "ImportaTabellaToolStripMenuItem"
        Me.ImportaTabellaToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.ImportaTabellaToolStripMenuItem.Text = "Importa tabella"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(151, 6)
        '
        'EsportaTabellaToolStripMenuItem
        '
        Me.EsportaTabellaToolStripMenuItem.Image = CType(resources.GetObject("EsportaTabellaToolStripMenuItem.Image"), System.Drawing.Image)
        Me.EsportaTabellaToolStripMenuItem.Name = "EsportaTabellaToolStripMenuItem"
        Me.EsportaTabellaToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.EsportaTabellaToolStripMenuItem.Text = "Esporta tabella"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'BtnLatLong
        '
        Me.BtnLatLong.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuLatLongWEB, Me.MnuLatLongMappa, Me.MnuLatLongManca})
        Me.BtnLatLong.Image = CType(resources.GetObject("BtnLatLong.Image"), System.Drawing.Image)
        Me.BtnLatLong.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnLatLong.Name = "BtnLatLong"
        Me.BtnLatLong.Size = New System.Drawing.Size(161, 22)
        Me.BtnLatLong.Text = "Coordinate geografiche"
        Me.BtnLatLong.ToolTipText = "Gestione coordinate geografiche"
        '
        'MnuLatLongWEB
        '
        Me.MnuLatLongWEB.Name = "MnuLatLongWEB"
        Me.MnuLatLongWEB.Size = New System.Drawing.Size(275, 22)
        Me.MnuLatLongWEB.Text = "Importa TAF in Latitudine Longitudine"
        '
        'MnuLatLongMappa
        '
        Me.MnuLatLongMappa.Name = "MnuLatLongMappa"
        Me.MnuLatLongMappa.Size = New System.Drawing.Size(275, 22)
        Me.MnuLatLongMappa.Text = "Ricava Lat. Long. da mappa"
        '
        'MnuLatLongManca
        '
        Me.MnuLatLongManca.Name = "MnuLatLongManca"
        Me.MnuLatLongManca.Size = New System.Drawing.Size(275, 22)
        Me.MnuLatLongManca.Text = "Calcola Lat. Long. dei punti mancanti"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'BtnPtiGoogleEarth
        '
        Me.BtnPtiGoogleEarth.Image = CType(resources.GetObject("BtnPtiGoogleEarth.Image"), System.Drawing.Image)
        Me.BtnPtiGoogleEarth.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnPtiGoogleEarth.Name = "BtnPtiGoogleEarth"
        Me.BtnPtiGoogleEarth.Size = New System.Drawing.Size(141, 22)
        Me.BtnPtiGoogleEarth.Text = "Punti su Google Earth"
        Me.BtnPtiGoogleEarth.ToolTipText = "Visualizza i punti su Google Earth"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'BtnAssImmagine
        '
        Me.BtnAssImmagine.Image = CType(resources.GetObject("BtnAssImmagine.Image"), System.Drawing.Image)
        Me.BtnAssImmagine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAssImmagine.Name = "BtnAssImmagine"
        Me.BtnAssImmagine.Size = New System.Drawing.Size(124, 22)
        Me.BtnAssImmagine.Text = "Associa immagine"
        Me.BtnAssImmagine.ToolTipText = "Associa immagine al punto selezionato"
        '
        'BtnAssMonografia
        '
        Me.BtnAssMonografia.Image = CType(resources.GetObject("BtnAssMonografia.Image"), System.Drawing.Image)
        Me.BtnAssMonografia.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAssMonografia.Name = "BtnAssMonografia"
        Me.BtnAssMonografia.Size = New System.Drawing.Size(132, 22)
        Me.BtnAssMonografia.Text = "Associa monografia"
        Me.BtnAssMonografia.ToolTipText = "Associa monografia al punto selezionato"
        '
        'BtnRenameArch
        '
        Me.BtnRenameArch.Image = CType(resources.GetObject("BtnRenameArch.Image"), System.Drawing.Image)
        Me.BtnRenameArch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRenameArch.Location = New System.Drawing.Point(674, 25)
        Me.BtnRenameArch.Name = "BtnRenameArch"
        Me.BtnRenameArch.Size = New System.Drawing.Size(150, 30)
        Me.BtnRenameArch.TabIndex = 46
        Me.BtnRenameArch.Text = "Rinomina archivio"
        Me.BtnRenameArch.UseVisualStyleBackColor = True
        '
        'TabMappa
        '
        Me.TabMappa.Controls.Add(Me.GMapControl)
        Me.TabMappa.Controls.Add(Me.ListMappe)
        Me.TabMappa.Controls.Add(Me.Label2)
        Me.TabMappa.Controls.Add(Me.OpExpLatLon)
        Me.TabMappa.Controls.Add(Me.ListPuntiMappa)
        Me.TabMappa.Controls.Add(Me.BtnEspMappa)
        Me.TabMappa.Controls.Add(Me.Label1)
        Me.TabMappa.Controls.Add(Me.LabelTit3)
        Me.TabMappa.Controls.Add(Me.TxtLocFind)
        Me.TabMappa.Controls.Add(Me.BtnFinLoc)
        Me.TabMappa.Controls.Add(Me.BtnReload)
        Me.TabMappa.Location = New System.Drawing.Point(4, 29)
        Me.TabMappa.Name = "TabMappa"
        Me.TabMappa.Padding = New System.Windows.Forms.Padding(3)
        Me.TabMappa.Size = New System.Drawing.Size(1008, 625)
        Me.TabMappa.TabIndex = 1
        Me.TabMappa.Text = "Mappa"
        Me.TabMappa.UseVisualStyleBackColor = True
        '
        'GMapControl
        '
        Me.GMapControl.Bearing = 0!
        Me.GMapControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GMapControl.CanDragMap = True
        Me.GMapControl.EmptyTileColor = System.Drawing.Color.Navy
        Me.GMapControl.GrayScaleMode = False
        Me.GMapControl.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShow
        Me.GMapControl.LevelsKeepInMemory = 5
        Me.GMapControl.Location = New System.Drawing.Point(186, 57)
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
        Me.GMapControl.Size = New System.Drawing.Size(819, 568)
        Me.GMapControl.TabIndex = 133
        Me.GMapControl.Zoom = 0R
        '
        'ListMappe
        '
        Me.ListMappe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListMappe.FormattingEnabled = True
        Me.ListMappe.Location = New System.Drawing.Point(636, 9)
        Me.ListMappe.Name = "ListMappe"
        Me.ListMappe.Size = New System.Drawing.Size(120, 21)
        Me.ListMappe.TabIndex = 132
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(590, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 131
        Me.Label2.Text = "Mappa :"
        '
        'OpExpLatLon
        '
        Me.OpExpLatLon.AutoSize = True
        Me.OpExpLatLon.Location = New System.Drawing.Point(9, 553)
        Me.OpExpLatLon.Name = "OpExpLatLon"
        Me.OpExpLatLon.Size = New System.Drawing.Size(157, 17)
        Me.OpExpLatLon.TabIndex = 130
        Me.OpExpLatLon.Text = "Inserisci Lat Long su libretto"
        Me.OpExpLatLon.UseVisualStyleBackColor = True
        '
        'ListPuntiMappa
        '
        Me.ListPuntiMappa.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListPuntiMappa.FormattingEnabled = True
        Me.ListPuntiMappa.Location = New System.Drawing.Point(6, 57)
        Me.ListPuntiMappa.Name = "ListPuntiMappa"
        Me.ListPuntiMappa.Size = New System.Drawing.Size(175, 484)
        Me.ListPuntiMappa.TabIndex = 129
        '
        'BtnEspMappa
        '
        Me.BtnEspMappa.Image = CType(resources.GetObject("BtnEspMappa.Image"), System.Drawing.Image)
        Me.BtnEspMappa.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEspMappa.Location = New System.Drawing.Point(6, 580)
        Me.BtnEspMappa.Name = "BtnEspMappa"
        Me.BtnEspMappa.Size = New System.Drawing.Size(175, 40)
        Me.BtnEspMappa.TabIndex = 128
        Me.BtnEspMappa.Text = "&Esporta selezionati"
        Me.BtnEspMappa.UseVisualStyleBackColor = True
        Me.BtnEspMappa.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(6, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(175, 19)
        Me.Label1.TabIndex = 127
        Me.Label1.Text = "Lista punti visualizzati"
        '
        'LabelTit3
        '
        Me.LabelTit3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LabelTit3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTit3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelTit3.Location = New System.Drawing.Point(188, 35)
        Me.LabelTit3.Name = "LabelTit3"
        Me.LabelTit3.Size = New System.Drawing.Size(816, 19)
        Me.LabelTit3.TabIndex = 122
        Me.LabelTit3.Text = "Punti inseriti nell archivio ..."
        '
        'TxtLocFind
        '
        Me.TxtLocFind.Location = New System.Drawing.Point(255, 9)
        Me.TxtLocFind.Name = "TxtLocFind"
        Me.TxtLocFind.Size = New System.Drawing.Size(250, 20)
        Me.TxtLocFind.TabIndex = 120
        Me.TxtLocFind.Text = "Inserire località"
        '
        'BtnFinLoc
        '
        Me.BtnFinLoc.Image = CType(resources.GetObject("BtnFinLoc.Image"), System.Drawing.Image)
        Me.BtnFinLoc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFinLoc.Location = New System.Drawing.Point(131, 6)
        Me.BtnFinLoc.Name = "BtnFinLoc"
        Me.BtnFinLoc.Size = New System.Drawing.Size(120, 26)
        Me.BtnFinLoc.TabIndex = 119
        Me.BtnFinLoc.Text = "Cerca località"
        Me.BtnFinLoc.UseVisualStyleBackColor = True
        '
        'BtnReload
        '
        Me.BtnReload.Image = CType(resources.GetObject("BtnReload.Image"), System.Drawing.Image)
        Me.BtnReload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReload.Location = New System.Drawing.Point(8, 6)
        Me.BtnReload.Name = "BtnReload"
        Me.BtnReload.Size = New System.Drawing.Size(120, 26)
        Me.BtnReload.TabIndex = 118
        Me.BtnReload.Text = "Ricarica"
        Me.BtnReload.UseVisualStyleBackColor = True
        '
        'frm_arch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1016, 658)
        Me.Controls.Add(Me.TabControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frm_arch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archivio punti topografici"
        CType(Me.GridPunti, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl.ResumeLayout(False)
        Me.TabArch.ResumeLayout(False)
        Me.TabArch.PerformLayout()
        Me.TbGestArch.ResumeLayout(False)
        Me.TbGestArch.PerformLayout()
        Me.TabMappa.ResumeLayout(False)
        Me.TabMappa.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
