' Windows Forms dialog that registers a demo user. It checks the typed personal data, asks a
' remote JSON API whether the e-mail address is already registered, and then registers the user
' with a random numeric code that it e-mails to them. Every API call goes through ChiamaApiDemo,
' which turns failures into a JObject of the same shape, so callers only test its "esito" field
' for "OK". The calling form sets the connection, mail and version properties before showing the
' dialog, and reads Annulla once the dialog is hidden. VerPers chooses the mail text and whether a
' second mail or a web contact-form request follows a successful registration.
Imports System.Net.Mail
Imports System.Net
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate

Public Class frm_regute

    ''' <summary>
    ''' Read once when the form is created, with "ITA" as the default. It is passed to every Traduci
    ''' call for message boxes, while control captions go through TraduciDaMemoria without it.
    ''' </summary>
    Private striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Translation must run after InitializeComponent, because it walks the controls that
        ' InitializeComponent creates.
        TraduciInterfaccia()
    End Sub

    ''' <summary>
    ''' Sent to the API as the "codepc" field during registration. Like the other properties, it
    ''' must be set by the caller before the user clicks the register button.
    ''' </summary>
    Public Property HDns As String

    Public Property NomeDatabase As String

    Public Property PwdDatabase As String

    Public Property dbHost As String

    Public Property dbUser As String

    ''' <summary>
    ''' Sent to the API as the numeric "ver_soft" field.
    ''' </summary>
    Public Property VersioneSoftware As Integer

    ''' <summary>
    ''' Chooses the body of the code mail in InviaMail. After registration, the value 1 also sends
    ''' the data mail and 4 also posts the contact form.
    ''' </summary>
    Public Property VerPers As Int16

    'Dati per mail
    Public Property PwdMail As String

    Public Property SmtpServer As String

    Public Property MailFrom As String

    Public Property MailUser As String

    Public Property MailPort As Integer

    ''' <summary>
    ''' Used by SendEmail as SmtpClient.EnableSsl, so it applies to every mail this form sends.
    ''' </summary>
    Public Property ssl As Boolean

    'Dati restituiti alla form chiamante
    Public Property Annulla As Boolean

    ''' <summary>
    ''' Steps run in a fixed order: local validation, the duplicate-address check, registration,
    ''' then mail. The code is mailed only after the API has confirmed the registration, so a code
    ''' that was never stored is never sent.
    ''' </summary>
    Private Sub BtnRegistra_Click(sender As System.Object, e As System.EventArgs) Handles BtnRegistra.Click
        Dim CodeRand As Integer
        If VerificaDatiInseriti() Then
            ' Usa l'API al posto del DB
            If Not VerificaEmail() Then
                MessageBox.Show(TradGlob.Traduci("Utente già registrato. Impossibile procedere con una nuova registrazione.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Cursor.Current = Cursors.WaitCursor
            If RegistrazioneUtente(CodeRand) Then
                ' A mail failure is reported inside SendEmail but does not stop the steps below,
                ' because registration has already succeeded.
                InviaMail(CodeRand)
                If VerPers = 1 Then
                    ' Waits half a second between the two SMTP sends.
                    System.Threading.Thread.Sleep(500)
                    InviaMailRENNOLOR()
                End If
                If VerPers = 4 Then
                    InviaDatiObsato()
                End If
                Cursor.Current = Cursors.Default
                Annulla = False
                ' The form is hidden, not closed, so the caller can still read Annulla and the
                ' other properties afterwards.
                Me.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the form without touching the API, leaving Annulla True for the caller.
    ''' </summary>
    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        Annulla = True
        Me.Hide()
    End Sub

    Private Sub frm_regute_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draws the resource image at fixed client coordinates (40, 260) at 96×96 on every
        ' repaint, so it is not a control and is not affected by layout.
        e.Graphics.DrawImage(My.Resources.registrazione, 40, 260, 96, 96)
    End Sub

    Private Sub frm_regute_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Window size minus client size gives the border and title-bar thickness. For example, a
        ' width of 316 with a client width of 300 gives 16.
        Dim WidthMargini As Short = Me.Width - Me.ClientRectangle.Width
        Dim HeightMargini As Short = Me.Height - Me.ClientRectangle.Height
        ' Sizes the window so the register button sits 12 pixels from the right and bottom edges.
        ' For example, Left 200, Width 75 and a margin of 16 give 200 + 75 + 16 + 12 = 303.
        Me.Width = BtnRegistra.Left + BtnRegistra.Width + WidthMargini + 12
        Me.Height = BtnRegistra.Top + BtnRegistra.Height + HeightMargini + 12
        ' Fills the province list before the form is shown. RegistrazioneUtente and
        ' InviaDatiObsato read the selected province from it.
        CaricaProvince()
        Me.Text = ConfigManager.GetSetting("AppName", "Drasanex") + " - Registrazione utente"
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, so the user sees one message at a
    ''' time. The comma-to-dot rewrite is written back into the text box before any check runs.
    ''' </summary>
    Private Function VerificaDatiInseriti() As Boolean
        'Sostituisco la "," con "." se necessario
        TxtEmail.Text = TxtEmail.Text.Replace(",", ".")
        If TxtCognome.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il cognome o la società", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtNome.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il nome", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtSoc.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire la ditta o la società", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtIndirizzo.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire l'indirizzo", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtCitta.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire la città", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtCAP.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il CAP", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf Not IsNumeric(TxtCAP.Text.Trim) Then
            MessageBox.Show(TradGlob.Traduci("Inserire il CAP in forma corretta", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtEmail.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire l'indirizzo e-mail", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtEmail.Text.Trim.IndexOf("@") = -1 Then
            MessageBox.Show(TradGlob.Traduci("Inserire l'indirizzo e-mail in forma corretta", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtEmail.Text.Trim <> TxtEmailRip.Text.Trim Then
            MessageBox.Show(TradGlob.Traduci("Gli indirizzi e-mail nei 2 campi di testo devono essere uguali", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf TxtTelefono.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il telefono", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf Not IsNumeric(TxtTelefono.Text.Trim) Then
            MessageBox.Show(TradGlob.Traduci("Inserire il telefono in forma corretta (senza spazi o altri caratteri)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>Chiama l'API Drasanex demo e restituisce il JObject di risposta.</summary>
    Private Function ChiamaApiDemo(payload As String) As JObject
        Try
            ' ServicePointManager is process-wide, so this TLS 1.2 setting also applies to every
            ' later connection the application makes.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            Dim apiUrl As String = "https://registration.example/php/demo_api.php"
            Dim apiToken As String = "YOUR_API_TOKEN"
            Dim body As Byte() = System.Text.Encoding.UTF8.GetBytes(payload)
            Dim req As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(apiUrl), System.Net.HttpWebRequest)
            req.Method = "POST"
            req.ContentType = "application/json; charset=utf-8"
            ' Timeout is in milliseconds, so a call that gets no answer fails after 10 seconds and
            ' goes to the Catch below.
            req.Timeout = 10000
            ' Turning off KeepAlive closes the connection after each call instead of reusing it.
            req.KeepAlive = False
            req.Headers.Add("X-THP-TOKEN", apiToken)
            ' ContentLength is the UTF-8 byte count, not the character count. For example, "è"
            ' takes two bytes.
            req.ContentLength = body.Length
            Dim responseJson As String
            Using stream As System.IO.Stream = req.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
            Using resp As System.Net.HttpWebResponse = CType(req.GetResponse(), System.Net.HttpWebResponse)
                Using reader As New System.IO.StreamReader(resp.GetResponseStream())
                    responseJson = reader.ReadToEnd()
                End Using
            End Using
            Return JObject.Parse(responseJson)
        Catch ex As Exception
            ' Any failure (network, timeout, HTTP error status or invalid JSON) is turned into the
            ' same shape as an API error, with "esito" set to "ERRORE". Double quotes in the
            ' message become apostrophes so the literal stays valid JSON.
            Return JObject.Parse("{""esito"":""ERRORE"",""messaggio"":""" & ex.Message.Replace("""", "'") & """}")
        End Try
    End Function

    ''' <summary>
    ''' The generated code is returned through the ByRef parameter so the click handler can mail the
    ''' same value that was sent to the API. Only "esito" equal to "OK" counts as success. A missing
    ''' key yields Nothing, which compares unequal, so it is treated as failure.
    ''' </summary>
    Private Function RegistrazioneUtente(ByRef CodeRandom As Integer) As Boolean
        Dim JsonResp As JObject
        Try
            'cercare di generare codice random diverso per ogni sessione
            CodeRandom = GetRandom(1000000, 90000000)

            Dim strHostName As String = Dns.GetHostName()
            ' The city and the selected province are joined into one field, for example "Roma -
            ' RM".
            Dim strCitta As String = TxtCitta.Text.Trim + " - " + ListProv.Text.ToString

            Dim strPayload As New System.Text.StringBuilder
            strPayload.Append("{")
            strPayload.Append("""action"":""registra_utente"",")
            ' Double quotes in the free-text fields are replaced with apostrophes so they cannot
            ' end the JSON string early.
            strPayload.Append("""cognome"":""" + TxtCognome.Text.Trim.Replace("""", "'") + """,")
            strPayload.Append("""nome"":""" + TxtNome.Text.Trim.Replace("""", "'") + """,")
            strPayload.Append("""citta"":""" + strCitta.Replace("""", "'") + """,")
            strPayload.Append("""indirizzo"":""" + TxtIndirizzo.Text.Trim.Replace("""", "'") + """,")
            ' The postal code is sent as a JSON number, so leading zeros are lost. For example,
            ' "00100" becomes 100. A value IsNumeric accepted but Convert.ToInt32 rejects, such as
            ' "1.5", throws and is reported by the Catch.
            strPayload.Append("""cap"":" + CType(Convert.ToInt32(TxtCAP.Text.Trim), String) + ",")
            strPayload.Append("""telefono"":""" + TxtTelefono.Text.Trim + """,")
            strPayload.Append("""mail"":""" + TxtEmail.Text.Trim.ToLower + """,")
            strPayload.Append("""codepc"":""" + HDns + """,")
            ' The code goes out as a bare number, together with the version and the host name
            ' taken from Dns.GetHostName.
            strPayload.Append("""random_drasanex"":" + CodeRandom.ToString + ",")
            strPayload.Append("""ver_soft"":" + VersioneSoftware.ToString + ",")
            strPayload.Append("""pc_name"":""" + strHostName.Replace("""", "'") + """")
            strPayload.Append("}")

            JsonResp = ChiamaApiDemo(strPayload.ToString)
            If JsonResp("esito")?.ToString() = "OK" Then
                Return True
            Else
                MessageBox.Show(TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") + JsonResp("messaggio")?.ToString() + "]", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") + ex.Message + "]", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the API answers "OK" and reports that the address does not exist.
    ''' False covers both an address that already exists and a failed call. In either case the click
    ''' handler stops before registering.
    ''' </summary>
    Private Function VerificaEmail() As Boolean
        Dim JsonResp As JObject
        Try
            ' The address is lowercased here and in RegistrazioneUtente, so the duplicate check
            ' and the stored address use the same form.
            Dim strPayload As String = "{""action"":""verifica_email"",""email"":""" + TxtEmail.Text.Trim.ToLower + """}"
            JsonResp = ChiamaApiDemo(strPayload)
            If JsonResp("esito")?.ToString() = "OK" Then
                Return Not CBool(JsonResp("esiste"))
            Else
                MessageBox.Show(TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") + JsonResp("messaggio")?.ToString() + "]", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") + ex.Message + "]", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the code to the address typed by the user. The success notice appears only when
    ''' SendEmail returns True, because SendEmail shows its own error box on failure.
    ''' </summary>
    Private Sub InviaMail(ByVal CodeRandom As Integer)
        Dim destinatari As New List(Of String)
        destinatari.Add(TxtEmail.Text.Trim.ToLower)
        Dim mittente As String = MailFrom 'USARE UNA e-mail con Mx corretto
        Dim oggetto As String = TradGlob.Traduci("Codice Versione Demo", striLingua, "TabMsg")
        Dim corpo As String = ""
        ' VerPers 0, 2 and any unlisted value produce the same Drasanex text. Only 1, 4 and 5 use
        ' their own product name.
        If VerPers = 0 Or VerPers = 2 Then  'Versione standard programma o versione demo
            corpo = TradGlob.Traduci("Codice da inserire al prossimo avvio della versione dimostrativa di Drasanex :", striLingua, "TabMsg") + vbCrLf + CodeRandom.ToString.Trim + vbCrLf + TradGlob.Traduci("NON rispondere a questa e-mail e NON utilizzare questo indirizzo per comunicazioni sul software, non si riceverà alcuna risposta.", striLingua, "TabMsg")
        ElseIf VerPers = 1 Then 'Versione personalizzata per RENNOLOR
            corpo = TradGlob.Traduci("Codice da inserire al prossimo avvio della versione dimostrativa di Topografo :", striLingua, "TabMsg") + vbCrLf + CodeRandom.ToString.Trim + vbCrLf + TradGlob.Traduci("Non esistate a contattarci per qualsiasi informazione.", striLingua, "TabMsg")
        ElseIf VerPers = 4 Then
            corpo = TradGlob.Traduci("Codice da inserire al prossimo avvio della versione dimostrativa di Obsato Cube Desk :", striLingua, "TabMsg") + vbCrLf + CodeRandom.ToString.Trim + vbCrLf + TradGlob.Traduci("Non esistate a contattarci per qualsiasi informazione.", striLingua, "TabMsg")
        ElseIf VerPers = 5 Then
            corpo = TradGlob.Traduci("Codice da inserire al prossimo avvio della versione dimostrativa di Selmetor OverMap :", striLingua, "TabMsg") + vbCrLf + CodeRandom.ToString.Trim + vbCrLf + TradGlob.Traduci("Non esistate a contattarci per qualsiasi informazione.", striLingua, "TabMsg")
        Else
            corpo = TradGlob.Traduci("Codice da inserire al prossimo avvio della versione dimostrativa di Drasanex :", striLingua, "TabMsg") + vbCrLf + CodeRandom.ToString.Trim + vbCrLf + TradGlob.Traduci("NON rispondere a questa e-mail e NON utilizzare questo indirizzo per comunicazioni sul software, non si riceverà alcuna risposta.", striLingua, "TabMsg")
        End If
        Dim Username As String = MailUser
        Dim Port As Integer = MailPort
        Dim SmtpHost As String = SmtpServer
        ' An empty list is passed on purpose: SendEmail loops over the attachments list, so
        ' passing Nothing there would fail.
        Dim allegati As New List(Of String)
        If SendEmail(destinatari, mittente, oggetto, corpo, Username, PwdMail, SmtpHost, Port, allegati) Then
            MessageBox.Show(TradGlob.Traduci("E' stata inviata una e-mail all'indirizzo inserito nella registrazione contenente un codice numerico che andrà inserito al prossimo avvio della versione dimostrativa di ", striLingua, "TabMsg") + ConfigManager.GetSetting("AppName", "Drasanex"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Takes four bytes from the cryptographic generator as an unsigned integer and reduces it
    ''' modulo (Max - Min). The result is in [Min, Max). For example, with 1,000,000 and 90,000,000,
    ''' a draw of 100,000,000 gives 100,000,000 mod 89,000,000 = 11,000,000, plus Min = 12,000,000.
    ''' If Max &lt;= Min, it returns Min without drawing.
    ''' </summary>
    Private Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        If Max <= Min Then Return Min
        Dim bytes(3) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        Return Min + CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(Max - Min))
    End Function

    ''' <summary>
    ''' Builds one message for all recipients and sends it with the given credentials and the form's
    ''' ssl setting. It returns False after showing a message for SMTP, port and invalid-operation
    ''' errors. Other exception types, such as a malformed address, are not caught here and reach
    ''' the caller.
    ''' </summary>
    Private Function SendEmail(ByVal Recipients As List(Of String), ByVal FromAddress As String, ByVal Subject As String, ByVal Body As String, ByVal UserName As String, ByVal Password As String, ByVal Server As String, Optional ByVal Port As Integer = 587, Optional ByVal Attachments As List(Of String) = Nothing) As Boolean
        Dim Message As New System.Net.Mail.MailMessage
        Try
            Dim SmtpClient As New System.Net.Mail.SmtpClient
            ' Each entry is a file path; Attachment opens the file when it is added.
            For Each Attach As String In Attachments
                Message.Attachments.Add(New Attachment(Attach))
            Next
            Message.From = New System.Net.Mail.MailAddress(FromAddress)
            For Each Recipient As String In Recipients
                Message.To.Add(Recipient)
            Next
            Message.Subject = Subject
            Message.Body = Body
            SmtpClient.Host = Server
            SmtpClient.Port = Port
            SmtpClient.Credentials = New System.Net.NetworkCredential(UserName, Password)
            SmtpClient.EnableSsl = ssl
            SmtpClient.Send(Message)
            ' The message is disposed on every caught path as well, which releases any attachment
            ' files it opened.
            Message.Dispose()
            Return True
        Catch ex As SmtpException
            Message.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore invio mail. Server SMTP non disponibile.", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Catch ex As ArgumentOutOfRangeException
            Message.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore invio mail. Controllare porta.", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Catch ex As InvalidOperationException
            Message.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore invio mail. Operazione non valida.", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the registration data to a fixed internal address as one semicolon-separated line, in
    ''' the order surname, name, address, city, postal code, phone, e-mail. The values are not
    ''' trimmed, and the company and province are not included.
    ''' </summary>
    Private Sub InviaMailRENNOLOR()
        Dim destinatari As New List(Of String)
        destinatari.Add("marketing@partner.example")
        Dim mittente As String = MailFrom 'USARE UNA e-mail con Mx corretto
        Dim oggetto As String = TradGlob.Traduci("Registrazione DEMO", striLingua, "TabMsg")
        Dim corpo As String = ""

        'Costruisco il testo della mail con tutti i dati
        corpo = TxtCognome.Text + ";" + TxtNome.Text + ";" + TxtIndirizzo.Text + ";" + TxtCitta.Text + ";" + TxtCAP.Text + ";" + TxtTelefono.Text + ";" + TxtEmail.Text

        Dim Username As String = MailUser
        Dim Port As Integer = MailPort
        Dim SmtpHost As String = SmtpServer
        Dim allegati As New List(Of String)
        ' On failure, the user sees SendEmail's error and then a second box with instructions for
        ' manual activation.
        If Not SendEmail(destinatari, mittente, oggetto, corpo, Username, PwdMail, SmtpHost, Port, allegati) Then
            MessageBox.Show(TradGlob.Traduci("Errore nella registrazione. Mandare e-mail a: 'topografo@gecsoftware.it' con i propri dati per ottenere l'attivazione manuale del software.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Sends the contact data as query parameters of a single GET to a web-to-contact form URL. The
    ''' response body is read and discarded, and only WebException is caught and shown.
    ''' </summary>
    Private Sub InviaDatiObsato()
        Dim Url As String = "https://crm.zoho.eu/crm/WebToContactForm?xnQsjsdp=YOUR_FORM_ID&zc_gad&xmIwtLD=YOUR_FORM_KEY&actionType=Q29udGFjdHM=&returnURL"
        Dim strField As String

        ' Replacing "%", "&" and "=" with "_" stops the text from being read as an escape, a new
        ' parameter or a value separator. Spaces are then encoded as %20. For example, "A & B"
        ' becomes "A%20_%20B".
        strField = TxtNome.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Nome" che dovra' essere modificato in Nome in fase di configurazione in ZOHO
        strField = strField.Replace(" ", "%20")
        Url += "&First%20Name=" + strField

        strField = TxtCognome.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Cognome" che dovra' essere modificato in Cognome in fase di configurazione in ZOHO
        strField = strField.Replace(" ", "%20")
        Url += "&Last%20Name=" + strField

        strField = TxtEmail.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Email"
        strField = strField.Replace(" ", "%20")
        Url += "&Email=" + strField

        strField = TxtTelefono.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Cellulare"
        strField = strField.Replace(" ", "%20")
        Url += "&Mobile=" + strField

        strField = TxtCitta.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Citta"
        strField = strField.Replace(" ", "%20")
        Url += "&Mailing%20City=" + strField

        strField = ListProv.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Provincia"
        strField = strField.Replace(" ", "%20")
        Url += "&CONTACTCF4=" + strField

        strField = TxtSoc.Text.Trim.Replace("%", "_").Replace("&", "_").Replace("=", "_") 'campo "Ente"
        strField = strField.Replace(" ", "%20")
        Url += "&CONTACTCF6=" + strField

        ' The country and product fields are fixed values rather than user input.
        Url += "&CONTACTCF7=Italy"
        Url += "&Software%20Office=Cube-desk-demo"
        Try
            Dim resp As WebResponse = WebRequest.Create(Url).GetResponse()
            Using sr As New StreamReader(resp.GetResponseStream())
                sr.ReadToEnd()
                sr.Close()
            End Using
        Catch Ex As System.Net.WebException
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto: ", striLingua, "TabMsg") + Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one province per line from prov_ita.txt in the startup folder and selects the first
    ''' entry. If the file is missing, the list keeps whatever the designer put in it. An empty file
    ''' makes SelectedIndex = 0 throw, which the Catch reports.
    ''' </summary>
    Private Sub CaricaProvince()
        Try
            If File.Exists(Application.StartupPath + "\prov_ita.txt") Then
                ListProv.Items.Clear()
                Using BufTxt As StreamReader = New StreamReader(Application.StartupPath + "\prov_ita.txt")
                    While Not BufTxt.EndOfStream
                        ListProv.Items.Add(BufTxt.ReadLine)
                    End While
                End Using
                ListProv.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Lista province non trovata", striLingua, "TabMsg") & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Translates the window title, then every control tree recursively, then the ToolStrips placed
    ''' directly on the form. The translation source is the in-memory table used by
    ''' TraduciDaMemoria.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduci il titolo del form corrente
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci tutti i controlli del form corrente (inclusi Panel e GroupBox)
        TraduciControlli(Me.Controls)

        Dim currentForm As Form

        ' Verifica se il form corrente è della classe Form
        If TypeOf Me Is Form Then
            currentForm = CType(Me, Form)
            ' Traduci tutti i controlli e i menu
            For Each ctrl As Object In currentForm.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If

                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True runs the first Case whose type test is True, so each control gets at most
    ''' one action. Text boxes and lists are not translated, which leaves user input alone. Any
    ''' control with children is then searched recursively, so labels inside panels, group boxes and
    ''' tab pages are reached.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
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

            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buttons and labels get both text and tooltip translated. Menu items get their text
    ''' translated and then their submenus. Drop-down buttons get text and tooltip and then their
    ''' items. Any other item type is left unchanged.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        ' Traduci tutti gli elementi della ToolStrip (pulsanti e menu)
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

    ''' <summary>
    ''' Walks the drop-down tree depth-first. Every item, separators included, gets text and tooltip
    ''' translated, but only ToolStripMenuItem entries are searched further.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        ' Traduci i sottomenu
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translates the first level of a drop-down button's items and hands any menu items to
    ''' TraduciToolStripMenuItems for deeper levels.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        ' Traduci i sottomenu
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
