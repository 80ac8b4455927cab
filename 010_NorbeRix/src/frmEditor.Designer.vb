Partial Class frmEditor
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditor))
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer
        Me._textControl = New TXTextControl.TextControl
        Me.ButtonBar1 = New TXTextControl.ButtonBar
        Me.RulerBar2 = New TXTextControl.RulerBar
        Me.StatusBar1 = New TXTextControl.StatusBar
        Me.RulerBar1 = New TXTextControl.RulerBar
        Me.TbConfini = New System.Windows.Forms.ToolStrip
        Me.TbPregeo = New System.Windows.Forms.ToolStrip
        Me.TbIndice = New System.Windows.Forms.ToolStrip
        Me._menuStrip = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFile_New = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFile_Open = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFile_Save = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFile_SaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem6 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFile_PageSetup = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFile_PrintPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFile_Print = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCrea_PDF = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFile_Exit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit_Undo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit_Redo = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuEdit_Cut = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit_Copy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem9 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuEdit_Delete = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit_SelectAll = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem13 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuEdit_Find = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEdit_Replace = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_PageLayout = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Draft = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem8 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuView_Toolbar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_ButtonBar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_StatusBar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_HorizontalRuler = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_VerticalRuler = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem19 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuView_Zoom = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_25 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_50 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_75 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_100 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_150 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_200 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView_Zoom_300 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert_File = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuInsert_Image = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert_imgAsChar = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem17 = New System.Windows.Forms.ToolStripSeparator
        Me.pageBreakToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert_txtWrpBrk = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuInsert_intestazione = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInsert_piepagina = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuInsert_casellatesto = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_Character = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_Paragraph = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_Tabs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_Attributes = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_IncreaseLevel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_DecreaseLevel = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem28 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFormat_BulletsAndNumbering_ArabicNumbers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_CapitalLetters = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_Letters = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_RomanNumbers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_SmallRomanNumbers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_BulletsAndNumbering_Bullets = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_Styles = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_Image = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_TopBottom = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFormat_TextColor = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_TextbackgroundColor = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFormat_DocumentBackgroundColor = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Insert = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Insert_Table = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem21 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuTable_Insert_ColumnToTheLeft = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Insert_ColumnToTheRight = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem24 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuTable_Insert_RowAbove = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Insert_RowBelow = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Table = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Column = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Rows = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Cells = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Cells_shiftLeft = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Cells_entireRow = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Delete_Cells_entireColumn = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Select = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Select_Table = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Select_Row = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Select_Column = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Select_Cell = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Merge_Cells = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Split_Cells = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Split = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Split_Above = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_Split_Below = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTable_GridLines = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuTable_Properties = New System.Windows.Forms.ToolStripMenuItem
        Me._toolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.btnUscita = New System.Windows.Forms.ToolStripButton
        Me.toolStripNewFile = New System.Windows.Forms.ToolStripButton
        Me.toolStripOpenFile = New System.Windows.Forms.ToolStripButton
        Me.toolStripSave = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripPrint = New System.Windows.Forms.ToolStripButton
        Me.toolStripPrintPreview = New System.Windows.Forms.ToolStripButton
        Me.toolStripCreaPDF = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripCut = New System.Windows.Forms.ToolStripButton
        Me.toolStripCopy = New System.Windows.Forms.ToolStripButton
        Me.toolStripPaste = New System.Windows.Forms.ToolStripButton
        Me.toolStripDelete = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripUndo = New System.Windows.Forms.ToolStripButton
        Me.toolStripRedo = New System.Windows.Forms.ToolStripButton
        Me.toolStripFind = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.btnTabella = New System.Windows.Forms.ToolStripButton
        Me.ToolStripFont = New System.Windows.Forms.ToolStrip
        Me.BtnInsFile = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.BtnInsImg = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.BtnIntest = New System.Windows.Forms.ToolStripButton
        Me.BtnPiePg = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.BtnCasTxt = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.BtnFontFormat = New System.Windows.Forms.ToolStripButton
        Me.BtnFontColor = New System.Windows.Forms.ToolStripButton
        Me.BtnFontSfondo = New System.Windows.Forms.ToolStripButton
        Me._contextMenu_Text = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._mnuItem_contextMenu_Text_Cut = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Text_Copy = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Text_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenu_Text_Character = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenu_Text_Paragraph = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenu_Text_BulletsAndNumbering = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ContextMenu_Text_InsertTable = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Text_MergeCells = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Text_SplitCells = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Text_TableProperties = New System.Windows.Forms.ToolStripMenuItem
        Me._contextMenu_TextFrames = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._mnuItem_contextMenu_TextFrames_Cut = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_TextFrames_Copy = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_TextFrames_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me._contextMenu_Images = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._mnuItem_contextMenu_Images_Cut = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_Copy = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me._mnuItem_contextMenu_Images_bringToFront = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_bringToFront_bringToFront = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_bringToFront_bringForward = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_sendToBack = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_sendToBack_sendToBack = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_sendToBack_sendBackward = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_sendToBack_sendBehindText = New System.Windows.Forms.ToolStripMenuItem
        Me._toolStripSep_contextMenu_images_belowZOrder = New System.Windows.Forms.ToolStripSeparator
        Me._mnuItem_contextMenu_Images_textWrapping = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_textWrapping_inLineWithText = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_textWrapping_topAndBottom = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_textWrapping_square = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_textWrapping_behindText = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuItem_contextMenu_Images_textWrapping_inFrontOfText = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ContextMenu_Images_FormatImage = New System.Windows.Forms.ToolStripMenuItem
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.PanelPregeo = New System.Windows.Forms.Panel
        Me.BtnElimRel = New System.Windows.Forms.Button
        Me.BtnInsertBlocco = New System.Windows.Forms.Button
        Me.BtnElimBlocco = New System.Windows.Forms.Button
        Me.BtnModifBlocco = New System.Windows.Forms.Button
        Me.BtnAggBlocco = New System.Windows.Forms.Button
        Me.TxtBlocco = New System.Windows.Forms.TextBox
        Me.BtnConfRel = New System.Windows.Forms.Button
        Me.LblTit1 = New System.Windows.Forms.Label
        Me.ListBlocchi = New System.Windows.Forms.ComboBox
        Me.PanelConfini = New System.Windows.Forms.Panel
        Me.LblInfoCampo = New System.Windows.Forms.Label
        Me.BtnAnnulla = New System.Windows.Forms.Button
        Me.BtnConfRelConfini = New System.Windows.Forms.Button
        Me.BtnInsertCampo = New System.Windows.Forms.Button
        Me.ListaCampiRel = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelIndice = New System.Windows.Forms.Panel
        Me.TreeIndice = New System.Windows.Forms.TreeView
        Me.ImgListIndice = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.RightToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me._menuStrip.SuspendLayout()
        Me._toolStrip.SuspendLayout()
        Me.ToolStripFont.SuspendLayout()
        Me._contextMenu_Text.SuspendLayout()
        Me._contextMenu_TextFrames.SuspendLayout()
        Me._contextMenu_Images.SuspendLayout()
        Me.PanelPregeo.SuspendLayout()
        Me.PanelConfini.SuspendLayout()
        Me.PanelIndice.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        Me.ToolStripContainer1.BottomToolStripPanelVisible = False
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me._textControl)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.RulerBar1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.RulerBar2)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.ButtonBar1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.StatusBar1)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(938, 563)
        Me.ToolStripContainer1.LeftToolStripPanelVisible = False
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        '
        'ToolStripContainer1.RightToolStripPanel
        '
        Me.ToolStripContainer1.RightToolStripPanel.Controls.Add(Me.TbConfini)
        Me.ToolStripContainer1.RightToolStripPanel.Controls.Add(Me.TbPregeo)
        Me.ToolStripContainer1.RightToolStripPanel.Controls.Add(Me.TbIndice)
        Me.ToolStripContainer1.Size = New System.Drawing.Size(964, 612)
        Me.ToolStripContainer1.TabIndex = 0
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'ToolStripContainer1.TopToolStripPanel
        '
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me._menuStrip)
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me._toolStrip)
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.ToolStripFont)
        '
        '_textControl
        '
        Me._textControl.ButtonBar = Me.ButtonBar1
        Me._textControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me._textControl.Font = New System.Drawing.Font("Arial", 10.0!)
        Me._textControl.FormattingPrinter = "Standard"
        Me._textControl.Location = New System.Drawing.Point(25, 54)
        Me._textControl.Name = "_textControl"
        Me._textControl.ContextMenuStrip = Me._contextMenu_Text
        Me._textControl.RulerBar = Me.RulerBar2
        Me._textControl.Size = New System.Drawing.Size(913, 487)
        Me._textControl.StatusBar = Me.StatusBar1
        Me._textControl.TabIndex = 0
        Me._textControl.UserNames = Nothing
        Me._textControl.VerticalRulerBar = Me.RulerBar1
        '
        'ButtonBar1
        '
        Me.ButtonBar1.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonBar1.Location = New System.Drawing.Point(0, 0)
        Me.ButtonBar1.Name = "ButtonBar1"
        Me.ButtonBar1.Size = New System.Drawing.Size(938, 29)
        Me.ButtonBar1.TabIndex = 1
        Me.ButtonBar1.Text = "ButtonBar1"
        '
        'RulerBar2
        '
        Me.RulerBar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.RulerBar2.Location = New System.Drawing.Point(0, 29)
        Me.RulerBar2.Name = "RulerBar2"
        Me.RulerBar2.Size = New System.Drawing.Size(938, 25)
        Me.RulerBar2.TabIndex = 4
        Me.RulerBar2.Text = "RulerBar2"
        '
        'StatusBar1
        '
        Me.StatusBar1.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBar1.BorderStyle = CType(1028, TXTextControl.StatusBarBorderStyle)
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBar1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.StatusBar1.Location = New System.Drawing.Point(0, 541)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(938, 22)
        Me.StatusBar1.TabIndex = 2
        '
        'RulerBar1
        '
        Me.RulerBar1.Alignment = CType(131072, TXTextControl.RulerBarAlignment)
        Me.RulerBar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.RulerBar1.Location = New System.Drawing.Point(0, 54)
        Me.RulerBar1.Name = "RulerBar1"
        Me.RulerBar1.Size = New System.Drawing.Size(25, 487)
        Me.RulerBar1.TabIndex = 3
        Me.RulerBar1.Text = "RulerBar1"
        '
        'TbConfini
        '
        Me.TbConfini.Dock = System.Windows.Forms.DockStyle.None
        Me.TbConfini.Location = New System.Drawing.Point(0, 15)
        Me.TbConfini.Name = "TbConfini"
        Me.TbConfini.Size = New System.Drawing.Size(26, 111)
        Me.TbConfini.TabIndex = 1
        '
        'TbPregeo
        '
        Me.TbPregeo.Dock = System.Windows.Forms.DockStyle.None
        Me.TbPregeo.Location = New System.Drawing.Point(0, 149)
        Me.TbPregeo.Name = "TbPregeo"
        Me.TbPregeo.Size = New System.Drawing.Size(26, 111)
        Me.TbPregeo.TabIndex = 0
        '
        'TbIndice
        '
        Me.TbIndice.Dock = System.Windows.Forms.DockStyle.None
        Me.TbIndice.Location = New System.Drawing.Point(0, 289)
        Me.TbIndice.Name = "TbIndice"
        Me.TbIndice.Size = New System.Drawing.Size(26, 111)
        Me.TbIndice.TabIndex = 2
        '
        '_menuStrip
        '
        Me._menuStrip.Dock = System.Windows.Forms.DockStyle.None
        Me._menuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuInsert, Me.mnuFormat, Me.mnuTable})
        Me._menuStrip.Location = New System.Drawing.Point(0, 0)
        Me._menuStrip.Name = "_menuStrip"
        Me._menuStrip.Size = New System.Drawing.Size(964, 24)
        Me._menuStrip.TabIndex = 2
        Me._menuStrip.Text = "menuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile_New, Me.mnuFile_Open, Me.toolStripMenuItem1, Me.mnuFile_Save, Me.mnuFile_SaveAs, Me.menuItem6, Me.mnuFile_PageSetup, Me.mnuFile_PrintPreview, Me.mnuFile_Print, Me.mnuCrea_PDF, Me.toolStripSeparator6, Me.mnuFile_Exit})
        Me.mnuFile.MergeIndex = 0
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFile_New
        '
        Me.mnuFile_New.Image = CType(resources.GetObject("mnuFile_New.Image"), System.Drawing.Image)
        Me.mnuFile_New.Name = "mnuFile_New"
        Me.mnuFile_New.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuFile_New.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_New.Text = "&Nuovo"
        '
        'mnuFile_Open
        '
        Me.mnuFile_Open.Image = CType(resources.GetObject("mnuFile_Open.Image"), System.Drawing.Image)
        Me.mnuFile_Open.Name = "mnuFile_Open"
        Me.mnuFile_Open.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuFile_Open.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_Open.Text = "&Apri..."
        '
        'toolStripMenuItem1
        '
        Me.toolStripMenuItem1.Name = "toolStripMenuItem1"
        Me.toolStripMenuItem1.Size = New System.Drawing.Size(169, 6)
        '
        'mnuFile_Save
        '
        Me.mnuFile_Save.Image = CType(resources.GetObject("mnuFile_Save.Image"), System.Drawing.Image)
        Me.mnuFile_Save.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuFile_Save.MergeIndex = 1
        Me.mnuFile_Save.Name = "mnuFile_Save"
        Me.mnuFile_Save.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuFile_Save.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_Save.Text = "&Salva"
        '
        'mnuFile_SaveAs
        '
        Me.mnuFile_SaveAs.MergeIndex = 2
        Me.mnuFile_SaveAs.Name = "mnuFile_SaveAs"
        Me.mnuFile_SaveAs.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_SaveAs.Text = "Salva con &nome"
        '
        'menuItem6
        '
        Me.menuItem6.MergeIndex = 4
        Me.menuItem6.Name = "menuItem6"
        Me.menuItem6.Size = New System.Drawing.Size(169, 6)
        '
        'mnuFile_PageSetup
        '
        Me.mnuFile_PageSetup.Image = CType(resources.GetObject("mnuFile_PageSetup.Image"), System.Drawing.Image)
        Me.mnuFile_PageSetup.MergeIndex = 5
        Me.mnuFile_PageSetup.Name = "mnuFile_PageSetup"
        Me.mnuFile_PageSetup.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_PageSetup.Text = "&Imposta pagina"
        '
        'mnuFile_PrintPreview
        '
        Me.mnuFile_PrintPreview.Image = CType(resources.GetObject("mnuFile_PrintPreview.Image"), System.Drawing.Image)
        Me.mnuFile_PrintPreview.MergeIndex = 6
        Me.mnuFile_PrintPreview.Name = "mnuFile_PrintPreview"
        Me.mnuFile_PrintPreview.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_PrintPreview.Text = "A&nteprima stampa"
        '
        'mnuFile_Print
        '
        Me.mnuFile_Print.Image = CType(resources.GetObject("mnuFile_Print.Image"), System.Drawing.Image)
        Me.mnuFile_Print.MergeIndex = 7
        Me.mnuFile_Print.Name = "mnuFile_Print"
        Me.mnuFile_Print.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnuFile_Print.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_Print.Text = "S&tampa"
        '
        'mnuCrea_PDF
        '
        Me.mnuCrea_PDF.Image = CType(resources.GetObject("mnuCrea_PDF.Image"), System.Drawing.Image)
        Me.mnuCrea_PDF.Name = "mnuCrea_PDF"
        Me.mnuCrea_PDF.Size = New System.Drawing.Size(172, 22)
        Me.mnuCrea_PDF.Text = "Crea file PDF"
        '
        'toolStripSeparator6
        '
        Me.toolStripSeparator6.Name = "toolStripSeparator6"
        Me.toolStripSeparator6.Size = New System.Drawing.Size(169, 6)
        '
        'mnuFile_Exit
        '
        Me.mnuFile_Exit.Image = CType(resources.GetObject("mnuFile_Exit.Image"), System.Drawing.Image)
        Me.mnuFile_Exit.Name = "mnuFile_Exit"
        Me.mnuFile_Exit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.mnuFile_Exit.Size = New System.Drawing.Size(172, 22)
        Me.mnuFile_Exit.Text = "&Uscita"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEdit_Undo, Me.mnuEdit_Redo, Me.menuItem4, Me.mnuEdit_Cut, Me.mnuEdit_Copy, Me.mnuEdit_Paste, Me.menuItem9, Me.mnuEdit_Delete, Me.mnuEdit_SelectAll, Me.menuItem13, Me.mnuEdit_Find, Me.mnuEdit_Replace})
        Me.mnuEdit.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuEdit.MergeIndex = 1
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(66, 20)
        Me.mnuEdit.Text = "&Modifica"
        '
        'mnuEdit_Undo
        '
        Me.mnuEdit_Undo.Image = CType(resources.GetObject("mnuEdit_Undo.Image"), System.Drawing.Image)
        Me.mnuEdit_Undo.MergeIndex = 0
        Me.mnuEdit_Undo.Name = "mnuEdit_Undo"
        Me.mnuEdit_Undo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuEdit_Undo.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Undo.Text = "&Annulla"
        '
        'mnuEdit_Redo
        '
        Me.mnuEdit_Redo.Image = CType(resources.GetObject("mnuEdit_Redo.Image"), System.Drawing.Image)
        Me.mnuEdit_Redo.MergeIndex = 1
        Me.mnuEdit_Redo.Name = "mnuEdit_Redo"
        Me.mnuEdit_Redo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.mnuEdit_Redo.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Redo.Text = "&Ripeti"
        '
        'menuItem4
        '
        Me.menuItem4.MergeIndex = 2
        Me.menuItem4.Name = "menuItem4"
        Me.menuItem4.Size = New System.Drawing.Size(200, 6)
        '
        'mnuEdit_Cut
        '
        Me.mnuEdit_Cut.Image = CType(resources.GetObject("mnuEdit_Cut.Image"), System.Drawing.Image)
        Me.mnuEdit_Cut.MergeIndex = 3
        Me.mnuEdit_Cut.Name = "mnuEdit_Cut"
        Me.mnuEdit_Cut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.mnuEdit_Cut.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Cut.Text = "&Taglia"
        '
        'mnuEdit_Copy
        '
        Me.mnuEdit_Copy.Image = CType(resources.GetObject("mnuEdit_Copy.Image"), System.Drawing.Image)
        Me.mnuEdit_Copy.MergeIndex = 4
        Me.mnuEdit_Copy.Name = "mnuEdit_Copy"
        Me.mnuEdit_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuEdit_Copy.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Copy.Text = "&Copia"
        '
        'mnuEdit_Paste
        '
        Me.mnuEdit_Paste.Image = CType(resources.GetObject("mnuEdit_Paste.Image"), System.Drawing.Image)
        Me.mnuEdit_Paste.MergeIndex = 5
        Me.mnuEdit_Paste.Name = "mnuEdit_Paste"
        Me.mnuEdit_Paste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuEdit_Paste.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Paste.Text = "&Incolla"
        '
        'menuItem9
        '
        Me.menuItem9.MergeIndex = 6
        Me.menuItem9.Name = "menuItem9"
        Me.menuItem9.Size = New System.Drawing.Size(200, 6)
        '
        'mnuEdit_Delete
        '
        Me.mnuEdit_Delete.Image = CType(resources.GetObject("mnuEdit_Delete.Image"), System.Drawing.Image)
        Me.mnuEdit_Delete.MergeIndex = 7
        Me.mnuEdit_Delete.Name = "mnuEdit_Delete"
        Me.mnuEdit_Delete.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Delete.Text = "Ca&ncella"
        '
        'mnuEdit_SelectAll
        '
        Me.mnuEdit_SelectAll.MergeIndex = 8
        Me.mnuEdit_SelectAll.Name = "mnuEdit_SelectAll"
        Me.mnuEdit_SelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuEdit_SelectAll.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_SelectAll.Text = "&Seleziona tutto"
        '
        'menuItem13
        '
        Me.menuItem13.MergeIndex = 9
        Me.menuItem13.Name = "menuItem13"
        Me.menuItem13.Size = New System.Drawing.Size(200, 6)
        '
        'mnuEdit_Find
        '
        Me.mnuEdit_Find.Image = CType(resources.GetObject("mnuEdit_Find.Image"), System.Drawing.Image)
        Me.mnuEdit_Find.MergeIndex = 10
        Me.mnuEdit_Find.Name = "mnuEdit_Find"
        Me.mnuEdit_Find.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuEdit_Find.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Find.Text = "T&rova"
        '
        'mnuEdit_Replace
        '
        Me.mnuEdit_Replace.MergeIndex = 11
        Me.mnuEdit_Replace.Name = "mnuEdit_Replace"
        Me.mnuEdit_Replace.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mnuEdit_Replace.Size = New System.Drawing.Size(203, 22)
        Me.mnuEdit_Replace.Text = "S&ostituisci"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView_PageLayout, Me.mnuView_Draft, Me.menuItem8, Me.mnuView_Toolbar, Me.mnuView_ButtonBar, Me.mnuView_StatusBar, Me.mnuView_HorizontalRuler, Me.mnuView_VerticalRuler, Me.menuItem19, Me.mnuView_Zoom})
        Me.mnuView.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuView.MergeIndex = 2
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(69, 20)
        Me.mnuView.Text = "&Visualizza"
        '
        'mnuView_PageLayout
        '
        Me.mnuView_PageLayout.MergeIndex = 1
        Me.mnuView_PageLayout.Name = "mnuView_PageLayout"
        Me.mnuView_PageLayout.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D1), System.Windows.Forms.Keys)
        Me.mnuView_PageLayout.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_PageLayout.Text = "&Layout di stampa"
        '
        'mnuView_Draft
        '
        Me.mnuView_Draft.MergeIndex = 0
        Me.mnuView_Draft.Name = "mnuView_Draft"
        Me.mnuView_Draft.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.mnuView_Draft.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_Draft.Text = "&Normale"
        '
        'menuItem8
        '
        Me.menuItem8.MergeIndex = 2
        Me.menuItem8.Name = "menuItem8"
        Me.menuItem8.Size = New System.Drawing.Size(211, 6)
        '
        'mnuView_Toolbar
        '
        Me.mnuView_Toolbar.MergeIndex = 5
        Me.mnuView_Toolbar.Name = "mnuView_Toolbar"
        Me.mnuView_Toolbar.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_Toolbar.Text = "&Barra strumenti"
        '
        'mnuView_ButtonBar
        '
        Me.mnuView_ButtonBar.MergeIndex = 6
        Me.mnuView_ButtonBar.Name = "mnuView_ButtonBar"
        Me.mnuView_ButtonBar.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_ButtonBar.Text = "Barra &formattazione"
        '
        'mnuView_StatusBar
        '
        Me.mnuView_StatusBar.MergeIndex = 7
        Me.mnuView_StatusBar.Name = "mnuView_StatusBar"
        Me.mnuView_StatusBar.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_StatusBar.Text = "Barra &di stato"
        '
        'mnuView_HorizontalRuler
        '
        Me.mnuView_HorizontalRuler.MergeIndex = 8
        Me.mnuView_HorizontalRuler.Name = "mnuView_HorizontalRuler"
        Me.mnuView_HorizontalRuler.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_HorizontalRuler.Text = "Righello &verticale"
        '
        'mnuView_VerticalRuler
        '
        Me.mnuView_VerticalRuler.MergeIndex = 9
        Me.mnuView_VerticalRuler.Name = "mnuView_VerticalRuler"
        Me.mnuView_VerticalRuler.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_VerticalRuler.Text = "&Righello orizzontale"
        '
        'menuItem19
        '
        Me.menuItem19.MergeIndex = 10
        Me.menuItem19.Name = "menuItem19"
        Me.menuItem19.Size = New System.Drawing.Size(211, 6)
        '
        'mnuView_Zoom
        '
        Me.mnuView_Zoom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView_Zoom_25, Me.mnuView_Zoom_50, Me.mnuView_Zoom_75, Me.mnuView_Zoom_100, Me.mnuView_Zoom_150, Me.mnuView_Zoom_200, Me.mnuView_Zoom_300})
        Me.mnuView_Zoom.Image = CType(resources.GetObject("mnuView_Zoom.Image"), System.Drawing.Image)
        Me.mnuView_Zoom.MergeIndex = 11
        Me.mnuView_Zoom.Name = "mnuView_Zoom"
        Me.mnuView_Zoom.Size = New System.Drawing.Size(214, 22)
        Me.mnuView_Zoom.Text = "&Zoom"
        '
        'mnuView_Zoom_25
        '
        Me.mnuView_Zoom_25.MergeIndex = 0
        Me.mnuView_Zoom_25.Name = "mnuView_Zoom_25"
        Me.mnuView_Zoom_25.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_25.Text = "25%"
        '
        'mnuView_Zoom_50
        '
        Me.mnuView_Zoom_50.MergeIndex = 1
        Me.mnuView_Zoom_50.Name = "mnuView_Zoom_50"
        Me.mnuView_Zoom_50.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_50.Text = "50%"
        '
        'mnuView_Zoom_75
        '
        Me.mnuView_Zoom_75.MergeIndex = 2
        Me.mnuView_Zoom_75.Name = "mnuView_Zoom_75"
        Me.mnuView_Zoom_75.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_75.Text = "75%"
        '
        'mnuView_Zoom_100
        '
        Me.mnuView_Zoom_100.MergeIndex = 3
        Me.mnuView_Zoom_100.Name = "mnuView_Zoom_100"
        Me.mnuView_Zoom_100.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_100.Text = "100%"
        '
        'mnuView_Zoom_150
        '
        Me.mnuView_Zoom_150.MergeIndex = 4
        Me.mnuView_Zoom_150.Name = "mnuView_Zoom_150"
        Me.mnuView_Zoom_150.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_150.Text = "150%"
        '
        'mnuView_Zoom_200
        '
        Me.mnuView_Zoom_200.MergeIndex = 5
        Me.mnuView_Zoom_200.Name = "mnuView_Zoom_200"
        Me.mnuView_Zoom_200.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_200.Text = "200%"
        '
        'mnuView_Zoom_300
        '
        Me.mnuView_Zoom_300.MergeIndex = 6
        Me.mnuView_Zoom_300.Name = "mnuView_Zoom_300"
        Me.mnuView_Zoom_300.Size = New System.Drawing.Size(102, 22)
        Me.mnuView_Zoom_300.Text = "300%"
        '
        'mnuInsert
        '
        Me.mnuInsert.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuInsert_File, Me.menuItem3, Me.mnuInsert_Image, Me.mnuInsert_imgAsChar, Me.menuItem17, Me.pageBreakToolStripMenuItem, Me.mnuInsert_txtWrpBrk, Me.ToolStripSeparator9, Me.mnuInsert_intestazione, Me.mnuInsert_piepagina, Me.ToolStripSeparator13, Me.mnuInsert_casellatesto})
        Me.mnuInsert.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuInsert.MergeIndex = 3
        Me.mnuInsert.Name = "mnuInsert"
        Me.mnuInsert.Size = New System.Drawing.Size(61, 20)
        Me.mnuInsert.Text = "&Inserisci"
        '
        'mnuInsert_File
        '
        Me.mnuInsert_File.Image = CType(resources.GetObject("mnuInsert_File.Image"), System.Drawing.Image)
        Me.mnuInsert_File.MergeIndex = 0
        Me.mnuInsert_File.Name = "mnuInsert_File"
        Me.mnuInsert_File.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_File.Text = "&File..."
        '
        'menuItem3
        '
        Me.menuItem3.MergeIndex = 1
        Me.menuItem3.Name = "menuItem3"
        Me.menuItem3.Size = New System.Drawing.Size(207, 6)
        '
        'mnuInsert_Image
        '
        Me.mnuInsert_Image.Image = CType(resources.GetObject("mnuInsert_Image.Image"), System.Drawing.Image)
        Me.mnuInsert_Image.MergeIndex = 2
        Me.mnuInsert_Image.Name = "mnuInsert_Image"
        Me.mnuInsert_Image.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_Image.Text = "&Immagine"
        '
        'mnuInsert_imgAsChar
        '
        Me.mnuInsert_imgAsChar.Image = CType(resources.GetObject("mnuInsert_imgAsChar.Image"), System.Drawing.Image)
        Me.mnuInsert_imgAsChar.Name = "mnuInsert_imgAsChar"
        Me.mnuInsert_imgAsChar.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_imgAsChar.Text = "I&mmagine come carattere"
        '
        'menuItem17
        '
        Me.menuItem17.MergeIndex = 7
        Me.menuItem17.Name = "menuItem17"
        Me.menuItem17.Size = New System.Drawing.Size(207, 6)
        '
        'pageBreakToolStripMenuItem
        '
        Me.pageBreakToolStripMenuItem.Name = "pageBreakToolStripMenuItem"
        Me.pageBreakToolStripMenuItem.Size = New System.Drawing.Size(210, 22)
        Me.pageBreakToolStripMenuItem.Text = "I&nterruzione di pagina"
        '
        'mnuInsert_txtWrpBrk
        '
        Me.mnuInsert_txtWrpBrk.Name = "mnuInsert_txtWrpBrk"
        Me.mnuInsert_txtWrpBrk.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_txtWrpBrk.Text = "Int&erruzione di riga"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(207, 6)
        '
        'mnuInsert_intestazione
        '
        Me.mnuInsert_intestazione.Image = CType(resources.GetObject("mnuInsert_intestazione.Image"), System.Drawing.Image)
        Me.mnuInsert_intestazione.Name = "mnuInsert_intestazione"
        Me.mnuInsert_intestazione.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_intestazione.Text = "Intestazione"
        '
        'mnuInsert_piepagina
        '
        Me.mnuInsert_piepagina.Image = CType(resources.GetObject("mnuInsert_piepagina.Image"), System.Drawing.Image)
        Me.mnuInsert_piepagina.Name = "mnuInsert_piepagina"
        Me.mnuInsert_piepagina.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_piepagina.Text = "Piè di pagina"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(207, 6)
        '
        'mnuInsert_casellatesto
        '
        Me.mnuInsert_casellatesto.Image = CType(resources.GetObject("mnuInsert_casellatesto.Image"), System.Drawing.Image)
        Me.mnuInsert_casellatesto.Name = "mnuInsert_casellatesto"
        Me.mnuInsert_casellatesto.Size = New System.Drawing.Size(210, 22)
        Me.mnuInsert_casellatesto.Text = "Casella di testo"
        '
        'mnuFormat
        '
        Me.mnuFormat.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFormat_Character, Me.mnuFormat_Paragraph, Me.mnuFormat_Tabs, Me.mnuFormat_BulletsAndNumbering, Me.mnuFormat_Styles, Me.mnuFormat_Image, Me.mnuFormat_TopBottom, Me.toolStripMenuItem2, Me.mnuFormat_TextColor, Me.mnuFormat_TextbackgroundColor, Me.mnuFormat_DocumentBackgroundColor})
        Me.mnuFormat.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuFormat.MergeIndex = 4
        Me.mnuFormat.Name = "mnuFormat"
        Me.mnuFormat.Size = New System.Drawing.Size(64, 20)
        Me.mnuFormat.Text = "For&mato"
        '
        'mnuFormat_Character
        '
        Me.mnuFormat_Character.Image = CType(resources.GetObject("mnuFormat_Character.Image"), System.Drawing.Image)
        Me.mnuFormat_Character.MergeIndex = 0
        Me.mnuFormat_Character.Name = "mnuFormat_Character"
        Me.mnuFormat_Character.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_Character.Text = "&Carattere"
        '
        'mnuFormat_Paragraph
        '
        Me.mnuFormat_Paragraph.MergeIndex = 1
        Me.mnuFormat_Paragraph.Name = "mnuFormat_Paragraph"
        Me.mnuFormat_Paragraph.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_Paragraph.Text = "&Paragrafo"
        '
        'mnuFormat_Tabs
        '
        Me.mnuFormat_Tabs.MergeIndex = 2
        Me.mnuFormat_Tabs.Name = "mnuFormat_Tabs"
        Me.mnuFormat_Tabs.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_Tabs.Text = "&Tabulazione"
        '
        'mnuFormat_BulletsAndNumbering
        '
        Me.mnuFormat_BulletsAndNumbering.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFormat_BulletsAndNumbering_Attributes, Me.mnuFormat_BulletsAndNumbering_IncreaseLevel, Me.mnuFormat_BulletsAndNumbering_DecreaseLevel, Me.menuItem28, Me.mnuFormat_BulletsAndNumbering_ArabicNumbers, Me.mnuFormat_BulletsAndNumbering_CapitalLetters, Me.mnuFormat_BulletsAndNumbering_Letters, Me.mnuFormat_BulletsAndNumbering_RomanNumbers, Me.mnuFormat_BulletsAndNumbering_SmallRomanNumbers, Me.mnuFormat_BulletsAndNumbering_Bullets})
        Me.mnuFormat_BulletsAndNumbering.Image = CType(resources.GetObject("mnuFormat_BulletsAndNumbering.Image"), System.Drawing.Image)
        Me.mnuFormat_BulletsAndNumbering.MergeIndex = 3
        Me.mnuFormat_BulletsAndNumbering.Name = "mnuFormat_BulletsAndNumbering"
        Me.mnuFormat_BulletsAndNumbering.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_BulletsAndNumbering.Text = "&Elenchi puntati e numerati"
        '
        'mnuFormat_BulletsAndNumbering_Attributes
        '
        Me.mnuFormat_BulletsAndNumbering_Attributes.MergeIndex = 0
        Me.mnuFormat_BulletsAndNumbering_Attributes.Name = "mnuFormat_BulletsAndNumbering_Attributes"
        Me.mnuFormat_BulletsAndNumbering_Attributes.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_Attributes.Text = "&Attributi"
        '
        'mnuFormat_BulletsAndNumbering_IncreaseLevel
        '
        Me.mnuFormat_BulletsAndNumbering_IncreaseLevel.Image = CType(resources.GetObject("mnuFormat_BulletsAndNumbering_IncreaseLevel.Image"), System.Drawing.Image)
        Me.mnuFormat_BulletsAndNumbering_IncreaseLevel.MergeIndex = 1
        Me.mnuFormat_BulletsAndNumbering_IncreaseLevel.Name = "mnuFormat_BulletsAndNumbering_IncreaseLevel"
        Me.mnuFormat_BulletsAndNumbering_IncreaseLevel.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_IncreaseLevel.Text = "A&umenta livello"
        '
        'mnuFormat_BulletsAndNumbering_DecreaseLevel
        '
        Me.mnuFormat_BulletsAndNumbering_DecreaseLevel.Image = CType(resources.GetObject("mnuFormat_BulletsAndNumbering_DecreaseLevel.Image"), System.Drawing.Image)
        Me.mnuFormat_BulletsAndNumbering_DecreaseLevel.MergeIndex = 2
        Me.mnuFormat_BulletsAndNumbering_DecreaseLevel.Name = "mnuFormat_BulletsAndNumbering_DecreaseLevel"
        Me.mnuFormat_BulletsAndNumbering_DecreaseLevel.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_DecreaseLevel.Text = "&Diminuisci livello"
        '
        'menuItem28
        '
        Me.menuItem28.MergeIndex = 3
        Me.menuItem28.Name = "menuItem28"
        Me.menuItem28.Size = New System.Drawing.Size(161, 6)
        '
        'mnuFormat_BulletsAndNumbering_ArabicNumbers
        '
        Me.mnuFormat_BulletsAndNumbering_ArabicNumbers.MergeIndex = 4
        Me.mnuFormat_BulletsAndNumbering_ArabicNumbers.Name = "mnuFormat_BulletsAndNumbering_ArabicNumbers"
        Me.mnuFormat_BulletsAndNumbering_ArabicNumbers.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_ArabicNumbers.Text = "&1, 2, 3"
        '
        'mnuFormat_BulletsAndNumbering_CapitalLetters
        '
        Me.mnuFormat_BulletsAndNumbering_CapitalLetters.MergeIndex = 5
        Me.mnuFormat_BulletsAndNumbering_CapitalLetters.Name = "mnuFormat_BulletsAndNumbering_CapitalLetters"
        Me.mnuFormat_BulletsAndNumbering_CapitalLetters.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_CapitalLetters.Text = "A, &B, C"
        '
        'mnuFormat_BulletsAndNumbering_Letters
        '
        Me.mnuFormat_BulletsAndNumbering_Letters.MergeIndex = 6
        Me.mnuFormat_BulletsAndNumbering_Letters.Name = "mnuFormat_BulletsAndNumbering_Letters"
        Me.mnuFormat_BulletsAndNumbering_Letters.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_Letters.Text = "a, b, &c"
        '
        'mnuFormat_BulletsAndNumbering_RomanNumbers
        '
        Me.mnuFormat_BulletsAndNumbering_RomanNumbers.MergeIndex = 7
        Me.mnuFormat_BulletsAndNumbering_RomanNumbers.Name = "mnuFormat_BulletsAndNumbering_RomanNumbers"
        Me.mnuFormat_BulletsAndNumbering_RomanNumbers.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_RomanNumbers.Text = "&I, II, III, IV"
        '
        'mnuFormat_BulletsAndNumbering_SmallRomanNumbers
        '
        Me.mnuFormat_BulletsAndNumbering_SmallRomanNumbers.MergeIndex = 8
        Me.mnuFormat_BulletsAndNumbering_SmallRomanNumbers.Name = "mnuFormat_BulletsAndNumbering_SmallRomanNumbers"
        Me.mnuFormat_BulletsAndNumbering_SmallRomanNumbers.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_SmallRomanNumbers.Text = "i, ii, iii, i&v"
        '
        'mnuFormat_BulletsAndNumbering_Bullets
        '
        Me.mnuFormat_BulletsAndNumbering_Bullets.MergeIndex = 9
        Me.mnuFormat_BulletsAndNumbering_Bullets.Name = "mnuFormat_BulletsAndNumbering_Bullets"
        Me.mnuFormat_BulletsAndNumbering_Bullets.Size = New System.Drawing.Size(164, 22)
        Me.mnuFormat_BulletsAndNumbering_Bullets.Text = "B&ullets"
        '
        'mnuFormat_Styles
        '
        Me.mnuFormat_Styles.Image = CType(resources.GetObject("mnuFormat_Styles.Image"), System.Drawing.Image)
        Me.mnuFormat_Styles.MergeIndex = 4
        Me.mnuFormat_Styles.Name = "mnuFormat_Styles"
        Me.mnuFormat_Styles.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_Styles.Text = "&Stili"
        '
        'mnuFormat_Image
        '
        Me.mnuFormat_Image.Image = CType(resources.GetObject("mnuFormat_Image.Image"), System.Drawing.Image)
        Me.mnuFormat_Image.MergeIndex = 6
        Me.mnuFormat_Image.Name = "mnuFormat_Image"
        Me.mnuFormat_Image.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_Image.Text = "&Immagine"
        '
        'mnuFormat_TopBottom
        '
        Me.mnuFormat_TopBottom.Name = "mnuFormat_TopBottom"
        Me.mnuFormat_TopBottom.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_TopBottom.Text = "Intestazione e piè di pagina"
        '
        'toolStripMenuItem2
        '
        Me.toolStripMenuItem2.Name = "toolStripMenuItem2"
        Me.toolStripMenuItem2.Size = New System.Drawing.Size(220, 6)
        '
        'mnuFormat_TextColor
        '
        Me.mnuFormat_TextColor.Image = CType(resources.GetObject("mnuFormat_TextColor.Image"), System.Drawing.Image)
        Me.mnuFormat_TextColor.MergeIndex = 10
        Me.mnuFormat_TextColor.Name = "mnuFormat_TextColor"
        Me.mnuFormat_TextColor.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_TextColor.Text = "C&olore del testo..."
        '
        'mnuFormat_TextbackgroundColor
        '
        Me.mnuFormat_TextbackgroundColor.Image = CType(resources.GetObject("mnuFormat_TextbackgroundColor.Image"), System.Drawing.Image)
        Me.mnuFormat_TextbackgroundColor.MergeIndex = 11
        Me.mnuFormat_TextbackgroundColor.Name = "mnuFormat_TextbackgroundColor"
        Me.mnuFormat_TextbackgroundColor.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_TextbackgroundColor.Text = "Colore s&fondo testo..."
        '
        'mnuFormat_DocumentBackgroundColor
        '
        Me.mnuFormat_DocumentBackgroundColor.Image = CType(resources.GetObject("mnuFormat_DocumentBackgroundColor.Image"), System.Drawing.Image)
        Me.mnuFormat_DocumentBackgroundColor.MergeIndex = 12
        Me.mnuFormat_DocumentBackgroundColor.Name = "mnuFormat_DocumentBackgroundColor"
        Me.mnuFormat_DocumentBackgroundColor.Size = New System.Drawing.Size(223, 22)
        Me.mnuFormat_DocumentBackgroundColor.Text = "Colore sfondo &documento..."
        '
        'mnuTable
        '
        Me.mnuTable.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable_Insert, Me.mnuTable_Delete, Me.mnuTable_Select, Me.mnuTable_Merge_Cells, Me.mnuTable_Split_Cells, Me.mnuTable_Split, Me.mnuTable_GridLines, Me.toolStripSeparator4, Me.mnuTable_Properties})
        Me.mnuTable.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuTable.MergeIndex = 5
        Me.mnuTable.Name = "mnuTable"
        Me.mnuTable.Size = New System.Drawing.Size(56, 20)
        Me.mnuTable.Text = "&Tabella"
        '
        'mnuTable_Insert
        '
        Me.mnuTable_Insert.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable_Insert_Table, Me.menuItem21, Me.mnuTable_Insert_ColumnToTheLeft, Me.mnuTable_Insert_ColumnToTheRight, Me.menuItem24, Me.mnuTable_Insert_RowAbove, Me.mnuTable_Insert_RowBelow})
        Me.mnuTable_Insert.Image = CType(resources.GetObject("mnuTable_Insert.Image"), System.Drawing.Image)
        Me.mnuTable_Insert.MergeIndex = 0
        Me.mnuTable_Insert.Name = "mnuTable_Insert"
        Me.mnuTable_Insert.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Insert.Text = "&Inserisci"
        '
        'mnuTable_Insert_Table
        '
        Me.mnuTable_Insert_Table.MergeIndex = 0
        Me.mnuTable_Insert_Table.Name = "mnuTable_Insert_Table"
        Me.mnuTable_Insert_Table.Size = New System.Drawing.Size(168, 22)
        Me.mnuTable_Insert_Table.Text = "&Tabella"
        '
        'menuItem21
        '
        Me.menuItem21.MergeIndex = 1
        Me.menuItem21.Name = "menuItem21"
        Me.menuItem21.Size = New System.Drawing.Size(165, 6)
        '
        'mnuTable_Insert_ColumnToTheLeft
        '
        Me.mnuTable_Insert_ColumnToTheLeft.MergeIndex = 2
        Me.mnuTable_Insert_ColumnToTheLeft.Name = "mnuTable_Insert_ColumnToTheLeft"
        Me.mnuTable_Insert_ColumnToTheLeft.Size = New System.Drawing.Size(168, 22)
        Me.mnuTable_Insert_ColumnToTheLeft.Text = "Colonne a &sinistra"
        '
        'mnuTable_Insert_ColumnToTheRight
        '
        Me.mnuTable_Insert_ColumnToTheRight.MergeIndex = 3
        Me.mnuTable_Insert_ColumnToTheRight.Name = "mnuTable_Insert_ColumnToTheRight"
        Me.mnuTable_Insert_ColumnToTheRight.Size = New System.Drawing.Size(168, 22)
        Me.mnuTable_Insert_ColumnToTheRight.Text = "Colonne a &destra"
        '
        'menuItem24
        '
        Me.menuItem24.MergeIndex = 4
        Me.menuItem24.Name = "menuItem24"
        Me.menuItem24.Size = New System.Drawing.Size(165, 6)
        '
        'mnuTable_Insert_RowAbove
        '
        Me.mnuTable_Insert_RowAbove.MergeIndex = 5
        Me.mnuTable_Insert_RowAbove.Name = "mnuTable_Insert_RowAbove"
        Me.mnuTable_Insert_RowAbove.Size = New System.Drawing.Size(168, 22)
        Me.mnuTable_Insert_RowAbove.Text = "&Righe sopra"
        '
        'mnuTable_Insert_RowBelow
        '
        Me.mnuTable_Insert_RowBelow.MergeIndex = 6
        Me.mnuTable_Insert_RowBelow.Name = "mnuTable_Insert_RowBelow"
        Me.mnuTable_Insert_RowBelow.Size = New System.Drawing.Size(168, 22)
        Me.mnuTable_Insert_RowBelow.Text = "Rig&he sotto"
        '
        'mnuTable_Delete
        '
        Me.mnuTable_Delete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable_Delete_Table, Me.mnuTable_Delete_Column, Me.mnuTable_Delete_Rows, Me.mnuTable_Delete_Cells})
        Me.mnuTable_Delete.Image = CType(resources.GetObject("mnuTable_Delete.Image"), System.Drawing.Image)
        Me.mnuTable_Delete.MergeIndex = 1
        Me.mnuTable_Delete.Name = "mnuTable_Delete"
        Me.mnuTable_Delete.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Delete.Text = "&Cancella"
        '
        'mnuTable_Delete_Table
        '
        Me.mnuTable_Delete_Table.MergeIndex = 0
        Me.mnuTable_Delete_Table.Name = "mnuTable_Delete_Table"
        Me.mnuTable_Delete_Table.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Delete_Table.Text = "&Tabella"
        '
        'mnuTable_Delete_Column
        '
        Me.mnuTable_Delete_Column.MergeIndex = 1
        Me.mnuTable_Delete_Column.Name = "mnuTable_Delete_Column"
        Me.mnuTable_Delete_Column.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Delete_Column.Text = "&Colonna"
        '
        'mnuTable_Delete_Rows
        '
        Me.mnuTable_Delete_Rows.MergeIndex = 2
        Me.mnuTable_Delete_Rows.Name = "mnuTable_Delete_Rows"
        Me.mnuTable_Delete_Rows.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Delete_Rows.Text = "&Riga"
        '
        'mnuTable_Delete_Cells
        '
        Me.mnuTable_Delete_Cells.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable_Delete_Cells_shiftLeft, Me.mnuTable_Delete_Cells_entireRow, Me.mnuTable_Delete_Cells_entireColumn})
        Me.mnuTable_Delete_Cells.Name = "mnuTable_Delete_Cells"
        Me.mnuTable_Delete_Cells.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Delete_Cells.Text = "C&elle..."
        '
        'mnuTable_Delete_Cells_shiftLeft
        '
        Me.mnuTable_Delete_Cells_shiftLeft.Name = "mnuTable_Delete_Cells_shiftLeft"
        Me.mnuTable_Delete_Cells_shiftLeft.Size = New System.Drawing.Size(186, 22)
        Me.mnuTable_Delete_Cells_shiftLeft.Text = "Shift Cells &Left"
        '
        'mnuTable_Delete_Cells_entireRow
        '
        Me.mnuTable_Delete_Cells_entireRow.Name = "mnuTable_Delete_Cells_entireRow"
        Me.mnuTable_Delete_Cells_entireRow.Size = New System.Drawing.Size(186, 22)
        Me.mnuTable_Delete_Cells_entireRow.Text = "Delete Entire &Row"
        '
        'mnuTable_Delete_Cells_entireColumn
        '
        Me.mnuTable_Delete_Cells_entireColumn.Name = "mnuTable_Delete_Cells_entireColumn"
        Me.mnuTable_Delete_Cells_entireColumn.Size = New System.Drawing.Size(186, 22)
        Me.mnuTable_Delete_Cells_entireColumn.Text = "Delete Entire &Column"
        '
        'mnuTable_Select
        '
        Me.mnuTable_Select.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable_Select_Table, Me.mnuTable_Select_Row, Me.mnuTable_Select_Column, Me.mnuTable_Select_Cell})
        Me.mnuTable_Select.MergeIndex = 3
        Me.mnuTable_Select.Name = "mnuTable_Select"
        Me.mnuTable_Select.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Select.Text = "S&eleziona"
        '
        'mnuTable_Select_Table
        '
        Me.mnuTable_Select_Table.MergeIndex = 0
        Me.mnuTable_Select_Table.Name = "mnuTable_Select_Table"
        Me.mnuTable_Select_Table.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Select_Table.Text = "&Tabella"
        '
        'mnuTable_Select_Row
        '
        Me.mnuTable_Select_Row.MergeIndex = 1
        Me.mnuTable_Select_Row.Name = "mnuTable_Select_Row"
        Me.mnuTable_Select_Row.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Select_Row.Text = "&Riga"
        '
        'mnuTable_Select_Column
        '
        Me.mnuTable_Select_Column.Name = "mnuTable_Select_Column"
        Me.mnuTable_Select_Column.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Select_Column.Text = "&Colonna"
        '
        'mnuTable_Select_Cell
        '
        Me.mnuTable_Select_Cell.MergeIndex = 2
        Me.mnuTable_Select_Cell.Name = "mnuTable_Select_Cell"
        Me.mnuTable_Select_Cell.Size = New System.Drawing.Size(119, 22)
        Me.mnuTable_Select_Cell.Text = "C&ella"
        '
        'mnuTable_Merge_Cells
        '
        Me.mnuTable_Merge_Cells.Name = "mnuTable_Merge_Cells"
        Me.mnuTable_Merge_Cells.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Merge_Cells.Text = "&Unisci celle"
        '
        'mnuTable_Split_Cells
        '
        Me.mnuTable_Split_Cells.Name = "mnuTable_Split_Cells"
        Me.mnuTable_Split_Cells.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Split_Cells.Text = "&Dividi celle"
        '
        'mnuTable_Split
        '
        Me.mnuTable_Split.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable_Split_Above, Me.mnuTable_Split_Below})
        Me.mnuTable_Split.Image = CType(resources.GetObject("mnuTable_Split.Image"), System.Drawing.Image)
        Me.mnuTable_Split.MergeIndex = 2
        Me.mnuTable_Split.Name = "mnuTable_Split"
        Me.mnuTable_Split.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Split.Text = "Di&vidi tabella"
        '
        'mnuTable_Split_Above
        '
        Me.mnuTable_Split_Above.MergeIndex = 0
        Me.mnuTable_Split_Above.Name = "mnuTable_Split_Above"
        Me.mnuTable_Split_Above.Size = New System.Drawing.Size(104, 22)
        Me.mnuTable_Split_Above.Text = "&Sopra"
        '
        'mnuTable_Split_Below
        '
        Me.mnuTable_Split_Below.MergeIndex = 1
        Me.mnuTable_Split_Below.Name = "mnuTable_Split_Below"
        Me.mnuTable_Split_Below.Size = New System.Drawing.Size(104, 22)
        Me.mnuTable_Split_Below.Text = "S&otto"
        '
        'mnuTable_GridLines
        '
        Me.mnuTable_GridLines.MergeIndex = 4
        Me.mnuTable_GridLines.Name = "mnuTable_GridLines"
        Me.mnuTable_GridLines.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_GridLines.Text = "&Linee della griglia"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(163, 6)
        '
        'mnuTable_Properties
        '
        Me.mnuTable_Properties.Image = CType(resources.GetObject("mnuTable_Properties.Image"), System.Drawing.Image)
        Me.mnuTable_Properties.MergeIndex = 5
        Me.mnuTable_Properties.Name = "mnuTable_Properties"
        Me.mnuTable_Properties.Size = New System.Drawing.Size(166, 22)
        Me.mnuTable_Properties.Text = "&Proprietà"
        '
        '_toolStrip
        '
        Me._toolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me._toolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator7, Me.btnUscita, Me.toolStripNewFile, Me.toolStripOpenFile, Me.toolStripSave, Me.toolStripSeparator1, Me.toolStripPrint, Me.toolStripPrintPreview, Me.toolStripCreaPDF, Me.toolStripSeparator2, Me.toolStripCut, Me.toolStripCopy, Me.toolStripPaste, Me.toolStripDelete, Me.toolStripSeparator3, Me.toolStripUndo, Me.toolStripRedo, Me.toolStripFind, Me.ToolStripSeparator8, Me.btnTabella})
        Me._toolStrip.Location = New System.Drawing.Point(3, 24)
        Me._toolStrip.Name = "_toolStrip"
        Me._toolStrip.Size = New System.Drawing.Size(387, 25)
        Me._toolStrip.TabIndex = 3
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'btnUscita
        '
        Me.btnUscita.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUscita.Image = CType(resources.GetObject("btnUscita.Image"), System.Drawing.Image)
        Me.btnUscita.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUscita.Name = "btnUscita"
        Me.btnUscita.Size = New System.Drawing.Size(23, 22)
        Me.btnUscita.Text = "Uscita"
        '
        'toolStripNewFile
        '
        Me.toolStripNewFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripNewFile.Image = CType(resources.GetObject("toolStripNewFile.Image"), System.Drawing.Image)
        Me.toolStripNewFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripNewFile.Name = "toolStripNewFile"
        Me.toolStripNewFile.Size = New System.Drawing.Size(23, 22)
        Me.toolStripNewFile.Text = "New document"
        Me.toolStripNewFile.ToolTipText = "Nuovo documento"
        '
        'toolStripOpenFile
        '
        Me.toolStripOpenFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripOpenFile.Image = CType(resources.GetObject("toolStripOpenFile.Image"), System.Drawing.Image)
        Me.toolStripOpenFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripOpenFile.Name = "toolStripOpenFile"
        Me.toolStripOpenFile.Size = New System.Drawing.Size(23, 22)
        Me.toolStripOpenFile.Text = "Open document"
        Me.toolStripOpenFile.ToolTipText = "Apri documento"
        '
        'toolStripSave
        '
        Me.toolStripSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripSave.Image = CType(resources.GetObject("toolStripSave.Image"), System.Drawing.Image)
        Me.toolStripSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripSave.Name = "toolStripSave"
        Me.toolStripSave.Size = New System.Drawing.Size(23, 22)
        Me.toolStripSave.Text = "Save document"
        Me.toolStripSave.ToolTipText = "Salva documento"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripPrint
        '
        Me.toolStripPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripPrint.Image = CType(resources.GetObject("toolStripPrint.Image"), System.Drawing.Image)
        Me.toolStripPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripPrint.Name = "toolStripPrint"
        Me.toolStripPrint.Size = New System.Drawing.Size(23, 22)
        Me.toolStripPrint.Text = "Print document"
        Me.toolStripPrint.ToolTipText = "Stampa documento"
        '
        'toolStripPrintPreview
        '
        Me.toolStripPrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripPrintPreview.Image = CType(resources.GetObject("toolStripPrintPreview.Image"), System.Drawing.Image)
        Me.toolStripPrintPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripPrintPreview.Name = "toolStripPrintPreview"
        Me.toolStripPrintPreview.Size = New System.Drawing.Size(23, 22)
        Me.toolStripPrintPreview.Text = "Print preview"
        Me.toolStripPrintPreview.ToolTipText = "Anteprima di stampa"
        '
        'toolStripCreaPDF
        '
        Me.toolStripCreaPDF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripCreaPDF.Image = CType(resources.GetObject("toolStripCreaPDF.Image"), System.Drawing.Image)
        Me.toolStripCreaPDF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripCreaPDF.Name = "toolStripCreaPDF"
        Me.toolStripCreaPDF.Size = New System.Drawing.Size(23, 22)
        Me.toolStripCreaPDF.Text = "ToolStripButton1"
        Me.toolStripCreaPDF.ToolTipText = "Crea file PDF"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripCut
        '
        Me.toolStripCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripCut.Image = CType(resources.GetObject("toolStripCut.Image"), System.Drawing.Image)
        Me.toolStripCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripCut.Name = "toolStripCut"
        Me.toolStripCut.Size = New System.Drawing.Size(23, 22)
        Me.toolStripCut.Text = "Taglia"
        Me.toolStripCut.ToolTipText = "Taglia"
        '
        'toolStripCopy
        '
        Me.toolStripCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripCopy.Image = CType(resources.GetObject("toolStripCopy.Image"), System.Drawing.Image)
        Me.toolStripCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripCopy.Name = "toolStripCopy"
        Me.toolStripCopy.Size = New System.Drawing.Size(23, 22)
        Me.toolStripCopy.Text = "Copy"
        Me.toolStripCopy.ToolTipText = "Copia"
        '
        'toolStripPaste
        '
        Me.toolStripPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripPaste.Image = CType(resources.GetObject("toolStripPaste.Image"), System.Drawing.Image)
        Me.toolStripPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripPaste.Name = "toolStripPaste"
        Me.toolStripPaste.Size = New System.Drawing.Size(23, 22)
        Me.toolStripPaste.Text = "Paste"
        Me.toolStripPaste.ToolTipText = "Incolla"
        '
        'toolStripDelete
        '
        Me.toolStripDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripDelete.Image = CType(resources.GetObject("toolStripDelete.Image"), System.Drawing.Image)
        Me.toolStripDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripDelete.Name = "toolStripDelete"
        Me.toolStripDelete.Size = New System.Drawing.Size(23, 22)
        Me.toolStripDelete.Text = "Delete selection"
        Me.toolStripDelete.ToolTipText = "Cancella selezione"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripUndo
        '
        Me.toolStripUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripUndo.Image = CType(resources.GetObject("toolStripUndo.Image"), System.Drawing.Image)
        Me.toolStripUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripUndo.Name = "toolStripUndo"
        Me.toolStripUndo.Size = New System.Drawing.Size(23, 22)
        Me.toolStripUndo.Text = "Undo"
        Me.toolStripUndo.ToolTipText = "Annulla comando"
        '
        'toolStripRedo
        '
        Me.toolStripRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripRedo.Image = CType(resources.GetObject("toolStripRedo.Image"), System.Drawing.Image)
        Me.toolStripRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripRedo.Name = "toolStripRedo"
        Me.toolStripRedo.Size = New System.Drawing.Size(23, 22)
        Me.toolStripRedo.Text = "Redo"
        Me.toolStripRedo.ToolTipText = "Ripeti"
        '
        'toolStripFind
        '
        Me.toolStripFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripFind.Image = CType(resources.GetObject("toolStripFind.Image"), System.Drawing.Image)
        Me.toolStripFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripFind.Name = "toolStripFind"
        Me.toolStripFind.Size = New System.Drawing.Size(23, 22)
        Me.toolStripFind.Text = "Find"
        Me.toolStripFind.ToolTipText = "Trova"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'btnTabella
        '
        Me.btnTabella.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTabella.Image = CType(resources.GetObject("btnTabella.Image"), System.Drawing.Image)
        Me.btnTabella.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTabella.Name = "btnTabella"
        Me.btnTabella.Size = New System.Drawing.Size(23, 22)
        Me.btnTabella.Text = "Inserisci tabella"
        '
        'ToolStripFont
        '
        Me.ToolStripFont.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripFont.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnInsFile, Me.ToolStripSeparator10, Me.BtnInsImg, Me.ToolStripSeparator11, Me.BtnIntest, Me.BtnPiePg, Me.ToolStripSeparator12, Me.BtnCasTxt, Me.ToolStripSeparator14, Me.BtnFontFormat, Me.BtnFontColor, Me.BtnFontSfondo})
        Me.ToolStripFont.Location = New System.Drawing.Point(395, 24)
        Me.ToolStripFont.Name = "ToolStripFont"
        Me.ToolStripFont.Size = New System.Drawing.Size(220, 25)
        Me.ToolStripFont.TabIndex = 4
        '
        'BtnInsFile
        '
        Me.BtnInsFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnInsFile.Image = CType(resources.GetObject("BtnInsFile.Image"), System.Drawing.Image)
        Me.BtnInsFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnInsFile.Name = "BtnInsFile"
        Me.BtnInsFile.Size = New System.Drawing.Size(23, 22)
        Me.BtnInsFile.Text = "ToolStripButton3"
        Me.BtnInsFile.ToolTipText = "Inserisci file"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        '
        'BtnInsImg
        '
        Me.BtnInsImg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnInsImg.Image = CType(resources.GetObject("BtnInsImg.Image"), System.Drawing.Image)
        Me.BtnInsImg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnInsImg.Name = "BtnInsImg"
        Me.BtnInsImg.Size = New System.Drawing.Size(23, 22)
        Me.BtnInsImg.Text = "ToolStripButton4"
        Me.BtnInsImg.ToolTipText = "Inserisci immagine"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 25)
        '
        'BtnIntest
        '
        Me.BtnIntest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnIntest.Image = CType(resources.GetObject("BtnIntest.Image"), System.Drawing.Image)
        Me.BtnIntest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnIntest.Name = "BtnIntest"
        Me.BtnIntest.Size = New System.Drawing.Size(23, 22)
        Me.BtnIntest.Text = "ToolStripButton2"
        Me.BtnIntest.ToolTipText = "Intestazione"
        '
        'BtnPiePg
        '
        Me.BtnPiePg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnPiePg.Image = CType(resources.GetObject("BtnPiePg.Image"), System.Drawing.Image)
        Me.BtnPiePg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnPiePg.Name = "BtnPiePg"
        Me.BtnPiePg.Size = New System.Drawing.Size(23, 22)
        Me.BtnPiePg.Text = "ToolStripButton1"
        Me.BtnPiePg.ToolTipText = "Piè di pagina"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'BtnCasTxt
        '
        Me.BtnCasTxt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnCasTxt.Image = CType(resources.GetObject("BtnCasTxt.Image"), System.Drawing.Image)
        Me.BtnCasTxt.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnCasTxt.Name = "BtnCasTxt"
        Me.BtnCasTxt.Size = New System.Drawing.Size(23, 22)
        Me.BtnCasTxt.Text = "ToolStripButton1"
        Me.BtnCasTxt.ToolTipText = "Casella di testo"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(6, 25)
        '
        'BtnFontFormat
        '
        Me.BtnFontFormat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnFontFormat.Image = CType(resources.GetObject("BtnFontFormat.Image"), System.Drawing.Image)
        Me.BtnFontFormat.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnFontFormat.Name = "BtnFontFormat"
        Me.BtnFontFormat.Size = New System.Drawing.Size(23, 22)
        Me.BtnFontFormat.Text = "ToolStripButton1"
        Me.BtnFontFormat.ToolTipText = "Formato carattere"
        '
        'BtnFontColor
        '
        Me.BtnFontColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnFontColor.Image = CType(resources.GetObject("BtnFontColor.Image"), System.Drawing.Image)
        Me.BtnFontColor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnFontColor.Name = "BtnFontColor"
        Me.BtnFontColor.Size = New System.Drawing.Size(23, 22)
        Me.BtnFontColor.Text = "ToolStripButton2"
        Me.BtnFontColor.ToolTipText = "Colore del testo"
        '
        'BtnFontSfondo
        '
        Me.BtnFontSfondo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnFontSfondo.Image = CType(resources.GetObject("BtnFontSfondo.Image"), System.Drawing.Image)
        Me.BtnFontSfondo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnFontSfondo.Name = "BtnFontSfondo"
        Me.BtnFontSfondo.Size = New System.Drawing.Size(23, 22)
        Me.BtnFontSfondo.Text = "ToolStripButton3"
        Me.BtnFontSfondo.ToolTipText = "Colore di sfondo del testo"
        '
        '_contextMenu_Text
        '
        Me._contextMenu_Text.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuItem_contextMenu_Text_Cut, Me._mnuItem_contextMenu_Text_Copy, Me._mnuItem_contextMenu_Text_Paste, Me.ContextMenu_Text_Character, Me.ContextMenu_Text_Paragraph, Me.ContextMenu_Text_BulletsAndNumbering, Me.menuItem1, Me.ContextMenu_Text_InsertTable, Me._mnuItem_contextMenu_Text_MergeCells, Me._mnuItem_contextMenu_Text_SplitCells, Me._mnuItem_contextMenu_Text_TableProperties})
        Me._contextMenu_Text.Name = "ContextMenu_Text"
        Me._contextMenu_Text.Size = New System.Drawing.Size(214, 230)
        '
        '_mnuItem_contextMenu_Text_Cut
        '
        Me._mnuItem_contextMenu_Text_Cut.MergeIndex = 0
        Me._mnuItem_contextMenu_Text_Cut.Name = "_mnuItem_contextMenu_Text_Cut"
        Me._mnuItem_contextMenu_Text_Cut.Size = New System.Drawing.Size(213, 22)
        Me._mnuItem_contextMenu_Text_Cut.Text = "&Taglia"
        '
        '_mnuItem_contextMenu_Text_Copy
        '
        Me._mnuItem_contextMenu_Text_Copy.MergeIndex = 1
        Me._mnuItem_contextMenu_Text_Copy.Name = "_mnuItem_contextMenu_Text_Copy"
        Me._mnuItem_contextMenu_Text_Copy.Size = New System.Drawing.Size(213, 22)
        Me._mnuItem_contextMenu_Text_Copy.Text = "&Copia"
        '
        '_mnuItem_contextMenu_Text_Paste
        '
        Me._mnuItem_contextMenu_Text_Paste.MergeIndex = 2
        Me._mnuItem_contextMenu_Text_Paste.Name = "_mnuItem_contextMenu_Text_Paste"
        Me._mnuItem_contextMenu_Text_Paste.Size = New System.Drawing.Size(213, 22)
        Me._mnuItem_contextMenu_Text_Paste.Text = "&Incolla"
        '
        'ContextMenu_Text_Character
        '
        Me.ContextMenu_Text_Character.MergeIndex = 4
        Me.ContextMenu_Text_Character.Name = "ContextMenu_Text_Character"
        Me.ContextMenu_Text_Character.Size = New System.Drawing.Size(213, 22)
        Me.ContextMenu_Text_Character.Text = "C&arattere..."
        '
        'ContextMenu_Text_Paragraph
        '
        Me.ContextMenu_Text_Paragraph.MergeIndex = 5
        Me.ContextMenu_Text_Paragraph.Name = "ContextMenu_Text_Paragraph"
        Me.ContextMenu_Text_Paragraph.Size = New System.Drawing.Size(213, 22)
        Me.ContextMenu_Text_Paragraph.Text = "Pa&ragrafo..."
        '
        'ContextMenu_Text_BulletsAndNumbering
        '
        Me.ContextMenu_Text_BulletsAndNumbering.MergeIndex = 6
        Me.ContextMenu_Text_BulletsAndNumbering.Name = "ContextMenu_Text_BulletsAndNumbering"
        Me.ContextMenu_Text_BulletsAndNumbering.Size = New System.Drawing.Size(213, 22)
        Me.ContextMenu_Text_BulletsAndNumbering.Text = "Elenchi puntati e &numerati"
        '
        'menuItem1
        '
        Me.menuItem1.MergeIndex = 7
        Me.menuItem1.Name = "menuItem1"
        Me.menuItem1.Size = New System.Drawing.Size(210, 6)
        '
        'ContextMenu_Text_InsertTable
        '
        Me.ContextMenu_Text_InsertTable.MergeIndex = 8
        Me.ContextMenu_Text_InsertTable.Name = "ContextMenu_Text_InsertTable"
        Me.ContextMenu_Text_InsertTable.Size = New System.Drawing.Size(213, 22)
        Me.ContextMenu_Text_InsertTable.Text = "Inserisci &Tabella"
        '
        '_mnuItem_contextMenu_Text_MergeCells
        '
        Me._mnuItem_contextMenu_Text_MergeCells.Name = "_mnuItem_contextMenu_Text_MergeCells"
        Me._mnuItem_contextMenu_Text_MergeCells.Size = New System.Drawing.Size(213, 22)
        Me._mnuItem_contextMenu_Text_MergeCells.Text = "&Unisci celle"
        '
        '_mnuItem_contextMenu_Text_SplitCells
        '
        Me._mnuItem_contextMenu_Text_SplitCells.Name = "_mnuItem_contextMenu_Text_SplitCells"
        Me._mnuItem_contextMenu_Text_SplitCells.Size = New System.Drawing.Size(213, 22)
        Me._mnuItem_contextMenu_Text_SplitCells.Text = "&Dividi celle"
        '
        '_mnuItem_contextMenu_Text_TableProperties
        '
        Me._mnuItem_contextMenu_Text_TableProperties.MergeIndex = 9
        Me._mnuItem_contextMenu_Text_TableProperties.Name = "_mnuItem_contextMenu_Text_TableProperties"
        Me._mnuItem_contextMenu_Text_TableProperties.Size = New System.Drawing.Size(213, 22)
        Me._mnuItem_contextMenu_Text_TableProperties.Text = "Proprietà Ta&bella"
        '
        '_contextMenu_TextFrames
        '
        Me._contextMenu_TextFrames.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuItem_contextMenu_TextFrames_Cut, Me._mnuItem_contextMenu_TextFrames_Copy, Me._mnuItem_contextMenu_TextFrames_Paste})
        Me._contextMenu_TextFrames.Name = "ContextMenu_TextFrames"
        Me._contextMenu_TextFrames.Size = New System.Drawing.Size(110, 70)
        '
        '_mnuItem_contextMenu_TextFrames_Cut
        '
        Me._mnuItem_contextMenu_TextFrames_Cut.MergeIndex = 0
        Me._mnuItem_contextMenu_TextFrames_Cut.Name = "_mnuItem_contextMenu_TextFrames_Cut"
        Me._mnuItem_contextMenu_TextFrames_Cut.Size = New System.Drawing.Size(109, 22)
        Me._mnuItem_contextMenu_TextFrames_Cut.Text = "&Taglia"
        '
        '_mnuItem_contextMenu_TextFrames_Copy
        '
        Me._mnuItem_contextMenu_TextFrames_Copy.MergeIndex = 1
        Me._mnuItem_contextMenu_TextFrames_Copy.Name = "_mnuItem_contextMenu_TextFrames_Copy"
        Me._mnuItem_contextMenu_TextFrames_Copy.Size = New System.Drawing.Size(109, 22)
        Me._mnuItem_contextMenu_TextFrames_Copy.Text = "&Copia"
        '
        '_mnuItem_contextMenu_TextFrames_Paste
        '
        Me._mnuItem_contextMenu_TextFrames_Paste.MergeIndex = 2
        Me._mnuItem_contextMenu_TextFrames_Paste.Name = "_mnuItem_contextMenu_TextFrames_Paste"
        Me._mnuItem_contextMenu_TextFrames_Paste.Size = New System.Drawing.Size(109, 22)
        Me._mnuItem_contextMenu_TextFrames_Paste.Text = "&Incolla"
        '
        '_contextMenu_Images
        '
        Me._contextMenu_Images.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuItem_contextMenu_Images_Cut, Me._mnuItem_contextMenu_Images_Copy, Me._mnuItem_contextMenu_Images_Paste, Me.menuItem2, Me._mnuItem_contextMenu_Images_bringToFront, Me._mnuItem_contextMenu_Images_sendToBack, Me._toolStripSep_contextMenu_images_belowZOrder, Me._mnuItem_contextMenu_Images_textWrapping, Me.toolStripSeparator5, Me.ContextMenu_Images_FormatImage})
        Me._contextMenu_Images.Name = "ContextMenu_Images"
        Me._contextMenu_Images.Size = New System.Drawing.Size(186, 176)
        '
        '_mnuItem_contextMenu_Images_Cut
        '
        Me._mnuItem_contextMenu_Images_Cut.MergeIndex = 0
        Me._mnuItem_contextMenu_Images_Cut.Name = "_mnuItem_contextMenu_Images_Cut"
        Me._mnuItem_contextMenu_Images_Cut.Size = New System.Drawing.Size(185, 22)
        Me._mnuItem_contextMenu_Images_Cut.Text = "&Taglia"
        '
        '_mnuItem_contextMenu_Images_Copy
        '
        Me._mnuItem_contextMenu_Images_Copy.MergeIndex = 1
        Me._mnuItem_contextMenu_Images_Copy.Name = "_mnuItem_contextMenu_Images_Copy"
        Me._mnuItem_contextMenu_Images_Copy.Size = New System.Drawing.Size(185, 22)
        Me._mnuItem_contextMenu_Images_Copy.Text = "&Copia"
        '
        '_mnuItem_contextMenu_Images_Paste
        '
        Me._mnuItem_contextMenu_Images_Paste.MergeIndex = 2
        Me._mnuItem_contextMenu_Images_Paste.Name = "_mnuItem_contextMenu_Images_Paste"
        Me._mnuItem_contextMenu_Images_Paste.Size = New System.Drawing.Size(185, 22)
        Me._mnuItem_contextMenu_Images_Paste.Text = "&Incolla"
        '
        'menuItem2
        '
        Me.menuItem2.MergeIndex = 3
        Me.menuItem2.Name = "menuItem2"
        Me.menuItem2.Size = New System.Drawing.Size(182, 6)
        '
        '_mnuItem_contextMenu_Images_bringToFront
        '
        Me._mnuItem_contextMenu_Images_bringToFront.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuItem_contextMenu_Images_bringToFront_bringToFront, Me._mnuItem_contextMenu_Images_bringToFront_bringForward, Me._mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText})
        Me._mnuItem_contextMenu_Images_bringToFront.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_bringToFront.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_bringToFront.Name = "_mnuItem_contextMenu_Images_bringToFront"
        Me._mnuItem_contextMenu_Images_bringToFront.Size = New System.Drawing.Size(185, 22)
        Me._mnuItem_contextMenu_Images_bringToFront.Text = "Bring to Front"
        '
        '_mnuItem_contextMenu_Images_bringToFront_bringToFront
        '
        Me._mnuItem_contextMenu_Images_bringToFront_bringToFront.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_bringToFront_bringToFront.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_bringToFront_bringToFront.Name = "_mnuItem_contextMenu_Images_bringToFront_bringToFront"
        Me._mnuItem_contextMenu_Images_bringToFront_bringToFront.Size = New System.Drawing.Size(184, 22)
        Me._mnuItem_contextMenu_Images_bringToFront_bringToFront.Text = "Bring to Front"
        '
        '_mnuItem_contextMenu_Images_bringToFront_bringForward
        '
        Me._mnuItem_contextMenu_Images_bringToFront_bringForward.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_bringToFront_bringForward.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_bringToFront_bringForward.Name = "_mnuItem_contextMenu_Images_bringToFront_bringForward"
        Me._mnuItem_contextMenu_Images_bringToFront_bringForward.Size = New System.Drawing.Size(184, 22)
        Me._mnuItem_contextMenu_Images_bringToFront_bringForward.Text = "Bring Forward"
        '
        '_mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText
        '
        Me._mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText.Name = "_mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText"
        Me._mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText.Size = New System.Drawing.Size(184, 22)
        Me._mnuItem_contextMenu_Images_bringToFront_bringInFrontOfText.Text = "Bring in Front of Text"
        '
        '_mnuItem_contextMenu_Images_sendToBack
        '
        Me._mnuItem_contextMenu_Images_sendToBack.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuItem_contextMenu_Images_sendToBack_sendToBack, Me._mnuItem_contextMenu_Images_sendToBack_sendBackward, Me._mnuItem_contextMenu_Images_sendToBack_sendBehindText})
        Me._mnuItem_contextMenu_Images_sendToBack.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_sendToBack.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_sendToBack.Name = "_mnuItem_contextMenu_Images_sendToBack"
        Me._mnuItem_contextMenu_Images_sendToBack.Size = New System.Drawing.Size(185, 22)
        Me._mnuItem_contextMenu_Images_sendToBack.Text = "Send to Back"
        '
        '_mnuItem_contextMenu_Images_sendToBack_sendToBack
        '
        Me._mnuItem_contextMenu_Images_sendToBack_sendToBack.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_sendToBack_sendToBack.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_sendToBack_sendToBack.Name = "_mnuItem_contextMenu_Images_sendToBack_sendToBack"
        Me._mnuItem_contextMenu_Images_sendToBack_sendToBack.Size = New System.Drawing.Size(164, 22)
        Me._mnuItem_contextMenu_Images_sendToBack_sendToBack.Text = "Send to Back"
        '
        '_mnuItem_contextMenu_Images_sendToBack_sendBackward
        '
        Me._mnuItem_contextMenu_Images_sendToBack_sendBackward.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_sendToBack_sendBackward.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_sendToBack_sendBackward.Name = "_mnuItem_contextMenu_Images_sendToBack_sendBackward"
        Me._mnuItem_contextMenu_Images_sendToBack_sendBackward.Size = New System.Drawing.Size(164, 22)
        Me._mnuItem_contextMenu_Images_sendToBack_sendBackward.Text = "Send Backward"
        '
        '_mnuItem_contextMenu_Images_sendToBack_sendBehindText
        '
        Me._mnuItem_contextMenu_Images_sendToBack_sendBehindText.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_sendToBack_sendBehindText.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_sendToBack_sendBehindText.Name = "_mnuItem_contextMenu_Images_sendToBack_sendBehindText"
        Me._mnuItem_contextMenu_Images_sendToBack_sendBehindText.Size = New System.Drawing.Size(164, 22)
        Me._mnuItem_contextMenu_Images_sendToBack_sendBehindText.Text = "Send Behind Text"
        '
        '_toolStripSep_contextMenu_images_belowZOrder
        '
        Me._toolStripSep_contextMenu_images_belowZOrder.Name = "_toolStripSep_contextMenu_images_belowZOrder"
        Me._toolStripSep_contextMenu_images_belowZOrder.Size = New System.Drawing.Size(182, 6)
        '
        '_mnuItem_contextMenu_Images_textWrapping
        '
        Me._mnuItem_contextMenu_Images_textWrapping.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuItem_contextMenu_Images_textWrapping_inLineWithText, Me._mnuItem_contextMenu_Images_textWrapping_topAndBottom, Me._mnuItem_contextMenu_Images_textWrapping_square, Me._mnuItem_contextMenu_Images_textWrapping_behindText, Me._mnuItem_contextMenu_Images_textWrapping_inFrontOfText})
        Me._mnuItem_contextMenu_Images_textWrapping.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_textWrapping.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_textWrapping.Name = "_mnuItem_contextMenu_Images_textWrapping"
        Me._mnuItem_contextMenu_Images_textWrapping.Size = New System.Drawing.Size(185, 22)
        Me._mnuItem_contextMenu_Images_textWrapping.Text = "Text Wrapping"
        '
        '_mnuItem_contextMenu_Images_textWrapping_inLineWithText
        '
        Me._mnuItem_contextMenu_Images_textWrapping_inLineWithText.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_textWrapping_inLineWithText.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_textWrapping_inLineWithText.Name = "_mnuItem_contextMenu_Images_textWrapping_inLineWithText"
        Me._mnuItem_contextMenu_Images_textWrapping_inLineWithText.Size = New System.Drawing.Size(160, 22)
        Me._mnuItem_contextMenu_Images_textWrapping_inLineWithText.Text = "In Line with Text"
        '
        '_mnuItem_contextMenu_Images_textWrapping_topAndBottom
        '
        Me._mnuItem_contextMenu_Images_textWrapping_topAndBottom.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_textWrapping_topAndBottom.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_textWrapping_topAndBottom.Name = "_mnuItem_contextMenu_Images_textWrapping_topAndBottom"
        Me._mnuItem_contextMenu_Images_textWrapping_topAndBottom.Size = New System.Drawing.Size(160, 22)
        Me._mnuItem_contextMenu_Images_textWrapping_topAndBottom.Text = "Top and Bottom"
        '
        '_mnuItem_contextMenu_Images_textWrapping_square
        '
        Me._mnuItem_contextMenu_Images_textWrapping_square.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_textWrapping_square.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_textWrapping_square.Name = "_mnuItem_contextMenu_Images_textWrapping_square"
        Me._mnuItem_contextMenu_Images_textWrapping_square.Size = New System.Drawing.Size(160, 22)
        Me._mnuItem_contextMenu_Images_textWrapping_square.Text = "Square"
        '
        '_mnuItem_contextMenu_Images_textWrapping_behindText
        '
        Me._mnuItem_contextMenu_Images_textWrapping_behindText.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_textWrapping_behindText.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_textWrapping_behindText.Name = "_mnuItem_contextMenu_Images_textWrapping_behindText"
        Me._mnuItem_contextMenu_Images_textWrapping_behindText.Size = New System.Drawing.Size(160, 22)
        Me._mnuItem_contextMenu_Images_textWrapping_behindText.Text = "Behind Text"
        '
        '_mnuItem_contextMenu_Images_textWrapping_inFrontOfText
        '
        Me._mnuItem_contextMenu_Images_textWrapping_inFrontOfText.Image = CType(resources.GetObject("_mnuItem_contextMenu_Images_textWrapping_inFrontOfText.Image"), System.Drawing.Image)
        Me._mnuItem_contextMenu_Images_textWrapping_inFrontOfText.Name = "_mnuItem_contextMenu_Images_textWrapping_inFrontOfText"
        Me._mnuItem_contextMenu_Images_textWrapping_inFrontOfText.Size = New System.Drawing.Size(160, 22)
        Me._mnuItem_contextMenu_Images_textWrapping_inFrontOfText.Text = "In Front of Text"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.MergeIndex = 3
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(182, 6)
        '
        'ContextMenu_Images_FormatImage
        '
        Me.ContextMenu_Images_FormatImage.MergeIndex = 4
        Me.ContextMenu_Images_FormatImage.Name = "ContextMenu_Images_FormatImage"
        Me.ContextMenu_Images_FormatImage.Size = New System.Drawing.Size(185, 22)
        Me.ContextMenu_Images_FormatImage.Text = "Formato &Immagine..."
        '
        'PanelPregeo
        '
        Me.PanelPregeo.BackColor = System.Drawing.SystemColors.Control
        Me.PanelPregeo.Controls.Add(Me.BtnElimRel)
        Me.PanelPregeo.Controls.Add(Me.BtnInsertBlocco)
        Me.PanelPregeo.Controls.Add(Me.BtnElimBlocco)
        Me.PanelPregeo.Controls.Add(Me.BtnModifBlocco)
        Me.PanelPregeo.Controls.Add(Me.BtnAggBlocco)
        Me.PanelPregeo.Controls.Add(Me.TxtBlocco)
        Me.PanelPregeo.Controls.Add(Me.BtnConfRel)
        Me.PanelPregeo.Controls.Add(Me.LblTit1)
        Me.PanelPregeo.Controls.Add(Me.ListBlocchi)
        Me.PanelPregeo.Location = New System.Drawing.Point(970, 6)
        Me.PanelPregeo.Name = "PanelPregeo"
        Me.PanelPregeo.Size = New System.Drawing.Size(200, 385)
        Me.PanelPregeo.TabIndex = 3
        Me.PanelPregeo.Visible = False
        '
        'BtnElimRel
        '
        Me.BtnElimRel.Image = CType(resources.GetObject("BtnElimRel.Image"), System.Drawing.Image)
        Me.BtnElimRel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnElimRel.Location = New System.Drawing.Point(3, 351)
        Me.BtnElimRel.Name = "BtnElimRel"
        Me.BtnElimRel.Size = New System.Drawing.Size(194, 30)
        Me.BtnElimRel.TabIndex = 39
        Me.BtnElimRel.Text = "Elimina relazione "
        Me.BtnElimRel.UseVisualStyleBackColor = True
        '
        'BtnInsertBlocco
        '
        Me.BtnInsertBlocco.Image = CType(resources.GetObject("BtnInsertBlocco.Image"), System.Drawing.Image)
        Me.BtnInsertBlocco.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInsertBlocco.Location = New System.Drawing.Point(3, 255)
        Me.BtnInsertBlocco.Name = "BtnInsertBlocco"
        Me.BtnInsertBlocco.Size = New System.Drawing.Size(194, 30)
        Me.BtnInsertBlocco.TabIndex = 38
        Me.BtnInsertBlocco.Text = "Inserisci blocco"
        Me.BtnInsertBlocco.UseVisualStyleBackColor = True
        '
        'BtnElimBlocco
        '
        Me.BtnElimBlocco.Location = New System.Drawing.Point(133, 60)
        Me.BtnElimBlocco.Name = "BtnElimBlocco"
        Me.BtnElimBlocco.Size = New System.Drawing.Size(65, 30)
        Me.BtnElimBlocco.TabIndex = 37
        Me.BtnElimBlocco.Text = "Cancella"
        Me.BtnElimBlocco.UseVisualStyleBackColor = True
        '
        'BtnModifBlocco
        '
        Me.BtnModifBlocco.Location = New System.Drawing.Point(68, 60)
        Me.BtnModifBlocco.Name = "BtnModifBlocco"
        Me.BtnModifBlocco.Size = New System.Drawing.Size(65, 30)
        Me.BtnModifBlocco.TabIndex = 36
        Me.BtnModifBlocco.Text = "Modifica"
        Me.BtnModifBlocco.UseVisualStyleBackColor = True
        '
        'BtnAggBlocco
        '
        Me.BtnAggBlocco.Location = New System.Drawing.Point(3, 60)
        Me.BtnAggBlocco.Name = "BtnAggBlocco"
        Me.BtnAggBlocco.Size = New System.Drawing.Size(65, 30)
        Me.BtnAggBlocco.TabIndex = 35
        Me.BtnAggBlocco.Text = "Aggiungi"
        Me.BtnAggBlocco.UseVisualStyleBackColor = True
        '
        'TxtBlocco
        '
        Me.TxtBlocco.Location = New System.Drawing.Point(3, 90)
        Me.TxtBlocco.Multiline = True
        Me.TxtBlocco.Name = "TxtBlocco"
        Me.TxtBlocco.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtBlocco.Size = New System.Drawing.Size(194, 159)
        Me.TxtBlocco.TabIndex = 34
        '
        'BtnConfRel
        '
        Me.BtnConfRel.Image = CType(resources.GetObject("BtnConfRel.Image"), System.Drawing.Image)
        Me.BtnConfRel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConfRel.Location = New System.Drawing.Point(3, 315)
        Me.BtnConfRel.Name = "BtnConfRel"
        Me.BtnConfRel.Size = New System.Drawing.Size(194, 30)
        Me.BtnConfRel.TabIndex = 33
        Me.BtnConfRel.Text = "Conferma relazione "
        Me.BtnConfRel.UseVisualStyleBackColor = True
        '
        'LblTit1
        '
        Me.LblTit1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit1.Location = New System.Drawing.Point(2, 19)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Size = New System.Drawing.Size(196, 15)
        Me.LblTit1.TabIndex = 32
        Me.LblTit1.Text = "Lista dei blocchi relazione :"
        '
        'ListBlocchi
        '
        Me.ListBlocchi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListBlocchi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ListBlocchi.FormattingEnabled = True
        Me.ListBlocchi.Location = New System.Drawing.Point(3, 37)
        Me.ListBlocchi.Name = "ListBlocchi"
        Me.ListBlocchi.Size = New System.Drawing.Size(194, 21)
        Me.ListBlocchi.TabIndex = 0
        '
        'PanelConfini
        '
        Me.PanelConfini.Controls.Add(Me.LblInfoCampo)
        Me.PanelConfini.Controls.Add(Me.BtnAnnulla)
        Me.PanelConfini.Controls.Add(Me.BtnConfRelConfini)
        Me.PanelConfini.Controls.Add(Me.BtnInsertCampo)
        Me.PanelConfini.Controls.Add(Me.ListaCampiRel)
        Me.PanelConfini.Controls.Add(Me.Label1)
        Me.PanelConfini.Location = New System.Drawing.Point(970, 399)
        Me.PanelConfini.Name = "PanelConfini"
        Me.PanelConfini.Size = New System.Drawing.Size(200, 255)
        Me.PanelConfini.TabIndex = 4
        Me.PanelConfini.Visible = False
        '
        'LblInfoCampo
        '
        Me.LblInfoCampo.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoCampo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoCampo.Location = New System.Drawing.Point(5, 61)
        Me.LblInfoCampo.Name = "LblInfoCampo"
        Me.LblInfoCampo.Size = New System.Drawing.Size(192, 80)
        Me.LblInfoCampo.TabIndex = 42
        Me.LblInfoCampo.Text = "Informazioni sul campo selezionato"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(5, 217)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(194, 30)
        Me.BtnAnnulla.TabIndex = 41
        Me.BtnAnnulla.Text = "Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnConfRelConfini
        '
        Me.BtnConfRelConfini.Image = CType(resources.GetObject("BtnConfRelConfini.Image"), System.Drawing.Image)
        Me.BtnConfRelConfini.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConfRelConfini.Location = New System.Drawing.Point(5, 181)
        Me.BtnConfRelConfini.Name = "BtnConfRelConfini"
        Me.BtnConfRelConfini.Size = New System.Drawing.Size(194, 30)
        Me.BtnConfRelConfini.TabIndex = 40
        Me.BtnConfRelConfini.Text = "Salva relazione "
        Me.BtnConfRelConfini.UseVisualStyleBackColor = True
        '
        'BtnInsertCampo
        '
        Me.BtnInsertCampo.Image = CType(resources.GetObject("BtnInsertCampo.Image"), System.Drawing.Image)
        Me.BtnInsertCampo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInsertCampo.Location = New System.Drawing.Point(5, 145)
        Me.BtnInsertCampo.Name = "BtnInsertCampo"
        Me.BtnInsertCampo.Size = New System.Drawing.Size(194, 30)
        Me.BtnInsertCampo.TabIndex = 39
        Me.BtnInsertCampo.Text = "Inserisci campo"
        Me.BtnInsertCampo.UseVisualStyleBackColor = True
        '
        'ListaCampiRel
        '
        Me.ListaCampiRel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaCampiRel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ListaCampiRel.FormattingEnabled = True
        Me.ListaCampiRel.Location = New System.Drawing.Point(3, 37)
        Me.ListaCampiRel.Name = "ListaCampiRel"
        Me.ListaCampiRel.Size = New System.Drawing.Size(194, 21)
        Me.ListaCampiRel.TabIndex = 34
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(2, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(196, 15)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "Lista dei campi variabili :"
        '
        'PanelIndice
        '
        Me.PanelIndice.BackColor = System.Drawing.SystemColors.Control
        Me.PanelIndice.Controls.Add(Me.TreeIndice)
        Me.PanelIndice.Location = New System.Drawing.Point(1176, 6)
        Me.PanelIndice.Name = "PanelIndice"
        Me.PanelIndice.Size = New System.Drawing.Size(225, 534)
        Me.PanelIndice.TabIndex = 5
        '
        'TreeIndice
        '
        Me.TreeIndice.ItemHeight = 22
        Me.TreeIndice.Location = New System.Drawing.Point(3, 19)
        Me.TreeIndice.Name = "TreeIndice"
        Me.TreeIndice.Size = New System.Drawing.Size(219, 512)
        Me.TreeIndice.TabIndex = 0
        '
        'ImgListIndice
        '
        Me.ImgListIndice.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgListIndice.Images.Add("icn7", CType(resources.GetObject("icn7.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn10", CType(resources.GetObject("icn10.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn3", CType(resources.GetObject("icn3.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn1", CType(resources.GetObject("icn1.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn2", CType(resources.GetObject("icn2.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn4", CType(resources.GetObject("icn4.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn5", CType(resources.GetObject("icn5.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn6", CType(resources.GetObject("icn6.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn9", CType(resources.GetObject("icn9.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn14", CType(resources.GetObject("icn14.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn16", CType(resources.GetObject("icn16.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn15", CType(resources.GetObject("icn15.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn13", CType(resources.GetObject("icn13.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn17", CType(resources.GetObject("icn17.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn12", CType(resources.GetObject("icn12.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn11", CType(resources.GetObject("icn11.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn8", CType(resources.GetObject("icn8.Image"), System.Drawing.Image))
        Me.ImgListIndice.Images.Add("icn18", CType(resources.GetObject("icn18.Image"), System.Drawing.Image))
        '
        'frmEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1406, 663)
        Me.Controls.Add(Me.PanelIndice)
        Me.Controls.Add(Me.PanelConfini)
        Me.Controls.Add(Me.PanelPregeo)
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drasanex Editor"
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.RightToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.RightToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me._menuStrip.ResumeLayout(False)
        Me._menuStrip.PerformLayout()
        Me._toolStrip.ResumeLayout(False)
        Me._toolStrip.PerformLayout()
        Me.ToolStripFont.ResumeLayout(False)
        Me.ToolStripFont.PerformLayout()
        Me._contextMenu_Text.ResumeLayout(False)
        Me._contextMenu_TextFrames.ResumeLayout(False)
        Me._contextMenu_Images.ResumeLayout(False)
        Me.PanelPregeo.ResumeLayout(False)
        Me.PanelPregeo.PerformLayout()
        Me.PanelConfini.ResumeLayout(False)
        Me.PanelIndice.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
