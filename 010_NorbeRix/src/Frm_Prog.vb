' Sets up a small themed progress window. The constructor translates every caption through
' TradGlob.TraduciDaMemoria. Load applies colours read from configuration and fits the window
' around ProgBar, and Paint draws a thin top edge. Translation walks the control tree recursively,
' handing ToolStrips to TraduciToolStrip, whose menu and drop-down items recurse through
' TraduciToolStripMenuItems. GetColorTheme turns an "R,G,B" setting string into a Color and falls
' back to gray when parsing fails.
Imports System.Windows.Forms
Imports System.Drawing
Imports Language.Lingue.ModGlobalTranslate

Public Class frm_prog
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' Translation runs after InitializeComponent because it rewrites the Text of controls that
    ''' InitializeComponent creates; in the other order there would be nothing to translate.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        '---------TRADUZIONE------------------
        TraduciInterfaccia()
    End Sub

    Private Sub frm_prog_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The pen is released when the Using block ends; the line spans the full client width at y
        ' = 0 and is drawn again on every repaint.
        Using penBevel As Pen = New Pen(Color.DarkGray, 1)
            'Disegna linea superiore grigia
            e.Graphics.DrawLine(penBevel, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub
    Private Sub frm_prog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = GetColorTheme(1)
        Dim NuovaW As Short
        Dim NuovaH As Short

        ' Outer size minus client size is the border and title bar; e.g. Width 300 with a client
        ' width of 284 gives NuovaW = 16.
        NuovaW = Me.Width - Me.ClientRectangle.Width 'Scarto laterale
        NuovaH = Me.Height - Me.ClientRectangle.Height ' Scarto in alto

        ' The client area ends 16 pixels past ProgBar's right and bottom edges: Left 12, Width 200
        ' and NuovaW 16 give 12 + 200 + 16 + 16 = 244.
        Me.Width = ProgBar.Left + ProgBar.Width + NuovaW + 16
        Me.Height = ProgBar.Top + ProgBar.Height + NuovaH + 16

        Label5.BackColor = GetColorTheme(3)



    End Sub

    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Dim tmpcolor As String
        Dim r, g, b As Short
        Try
            ' Codes 1 to 4 pick a configuration key, each with its own default, and any other code
            ' yields black; this form uses only 1 and 3.
            Select Case TypeC
                Case 1
                    tmpcolor = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    tmpcolor = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    tmpcolor = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    tmpcolor = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    tmpcolor = "0,0,0"
            End Select
            tmpcolor = tmpcolor.Trim
            ' The string is split on its first and last comma. For "218,222,230" the commas sit at
            ' 3 and 7, so r = Substring(0, 3), g = Substring(4, 3) and b = Substring(8). With
            ' fewer than two commas a Substring length goes negative and throws.
            r = CInt(tmpcolor.Substring(0, tmpcolor.IndexOf(",")))
            g = CInt(tmpcolor.Substring(tmpcolor.IndexOf(",") + 1, tmpcolor.LastIndexOf(",") - tmpcolor.IndexOf(",") - 1))
            b = CInt(tmpcolor.Substring(tmpcolor.LastIndexOf(",") + 1))

            GetColorTheme = Color.FromArgb(r, g, b)
        Catch ex As Exception
            ' Reached on any exception: a missing comma, non-numeric text, a value too large for
            ' Short, or a component outside 0 to 255, which FromArgb rejects.
            GetColorTheme = Color.Gray
        End Try


    End Function
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)
        If TypeOf Me Is Form Then
            For Each control As Object In Me.Controls
                If TypeOf control Is ToolStrip Then
                    TraduciToolStrip(control)
                End If

                If TypeOf control Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(control)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True acts only on the first matching type. Any control with children is then
    ''' descended into whatever its own type, so labels inside panels and tab pages are reached too.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each control As Control In controls
            Select Case True
                Case TypeOf control Is Button
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is Label
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is CheckBox
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is RadioButton
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is TabPage
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is GroupBox
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is ToolStrip
                    ' ToolStrip items do not belong to Controls, so they need their own walk.
                    TraduciToolStrip(control)

            End Select

            If control.HasChildren Then
                TraduciControlli(control.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each toolItem As ToolStripItem In toolStrip.Items
            ' Buttons and labels get both Text and ToolTipText translated. Menu items get only
            ' their own Text here, and the recursion handles their children. Other item types,
            ' such as separators, are left unchanged.
            If TypeOf toolItem Is ToolStripButton OrElse TypeOf toolItem Is ToolStripLabel Then
                toolItem.Text = TradGlob.TraduciDaMemoria(toolItem.Text)
                toolItem.ToolTipText = TradGlob.TraduciDaMemoria(toolItem.ToolTipText)
            ElseIf TypeOf toolItem Is ToolStripMenuItem Then
                toolItem.Text = TradGlob.TraduciDaMemoria(toolItem.Text)
                TraduciToolStripMenuItems(toolItem)
            ElseIf TypeOf toolItem Is ToolStripDropDownButton Then
                toolItem.Text = TradGlob.TraduciDaMemoria(toolItem.Text)
                toolItem.ToolTipText = TradGlob.TraduciDaMemoria(toolItem.ToolTipText)
                TraduciToolStripDropDownButton(toolItem)

            End If
        Next
    End Sub

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' The walk is depth-first: each drop-down item is translated before its own submenu, at
        ' any depth of nesting.
        For Each DdItem As ToolStripItem In menuItem.DropDownItems
            DdItem.Text = TradGlob.TraduciDaMemoria(DdItem.Text)
            DdItem.ToolTipText = TradGlob.TraduciDaMemoria(DdItem.ToolTipText)
            If TypeOf DdItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DdItem)
            End If
        Next
    End Sub

    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each ddItem As ToolStripItem In dropDownButton.DropDownItems
            ddItem.Text = TradGlob.TraduciDaMemoria(ddItem.Text)
            ddItem.ToolTipText = TradGlob.TraduciDaMemoria(ddItem.ToolTipText)

            If TypeOf ddItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(ddItem)
            End If
        Next
    End Sub


End Class
