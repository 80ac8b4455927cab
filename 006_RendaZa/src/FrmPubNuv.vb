' Lets the user open a generated HTML page in a browser and publish a local folder tree to an FTP
' server. The Transfer button runs UploadDirectory, which checks the three text boxes and copies
' them into the FTP fields. It then renames any remote folder with the same base name to a
' timestamp, creates that folder again and uploads the root files. Next it walks every local
' subfolder, creating each remote folder and uploading its files. The Interrompi flag is shared
' with the Stop button and checked between files and folders, and Application.DoEvents lets the
' click arrive while the upload runs on the UI thread.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Net
Imports ConfigLib

Public Class FrmPubNuv

#Region "Proprietà di interfaccia pubblic"


    'directory del programma Chrome.exe * compreso il nome dell'eseguibile :
    Private _DirChrome As String
    ''' <summary>
    ''' Read only by VisualizzaSuChrome, where it becomes the start of the command line passed to
    ''' Shell.
    ''' </summary>
    Public Property DirChrome() As String
        Get
            Return _DirChrome
        End Get
        Set(ByVal Value As String)
            _DirChrome = Value
        End Set
    End Property

    'nome completo del file HTM da caricare su piattaforma Google Chrome o Microsoft Edge:
    Private _FileHTM As String
    ''' <summary>
    ''' Used twice: quoted as the browser argument, and its last "\" segment becomes the page name
    ''' in the published URL.
    ''' </summary>
    Public Property FileHTM() As String
        Get
            Return _FileHTM
        End Get
        Set(ByVal Value As String)
            _FileHTM = Value
        End Set
    End Property

    'directory di lavoro completa dove si trovano i file da trasferire sul server Ftp
    Private _DirWork As String
    ''' <summary>
    ''' Root of the upload started by BtnTransfer and the folder opened by BtnCartella.
    ''' </summary>
    Public Property DirWork() As String
        Get
            Return _DirWork
        End Get
        Set(ByVal Value As String)
            _DirWork = Value
        End Set
    End Property

#End Region


#Region "Variabili private"
    'variabili di classe :
    Private FtpUser As String ' contiene il nome utente
    Private FtpPass As String ' contiene la password  di accesso 
    Private FtpServerUrl As String  'url del server 
    Private BaseDirectory As String  'directory di riferimento sul server ove archivare i files da pubblicare
    ''' <summary>
    ''' Cancel flag: BtnInter sets it, UploadDirectory clears it at the start of each run, and a No
    ''' answer to the confirmation clears it again; Upload, UploadAllFolderFiles and UploadDirectory
    ''' all check it.
    ''' </summary>
    Private Interrompi As Boolean
#End Region

