' Shows a dialog for choosing a base point, translates its captions as it is built, fits its size
' to the confirm button, and paints a themed header and footer. The constructor translates every
' caption once, right after InitializeComponent. Load then sets the background color and resizes
' the window, and Paint redraws the header band, footer gradient, icon and top line on every
' repaint. All colors come from configured "r,g,b" strings read through GetColorTheme. Confirming
' hides the form instead of closing it, so the instance and its controls stay alive.
Imports System.Drawing.Drawing2D
Imports Language.Lingue.ModGlobalTranslate
Imports ConfigLib

Public Class FrmSelBase

    ''' <summary>
    ''' Language code, read once per instance with "ITA" as the default; it is passed to the Traduci
    ''' calls in the button's validation.
    ''' </summary>
    Private striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' Translation runs here, so captions are already replaced before Load and the first Paint.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        TraduciInterfaccia()

    End Sub

    Private Sub FrmSelBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'imposta colore form
        Me.BackColor = GetColorTheme(1)
        'applica nuova misura
        Dim intOffW, intOffH As Short
        ' The offsets are the border and title bar thickness, the outer size minus the client
        ' area; for example a Width of 300 with a client width of 284 gives 16.
        intOffW = Me.Width - Me.ClientRectangle.Width
        intOffH = Me.Height - Me.ClientRectangle.Height
        ' Client area ends 6 pixels past the button's right and bottom edges: Left 200 + Width 80
        ' + offset 16 + 6 gives an outer width of 302 and a client width of 286.
        Me.Width = BtnModif.Left + BtnModif.Width + intOffW + 6
        Me.Height = BtnModif.Top + BtnModif.Height + intOffH + 6

    End Sub

    Private Sub FrmSelBase_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        'imposta colori e stile testo
        Using br As New SolidBrush(GetColorTheme(2))
            ' Header band is 60 pixels tall across the client width, and the instruction label
            ' takes the same back color so it blends into the band.
            e.Graphics.FillRectangle(br, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = br.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using

        ' Footer rectangle starts 6 pixels above the button and reaches the bottom of the client
        ' area.
        Dim rect As New Rectangle(0, BtnModif.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnModif.Top + 6)
        ' An angle of 90 makes the gradient vertical, from the form background at the top to the
        ' panel color at the bottom.
        Using br1 As New LinearGradientBrush(rect, Me.BackColor, GetColorTheme(2), 90, False)
            e.Graphics.FillRectangle(br1, rect)
        End Using
        Using img As Bitmap = My.Resources.new_base_48
            ' Icon is drawn 48 by 48 at (10,4), inside the 60-pixel header band.
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        Using p As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(p, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    ''' <summary>
    ''' Maps codes 1 to 7 to a config key with a default "r,g,b" string, and any other code to
    ''' black. The components are split at the first and last comma: for "47,57,71", IndexOf is 2
    ''' and LastIndexOf is 5, giving "47", Substring(3,2)="57" and "71". A string with no comma or
    ''' one comma, a non-numeric part, or a component outside 0 to 255 throws and falls to Gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As System.Drawing.Color
        Try
            Dim strclr As String
            Select Case TypeC
                Case 1 'sfondo form
                    strclr = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'sfondo panel
                    strclr = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'sfondo label
                    strclr = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'testo label
                    strclr = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5 'sfondo icone
                    strclr = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6 'sfondo testo riquadri
                    strclr = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7 'ombra
                    strclr = ConfigManager.GetSetting("ClrScuro", "24,25,28")
                Case Else
                    strclr = "0,0,0"
            End Select
            strclr = strclr.Trim
            Dim r As Short = CInt(strclr.Substring(0, strclr.IndexOf(",")))
            Dim g As Short = CInt(strclr.Substring(strclr.IndexOf(",") + 1, strclr.LastIndexOf(",") - strclr.IndexOf(",") - 1))
            Dim b As Short = CInt(strclr.Substring(strclr.LastIndexOf(",") + 1))
            Return Color.FromArgb(r, g, b)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Validation applies only when OpSelBase is checked, and rejects an empty selection or the
    ''' translated placeholder text.
    ''' </summary>
    Private Sub BtnModif_Click(sender As Object, e As EventArgs) Handles BtnModif.Click
        'controllo valori inseriti
        If (OpSelBase.Checked = True _
            AndAlso (ListPuntiLL1.Text = TradGlob.Traduci("Seleziona il punto base", striLingua, "TabMsg") _
               Or ListPuntiLL1.Text.Trim = "")) _
          Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il punto che dovrà diventare la base di emanazione della baseline", striLingua, "TabMsg"),
                            TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Hide leaves the form undisposed, so its selection can still be read after the dialog
        ' returns.
        Me.Hide()
    End Sub

    Private Sub TraduciInterfaccia()
        ' Traduci il titolo del form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci tutti i controlli ricorsivamente
        TraduciControlli(Me.Controls)

        ' Scorri tutti i controlli alla ricerca del ToolStrip
        If TypeOf Me Is Form Then
            ' Only top-level controls are examined here; nested ones are handled by
            ' TraduciControlli.
            For Each ctrl As Object In Me.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True runs the first matching branch only. Children are then visited whatever the
    ''' control's type, so controls inside panels and group boxes are reached too.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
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
            End Select

            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            ' Items of other types, such as separators, are left untouched.
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem)) ' Traduce ricorsivamente i sotto-menu
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ' Funzione ricorsiva per tradurre ToolStripMenuItem e i loro sottomenu
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        ' Recursion follows the menu nesting depth, and every sub-item passes its text and tooltip
        ' through the translation.
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            ' Traduce il testo del sotto-menu
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            ' Se il sotto-item è a sua volta un ToolStripMenuItem, traduci anche i suoi sotto-elementi
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        ' Sub-items of a drop-down button get the same treatment, with menu items descending into
        ' their own sub-menus.
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
