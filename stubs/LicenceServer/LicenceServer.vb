' Stand-in for the online licence server that 006_RendaZa's DrasanexActivator calls: POST <BaseUrl>/thp_attiva.php,
' thp_verifica.php, thp_disattiva.php and thp_reset_avvio.php with a JSON body and the X-THP-TOKEN header.
' It listens on 127.0.0.1 only and holds no licence, so it always refuses: every licence call with a token is
' answered {"esito":"NON_TROVATO"}; a call without the token gets 401, an unknown script 404, a GET 405.
' Run alone: LicenceServer.exe [port] (default 8088); Enter stops it, and with no input it runs until killed.
Imports System.IO
Imports System.Net
Imports System.Text

Public Class LicenceServer
    Implements IDisposable

    Private Shared ReadOnly Scripts As String() = {"thp_attiva.php", "thp_verifica.php", "thp_disattiva.php", "thp_reset_avvio.php"}
    Private ReadOnly listener As New HttpListener()

    Public ReadOnly Property BaseUrl As String
    ''' <summary>Each call received, as "script body".</summary>
    Public ReadOnly Property Received As New List(Of String)

    Public Sub New(Optional port As Integer = 0)
        If port = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        BaseUrl = "http://127.0.0.1:" & port
        listener.Prefixes.Add(BaseUrl & "/")
        listener.Start()
        listener.BeginGetContext(AddressOf OnRequest, Nothing)
    End Sub

    Private Sub OnRequest(ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = listener.EndGetContext(ar)
            listener.BeginGetContext(AddressOf OnRequest, Nothing)
        Catch
            Return
        End Try
        Dim script = ctx.Request.Url.AbsolutePath.TrimStart("/"c)
        Dim body As String
        Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            body = r.ReadToEnd()
        End Using
        SyncLock Received
            Received.Add(script & " " & body)
        End SyncLock
        Dim status = 200
        If Not Scripts.Contains(script) Then
            status = 404
        ElseIf ctx.Request.HttpMethod <> "POST" Then
            status = 405
        ElseIf String.IsNullOrEmpty(ctx.Request.Headers("X-THP-TOKEN")) Then
            status = 401
        End If
        Dim answer = If(status = 200, "{""esito"":""NON_TROVATO"",""messaggio"":""Licenza non presente""}", "{""esito"":""ERRORE""}")
        Dim data = Encoding.UTF8.GetBytes(answer)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.ContentLength64 = data.Length
        ctx.Response.OutputStream.Write(data, 0, data.Length)
        ctx.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class

Module Program
    Sub Main(args As String())
        Using srv As New LicenceServer(If(args.Length > 0, CInt(args(0)), 8088))
            Console.WriteLine("Licence server stand-in on " & srv.BaseUrl & " (refuses every licence); Enter stops it.")
            If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub
End Module