#Region "Procedure Main"

    Private Sub FrmPubNuv_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        BackColor = GetColorTheme(1)

        ' Aw and Bh are the border and title-bar thickness (outer size minus client size), so the
        ' form ends 9 pixels past BtnClose's right and bottom edges; e.g. BtnClose Left 400, Width
        ' 80 and Aw 16 give Width 505.
        Dim Aw As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim Bh As Int16 = Me.Height - Me.ClientRectangle.Height
        Width = BtnClose.Left + BtnClose.Width + Aw + 9
        Height = BtnClose.Top + BtnClose.Height + Bh + 9

    End Sub

    ''' <summary>
    ''' Draws a 60-pixel header band in theme colour 2 with the icon and a matching label, then a
    ''' vertical gradient footer behind the buttons; any drawing exception is swallowed so painting
    ''' never raises.
    ''' </summary>
    Private Sub FrmPubNuv_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        Try

            Dim BRect As Rectangle

            Using SbrushHead As New SolidBrush(GetColorTheme(2))
                e.Graphics.FillRectangle(SbrushHead, 0, 0, ClientRectangle.Width, 60)
                lbl_istruz.BackColor = SbrushHead.Color
                lbl_istruz.ForeColor = GetColorTheme(4)
                e.Graphics.DrawImage(My.Resources.share_nuv_48, 10, 4, 48, 48)
            End Using

            ' The footer starts 6 pixels above BtnClose and reaches the client bottom, e.g. Top
            ' 260 and client height 300 give y 254 and height 46.
            BRect = New Rectangle(0, BtnClose.Top - 6, ClientRectangle.Width, ClientRectangle.Height - BtnClose.Top + 6)
            Using BrushForm As LinearGradientBrush = New LinearGradientBrush(BRect, BackColor, GetColorTheme(2), LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(BrushForm, BRect)
            End Using

            'crea linea sepaz tra i 2 rettangoli:
            Using PenHLine As Pen = New Pen(Color.DarkGray, 1)
                e.Graphics.DrawLine(PenHLine, 0, 0, ClientRectangle.Width, 0) 'da sx-alto verso dx-alto
            End Using


        Catch ex As Exception

        End Try


    End Sub

    Private Sub VisualizzaSuChrome()
        Try
            ' The switch lets a page opened from disk load other local files; FileHTM is quoted so
            ' paths with spaces stay one argument, and Shell returns without waiting for the
            ' browser.
            Shell(DirChrome & " --allow-file-access-from-files """ & FileHTM & """")
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region


#Region "Gestione eventi"
    Private Sub BtnChrome_Click(sender As Object, e As EventArgs) Handles BtnChrome.Click
        VisualizzaSuChrome()
    End Sub
    Private Sub BtnTransfer_Click(sender As Object, e As EventArgs) Handles BtnTransfer.Click
        UploadDirectory(Me.DirWork)

    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Private Sub BtnInter_Click(sender As Object, e As EventArgs) Handles BtnInter.Click
        Interrompi = True
    End Sub

    Private Sub BtnMinimize_Click(sender As Object, e As EventArgs) Handles BtnMinimize.Click
        WindowState = FormWindowState.Minimized
    End Sub

    Private Sub BtnCartella_Click(sender As Object, e As EventArgs) Handles BtnCartella.Click
        ' Passing a folder path to Process.Start opens it in the shell's file browser.
        Process.Start(Me.DirWork)
    End Sub

#End Region

#Region "Procedure  per ftp"

    ''' <summary>
    ''' Settings are "R,G,B" strings split at the first and last comma, e.g. "47,57,71" gives commas
    ''' at 2 and 5, so R "47", G Substring(3, 2) = "57", B "71". A missing comma, non-numeric text
    ''' or a component over 255 lands in the Catch and gives Gray; an unknown TypeC gives black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Try
            Dim S_CtrlClr As String
            Select Case TypeC
                Case 1  'Sfondo Win
                    S_CtrlClr = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2  'Sfondo TestatinaTop Tb
                    S_CtrlClr = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3  'Sfondo Label
                    S_CtrlClr = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4  'Testo domande
                    S_CtrlClr = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    S_CtrlClr = "0,0,0"
            End Select
            S_CtrlClr = S_CtrlClr.Trim
            Dim R As Int16 = CInt(S_CtrlClr.Substring(0, S_CtrlClr.IndexOf(",")))
            Dim G As Int16 = CInt(S_CtrlClr.Substring(S_CtrlClr.IndexOf(",") + 1, S_CtrlClr.LastIndexOf(",") - S_CtrlClr.IndexOf(",") - 1))
            Dim B As Int16 = CInt(S_CtrlClr.Substring(S_CtrlClr.LastIndexOf(",") + 1))
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try


    End Function


    Private Sub UploadDirectory(ByVal DirPathtoUpload As String)

        Dim S_UriFile As String
        Dim BaseDirectories() As String

        ' Checked in order URL, user, password; a blank field warns and returns before any field
        ' or button changes.
        If TxtFtpURL.Text.Trim = "" Then
            MessageBox.Show("Inserire l'indirizzo del server", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If TxtNomeUte.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome dell'utente", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If TxtPassword.Text.Trim = "" Then
            MessageBox.Show("Inserire la password di accesso", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Every FTP helper builds its URL and credentials from these fields, so they must be set
        ' before the first request.
        FtpPass = TxtPassword.Text
        FtpUser = TxtNomeUte.Text
        FtpServerUrl = TxtFtpURL.Text

        Interrompi = False
        BtnInter.Visible = True
        LblInfoPub.Visible = True
        BtnTransfer.Enabled = False

        'Suddivide l'url del path in sottostringhe  di cui è SEPARATORE il carattere "\" scrivendo ogni sottostringa 
        'in un array;
        'la sottostringa più a destra dell'array, che corrisponde alla base dell'url del path, servirà come 
        'directory di base dove caricare sul server tutta la struttura di file sottostante:

        BaseDirectories = DirPathtoUpload.TrimEnd("\"c, "/"c).Split("\"c, "/"c)

        ' The last "\"- or "/"-separated segment becomes the remote base folder, e.g. "C:\out\nuvola"
        ' or "/out/nuvola" gives "nuvola".
        BaseDirectory = BaseDirectories(BaseDirectories.Length - 1)
        Try
            ' Moves an existing remote folder aside so CreateDir makes an empty one; both results
            ' are ignored, so a first publication with no remote folder simply proceeds.
            RenameDir(BaseDirectory)
            CreateDir(BaseDirectory)

            'Trasferisce tutti i  file sotto la directory selezionata :
            UploadAllFolderFiles(DirPathtoUpload, BaseDirectory)
            ' A Yes inside Upload leaves Interrompi True and has already restored the buttons, so
            ' this only ends the run.
            If Interrompi Then Return

            ' The remote path starts at BaseDirectory, the last segment of the upload path,
            ' e.g. "C:\out\nuvola\img" gives "nuvola\img".
            Dim InizioRemoto As Integer = DirPathtoUpload.TrimEnd("\"c, "/"c).Length - BaseDirectory.Length

            'Per l'albero delle sottodirectory, riapplicare sempre questo ciclo 'For ..Each
            For Each subDirectory In Directory.GetDirectories(DirPathtoUpload, "*", SearchOption.AllDirectories)

                ' Any folder not answered with PathnameCreated stops the whole upload.
                Dim DirRemota As String = subDirectory.Substring(InizioRemoto)
                If CreateDir(DirRemota) = True Then
                    ' Selecting the last item scrolls the list to the newest folder, and DoEvents
                    ' lets a pending BtnInter click set Interrompi before the check below.
                    ListFileUpload.Items.Add(DirRemota)
                    ListFileUpload.SelectedIndex = ListFileUpload.Items.Count - 1
                    Application.DoEvents()
                    If Interrompi Then
                        If MessageBox.Show("Interrompere il trasferimento dei file", "Interrompi", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            BtnInter.Visible = False
                            LblInfoPub.Visible = False
                            BtnTransfer.Enabled = True
                            Return
                        Else
                            ' No clears the flag and the walk continues with this folder.
                            Interrompi = False
                        End If
                    End If
                    ' Only this folder's direct files are sent here; its subfolders come later in
                    ' the loop because GetDirectories already listed the whole tree.
                    UploadAllFolderFiles(subDirectory, DirRemota)
                    If Interrompi Then Return

                Else
                    MessageBox.Show("Errore nella creazione delle cartelle", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    BtnInter.Visible = False
                    LblInfoPub.Visible = False
                    BtnTransfer.Enabled = True
                    Return
                End If
            Next

            ' Page address is the last "\" segment of the upload path plus FileHTM's file name,
            ' e.g. "C:\out\nuvola" and "C:\out\nuvola\index.htm" give ".../nuvola/index.htm".
            S_UriFile = "http://[mio sito]/" & DirPathtoUpload.Substring(DirPathtoUpload.LastIndexOf("\") + 1) & "/" & FileHTM.Substring(FileHTM.LastIndexOf("\") + 1)
            LblUrlNuv.Text = S_UriFile
            LblUrlNuv.Visible = True
            MessageBox.Show("Trasferimento completato, nuvola visibile al seguente indirizzo:" & vbCrLf & S_UriFile, "Pubblica nuvola", MessageBoxButtons.OK, MessageBoxIcon.Information)
            BtnInter.Visible = False
            LblInfoPub.Visible = False
            BtnTransfer.Enabled = True

        Catch ex As Exception
            ' Reached by exceptions that escape the helpers, such as a failed UploadFile or an
            ' unreadable local folder; files not yet sent stay unsent.
            MessageBox.Show("Errore :" & vbCrLf & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnInter.Visible = False
            LblInfoPub.Visible = False
            BtnTransfer.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Sends only the top-level files of localpath, joining remote names with "\" (Upload turns
    ''' these into "/"), and stops after any file whose upload leaves Interrompi True.
    ''' </summary>
    Private Sub UploadAllFolderFiles(ByVal localpath As String, ByVal remotepath As String)

        Dim allfiles() As String

        allfiles = Directory.GetFiles(localpath)
        Dim localFile As String
        Dim filename As String

        ' Upload all files
        For Each localFile In allfiles
            filename = remotepath & "\" & Path.GetFileName(localFile)
            Dim fullname As String = Path.GetFullPath(localFile)
            Upload(fullname, filename)
            If Interrompi Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Sends MKD and returns True only on PathnameCreated; a server refusal, such as a folder that
    ''' already exists, makes GetResponse throw and the Catch returns False.
    ''' </summary>
    Private Function CreateDir(ByVal dirname As String) As Boolean

        Try
            Dim request As WebRequest
            request = WebRequest.Create("ftp://" & FtpServerUrl & "/" & dirname)
            request.Method = WebRequestMethods.Ftp.MakeDirectory
            request.Proxy = New WebProxy()
            request.Credentials = New NetworkCredential(FtpUser, FtpPass)

            Using response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                If (response.StatusCode = FtpStatusCode.PathnameCreated) Then
                    Return True
                Else
                    Return False
                End If
            End Using


        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts the target to a "/" path, shows the file name and pumps events so a Stop click is
    ''' seen before the transfer; the upload uses the FTP STOR method, and its exceptions reach
    ''' UploadDirectory's Catch.
    ''' </summary>
    Private Sub Upload(ByVal filepath As String, ByVal targetpath As String)
        Using webClient As New System.Net.WebClient()
            webClient.Credentials = New NetworkCredential(FtpUser, FtpPass)
            webClient.Proxy = Nothing
            Dim S_Tmp As String = targetpath.Replace("\", "/")

            LblFileUpload.Text = filepath
            Application.DoEvents()
            If Interrompi Then
                If MessageBox.Show("Interrompere il trasferimento dei file", "Interrompi", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    BtnInter.Visible = False
                    LblInfoPub.Visible = False
                    BtnTransfer.Enabled = True
                    ' Answering Yes here skips this file. Interrompi stays True, so the callers
                    ' end the whole upload without asking again.
                    Return
                Else
                    Interrompi = False
                End If

            End If
            'Copia il file nell'url al server selezionato :
            webClient.UploadFile("ftp://" & FtpServerUrl & "/" & S_Tmp, WebRequestMethods.Ftp.UploadFile, filepath)

        End Using
    End Sub

    ''' <summary>
    ''' Renames the remote folder to a 14-digit local timestamp, year down to second, in the same
    ''' parent; True only on FileActionOK, while any failure, including an absent folder, is caught
    ''' and gives False.
    ''' </summary>
    Private Function RenameDir(ByVal dirname As String) As Boolean

        Dim dirUrl As String = "ftp://" & FtpServerUrl & "/" & dirname

        Try
            'Create the FTP rename request
            Dim renameRequest As FtpWebRequest = DirectCast(WebRequest.Create(dirUrl), FtpWebRequest)
            renameRequest.Method = WebRequestMethods.Ftp.Rename
            renameRequest.Proxy = Nothing
            renameRequest.Credentials = New NetworkCredential(FtpUser, FtpPass)

            'Assign the new file name
            renameRequest.RenameTo = DateTime.Now.ToString("yyyyMMddHHmmss")
            Dim firstResponse As FtpWebResponse = DirectCast(renameRequest.GetResponse(), FtpWebResponse)

            Using response As FtpWebResponse = DirectCast(renameRequest.GetResponse(), FtpWebResponse)
                If (response.StatusCode = FtpStatusCode.FileActionOK) Then
                    Return True
                Else
                    Return False
                End If
            End Using

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
