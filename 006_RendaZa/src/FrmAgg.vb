Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Net
Imports ConfigLib    ' Importa il namespace di ConfigManager
Imports Language

''' <summary>
''' Form that downloads an update installer in the background, logs the download to a MySQL table
''' and passes the result back through FileAgg. When the form hides, FileAgg holds the local
''' installer path if the update may go ahead, or an empty string if the user closed the form or the
''' update is blocked.
''' </summary>
Public Class FrmAgg

    ''' <summary>
    ''' The caller sets these properties before the download starts. PwdAcc is the password for the
    ''' download credential, and Ute and VerSoft are written to the log row.
    ''' </summary>
    Property PwdAcc As String
    Property PwdCli As String
    ''' <summary>
    ''' At first this holds the URL to download. PrgComplete replaces it with the local installer
    ''' path, or clears it.
    ''' </summary>
    Property FileAgg As String
    Property DownDir As String
    Property Ute As String
    Property VerSoft As Integer
    ''' <summary>
    ''' WithEvents binds PrgChngd and PrgComplete to this single client, so only one download can
    ''' run at a time. BtnDownload switches between starting and cancelling it.
    ''' </summary>
    Private WithEvents TCP As New WebClient
    ''' <summary>
    ''' Read once, when the form is created. Every Traduci call below uses it to choose the message
    ''' language, and it falls back to "ITA".
    ''' </summary>
    Private striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    Sub New()
        InitializeComponent()
        ' This must run after InitializeComponent, because it rewrites the Text of controls that
        ' the designer has just created.
        TraduciInterfaccia()

    End Sub
    ''' <summary>
    ''' Paints a white header band 60 pixels high with the update icon on it. The two header labels
    ''' get the same colour so they blend into the band.
    ''' </summary>
    Private Sub FrmAgg_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim mysb As New SolidBrush(Color.White)
        e.Graphics.FillRectangle(mysb, CInt(0), CInt(0), Me.ClientRectangle.Width, 60)
        e.Graphics.DrawImage(My.Resources.update_48, 10, 8)
        lbl_istruz.BackColor = mysb.Color
        LblVer.BackColor = mysb.Color
        mysb.Dispose()
    End Sub
    Private Sub BtnClose_Click(sender As System.Object, e As System.EventArgs) Handles BtnClose.Click
        ' An empty FileAgg tells the caller that no installer is to be run.
        FileAgg = ""
        Me.Hide()
    End Sub

    Private Sub BtnDownload_Click(sender As Object, e As EventArgs) Handles BtnDownload.Click
        Dim nomeut As String
        Dim PwdCred As NetworkCredential

        ' The button caption also records the state. If it matches the translated start text, a
        ' download begins; any other caption means a download is running, so it is cancelled.
        ' Changing either translation entry alone would break this toggle.
        If BtnDownload.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Scarica ed installa aggiornamento", striLingua, "TabMsg") Then
            BtnClose.Enabled = False
            ' Clears any earlier copy at the fixed target path before downloading again.
            If File.Exists(DownDir & "\aggthp.exe") Then
                File.Delete(DownDir & "\aggthp.exe")
            End If
            nomeut = "updaccount"
            ' Authenticates with a fixed account name and the PwdAcc supplied by the caller.
            PwdCred = New System.Net.NetworkCredential(nomeut, PwdAcc)
            Try
                TCP.Credentials = PwdCred
                ' DownloadFileAsync returns at once, and progress and completion arrive as events.
                ' The Catch therefore only sees errors raised while starting, such as a FileAgg
                ' that is not a valid URI.
                TCP.DownloadFileAsync(New System.Uri(FileAgg), DownDir & "\aggthp.exe")
                BtnDownload.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Interrompi download", striLingua, "TabMsg")
            Catch ex As Exception
                MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore! ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                BtnClose.Enabled = True
            End Try
        Else
            ' After CancelAsync, PrgComplete still fires with Cancelled set. It shows the error
            ' message and resets the progress labels.
            TCP.CancelAsync()
            BtnDownload.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Scarica ed installa aggiornamento", striLingua, "TabMsg")
            BtnClose.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Updates the bar and three labels: Label3 for the total size, Label4 for the bytes received
    ''' and Label5 for the percentage. Sizes above 1073741824 bytes (1 GiB) are shown in GB, others
    ''' in MB. For example, 1610612736 bytes gives 1.5 GB and 52428800 bytes gives 50 MB.
    ''' </summary>
    Private Sub PrgChngd(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles TCP.DownloadProgressChanged

        ProgBar.Value = e.ProgressPercentage
        Dim str As String
        If e.TotalBytesToReceive > 1073741824 Then
            str = Math.Round(e.TotalBytesToReceive / 1024 / 1024 / 1024, 2) & " GB"
        Else
            str = Math.Round(e.TotalBytesToReceive / 1024 / 1024, 2) & " MB"
        End If
        Label3.Text = str
        If e.BytesReceived > 1073741824 Then
            str = Math.Round(e.BytesReceived / 1024 / 1024 / 1024, 2) & " GB"
        Else
            str = Math.Round(e.BytesReceived / 1024 / 1024, 2) & " MB"
        End If
        Label4.Text = str
        Label5.Text = CStr(e.ProgressPercentage) & "%"
    End Sub

    ''' <summary>
    ''' Cancellation and errors only show a message. On success the download is logged through
    ''' ScriviLicenza. If logging fails, a persisted failure counter decides whether the installer
    ''' is still handed over.
    ''' </summary>
    Private Sub PrgComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        If e.Cancelled OrElse e.Error IsNot Nothing Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore! Il download non è stato completato!", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore!", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Il Download è stato completato con successo!", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Download Completo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Setting LblAvvio visible and calling DoEvents lets the label appear before the
            ' database call blocks the UI thread.
            If System.IO.File.Exists(DownDir & "\aggthp.exe") Then
                ProgBar.Value = 0
                LblAvvio.Visible = True
                Application.DoEvents()
                If ScriviLicenza() Then
                    FileAgg = DownDir & "\aggthp.exe"
                    Me.Hide()
                Else
                    ' Adds one to the stored count of failed logs and saves it. For example, a
                    ' stored "3" becomes 4, which is below 13, so the update goes ahead. A stored
                    ' "12" becomes 13, and the update is blocked.
                    Dim num As Int16 = CShort(CInt(ConfigManager.GetSetting("ThNumAgg", Nothing)) + 1)
                    ConfigManager.SetSetting("ThNumAgg", num.ToString.Trim())
                    If num < 13 Then
                        ' Next's upper bound is exclusive, so the code always has six digits
                        ' (100000 to 999999). It is shown to the user and copied to the clipboard.
                        Dim num1 As Integer = GetRandom(100000, 1000000)
                        MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("La procedura di aggiornamento sarà avviata anche se si è verificato un errore. Per evitare che al prossimo aggiornamento la procedura si blocchi, comunicare il prima possibile all'assitenza il seguente codice :", striLingua, "TabMsg") & vbCrLf & num1.ToString.Trim & Lingue.ModGlobalTranslate.TradGlob.Traduci(" (il codice è stato copiato negli appunti di Windows)", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Clipboard.Clear()
                        Clipboard.SetText(num1.ToString.Trim())
                        FileAgg = DownDir & "\aggthp.exe"
                        Me.Hide()
                    Else
                        MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("La procedura di aggiornamento è bloccata. Contattare l'assistenza.", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        If System.IO.File.Exists(FileAgg) Then
                            System.IO.File.Delete(FileAgg)
                        End If
                        ' When the update is blocked, FileAgg is emptied so the caller receives no
                        ' installer path.
                        FileAgg = ""
                        Me.Hide()
                    End If
                End If
            End If
        End If
        ' Every outcome runs these resets, including those that have already hidden the form, so
        ' it is ready to be shown again.
        BtnClose.Enabled = True
        BtnDownload.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Scarica ed installa aggiornamento", striLingua, "TabMsg")
        ProgBar.Value = 0
        LblAvvio.Visible = False
        Label3.Text = ""
        Label4.Text = ""
        Label5.Text = ""
    End Sub
    ''' <summary>
    ''' Inserts one row into list_update with the user, the version, this machine's host name,
    ''' FileAgg and the mode "update". The date and time come from the server's CURDATE() and
    ''' CURTIME(). It returns True once the insert succeeds and False after a MySqlException;
    ''' exceptions of any other type propagate to PrgComplete.
    ''' </summary>
    Private Function ScriviLicenza() As Boolean
        Dim stgServer, stgDbase, stgUid, stgPwd, stgPort, stgTimeConn, stgCharSet As String
        Dim stgPCName As String
        Dim ConSY As MySqlConnection
        Dim CmdMy As MySqlCommand

        Cursor.Current = Cursors.WaitCursor
        stgServer = "db.updates.example"
        stgUid = "updlogger"
        stgPort = "3306"
        stgTimeConn = "10000"
        stgCharSet = "utf8"
        stgDbase = "updates_log"
        stgPwd = "YOUR_DB_PASSWORD"

        ConSY = New MySqlConnection
        ConSY?.Close()
        ' All connection settings are fixed values combined into a single connection string.
        ConSY.ConnectionString = String.Format("server={0}; user id={1}; password={2}; database={3}; port={4}; connect timeout={5}; Character Set={6}", stgServer, stgUid, stgPwd, stgDbase, stgPort, stgTimeConn, stgCharSet)
        stgPCName = Dns.GetHostName()
        CmdMy = New MySqlCommand()
        Try
            ConSY.Open()
            Dim query As String
            CmdMy.Connection = ConSY
            query = "INSERT INTO list_update " &
             "(UTE, VER, DATA, ORA, PCNAME, FILEDOWN, MODO) " &
             "values(@ute1, @ver1, CURDATE(), CURTIME(), @pcname1, @filedown1, @modo1)"
            CmdMy.CommandType = CommandType.Text

            ' Named parameters keep the values out of the SQL text. FileAgg still holds the
            ' download URL at this point, because PrgComplete assigns the local path only after
            ' this returns True.
            CmdMy.Parameters.AddWithValue("@ute1", Ute)   'Memorizza l'utente che scarica
            CmdMy.Parameters.AddWithValue("@ver1", VerSoft)   'Memorizza la versione
            CmdMy.Parameters.AddWithValue("@pcname1", stgPCName)   'Memorizza il nome del Pc
            CmdMy.Parameters.AddWithValue("@filedown1", FileAgg)   'Memorizza il nome del file
            CmdMy.Parameters.AddWithValue("@modo1", "update")   'Memorizza la modalità
            CmdMy.CommandText = query

            CmdMy.ExecuteNonQuery()
            ConSY.Close()
            CmdMy.Dispose()
            ConSY.Dispose()
            Return True
        Catch ex As MySqlException
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nella procedura di aggiornamento ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    Private Sub FrmAgg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Wth As Short
        Dim Hgt As Short

        ' Form colour type 1 is the window background from settings.
        Me.BackColor = GetColorTheme(1)

        ' Wth and Hgt measure the border and title-bar chrome, that is, the outer size minus the
        ' client size.
        Wth = CShort(Me.Width - Me.ClientRectangle.Width)
        Hgt = CShort(Me.Height - Me.ClientRectangle.Height)

        ' Shrinks the form to end 12 pixels beyond BtnClose. For example, with 16 pixels of
        ' chrome, BtnClose.Left 300 and Width 80, the form becomes 300 + 80 + 16 + 12 = 408 pixels
        ' wide.
        Me.Width = BtnClose.Left + BtnClose.Width + Wth + 12
        Me.Height = BtnClose.Top + BtnClose.Height + Hgt + 12

    End Sub
    ''' <summary>
    ''' Returns a value from Min up to Max - 1, because Random.Next excludes the upper bound.
    ''' </summary>
    Private Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        Dim Generator As Random = New Random()
        Return Generator.Next(Min, Max)
    End Function
    ''' <summary>
    ''' Types 1 to 4 choose a colour setting, and any other value gives black. The text "R,G,B" is
    ''' split at its first and last comma. For example, "218,222,230" has commas at positions 3 and
    ''' 7, which gives R "218", G Substring(4, 3) = "222" and B "230". A missing comma, a non-number
    ''' or a component outside 0 to 255 throws, and the method returns Color.Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Dim RGBC As String
        Dim RV, GV, BV As Short
        Try
            Select Case TypeC
                Case 1
                    ' colore form di default
                    RGBC = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    ' colore toolbar e statusbar
                    RGBC = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    ' colore label con bordo sfondo
                    RGBC = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    ' colore testo label
                    RGBC = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    RGBC = "0,0,0"
            End Select
            RGBC = RGBC.Trim()
            'Estraggo il colore e creo il colore
            RV = CShort(CInt(RGBC.Substring(0, RGBC.IndexOf(","))))
            GV = CShort(CInt(RGBC.Substring(RGBC.IndexOf(",") + 1, RGBC.LastIndexOf(",") - RGBC.IndexOf(",") - 1)))
            BV = CShort(CInt(RGBC.Substring(RGBC.LastIndexOf(",") + 1)))
            Return Color.FromArgb(RV, GV, BV)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Translates the caption and, recursively, every control through TraduciControlli. It then
    ''' goes over the form's top-level controls again to handle tool strips and menu items.
    ''' </summary>
    Private Sub TraduciInterfaccia()

        Me.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)
        Me.TraduciControlli(Me.Controls)

        'Codice per gestire i tool o menu strip
        Dim frm As Form
        If TypeOf Me Is Form Then
            frm = Me
        Else
            Return
        End If
        For Each ctr As Object In frm.Controls
            'voci di menu
            If TypeOf ctr Is ToolStrip Then
                Me.TraduciToolStrip(CType(ctr, ToolStrip))
            End If
            If TypeOf ctr Is ToolStripMenuItem Then
                Me.TraduciToolStripMenuItems(CType(ctr, ToolStripMenuItem))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Select Case True takes the first type that matches and replaces that control's Text with its
    ''' translation. Other types are left as they are, but their children are still visited through
    ''' HasChildren, so labels inside panels are also translated.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctr As Control In controls
            Select Case True
                Case TypeOf ctr Is Button
                    ctr.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctr.Text)
                Case TypeOf ctr Is Label
                    ctr.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctr.Text)
                Case TypeOf ctr Is CheckBox
                    ctr.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctr.Text)
                Case TypeOf ctr Is RadioButton
                    ctr.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctr.Text)
                Case TypeOf ctr Is TabPage
                    ctr.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctr.Text)
                Case TypeOf ctr Is GroupBox
                    ctr.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctr.Text)
                Case TypeOf ctr Is ToolStrip
                    Me.TraduciToolStrip(CType(ctr, ToolStrip))
                Case Else
            End Select

            ' Traduzione ricorsiva per i controlli figli (se ce ne sono)
            If ctr.HasChildren Then
                Me.TraduciControlli(ctr.Controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Buttons, labels and drop-down buttons get both Text and ToolTipText translated. Menu items
    ''' get only their Text here, and their sub-items are handled by TraduciToolStripMenuItems.
    ''' Other item types are left unchanged.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                Me.TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                Me.TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Recurses through nested menus at any depth, translating the Text and ToolTipText of every
    ''' item, separators included.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                Me.TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies the same translation to the items of a drop-down button, and passes any submenus to
    ''' TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                Me.TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub
End Class
