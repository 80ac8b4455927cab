' Shows an HTML page, given as an absolute path or URI, in a WebView2 control. The constructor
' starts asynchronous browser setup, and the InitializationCompleted handler marks the control
' ready. A timer, started on activation, polls that flag and navigates once, so navigation always
' waits for setup to finish.
Imports System.ComponentModel
Imports TXTextControl.Tools
Imports System.IO
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core

Public Class frm_html

    Dim WebViewReady As Boolean = False
    Dim FileHtml As String

    Public Sub New(_FileHtml As String)

        FileHtml = _FileHtml

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' An Async Sub returns at its first Await, so the constructor finishes before the browser
        ' is ready.
        InitializeWebView()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    Private Async Sub InitializeWebView()
        ' Browser data goes to a folder under the user's temp path, and the environment starts
        ' with an incognito argument.
        Dim TempPathFolder As String = System.IO.Path.GetTempPath + "thptmpedge"
        Dim strParam As String = "--incognito "
        Dim cweboption As CoreWebView2EnvironmentOptions
        cweboption = New CoreWebView2EnvironmentOptions(strParam)

        Dim envtask As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, TempPathFolder, cweboption)
        Await WebView2.EnsureCoreWebView2Async(envtask)
    End Sub

    Private Sub frm_html_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        WebView2.Visible = False
    End Sub

    Private Sub frm_html_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        WebView2.Dispose()
    End Sub

    Private Sub frm_html_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        TimerNav.Enabled = True
    End Sub

    Private Sub TimerNav_Tick(sender As Object, e As EventArgs) Handles TimerNav.Tick
        If WebViewReady = True Then
            Try
                ' FileHtml must be absolute, such as a full file path or URL; otherwise the Uri
                ' constructor throws and the message box reports it.
                WebView2.Source = New Uri(FileHtml, UriKind.Absolute)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Errore imprevisto nello caricare la mappa", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            ' The timer stops after one attempt, success or failure, so a failed load is not
            ' retried.
            TimerNav.Enabled = False
        End If

    End Sub

    Private Sub WebView2_CoreWebView2InitializationCompleted(sender As Object, e As EventArgs) Handles WebView2.CoreWebView2InitializationCompleted
        ' Only a successful setup sets the flag; after a failed one the timer keeps polling
        ' without navigating.
        If DirectCast(e, CoreWebView2InitializationCompletedEventArgs).IsSuccess Then WebViewReady = True
    End Sub
End Class
