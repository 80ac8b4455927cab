' Shows a dialog that asks for a header text and a key made of five hyphen-separated groups, then
' hides itself so the caller can read the fields and AnnullaClick. The constructor translates
' every caption by walking the controls and tool strips recursively. On load, the form takes its
' colours from configured "R,G,B" strings and sizes itself around BtnCont. Painting draws a
' gradient band behind the button row and a grey line across the top. Continue hides the form only
' after VerificaInput accepts both fields.
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports Language.Lingue.ModGlobalTranslate
Public Class FrmRegDrasanex
    ''' <summary>
    ''' Language code read from configuration, defaulting to "ITA"; it is used only to translate the
    ''' validation message boxes.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")
    ''' <summary>
    ''' Set to True by cancel and to False by a successful Continue. Closing the window any other
    ''' way leaves it unchanged.
    ''' </summary>
    Public Property AnnullaClick As Boolean
    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Runs after InitializeComponent because the controls whose text it translates must
        ' already exist.
        TraduciInterfaccia()
    End Sub
    Private Sub FrmRegDrasanex_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = GetColorTheme(1)
        'Forma la dimensione della finestra in base ai controlli
        Dim Dbrd As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim Dbrd2 As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnCont.Left + BtnCont.Width + Dbrd + 9
        Me.Height = BtnCont.Top + BtnCont.Height + Dbrd2 + 9
    End Sub
    Private Sub FrmRegDrasanex_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' The band starts 6 pixels above BtnCont and reaches the bottom of the client area.
        Dim myRectControl As New Rectangle(0, BtnCont.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnCont.Top + 6)
        ' An angle of 90 degrees makes the gradient vertical, running from the form colour at the
        ' top to theme colour 2 at the bottom.
        Using customBrush As Brush = New LinearGradientBrush(myRectControl, Me.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(customBrush, myRectControl)
        End Using
        Using aPen As New Pen(Drawing.Color.DarkGray, 1)
            e.Graphics.DrawLine(aPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub
    Private Sub btn_annulla_Click(sender As Object, e As EventArgs) Handles btn_annulla.Click
        AnnullaClick = True
        ' Hide rather than Close, so the caller can still read the instance and its text boxes.
        Me.Hide()
    End Sub

    Private Sub BtnCont_Click(sender As Object, e As EventArgs) Handles BtnCont.Click
        If Me.VerificaInput Then
            AnnullaClick = False
            Me.Hide()
        End If
    End Sub

    Private Function VerificaInput() As Boolean
        ' The length test already covers the empty case. For example, "  abc  " trims to 3
        ' characters and is rejected.
        If TxtUte.Text.Trim = "" Or TxtUte.Text.Trim.Length < 8 Then
            MessageBox.Show(TradGlob.Traduci("Intestazione non corretta. Minimo 8 caratteri", Me.striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' The key is trimmed and uppercased, so lowercase input with surrounding spaces still
        ' passes.
        If Not ValidaFormatoChiave(TxtChiave.Text.Trim.ToUpper) Then
            MessageBox.Show(TradGlob.Traduci("Formato della chiave non valido", Me.striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    Private Function ValidaFormatoChiave(ByVal testo As String) As Boolean
        ' Verifica che la stringa non sia vuota o null
        If String.IsNullOrEmpty(testo) Then
            Return False
        End If
        ' Definisce il formato desiderato (esempio con pattern)
        Dim pattern As String = "^[A-Z0-9]{4}-[A-Z0-9]{4}-[A-Z0-9]{4}-[A-Z0-9]{4}-[A-Z0-9]{4}$"
        ' Verifica che il testo corrisponda al pattern
        Return Regex.IsMatch(testo.ToUpper, pattern)
    End Function
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Try
            Dim strColor As String
            Select Case TypeC
                Case 1
                    strColor = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    strColor = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    strColor = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    strColor = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    strColor = "0,0,0"
            End Select
            strColor = strColor.Trim
            ' Splits on the first and last comma. For "218,222,230", IndexOf is 3 and LastIndexOf
            ' is 7, so R is Substring(0,3), G is Substring(4,3) and B is Substring(8). Fewer than
            ' two commas, a non-numeric part, or a value outside 0–255 throws, and the result
            ' falls back to Gray.
            Dim R As Int16 = CInt(strColor.Substring(0, strColor.IndexOf(","))) 'Clr.R
            Dim G As Int16 = CInt(strColor.Substring(strColor.IndexOf(",") + 1, strColor.LastIndexOf(",") - strColor.IndexOf(",") - 1)) 'Clr.G
            Dim B As Int16 = CInt(strColor.Substring(strColor.LastIndexOf(",") + 1)) 'Clr.B
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)

        If TypeOf Me Is Form Then
            Dim form As Form = CType(Me, Form)
            For Each control As Object In form.Controls
                If TypeOf control Is ToolStrip Then
                    TraduciToolStrip(CType(control, ToolStrip))
                End If
                If TypeOf control Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(control, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Select Case True takes the first matching type and translates Text only for these
            ' control kinds. Controls of any other kind keep their text, but their children are
            ' still visited below.
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else
            End Select

            ' Recursion reaches controls nested inside containers, such as labels within a
            ' GroupBox or a TabPage.
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each itm As ToolStripItem In toolStrip.Items
            ' Buttons and labels get both Text and ToolTipText translated. For menu items, only
            ' the Text is translated here, and their dropdowns are handled recursively.
            If TypeOf itm Is ToolStripButton OrElse TypeOf itm Is ToolStripLabel Then
                itm.Text = TradGlob.TraduciDaMemoria(itm.Text)
                itm.ToolTipText = TradGlob.TraduciDaMemoria(itm.ToolTipText)
            ElseIf TypeOf itm Is ToolStripMenuItem Then
                itm.Text = TradGlob.TraduciDaMemoria(itm.Text)
                TraduciToolStripMenuItems(CType(itm, ToolStripMenuItem))
            ElseIf TypeOf itm Is ToolStripDropDownButton Then
                itm.Text = TradGlob.TraduciDaMemoria(itm.Text)
                itm.ToolTipText = TradGlob.TraduciDaMemoria(itm.ToolTipText)
                TraduciToolStripDropDownButton(CType(itm, ToolStripDropDownButton))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Translates every level of a dropdown menu, both text and tooltip, recursing into nested
        ' menu items.
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Translates the same way as the menu walk; nested menu items inside the drop-down button
        ' are delegated to TraduciToolStripMenuItems.
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
