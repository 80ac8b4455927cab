Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports Language.Lingue
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports ConfigLib

''' <summary>
''' Activates, verifies, deactivates and resets a per-computer license by sending JSON POST requests
''' to a remote service and showing translated message boxes for each outcome. Every public call
''' except the two diagnostic helpers first checks connectivity with a ping, then goes through
''' ChiamaApi, which adds the token header and parses the reply into a JObject whose "esito" field
''' picks the outcome. The constructor must run first: it sets the process-wide TLS protocols and
''' fills BaseUrl and ApiToken, which every request reads. Each call and response is appended to a
''' capped log file under the user's application data folder.
''' </summary>
Public Class DrasanexActivator

    ''' <summary>
    ''' Stored without a trailing slash, because each request URL is built as BaseUrl &amp; "/"
    ''' &amp; script name.
    ''' </summary>
    Private BaseUrl As String
    Private ApiToken As String
    ''' <summary>
    ''' Timeout in milliseconds for each ChiamaApi request, so a retry loop can wait this long once
    ''' per attempt.
    ''' </summary>
    Private Const HTTP_TIMEOUT As Integer = 15000

    ' ATTENZIONE: qui uso la chiave Language, come impostata altrove nell'app, tipicamente "ITA" o "ENG".
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' The connection string holds the base URL and the API token, separated by "|". TLS is
    ''' configured before anything else, so a system that cannot use TLS 1.2 fails here and no
    ''' instance is created.
    ''' </summary>
    Public Sub New(ByVal _connectionString As String)

        ' Configura TLS per connessioni sicure
        ConfiguraTlsSicuro()

        ' Only the first two parts are used and any further parts are ignored, so "srv/api/|tok|x"
        ' still gives a base URL and the token "tok".
        Dim parts() As String = _connectionString.Split("|"c)
        If parts.Length < 2 Then
            Throw New Exception("Formato connection string non valido - aggiornare thpkeyconn.thn")
        End If

        Try
            ' Trailing slashes are trimmed so that "srv/api/" plus "thp_attiva.php" becomes
            ' "srv/api/thp_attiva.php", not a path with a double slash.
            BaseUrl = parts(0).TrimEnd("/"c)
            ApiToken = parts(1)
        Catch ex As Exception
            Throw New Exception($"Connection string error: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Asks the user for a user name and key, then activates this computer against the service.
    ''' StriModuli, nomeUte and keyLic are outputs. DataServerMySql changes only when the reply
    ''' carries a server date, so otherwise the caller's value stays as it was.
    ''' </summary>
    Public Sub AttivaLicenza(
        ByRef StriModuli As String,
        ByVal idComputer As String,
        ByVal nomeComputer As String,
        ByRef nomeUte As String,
        ByRef keyLic As String,
        ByRef DataServerMySql As Date
    )

        ' Verifica connessione prima di aprire il form
        If Not HasInternetConnection() Then
            MessageBox.Show(
                ModGlobalTranslate.TradGlob.Traduci("Nessuna connessione Internet disponibile", striLingua, "TabMsg"),
                ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning
            )
            ' Every failure path in this method leaves StriModuli set to this same fixed zero
            ' string, and callers get no separate error flag.
            StriModuli = "00000000000000000"
            Exit Sub
        End If

        ' Form di input
        Dim frmPwd As New FrmRegDrasanex
        ' The form is pre-filled from the settings saved by the last successful activation.
        frmPwd.TxtUte.Text = ConfigManager.GetSetting("UtenteDrasanex", "")
        frmPwd.TxtChiave.Text = ConfigManager.GetSetting("ChiaveAttivazione", "")
        frmPwd.ShowDialog()

        ' On cancel, nomeUte, keyLic and DataServerMySql are left as the caller passed them.
        If frmPwd.AnnullaClick Then
            frmPwd.Close()
            frmPwd.Dispose()
            StriModuli = "00000000000000000"
            Exit Sub
        End If

        ' Trimming and upper-casing here means that " abc " and "ABC" are sent and stored as the
        ' same key.
        Dim NomeUtente As String = frmPwd.TxtUte.Text.Trim().ToUpper()
        Dim KeyLicenza As String = frmPwd.TxtChiave.Text.Trim().ToUpper()
        frmPwd.Close()
        frmPwd.Dispose()

        ' The typed values are returned to the caller before any network call, so they come back
        ' even if activation then fails. They are saved to settings only in the OK branch.
        nomeUte = NomeUtente
        keyLic = KeyLicenza

        Dim tentativo As Integer = 1

        ' Up to five attempts. Each named outcome ends the loop on the first reply. Only an
        ' unrecognised esito, or an exception, leads to a wait and another attempt.
        Do While tentativo <= 5

            Try
                Dim payload As New JObject()
                payload.Add("chiave", KeyLicenza)
                payload.Add("utente", NomeUtente)
                payload.Add("id_computer", idComputer)
                payload.Add("nome_computer", nomeComputer)

                Dim resp As JObject = ChiamaApi("thp_attiva.php", payload)
                ' A reply without "esito" becomes "ERRORE", which falls into Case Else and is
                ' retried like any other unknown outcome.
                Dim esito As String = If(resp("esito") IsNot Nothing, resp("esito").ToString(), "ERRORE")

                Select Case esito
                    Case "OK"
                        ' If the service says OK but sends no module list, the fixed zero string
                        ' is used, so a successful activation can still enable nothing.
                        StriModuli = If(resp("moduli_attivi") IsNot Nothing, resp("moduli_attivi").ToString(), "00000000000000000")
                        If resp("data_server") IsNot Nothing Then
                            DataServerMySql = Convert.ToDateTime(resp("data_server"))
                        End If
                        ' The settings are held in memory first and then written to the file, so
                        ' the next run of this form is pre-filled with the values that worked.
                        ConfigManager.SetSettingOnMemory("UtenteDrasanex", nomeUte)
                        ConfigManager.SetSettingOnMemory("ChiaveAttivazione", keyLic)
                        ConfigManager.SaveFileSetting()
                        Exit Do

                    ' An expired license still updates the server date before returning the zero
                    ' modules string, so the caller can show or compare the server's date.
                    Case "SCADUTA"
                        If resp("data_server") IsNot Nothing Then
                            DataServerMySql = Convert.ToDateTime(resp("data_server"))
                        End If
                        MessageBox.Show(
                            ModGlobalTranslate.TradGlob.Traduci("Licenza scaduta", striLingua, "TabMsg"),
                            ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )
                        StriModuli = "00000000000000000"
                        Exit Do

                    Case "ESAURITO"
                        MessageBox.Show(
                            ModGlobalTranslate.TradGlob.Traduci("Numero attivazioni esaurito", striLingua, "TabMsg"),
                            ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )
                        StriModuli = "00000000000000000"
                        Exit Do

                    Case "NON_TROVATO"
                        MessageBox.Show(
                            ModGlobalTranslate.TradGlob.Traduci("Chiave di licenza o utente non trovati", striLingua, "TabMsg"),
                            ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )
                        StriModuli = "00000000000000000"
                        Exit Do

                    Case "NESSUNO_SLOT"
                        MessageBox.Show(
                            ModGlobalTranslate.TradGlob.Traduci("Nessuno slot PC disponibile", striLingua, "TabMsg"),
                            ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )
                        StriModuli = "00000000000000000"
                        Exit Do

                    ' The service's own "messaggio" text is shown only after the fifth unknown
                    ' reply. Earlier unknown replies are retried without telling the user.
                    Case Else
                        Dim msg As String = If(resp("messaggio") IsNot Nothing, resp("messaggio").ToString(), "Errore sconosciuto")
                        If tentativo < 5 Then
                            Dim rnd As New Random()
                            ' Random.Next excludes its upper bound, so each wait is between 2000
                            ' and 5999 ms. In the worst case, five 15 s timeouts plus four waits
                            ' of about 6 s block the calling thread for roughly 99 s.
                            Dim randomWait As Integer = rnd.Next(2000, 6000)
                            System.Threading.Thread.Sleep(randomWait)
                        Else
                            MessageBox.Show(
                                ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & msg,
                                ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error
                            )
                            StriModuli = "00000000000000000"
                            Exit Do
                        End If
                End Select

            Catch ex As Exception
                ' Each failed attempt is logged with its number, for example "tentativo 3/5",
                ' before the wait or the final message.
                LogDiagnostic($"AttivaLicenza: tentativo {tentativo}/5 - {ex.Message}")
                If tentativo < 5 Then
                    Dim rnd As New Random()
                    Dim randomWait As Integer = rnd.Next(2000, 6000)
                    System.Threading.Thread.Sleep(randomWait)
                Else
                    MessageBox.Show(
                        ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message,
                        ModGlobalTranslate.TradGlob.Traduci("Errore", striLingua, "TabMsg"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error
                    )
                    StriModuli = "00000000000000000"
                    Exit Do
                End If
            End Try

            tentativo += 1

        Loop

        If tentativo > 5 Then
            MessageBox.Show(
                ModGlobalTranslate.TradGlob.Traduci("Impossibile completare l'operazione dopo 5 tentativi. Controllare la connessione e riprovare.", striLingua, "TabMsg"),
                ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error
            )
            StriModuli = "00000000000000000"
        End If

    End Sub

    ''' <summary>
    ''' Returns the module string to use for this session. It falls back to striModuliLocali when
    ''' offline, on an unrecognised reply, or after three failed attempts. It returns the zero
    ''' string only when the service explicitly reports the license as expired or not found.
    ''' </summary>
    Public Function VerificaLicenza(
        ByVal idComputer As String,
        ByVal NomeUte As String,
        ByVal KeyLic As String,
        ByVal striModuliLocali As String,
        ByVal VersioneSoftware As Integer,
        ByRef DataServerMySql As Date
    ) As String

        ' With no connection, the locally stored modules are trusted as they are and no message is
        ' shown.
        If Not HasInternetConnection() Then
            Return striModuliLocali
        End If

        Dim tentativo As Integer = 1

        Do While tentativo <= 3

            Try
                Dim payload As New JObject()
                payload.Add("chiave", KeyLic)
                payload.Add("utente", NomeUte)
                payload.Add("id_computer", idComputer)
                ' The version is sent as a decimal string, for example 42 becomes "42", not as a
                ' JSON number.
                payload.Add("versione", VersioneSoftware.ToString())

                Dim resp As JObject = ChiamaApi("thp_verifica.php", payload)
                Dim esito As String = If(resp("esito") IsNot Nothing, resp("esito").ToString(), "ERRORE")

                Select Case esito
                    Case "OK"
                        If resp("data_server") IsNot Nothing Then
                            DataServerMySql = Convert.ToDateTime(resp("data_server"))
                        End If
                        ' A reply of OK with no module list keeps the local modules instead of
                        ' clearing them.
                        Return If(resp("moduli_attivi") IsNot Nothing, resp("moduli_attivi").ToString(), striModuliLocali)

                    Case "SCADUTA"
                        If resp("data_server") IsNot Nothing Then
                            DataServerMySql = Convert.ToDateTime(resp("data_server"))
                        End If
                        Return "00000000000000000"

                    ' Both an unknown license and an unknown computer disable all modules without
                    ' any message to the user.
                    Case "NON_TROVATO", "PC_NON_TROVATO"
                        Return "00000000000000000"

                    ' Unlike activation, an unrecognised esito returns at once with the local
                    ' modules. Only exceptions are retried here.
                    Case Else
                        Return striModuliLocali
                End Select

            Catch ex As Exception
                LogDiagnostic($"VerificaLicenza: tentativo {tentativo}/3 - {ex.Message}")
                If tentativo < 3 Then
                    Dim rnd As New Random()
                    ' Waits here are between 2000 and 7999 ms, and there are at most three
                    ' attempts, so no more than two waits.
                    Dim randomWait As Integer = rnd.Next(2000, 8000)
                    System.Threading.Thread.Sleep(randomWait)
                Else
                    Return striModuliLocali
                End If
            End Try

            tentativo += 1

        Loop

        Return striModuliLocali

    End Function

    ''' <summary>
    ''' Returns True only when the service answers OK. Every other path shows a message first,
    ''' except an OK reply, and then returns False.
    ''' </summary>
    Public Function DisattivaLicenza(
        ByVal idComputer As String,
        ByVal NomeUte As String,
        ByVal KeyLic As String
    ) As Boolean

        If Not HasInternetConnection() Then
            MessageBox.Show(
                ModGlobalTranslate.TradGlob.Traduci("Nessuna connessione Internet", striLingua, "TabMsg"),
                ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning
            )
            Return False
        End If

        Dim tentativo As Integer = 1

        Do While tentativo <= 5

            Try
                Dim payload As New JObject()
                payload.Add("chiave", KeyLic)
                payload.Add("utente", NomeUte)
                payload.Add("id_computer", idComputer)

                Dim resp As JObject = ChiamaApi("thp_disattiva.php", payload)
                Dim esito As String = If(resp("esito") IsNot Nothing, resp("esito").ToString(), "ERRORE")

                Select Case esito
                    Case "OK"
                        Return True

                    ' Both not-found outcomes end the method on the first reply, with no retry.
                    Case "NON_TROVATO"
                        MessageBox.Show(
                            ModGlobalTranslate.TradGlob.Traduci("Chiave non trovata", striLingua, "TabMsg"),
                            ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information
                        )
                        Return False

                    Case "PC_NON_TROVATO"
                        MessageBox.Show(
                            ModGlobalTranslate.TradGlob.Traduci("ID Computer non trovato", striLingua, "TabMsg"),
                            ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )
                        Return False

                    ' Unrecognised replies are retried up to five times with a random 2000 to 5999
                    ' ms wait, as in AttivaLicenza.
                    Case Else
                        Dim msg As String = If(resp("messaggio") IsNot Nothing, resp("messaggio").ToString(), "Errore sconosciuto")
                        If tentativo < 5 Then
                            Dim rnd As New Random()
                            Dim randomWait As Integer = rnd.Next(2000, 6000)
                            System.Threading.Thread.Sleep(randomWait)
                        Else
                            MessageBox.Show(
                                ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & msg,
                                ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error
                            )
                            Return False
                        End If
                End Select

            Catch ex As Exception
                LogDiagnostic($"DisattivaLicenza: tentativo {tentativo}/5 - {ex.Message}")
                If tentativo < 5 Then
                    Dim rnd As New Random()
                    Dim randomWait As Integer = rnd.Next(2000, 6000)
                    System.Threading.Thread.Sleep(randomWait)
                Else
                    MessageBox.Show(
                        ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message,
                        ModGlobalTranslate.TradGlob.Traduci("Errore", striLingua, "TabMsg"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error
                    )
                    Return False
                End If
            End Try

            tentativo += 1

        Loop

        Return False

    End Function

    ''' <summary>
    ''' Makes a single attempt with no retries. The reply is ignored, and failures are only logged,
    ''' so the caller is never blocked by an error or a dialog.
    ''' </summary>
    Public Sub ResetOraAvvio(
       ByVal idComputer As String,
       ByVal NomeUte As String,
       ByVal KeyLic As String
   )
        ' in caso di errori non mostro messagebox e non blocco il software
        If Not HasInternetConnection() Then
            Exit Sub
        End If
        Try
            Dim payload As New JObject()
            payload.Add("chiave", KeyLic)
            payload.Add("utente", NomeUte)
            payload.Add("id_computer", idComputer)
            ' The parsed response is discarded. An exception raised while calling the service or
            ' parsing its reply is logged in the Catch block below.
            ChiamaApi("thp_reset_avvio.php", payload)
        Catch ex As Exception
            LogDiagnostic($"ResetOraAvvio: {ex.Message}")
        End Try


    End Sub

    ''' <summary>
    ''' Testa connettività e restituisce diagnostica dettagliata (per cliente se problemi)
    ''' </summary>
    Public Function TestConnettivita() As String

        ' Builds a plain-text report for the user. Each test records its result as a line, and
        ' neither test stops the other from running.
        Dim sb As New System.Text.StringBuilder()

        ' Test 1: Internet
        sb.AppendLine($"[1] Connessione Internet: {If(HasInternetConnection(), "✓ OK", "✗ NON DISPONIBILE")}")

        ' Test 2: Server PHP raggiungibile
        Try
            Dim payload As New JObject()
            payload.Add("ping", "test")
            ' The request is built by hand instead of through ChiamaApi, so it uses a shorter 5 s
            ' timeout, writes no log entry, and sends an empty JSON object.
            Dim testRequest As HttpWebRequest = CType(WebRequest.Create($"{BaseUrl}/thp_verifica.php"), HttpWebRequest)
            testRequest.Timeout = 5000
            testRequest.Method = "POST"
            testRequest.Headers.Add("X-THP-TOKEN", ApiToken)
            testRequest.ContentType = "application/json"

            Dim postData As Byte() = System.Text.Encoding.UTF8.GetBytes("{}")
            testRequest.ContentLength = postData.Length

            Using requestStream As Stream = testRequest.GetRequestStream()
                requestStream.Write(postData, 0, postData.Length)
            End Using

            ' Any success status counts as reachable, whatever the body says. An error status
            ' raises a WebException, whose message goes into the report below.
            Using response As HttpWebResponse = CType(testRequest.GetResponse(), HttpWebResponse)
                sb.AppendLine($"[2] Server PHP ({BaseUrl}): ✓ Raggiungibile")
            End Using
        Catch ex As Exception
            sb.AppendLine($"[2] Server PHP ({BaseUrl}): ✗ {ex.Message}")
        End Try

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Restituisce percorso log per cliente
    ''' </summary>
    Public Function GetLogFilePath() As String
        ' This path must stay in step with the folder and file name built in LogDiagnostic, or the
        ' user will be pointed at the wrong file.
        Return System.IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "DrasanexN",
            "Logs",
            "connection_diagnostics.log"
        )
    End Function

    ''' <summary>
    ''' Sends one POST request and returns the parsed JSON reply. It does not catch anything:
    ''' timeouts, error statuses (a WebException from GetResponse) and a body that is not a JSON
    ''' object (from JObject.Parse) all reach the caller's Catch block and count as a failed
    ''' attempt.
    ''' </summary>
    Private Function ChiamaApi(ByVal script As String, ByVal payload As JObject) As JObject

        Dim url As String = $"{BaseUrl}/{script}"
        LogDiagnostic($"ChiamaApi: {url}")

        Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/json; charset=utf-8"
        req.Timeout = HTTP_TIMEOUT
        ' With KeepAlive off, each call opens a new connection instead of reusing one across
        ' retries.
        req.KeepAlive = False
        req.UserAgent = "DrasanexActivator/2.0"
        req.Headers.Add("X-THP-TOKEN", ApiToken)

        ' ContentLength must be the byte count of the UTF-8 body, not its character count. A user
        ' name containing "è" makes the body one byte longer than its string length.
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(payload.ToString(Formatting.None))
        req.ContentLength = data.Length

        Using reqStream As Stream = req.GetRequestStream()
            reqStream.Write(data, 0, data.Length)
        End Using

        Using resp As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
            Using reader As New StreamReader(resp.GetResponseStream(), System.Text.Encoding.UTF8)
                Dim risposta As String = reader.ReadToEnd()
                ' The full response body is logged, so the log holds whatever the service returns,
                ' including the module list.
                LogDiagnostic($"ChiamaApi risposta: {risposta}")
                Return JObject.Parse(risposta)
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Configura TLS 1.2/1.3 per connessioni sicure
    ''' </summary>
    Private Sub ConfiguraTlsSicuro()
        ' ServicePointManager is process-wide, so this setting applies to every HttpWebRequest in
        ' the application, not only to this class.
        Try
            ' (12288 = Tls13, 3072 = Tls12, 768 = Tls11, 192 = Tls10)
            ServicePointManager.SecurityProtocol = CType(12288 Or 3072, SecurityProtocolType) ' TLS 1.2 | 1.3

        Catch
            ' Fallback a TLS 1.2 se TLS 1.3 non supportato dal sistema operativo
            Try
                ' This fallback runs only if assigning the combined value threw, which happens on
                ' systems whose runtime rejects the TLS 1.3 flag.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Catch ex As Exception
                ' Se neanche TLS 1.2 è supportato (Windows vecchissimo), mostra errore critico
                MessageBox.Show(
                    "Impossibile configurare connessione sicura." & vbCrLf & "Sistema operativo non supporta TLS 1.2+." & vbCrLf & vbCrLf & "Aggiornare Windows per continuare.",
                    "Errore Critico",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error
                )
                ' Rethrowing here escapes the constructor, so the caller must handle the case
                ' where no instance can be created.
                Throw New NotSupportedException("Sistema non compatibile con TLS 1.2+: " & ex.Message)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Sends one ICMP echo request with a 5 s timeout to a host that can be set in configuration. A
    ''' host that doesn't answer echo requests counts as no connection, even if HTTPS would work.
    ''' </summary>
    Private Function HasInternetConnection() As Boolean
        Try
            Using ping As New Ping()
                Dim reply As PingReply = ping.Send(ConfigManager.GetSetting("PingHost", "8.8.8.8"), 5000)
                ' Any status other than Success, such as TimedOut, returns False. An exception,
                ' for example an invalid host name, does the same through the Catch block.
                Return reply.Status = IPStatus.Success
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scrive un log di diagnostica per debugging
    ''' </summary>
    Private Sub LogDiagnostic(ByVal message As String)
        ' Any failure here, including a locked file or a missing folder permission, is swallowed,
        ' so logging never changes the outcome of a license call.
        Try
            Dim logPath As String = System.IO.Path.Combine(
               Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
               "DrasanexN", "Logs"
           )

            ' Crea cartella se non esiste
            If Not System.IO.Directory.Exists(logPath) Then
                System.IO.Directory.CreateDirectory(logPath)
            End If

            Dim logFile As String = System.IO.Path.Combine(logPath, "connection_diagnostics.log")
            Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            ' Each entry is a single line "yyyy-MM-dd HH:mm:ss | message" in local time. A message
            ' that itself contains line breaks adds more lines, and those count toward the cap.
            System.IO.File.AppendAllText(logFile, $"{timestamp} | {message}{Environment.NewLine}")

            ' Limita file a ultime 5000 righe (mantiene storia recente)
            Dim lines As String() = System.IO.File.ReadAllLines(logFile)
            ' The cap is checked after every append. At 5001 lines, Skip(1) drops the oldest line
            ' and keeps the newest 5000. The whole file is read on each call, so logging costs
            ' grow with the file's size.
            If lines.Length > 5000 Then
                System.IO.File.WriteAllLines(logFile, lines.Skip(lines.Length - 5000).ToArray())
            End If
        Catch
            ' Silenzioso - log non deve bloccare l'app
        End Try
    End Sub

End Class
