<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTest))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsiSave = New System.Windows.Forms.ToolStripButton()
        Me.tsiUndo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsiFilters = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsiAlpha = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator8 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaAmount = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator9 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator10 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiAlphaMask = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator1 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaMaskAlphaColor = New ImageFilters.tsiColorPicker()
        Me.MenuTextSeperator2 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaMaskSolidColor = New ImageFilters.tsiColorPicker()
        Me.MenuTextSeperator4 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaMaskPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator3 = New ImageFilters.MenuTextSeperator()
        Me.tsiAlphaMaskGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiBrightness = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator11 = New ImageFilters.MenuTextSeperator()
        Me.tsiBrightnessAmount = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator12 = New ImageFilters.MenuTextSeperator()
        Me.tsiBrightnessPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator13 = New ImageFilters.MenuTextSeperator()
        Me.tsiBrightnessGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiDropShadow = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator17 = New ImageFilters.MenuTextSeperator()
        Me.tsiDropShadowDepth = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator18 = New ImageFilters.MenuTextSeperator()
        Me.tsiDropShadowBlur = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator19 = New ImageFilters.MenuTextSeperator()
        Me.tsiDropShadowColor = New ImageFilters.tsiColorPicker()
        Me.tsiDropShadowTrans = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator21 = New ImageFilters.MenuTextSeperator()
        Me.tsiDropShadowPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator20 = New ImageFilters.MenuTextSeperator()
        Me.tsiDropShadowGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiEdgeDetection = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiEmboss = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiFontify = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator33 = New ImageFilters.MenuTextSeperator()
        Me.tsiFontifyFontFace = New System.Windows.Forms.ToolStripComboBox()
        Me.tsiFontifyFontSize = New ImageFilters.tsiSlider()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsiFontifyFontBold = New ImageFilters.PersistentToolStripMenuItem()
        Me.tsiFontifyFontItalic = New ImageFilters.PersistentToolStripMenuItem()
        Me.tsiFontifyFontUnderline = New ImageFilters.PersistentToolStripMenuItem()
        Me.tsiFontifyFontStrikeout = New ImageFilters.PersistentToolStripMenuItem()
        Me.MenuTextSeperator36 = New ImageFilters.MenuTextSeperator()
        Me.tsiFontifyColorCount = New ImageFilters.tsiSlider()
        Me.tsiFontifyColorize = New ImageFilters.PersistentToolStripMenuItem()
        Me.MenuTextSeperator34 = New ImageFilters.MenuTextSeperator()
        Me.tsiFontifyPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator35 = New ImageFilters.MenuTextSeperator()
        Me.tsiFontifyGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiGausianBlur = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator5 = New ImageFilters.MenuTextSeperator()
        Me.tsiGausianBlurAmount = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator7 = New ImageFilters.MenuTextSeperator()
        Me.tsiGausianBlurPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator6 = New ImageFilters.MenuTextSeperator()
        Me.tsiGausianBlurGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiGrayScale = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiHSL = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator22 = New ImageFilters.MenuTextSeperator()
        Me.tsiHSLHue = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator23 = New ImageFilters.MenuTextSeperator()
        Me.tsiHSLSaturation = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator24 = New ImageFilters.MenuTextSeperator()
        Me.tsiHSLLuminance = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator25 = New ImageFilters.MenuTextSeperator()
        Me.tsiHSLPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator26 = New ImageFilters.MenuTextSeperator()
        Me.tsiHSLGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiInvert = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiOilPainting = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator27 = New ImageFilters.MenuTextSeperator()
        Me.tsiOilPaintingAmount = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator28 = New ImageFilters.MenuTextSeperator()
        Me.tsiOilPaintingPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator29 = New ImageFilters.MenuTextSeperator()
        Me.tsiOilPaintingGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiStatic = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator14 = New ImageFilters.MenuTextSeperator()
        Me.tsiStaticAmount = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator15 = New ImageFilters.MenuTextSeperator()
        Me.tsiStaticPreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator16 = New ImageFilters.MenuTextSeperator()
        Me.tsiStaticGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsiTwoTone = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTextSeperator30 = New ImageFilters.MenuTextSeperator()
        Me.tsiTwoToneAmount = New ImageFilters.tsiSlider()
        Me.MenuTextSeperator31 = New ImageFilters.MenuTextSeperator()
        Me.tsiTwoTonePreview = New ImageFilters.tsiImage()
        Me.MenuTextSeperator32 = New ImageFilters.MenuTextSeperator()
        Me.tsiTwoToneGo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnConfFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.tsiStats = New System.Windows.Forms.ToolStripLabel()
        Me.bpImage = New ImageFilters.BufferedPanel()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiSave, Me.tsiUndo, Me.ToolStripSeparator1, Me.tsiFilters, Me.ToolStripSeparator3, Me.BtnConfFilter, Me.ToolStripSeparator4, Me.BtnClose})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(784, 39)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsiSave
        '
        Me.tsiSave.AutoToolTip = False
        Me.tsiSave.Enabled = False
        Me.tsiSave.Image = CType(resources.GetObject("tsiSave.Image"), System.Drawing.Image)
        Me.tsiSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsiSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsiSave.Name = "tsiSave"
        Me.tsiSave.Size = New System.Drawing.Size(82, 36)
        Me.tsiSave.Text = "&Esporta"
        '
        'tsiUndo
        '
        Me.tsiUndo.AutoToolTip = False
        Me.tsiUndo.Enabled = False
        Me.tsiUndo.Image = CType(resources.GetObject("tsiUndo.Image"), System.Drawing.Image)
        Me.tsiUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsiUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsiUndo.Name = "tsiUndo"
        Me.tsiUndo.Size = New System.Drawing.Size(84, 36)
        Me.tsiUndo.Text = "&Annulla"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'tsiFilters
        '
        Me.tsiFilters.AutoToolTip = False
        Me.tsiFilters.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiAlpha, Me.tsiAlphaMask, Me.tsiBrightness, Me.tsiDropShadow, Me.tsiEdgeDetection, Me.tsiEmboss, Me.tsiFontify, Me.tsiGausianBlur, Me.tsiGrayScale, Me.tsiHSL, Me.tsiInvert, Me.tsiOilPainting, Me.tsiStatic, Me.tsiTwoTone})
        Me.tsiFilters.Enabled = False
        Me.tsiFilters.Image = CType(resources.GetObject("tsiFilters.Image"), System.Drawing.Image)
        Me.tsiFilters.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsiFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsiFilters.Name = "tsiFilters"
        Me.tsiFilters.Size = New System.Drawing.Size(75, 36)
        Me.tsiFilters.Text = "Filtri"
        '
        'tsiAlpha
        '
        Me.tsiAlpha.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator8, Me.tsiAlphaAmount, Me.MenuTextSeperator9, Me.tsiAlphaPreview, Me.MenuTextSeperator10, Me.tsiAlphaGo})
        Me.tsiAlpha.Name = "tsiAlpha"
        Me.tsiAlpha.Size = New System.Drawing.Size(154, 22)
        Me.tsiAlpha.Text = "Alpha"
        '
        'MenuTextSeperator8
        '
        Me.MenuTextSeperator8.AutoSize = False
        Me.MenuTextSeperator8.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator8.Name = "MenuTextSeperator8"
        Me.MenuTextSeperator8.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator8.Text = "Regola"
        '
        'tsiAlphaAmount
        '
        Me.tsiAlphaAmount.AutoSize = False
        Me.tsiAlphaAmount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiAlphaAmount.Name = "tsiAlphaAmount"
        Me.tsiAlphaAmount.Text = "TsiSlider1"
        Me.tsiAlphaAmount.Value = 50
        '
        'MenuTextSeperator9
        '
        Me.MenuTextSeperator9.AutoSize = False
        Me.MenuTextSeperator9.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator9.Name = "MenuTextSeperator9"
        Me.MenuTextSeperator9.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator9.Text = "Anteprima"
        '
        'tsiAlphaPreview
        '
        Me.tsiAlphaPreview.AutoSize = False
        Me.tsiAlphaPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiAlphaPreview.Image = Nothing
        Me.tsiAlphaPreview.Name = "tsiAlphaPreview"
        Me.tsiAlphaPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator10
        '
        Me.MenuTextSeperator10.AutoSize = False
        Me.MenuTextSeperator10.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator10.Name = "MenuTextSeperator10"
        Me.MenuTextSeperator10.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator10.Text = "Applica filtro"
        '
        'tsiAlphaGo
        '
        Me.tsiAlphaGo.Name = "tsiAlphaGo"
        Me.tsiAlphaGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiAlphaGo.Text = "Applica"
        '
        'tsiAlphaMask
        '
        Me.tsiAlphaMask.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator1, Me.tsiAlphaMaskAlphaColor, Me.MenuTextSeperator2, Me.tsiAlphaMaskSolidColor, Me.MenuTextSeperator4, Me.tsiAlphaMaskPreview, Me.MenuTextSeperator3, Me.tsiAlphaMaskGo})
        Me.tsiAlphaMask.Name = "tsiAlphaMask"
        Me.tsiAlphaMask.Size = New System.Drawing.Size(154, 22)
        Me.tsiAlphaMask.Text = "Alpha Mask"
        '
        'MenuTextSeperator1
        '
        Me.MenuTextSeperator1.AutoSize = False
        Me.MenuTextSeperator1.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator1.Name = "MenuTextSeperator1"
        Me.MenuTextSeperator1.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator1.Text = "Alpha Color:"
        '
        'tsiAlphaMaskAlphaColor
        '
        Me.tsiAlphaMaskAlphaColor.AutoSize = False
        Me.tsiAlphaMaskAlphaColor.Colors = CType(resources.GetObject("tsiAlphaMaskAlphaColor.Colors"), System.Collections.Generic.List(Of System.Drawing.Color))
        Me.tsiAlphaMaskAlphaColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiAlphaMaskAlphaColor.Name = "tsiAlphaMaskAlphaColor"
        Me.tsiAlphaMaskAlphaColor.Persistent = True
        Me.tsiAlphaMaskAlphaColor.SelectedColor = System.Drawing.Color.White
        '
        'MenuTextSeperator2
        '
        Me.MenuTextSeperator2.AutoSize = False
        Me.MenuTextSeperator2.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator2.Name = "MenuTextSeperator2"
        Me.MenuTextSeperator2.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator2.Text = "Solid Color:"
        '
        'tsiAlphaMaskSolidColor
        '
        Me.tsiAlphaMaskSolidColor.AutoSize = False
        Me.tsiAlphaMaskSolidColor.Colors = CType(resources.GetObject("tsiAlphaMaskSolidColor.Colors"), System.Collections.Generic.List(Of System.Drawing.Color))
        Me.tsiAlphaMaskSolidColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiAlphaMaskSolidColor.Name = "tsiAlphaMaskSolidColor"
        Me.tsiAlphaMaskSolidColor.Persistent = True
        Me.tsiAlphaMaskSolidColor.SelectedColor = System.Drawing.Color.Black
        '
        'MenuTextSeperator4
        '
        Me.MenuTextSeperator4.AutoSize = False
        Me.MenuTextSeperator4.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator4.Name = "MenuTextSeperator4"
        Me.MenuTextSeperator4.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator4.Text = "Anteprima"
        '
        'tsiAlphaMaskPreview
        '
        Me.tsiAlphaMaskPreview.AutoSize = False
        Me.tsiAlphaMaskPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiAlphaMaskPreview.Image = Nothing
        Me.tsiAlphaMaskPreview.Name = "tsiAlphaMaskPreview"
        Me.tsiAlphaMaskPreview.Persistent = True
        Me.tsiAlphaMaskPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator3
        '
        Me.MenuTextSeperator3.AutoSize = False
        Me.MenuTextSeperator3.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator3.Name = "MenuTextSeperator3"
        Me.MenuTextSeperator3.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator3.Text = "Applica filtro"
        '
        'tsiAlphaMaskGo
        '
        Me.tsiAlphaMaskGo.Name = "tsiAlphaMaskGo"
        Me.tsiAlphaMaskGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiAlphaMaskGo.Text = "Applica"
        '
        'tsiBrightness
        '
        Me.tsiBrightness.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator11, Me.tsiBrightnessAmount, Me.MenuTextSeperator12, Me.tsiBrightnessPreview, Me.MenuTextSeperator13, Me.tsiBrightnessGo})
        Me.tsiBrightness.Name = "tsiBrightness"
        Me.tsiBrightness.Size = New System.Drawing.Size(154, 22)
        Me.tsiBrightness.Text = "Brightness"
        '
        'MenuTextSeperator11
        '
        Me.MenuTextSeperator11.AutoSize = False
        Me.MenuTextSeperator11.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator11.Name = "MenuTextSeperator11"
        Me.MenuTextSeperator11.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator11.Text = "Regola"
        '
        'tsiBrightnessAmount
        '
        Me.tsiBrightnessAmount.AutoSize = False
        Me.tsiBrightnessAmount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiBrightnessAmount.Minimum = -100
        Me.tsiBrightnessAmount.Name = "tsiBrightnessAmount"
        Me.tsiBrightnessAmount.Text = "TsiSlider1"
        '
        'MenuTextSeperator12
        '
        Me.MenuTextSeperator12.AutoSize = False
        Me.MenuTextSeperator12.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator12.Name = "MenuTextSeperator12"
        Me.MenuTextSeperator12.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator12.Text = "Anteprima"
        '
        'tsiBrightnessPreview
        '
        Me.tsiBrightnessPreview.AutoSize = False
        Me.tsiBrightnessPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiBrightnessPreview.Image = Nothing
        Me.tsiBrightnessPreview.Name = "tsiBrightnessPreview"
        Me.tsiBrightnessPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator13
        '
        Me.MenuTextSeperator13.AutoSize = False
        Me.MenuTextSeperator13.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator13.Name = "MenuTextSeperator13"
        Me.MenuTextSeperator13.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator13.Text = "Applica filtro"
        '
        'tsiBrightnessGo
        '
        Me.tsiBrightnessGo.Name = "tsiBrightnessGo"
        Me.tsiBrightnessGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiBrightnessGo.Text = "Applica"
        '
        'tsiDropShadow
        '
        Me.tsiDropShadow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator17, Me.tsiDropShadowDepth, Me.MenuTextSeperator18, Me.tsiDropShadowBlur, Me.MenuTextSeperator19, Me.tsiDropShadowColor, Me.tsiDropShadowTrans, Me.MenuTextSeperator21, Me.tsiDropShadowPreview, Me.MenuTextSeperator20, Me.tsiDropShadowGo})
        Me.tsiDropShadow.Name = "tsiDropShadow"
        Me.tsiDropShadow.Size = New System.Drawing.Size(154, 22)
        Me.tsiDropShadow.Text = "Drop Shadow"
        '
        'MenuTextSeperator17
        '
        Me.MenuTextSeperator17.AutoSize = False
        Me.MenuTextSeperator17.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator17.Name = "MenuTextSeperator17"
        Me.MenuTextSeperator17.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator17.Text = "Shadow Depth"
        '
        'tsiDropShadowDepth
        '
        Me.tsiDropShadowDepth.AutoSize = False
        Me.tsiDropShadowDepth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiDropShadowDepth.Maximum = 64
        Me.tsiDropShadowDepth.Minimum = 1
        Me.tsiDropShadowDepth.Name = "tsiDropShadowDepth"
        Me.tsiDropShadowDepth.Text = "TsiSlider1"
        Me.tsiDropShadowDepth.Value = 4
        '
        'MenuTextSeperator18
        '
        Me.MenuTextSeperator18.AutoSize = False
        Me.MenuTextSeperator18.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator18.Name = "MenuTextSeperator18"
        Me.MenuTextSeperator18.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator18.Text = "Blur Amount"
        '
        'tsiDropShadowBlur
        '
        Me.tsiDropShadowBlur.AutoSize = False
        Me.tsiDropShadowBlur.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiDropShadowBlur.Maximum = 8
        Me.tsiDropShadowBlur.Minimum = 2
        Me.tsiDropShadowBlur.Name = "tsiDropShadowBlur"
        Me.tsiDropShadowBlur.Text = "TsiSlider2"
        Me.tsiDropShadowBlur.Value = 4
        '
        'MenuTextSeperator19
        '
        Me.MenuTextSeperator19.AutoSize = False
        Me.MenuTextSeperator19.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator19.Name = "MenuTextSeperator19"
        Me.MenuTextSeperator19.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator19.Text = "Shadow Color"
        '
        'tsiDropShadowColor
        '
        Me.tsiDropShadowColor.AutoSize = False
        Me.tsiDropShadowColor.Colors = CType(resources.GetObject("tsiDropShadowColor.Colors"), System.Collections.Generic.List(Of System.Drawing.Color))
        Me.tsiDropShadowColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiDropShadowColor.Name = "tsiDropShadowColor"
        Me.tsiDropShadowColor.Persistent = True
        Me.tsiDropShadowColor.SelectedColor = System.Drawing.Color.Black
        '
        'tsiDropShadowTrans
        '
        Me.tsiDropShadowTrans.AutoSize = False
        Me.tsiDropShadowTrans.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiDropShadowTrans.Name = "tsiDropShadowTrans"
        Me.tsiDropShadowTrans.Text = "TsiSlider1"
        Me.tsiDropShadowTrans.Value = 50
        '
        'MenuTextSeperator21
        '
        Me.MenuTextSeperator21.AutoSize = False
        Me.MenuTextSeperator21.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator21.Name = "MenuTextSeperator21"
        Me.MenuTextSeperator21.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator21.Text = "Anteprima"
        '
        'tsiDropShadowPreview
        '
        Me.tsiDropShadowPreview.AutoSize = False
        Me.tsiDropShadowPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiDropShadowPreview.Image = Nothing
        Me.tsiDropShadowPreview.Name = "tsiDropShadowPreview"
        Me.tsiDropShadowPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator20
        '
        Me.MenuTextSeperator20.AutoSize = False
        Me.MenuTextSeperator20.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator20.Name = "MenuTextSeperator20"
        Me.MenuTextSeperator20.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator20.Text = "Applica filtro"
        '
        'tsiDropShadowGo
        '
        Me.tsiDropShadowGo.Name = "tsiDropShadowGo"
        Me.tsiDropShadowGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiDropShadowGo.Text = "Applica"
        '
        'tsiEdgeDetection
        '
        Me.tsiEdgeDetection.Name = "tsiEdgeDetection"
        Me.tsiEdgeDetection.Size = New System.Drawing.Size(154, 22)
        Me.tsiEdgeDetection.Text = "Edge Detection"
        '
        'tsiEmboss
        '
        Me.tsiEmboss.Name = "tsiEmboss"
        Me.tsiEmboss.Size = New System.Drawing.Size(154, 22)
        Me.tsiEmboss.Text = "Emboss"
        '
        'tsiFontify
        '
        Me.tsiFontify.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator33, Me.tsiFontifyFontFace, Me.tsiFontifyFontSize, Me.ToolStripSeparator2, Me.tsiFontifyFontBold, Me.tsiFontifyFontItalic, Me.tsiFontifyFontUnderline, Me.tsiFontifyFontStrikeout, Me.MenuTextSeperator36, Me.tsiFontifyColorCount, Me.tsiFontifyColorize, Me.MenuTextSeperator34, Me.tsiFontifyPreview, Me.MenuTextSeperator35, Me.tsiFontifyGo})
        Me.tsiFontify.Name = "tsiFontify"
        Me.tsiFontify.Size = New System.Drawing.Size(154, 22)
        Me.tsiFontify.Text = "Fontify"
        '
        'MenuTextSeperator33
        '
        Me.MenuTextSeperator33.AutoSize = False
        Me.MenuTextSeperator33.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator33.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator33.Name = "MenuTextSeperator33"
        Me.MenuTextSeperator33.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator33.Text = "Font"
        '
        'tsiFontifyFontFace
        '
        Me.tsiFontifyFontFace.Name = "tsiFontifyFontFace"
        Me.tsiFontifyFontFace.Size = New System.Drawing.Size(148, 23)
        '
        'tsiFontifyFontSize
        '
        Me.tsiFontifyFontSize.AutoSize = False
        Me.tsiFontifyFontSize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiFontifyFontSize.Maximum = 72
        Me.tsiFontifyFontSize.Minimum = 4
        Me.tsiFontifyFontSize.Name = "tsiFontifyFontSize"
        Me.tsiFontifyFontSize.Text = "TsiSlider1"
        Me.tsiFontifyFontSize.Value = 12
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(209, 6)
        '
        'tsiFontifyFontBold
        '
        Me.tsiFontifyFontBold.CheckOnClick = True
        Me.tsiFontifyFontBold.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tsiFontifyFontBold.Name = "tsiFontifyFontBold"
        Me.tsiFontifyFontBold.Size = New System.Drawing.Size(212, 22)
        Me.tsiFontifyFontBold.Text = "Bold"
        '
        'tsiFontifyFontItalic
        '
        Me.tsiFontifyFontItalic.CheckOnClick = True
        Me.tsiFontifyFontItalic.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Italic)
        Me.tsiFontifyFontItalic.Name = "tsiFontifyFontItalic"
        Me.tsiFontifyFontItalic.Size = New System.Drawing.Size(212, 22)
        Me.tsiFontifyFontItalic.Text = "Italic"
        '
        'tsiFontifyFontUnderline
        '
        Me.tsiFontifyFontUnderline.CheckOnClick = True
        Me.tsiFontifyFontUnderline.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsiFontifyFontUnderline.Name = "tsiFontifyFontUnderline"
        Me.tsiFontifyFontUnderline.Size = New System.Drawing.Size(212, 22)
        Me.tsiFontifyFontUnderline.Text = "Underline"
        '
        'tsiFontifyFontStrikeout
        '
        Me.tsiFontifyFontStrikeout.CheckOnClick = True
        Me.tsiFontifyFontStrikeout.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsiFontifyFontStrikeout.Name = "tsiFontifyFontStrikeout"
        Me.tsiFontifyFontStrikeout.Size = New System.Drawing.Size(212, 22)
        Me.tsiFontifyFontStrikeout.Text = "Strikeout"
        '
        'MenuTextSeperator36
        '
        Me.MenuTextSeperator36.AutoSize = False
        Me.MenuTextSeperator36.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator36.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator36.Name = "MenuTextSeperator36"
        Me.MenuTextSeperator36.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator36.Text = "Color Count"
        '
        'tsiFontifyColorCount
        '
        Me.tsiFontifyColorCount.AutoSize = False
        Me.tsiFontifyColorCount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiFontifyColorCount.Maximum = 255
        Me.tsiFontifyColorCount.Name = "tsiFontifyColorCount"
        Me.tsiFontifyColorCount.Text = "TsiSlider1"
        Me.tsiFontifyColorCount.Value = 255
        '
        'tsiFontifyColorize
        '
        Me.tsiFontifyColorize.Checked = True
        Me.tsiFontifyColorize.CheckOnClick = True
        Me.tsiFontifyColorize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsiFontifyColorize.Name = "tsiFontifyColorize"
        Me.tsiFontifyColorize.Size = New System.Drawing.Size(212, 22)
        Me.tsiFontifyColorize.Text = "Colorize"
        '
        'MenuTextSeperator34
        '
        Me.MenuTextSeperator34.AutoSize = False
        Me.MenuTextSeperator34.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator34.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator34.Name = "MenuTextSeperator34"
        Me.MenuTextSeperator34.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator34.Text = "Anteprima"
        '
        'tsiFontifyPreview
        '
        Me.tsiFontifyPreview.AutoSize = False
        Me.tsiFontifyPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiFontifyPreview.Image = Nothing
        Me.tsiFontifyPreview.Name = "tsiFontifyPreview"
        Me.tsiFontifyPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator35
        '
        Me.MenuTextSeperator35.AutoSize = False
        Me.MenuTextSeperator35.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator35.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator35.Name = "MenuTextSeperator35"
        Me.MenuTextSeperator35.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator35.Text = "Applica filtro"
        '
        'tsiFontifyGo
        '
        Me.tsiFontifyGo.Name = "tsiFontifyGo"
        Me.tsiFontifyGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiFontifyGo.Text = "Applica"
        '
        'tsiGausianBlur
        '
        Me.tsiGausianBlur.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator5, Me.tsiGausianBlurAmount, Me.MenuTextSeperator7, Me.tsiGausianBlurPreview, Me.MenuTextSeperator6, Me.tsiGausianBlurGo})
        Me.tsiGausianBlur.Name = "tsiGausianBlur"
        Me.tsiGausianBlur.Size = New System.Drawing.Size(154, 22)
        Me.tsiGausianBlur.Text = "Gausian Blur"
        '
        'MenuTextSeperator5
        '
        Me.MenuTextSeperator5.AutoSize = False
        Me.MenuTextSeperator5.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator5.Name = "MenuTextSeperator5"
        Me.MenuTextSeperator5.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator5.Text = "Regola"
        '
        'tsiGausianBlurAmount
        '
        Me.tsiGausianBlurAmount.AutoSize = False
        Me.tsiGausianBlurAmount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiGausianBlurAmount.Maximum = 8
        Me.tsiGausianBlurAmount.Minimum = 2
        Me.tsiGausianBlurAmount.Name = "tsiGausianBlurAmount"
        Me.tsiGausianBlurAmount.Text = "TsiSlider1"
        Me.tsiGausianBlurAmount.Value = 4
        '
        'MenuTextSeperator7
        '
        Me.MenuTextSeperator7.AutoSize = False
        Me.MenuTextSeperator7.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator7.Name = "MenuTextSeperator7"
        Me.MenuTextSeperator7.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator7.Text = "Anteprima"
        '
        'tsiGausianBlurPreview
        '
        Me.tsiGausianBlurPreview.AutoSize = False
        Me.tsiGausianBlurPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiGausianBlurPreview.Image = Nothing
        Me.tsiGausianBlurPreview.Name = "tsiGausianBlurPreview"
        Me.tsiGausianBlurPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator6
        '
        Me.MenuTextSeperator6.AutoSize = False
        Me.MenuTextSeperator6.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator6.Name = "MenuTextSeperator6"
        Me.MenuTextSeperator6.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator6.Text = "Applica filtro"
        '
        'tsiGausianBlurGo
        '
        Me.tsiGausianBlurGo.Name = "tsiGausianBlurGo"
        Me.tsiGausianBlurGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiGausianBlurGo.Text = "Applica"
        '
        'tsiGrayScale
        '
        Me.tsiGrayScale.Name = "tsiGrayScale"
        Me.tsiGrayScale.Size = New System.Drawing.Size(154, 22)
        Me.tsiGrayScale.Text = "Gray Scale"
        '
        'tsiHSL
        '
        Me.tsiHSL.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator22, Me.tsiHSLHue, Me.MenuTextSeperator23, Me.tsiHSLSaturation, Me.MenuTextSeperator24, Me.tsiHSLLuminance, Me.MenuTextSeperator25, Me.tsiHSLPreview, Me.MenuTextSeperator26, Me.tsiHSLGo})
        Me.tsiHSL.Name = "tsiHSL"
        Me.tsiHSL.Size = New System.Drawing.Size(154, 22)
        Me.tsiHSL.Text = "HSL"
        '
        'MenuTextSeperator22
        '
        Me.MenuTextSeperator22.AutoSize = False
        Me.MenuTextSeperator22.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator22.Name = "MenuTextSeperator22"
        Me.MenuTextSeperator22.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator22.Text = "Hue"
        '
        'tsiHSLHue
        '
        Me.tsiHSLHue.AutoSize = False
        Me.tsiHSLHue.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiHSLHue.Maximum = 180
        Me.tsiHSLHue.Minimum = -180
        Me.tsiHSLHue.Name = "tsiHSLHue"
        Me.tsiHSLHue.Text = "TsiSlider3"
        '
        'MenuTextSeperator23
        '
        Me.MenuTextSeperator23.AutoSize = False
        Me.MenuTextSeperator23.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator23.Name = "MenuTextSeperator23"
        Me.MenuTextSeperator23.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator23.Text = "Saturation"
        '
        'tsiHSLSaturation
        '
        Me.tsiHSLSaturation.AutoSize = False
        Me.tsiHSLSaturation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiHSLSaturation.Minimum = -100
        Me.tsiHSLSaturation.Name = "tsiHSLSaturation"
        Me.tsiHSLSaturation.Text = "TsiSlider4"
        '
        'MenuTextSeperator24
        '
        Me.MenuTextSeperator24.AutoSize = False
        Me.MenuTextSeperator24.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator24.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator24.Name = "MenuTextSeperator24"
        Me.MenuTextSeperator24.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator24.Text = "Luminance"
        '
        'tsiHSLLuminance
        '
        Me.tsiHSLLuminance.AutoSize = False
        Me.tsiHSLLuminance.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiHSLLuminance.Minimum = -100
        Me.tsiHSLLuminance.Name = "tsiHSLLuminance"
        Me.tsiHSLLuminance.Text = "TsiSlider5"
        '
        'MenuTextSeperator25
        '
        Me.MenuTextSeperator25.AutoSize = False
        Me.MenuTextSeperator25.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator25.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator25.Name = "MenuTextSeperator25"
        Me.MenuTextSeperator25.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator25.Text = "Anteprima"
        '
        'tsiHSLPreview
        '
        Me.tsiHSLPreview.AutoSize = False
        Me.tsiHSLPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiHSLPreview.Image = Nothing
        Me.tsiHSLPreview.Name = "tsiHSLPreview"
        Me.tsiHSLPreview.Text = "TsiImage2"
        '
        'MenuTextSeperator26
        '
        Me.MenuTextSeperator26.AutoSize = False
        Me.MenuTextSeperator26.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator26.Name = "MenuTextSeperator26"
        Me.MenuTextSeperator26.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator26.Text = "Applica filtro"
        '
        'tsiHSLGo
        '
        Me.tsiHSLGo.Name = "tsiHSLGo"
        Me.tsiHSLGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiHSLGo.Text = "Applica"
        '
        'tsiInvert
        '
        Me.tsiInvert.Name = "tsiInvert"
        Me.tsiInvert.Size = New System.Drawing.Size(154, 22)
        Me.tsiInvert.Text = "Invert"
        '
        'tsiOilPainting
        '
        Me.tsiOilPainting.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator27, Me.tsiOilPaintingAmount, Me.MenuTextSeperator28, Me.tsiOilPaintingPreview, Me.MenuTextSeperator29, Me.tsiOilPaintingGo})
        Me.tsiOilPainting.Name = "tsiOilPainting"
        Me.tsiOilPainting.Size = New System.Drawing.Size(154, 22)
        Me.tsiOilPainting.Text = "Oil Painting"
        '
        'MenuTextSeperator27
        '
        Me.MenuTextSeperator27.AutoSize = False
        Me.MenuTextSeperator27.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator27.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator27.Name = "MenuTextSeperator27"
        Me.MenuTextSeperator27.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator27.Text = "Regola"
        '
        'tsiOilPaintingAmount
        '
        Me.tsiOilPaintingAmount.AutoSize = False
        Me.tsiOilPaintingAmount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiOilPaintingAmount.Maximum = 10
        Me.tsiOilPaintingAmount.Minimum = 2
        Me.tsiOilPaintingAmount.Name = "tsiOilPaintingAmount"
        Me.tsiOilPaintingAmount.Text = "TsiSlider1"
        Me.tsiOilPaintingAmount.Value = 4
        '
        'MenuTextSeperator28
        '
        Me.MenuTextSeperator28.AutoSize = False
        Me.MenuTextSeperator28.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator28.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator28.Name = "MenuTextSeperator28"
        Me.MenuTextSeperator28.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator28.Text = "Anteprima"
        '
        'tsiOilPaintingPreview
        '
        Me.tsiOilPaintingPreview.AutoSize = False
        Me.tsiOilPaintingPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiOilPaintingPreview.Image = Nothing
        Me.tsiOilPaintingPreview.Name = "tsiOilPaintingPreview"
        Me.tsiOilPaintingPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator29
        '
        Me.MenuTextSeperator29.AutoSize = False
        Me.MenuTextSeperator29.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator29.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator29.Name = "MenuTextSeperator29"
        Me.MenuTextSeperator29.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator29.Text = "Applica filtro"
        '
        'tsiOilPaintingGo
        '
        Me.tsiOilPaintingGo.Name = "tsiOilPaintingGo"
        Me.tsiOilPaintingGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiOilPaintingGo.Text = "Applica"
        '
        'tsiStatic
        '
        Me.tsiStatic.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator14, Me.tsiStaticAmount, Me.MenuTextSeperator15, Me.tsiStaticPreview, Me.MenuTextSeperator16, Me.tsiStaticGo})
        Me.tsiStatic.Name = "tsiStatic"
        Me.tsiStatic.Size = New System.Drawing.Size(154, 22)
        Me.tsiStatic.Text = "Static"
        '
        'MenuTextSeperator14
        '
        Me.MenuTextSeperator14.AutoSize = False
        Me.MenuTextSeperator14.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator14.Name = "MenuTextSeperator14"
        Me.MenuTextSeperator14.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator14.Text = "Regola"
        '
        'tsiStaticAmount
        '
        Me.tsiStaticAmount.AutoSize = False
        Me.tsiStaticAmount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiStaticAmount.Maximum = 8
        Me.tsiStaticAmount.Minimum = 2
        Me.tsiStaticAmount.Name = "tsiStaticAmount"
        Me.tsiStaticAmount.Text = "TsiSlider1"
        Me.tsiStaticAmount.Value = 4
        '
        'MenuTextSeperator15
        '
        Me.MenuTextSeperator15.AutoSize = False
        Me.MenuTextSeperator15.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator15.Name = "MenuTextSeperator15"
        Me.MenuTextSeperator15.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator15.Text = "Anteprima"
        '
        'tsiStaticPreview
        '
        Me.tsiStaticPreview.AutoSize = False
        Me.tsiStaticPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiStaticPreview.Image = Nothing
        Me.tsiStaticPreview.Name = "tsiStaticPreview"
        Me.tsiStaticPreview.Text = "TsiImage1"
        '
        'MenuTextSeperator16
        '
        Me.MenuTextSeperator16.AutoSize = False
        Me.MenuTextSeperator16.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator16.Name = "MenuTextSeperator16"
        Me.MenuTextSeperator16.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator16.Text = "Applica filtro"
        '
        'tsiStaticGo
        '
        Me.tsiStaticGo.Name = "tsiStaticGo"
        Me.tsiStaticGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiStaticGo.Text = "Applica"
        '
        'tsiTwoTone
        '
        Me.tsiTwoTone.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuTextSeperator30, Me.tsiTwoToneAmount, Me.MenuTextSeperator31, Me.tsiTwoTonePreview, Me.MenuTextSeperator32, Me.tsiTwoToneGo})
        Me.tsiTwoTone.Name = "tsiTwoTone"
        Me.tsiTwoTone.Size = New System.Drawing.Size(154, 22)
        Me.tsiTwoTone.Text = "Two Tone"
        '
        'MenuTextSeperator30
        '
        Me.MenuTextSeperator30.AutoSize = False
        Me.MenuTextSeperator30.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator30.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator30.Name = "MenuTextSeperator30"
        Me.MenuTextSeperator30.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator30.Text = "Regola"
        '
        'tsiTwoToneAmount
        '
        Me.tsiTwoToneAmount.AutoSize = False
        Me.tsiTwoToneAmount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiTwoToneAmount.Maximum = 255
        Me.tsiTwoToneAmount.Name = "tsiTwoToneAmount"
        Me.tsiTwoToneAmount.Text = "TsiSlider1"
        Me.tsiTwoToneAmount.Value = 128
        '
        'MenuTextSeperator31
        '
        Me.MenuTextSeperator31.AutoSize = False
        Me.MenuTextSeperator31.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator31.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator31.Name = "MenuTextSeperator31"
        Me.MenuTextSeperator31.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator31.Text = "Anteprima"
        '
        'tsiTwoTonePreview
        '
        Me.tsiTwoTonePreview.AutoSize = False
        Me.tsiTwoTonePreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.None
        Me.tsiTwoTonePreview.Image = Nothing
        Me.tsiTwoTonePreview.Name = "tsiTwoTonePreview"
        Me.tsiTwoTonePreview.Text = "TsiImage1"
        '
        'MenuTextSeperator32
        '
        Me.MenuTextSeperator32.AutoSize = False
        Me.MenuTextSeperator32.BackColor = System.Drawing.SystemColors.Control
        Me.MenuTextSeperator32.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MenuTextSeperator32.Name = "MenuTextSeperator32"
        Me.MenuTextSeperator32.Size = New System.Drawing.Size(1920, 18)
        Me.MenuTextSeperator32.Text = "Applica filtro"
        '
        'tsiTwoToneGo
        '
        Me.tsiTwoToneGo.Name = "tsiTwoToneGo"
        Me.tsiTwoToneGo.Size = New System.Drawing.Size(212, 22)
        Me.tsiTwoToneGo.Text = "Applica"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'BtnConfFilter
        '
        Me.BtnConfFilter.Image = CType(resources.GetObject("BtnConfFilter.Image"), System.Drawing.Image)
        Me.BtnConfFilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnConfFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnConfFilter.Name = "BtnConfFilter"
        Me.BtnConfFilter.Size = New System.Drawing.Size(124, 36)
        Me.BtnConfFilter.Text = "&Conferma filtro"
        Me.BtnConfFilter.ToolTipText = "Conferma il filtro applicato"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 39)
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(78, 36)
        Me.BtnClose.Text = "C&hiudi"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiStats})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 557)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(784, 25)
        Me.ToolStrip2.TabIndex = 1
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'tsiStats
        '
        Me.tsiStats.Name = "tsiStats"
        Me.tsiStats.Size = New System.Drawing.Size(32, 22)
        Me.tsiStats.Text = "Stats"
        '
        'bpImage
        '
        Me.bpImage.BackColor = System.Drawing.Color.Transparent
        Me.bpImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bpImage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bpImage.Location = New System.Drawing.Point(0, 39)
        Me.bpImage.Name = "bpImage"
        Me.bpImage.Size = New System.Drawing.Size(784, 518)
        Me.bpImage.TabIndex = 0
        '
        'frmTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 582)
        Me.Controls.Add(Me.bpImage)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "frmTest"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestione filtri immagine"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bpImage As ImageFilters.BufferedPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsiFilters As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsiInvert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiAlpha As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiGrayScale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiAlphaMask As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiBrightness As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiHSL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiStatic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiDropShadow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiEmboss As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator1 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaMaskAlphaColor As ImageFilters.tsiColorPicker
    Friend WithEvents MenuTextSeperator2 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaMaskSolidColor As ImageFilters.tsiColorPicker
    Friend WithEvents MenuTextSeperator3 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaMaskGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator4 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaMaskPreview As ImageFilters.tsiImage
    Friend WithEvents tsiGausianBlur As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator5 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiGausianBlurAmount As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator6 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiGausianBlurGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator7 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiGausianBlurPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator8 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaAmount As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator9 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator10 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiAlphaGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator11 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiBrightnessAmount As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator12 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiBrightnessPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator13 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiBrightnessGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator14 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiStaticAmount As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator15 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiStaticPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator16 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiStaticGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator17 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiDropShadowDepth As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator18 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiDropShadowBlur As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator19 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiDropShadowColor As ImageFilters.tsiColorPicker
    Friend WithEvents MenuTextSeperator20 As ImageFilters.MenuTextSeperator
    Friend WithEvents MenuTextSeperator21 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiDropShadowPreview As ImageFilters.tsiImage
    Friend WithEvents tsiDropShadowGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator22 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiHSLHue As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator23 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiHSLSaturation As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator24 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiHSLLuminance As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator25 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiHSLPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator26 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiHSLGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiDropShadowTrans As ImageFilters.tsiSlider
    Friend WithEvents tsiOilPainting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator27 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiOilPaintingAmount As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator28 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiOilPaintingPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator29 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiOilPaintingGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsiStats As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsiUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsiTwoTone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator30 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiTwoToneAmount As ImageFilters.tsiSlider
    Friend WithEvents MenuTextSeperator31 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiTwoTonePreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator32 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiTwoToneGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiFontify As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator33 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiFontifyFontFace As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents MenuTextSeperator34 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiFontifyPreview As ImageFilters.tsiImage
    Friend WithEvents MenuTextSeperator35 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiFontifyGo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTextSeperator36 As ImageFilters.MenuTextSeperator
    Friend WithEvents tsiFontifyColorCount As ImageFilters.tsiSlider
    Friend WithEvents tsiFontifyColorize As ImageFilters.PersistentToolStripMenuItem
    Friend WithEvents tsiFontifyFontUnderline As ImageFilters.PersistentToolStripMenuItem
    Friend WithEvents tsiFontifyFontBold As ImageFilters.PersistentToolStripMenuItem
    Friend WithEvents tsiFontifyFontItalic As ImageFilters.PersistentToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsiFontifyFontSize As ImageFilters.tsiSlider
    Friend WithEvents tsiFontifyFontStrikeout As ImageFilters.PersistentToolStripMenuItem
    Friend WithEvents tsiEdgeDetection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnConfFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BtnClose As System.Windows.Forms.ToolStripButton
End Class
