Imports System.IO
Imports System.Text
Imports NorbeRix
Imports System.Runtime.InteropServices
Imports System.Net
Imports ConfigLib
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Math
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports Language.Lingue.ModGlobalTranslate

Public Class frm_reg
    ''' <summary>
    ''' Read once, when the form is created, from the "Language" setting, with "ITA" as the
    ''' fallback; every TradGlob.Traduci call in this form passes it with the "TabMsg" table, so
    ''' changing the setting later does not affect an already open form.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' When True, the Load handler pins the form to the top edge of the screen; the caller must set
    ''' it before the form is shown, because it is only read in Load.
    ''' </summary>
    Public Property TabletMode As Boolean
    ''' <summary>
    ''' Folder where PreparaFAX writes the request file "regthp.rep"; it has no trailing separator
    ''' because a backslash is added before the file name.
    ''' </summary>
    Public Property ZalvoroTempDir As String
    ''' <summary>
    ''' Handed to the report viewer as its resource folder in ShowRapporto.
    ''' </summary>
    Public Property ZalvoroResDir As String
    Public Property Versione As Integer
    ''' <summary>
    ''' Selects the distribution variant: it picks the destination shown by CopiaSuAppunti and
    ''' PreparaFAX, the mailto prefix, the remote information file and the mail subject and copy
    ''' address in InviaMail, and how field 1 of that file is read. Values 0 to 5 are handled.
    ''' </summary>
    Public Property VerPers As Int16
    ''' <summary>
    ''' Key given to the constructor and used only by TrovaPassword to build the Cr3DES decryptor.
    ''' </summary>
    Private PwdDecr As String
    ''' <summary>
    ''' Shared between estrai, which fills it by splitting the downloaded text, and InviaMail, which
    ''' reads fields 0 to 9 by position right after the split; estrai must run before any index is
    ''' read.
    ''' </summary>
    Private StrEstr() As String
    ''' <summary>
    ''' Machine code set by the caller; it is copied as is into the clipboard text, the printed form
    ''' and the mail body.
    ''' </summary>
    Public CodePC As String

    ''' <summary>
    ''' The translation pass must follow InitializeComponent, because only then do the controls, and
    ''' their design-time captions, exist for TraduciControlli to replace.
    ''' </summary>
    Public Sub New(ByVal _PwdDecr As String)
        ' This call is required by the designer.
        InitializeComponent()
        TraduciInterfaccia()
        PwdDecr = _PwdDecr
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Shrinks the form so its client area ends 6 pixels past the right and bottom edges of
    ''' BtnAnnulla, which works as the bottom-right corner of the layout.
    ''' </summary>
    Private Sub frm_reg_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If TabletMode = True Then
            Me.Top = 0
        End If

        ' Assicuriamoci che nessun controllo sia ancorato o orientato lungo un bordo
        ' altrimenti, in seguito al resize della form dopo, si avrebbero effetti inattesi
        ' e la grandezza finale non sarebbe quella voluta
        Dim deltaWidth As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim deltaHeight As Int16 = Me.Height - Me.ClientRectangle.Height

        ' la dimensione e' quella dei bottoni + bordo
        Me.Width = Me.BtnAnnulla.Left + Me.BtnAnnulla.Width + deltaWidth + 6
        ' With BtnAnnulla at Left 300, Width 90 and a border difference of 16 pixels, the width
        ' above becomes 300 + 90 + 16 + 6 = 412; the height is found the same way from Top, Height
        ' and deltaHeight.
        Me.Height = Me.BtnAnnulla.Top + Me.BtnAnnulla.Height + deltaHeight + 6
    End Sub

    ''' <summary>
    ''' Builds the printable request and opens it in the report viewer.
    ''' </summary>
    Private Sub BtnFax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFax.Click
        PreparaFAX()
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Sends the request straight through SMTP with InviaMail, not through the mailto route of
    ''' PreparaMail.
    ''' </summary>
    Private Sub BtnMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMail.Click
        InviaMail()
    End Sub

    Private Sub BtnAppunti_Click(sender As Object, e As EventArgs) Handles BtnAppunti.Click
        Me.CopiaSuAppunti()
    End Sub
    ''' <summary>
    ''' Copies a plain-text request to the clipboard for the user to paste into their own mail. It
    ''' uses the same two checks as PreparaFAX and InviaMail and then tells the user where to send
    ''' it.
    ''' </summary>
    Private Sub CopiaSuAppunti()
        Dim MyLicenza As String = TxtIntest.Text.Trim.ToUpper
        Dim MyMailAddress As String = Txtemail.Text.Trim

        ' Both fields need at least 6 characters after trimming; "ABCDE" (5) is refused and
        ' nothing reaches the clipboard. The header is upper-cased first, so "abcdef" is sent as
        ' "ABCDEF".
        If MyLicenza.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Intestazione non corretta. Inserire l'intestazione della licenza d'uso", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If MyMailAddress.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Indirizzo E-mail non corretto.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim strValReg As String
        strValReg = (TradGlob.Traduci("Inviatemi la chiave di abilitazione per ", striLingua, "TabMsg") & ConfigManager.GetSetting("AppName", "Drasanex")) & ", i dati sono i seguenti :" & vbCrLf _
                   & TradGlob.Traduci("Licenza = ", striLingua, "TabMsg") & MyLicenza & vbCrLf _
                   & TradGlob.Traduci("E-Mail = ", striLingua, "TabMsg") & MyMailAddress & vbCrLf _
                   & TradGlob.Traduci("Versione = ", striLingua, "TabMsg") & Versione.ToString.Trim & vbCrLf _
                   & TradGlob.Traduci("Codice PC = ", striLingua, "TabMsg") & CodePC & vbCrLf


        ' Clearing first means that if SetText fails, the clipboard does not keep an older request
        ' that could be mistaken for this one.
        Clipboard.Clear()
        Clipboard.SetText(strValReg)
        ' 0 and 2 share one destination and 1 and 3 another; 4 and 5 each have their own. For any
        ' other value the text is still copied, but no message is shown.
        If VerPers = 0 Or VerPers = 2 Then
            MessageBox.Show(TradGlob.Traduci("La richiesta di abilitazione è stata copiata negli appunti di Windows. Incollare la richiesta su una mail e inviarla all'indirizzo: assistenza@supporto.example (Ctrl + v)", striLingua, "TabMsg"), TradGlob.Traduci("Registrazione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        ElseIf VerPers = 1 Or VerPers = 3 Then
            MessageBox.Show(TradGlob.Traduci("La richiesta di abilitazione è stata copiata negli appunti di Windows. Incollare la richiesta su una mail e inviarla all'indirizzo: attivazioni@distributore-a.example (Ctrl + v)", striLingua, "TabMsg"), TradGlob.Traduci("Registrazione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        ElseIf VerPers = 4 Then
            MessageBox.Show(TradGlob.Traduci("La richiesta di abilitazione è stata copiata negli appunti di Windows. Incollare la richiesta su una mail e inviarla all'indirizzo: info@distributore-b.example (Ctrl + v)", striLingua, "TabMsg"), TradGlob.Traduci("Registrazione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        ElseIf VerPers = 5 Then
            MessageBox.Show(TradGlob.Traduci("La richiesta di abilitazione è stata copiata negli appunti di Windows. Incollare la richiesta su una mail e inviarla all'indirizzo: info@distributore-c.example (Ctrl + v)", striLingua, "TabMsg"), TradGlob.Traduci("Registrazione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        Else
        End If


    End Sub

    ''' <summary>
    ''' Writes a line-based layout script (page size, margins, then one ADDTEXT block per line of
    ''' text) to regthp.rep in ZalvoroTempDir, overwriting any earlier file, and opens it in the
    ''' report viewer so the user can print it or save it as PDF.
    ''' </summary>
    Private Sub PreparaFAX()
        Dim MyLicenza As String = TxtIntest.Text.Trim.ToUpper
        Dim MyMailAddress As String = Txtemail.Text.Trim

        If MyLicenza.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Intestazione non corretta. Inserire l'intestazione della licenza d'uso", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If MyMailAddress.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Indirizzo E-mail non corretto.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' False for append makes each press rewrite the file from scratch; Encoding.Default writes
        ' it in the system's ANSI code page.
        Using MyStreamW As New StreamWriter(ZalvoroTempDir & "\regthp.rep", False, Encoding.Default)
            ' The two values after PAGESIZE, 210 and 297, are the dimensions of an A4 sheet in
            ' millimetres.
            MyStreamW.WriteLine("PAGESIZE")
            MyStreamW.WriteLine("210")
            MyStreamW.WriteLine("297")
            ' Four margin values follow the keyword; the reader of this file depends on their
            ' order, so keep it as written.
            MyStreamW.WriteLine("PAGEMARGIN")
            MyStreamW.WriteLine("15")
            MyStreamW.WriteLine("15")
            MyStreamW.WriteLine("10")
            MyStreamW.WriteLine("15")

            ' prima riga: TITOLO
            FormattedText(MyStreamW, ConfigManager.GetSetting("AppName", "Drasanex") & " Registrazione", "Arial", 16, "&HFF0000FF", "&HFFFFFFFF", 1, 0, 0, 2)

            ' Riga vuota
            EmpityRow(MyStreamW, 14)

            ' Riga: Data
            FormattedText(MyStreamW, TradGlob.Traduci("Data : ", striLingua, "TabMsg") & Format(Now, "dd/MM/yyyy"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)

            ' Riga: Ora
            FormattedText(MyStreamW, TradGlob.Traduci("Ora : ", striLingua, "TabMsg") & Format(Now, "HH:mm:ss"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)

            ' Riga: Versione in uso
            FormattedText(MyStreamW, TradGlob.Traduci("Versione : ", striLingua, "TabMsg") & Versione.ToString.Trim, "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)

            ' Riga vuota
            EmpityRow(MyStreamW, 10)

            ' Riga: Intestazione della licenza
            FormattedText(MyStreamW, TradGlob.Traduci("Intestazione della licenza :", striLingua, "TabMsg"), "Courier New", 12, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            ' The leading tab indents the value under its bold caption; the same pattern is used
            ' for the e-mail and PC code.
            FormattedText(MyStreamW, vbTab & MyLicenza, "Courier New", 12, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)

            ' Riga vuota
            EmpityRow(MyStreamW, 10)

            ' Riga: Indirizzo e-mail
            FormattedText(MyStreamW, TradGlob.Traduci("Indirizzo e-mail :", striLingua, "TabMsg"), "Courier New", 12, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, vbTab & MyMailAddress, "Courier New", 12, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)

            ' Riga vuota
            EmpityRow(MyStreamW, 10)

            ' Riga: Codice del PC
            FormattedText(MyStreamW, TradGlob.Traduci("Codice PC :", striLingua, "TabMsg"), "Courier New", 12, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, vbTab & CodePC, "Courier New", 12, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)

            ' Riga vuota
            EmpityRow(MyStreamW, 10)

            ' Riga: indirizzo a cui inviare la richiesta
            If VerPers = 0 Or VerPers = 2 Then
                ' Same VerPers grouping as in CopiaSuAppunti; for a value outside 0 to 5 the
                ' instruction line is left out, but the rest of the form is still written.
                FormattedText(MyStreamW, TradGlob.Traduci("( Creare il PDF del modulo e inviarlo via mail all'indirizzo: assistenza@supporto.example )", striLingua, "TabMsg"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)
            ElseIf VerPers = 1 Or VerPers = 3 Then
                FormattedText(MyStreamW, TradGlob.Traduci("( Creare il PDF del modulo e inviarlo via mail all'indirizzo: attivazioni@distributore-a.example )", striLingua, "TabMsg"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)
            ElseIf VerPers = 4 Then
                FormattedText(MyStreamW, TradGlob.Traduci("( Creare il PDF del modulo e inviarlo via mail all'indirizzo: info@distributore-b.example )", striLingua, "TabMsg"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)
            ElseIf VerPers = 5 Then
                FormattedText(MyStreamW, TradGlob.Traduci("( Creare il PDF del modulo e inviarlo via mail all'indirizzo: info@distributore-c.example )", striLingua, "TabMsg"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)
            Else

            End If


            ' Trailing blank row at height 10 closes the layout.
            EmpityRow(MyStreamW, 10)

            ' --------------------------------------------------------------

        End Using

        ' Called only after the Using block has closed the writer, so all buffered lines are on
        ' disk before the viewer reads the file.
        ShowRapporto(ZalvoroTempDir & "\regthp.rep")
    End Sub


    ''' <summary>
    ''' Builds a mailto URI with subject and body and hands it to the system so the default mail
    ''' client opens a prepared message. It uses the same field checks as the other request paths.
    ''' </summary>
    Private Sub PreparaMail()
        Dim StrComposed As String = ""
        Dim MyLicenza As String
        Dim MyMailAddress As String

        MyLicenza = TxtIntest.Text.Trim.ToUpper
        MyMailAddress = Txtemail.Text.Trim

        If MyLicenza.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Intestazione non corretta. Inserire l'intestazione della licenza d'uso", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If MyMailAddress.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Indirizzo E-mail non corretto.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Each prefix ends with the start of the body, so the lines added below follow straight
        ' after it; the subject and body text are not URL-encoded apart from the line breaks.
        If VerPers = 0 Or VerPers = 2 Then
            StrComposed = "mailto:assistenza@supporto.example?SUBJECT=Registrazione Drasanex&BODY=Richiesta chiave di abilitazione per Drasanex%0A%0D"
        ElseIf VerPers = 1 Then
            StrComposed = "mailto:attivazioni@distributore-a.example?SUBJECT=Registrazione Topografo&BODY=Richiesta chiave di abilitazione per Topografo%0A%0D"
        ElseIf VerPers = 3 Then
            StrComposed = "mailto:attivazioni@distributore-a.example?SUBJECT=Registrazione Libretto&BODY=Richiesta chiave di abilitazione per Libretto%0A%0D"
        ElseIf VerPers = 4 Then
            StrComposed = "mailto:info@distributore-b.example?SUBJECT=Registrazione Libretto&BODY=Richiesta chiave di abilitazione per Obsato Cube Desk%0A%0D"
        ElseIf VerPers = 5 Then
            StrComposed = "mailto:info@distributore-b.example?SUBJECT=Registrazione Libretto&BODY=Richiesta chiave di abilitazione per Selmetor OverMap%0A%0D"
        Else
        End If

        ' "%0A%0D" is a URL-encoded line feed plus carriage return and puts each item on its own
        ' line in the mail body.
        StrComposed = StrComposed & TradGlob.Traduci("Licenza = ", striLingua, "TabMsg") & MyLicenza & "%0A%0D"
        StrComposed = StrComposed & TradGlob.Traduci("E-Mail = ", striLingua, "TabMsg") & MyMailAddress & "%0A%0D"
        StrComposed = StrComposed & TradGlob.Traduci("Versione = ", striLingua, "TabMsg") & Versione.ToString.Trim & "%0A%0D"
        StrComposed = StrComposed & TradGlob.Traduci("Codice PC = ", striLingua, "TabMsg") & CodePC & "%0A%0D"
        StrComposed = StrComposed & TradGlob.Traduci("Si riceverà la chiave di abilitazione nel minor tempo possibile", striLingua, "TabMsg") & "%0A%0D"

        ' Set up start info.
        Dim start_info As New ProcessStartInfo
        ' The whole mailto URI is the file name, so the system resolves it through the handler
        ' registered for that scheme rather than running a program.
        start_info.FileName = StrComposed

        ' Make the process and set its start information.
        Dim proc As New Process
        proc.StartInfo = start_info

        ' Start the process.
        proc.Start()

        ' Disposing releases only the Process object held here; the mail client that was started
        ' keeps running.
        proc.Dispose()

    End Sub


    ''' <summary>
    ''' Appends one ADDTEXT block of exactly ten lines: keyword, text, font name, size, text colour,
    ''' background colour, bold, italic and underline flags, and an alignment code. The reader
    ''' relies on this fixed count, so the fields must stay in this order.
    ''' </summary>
    Private Sub FormattedText(ByVal MyStreamW As StreamWriter, ByVal MyText As String, ByVal MyFont As String, ByVal DimFont As Int16, ByVal FontColor As String, ByVal FontBackColor As String, ByVal Bold As Int16, ByVal Italic As Int16, ByVal Underline As Int16, ByVal Allin As Int16)
        MyStreamW.WriteLine("ADDTEXT")
        MyStreamW.WriteLine(MyText)
        MyStreamW.WriteLine(MyFont)
        ' Sizes are scaled by 20 before writing, so 12 is written as "240" and 16 as "320".
        MyStreamW.WriteLine((DimFont * 20).ToString.Trim)
        MyStreamW.WriteLine(FontColor)
        MyStreamW.WriteLine(FontBackColor)
        MyStreamW.WriteLine(Bold.ToString.Trim)
        MyStreamW.WriteLine(Italic.ToString.Trim)
        MyStreamW.WriteLine(Underline.ToString.Trim)
        ' Maps 0 to "dx", 1 to "sx", 2 to "ce" and 3 to "gi"; any other value writes no alignment
        ' line and leaves the block one line short, so callers keep to 0 to 3.
        Select Case Allin
            Case 0
                MyStreamW.WriteLine("dx")
            Case 1
                MyStreamW.WriteLine("sx")
            Case 2
                MyStreamW.WriteLine("ce")
            Case 3
                MyStreamW.WriteLine("gi")
        End Select
    End Sub

    ''' <summary>
    ''' Writes a ten-line ADDTEXT block holding a single space, with text and background the same
    ''' colour, so it only adds vertical space; DimRow 14 is written as "280".
    ''' </summary>
    Private Sub EmpityRow(ByVal MyStreamW As StreamWriter, ByVal DimRow As Int16)
        MyStreamW.WriteLine("ADDTEXT")
        MyStreamW.WriteLine(" ")
        MyStreamW.WriteLine("Arial")
        MyStreamW.WriteLine((DimRow * 20).ToString.Trim)
        MyStreamW.WriteLine("&HFFFFFFFF")
        MyStreamW.WriteLine("&HFFFFFFFF")
        MyStreamW.WriteLine("0")
        MyStreamW.WriteLine("0")
        MyStreamW.WriteLine("0")
        MyStreamW.WriteLine("sx")
    End Sub

    ''' <summary>
    ''' Opens the given report file in ShowEditor and disposes the editor once VisualizzaEditor
    ''' returns, then resets the cursor.
    ''' </summary>
    Private Sub ShowRapporto(ByVal FileRep As String)
        Using RepEditor As ShowEditor = New ShowEditor()
            RepEditor.ThpResDir = ZalvoroResDir
            RepEditor.VisualizzaEditor(FileRep, 2, New Point, 0, 0)
            Me.Cursor = Cursors.Default
        End Using
    End Sub

    ''' <summary>
    ''' Sends the request by SMTP. It checks connectivity, validates the fields, downloads a
    ''' ';'-separated information file chosen by VerPers, reads the server, port, SSL flag, user and
    ''' password slot from it, recovers the password with TrovaPassword, and then mails the request.
    ''' The form closes only if sending succeeds.
    ''' </summary>
    Private Sub InviaMail()

        ' Checked before the fields, so an offline user is told about the connection first.
        If CheckForInternetConnection() = False Then
            MessageBox.Show(TradGlob.Traduci("Per registrare il programma via intenet è necessario disporre di una connessione Internet attiva.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim MyLicenza As String
        Dim MyMailAddress As String

        MyLicenza = TxtIntest.Text.Trim.ToUpper
        MyMailAddress = Txtemail.Text.Trim

        If MyLicenza.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Intestazione non corretta. Inserire l'intestazione della licenza d'uso", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If MyMailAddress.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Indirizzo E-mail non corretto.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        ' Si scarica da un sito remoto il file di informazione, separato da ';'
        ' dal quale si prendono i dati per l'invio della mail

        Dim JsonInfo As String
        Dim NumRec As Int16
        Dim VerAzienda As Int16
        Dim PinOnStr As String
        Dim PinOn As Int16

        Dim MailDestinatario As String
        Dim MailBackup As String
        Dim MailDistributore As String
        Dim ntrip As String = ""
        Dim _smtpServer As String
        Dim _username As String
        Dim _port As Integer
        Dim _ssl As Boolean


        ' The wait cursor covers the download and the send; the success path and the end of the
        ' method put the default cursor back.
        Cursor.Current = Cursors.WaitCursor
        'ottieni le informazioni necessarie per l'invio email
        Try
            Dim datiVersione As WebRequest
            ' VerPers 1, 3 and 4 read one information file; 0, 2, 5 and any other value read the
            ' other.
            If VerPers = 0 Or VerPers = 2 Then
                datiVersione = WebRequest.Create("http://www.aggiornamenti.example/tnupdtfld/trinfo.thn")
            ElseIf VerPers = 1 Or VerPers = 3 Then
                datiVersione = WebRequest.Create("http://www.aggiornamenti.example/tnupdtfld/gectrinfo.thn")
            ElseIf VerPers = 4 Then
                datiVersione = WebRequest.Create("http://www.aggiornamenti.example/tnupdtfld/gectrinfo.thn")
            ElseIf VerPers = 5 Then
                datiVersione = WebRequest.Create("http://www.aggiornamenti.example/tnupdtfld/trinfo.thn")
            Else
                datiVersione = WebRequest.Create("http://www.aggiornamenti.example/tnupdtfld/trinfo.thn")
            End If

            ' The whole response is read as one string; its fields are split on ';', not parsed as
            ' JSON, despite the variable name.
            Dim risposta As WebResponse = datiVersione.GetResponse()
            Using sr As New StreamReader(risposta.GetResponseStream())
                JsonInfo = sr.ReadToEnd
                sr.Close()
            End Using


            ' After this call StrEstr holds the fields in order; for "a;b;c" estrai returns 3, so
            ' NumRec is 2, the last index.
            NumRec = estrai(";", JsonInfo) - 1

            ' Convert.ToInt16 throws on text that is not a number, and the Catch below handles it
            ' like a download failure.
            VerAzienda = Convert.ToInt16(StrEstr(0))

            PinOnStr = ""
            ' Field 1 is read as a number (the password slot for TrovaPassword) for VerPers 0, 2,
            ' 4 and 5, and kept as text for 1 and 3.
            If VerPers = 0 Or VerPers = 2 Or VerPers = 4 Or VerPers = 5 Then
                PinOn = Convert.ToInt16(StrEstr(1))
            ElseIf VerPers = 1 Or VerPers = 3 Then
                PinOnStr = StrEstr(1)
            Else
            End If
            ' Fields 2 to 9 are read by fixed position, so the file needs at least ten fields; a
            ' shorter one throws IndexOutOfRangeException, which the Catch below reports.
            MailDestinatario = StrEstr(2)
            MailBackup = StrEstr(3)
            MailDistributore = StrEstr(4)
            _smtpServer = StrEstr(5)
            ntrip = StrEstr(6)
            _username = StrEstr(7)
            _port = Convert.ToInt32(StrEstr(8))
            ' Field 9 is trimmed and lower-cased, so "si", "SI" and " Si " all turn SSL on; any
            ' other text turns it off.
            If (StrEstr(9).ToLower.Trim = "si") Then
                _ssl = True
            Else
                _ssl = False
            End If

            ' PinOnStr is passed ByRef and receives the decrypted password, which SendEmail later
            ' uses as the SMTP password.
            TrovaPassword(PinOnStr, PwdDecr, PinOn)

        Catch ex As Exception
            ' Any failure in the download, the field parsing or the password step ends the method
            ' here, before any mail is built.
            MessageBox.Show(TradGlob.Traduci("Impossibile recuperare le informazioni per l'invio della mail. Problemi nella connessione Internet o nel server. Riprovare in un secondo momento.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        'Predisponi la mail come necessario e inviala.


        Dim copyMail As New List(Of String)()
        Dim subject As String
        ' The variant picks both the single recipient address and the translated subject; unknown
        ' values fall back to the same choice as 0 and 2.
        If VerPers = 0 Or VerPers = 2 Then
            copyMail.Add("assistenza@supporto.example")
            subject = TradGlob.Traduci("Registrazione Drasanex", striLingua, "TabMsg")
        ElseIf VerPers = 1 Or VerPers = 3 Then
            copyMail.Add("assistenza@supporto.example")
            subject = TradGlob.Traduci("Registrazione Topografo", striLingua, "TabMsg")
        ElseIf VerPers = 4 Then
            copyMail.Add("assistenza@supporto.example")
            subject = TradGlob.Traduci("Registrazione Cube Desk", striLingua, "TabMsg")
        ElseIf VerPers = 5 Then
            copyMail.Add("info@distributore-c.example")
            subject = TradGlob.Traduci("Registrazione OverMap", striLingua, "TabMsg")
        Else
            copyMail.Add("assistenza@supporto.example")
            subject = TradGlob.Traduci("Registrazione Drasanex", striLingua, "TabMsg")
        End If

        ' The body labels are fixed, not translated, and the lines are separated with vbCrLf
        ' because this is a plain-text SMTP body, not a URI.
        Dim strMail As String = "Licenza = " + MyLicenza + vbCrLf

        strMail += "E-Mail = " + MyMailAddress + vbCrLf
        strMail += "Versione = " + Versione.ToString.Trim + vbCrLf
        strMail += "Codice PC = " + CodePC

        ' An empty list, not Nothing, because SendEmail walks Attachments with For Each.
        Dim attach As New List(Of String)()
        ' Only a True result shows the confirmation and closes the form; on False, SendEmail has
        ' already shown the error and the form stays open for another try.
        If SendEmail(copyMail, MyMailAddress, subject, strMail, _username, PinOnStr, _smtpServer, _ssl, _port, attach) Then
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("E' stata inviata la richiesta di registrazione. Si riceverà nel più breve tempo possibile la chiave di abilitazione del programma.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Me.Close()
        End If

        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Tries to open a stream to a well-known public web site; True means the request succeeded,
    ''' and any exception, whatever its cause, returns False.
    ''' </summary>
    Public Function CheckForInternetConnection() As Boolean
        Try
            Using client = New WebClient()
                Using stream = client.OpenRead("http://www.google.com")
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits StriTot on the whole separator string cr, stores the pieces in StrEstr, and returns
    ''' how many there are.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Int16
        Dim striNumRig() As String = {cr}
        Dim Rig As Int16

        ' StringSplitOptions.None keeps empty fields, so "a;;c" gives three elements with an empty
        ' middle one, and field positions stay stable.
        StrEstr = StriTot.Split(striNumRig, StringSplitOptions.None)
        Try
            Rig = StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            Rig = 0
        End Try

        Return Rig
    End Function


    ''' <summary>
    ''' Decrypts the embedded block with PDec and returns the 14-character password at 1-based slot
    ''' NumP in MyPwd; a decryption failure sets MyPwd to an empty string.
    ''' </summary>
    Private Sub TrovaPassword(ByRef MyPwd As String, ByVal PDec As String, ByVal NumP As Int16)
        'Retrieve password
        Dim PwdCodif As String = "5Rf/BemrFGFXxT7UMZyJC9XOzi1K9ovPdtNWRmpk23eCNWtEDUXEay+/BYKHXtx6VghBBL0bi+mk9gaQNuNEC2zCcFJIRWgl6nyadjgREtfoZbCKrAIg8ciYmDKrNQDYSj6ZfNVIyfGe7cCxIy6wEUMg2y8/wFtguvDIVprC5b3lhHhKtFT6aw4cbCwS4CRv4qj9SZoncuwdFM+g6662hpFN3makt85HFVBTCvXEL7XsvIHfaVqrjtVKn3V8e6WSbQ/TOJXDwhlzKCPppxxb//zutU5IdkrUam2xOZ9JA3zQZXAsEOHdbue9a/qPmN3l3FQh2i0FYdlCBL1Pa37FXcg1zXwIS67kqCiYqzoPVug99KAeFQ7tW+hYyvYtvI1CdtQUOYO0cHw9wNA7FcG/PvT/q8q8k+XCOn+G49mqAYlLnlfypKj70TuCD1T1crrN0V/Qx9A6PawTUkIR0c5Ypdq2oIpToxCY/KtTc1jpxWJSBm+zwL7MyhO7fhSXVtTEEc0Gh8+/NlL6Fl/IcUeTTf44wnaCL0lKQWr9DMReOBWaT9DC2eMV2awSmmFrMrDLJMW7Aqsh/bBWSwtO0byyw1Gc4J4Lc2dbpHicibF0l3kGh6VP0Fol4PIsY4XVC3K1UyQr3q1lC/L9w3eBAQSMpcolv6lGofTlgYXZrJyH6opN/79Z1urj057wevac9KoxvaWCFE/EBww1YpxHiIfb9ZrmhsU4Gs8duB4b2xaG2hgPV1ZhC0P5pHn3T5B7GMx+f60WLZQI+3ug/xcUCzAVG4ld8jLl95K6NQ4PiywQVZmtYaLxcFGu2NRHi4TDRrs5ZZfqxxFojtT3Ic5HGNKBmK/ul1TGsYo48G3nVXjnm3I9u7PoVKlhcjwDTWI7qu6+kiekjXCxnXCNVXAXwgA91tCWjWHh+B3K5WyXIQpueKtaesxYdAUUEDYF2b0yApwPOJmq2eYH+0rOJVekBMA/WG8OvKSaPRf1y/4NIb7RXXRHcUWSmVx+v+M6kDvqGmzuxklC++VSiJG9EktvNapcDT6C/zA3PpJQHtO1O9n1BiIw7aQgdCTTvbasrr/4et9eKyxyPo0Ir/9k4TPcZy5PKCEx3CP97fHK7XXJnWIUhzg="
        ' The key given to the form's constructor builds the decryptor, which is disposed after
        ' use.
        Dim pdec3DES As Cr3DES = New Cr3DES(PDec)
        Try
            Dim TStr As String = pdec3DES.DecryptData(PwdCodif)
            ' Slot NumP starts at 14 × (NumP − 1); slot 3 takes Substring(28, 14), the characters
            ' at indexes 28 to 41 of the decrypted text.
            MyPwd = TStr.Substring(14 * (NumP - 1), 14)
        Catch ex As System.Security.Cryptography.CryptographicException
            ' Only CryptographicException is caught here; any other exception from the slicing
            ' goes back to the caller.
            MyPwd = ""
        End Try

        pdec3DES.Dispose()

    End Sub

    ''' <summary>
    ''' Builds one MailMessage with the given sender, recipients and attachments, and sends it
    ''' through SmtpClient with the given host, port, credentials and SSL flag. It returns True on
    ''' success and False after showing a message for SMTP, out-of-range and invalid-operation
    ''' errors; other exception types reach the caller.
    ''' </summary>
    Private Function SendEmail(Recipients As List(Of String), FromAddress As String, Subject As String, Body As String, UserName As String, Password As String, Server As String, ssl As Boolean, Optional Port As Int32 = 587, Optional Attachments As List(Of String) = Nothing) As Boolean
        Dim Message As New System.Net.Mail.MailMessage()
        'SmtpClient
        Try
            Dim SmtpMailer As New System.Net.Mail.SmtpClient()
            ' Attachments must not be Nothing, because For Each over it would throw; InviaMail
            ' passes an empty list.
            For Each attachment As String In Attachments
                Message.Attachments.Add(New Net.Mail.Attachment(attachment))
            Next
            ' The sender is the address typed by the user, while authentication uses UserName and
            ' Password from the information file and the decrypted slot.
            Message.From = New Net.Mail.MailAddress(FromAddress)
            For Each recipient As String In Recipients
                Message.[To].Add(recipient)
            Next
            Message.Subject = Subject
            Message.Body = Body
            SmtpMailer.Host = Server
            SmtpMailer.Port = Port
            ' Send runs synchronously, so the UI waits until the server accepts the message or an
            ' exception is thrown.
            SmtpMailer.Credentials = New System.Net.NetworkCredential(UserName, Password)
            SmtpMailer.EnableSsl = ssl
            SmtpMailer.Send(Message)
            ' Disposing the message releases any attachment file streams it opened.
            Message.Dispose()
            Return True
        Catch ex As Net.Mail.SmtpException
            ' Each Catch disposes the message and then adds the exception text to the translated
            ' warning.
            Message.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore invio mail. Server SMTP non disponibile.", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Catch ex As ArgumentOutOfRangeException
            Message.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore invio mail. Controllare porta.", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Catch ex As InvalidOperationException
            Message.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore invio mail. Operazione non valida.", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the form title and every control caption with their translations from TradGlob
    ''' memory, then handles ToolStrip bars placed directly on the form.
    ''' </summary>
    Private Sub TraduciInterfaccia()

        ' Traduzione del titolo della Form.
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Richiamo alla sub per la traduzione di tutte le etichette dei controlli della Form.
        TraduciControlli(Me.Controls)

        ' Se è presente un oggetto 'ToolStrip' nella Form chiamante, allora traduciamo tutti
        ' i ToolStripButton e i relativi ToolTip. Inoltre, per ogni voce di ToolStrip che 
        ' possiede un menu a tendina (ToolStripMenuItem)
        ' richiamiamo un'apposita sub che ne tradurrà le voci.
        If TypeOf (Me) Is Form Then
            Dim frm As Form = CType(Me, Form)

            ' Only the form's direct children are checked here; nested controls were already
            ' visited by TraduciControlli.
            For Each oggetto In frm.Controls
                If TypeOf (oggetto) Is ToolStrip Then
                    TraduciToolStrip(CType(oggetto, ToolStrip))
                End If
                If TypeOf (oggetto) Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(oggetto, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Walks a control collection to any depth: the first matching Case translates Text for
    ''' caption-bearing types, ToolStrips go to TraduciToolStrip, and container types do nothing
    ''' themselves. Every control that has children is then visited recursively.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)

        For Each c As Control In controls

            ' Il controllo 'Select' nello Switch viene valutato rispetto al nome del controllo
            ' ritornato dall'oggetto .GetType.ToString. Sarebbe comodo se traducesse la corris-
            ' pondenza diretta con il controllo ricercato ma ciò non è possibile quindi si è
            ' optato per una soluzione di tipo Select Case True. La variabile originale viene
            ' impostata sul valore di 'True' ed il passaggio al successivo 'Case' viene eseguito
            ' solamente in corrispondenza della prima corrispondenza positiva semplificando di
            ' molto il codice; infatti la verifica della corrispondenza viene eseguita dall'in-
            ' terprete del linguaggio e non necessita più la ripetizione di una condizione If
            ' ElseIf.

            ' I Case vuoti subito sotto rappresentano gli oggetti di tipo 
            ' 'Container', ovverosia quelli che non hanno proprietà 'Text' e che contengono altri
            ' oggetti.

            Select Case True

                ' Controlli che hanno bisogno della traduzione della proprietà 'Text'.

                Case TypeOf c Is Button
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)

                Case TypeOf c Is Label
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)

                Case TypeOf c Is CheckBox
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)

                Case TypeOf c Is RadioButton
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)

                ' TabPage derives from Panel, so this Case must stay above the Panel one;
                ' otherwise Select Case True would stop at Panel and tab titles would not be
                ' translated.
                Case TypeOf c Is TabPage
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)

                Case TypeOf c Is GroupBox
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)

                ' In caso di controllo ToolStrip lanciamo una sub che traduca i testi e i 'TooltipText'
                ' di ogni sua voce.

                Case TypeOf c Is ToolStrip
                    TraduciToolStrip(CType(c, ToolStrip))

                ' Controlli standard di tipo 'Container' che contengono altri controlli. I controlli
                ' all'interno vengono verificati da una chiamata ricorsiva della Sub nella ricerca di un
                ' eventuale controllo contenitore nidificato. In questo modo si possono ricercare anche
                ' controlli nidificati in un numero non prestabilito di livelli.

                Case TypeOf c Is TableLayoutPanel

                Case TypeOf c Is FlowLayoutPanel

                ' TableLayoutPanel and FlowLayoutPanel also derive from Panel; their own Cases
                ' above match first, with the same empty result.
                Case TypeOf c Is Panel

                Case TypeOf c Is TabControl

                Case TypeOf c Is SplitContainer

                Case Else
                    ' Da inserire nel caso di controlli speciali o con structure base liberamente
                    ' definita.

            End Select

            ' Una condizione ricorsiva della Sub che viene richiamata con l'elencazione degli oggetti
            ' che costituiscono la relativa Collection.

            If c.HasChildren Then
                ' The recursion runs after the Select for every control with children, including
                ' GroupBox and TabPage, so captions inside them are also translated.
                TraduciControlli(c.Controls)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Translates each item on a ToolStrip by type: buttons and labels get text and tooltip, menu
    ''' items get text plus their drop-down tree, and drop-down buttons get text, tooltip and their
    ''' items; other item types are left as they are.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)

        For Each tsi As ToolStripItem In toolStrip.Items

            ' ToolStripStatusLabel derives from ToolStripLabel, so status bar labels are handled
            ' by this branch too.
            If TypeOf tsi Is ToolStripButton OrElse TypeOf tsi Is ToolStripLabel Then

                tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
                tsi.ToolTipText = TradGlob.TraduciDaMemoria(tsi.ToolTipText)

            ElseIf TypeOf tsi Is ToolStripMenuItem Then

                tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
                TraduciToolStripMenuItems(CType(tsi, ToolStripMenuItem))

            ElseIf TypeOf tsi Is ToolStripDropDownButton Then

                tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
                tsi.ToolTipText = TradGlob.TraduciDaMemoria(tsi.ToolTipText)
                TraduciToolStripDropDownButton(CType(tsi, ToolStripDropDownButton))

            End If

        Next

    End Sub

    ''' <summary>
    ''' Translates text and tooltip of every item in a menu's drop-down and recurses into submenus,
    ''' so nested menus are handled to any depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)

        For Each mni As ToolStripItem In menuItem.DropDownItems

            mni.Text = TradGlob.TraduciDaMemoria(mni.Text)
            mni.ToolTipText = TradGlob.TraduciDaMemoria(mni.ToolTipText)

            If TypeOf mni Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(mni, ToolStripMenuItem))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Same as TraduciToolStripMenuItems, but for the drop-down list of a ToolStripDropDownButton;
    ''' nested menu items are handed on to TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)

        For Each mni As ToolStripItem In dropDownButton.DropDownItems

            mni.Text = TradGlob.TraduciDaMemoria(mni.Text)
            mni.ToolTipText = TradGlob.TraduciDaMemoria(mni.ToolTipText)

            If TypeOf mni Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(mni, ToolStripMenuItem))
            End If

        Next

    End Sub


End Class
