Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports Xunit

''' <summary>Licence request, component download, FTP publish, demo splash, connection strings.</summary>
Public Class ToolsTests
    Public Sub New()
        TestHost.Init()
    End Sub

    Private Shared Function NewTemp() As String
        ' Each call gets its own GUID-named folder under the temp path, so tests never share
        ' files.
        Dim d = Path.Combine(Path.GetTempPath(), "RendaZaTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Runs body with a loopback FTP server (user nuv, password segreto) on root; body gets its port.</summary>
    Private Shared Sub WithFtpServer(root As String, body As Action(Of Integer))
        ' Binding to port 0 makes the system choose a free port; the listener is stopped again so
        ' that the FTP server can bind that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' Starts pyftpdlib on loopback with write access (-w), the given root (-d) and one user
        ' and password; standard error is redirected so the server's log does not reach the test
        ' output.
        Using ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {port} -w -d {root} -u nuv -P segreto") With {.UseShellExecute = False, .RedirectStandardError = True})
            Try
                ' Polls for up to 50 tries at 100 ms, about five seconds, until a TCP connection
                ' succeeds; if it never does, body still runs and fails on its own.
                For i = 1 To 50
                    Try
                        Using c As New Sockets.TcpClient("127.0.0.1", port)
                        End Using
                        Exit For
                    Catch
                        Threading.Thread.Sleep(100)
                    End Try
                Next
                body(port)
            Finally
                ' The server is killed in Finally, so it stops even when an assert in body fails.
                ftp.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Types that server's address, user and password into FrmPubNuv.</summary>
    Private Shared Sub TypeFtpLogin(d As Form, port As Integer)
        ' The address is typed as host:port, with no scheme.
        Ctl(Of TextBox)(d, "TxtFtpURL").Text = $"127.0.0.1:{port}"
        Ctl(Of TextBox)(d, "TxtNomeUte").Text = "nuv"
        Ctl(Of TextBox)(d, "TxtPassword").Text = "segreto"
    End Sub

    <Fact>
    Public Sub EncryptedConnectionStringIsDecryptedParsedAndBuilt()
        ' Fields in order: database, user, password, host, port, timeout, charset; the expected
        ' string below maps topo to Database, 3306 to Port and 10 to Connection Timeout.
        Dim plain = "topo|ute|pw|127.0.0.1|3306|10|utf8"
        Dim enc As String
        ' Encrypts as DecryptConnectionString expects: PBKDF2 with SHA-256, 10000 iterations and
        ' the UTF-8 bytes of the salt; the first 32 derived bytes are the AES key and the next 16,
        ' since GetBytes continues the same stream, the IV; the cipher text is Base64.
        Using kdf As New Rfc2898DeriveBytes("segreto", Encoding.UTF8.GetBytes("SALE-1234"), 10000, HashAlgorithmName.SHA256), aes As Aes = Aes.Create()
            aes.Key = kdf.GetBytes(32)
            aes.IV = kdf.GetBytes(16)
            Dim data = Encoding.UTF8.GetBytes(plain)
            enc = Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
        Assert.Equal(plain, DatabaseConnectionManager.DecryptConnectionString(enc, "segreto", "SALE-1234"))
        ' A wrong password derives another key, so decryption fails; Assert.Throws(Of Exception)
        ' needs that exact type, so the failure comes out as a plain Exception.
        Assert.Throws(Of Exception)(Function() DatabaseConnectionManager.DecryptConnectionString(enc, "sbagliato", "SALE-1234"))
        Dim p = DatabaseConnectionManager.ParseConnectionString(plain)
        ' SslMode=Required is added although the parsed fields have none for it.
        Assert.Equal("Server=127.0.0.1;Port=3306;Database=topo;Uid=ute;Pwd=pw;Connection Timeout=10;Charset=utf8;SslMode=Required;",
                     DatabaseConnectionManager.CreateMySqlConnectionString(p))
        ' Three fields are fewer than the seven the parser needs, so it throws.
        Assert.Throws(Of Exception)(Function() DatabaseConnectionManager.ParseConnectionString("topo|ute|pw"))
        Dim file = Path.Combine(NewTemp(), "conn.thn")
        DatabaseConnectionManager.SaveEncryptedConnectionToFile(enc, file)
        Assert.Equal(enc, IO.File.ReadAllText(file))
        Dim ex = Assert.Throws(Of Exception)(Function() DatabaseConnectionManager.GetConnectionStringFromUrl("https://conn.invalid/c.thn", "segreto", "u", "p", "SALE-1234"))
        Assert.StartsWith("Apache connection error", ex.Message)
    End Sub

    <Fact>
    Public Sub CloudFolderIsPublishedByFtpAndTheOldCopyKept()
        ' root holds the local Nuvola folder; remote is the FTP server's root, read directly
        ' afterwards to check what arrived.
        Dim root = NewTemp(), remote = NewTemp()
        Dim nuv = Path.Combine(root, "Nuvola")
        Directory.CreateDirectory(Path.Combine(nuv, "img"))
        File.WriteAllText(Path.Combine(nuv, "index.htm"), "<html></html>")
        File.WriteAllText(Path.Combine(nuv, "img", "p.txt"), "1 2 3")
        WithFtpServer(remote, Sub(port)
            ' The folder is published twice, so the second pass finds an earlier Nuvola on the
            ' server and keeps it under another name.
            For pass = 1 To 2
                Using f As New FrmPubNuv With {.DirWork = nuv, .FileHTM = Path.Combine(nuv, "index.htm")}
                    Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                           Sub(d)
                                               ' The first click, with no address typed, gives the
                                               ' first message; the second, after logging in,
                                               ' transfers.
                                               Click(d, "BtnTransfer")
                                               TypeFtpLogin(d, port)
                                               Click(d, "BtnTransfer")
                                               d.Close()
                                           End Sub)
                    Assert.Equal("Inserire l'indirizzo del server", msgs(0))
                    Assert.StartsWith("Trasferimento completato", msgs(1))
                End Using
                ' Waits over a second so that the two passes cannot produce the same 14-digit
                ' folder name.
                Threading.Thread.Sleep(1100)
            Next
        End Sub)
        Assert.Equal("1 2 3", File.ReadAllText(Path.Combine(remote, "Nuvola", "img", "p.txt")))
        Assert.Equal("<html></html>", File.ReadAllText(Path.Combine(remote, "Nuvola", "index.htm")))
        ' Exactly one folder besides Nuvola exists: the copy moved aside on the second pass, since
        ' the first found nothing to keep.
        Dim old = Directory.GetDirectories(remote).Select(Function(d) Path.GetFileName(d)).Single(Function(n) n <> "Nuvola")
        Assert.Matches("^\d{14}$", old)
        Assert.True(File.Exists(Path.Combine(remote, old, "img", "p.txt")))
    End Sub

    <Fact>
    Public Sub CloudFolderNamedLikeItsParentIsPublished()
        ' The remote subfolder path starts at the work folder, not at the first folder of that name.
        Dim remote = NewTemp(), nuv = Path.Combine(NewTemp(), "Rilievo", "Rilievo")
        Directory.CreateDirectory(Path.Combine(nuv, "img"))
        File.WriteAllText(Path.Combine(nuv, "img", "p.txt"), "1 2 3")
        WithFtpServer(remote, Sub(port)
            ' Once without and once with a trailing separator; both must publish into the same
            ' remote folder.
            For Each work In {nuv, nuv & "/"}
                Using f As New FrmPubNuv With {.DirWork = work, .FileHTM = Path.Combine(nuv, "index.htm")}
                    Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                           Sub(d)
                                               TypeFtpLogin(d, port)
                                               Click(d, "BtnTransfer")
                                               d.Close()
                                           End Sub)
                    Assert.StartsWith("Trasferimento completato", msgs.Single())
                End Using
                Assert.Equal("1 2 3", File.ReadAllText(Path.Combine(remote, "Rilievo", "img", "p.txt")))
                Threading.Thread.Sleep(1100)
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub FailedUpdateDownloadIsAnError()
        ' A download that fails is reported as such and no installer is handed over.
        Dim tmp = NewTemp()
        ' Nothing listens on port 1 of loopback, so the download fails at once.
        Using f As New FrmAgg With {.FileAgg = "http://127.0.0.1:1/agg.exe", .DownDir = tmp, .Ute = "LIC01", .VerSoft = 1000000}
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       Click(d, "BtnDownload")
                                       Dim t = Now
                                       ' Pumps messages for up to 30 seconds until the close
                                       ' button is enabled again, the sign that the download
                                       ' finished; meanwhile the other timer closes the error box.
                                       While Not Ctl(Of Button)(d, "BtnClose").Enabled AndAlso Now.Subtract(t).TotalSeconds < 30
                                           Application.DoEvents()
                                           Threading.Thread.Sleep(20)
                                       End While
                                       d.Close()
                                   End Sub)
            Assert.Equal("Errore! Il download non è stato completato!", msgs(0))
            ' Separators are normalised first, so the check holds on either path style: FileAgg is
            ' not set to the installer in the download folder.
            Assert.NotEqual(Path.Combine(tmp, "aggthp.exe"), f.FileAgg.Replace("\", "/"))
        End Using
    End Sub

    <Fact>
    Public Sub LicenceRequestIsCopiedAndWrittenAsAReport()
        Dim tmp = NewTemp()
        Using f As New frm_reg("key") With {.ZalvoroTempDir = tmp, .ZalvoroResDir = TestHost.ResDir, .Versione = 1000000, .VerPers = 0, .CodePC = "PC-42"}
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       ' Any other window, such as the editor that shows the
                                       ' report, is simply closed.
                                       If TypeOf d IsNot frm_reg Then
                                           d.Close()
                                           Return
                                       End If
                                       ' The first click, with no header, gives the first message;
                                       ' the header is typed in lower case and the report holds it
                                       ' upper-cased.
                                       Click(d, "BtnAppunti")
                                       Ctl(Of TextBox)(d, "TxtIntest").Text = "studio rossi"
                                       Ctl(Of TextBox)(d, "Txtemail").Text = "mario@rossi.example"
                                       Click(d, "BtnAppunti")
                                       ' The report opens in the editor, a window of its own; clicked from the queue so
                                       ' that the editor is closed like any other window.
                                       d.BeginInvoke(Sub()
                                                         Click(d, "BtnFax")
                                                         d.Close()
                                                     End Sub)
                                   End Sub)
            Assert.Equal("Intestazione non corretta. Inserire l'intestazione della licenza d'uso", msgs(0))
            Assert.StartsWith("La richiesta di abilitazione è stata copiata negli appunti", msgs(1))
        End Using
        ' Read with Encoding.Default, the encoding the report is expected in.
        Dim rep = File.ReadAllText(Path.Combine(tmp, "regthp.rep"), Encoding.Default)
        Assert.Contains("STUDIO ROSSI", rep)
        Assert.Contains("PC-42", rep)
    End Sub

    <Fact>
    Public Sub DemoSplashAndComponentDownload()
        ' With VerPers 4 the splash lists the modules shown in the assert below.
        Using f As New frm_StartDemo With {.VerPers = 4}
            Dim moduli = "", img As Image = Nothing
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       moduli = Ctl(Of Label)(d, "LblModuli").Text
                                       img = d.BackgroundImage
                                       ' Label has no PerformClick, so its protected OnClick is
                                       ' invoked by reflection; no help file is found, which gives
                                       ' the only message.
                                       Ctl(Of Label)(d, "LblLink3").GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ctl(Of Label)(d, "LblLink3"), {EventArgs.Empty})
                                       d.Close()
                                   End Sub)
            Assert.Equal("( Modulo PRO + NUV + AGRI )", moduli)
            Assert.NotNull(img)
            Assert.Equal({"Non trovo il file della guida in linea"}, msgs)
        End Using
        ' The .invalid host cannot be reached, and the form answers with its no-connection message
        ' rather than starting a download.
        Using f As New FrmDownComp With {.CompName = "Modulo NUV", .CompURL = "https://components.invalid/nuv.exe"}
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       Click(d, "BtnDownload")
                                       d.Close()
                                   End Sub)
            Assert.Equal({"Connessione Internet necessaria !"}, msgs)
        End Using
    End Sub
End Class
