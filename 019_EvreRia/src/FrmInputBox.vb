' Shows a small input dialog whose text is translated as soon as it is built, sized at load to fit
' around the confirm button, and custom-painted with a dark header band and a gradient footer. The
' constructor walks the control tree and the tool strip items once, passing each caption and
' tooltip through the shared in-memory translator, so this must run after InitializeComponent has
' created the controls. Two buttons help fill the text box: one pastes trimmed clipboard text, the
' other launches the system calculator.
Imports System.Runtime.InteropServices
Imports ConfigLib.ConfigManager
Imports System.Drawing.Drawing2D
Imports Language

Public Class FrmInputBox
    Private striLingua As String = GetSetting("Language", "ITA")

#Region "Load / Paint Form"
    ''' <summary>
    ''' Translating in the constructor means every caption is already replaced before Load runs or
    ''' the form is first painted.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TraduciInterfaccia()
    End Sub

    Private Sub FrmInputBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = GetSettingColor("ClrSfondoWin", "215, 218, 221")

        ' The difference between outer and client size is the border and title-bar overhead, so
        ' adding it back makes the client area end 6 px past btnConf's right and bottom edges;
        ' e.g. Left 200, Width 80 and 16 px of overhead give a form Width of 302.
        Dim wWindow As Int16 = Width - ClientRectangle.Width, hWindow As Int16 = Height - ClientRectangle.Height
        Width = btnConf.Left + btnConf.Width + wWindow + 6
        Height = btnConf.Top + btnConf.Height + hWindow + 6

    End Sub

    Private Sub FrmInputBox_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

        ' The gradient area starts 6 px above btnConf and runs to the bottom of the client area,
        ' shading top to bottom (90 degrees) from the form colour into the toolbar colour, so the
        ' buttons sit on a darkening footer.
        Dim myGrad As New Rectangle(0, btnConf.Top - 6, ClientRectangle.Width, ClientRectangle.Height - btnConf.Top + 6)
        Using Dgru As New LinearGradientBrush(myGrad, BackColor, GetSettingColor("ClrSfondoTb", "34, 35, 38"), 90, False)
            e.Graphics.FillRectangle(Dgru, myGrad)
        End Using

        Using Dbru As New SolidBrush(GetSettingColor("ClrSfondoTb", "34, 35, 38"))
            ' A 140 px band across the top in the toolbar colour forms the header; its left 65 px
            ' are then lightened by 20% to make a strip behind the icon.
            e.Graphics.FillRectangle(Dbru, 0, 0, ClientRectangle.Width, 140)

            Using Ybru As New SolidBrush(ControlPaint.Light(Dbru.Color, 0.2F))
                e.Graphics.FillRectangle(Ybru, 0, 0, 65, 140)
            End Using

            ' The instruction label takes the band colour so it blends into the header instead of
            ' showing the form background.
            lbl_istruz.BackColor = Dbru.Color
            lbl_istruz.ForeColor = GetSettingColor("ClrTextLbl", "255, 255, 255")
        End Using

        ' The 48 px icon drawn at x 10 fits inside the 65 px light strip.
        e.Graphics.DrawImage(My.Resources.key_press_48, 10, 4, 48, 48)

        Using Gp As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(Gp, 0, 0, ClientRectangle.Width, 0)
        End Using

    End Sub

#End Region

#Region "ButtonsClick"

    Private Sub BtnIncolla_Click(sender As Object, e As EventArgs) Handles BtnIncolla.Click

        ' Clipboard access can throw when another process holds the clipboard; any exception is
        ' swallowed, so the click then simply does nothing.
        Try
            If Clipboard.ContainsText() Then
                Dim oneLine As String = Clipboard.GetText
                If Not String.IsNullOrEmpty(oneLine) Then
                    ' Surrounding whitespace and line breaks are removed, and selecting the text
                    ' lets the next keystroke replace it.
                    TxtInput.Text = oneLine.Trim
                    TxtInput.SelectAll()
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BtnCalcolatrice_Click(sender As Object, e As EventArgs) Handles BtnCalcolatrice.Click
        Try
            ' Started by name through the shell; if it cannot be launched the user sees the
            ' exception message in a warning box.
            Process.Start("calc")   ' Windows
        Catch ex As Exception
            MessageBox.Show("Calc error :" & ex.Message, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

    Private Sub TraduciInterfaccia()

        ' The window title is translated on its own because it is not part of Me.Controls.
        Me.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text) ' Traduci il titolo del form

        TraduciControlli(Me.Controls)

        Dim myForm As Form, myControl As Object
        If TypeOf Me Is Form Then
            myForm = Me
            For Each myControl In myForm.Controls
                If TypeOf myControl Is ToolStrip Then TraduciToolStrip(DirectCast(myControl, ToolStrip))
                If TypeOf myControl Is ToolStripMenuItem Then TraduciToolStripMenuItems(DirectCast(myControl, ToolStripMenuItem))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recurses into every control that has children, so controls inside panels, group boxes and
    ''' tab pages are reached. Select Case True runs only the first branch whose type test matches;
    ''' a ToolStrip goes to the item walker because its items are not child controls, and any other
    ''' control keeps its text.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls

            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(DirectCast(ctrl, ToolStrip))
                Case Else
            End Select

            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Buttons and labels get text and tooltip translated, menu items get their text translated and
    ''' drop-down buttons get both, before each of the last two descends into its drop-down list;
    ''' other item kinds such as separators are left untouched.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)

        For Each item As ToolStripItem In toolStrip.Items

            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)

            ElseIf TypeOf item Is ToolStripMenuItem Then

                item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))

            ElseIf TypeOf item Is ToolStripDropDownButton Then

                item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(DirectCast(item, ToolStripDropDownButton))

            End If

        Next

    End Sub

    ''' <summary>
    ''' Translates each drop-down entry's text and tooltip, recursing into submenus so nested menus
    ''' of any depth are covered.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            ' Se il sottoelemento è anch'esso un ToolStripMenuItem, ricorsivamente traduci i suoi sottoelementi
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk as for menu items, applied to a drop-down button's list; nested menu items
    ''' continue through TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            ' Se il sottoelemento è anch'esso un ToolStripMenuItem, ricorsivamente traduci i suoi sottoelementi
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
