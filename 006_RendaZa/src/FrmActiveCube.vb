' A small dialog where the user picks one of two radio-button options, and the result is left in
' TipoAtt: 1 for OpUSB, 2 for OpWWW, 0 for cancel. The constructor runs a recursive translation
' pass over captions, tooltips and menu items through TradGlob.TraduciDaMemoria. On load the form
' resizes itself to end just past BtnCont. On paint it draws a gradient band behind the buttons,
' using theme colours read from "R,G,B" configuration strings. Both buttons hide the form rather
' than close it, so the instance and its TipoAtt value outlive the dialog.
Imports Language.Lingue


Public Class FrmActiveCube

    ''' <summary>
    ''' Result code set by the buttons. If neither radio button is checked, BtnCont leaves the
    ''' previous value in place.
    ''' </summary>
    Public Property TipoAtt As Short
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")


    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because the controls and their design-time texts must
        ' already exist to be translated.
        TraduciInterfaccia()
    End Sub

#Region "Grafico"
    Private Sub FrmActiveCube_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = GetColorTheme(1)
        ' Outer size minus client size gives the border and title-bar thickness. For example, with
        ' BtnCont.Left 200, BtnCont.Width 90 and a 16-pixel horizontal border, the width becomes
        ' 200+90+16+9 = 315.
        Dim ExtraSpaceH As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim ExtraSpaceV As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = Me.BtnCont.Left + Me.BtnCont.Width + ExtraSpaceH + 9
        Me.Height = Me.BtnCont.Top + Me.BtnCont.Height + ExtraSpaceV + 9

    End Sub

    Private Sub FrmActiveCube_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' The band starts 6 pixels above BtnCont and runs to the bottom of the client area.
        Dim RectLinearGradient As New Rectangle(0, BtnCont.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnCont.Top + 6)
        ' A 90-degree angle makes the gradient vertical, going from the form's background colour
        ' at the top to theme colour 2 at the bottom.
        Using br As New System.Drawing.Drawing2D.LinearGradientBrush(RectLinearGradient, Me.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(br, RectLinearGradient)
        End Using


        Using p As Pen = New Pen(Drawing.Color.DarkGray, 1)
            ' Thin separator along the top edge of the client area.
            e.Graphics.DrawLine(p, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub
#End Region

#Region "Button"

    Private Sub btn_annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        TipoAtt = 0
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Parses an "R,G,B" string by using the first and last commas. For "218,222,230", IndexOf
    ''' gives 3, so R is "218". LastIndexOf gives 7, so G is Substring(4, 3), which is "222". B is
    ''' Substring(8), which is "230". Any failure, such as a missing comma, non-numeric text or a
    ''' component above 255, falls through to Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color

        Try


            Dim strClrTheme As String
            Dim rG, gG, bG As Int16

            Select Case TypeC
                Case 1 : strClrTheme = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 : strClrTheme = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 : strClrTheme = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 : strClrTheme = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else : strClrTheme = "0,0,0"
            End Select
            strClrTheme = strClrTheme.Trim()

            rG = CInt(strClrTheme.Substring(0, strClrTheme.IndexOf(",")))
            ' With only one comma, the first and last positions coincide, the length becomes -1,
            ' and Substring throws. The colour then becomes Gray.
            gG = CInt(strClrTheme.Substring(strClrTheme.IndexOf(",") + 1, strClrTheme.LastIndexOf(",") - strClrTheme.IndexOf(",") - 1))
            bG = CInt(strClrTheme.Substring(strClrTheme.LastIndexOf(",") + 1))

            Return System.Drawing.Color.FromArgb(rG, gG, bG)

        Catch ex As Exception
            Return System.Drawing.Color.Gray
        End Try



    End Function

    Private Sub BtnCont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCont.Click

        If OpUSB.Checked Then
            TipoAtt = 1
        ElseIf OpWWW.Checked Then
            TipoAtt = 2
        End If

        Me.Hide()

    End Sub
#End Region

#Region "Traduzione dell'interfaccia"
    Private Sub TraduciInterfaccia()

        ' The title bar text is translated in addition to the child controls.
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduzione dei controlli nella maschera
        TraduciControlli(Me.Controls)

        'Traduzione del menu della Form.
        If TypeOf Me Is Form Then
            Dim f As Form = CType(Me, Form)
            For Each ctr As Object In f.Controls
                If TypeOf ctr Is ToolStrip Then
                    TraduciToolStrip(CType(ctr, ToolStrip))
                End If
                If TypeOf ctr Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctr, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Select Case True applies only the first matching type. Controls of other types keep
            ' their text but are still descended into below.
            Select Case True
                Case TypeOf ctrl Is Button : ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label : ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox : ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton : ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage : ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox : ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip : TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else
            End Select

            ' Recursion reaches controls nested inside containers such as GroupBox and TabPage.
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ' Traduzione dei ToolStrip, ToolStripMenuItem, e ToolStripDropDownButton
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            ' Buttons and labels get both text and tooltip translated. Menu items get their text
            ' translated, then their dropdown children.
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

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Every dropdown entry gets its text and tooltip translated, and nested submenus are
        ' handled by recursion to any depth.
        For Each subMenuItem As ToolStripItem In menuItem.DropDownItems
            subMenuItem.Text = TradGlob.TraduciDaMemoria(subMenuItem.Text)
            subMenuItem.ToolTipText = TradGlob.TraduciDaMemoria(subMenuItem.ToolTipText)
            If TypeOf subMenuItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subMenuItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Same as for menu items, but starting from a dropdown button's entries. Any submenus are
        ' handed to TraduciToolStripMenuItems.
        For Each subMenuItem As ToolStripItem In dropDownButton.DropDownItems
            subMenuItem.Text = TradGlob.TraduciDaMemoria(subMenuItem.Text)
            subMenuItem.ToolTipText = TradGlob.TraduciDaMemoria(subMenuItem.ToolTipText)
            If TypeOf subMenuItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subMenuItem, ToolStripMenuItem))
            End If
        Next
    End Sub
#End Region

End Class
