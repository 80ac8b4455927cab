''' <summary>
''' A modal picker that lists places by name and code in a single-selection grid and hands the
''' chosen code back through CodeComSel. The caller reads CodeComSel after the dialog closes: the
''' select button stores the second column of the selected row, and cancel stores an empty string.
''' Load shrinks the form to end just past the select button. Paint fills a gradient band behind the
''' buttons using colours read from settings.
''' </summary>
Public Class FrmSelComune    

    Private _CodeComSel As String

    Public Property CodeComSel() As String
        Get
            Return _CodeComSel
        End Get
        Set(ByVal value As String)
            _CodeComSel = value
        End Set
    End Property


    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        With ListComuni
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            ' With single selection, SelectedItems holds at most one row, which btn_sel_Click
            ' relies on.
            .MultiSelect = False

            .Columns.Add("Nome Comune", 230, HorizontalAlignment.Left)
            .Columns.Add("Codice", 60, HorizontalAlignment.Left)
        End With
        


    End Sub

    Private Sub FrmSelComune_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = GetColorTheme(1)

        'la dimensione effettiva è diversa da quella inserita, ho bisogno
        'della dimensione esatta per redimensionare la finestra
        Dim differenceX, differenceY As Int16
        ' Outer size minus client size gives the border and title bar, so the new size leaves a
        ' 6-pixel client margin; e.g. Width 300, client 284, btn_sel at 200 with width 80 gives
        ' 200+80+16+6 = 302.
        differenceX = Me.Width - Me.ClientRectangle.Width
        differenceY = Me.Height - Me.ClientRectangle.Height

        Me.Width = btn_sel.Left + btn_sel.Width + differenceX + 6
        Me.Height = btn_sel.Top + btn_sel.Height + differenceY + 6

    End Sub

    Private Sub FrmSelComune_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The band starts 6 pixels above the cancel button and reaches the bottom of the client
        ' area.
        Dim GradientRec As New Rectangle(0, btn_annulla.Top - 6, _
                                         Me.ClientRectangle.Width, Me.ClientRectangle.Height - btn_annulla.Top + 6)

        Using myBrush As New Drawing.Drawing2D.LinearGradientBrush _
         (GradientRec, Me.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(myBrush, GradientRec)
        End Using

        Using myPen As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(myPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    Private Sub btn_annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        ' An empty string tells the caller nothing was chosen; closing a modal dialog does not
        ' dispose it, so the value stays readable.
        CodeComSel = ""
        Me.Close()

    End Sub

    Private Sub btn_sel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_sel.Click
        Dim i As Int16

        ' The body exits on its first pass, so only the first selected row counts; with none
        ' selected, the warning shows and the dialog stays open.
        For i = 0 To ListComuni.SelectedItems.Count - 1
            CodeComSel = ListComuni.SelectedItems(i).SubItems(1).Text
            Me.Close()
            Exit Sub
        Next

        MessageBox.Show("Selezionare un Comune", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

    End Sub
    ''' <summary>
    ''' Settings hold "R,G,B" text, e.g. "218,222,230" gives 218, 222, 230; unknown types give
    ''' black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Try
            Dim appSetting As String


            Select Case TypeC
                Case 1
                    appSetting = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    appSetting = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    appSetting = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    appSetting = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    appSetting = "0,0,0"
            End Select


            appSetting = appSetting.Trim()


            ' A missing comma, non-numeric text or a value above 255 throws, and the catch returns
            ' gray.
            Dim red As Int16 = CInt(appSetting.Substring(0, appSetting.IndexOf(",")))
            Dim green As Int16 = CInt(appSetting.Substring(appSetting.IndexOf(",") + 1, appSetting.LastIndexOf(",") - appSetting.IndexOf(",") - 1))
            Dim blue As Int16 = CInt(appSetting.Substring(appSetting.LastIndexOf(",") + 1))

            Return Color.FromArgb(red, green, blue)


        Catch ex As Exception
            Return Color.Gray
        End Try


    End Function
End Class
