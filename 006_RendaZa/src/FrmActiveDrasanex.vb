' Shows a dialog in which the user picks one of two options and reads the choice back through
' TipoAtt: 1 for OpUSB, 2 for OpWWW, 0 on cancel. Both buttons hide the form instead of closing
' it, so the caller keeps the instance and can read TipoAtt after the dialog returns. The
' constructor translates every caption by walking the control tree and any ToolStrip items. On
' load the form shrinks to fit around BtnCont, and on paint it draws a gradient band behind that
' button. The band and background colours come from "r,g,b" configuration strings.
Option Strict Off
Option Explicit On

Public Class FrmActiveDrasanex
	''' <summary>
	''' Holds the result code. It starts at 0 as the Short default, and it keeps its previous value
	''' when Continue is pressed with neither option checked.
	''' </summary>
	Private _TipoAtt As Short
	Public Property TipoAtt() As Short
		Get
			Return _TipoAtt
		End Get
		Set(ByVal Value As Short)
			_TipoAtt = Value
		End Set
	End Property

#Region "Variabili e costanti"
	''' <summary>
	''' Read from configuration once, when the form instance is created, with ITA passed as the
	''' default.
	''' </summary>
	Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")
#End Region

    ''' <summary>
    ''' Translation has to run after InitializeComponent, because the controls and their design-time
    ''' texts must exist before TraduciDaMemoria can replace them.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        TraduciInterfaccia()
    End Sub

    Private Sub FrmActiveCube_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'*****************************************************************************************
		'Form_Load
		'Routine di inizializzazione form
		'11/03/2014*******************************************************************************

        Me.BackColor = GetColorTheme(1)

		' The border and title-bar size is the outer size minus the client size. For example,
		' Width 300 with a client width of 284 gives 16.
		Dim origWidth As Short = Me.Width - Me.ClientRectangle.Width
		Dim origHeight As Short = Me.Height - Me.ClientRectangle.Height

		'Setto l'altezza e la larghezza form al mimino consentito
        Me.Width = BtnCont.Left + BtnCont.Width + origWidth + 9
        ' The form edge is placed 9 pixels past the right and bottom of BtnCont. For example, Left
        ' 200 + Width 80 + border 16 + 9 gives Width 305.
        Me.Height = BtnCont.Top + BtnCont.Height + origHeight + 9
	End Sub

    'FrmActive_btn_annulla_Click
    '
    Private Sub btn_annulla_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btn_annulla.Click
        '*****************************************************************************************
        'Rimando lo stesso messaggio di chiusura utilizzato dal bottone OK
        TipoAtt = 0
        ' Hiding instead of closing keeps the form object alive, so the caller can still read
        ' TipoAtt.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' TypeC 1 to 4 each choose a configuration key with its own default, and any other value gives
    ''' black. Any parse or range failure falls back to Color.Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Dim clrTheme As Color
        Try
            Dim colString As String
            Dim red, green, blue As Short
            Select Case TypeC
                Case 1
                    colString = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    colString = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    colString = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    colString = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    colString = "0,0,0"
            End Select
            colString = colString.Trim()
            ' The string is split at its first and last comma. "218,222,230" gives red 218, then
            ' green from index 4 with length 7-3-1=3, so "222", and blue "230". With no comma,
            ' Substring gets a length of -1 and throws, which leads to Gray.
            red = CInt(colString.Substring(0, colString.IndexOf(",")))
            green = CInt(colString.Substring(colString.IndexOf(",") + 1, colString.LastIndexOf(",") - colString.IndexOf(",") - 1))
            blue = CInt(colString.Substring(colString.LastIndexOf(",") + 1))
            ' FromArgb throws for any component outside 0-255, so such values also end in the
            ' Catch.
            clrTheme = Color.FromArgb(red, green, blue)
        Catch ex As Exception
            clrTheme = Color.Gray
        End Try
        Return clrTheme
    End Function

    ''' <summary>
    ''' The dialog does not check which option is selected before hiding, so TipoAtt can remain at
    ''' its earlier value.
    ''' </summary>
    Private Sub BtnCont_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCont.Click
        '*****************************************************************************************
        'Rimando lo stesso messaggio di chiusura utilizzato dal bottone OK
        If OpUSB.Checked = True Then
            TipoAtt = 1
        ElseIf OpWWW.Checked = True Then
            TipoAtt = 2
        End If
        Me.Hide()
    End Sub

    'TraduciInterfaccia
    '
    Private Sub TraduciInterfaccia()
        'Titolo dalla memoria
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)

        'traduco i controlli della finestra
        Call TraduciControlli(Me.Controls)

        'traduzione dei controlli nella toolstrip
        If TypeOf Me Is Form Then
            With CType(Me, Form)
                ' Only the form's direct children are scanned here, while TraduciControlli has
                ' already walked the full tree.
                For Each ctrl As Object In .Controls
                    If TypeOf ctrl Is ToolStrip Then
                        Call TraduciToolStrip(ctrl)
                    End If
                    If TypeOf ctrl Is ToolStripMenuItem Then
                        Call TraduciToolStripMenuItems(ctrl)
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Select Case True runs only the first branch whose type test matches. After that, children
    ''' are recursed into whatever the parent's type, so a GroupBox caption is translated and then
    ''' its buttons are too.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        Dim ctrl As Control
        For Each ctrl In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    Call TraduciToolStrip(ctrl)
                Case Else
            End Select

            ' Verifica se il controllo ha figlie e, se sì, chiama ricorsivamente la procedura per tradurle
            If ctrl.HasChildren Then
                Call TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buttons and labels get both Text and ToolTipText translated. Menu items and drop-down
    ''' buttons also pass down to their sub-items.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' Itera attraverso tutti gli elementi nella ToolStrip
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                ' Traduci il Text e il ToolTipText per pulsanti e label
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                ' Traduci il Text e il ToolTipText per gli elementi di menu
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                ' The item is declared as ToolStripItem, and Option Strict Off lets it be passed
                ' where a ToolStripMenuItem is expected.
                Call TraduciToolStripMenuItems(item)
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText) ' Traduci il Text per il ToolStripDropDownButton
                Call TraduciToolStripDropDownButton(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recursion follows the menu nesting. Each item's text and tooltip are translated before its
    ''' own sub-items.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each item As ToolStripItem In menuItem.DropDownItems
            ' Traduce il testo
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)

            If TypeOf item Is ToolStripMenuItem Then
                ' Traduce anche i sottomenu
                Call TraduciToolStripMenuItems(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk as for menu items, starting from a drop-down button's items. Nested menus are
    ''' handed to TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            ' Traduce il testo
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)

            If TypeOf item Is ToolStripMenuItem Then
                ' Traduce anche i sottomenu
                Call TraduciToolStripMenuItems(item)
            End If
        Next
    End Sub

    Private Sub FrmActiveCube_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Create a linear gradient brush.
        Dim rectangolo As New Rectangle(0, BtnCont.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnCont.Top + 6)
        ' An angle of 90 makes the gradient run vertically, from the form background at the top to
        ' theme colour 2 at the bottom. The colour is re-read from configuration on every paint.
        Using linGradBrush As New Drawing2D.LinearGradientBrush(rectangolo, Me.BackColor, GetColorTheme(2), 90.0!, False)
            e.Graphics.FillRectangle(linGradBrush, rectangolo)
        End Using

        Using MyPen As New Pen(Color.DarkGray, 1)
            ' Draws a one-pixel separator across the top edge of the client area.
            e.Graphics.DrawLine(MyPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

End Class
