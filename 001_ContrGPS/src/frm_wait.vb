''' <summary>
''' Shows a wait message chosen by the type code passed to the constructor. Only type 1 sets a text
''' and a centred background image at load; any other code leaves the designer defaults.
''' </summary>
Public Class frm_wait
    Private TipoMsg As Short
    Public Sub New(ByVal Tipo As Short)

        ' chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        TipoMsg = Tipo
    End Sub
    Private Sub frm_wait_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Select Case Me.TipoMsg
            Case 1
                Me.LblInfo.Text = "Collegamento antenna in corso, attendere ..."
                Me.BackgroundImage = My.Resources.collegamento_gnss
                Me.BackgroundImageLayout = ImageLayout.Center
        End Select
    End Sub
    Private Sub frm_wait_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

    End Sub
End Class
