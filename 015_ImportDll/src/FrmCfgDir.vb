' Defines a configuration dialog that reads eight text settings into text boxes on load and writes
' them back through the ConfigLib settings store when confirmed. The constructor reads the
' language code, builds the controls and then translates every caption, so translation needs the
' controls to exist first. Loading applies the theme colour, sizes the form around the confirm
' button and fills the fields. Confirming runs validation, then saves and closes only if it
' passes. Painting draws a vertical gradient band under the buttons plus a top separator line,
' with both colours coming from the same settings store.
Imports System.Drawing.Drawing2D
Imports ConfigLib.ConfigManager
Imports Language.Lingue

Public Class FrmCfgDir
    ''' <summary>
    ''' Language code read once in the constructor and passed to every message translation in the
    ''' validation routine.
    ''' </summary>
    Private striLingua As String

    Public Sub New()
        ' Read before InitializeComponent. It does not depend on the controls, unlike
        ' TraduciInterfaccia below, which must run after them.
        striLingua = GetSetting("Language", "ITA")
        InitializeComponent()
        'Traduci elementi interfaccia
        TraduciInterfaccia()
    End Sub
#Region "Eventi form"
    Private Sub FrmCfgDir_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        'colore di sfondo
        BackColor = GetColorTheme(EnumClrTema.SfondoWin)
        'Impostazione dimensione form, con controlli disposti
        Dim w As Short = Me.Width - Me.ClientRectangle.Width
        Dim h As Short = Me.Height - Me.ClientRectangle.Height
        ' Makes the client area end 6 pixels to the right of and below BtnConf, so BtnConf must be
        ' the right-most and lowest control for the layout to fit.
        Me.Width = BtnConf.Left + BtnConf.Width + w + 6
        Me.Height = BtnConf.Top + BtnConf.Height + h + 6
        'carica impostazioni 
        CaricaImpostazioni()
    End Sub
    Private Sub FrmCfgDir_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'disegno sfondo
        Dim rect As Rectangle = New Rectangle(0, BtnConf.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnConf.Top + 6)
        ' An angle of 90 degrees makes the gradient run top to bottom, from the window background
        ' colour to the toolbar colour.
        Using shade As LinearGradientBrush = New LinearGradientBrush(rect, BackColor, GetColorTheme(EnumClrTema.Sfondotb), 90.0F, False)
            e.Graphics.FillRectangle(shade, rect)
        End Using
        'disegna linea sopra
        Using pen As New Pen(Color.DarkGray, 1.0F)
            e.Graphics.DrawLine(pen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    Private Sub BtnConf_Click(sender As System.Object, e As System.EventArgs) Handles BtnConf.Click
        ' Nothing is saved and the form stays open when validation fails. The user has already
        ' seen the warning raised there.
        If (VerificaImpostazioni() = True) Then
            SalvaImpostazioni()
            'Chiudi la maschera 
            Me.Close()
        End If
    End Sub

    Private Sub btn_annulla_Click(sender As System.Object, e As System.EventArgs) Handles btn_annulla.Click
        Me.Close()
    End Sub
#End Region
#Region "routine"
    '--- Routine ---
    Private Sub CaricaImpostazioni()
        ' Each field gets the stored value for its key, with Nothing passed as the second
        ' argument. Each key here must match the key used in SalvaImpostazioni.
        TxtCubeDirProj.Text = GetSetting("CubeDirProj", Nothing)
        TxtCubeInput.Text = GetSetting("CubeInput", Nothing)
        TxtObsatoTpsDirProj.Text = GetSetting("ObsatoTpsDirProj", Nothing)
        TxtSurvxDirProj.Text = GetSetting("SurvxDirProj", Nothing)
        TxtTPadProj.Text = GetSetting("TPadProj", Nothing)
        TxtXPadDirProj.Text = GetSetting("XPadDirProj", Nothing)
        TxtSurPadDirProj.Text = GetSetting("SurvPadDirProj", Nothing)
        TxtLandStarDirProj.Text = GetSetting("LandStarDirProj", Nothing)
    End Sub

    ''' <summary>
    ''' Values are trimmed and placed in memory one by one, then SaveFileSetting writes them out
    ''' once. A value set without that final call would not reach the file.
    ''' </summary>
    Private Sub SalvaImpostazioni()
        SetSettingOnMemory("CubeDirProj", TxtCubeDirProj.Text.Trim)
        SetSettingOnMemory("CubeInput", TxtCubeInput.Text.Trim)
        SetSettingOnMemory("ObsatoTpsDirProj", TxtObsatoTpsDirProj.Text.Trim)
        SetSettingOnMemory("SurvxDirProj", TxtSurvxDirProj.Text.Trim)
        SetSettingOnMemory("TPadProj", TxtTPadProj.Text.Trim)
        SetSettingOnMemory("XPadDirProj", TxtXPadDirProj.Text.Trim)
        SetSettingOnMemory("SurvPadDirProj", TxtSurPadDirProj.Text.Trim)
        SetSettingOnMemory("LandStarDirProj", TxtLandStarDirProj.Text.Trim)
        SaveFileSetting()
    End Sub

    ''' <summary>
    ''' Only the first six fields are checked, so SurvPadDirProj and LandStarDirProj can be saved
    ''' empty. The first blank field stops the check with the same translated warning, and
    ''' whitespace-only text counts as blank.
    ''' </summary>
    Private Function VerificaImpostazioni() As Boolean
        If (TxtCubeDirProj.Text.Trim = "") Then
            Call MessageBox.Show(TradGlob.Traduci("Inserire tutti i testi", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (TxtCubeInput.Text.Trim = "") Then
            Call MessageBox.Show(TradGlob.Traduci("Inserire tutti i testi", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (TxtObsatoTpsDirProj.Text.Trim = "") Then
            Call MessageBox.Show(TradGlob.Traduci("Inserire tutti i testi", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (TxtSurvxDirProj.Text.Trim = "") Then
            Call MessageBox.Show(TradGlob.Traduci("Inserire tutti i testi", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (TxtTPadProj.Text.Trim = "") Then
            Call MessageBox.Show(TradGlob.Traduci("Inserire tutti i testi", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (TxtXPadDirProj.Text.Trim = "") Then
            Call MessageBox.Show(TradGlob.Traduci("Inserire tutti i testi", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function
#End Region
#Region "Traduzione"
    ''' <summary>
    ''' Looks up an "R,G,B" string for the theme slot, using the default shown when the setting is
    ''' absent, and converts it to a Color. Unknown slots give black.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Try
            Dim vstrClr As String
            Select Case TypeC
                Case EnumClrTema.SfondoWin ' Colore sfondo finestre
                    vstrClr = GetSetting("ClrSfondoWin", "218,222,230")
                Case EnumClrTema.Sfondotb ' Colore sfondo toolbar e Statusbar
                    vstrClr = GetSetting("ClrSfondoTb", "47,57,71")
                Case EnumClrTema.SfondoLbl ' Colore sfondo etichette
                    vstrClr = GetSetting("ClrSfondoLbl", "47,57,71")
                Case EnumClrTema.TextLbl ' Colore testo etichette
                    vstrClr = GetSetting("ClrTextLbl", "255,255,255")
                Case EnumClrTema.ClrTema ' Colore tema
                    vstrClr = GetSetting("ClrTema", "67,151,29")
                Case EnumClrTema.ClrTemaScuro ' Colore tema scuro
                    vstrClr = GetSetting("ClrTemaScuro", "49,111,21")
                Case EnumClrTema.Scuro ' Colore scure linee dei rettangolini
                    vstrClr = GetSetting("ClrScuro", "24,25,28")
                Case Else
                    vstrClr = "0,0,0"
            End Select
            ' converte il testo in colore
            vstrClr = vstrClr.Trim
            ' For "218,222,230" the first comma is at 3, so R is "218". The last comma is at 7, so
            ' G is Substring(4, 3) = "222" and B is Substring(8) = "230".
            Dim vshoR As Short = CInt(vstrClr.Substring(0, vstrClr.IndexOf(",")))
            Dim vshoG As Short = CInt(vstrClr.Substring(vstrClr.IndexOf(",") + 1, vstrClr.LastIndexOf(",") - vstrClr.IndexOf(",") - 1))
            Dim vshoB As Short = CInt(vstrClr.Substring(vstrClr.LastIndexOf(",") + 1))
            Return Color.FromArgb(vshoR, vshoG, vshoB)
        Catch ex As Exception
            ' Any parse failure falls back to gray. This covers a string with no comma, where
            ' Substring gets a negative length, non-numeric text, and a component outside 0 to
            ' 255, which FromArgb rejects.
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Translates the title first, then walks the control tree, then handles top-level ToolStrips
    ''' through the loop below.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Maschera corrente
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        ' Analisi controlli maschera
        TraduciControlli(Me.Controls)
        'barre dei menu
        If TypeOf Me Is Form Then
            For Each c As Object In Me.Controls
                If TypeOf c Is ToolStrip Then TraduciToolStrip(CType(c, ToolStrip))
                If TypeOf c Is ToolStripMenuItem Then TraduciToolStripMenuItems(CType(c, ToolStripMenuItem))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Select Case True takes the first Case whose type test holds. Only the listed control types
    ''' have their Text replaced, and any control with children is walked recursively whatever its
    ''' type.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctl As Control In controls
            Select Case True
                Case TypeOf ctl Is Button, _
                     TypeOf ctl Is Label, _
                     TypeOf ctl Is CheckBox, _
                     TypeOf ctl Is RadioButton, _
                     TypeOf ctl Is TabPage, _
                     TypeOf ctl Is GroupBox
                    ' Controlli con proprietà Text standard
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is ToolStrip
                    ' Controlli ToolStrip
                    TraduciToolStrip(CType(ctl, ToolStrip))
            End Select
            ' Se il controllo ha figli, chiama questa stessa routine
            If ctl.HasChildren Then
                TraduciControlli(ctl.Controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Buttons and labels get both Text and ToolTipText translated, menu items only Text before
    ''' recursing into their submenus, and drop-down buttons both before their items are walked.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' Traduce i ToolStripItem che hanno proprietà Text e ToolTipText
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem)) ' Ricorsione per sottomenu
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton)) ' Ricorsione per dropdown
            End If
        Next
    End Sub
    ''' <summary>
    ''' Every drop-down item is translated, whatever its type, and recursion continues only through
    ''' nested ToolStripMenuItem entries.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem)) ' Ricorsione per sottomenu
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works like the menu-item walk, starting from a drop-down button's items, and hands nested
    ''' menu items to TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Traduce gli elementi all'interno di un ToolStripDropDownButton
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem)) ' Ricorsione per eventuali sottomenu
            End If
        Next
    End Sub
#End Region
End Class
