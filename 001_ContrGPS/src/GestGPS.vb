''' <summary>
''' Opens the tracking-report form modally and passes it the report file, the resource and temp
''' directories and the tablet flag. The form is disposed once the dialog closes.
''' </summary>
Public Class GestGPS
    Public Sub New()
    End Sub
    Public Sub RapportoTracciamento(ByVal FileRapp As String, ByVal ThpResDir As String, ByVal ThpTempDir As String, ByVal TabletMode As Boolean)
        Dim frm_rapp_t As New frm_rapp_tracc
        frm_rapp_t.TabletMode = TabletMode
        frm_rapp_t.FileTracc = FileRapp
        frm_rapp_t.ThpResDir = ThpResDir
        frm_rapp_t.ThpTempDir = ThpTempDir
        frm_rapp_t.ShowDialog()
        frm_rapp_t.Dispose()
    End Sub
End Class
