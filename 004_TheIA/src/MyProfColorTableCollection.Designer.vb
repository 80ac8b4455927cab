Imports Language
Imports ConfigLib

''' <summary>
''' Classe istanziabile che contiene le classi per i colori e i temi della UI.
''' </summary>
Public Class MyProfColorTableCollection
    ''' <summary>
    ''' Classe di creazione di un tema scuro e personalizzato da applicare al menù principale.
    ''' </summary>
    Public Class DarkColorTheme : Inherits ProfessionalColorTable

        Private ClrTemaScuro As Color
        Private ClrTema As Color


        ''' <summary>
        ''' Richiama automaticamente il costruttore per definire i colori personalizzati.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Select Case CInt(ConfigManager.GetSetting("VerPers", "0"))
                Case 0
                    ClrTema = Color.FromArgb(67, 151, 29)
                    ClrTemaScuro = Color.FromArgb(49, 111, 21)
                Case 1
                    ClrTema = Color.FromArgb(123, 131, 235)
                    ClrTemaScuro = Color.FromArgb(80, 89, 201)
                Case 4
                    ClrTema = Color.FromArgb(12, 117, 187)
                    ClrTemaScuro = Color.FromArgb(9, 89, 143)
                Case 5
                    ClrTema = Color.FromArgb(231, 66, 53)
                    ClrTemaScuro = Color.FromArgb(172, 30, 20)
                Case 2
                    ClrTema = Color.FromArgb(67, 151, 29)
                    ClrTemaScuro = Color.FromArgb(49, 111, 21)
                Case Else
                    ClrTema = Color.FromArgb(67, 151, 29)
                    ClrTemaScuro = Color.FromArgb(49, 111, 21)
            End Select
        End Sub

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedGradientBegin
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedGradientEnd
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedGradientMiddle
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Highlight da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedHighlight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedHighlight
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightBorder da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedHighlightBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedHighlightBorder
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedBorder
                Else
                    Return Color.FromArgb(115, 197, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedGradientBegin
                Else
                    Return ClrTema
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedGradientMiddle
                Else
                    Return ClrTema
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedGradientEnd
                Else
                    Return ClrTema
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Highlight da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedHighlight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedHighlight
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightBorder da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedHighlightBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedHighlightBorder
                Else
                    Return Color.FromArgb(115, 197, 255)
                End If
            End Get

        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedBorder
                Else
                    Return Color.FromArgb(51, 153, 255)

                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedGradientBegin
                Else
                    Return ClrTemaScuro
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedGradientMiddle
                Else
                    Return ClrTemaScuro
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedGradientEnd
                Else
                    Return ClrTemaScuro
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Highlight da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedHighlight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedHighlight
                Else
                    Return Color.FromArgb(34, 35, 38)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightBorder da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedHighlightBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedHighlightBorder
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà CheckBackground da utilizzare in una checkbox illuminato.
        ''' </summary>
        Public Overrides ReadOnly Property CheckBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.CheckBackground
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightPressed da utilizzare in un checkbox premuto.
        ''' </summary>
        Public Overrides ReadOnly Property CheckPressedBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.CheckPressedBackground
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If

            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightSelected da utilizzare in un checkbox selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property CheckSelectedBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.CheckSelectedBackground
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per la maniglia.
        ''' </summary>
        Public Overrides ReadOnly Property GripDark() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.GripDark
                Else
                    Return Color.FromArgb(84, 84, 117)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per la maniglia.
        ''' </summary>
        Public Overrides ReadOnly Property GripLight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.GripLight
                Else
                    Return Color.FromArgb(142, 145, 174)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il margine dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginGradientBegin
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il margine dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginGradientMiddle
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If

            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il margine dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginGradientEnd
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definsice la proprietà Begin da utilizzare in un gradiente per il margine alternativo dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginRevealedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginRevealedGradientBegin
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il margine alternativo dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginRevealedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginRevealedGradientMiddle
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il margine alternativo dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginRevealedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginRevealedGradientEnd
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare nel menu generale.
        ''' </summary>
        Public Overrides ReadOnly Property MenuBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then

                    Return MyBase.MenuBorder
                Else
                    Return Color.FromArgb(124, 124, 148)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare in un item del menu.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemBorder
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un item premuto del menu.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemPressedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemPressedGradientBegin
                Else
                    Return Color.FromArgb(240, 240, 240)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un item premuto del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemPressedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemPressedGradientMiddle
                Else
                    Return Color.FromArgb(240, 240, 240)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un item premuto del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemPressedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemPressedGradientEnd
                Else
                    Return Color.FromArgb(240, 240, 240)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Seelcted da utilizzare in un item selezionato del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelected() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemSelected
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per un item selezionato del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelectedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemSelectedGradientBegin
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per un item selezionato del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelectedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemSelectedGradientEnd
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per lo sfondo del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuStripGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuStripGradientBegin
                Else
                    Return Color.FromArgb(79, 92, 121)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per lo sfondo del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuStripGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuStripGradientEnd
                Else
                    Return Color.FromArgb(79, 92, 121)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il buttone di overflow.
        ''' </summary>
        Public Overrides ReadOnly Property OverflowButtonGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.OverflowButtonGradientBegin
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il buttone di overflow.
        ''' </summary>
        Public Overrides ReadOnly Property OverflowButtonGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.OverflowButtonGradientMiddle
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il buttone di overflow.
        ''' </summary>
        Public Overrides ReadOnly Property OverflowButtonGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.OverflowButtonGradientEnd
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente su un pannello.
        ''' </summary>
        Public Overrides ReadOnly Property RaftingContainerGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.RaftingContainerGradientBegin
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente su un pannello.
        ''' </summary>
        Public Overrides ReadOnly Property RaftingContainerGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.RaftingContainerGradientEnd
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definsice la proprietà Dark da utilizzare come colore del separatore.
        ''' </summary>
        Public Overrides ReadOnly Property SeparatorDark() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.SeparatorDark
                Else
                    Return Color.FromArgb(30, 40, 30)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definsice la proprietà Light da utilizzare come colore del separatore.
        ''' </summary>
        Public Overrides ReadOnly Property SeparatorLight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.SeparatorLight
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il fondo del messaggio di stato.
        ''' </summary>
        Public Overrides ReadOnly Property StatusStripGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.StatusStripGradientBegin
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il fondo del messaggio di stato.
        ''' </summary>
        Public Overrides ReadOnly Property StatusStripGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.StatusStripGradientEnd
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprità Border da utilizzare in un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripBorder
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il bordo più estetno di una barra degli strumenti.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripContentPanelGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripContentPanelGradientBegin
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il bordo più estetno di una barra degli strumenti.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripContentPanelGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripContentPanelGradientEnd
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripDropDownBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripDropDownBackground
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripGradientBegin
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripGradientEnd
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripGradientMiddle
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per lo sfondo di un ToolStripPanel.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripPanelGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripPanelGradientBegin
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per lo sfondo di un ToolStripPanel.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripPanelGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripPanelGradientEnd
                Else
                    Return Color.FromArgb(45, 49, 53)
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Classe di creazione di un tema chiaro e personalizzato da applicare al menù principale.
    ''' </summary>
    Public Class LightColorTheme : Inherits ProfessionalColorTable


        Private ClrTemaScuro As Color
        Private ClrTema As Color


        ''' <summary>
        ''' Richiama automaticamente il costruttore per definire i colori personalizzati.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Select Case CInt(ConfigManager.GetSetting("VerPers", "0"))
                Case 0
                    ClrTema = Color.FromArgb(67, 151, 29)
                    ClrTemaScuro = Color.FromArgb(49, 111, 21)
                Case 1
                    ClrTema = Color.FromArgb(123, 131, 235)
                    ClrTemaScuro = Color.FromArgb(80, 89, 201)
                Case 4
                    ClrTema = Color.FromArgb(12, 117, 187)
                    ClrTemaScuro = Color.FromArgb(9, 89, 143)
                Case 5
                    ClrTema = Color.FromArgb(231, 66, 53)
                    ClrTemaScuro = Color.FromArgb(172, 30, 20)
                Case 2
                    ClrTema = Color.FromArgb(67, 151, 29)
                    ClrTemaScuro = Color.FromArgb(49, 111, 21)
                Case Else
                    ClrTema = Color.FromArgb(67, 151, 29)
                    ClrTemaScuro = Color.FromArgb(49, 111, 21)
            End Select
        End Sub

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedGradientBegin
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedGradientEnd
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedGradientMiddle
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Highlight da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedHighlight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedHighlight
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightBorder da utilizzare in un gradiente per il pulsante controllato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonCheckedHighlightBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonCheckedHighlightBorder
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedBorder
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedGradientBegin
                Else
                    Return ClrTemaScuro
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedGradientMiddle
                Else
                    Return ClrTemaScuro
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedGradientEnd
                Else
                    Return ClrTemaScuro
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Highlight da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedHighlight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedHighlight
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightBorder da utilizzare in un gradiente per il pulsante premuto.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonPressedHighlightBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonPressedHighlightBorder
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedBorder
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedGradientBegin
                Else
                    Return ClrTema
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedGradientMiddle
                Else
                    Return ClrTema
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedGradientEnd
                Else
                    Return ClrTema
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Highlight da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedHighlight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedHighlight
                Else
                    Return Color.FromArgb(196, 225, 250)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightBorder da utilizzare in un gradiente per il pulsante selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonSelectedHighlightBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ButtonSelectedHighlightBorder
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà CheckBackground da utilizzare in una checkbox illuminato.
        ''' </summary>
        Public Overrides ReadOnly Property CheckBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.CheckBackground
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightPressed da utilizzare in un checkbox premuto.
        ''' </summary>
        Public Overrides ReadOnly Property CheckPressedBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.CheckPressedBackground
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If

            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà HighlightSelected da utilizzare in un checkbox selezionato.
        ''' </summary>
        Public Overrides ReadOnly Property CheckSelectedBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.CheckSelectedBackground
                Else
                    Return Color.FromArgb(7, 127, 7)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per la maniglia.
        ''' </summary>
        Public Overrides ReadOnly Property GripDark() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.GripDark
                Else
                    Return Color.FromArgb(171, 172, 173)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per la maniglia.
        ''' </summary>
        Public Overrides ReadOnly Property GripLight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.GripLight
                Else
                    Return Color.FromArgb(201, 202, 203)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il margine dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginGradientBegin
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il margine dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginGradientMiddle
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il margine dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginGradientEnd
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definsice la proprietà Begin da utilizzare in un gradiente per il margine alternativo dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginRevealedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginRevealedGradientBegin
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il margine alternativo dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginRevealedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginRevealedGradientMiddle
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il margine alternativo dell'immagine.
        ''' </summary>
        Public Overrides ReadOnly Property ImageMarginRevealedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ImageMarginRevealedGradientEnd
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare nel menu generale.
        ''' </summary>
        Public Overrides ReadOnly Property MenuBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then

                    Return MyBase.MenuBorder
                Else
                    Return Color.FromArgb(65, 135, 185)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Border da utilizzare in un item del menu.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemBorder
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un item premuto del menu.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemPressedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemPressedGradientBegin
                Else
                    Return Color.FromArgb(240, 240, 240)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un item premuto del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemPressedGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemPressedGradientMiddle
                Else
                    Return Color.FromArgb(240, 240, 240)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un item premuto del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemPressedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemPressedGradientEnd
                Else
                    Return Color.FromArgb(240, 240, 240)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Seelcted da utilizzare in un item selezionato del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelected() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemSelected
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per un item selezionato del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelectedGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemSelectedGradientBegin
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per un item selezionato del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuItemSelectedGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuItemSelectedGradientEnd
                Else
                    Return Color.FromArgb(51, 153, 255)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per lo sfondo del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuStripGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuStripGradientBegin
                Else
                    Return Color.FromArgb(180, 180, 180)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per lo sfondo del menù.
        ''' </summary>
        Public Overrides ReadOnly Property MenuStripGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.MenuStripGradientEnd
                Else
                    Return Color.FromArgb(180, 180, 180)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il buttone di overflow.
        ''' </summary>
        Public Overrides ReadOnly Property OverflowButtonGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.OverflowButtonGradientBegin
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per il buttone di overflow.
        ''' </summary>
        Public Overrides ReadOnly Property OverflowButtonGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.OverflowButtonGradientMiddle
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il buttone di overflow.
        ''' </summary>
        Public Overrides ReadOnly Property OverflowButtonGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.OverflowButtonGradientEnd
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente su un pannello.
        ''' </summary>
        Public Overrides ReadOnly Property RaftingContainerGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.RaftingContainerGradientBegin
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente su un pannello.
        ''' </summary>
        Public Overrides ReadOnly Property RaftingContainerGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.RaftingContainerGradientEnd
                Else
                    Return Color.FromArgb(24, 25, 28)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definsice la proprietà Dark da utilizzare come colore del separatore.
        ''' </summary>
        Public Overrides ReadOnly Property SeparatorDark() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.SeparatorDark
                Else
                    Return Color.FromArgb(161, 162, 163)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definsice la proprietà Light da utilizzare come colore del separatore.
        ''' </summary>
        Public Overrides ReadOnly Property SeparatorLight() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.SeparatorLight
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il fondo del messaggio di stato.
        ''' </summary>
        Public Overrides ReadOnly Property StatusStripGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.StatusStripGradientBegin
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il fondo del messaggio di stato.
        ''' </summary>
        Public Overrides ReadOnly Property StatusStripGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.StatusStripGradientEnd
                Else
                    Return Color.FromArgb(255, 0, 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprità Border da utilizzare in un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripBorder() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripBorder
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per il bordo più estetno di una barra degli strumenti.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripContentPanelGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripContentPanelGradientBegin
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per il bordo più estetno di una barra degli strumenti.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripContentPanelGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripContentPanelGradientEnd
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripDropDownBackground() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripDropDownBackground
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripGradientBegin
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripGradientEnd
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Middle da utilizzare in un gradiente per lo sfondo di un ToolStrip.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientMiddle() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripGradientMiddle
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà Begin da utilizzare in un gradiente per lo sfondo di un ToolStripPanel.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripPanelGradientBegin() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripPanelGradientBegin
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Definisce la proprietà End da utilizzare in un gradiente per lo sfondo di un ToolStripPanel.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripPanelGradientEnd() As Color
            Get
                If (MyBase.UseSystemColors = True) Then
                    Return MyBase.ToolStripPanelGradientEnd
                Else
                    Return Color.FromArgb(241, 242, 243)
                End If
            End Get
        End Property
    End Class
End Class
