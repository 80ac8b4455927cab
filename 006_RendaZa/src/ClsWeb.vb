Imports System.Runtime.InteropServices
Imports Newtonsoft.Json.Linq
Imports ConfigLib
Imports System.Net

''' <summary>
''' Handles the application's network tasks: checking for and downloading updates, logging
''' downloads, and starting or validating the time-limited demo. Remote text files are split on ";"
''' into the shared StrEstr array by estrai, and each caller reads positional fields from it right
''' after the split, so the array is only valid until the next estrai call. VerPers picks which set
''' of remote files, messages and links applies.
''' </summary>
Public Class ClsWeb

    ''' <summary>
    ''' Result buffer of estrai. Each call overwrites it, so read the fields you need before
    ''' fetching the next file.
    ''' </summary>
    Dim StrEstr() As String
    Private _DownDir as String
    Private _VerPers as short
    ''' <summary>
    ''' Read once when the instance is built, with "ITA" as the default. Every translated message of
    ''' this instance uses it, so a later change to the setting is not seen until a new instance is
    ''' created.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")
    ''' <summary>
    ''' Destination folder, passed unchanged to both download forms.
    ''' </summary>
    Property DownDir As String
        Get
            Return _DownDir
        End Get
        Set(value As String)
            _DownDir = value
        End Set
    End Property
    ''' <summary>
    ''' Variant selector. 0, and any value outside 1..5, uses the default remote files; 1 and 3
    ''' share one set; 2 has its own; 4 uses a separate XML-based update check; 5 has no in-app
    ''' update check. In the trial path, 2 shares the default file and 5 gets a 30-day window.
    ''' </summary>
    Property VerPers As short
        Get
            Return _VerPers
        End Get
        Set(value As short)
            _VerPers = value
        End Set
    End Property
    ''' <summary>
    ''' Looks up LicUTE in the remote release list and, if the user agrees, downloads the update
    ''' that licence allows. FileAgg returns the file reported by the download form, or "" on
    ''' refusal, failure or an unknown licence. Auto=True suppresses the information and error boxes
    ''' but still asks the Yes/No questions. The steps are: fetch the update info file, compare its
    ''' first field with VersioneSoftware, find LicUTE among the licence pairs, fetch the release
    ''' list for the process bitness, locate the file for the licensed version, decrypt two
    ''' passwords, run the download form, then log the download.
    ''' </summary>
    Sub VerificaAggiornamenti(
                ByVal VersioneSoftware As System.Int32,
                ByVal LicUTE As String,
                ByVal Pdec As String,
                ByRef FileAgg As String,
                ByVal Auto As Boolean)

        Try

            Dim strtxt, VerLic, VerDisp, Link, PwdAcc, PwdCli As String
            Dim MiaVerLic, MiaVerDisp As Int16
            Dim i, y As Int16
            Dim AxT As Boolean
            Dim Request As WebRequest
            ' Each branch either assigns Request or leaves the method, so Request is always set
            ' before GetResponse.
            If VerPers = 0 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/upinfo.thn")
            ElseIf VerPers = 1 Or VerPers = 3 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/gecupinfo.thn")
            ElseIf VerPers = 2 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/sanupinfo.thn")
            ElseIf VerPers = 4 Then
                ' This variant uses its own check and never reads the ";" file.
                VerificaAggObsato(VersioneSoftware, FileAgg, LicUTE, Auto)
                Exit Sub
            ElseIf VerPers = 5 Then
                If Auto = False Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Per la verifica degli aggiornamenti accedere alla propria area riservata del sito Selmetor", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Aggiornamenti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Sub
            Else
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/upinfo.thn")
            End If


            ' Any network or HTTP error here jumps to the Catch, which clears FileAgg.
            Dim Response As WebResponse = Request.GetResponse()

            Using stream As New IO.StreamReader(Response.GetResponseStream())
                strtxt = stream.ReadToEnd()
                stream.Close()
            End Using
            ' estrai returns the number of fields, so n is the last valid index. Field 0 is the
            ' newest available version, followed by pairs of licence code and licensed version.
            ' Example: "1050300;AB12;1040200;CD34;1050300" gives 5 fields, n = 4, and the pairs
            ' (1,2) and (3,4).
            Dim n As Int16 = estrai(";", strtxt) - 1
            ' Val reads only the leading digits, so a non-numeric first field gives 0 and is
            ' reported as no update. This exit leaves FileAgg as the caller passed it.
            If CInt(Val(StrEstr(0))) <= VersioneSoftware Then
                If Auto = False Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nessun aggiornamento disponibile per la versione di ", striLingua, "TabMsg") & ConfigLib.ConfigManager.GetSetting("AppName", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Drasanex", striLingua, "TabMsg")) & " in uso.", "Aggiornamenti", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Sub
            End If
            VerDisp = StrEstr(0)
            ' Step 2 with an upper bound of n - 1 keeps i + 1 in range; a trailing unpaired field
            ' is skipped.
            For i = 1 To n - 1 Step 2
                If LicUTE = StrEstr(i) Then
                    'licenza trovata
                    VerLic = StrEstr(i + 1)
                    ' SaveSetting stores the value in the per-user Visual Basic settings area of
                    ' the registry.
                    SaveSetting("DrasanexN", "pregeo", "vtl", VerLic) ' provvisoria

                    'TROVATA LA LOCALITA' DELLA VERSIONE CORRENTE 
                    If Is64BitMode() = False Then


                        ' This block serves 32-bit processes and the Else block below serves
                        ' 64-bit ones, because the release list, and so the file to download,
                        ' differs per build.
                        If VerPers = 0 Then
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/relinfo.thn")
                        ElseIf VerPers = 1 Or VerPers = 3 Then
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/gecrelinfo.thn")
                        ElseIf VerPers = 2 Then
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/sanrelinfo.thn")
                        ElseIf VerPers = 4 Then
                            Exit Sub
                        ElseIf VerPers = 5 Then
                            If Auto = False Then
                                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Per la verifica degli aggiornamenti accedere alla propria area riservata del sito Selmetor", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Aggiornamenti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Exit Sub
                        Else
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/relinfo.thn")
                        End If

                    Else

                        ' 64-bit counterparts of the same files, chosen when IntPtr is 8 bytes.
                        If VerPers = 0 Then
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/relinfo64.thn")
                        ElseIf VerPers = 1 Or VerPers = 3 Then
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/gecrelinfo64.thn")
                        ElseIf VerPers = 2 Then
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/sanrelinfo64.thn")
                        ElseIf VerPers = 4 Then
                            Exit Sub
                        ElseIf VerPers = 5 Then
                            If Auto = False Then
                                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Per la verifica degli aggiornamenti accedere alla propria area riservata del sito Selmetor", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Aggiornamenti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Exit Sub
                        Else
                            Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/relinfo64.thn")
                        End If


                    End If

                    ' After this call StrEstr holds the release list and the licence pairs are
                    ' gone. The outer loop never resumes, because every path below ends in Exit
                    ' Sub.
                    Response = Request.GetResponse()

                    Using stream As New IO.StreamReader(Response.GetResponseStream())
                        strtxt = stream.ReadToEnd()
                        stream.Close()
                    End Using
                    ' Release list layout: fields 0 and 1 are password slot numbers for
                    ' TrovaPassword, field 2 is the folder appended to the base link, then come
                    ' pairs of version and file name. n >= 5 requires at least six fields, that
                    ' is, one full pair after the header; otherwise FileAgg is cleared and nothing
                    ' is downloaded.
                    n = estrai(";", strtxt) - 1
                    If n >= 5 Then
                        MiaVerLic = Val(StrEstr(0))
                        MiaVerDisp = Val(StrEstr(1))
                        Link = "https://www.vendor.example/" & StrEstr(2) & "/"
                        ' The licensed version is matched as a string, so it must be written in
                        ' the release list exactly as in the update info file.
                        For y = 3 To n - 1 Step 2
                            If StrEstr(y) = VerLic Then
                                Link = Link & StrEstr(y + 1)
                                ' The licensed version is already installed, so the box is
                                ' informational only and FileAgg stays as the caller passed it.
                                If Convert.ToInt32(VerLic) = VersioneSoftware Then
                                    If Auto = False Then
                                        ' Versions are 7-digit numbers shown as d.dd.dd.dd; for
                                        ' example, 1050300 becomes 1.05.03.00. A value shorter
                                        ' than 7 characters makes Substring throw, which lands in
                                        ' the Catch.
                                        MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Ultima versione di ", striLingua, "TabMsg") & ConfigLib.ConfigManager.GetSetting("AppName", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Drasanex", striLingua, "TabMsg")) & " disponibile per il download :" & vbCrLf & VerDisp.ToString.Trim.Substring(0, 1) & "." & VerDisp.ToString.Trim.Substring(1, 2) & "." & VerDisp.ToString.Trim.Substring(3, 2) & "." & VerDisp.ToString.Trim.Substring(5, 2) & vbCrLf & "Aggiornamento possibile per la licenza attuale :" & vbCrLf & VerLic.ToString.Trim.Substring(0, 1) & "." & VerLic.ToString.Trim.Substring(1, 2) & "." & VerLic.ToString.Trim.Substring(3, 2) & "." & VerLic.ToString.Trim.Substring(5, 2) & vbCrLf & "Versione attualmente installata", "Aggiornamenti", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End If
                                    Exit Sub
                                ElseIf VerLic = VerDisp Then
                                    If MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Ultima versione di ", striLingua, "TabMsg") & ConfigLib.ConfigManager.GetSetting("AppName", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Drasanex", striLingua, "TabMsg")) & " disponibile per il download :" & vbCrLf & VerLic.ToString.Trim.Substring(0, 1) & "." & VerLic.ToString.Trim.Substring(1, 2) & "." & VerLic.ToString.Trim.Substring(3, 2) & "." & VerLic.ToString.Trim.Substring(5, 2) & vbCrLf & "Procedere con l'aggiornamento?", "Aggiornamenti", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                                        AxT = True
                                    Else
                                        AxT = False
                                    End If
                                Else
                                    ' The licence covers an older version than the newest one. The
                                    ' question shows both, but the file downloaded is still the
                                    ' one matched for the licensed version.
                                    If MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Ultima versione di ", striLingua, "TabMsg") & ConfigLib.ConfigManager.GetSetting("AppName", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Drasanex", striLingua, "TabMsg")) & " disponibile per il download :" & vbCrLf & VerDisp.ToString.Trim.Substring(0, 1) & "." & VerDisp.ToString.Trim.Substring(1, 2) & "." & VerDisp.ToString.Trim.Substring(3, 2) & "." & VerDisp.ToString.Trim.Substring(5, 2) & vbCrLf & "Aggiornamento possibile per la licenza attuale :" & vbCrLf & VerLic.ToString.Trim.Substring(0, 1) & "." & VerLic.ToString.Trim.Substring(1, 2) & "." & VerLic.ToString.Trim.Substring(3, 2) & "." & VerLic.ToString.Trim.Substring(5, 2) & vbCrLf & "Procedere con l'aggiornamento?", "Aggiornamenti", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                                        AxT = True
                                    Else
                                        AxT = False
                                    End If
                                End If
                                ' A refusal clears FileAgg so the caller does not act on a stale
                                ' value.
                                If AxT = False Then
                                    FileAgg = ""
                                    Exit Sub
                                End If
                                'passwords
                                PwdAcc = ""
                                ' Slot numbers come from the first two release-list fields. An
                                ' empty result means decryption failed, for example with a wrong
                                ' Pdec, and the download is abandoned. A slot of 0, or one beyond
                                ' the table, throws instead and reaches the outer Catch.
                                TrovaPassword(PwdAcc, Pdec, MiaVerLic)
                                If PwdAcc = "" Then
                                    If Auto = False Then
                                        MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile recuperare i dati per il download dell'aggiornamento. Impossibile procedere.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End If
                                    FileAgg = ""
                                    Exit Sub
                                End If
                                PwdCli = ""
                                TrovaPassword(PwdCli, Pdec, MiaVerDisp)
                                If PwdCli = "" Then
                                    If Auto = False Then
                                        MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile recuperare i dati per il download dell'aggiornamento. Impossibile procedere.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End If
                                    FileAgg = ""
                                    Exit Sub
                                End If
                                ' The form receives the full link (base, folder field, file name),
                                ' the destination, both passwords and the user data. Its FileAgg
                                ' is read back after ShowDialog returns and before the form is
                                ' disposed.
                                Dim frmDownload As New FrmAgg

                                frmDownload.LblVer.Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Ver. " & VersioneSoftware.ToString.Trim.Substring(0, 1) & "." & VersioneSoftware.ToString.Trim.Substring(1, 2) & "." & VersioneSoftware.ToString.Trim.Substring(3, 2) & "." & VersioneSoftware.ToString.Trim.Substring(5, 2) & " concesso in licenza a " & LicUTE
                                frmDownload.FileAgg = Link
                                frmDownload.DownDir = DownDir
                                frmDownload.PwdAcc = PwdAcc
                                frmDownload.PwdCli = PwdCli
                                frmDownload.Ute = LicUTE
                                frmDownload.VerSoft = VersioneSoftware
                                frmDownload.ShowDialog()
                                FileAgg = frmDownload.FileAgg
                                frmDownload.Close()
                                frmDownload.Dispose()

                                ' Logs the download and ignores the result. The method ends here
                                ' even if the form returned an empty FileAgg.
                                ScriviLicenza(LicUTE, VersioneSoftware, FileAgg)
                                Exit Sub
                            End If
                        Next
                    End If
                    ' The licence was found, but the release list is too short or lacks the
                    ' licensed version.
                    FileAgg = ""
                    Exit Sub
                End If
            Next
            ' The loop ended without finding LicUTE.
            If Auto = False Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Licenza non valida o non presente in archivio.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Aggiornamenti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            FileAgg = ""
        Catch ex As Exception
            If Auto = False Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile recuperare le informazioni di aggiornamento. Problemi nella connessione Internet o nel server. Riprovare in un secondo momento.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            FileAgg = ""
        End Try

    End Sub
    ''' <summary>
    ''' Posts a JSON record of licence, version, host name, downloaded file and mode to the logging
    ''' endpoint, with an 8-second timeout. The response body is never read, and the function
    ''' returns True whether the post succeeds or throws. VerSoft receives the Integer version
    ''' through implicit conversion.
    ''' </summary>
    Private Function ScriviLicenza(ByVal LicUTE As String, ByVal VerSoft As String, ByVal FileAgg As String) As Boolean
        Try
            Dim apiUrl = "https://www.vendor.example/php/thpx7k9m2_log.php"
            Dim tokenAccesso As String = "down_agg"
            Dim jsonPayload = "{""ute"":""" & LicUTE & """,""ver"":""" & VerSoft & """,""pcname"":""" & Dns.GetHostName() & """,""filedown"":""" & FileAgg & """,""modo"":""" & tokenAccesso & """}"
            Dim jsonBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(jsonPayload)

            ' --- Creazione della richiesta HTTP ---
            Dim request As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(apiUrl), System.Net.HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/json; charset=utf-8"
            request.Timeout = 8000 ' 8 secondi è il tempo massimo di attesa
            ' ContentLength must be the byte count, not the character count, because UTF-8 can use
            ' several bytes per character.
            request.ContentLength = jsonBytes.Length

            ' --- Invio della richiesta ---
            Using requestStream As System.IO.Stream = request.GetRequestStream()
                requestStream.Write(jsonBytes, 0, jsonBytes.Length)
            End Using

            ' --- Ricezione della risposta ---
            Using response As System.Net.HttpWebResponse = CType(request.GetResponse(), System.Net.HttpWebResponse)
            End Using
            ' Reached after the response has been received and disposed; its content is not
            ' inspected.
            Return True
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' GetResponse throws on non-success status codes and on the 5-second timeout, so those cases
    ''' return False through the Catch. The result is True only for status 200.
    ''' </summary>
    Public Function CheckForInternetConnection() As Boolean
        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            request.Timeout = 5000
            request.Credentials = CredentialCache.DefaultCredentials
            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the demo may run on the PC identified by HDns. Returns True only when the
    ''' server knows the PC, its activation code was accepted and the trial window has not passed.
    ''' Every other path returns False, including a successful code entry or registration, after
    ''' which the user is told to restart. An internet connection is checked first.
    ''' </summary>
    Public Function TrialAttivata(ByVal HDns As String,
                                  ByVal Pdec As String,
                                  ByVal VersioneSoftware As Integer) As Boolean


        'verifico se c'è connessione internet
        If CheckForInternetConnection() = False Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Per avviare la versione dimostrativa è necessario disporre di una connessione Internet attiva.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        'recupero le informazioni sulla demo
        Dim strtxt As String
        Dim AccPwd, VrSo As Short
        Dim DescSoft, ToEM, FromEM, SERVER, UsernameEM, PwdEM As String
        Dim AccPwdEnc, CliPwdEnc As String
        Dim PortNumEM As Integer
        Dim Reg As Boolean
        Dim GGTrascorsi As Integer
        Dim risultatoDateDB, datadiff As Date
        Dim ErrDataBase, RandomCodeOK As Boolean

        Try
            Dim Request As WebRequest
            'recupero le informazioni sulla demo
            If VerPers = 0 Or VerPers = 2 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/trinfo.thn")
            ElseIf VerPers = 1 Or VerPers = 3 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/gectrinfo.thn")
            ElseIf VerPers = 4 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/cubetrinfo.thn")
            ElseIf VerPers = 5 Then
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/trinfo.thn")
            Else
                Request = WebRequest.Create("https://www.vendor.example/tnupdtfld/trinfo.thn")
            End If

            Dim Response As WebResponse = Request.GetResponse()

            Using stream As New IO.StreamReader(Response.GetResponseStream())
                strtxt = stream.ReadToEnd()
                stream.Close()
            End Using
            ' Trial file fields by position: 0 is a password slot; 1 is either a second slot
            ' number (variants 0, 2, 5) or a ready value (1, 3, 4); 2 to 8 are values passed on to
            ' the server check and registration; 9 is "si" or something else. Fewer than ten
            ' fields throws IndexOutOfRangeException, which the Catch below handles.
            Dim n As Int16 = estrai(";", strtxt) - 1
            VrSo = Convert.ToInt16(StrEstr(0))
            AccPwdEnc = ""
            CliPwdEnc = ""
            If VerPers = 0 Or VerPers = 2 Then
                AccPwd = Convert.ToInt16(StrEstr(1))
            ElseIf VerPers = 1 Or VerPers = 3 Then
                CliPwdEnc = StrEstr(1)
            ElseIf VerPers = 4 Then
                CliPwdEnc = StrEstr(1)
            ElseIf VerPers = 5 Then
                AccPwd = Convert.ToInt16(StrEstr(1))
            End If
            DescSoft = StrEstr(2)
            ToEM = StrEstr(3)
            FromEM = StrEstr(4)
            SERVER = StrEstr(5)
            UsernameEM = StrEstr(6)
            PwdEM = StrEstr(7)
            PortNumEM = Convert.ToInt32(StrEstr(8))
            ' The comparison ignores case and surrounding blanks. The result goes to
            ' RegistrazioneUtente as its ssl argument.
            If StrEstr(9).ToLower.Trim = "si" Then
                Reg = True
                'controllo registrazione
            Else
                Reg = False
            End If

            ' A failed decryption leaves AccPwdEnc empty without stopping the flow, while a slot
            ' of 0 throws and ends in the Catch.
            TrovaPassword(AccPwdEnc, Pdec, VrSo)
            ' For variants 0, 2 and 5, field 1 was a slot number and is turned into the value
            ' here; for 1, 3 and 4 it is already the value. For other VerPers values CliPwdEnc
            ' stays empty.
            If VerPers = 0 Or VerPers = 2 Or VerPers = 5 Then
                TrovaPassword(CliPwdEnc, Pdec, AccPwd)
            End If

        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile recuperare le informazioni per l'attivazione della versione dimostrativa. Problemi nella connessione Internet o nel server. Riprovare in un secondo momento.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        ' Wait cursor during the server check. Each branch below resets it before showing a box.
        Cursor.Current = Cursors.WaitCursor

        ' Trial length in days: 30 for variant 5, 15 for all others.
        Dim GGPROVAMAX As Integer
        If VerPers = 0 Or VerPers = 2 Then
            GGPROVAMAX = 15
        ElseIf VerPers = 1 Or VerPers = 3 Then
            GGPROVAMAX = 15
        ElseIf VerPers = 4 Then
            GGPROVAMAX = 15
        ElseIf VerPers = 5 Then
            GGPROVAMAX = 30
        Else
            GGPROVAMAX = 15
        End If

        ' True means the PC code is on record. RandomCodeOK then tells whether the activation code
        ' was accepted, and the two dates are filled only when it was.
        If CodicePCPresente(DescSoft, AccPwdEnc, ToEM, FromEM, HDns, RandomCodeOK, risultatoDateDB, datadiff, ErrDataBase) = True Then

            'il codice è presente
            If RandomCodeOK = False Then
                Cursor.Current = Cursors.Default
                ' Asks the user for the activation code and stores it; the demo still does not
                ' start in this run.
                InsertRandomCode(DescSoft, AccPwdEnc, ToEM, FromEM, HDns, VerPers)
                Return False
            End If

            'il codice è valido

            GGTrascorsi = datadiff.Subtract(risultatoDateDB).TotalDays
            ' GGTrascorsi is the span from registration to last access. Assigning TotalDays to an
            ' Integer rounds to the nearest whole day, with ties to even: 15.4 becomes 15 and is
            ' still allowed, 15.6 becomes 16 and is expired. Math.Abs also accepts the two dates
            ' in reverse order.
            If Math.Abs(GGTrascorsi) > GGPROVAMAX Then
                'il periodo trial è scaduto'
                Cursor.Current = Cursors.Default

                ' Each variant shows its own contact and opens its own purchase page. Values
                ' outside 0..5 only get the False result.
                If VerPers = 0 Then

                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il perido di prova di 15 giorni è terminato.", striLingua, "TabMsg") & vbCrLf & Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Per qualsiasi informazione o per ottenere una proroga scrivere all'indirizzo:", striLingua, "TabMsg") & " info@vendor.example", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Process.Start("https://www.vendor.example/purchase.html")

                ElseIf VerPers = 1 Or VerPers = 3 Then

                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il perido di prova di 15 giorni è terminato.", striLingua, "TabMsg") & vbCrLf & "Per qualsiasi informazione o per ottenere una proroga scrivere all'indirizzo: info@partner-a.example", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Process.Start("http://www.partner-a.example/software-topografia-e-catasto/")

                ElseIf VerPers = 2 Then

                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il perido di prova di 15 giorni è terminato.", striLingua, "TabMsg") & vbCrLf & "Per qualsiasi informazione o per ottenere una proroga scrivere all'indirizzo: info@partner-b.example", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Process.Start("https://www.partner-c.example/")

                ElseIf VerPers = 4 Then

                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il perido di prova di 15 giorni è terminato.", striLingua, "TabMsg") & vbCrLf & Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Per qualsiasi informazione o per ottenere una proroga scrivere all'indirizzo:", striLingua, "TabMsg") & " info@partner-d.example", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Process.Start("https://www.partner-d.example/it/project/cube-desk/")

                ElseIf VerPers = 5 Then

                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il perido di prova di 30 giorni è terminato.", striLingua, "TabMsg") & vbCrLf & "Per qualsiasi informazione o per ottenere una proroga scrivere all'indirizzo: info@partner-e.example", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Process.Start("https://www.partner-e.example/")

                End If

                Return False
            End If

            'periodo trial non scaduto
            Cursor.Current = Cursors.Default
            ' Remaining days are GGPROVAMAX - GGTrascorsi; for example, 15 - 4 = 11.
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Numero di giorni al termine del periodo di prova = ", striLingua, "TabMsg") & (GGPROVAMAX - GGTrascorsi).ToString.Trim, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Versione Demo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True

        End If

        'il codice non è presente e controlla anche se la funzione non ha dato errori
        Cursor.Current = Cursors.Default

        ' The server check has already reported its error, so registration is not offered after a
        ' failed lookup.
        If ErrDataBase = True Then
            Return False
        End If

        ' The PC is unknown to the server, so registration runs. Its result only decides whether
        ' the success message appears; the function returns False either way.
        If RegistrazioneUtente(DescSoft, AccPwdEnc, ToEM, FromEM, HDns, VersioneSoftware, SERVER, UsernameEM, PwdEM, PortNumEM, CliPwdEnc, Reg) = True Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Registrazione conclusa con successo, riavviare il programma", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Registrazione versione Demo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return False

    End Function
    ''' <summary>
    ''' Decrypts a fixed table with Cr3DES keyed by PDec and returns entry NumP (1-based, 14
    ''' characters each) through MyPwd; for example, entry 3 is characters 28 to 41. A
    ''' CryptographicException, such as a wrong key, gives "". Any other exception, such as a slot
    ''' beyond the table, propagates to the caller. Callers set MyPwd to "" beforehand and test it
    ''' afterwards.
    ''' </summary>
    Public Sub TrovaPassword(ByRef MyPwd As String,
                             ByVal PDec As String,
                             ByVal NumP As Int16)

        Dim PwdEnc As String = "<ENCRYPTED_PASSWORD_TABLE>"
        Dim MyDes As New Cr3DES(PDec)
        Try
            Dim PwdDec As String = MyDes.DecryptData(PwdEnc)
            MyPwd = PwdDec.Substring(14 * (NumP - 1), 14)
        Catch ex As System.Security.Cryptography.CryptographicException
            MyPwd = ""
        End Try

        MyDes.Dispose()

    End Sub
    ''' <summary>
    ''' Splits StriTot on the whole string cr, not on single characters, stores the parts in StrEstr
    ''' and returns the field count. With StringSplitOptions.None empty fields are kept, so "a;;b"
    ''' gives 3 and an empty input gives 1.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Int16

        Dim Stringa() As String = {cr}
        StrEstr = StriTot.Split(Stringa, StringSplitOptions.None)
        Try
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function

    ' Metodo privato per chiamare l'API PHP
    ' Tutte le query verso drasanex.db avvengono tramite API PHP protette da token.
    Private Function ChiamaApiDemo(ByVal payload As String) As JObject
        ' Sends payload as a JSON POST with the token header and parses the reply into a JObject.
        ' Failures are turned into an object with esito "ERRORE" and the exception text in
        ' messaggio, so callers test esito rather than catching.
        Try
            Dim apiUrl = "https://www.vendor.example/php/thp_demo_api.php"
            Dim tokenAccesso As String = "<API_TOKEN>"

            ' --- Preparazione della richiesta HTTP ---
            Dim jsonBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(payload)

            Dim request As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(apiUrl), System.Net.HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/json; charset=utf-8"
            request.Timeout = 10000
            ' With KeepAlive off, the connection is closed after each call.
            request.KeepAlive = False
            request.Headers.Add("X-THP-TOKEN", tokenAccesso)
            request.ContentLength = jsonBytes.Length

            Using requestStream As System.IO.Stream = request.GetRequestStream()
                requestStream.Write(jsonBytes, 0, jsonBytes.Length)
            End Using

            Dim responseStr As String
            Using response As System.Net.HttpWebResponse = CType(request.GetResponse(), System.Net.HttpWebResponse)
                Using reader As New System.IO.StreamReader(response.GetResponseStream())
                    responseStr = reader.ReadToEnd()
                End Using
            End Using

            ' Trasformo la risposta in un oggetto JSON dinamico
            Return JObject.Parse(responseStr)

        Catch ex As Exception
            ' Double quotes in the message become single quotes so the built text stays a valid
            ' JSON string.
            Return JObject.Parse("{""esito"":""ERRORE"",""messaggio"":""" & ex.Message.Replace("""", "'") & """}")
        End Try
    End Function
    ''' <summary>
    ''' Asks the server whether HDns is registered; the request carries only HDns. Returns True only
    ''' when the lookup succeeded and the PC was found. ErrDB separates a failed lookup (True,
    ''' message already shown) from not found (False).
    ''' </summary>
    Private Function CodicePCPresente(ByVal NomeDatabase As String,
                  ByVal PwdDatabase As String,
                  ByVal dbHost As String,
                  ByVal dbUser As String,
                  ByVal HDns As String,
                  ByRef RandomCodeOK As Boolean,
                  ByRef DataReg As Date,
                  ByRef DataAccesso As Date,
                  ByRef ErrDB As Boolean) As Boolean

        Try
            Dim payload = "{""action"":""verifica_pc"",""codepc"":""" & HDns & """}"
            Dim json = ChiamaApiDemo(payload)
            If json("esito")?.ToString() <> "OK" Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") & json("messaggio")?.ToString() & "]", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                RandomCodeOK = False
                ErrDB = True
                Return False
            End If
            If CBool(json("trovato")) = False Then
                RandomCodeOK = False
                ErrDB = False
                Return False
            End If
            RandomCodeOK = CBool(json("random_ok"))
            ErrDB = False
            If RandomCodeOK = True Then
                ' The server's date strings are converted with the current culture. The dates are
                ' filled only when random_ok is true, which is also the only case in which
                ' TrialAttivata reads them.
                DataReg = json("data_reg")?.ToString()
                DataAccesso = json("data_accesso")?.ToString()
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") & ex.Message & "]", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            RandomCodeOK = False
            ErrDB = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the registration form with everything it needs to record the PC and send mail, and
    ''' returns True unless the user cancelled. The Annulla flag is read before the form is closed
    ''' and disposed.
    ''' </summary>
    Private Function RegistrazioneUtente(ByVal NomeDatabase As String,
                                 ByVal PwdDatabase As String,
                                 ByVal dbHost As String,
                                 ByVal dbUser As String,
                                 ByVal HDns As String,
                                 ByVal VersioneSoftware As Integer,
                                 ByVal SmtpServer As String,
                                 ByVal MailFrom As String,
                                 ByVal MailUser As String,
                                 ByVal MailPort As Integer,
                                 ByVal PwdMail As String,
                                 ByVal ssl As Boolean) As Boolean

        Dim frmregute As New frm_regute
        frmregute.HDns = HDns
        frmregute.NomeDatabase = NomeDatabase
        frmregute.PwdDatabase = PwdDatabase
        frmregute.dbHost = dbHost
        frmregute.dbUser = dbUser
        frmregute.VersioneSoftware = VersioneSoftware
        frmregute.VerPers = VerPers
        frmregute.SmtpServer = SmtpServer
        frmregute.MailFrom = MailFrom
        frmregute.MailUser = MailUser
        frmregute.MailPort = MailPort
        frmregute.PwdMail = PwdMail
        frmregute.ssl = ssl

        frmregute.ShowDialog()
        If frmregute.Annulla = True Then
            frmregute.Close()
            frmregute.Dispose()
            Return False
        Else
            frmregute.Close()
            frmregute.Dispose()
            Return True
        End If

    End Function
    ''' <summary>
    ''' Prompts for the activation code and, unless the user cancels, posts it with HDns to the
    ''' server. The outcome is only reported to the user.
    ''' </summary>
    Private Sub InsertRandomCode(ByVal NomeDatabase As String,
                             ByVal PwdDatabase As String,
                             ByVal dbHost As String,
                             ByVal dbUser As String,
                             ByVal HDns As String, ByVal VerPers As Int16)

        Dim ChiaveRandom As String
        Dim frmcodetrial As New frm_codetrial
        frmcodetrial.VerPers = VerPers
        frmcodetrial.ShowDialog()
        If frmcodetrial.Annulla = True Then
            frmcodetrial.Close()
            frmcodetrial.Dispose()
            Exit Sub
        Else
            ' Read before Dispose, since the text box is released with the form.
            ChiaveRandom = frmcodetrial.TxtCode.Text.Trim
            frmcodetrial.Close()
            frmcodetrial.Dispose()
        End If
        Try
            Dim payload = "{""action"":""inserisci_codice"",""codepc"":""" & HDns & """,""random_ute"":""" & ChiaveRandom & """}"
            Dim json = ChiamaApiDemo(payload)
            If json("esito")?.ToString() = "OK" Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Codice inserito con successo. Riavviare il programma per iniziare ad utilizzarlo in versione dimostrativa", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attivazione versione demo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") & json("messaggio")?.ToString() & "]", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore di accesso al database [", striLingua, "TabMsg") & ex.Message & "]", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' IntPtr is 8 bytes in a 64-bit process and 4 in a 32-bit one, so this reflects the process,
    ''' not the operating system.
    ''' </summary>
    Private Function Is64BitMode() As Boolean
        Return Marshal.SizeOf(GetType(IntPtr)) = 8
    End Function


    Private Sub VerificaAggObsato(ByVal VersioneSoftware As System.Int32, ByRef FileAgg As String, ByVal LicUTE As String, ByVal Auto As Boolean)
        Try
            Dim strtxt, VerDisp, FileDown As String
            Dim p0, p1 As Int16
            Dim Response As WebResponse = WebRequest.Create("https://updates.partner-d.example/CubeDesk_v2025/version.xml").GetResponse()
            Using stream As New IO.StreamReader(Response.GetResponseStream())
                strtxt = stream.ReadToEnd()
                stream.Close()
            End Using
            VerDisp = strtxt.Substring(strtxt.IndexOf("<versionName>") + 13, 10).Replace(".", "")
            p0 = strtxt.IndexOf("<url>") + 5
            p1 = strtxt.IndexOf("</url>")
            FileDown = strtxt.Substring(p0, p1 - p0)
            ' Val reads leading digits, so an unparsable version gives 0 and counts as no update.
            If CInt(Val(VerDisp)) <= VersioneSoftware Then
                If Auto = False Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nessun aggiornamento disponibile per la versione di Cube Desk in uso.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Aggiornamenti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                FileAgg = ""
                Exit Sub
            End If
            ' Shown even when Auto is True. If the user declines, FileAgg keeps the caller's
            ' value.
            If MessageBox.Show("Ultima versione di Cube Desk disponibile per il download :" & vbCrLf & VerDisp.ToString.Trim.Substring(0, 1) & "." & VerDisp.ToString.Trim.Substring(1, 2) & "." & VerDisp.ToString.Trim.Substring(3, 2) & "." & VerDisp.ToString.Trim.Substring(5, 2) & vbCrLf & "Procedere con l'aggiornamento?", "Aggiornamenti", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                ' Unlike FrmAgg, this form gets no passwords, and the URL from the XML is used as
                ' the full link.
                Dim frmDownload As New FrmAggCube
                frmDownload.LblVer.Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Ver. " & VersioneSoftware.ToString.Trim.Substring(0, 1) & "." & VersioneSoftware.ToString.Trim.Substring(1, 2) & "." & VersioneSoftware.ToString.Trim.Substring(3, 2) & "." & VersioneSoftware.ToString.Trim.Substring(5, 2) & " concesso in licenza a " & LicUTE
                frmDownload.FileAgg = FileDown
                frmDownload.DownDir = DownDir
                frmDownload.Ute = LicUTE
                frmDownload.VerSoft = VersioneSoftware
                frmDownload.ShowDialog()
                FileAgg = frmDownload.FileAgg
                frmDownload.Close()
                frmDownload.Dispose()
            End If
        Catch ex As Exception
            If Auto = False Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile recuperare le informazioni di aggiornamento. Problemi nella connessione Internet o nel server. Riprovare in un secondo momento.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            FileAgg = ""
        End Try
    End Sub


End Class
