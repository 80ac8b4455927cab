Imports System.Net
Imports System.IO
Imports System.ComponentModel
Imports Language
Imports Language.Lingue.ModGlobalTranslate
Imports ConfigLib
Imports MySql.Data.MySqlClient
Imports System.Net.Dns


''' <summary>
''' Downloads an update executable from the URL in FileAgg into DownDir, shows its progress, records
''' the download in a MySQL table and then hides itself. When it hides, FileAgg holds either the
''' local path of the file to run or an empty string. The download button also works as a start/stop
''' toggle, told apart by its translated caption, and the WebClient events drive the progress
''' display and the completion step. On completion the row insert in ScriviLicenza decides the
''' outcome: success hands over the file, while failures are counted in the ThNumAgg setting, and
''' after enough of them the file is deleted and the update refused. The constructor walks the
''' control tree once to translate captions.
''' </summary>
Public Class FrmAggCube

    ''' <summary>
    ''' On entry holds the remote URL passed to DownloadFileAsync; after a completed download it is
    ''' overwritten with the local path of aggcube.exe, and it is emptied when the user closes the
    ''' form or the update is blocked, so the caller can read the outcome after the form hides.
    ''' </summary>
    Property FileAgg() As String
    ''' <summary>
    ''' Folder that receives aggcube.exe; paths are built by appending a backslash, so it is
    ''' expected without a trailing separator.
    ''' </summary>
    Property DownDir() As String
    ''' <summary>
    ''' Ute and VerSoft are written to the UTE and VER columns by ScriviLicenza.
    ''' </summary>
    Property Ute() As String
    Property VerSoft() As Integer
    ''' <summary>
    ''' Declared WithEvents so PrgChngd and PrgComplete receive its progress and completion events;
    ''' the single instance lets CancelAsync in BtnDownload_Click stop the running download.
    ''' </summary>
    Private WithEvents TCP As New WebClient  'tramite questa variabile la webclient genera gli eventi
    ''' <summary>
    ''' Language code read once when the form is created, defaulting to ITA, and passed to every
    ''' TradGlob.Traduci call.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because it rewrites the captions of the controls that
        ' call creates.
        TraduciInterfaccia()
    End Sub


    Private Sub FrmAggCube_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        ' Paints a white header band 60 pixels tall with the update icon at (10,8); the two labels
        ' over the band get the same colour so they blend into it instead of showing the form
        ' background.
        Dim mypen As New SolidBrush(Color.White)
        e.Graphics.FillRectangle(mypen, 0, 0, Me.ClientRectangle.Width, 60)
        e.Graphics.DrawImage(My.Resources.update_48, 10, 8)
        lbl_istruz.BackColor = mypen.Color
        LblVer.BackColor = mypen.Color
        mypen.Dispose()

    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        ' Empties FileAgg so the caller sees that no update file is available; Hide keeps the
        ' instance and its properties readable afterwards.
        Me.FileAgg = ""
        Me.Hide()
    End Sub

    Private Sub BtnDownload_Click(sender As Object, e As EventArgs) Handles BtnDownload.Click

        ' The caption is the toggle state: when it reads the translated download text a new
        ' download starts, otherwise a download is running and is cancelled.
        If Me.BtnDownload.Text = TradGlob.Traduci("Scarica ed installa aggiornamento", striLingua, "TabMsg") Then

            ' Close stays disabled during a download and is re-enabled by the completion handler
            ' or by a failure to start.
            BtnClose.Enabled = False

            Dim oFileTMP As String
            oFileTMP = Me.DownDir & "\aggcube.exe"
            ' A leftover aggcube.exe from an earlier attempt is deleted first, so the later
            ' File.Exists check only sees the file of this download.
            If File.Exists(oFileTMP) Then File.Delete(oFileTMP)

            Try

                ' Only errors raised while starting, such as a FileAgg string that is not a valid
                ' URI, reach the Catch; errors during the transfer arrive in PrgComplete through
                ' e.Error.
                TCP.DownloadFileAsync(New Uri(Me.FileAgg), Me.DownDir & "\aggcube.exe")
                Me.BtnDownload.Text = TradGlob.Traduci("Interrompi download", striLingua, "TabMsg")

            Catch ex2 As Exception
                MessageBox.Show(TradGlob.Traduci("Errore! ", striLingua, "TabMsg") & ex2.Message, TradGlob.Traduci("Errore", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                BtnClose.Enabled = True
            End Try

        Else

            ' Cancelling makes the WebClient raise DownloadFileCompleted with Cancelled set, so
            ' PrgComplete still runs, shows the not-completed message and resets the controls.
            TCP.CancelAsync()
            Me.BtnDownload.Text = TradGlob.Traduci("Scarica ed installa aggiornamento", striLingua, "TabMsg")
            BtnClose.Enabled = True

        End If


    End Sub

    Private Sub PrgChngd(sender As Object, e As DownloadProgressChangedEventArgs) Handles TCP.DownloadProgressChanged

        Me.ProgBar.Value = e.ProgressPercentage

        Dim sizertot As String
        ' Sizes above 1073741824 bytes (1024 cubed) are shown in GB, smaller ones in MB, rounded
        ' to two decimals; for example 1610612736 bytes gives 1.5 GB and 5242880 bytes gives 5 MB.
        If e.TotalBytesToReceive > 1073741824 Then
            sizertot = Math.Round(e.TotalBytesToReceive / 1024 / 1024 / 1024, 2) & " GB"
        Else
            sizertot = Math.Round(e.TotalBytesToReceive / 1024 / 1024, 2) & " MB"
        End If

        Label3.Text = sizertot

        Dim sizerDwn As String
        ' Same threshold and rounding as the total, so the two labels can show different units
        ' while the received amount is still below the GB threshold.
        If e.BytesReceived > 1073741824 Then
            sizerDwn = Math.Round(e.BytesReceived / 1024 / 1024 / 1024, 2) & " GB"
        Else
            sizerDwn = Math.Round(e.BytesReceived / 1024 / 1024, 2) & " MB"
        End If

        Label4.Text = sizerDwn

        Label5.Text = e.ProgressPercentage & "%"

    End Sub

    Private Sub PrgComplete(sender As Object, e As AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted


        ' A cancelled download and a failed one share the same message; in both cases FileAgg
        ' keeps its previous value.
        If e.Cancelled OrElse e.Error IsNot Nothing Then

            MessageBox.Show(TradGlob.Traduci("Errore! Il download non è stato completato!", striLingua, "TabMsg"),
                            TradGlob.Traduci("Errore!", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            MessageBox.Show(TradGlob.Traduci("Il Download è stato completato con successo!", striLingua, "TabMsg"),
                            TradGlob.Traduci("Download Completo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

            'controllo se il file esiste
            Dim OFile As String = Me.DownDir & "\aggcube.exe"
            ' The file must actually exist before the update is recorded and handed over; if it
            ' does not, only the controls are reset.
            If File.Exists(OFile) Then

                ProgBar.Value = 0
                LblAvvio.Visible = True
                ' DoEvents lets LblAvvio and the reset progress bar repaint before the database
                ' call blocks the UI thread.
                Application.DoEvents()

                'registro l'aggiornamento
                If ScriviLicenza() Then

                    ' Replaces the download URL with the local file path; ScriviLicenza has
                    ' already logged the URL, since it reads FileAgg before this assignment.
                    Me.FileAgg = Me.DownDir & "\aggcube.exe"
                    Me.Hide()

                Else
                    'anche se c'è stato un errore nella scrittura su clear non procedo al blocco dell'utente
                    'Ripeto Per XX volte
                    Dim numvoltetent As Short = ConfigManager.GetSetting("ThNumAgg", Nothing)
                    ' Failed inserts are counted in the persisted ThNumAgg setting: a stored 0
                    ' becomes 1 and the update still proceeds, while a stored 12 becomes 13, fails
                    ' the below-13 test and blocks the update.
                    numvoltetent += 1S
                    ConfigManager.SetSetting("ThNumAgg", numvoltetent.ToString.Trim)
                    If numvoltetent < 13 Then

                        Dim codblocmd5 As Integer
                        ' Random.Next excludes the upper bound, so the code is a six-digit number
                        ' from 100000 to 999999, shown to the user and put on the clipboard.
                        codblocmd5 = GetRandom(100000, 1000000)

                        MessageBox.Show(TradGlob.Traduci("La procedura di aggiornamento sarà avviata anche se si è verificato un errore. Per evitare che al prossimo aggiornamento la procedura si blocchi, comunicare il prima possibile all'assitenza il seguente codice :", striLingua, "TabMsg") & vbNewLine &
                                        codblocmd5.ToString.Trim & TradGlob.Traduci(" (il codice è stato copiato negli appunti di Windows)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)

                        Clipboard.Clear()
                        Clipboard.SetText(codblocmd5.ToString.Trim)
                        Me.FileAgg = Me.DownDir & "\aggcube.exe"
                        Me.Hide()

                    Else

                        ' When blocked, the downloaded file is removed and FileAgg emptied, giving
                        ' the caller the same result as closing the form.
                        MessageBox.Show(TradGlob.Traduci("La procedura di aggiornamento è bloccata. Contattare l'assistenza.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        'cancello il file
                        If File.Exists(OFile) Then File.Delete(OFile)
                        'imposto il default perchè la procedura di aggiornamento va in errore
                        Me.FileAgg = ""
                        Me.Hide()
                    End If


                End If

            End If

        End If

        ' Runs for every outcome (success, failure or cancel), returning the button to its
        ' download caption and clearing the progress display so the form can be reused.
        BtnClose.Enabled = True
        Me.BtnDownload.Text = TradGlob.Traduci("Scarica ed installa aggiornamento", striLingua, "TabMsg")
        ProgBar.Value = 0
        LblAvvio.Visible = False
        Me.Label3.Text = ""
        Me.Label4.Text = ""
        Me.Label5.Text = ""


    End Sub

    ''' <summary>
    ''' Inserts one row into list_update with the user, version, host name, FileAgg value and mode
    ''' "update", letting the MySQL server fill date and time through CURDATE and CURTIME. Returns
    ''' True after the insert and False when a MySqlException is caught, after showing its message;
    ''' other exception types are not caught here and propagate to PrgComplete.
    ''' </summary>
    Private Function ScriviLicenza() As Boolean
        Cursor.Current = Cursors.WaitCursor

        Dim vHostName As String = "mysql.updates.example"
        Dim vUserName As String = "YOUR_DB_USER"
        Dim vPorta As String = "3306"
        Dim vTimeoutConn As String = "10000"
        Dim vCharset As String = "utf8"
        Dim vDatabase As String = "update_db"
        Dim vPasswdw As String = "YOUR_DB_PASSWORD"
        Dim commandText As String

        Dim conn As New MySqlConnection
        If conn IsNot Nothing Then conn.Close()
        Dim myDsnConn As String = String.Format("server={0}; user id={1}; password={2}; " &
                                                "database={3}; port={4}; connect timeout={5}; Character Set={6}",
                                                vHostName, vUserName, vPasswdw, vDatabase, vPorta, vTimeoutConn, vCharset)
        ' Local machine name, stored in PCNAME to identify the computer that downloaded the
        ' update.
        Dim myHostidf As String = System.Net.Dns.GetHostName()

        conn.ConnectionString = myDsnConn
        Dim sqlCmd = New MySqlCommand()
        Try
            conn.Open()
            sqlCmd.Connection = conn
            commandText = "INSERT INTO list_update (UTE, VER, DATA, ORA, PCNAME, FILEDOWN, MODO)" & _
                        " values(@ute1, @ver1, CURDATE(), CURTIME(), @pcname1, @filedown1, @modo1)"
            sqlCmd.CommandType = CommandType.Text


            ' Values are bound as named parameters rather than concatenated into the SQL text.
            sqlCmd.Parameters.AddWithValue("@ute1", Me.Ute)
            sqlCmd.Parameters.AddWithValue("@ver1", Me.VerSoft)
            sqlCmd.Parameters.AddWithValue("@pcname1", myHostidf)
            sqlCmd.Parameters.AddWithValue("@filedown1", Me.FileAgg)
            sqlCmd.Parameters.AddWithValue("@modo1", "update")

            sqlCmd.CommandText = commandText
            sqlCmd.ExecuteNonQuery()

            conn.Close()
            sqlCmd.Dispose()
            conn.Dispose()

            Return True

        Catch myerror As MySqlException

            MessageBox.Show(TradGlob.Traduci("Errore inaspettato nella procedura di aggiornamento ", striLingua, "TabMsg") & myerror.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False

        End Try


    End Function

    ''' <summary>
    ''' Applies the configured window background, then resizes the form so its client area ends 12
    ''' pixels right of and below BtnClose; larg and alt are the border and title bar sizes, the
    ''' difference between outer and client size.
    ''' </summary>
    Private Sub FrmAggCube_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = GetColorTheme(1)
        Dim larg As Int16
        Dim alt As Int16
        larg = Me.Width - Me.ClientRectangle.Width
        alt = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + larg + 12
        Me.Height = BtnClose.Top + BtnClose.Height + alt + 12

    End Sub

    ''' <summary>
    ''' Returns a value from Min up to Max minus one, using a new Random on each call.
    ''' </summary>
    Private Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer

        Dim Generator As System.Random = New System.Random()
        Return Generator.Next(Min, Max)

    End Function

    ''' <summary>
    ''' Reads an "R,G,B" setting chosen by TypeC (1 window background, 2 and 3 backgrounds, 4 label
    ''' text, anything else black) and returns it as a Color, or Gray if parsing or Color.FromArgb
    ''' fails.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color

        Try

            Dim mybackColor As String
            Select Case TypeC
                Case Is = 1
                    mybackColor = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case Is = 2
                    mybackColor = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case Is = 3
                    mybackColor = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case Is = 4
                    mybackColor = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    mybackColor = "0,0,0"
            End Select

            mybackColor = mybackColor.Trim

            ' For "218,222,230" the first comma is at index 3, giving red "218"; the last comma at
            ' index 7 gives green Substring(4, 3) = "222"; blue is everything after index 7,
            ' "230". With fewer than two commas a Substring call throws and the Catch returns
            ' Gray.
            Dim rColor As Int16 = CInt(mybackColor.Substring(0, mybackColor.IndexOf(",")))
            Dim gColor As Int16 = CInt(mybackColor.Substring(mybackColor.IndexOf(",") + 1,
                                                             mybackColor.LastIndexOf(",") - mybackColor.IndexOf(",") - 1))
            Dim bColor As Int16 = CInt(mybackColor.Substring(mybackColor.LastIndexOf(",") + 1))

            Return Color.FromArgb(rColor, gColor, bColor)

        Catch ex As Exception

            Return Color.Gray

        End Try

    End Function

    ''' <summary>
    ''' Translates the form title and, through TraduciControlli, every control caption in the tree;
    ''' the loop afterwards walks tool strips placed directly on the form.
    ''' </summary>
    Private Sub TraduciInterfaccia()

        ' Traduci il titolo e i controlli del form
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)
        Me.TraduciControlli(Me.Controls)


        If TypeOf Me Is Form Then
            Dim mioForm As Form = CType(Me, Form)
            For Each ctrl As Object In mioForm.Controls
                If TypeOf ctrl Is ToolStrip Then
                    Me.TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    Me.TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub

    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)

        ' Select Case True runs the first case whose type test holds; Button, CheckBox and
        ' RadioButton each need their own case because none derives from another.
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    Me.TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else
            End Select
            ' Recurses into containers such as panels and group boxes so nested controls are
            ' translated too.
            If ctrl.HasChildren Then
                Me.TraduciControlli(ctrl.Controls)
            End If
        Next

    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)

        ' Tool strip items are not in the Controls collection, so they need their own walk;
        ' separators and other item types are left unchanged.
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripLabel Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                ' Menu items get their own text translated here and their submenus handed to
                ' TraduciToolStripMenuItems.
                Me.TraduciToolStripMenuItems(item)
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                Me.TraduciToolStripDropDownButton(item)
            End If
        Next

    End Sub

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)

        ' Each drop-down entry, separators included, has text and tooltip translated; nested menu
        ' items recurse so submenus at any depth are covered.
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                Me.TraduciToolStripMenuItems(item)
            End If
        Next

    End Sub

    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)

        ' Same walk as TraduciToolStripMenuItems but starting from a drop-down button's items;
        ' menu items among them continue the recursion there.
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                Me.TraduciToolStripMenuItems(item)
            End If
        Next

    End Sub

End Class
