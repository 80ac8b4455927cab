' A small option dialog where the user picks one of three radio-button choices, which it stores in
' TipoAtt (0 on cancel) before hiding itself rather than closing. During construction every
' visible caption is passed through TradGlob.TraduciDaMemoria: the window title, nested controls,
' tool strips and their menus, recursively. On load it takes its background from a stored colour
' setting and resizes itself around BtnCont. Painting adds a gradient band behind the buttons.
' Colours are read as "R,G,B" setting strings, and any parse failure falls back to gray.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ConfigLib.ConfigManager
Imports Language.Lingue

Public Class FrmOpAttivazione
    ''' <summary>
    ''' Backing field for TipoAtt: 0 means cancelled, and 1, 2 and 3 correspond to OpUSB, OpTLI and
    ''' OpREG. It stays 0 until one of the buttons is clicked.
    ''' </summary>
    Private _TipoAtt As Short
    Private striLingua As String = GetSetting("Language", "ITA")

    Public Property TipoAtt As Short
        Get
            Return _TipoAtt
        End Get
        Set(value As Short)
            _TipoAtt = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Aggiunge il codice di inizializzazione dopo la chiamata a InitializeComponent
        ' Traduci l'interfaccia
        TraduciInterfaccia()
    End Sub

    Private Sub FrmOpAttivazione_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Imposta i colori dello sfondo
        Me.BackColor = GetColorTheme(1)
        ' Aggiusta l'altezza e la larghezza della finestra in base alla dimensione dei pulsanti
        Dim diffW As Int16 = (Me.Width - Me.ClientRectangle.Width)
        ' diffW and diffH are the border and title-bar thickness, so adding them turns client
        ' coordinates into outer window size. For example, BtnCont.Left 200, Width 90 and diffW 16
        ' give Width 200+90+16+9 = 315, leaving a 9-pixel margin right of the button.
        Dim diffH As Int16 = (Me.Height - Me.ClientRectangle.Height)
        Me.Width = (BtnCont.Left + BtnCont.Width + diffW + 9)
        Me.Height = (BtnCont.Top + BtnCont.Height + diffH + 9)
    End Sub

    Private Sub btn_annulla_Click(sender As Object, e As EventArgs) Handles btn_annulla.Click
        Me.TipoAtt = 0
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The options are tested in order and the first checked one wins. If none is checked, TipoAtt
    ''' keeps whatever value it already had.
    ''' </summary>
    Private Sub BtnCont_Click(sender As Object, e As EventArgs) Handles BtnCont.Click

        If OpUSB.Checked Then
            Me.TipoAtt = 1
        ElseIf OpTLI.Checked Then
            Me.TipoAtt = 2
        ElseIf OpREG.Checked Then
            Me.TipoAtt = 3
        End If
        Me.Hide()

    End Sub

    Private Sub FrmOpAttivazione_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Colora il rettangolo inferiore
        Dim rect As New Rectangle(0, BtnCont.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnCont.Top + 6)
        ' The rectangle begins 6 pixels above BtnCont and runs to the bottom of the client area.
        ' The 90-degree angle makes the fill run top to bottom, from the window background to
        ' theme colour 2.
        Using bckBrush As New LinearGradientBrush(rect, Me.BackColor, GetColorTheme(2), 90, False)
            e.Graphics.FillRectangle(bckBrush, rect)
        End Using
        Using bckPen As New Pen(Color.DarkGray, 1.0)
            ' Draws a 1-pixel separator along the top edge of the client area.
            e.Graphics.DrawLine(bckPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Codes 1 to 4 select a stored setting with a default; any other code yields black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Try
            Dim setting As String
            Select Case TypeC
                Case 1 'Sfondo finestra principale
                    setting = GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'Sfondo toolbar
                    setting = GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'Sfondo barra di stato principale
                    setting = GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'Colore testi barra di stato principale
                    setting = GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    setting = "0,0,0"
            End Select
            setting = setting.Trim()
            ' The red part ends at the first comma, green lies between the first and last commas,
            ' and blue follows the last comma. For "218,222,230", IndexOf gives 3 and LastIndexOf
            ' 7, so green is Substring(4, 3) = "222". With no comma, or only one, a Substring
            ' length goes negative and throws, as does a component outside 0–255 in FromArgb; both
            ' end in the Catch.
            Dim rValue As Int16 = CInt(setting.Substring(0, setting.IndexOf(",")))
            Dim gValue As Int16 = CInt(setting.Substring(setting.IndexOf(",") + 1, setting.LastIndexOf(",") - setting.IndexOf(",") - 1))
            Dim bValue As Int16 = CInt(setting.Substring(setting.LastIndexOf(",") + 1))

            Return Color.FromArgb(rValue, gValue, bValue)
        Catch ex As Exception
            Return Color.Gray ' Default color or an alternative in case of an error
        End Try
    End Function

    ' Funzione per tradurre l'interfaccia
    Private Sub TraduciInterfaccia()

        ' Traduci i testi della finestra
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci i testi dei controlli (labels, pulsanti, menu, ecc.)
        TraduciControlli(Me.Controls)

        ' Traduci i testi dei ContextMenuStrip e dei Menu
        If TypeOf Me Is Form Then
            Dim frm As Form = CType(Me, Form)
            ' Walks only the form's direct children, routing tool strips to the item translator.
            For Each ctrl As Object In frm.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ' Funzione ricorsiva per tradurre i controlli
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)

        ' Select Case True runs the first matching case, so each control's Text is translated
        ' once. Children are visited whether or not the parent matched a case, making this a
        ' depth-first walk of the whole control tree.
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
                Case Else

            End Select
            ' Se il controllo contiene altri controlli figli, traduci anche quelli
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next

    End Sub

    ' Funzione per tradurre i testi dei controlli ToolStrip
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' Only the listed item types are touched. Menu items get their text here and their
        ' sub-items through TraduciToolStripMenuItems; drop-down buttons also have their tooltip
        ' and items translated.
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ' Funzione ricorsiva per tradurre i testi dei controlli di un ToolStripMenuItem
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Every drop-down item, whatever its type, gets text and tooltip translated. Recursion
        ' descends only into nested menu items, so submenus of any depth are covered.
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ' Funzione per tradurre i testi dei controlli ToolStripDropDownButton
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Same walk as for menu items, starting from the drop-down button's own list and handing
        ' nested menus to TraduciToolStripMenuItems.
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
