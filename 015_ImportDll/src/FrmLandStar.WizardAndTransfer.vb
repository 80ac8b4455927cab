' Runs a wizard that moves survey data between a LandStar tablet and this program over
' MediaDevices. Step one lists devices, step two lists their storage, and step three either lists
' the .db jobs for import or asks for a file name for the reverse transfer. The selections in
' ListaTablet and ListaMemorie are state shared by every device call. ListaLavori fills
' ListaLavoriLS so that ImportaFile can copy the chosen job and its companion files into
' ThpTempDir. In the other direction, CaricaCoordinateDaTracciare loads FileCoord,
' CreaFilePerLandstar rewrites its lines to a temp file, and RicaricaSuLandStar uploads that file
' and FileKML.
Imports System.IO
Imports MediaDevices
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate
Imports NorbeRix.Defaults
Imports System.Text

Partial Public Class FrmLandStar
    Inherits System.Windows.Forms.Form

#Region "IMPORTAZIONE"

#Region "LANDSTAR"
    ''' <summary>
    ''' Fills ListaRilievi with the job databases found under the project folder of the selected
    ''' tablet and storage, and keeps the matching MediaFileInfo objects in ListaLavoriLS in the
    ''' same order. Both ListaTablet and ListaMemorie must have a selection, which ProceduraGuidata
    ''' checks before calling it.
    ''' </summary>
    Private Sub ListaLavori()
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim files As IEnumerable(Of MediaFileInfo)
            Dim UltimoDB As Short

            'Connetto il dispositivo
            Using device As MediaDevice = MediaDevice.GetDevices.First(
            Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                'apro la connessione
                device.Connect()
                'Cerco la cartella
                files = _
            device.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("LandStarDirProj", "\CHCNAV\Projects")).EnumerateFiles( _
                  "*.db", SearchOption.AllDirectories)
                'Inserisco I lavori nella lista
                ListaRilievi.Items.Clear()
                ' Sized for every file found, because the exclusions below can only make it
                ' shorter. With no files, Count - 1 is -1 and the array is empty.
                ReDim ListaLavoriLS(files.Count - 1)
                UltimoDB = -1
                For Each MediaFile As MediaFileInfo In files
                    ' The extension is checked again without regard to case, and attribute.db and
                    ' option.db are skipped, so only job databases are listed.
                    If MediaFile.Name.ToLower.EndsWith(".db") And MediaFile.Name.ToLower <> "attribute.db" And MediaFile.Name.ToLower <> "option.db" Then
                        ListaRilievi.Items.Add(MediaFile.Name, "rilievo_landstar")
                        UltimoDB += 1
                        ' UltimoDB is the index of the last slot filled, so after the loop it
                        ' equals the number of kept jobs minus one.
                        ListaLavoriLS(UltimoDB) = MediaFile
                    End If

                Next
                ' Trims the unused slots. If every file was excluded, UltimoDB is still -1 and the
                ' array ends empty.
                ReDim Preserve ListaLavoriLS(UltimoDB)

                device.Disconnect()
            End Using


            Cursor.Current = Cursors.Default

            Me.BringToFront()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message,
                            TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            ' Re-enabling these lets the user go back or close after a failed listing, for example
            ' when no device has the selected friendly name and First throws.
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try

    End Sub
    ''' <summary>
    ''' Moves the wizard to step passo, showing its panel and filling its list. Steps 2 and 3 first
    ''' check the selection made on the previous step; without one, a warning is shown and the
    ''' current panel stays in front. Values other than 1 to 3 do nothing.
    ''' </summary>
    Private Sub ProceduraGuidata(passo As Short)
        Select Case passo
            Case 1
                'Visualizza il pannello 1
                Panel1.BringToFront()
                ListaDevice()

                ' Modo 1 leads to the job list for import at step 3, and Modo 2 leads to the
                ' file-name panel used by the reload, so the instruction text differs to match.
                If Modo = 1 Then
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato LandStar ¤ o importa direttamente il file", striLingua, "TabMsg")
                ElseIf Modo = 2 Then
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato LandStar", striLingua, "TabMsg")
                End If

            Case 2
                'Controllo che sia stata selezionata una periferica
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"),
                               TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                               MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona la memoria principale della periferica (tablet)", striLingua, "TabMsg")
                    Panel2.BringToFront()
                    ListaDischi()
                End If
            Case 3
                'Controlla che sia stata selezionata una memoria
                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una memoria dalla lista", striLingua, "TabMsg"),
                               TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    ' The path splits only here: ListaLavori reads the device at once, while
                    ' Panel4 needs no device access until RicaricaSuLandStar runs.
                    If Modo = 1 Then
                        'Visualizza il pannello 3
                        lbl_istruz.Text = TradGlob.Traduci("Seleziona il rilievo da importare ¤ ( N.B: Il lavoro NON deve essere aperto su LandStar )", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavori()
                    ElseIf Modo = 2 Then
                        lbl_istruz.Text = TradGlob.Traduci("Inserire il nome del file da utilizzare per il ricarico", striLingua, "TabMsg")
                        Panel4.BringToFront()
                    End If
                End If


        End Select

    End Sub     'Gestione della procedura guidata

    ''' <summary>
    ''' Copies the chosen job from the tablet into ThpTempDir as landstar_project.db. It returns
    ''' that path in NomeFilePD and the job name without its extension in NomeLib, and sets both
    ''' only when it returns True. Example: a job named Rilievo1.db gives NomeLib Rilievo1.
    ''' ListaLavori must have run for the same device and storage, since the selection is looked up
    ''' in ListaLavoriLS.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String, ByRef NomeLib As String) As Boolean
        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"),
                               TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                               MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
            Return False
        End If
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim i, LavSelez As Short

            Using device As MediaDevice = MediaDevice.GetDevices.First(
                    Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                'Verifica il lavoro selezionato
                LavSelez = -1
                ' Matches by name without regard to case, rather than by list index.
                For i = 0 To ListaLavoriLS.GetUpperBound(0)
                    If ListaLavoriLS(i).Name.ToLower = ListaRilievi.SelectedItems(0).Text.ToLower Then
                        LavSelez = i
                        Exit For
                    End If
                Next i
                ' A value of -1 means the selected text has no entry in ListaLavoriLS.
                If LavSelez = -1 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"),
                               TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                               MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
                    Return False
                End If

                'apro la connessione
                device.Connect()
                'Scarico il file
                Dim ms As MemoryStream = New MemoryStream
                ' The whole file is read into memory first and then written to disk in one step.
                device.DownloadFile(ListaLavoriLS(LavSelez).FullName, ms)
                ' The local copy always has the same fixed name, so any earlier import is deleted
                ' before it is replaced.
                If File.Exists(ThpTempDir & "\landstar_project.db") Then File.Delete(ThpTempDir & "\landstar_project.db")

                ' strm is closed as soon as the .db has been written.
                Dim strm As FileStream = New FileStream(ThpTempDir & "\landstar_project.db", FileMode.Create, FileAccess.Write)
                ms.WriteTo(strm)
                strm.Close()
                NomeFilePD = ThpTempDir & "\landstar_project.db"
                NomeLib = ListaLavoriLS(LavSelez).Name.Replace(".db", "").Replace(".DB", "")

                ' Se il file di log esiste scarico anche quello
                If File.Exists(ThpTempDir & "\landstar_project.db-journal") Then File.Delete(ThpTempDir & "\landstar_project.db-journal")
                If device.FileExists(ListaLavoriLS(LavSelez).FullName & "-journal") Then
                    Dim msL As MemoryStream = New MemoryStream
                    device.DownloadFile(ListaLavoriLS(LavSelez).FullName & "-journal", msL)
                    Dim strmL As FileStream = New FileStream(ThpTempDir & "\landstar_project.db-journal", FileMode.Create, FileAccess.Write)
                    msL.WriteTo(strmL)
                    strmL.Close()
                    strmL.Dispose()
                End If
                ' Se il file di log esiste scarico anche quello
                If File.Exists(ThpTempDir & "\landstar_project.db-shm") Then File.Delete(ThpTempDir & "\landstar_project.db-shm")
                If device.FileExists(ListaLavoriLS(LavSelez).FullName & "-shm") Then
                    Dim msL As MemoryStream = New MemoryStream
                    device.DownloadFile(ListaLavoriLS(LavSelez).FullName & "-shm", msL)
                    Dim strmL As FileStream = New FileStream(ThpTempDir & "\landstar_project.db-shm", FileMode.Create, FileAccess.Write)
                    msL.WriteTo(strmL)
                    strmL.Close()
                    strmL.Dispose()
                End If
                ' Se il file di log esiste scarico anche quello
                If File.Exists(ThpTempDir & "\landstar_project.db-wal") Then File.Delete(ThpTempDir & "\landstar_project.db-wal")
                If device.FileExists(ListaLavoriLS(LavSelez).FullName & "-wal") Then
                    Dim msL As MemoryStream = New MemoryStream
                    device.DownloadFile(ListaLavoriLS(LavSelez).FullName & "-wal", msL)
                    Dim strmL As FileStream = New FileStream(ThpTempDir & "\landstar_project.db-wal", FileMode.Create, FileAccess.Write)
                    msL.WriteTo(strmL)
                    strmL.Close()
                    strmL.Dispose()
                End If

                ' Importa I file delle immagini
                If OpImpImg.Checked Then
                    ' Ricava la cartella delle immagini
                    Dim PathImg As String = ListaLavoriLS(LavSelez).FullName
                    ' Removing the file name leaves the folder holding the job, and the
                    ' Media\Picture subfolder is appended to it.
                    PathImg = PathImg.Replace(ListaLavoriLS(LavSelez).Name, "")
                    PathImg += "\Media\Picture"

                    Dim filesI As IEnumerable(Of MediaFileInfo) = device.GetDirectoryInfo(PathImg).EnumerateFiles("*.jpg", SearchOption.TopDirectoryOnly)
                    ' Cleared first, so it stays empty when the job has no images or the folder
                    ' dialog is cancelled.
                    JobImgFolder = ""
                    If filesI.Count > 0 Then
                        Using DlgSelFolder As New FolderBrowserDialog
                        DlgSelFolder.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
                        If DlgSelFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
                            JobImgFolder = DlgSelFolder.SelectedPath
                            For Each fileImg As MediaFileInfo In filesI
                                If fileImg.Name.ToLower.EndsWith(".jpg") Then
                                    Using msI As MemoryStream = New MemoryStream

                                        device.DownloadFile(fileImg.FullName, msI)
                                        ' A file with the same name in the chosen folder is
                                        ' deleted and replaced by the downloaded image.
                                        Dim FileDestImg As String = JobImgFolder & "\" & fileImg.Name
                                        If File.Exists(FileDestImg) Then File.Delete(FileDestImg)
                                        Using strmI As FileStream = New FileStream(FileDestImg, FileMode.Create, FileAccess.Write)
                                            msI.WriteTo(strmI)
                                        End Using
                                    End Using
                                End If
                            Next
                        End If
                        End Using

                    End If

                End If

                device.Disconnect()
                ms.Close()
                ms.Dispose()
                strm.Close()
                strm.Dispose()

            End Using
            ' Returns True even when no images were copied or the dialog was cancelled.
            Return True

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ' Every failure ends here, including the case where no device has the selected
            ' friendly name. Files already written to ThpTempDir are left as they are.
            MessageBox.Show(TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message,
                                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
            Return False
        End Try

    End Function
#End Region  'Fine gestione Landstar

#End Region 'fine importazione

#Region "FUNZIONI DI SERVIZIO"
    ''' <summary>
    ''' Reads the colour setting chosen by TypeC (1 to 7) as "r,g,b" text, with a built-in default
    ''' for each key. Any other TypeC gives black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Try
            Dim ColStr As String
            Dim PosVirg As Short, r As Short, g As Short, b As Short

            Select Case TypeC
                Case 1
                    ColStr = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    ColStr = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    ColStr = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    ColStr = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5
                    ColStr = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6
                    ColStr = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7
                    ColStr = ConfigManager.GetSetting("ClrScuro", "24,25,28")
                Case Else
                    ColStr = "0,0,0"
            End Select
            ColStr = ColStr.Trim
            ' Red is the text before the first comma, green is the text between the first and last
            ' comma, and blue is the text after the last comma. Example "218,222,230": the first
            ' comma is at 3 and the last at 7, so r = "218", g = Substring(4, 3) = "222" and b =
            ' "230".
            PosVirg = ColStr.IndexOf(",")
            r = CInt(ColStr.Substring(0, PosVirg))
            g = CInt(ColStr.Substring(ColStr.IndexOf(",") + 1, ColStr.LastIndexOf(",") - ColStr.IndexOf(",") - 1))
            b = CInt(ColStr.Substring(ColStr.LastIndexOf(",") + 1))
            Return Color.FromArgb(r, g, b)

        Catch ex As Exception
            ' A malformed value gives gray instead of an error. This covers a missing comma,
            ' non-numeric text, or a component outside 0 to 255 that Color.FromArgb rejects.
            Return Color.Gray
        End Try

    End Function

#End Region
#Region "RICARICO"
    ''' <summary>
    ''' Loads every line of FileCoord into ListOut unchanged and shows fields 0 and 4 of each line
    ''' as a row of ListOutView. StrEstr is read right after estrai on the same line, so that call
    ''' must come first. A missing FileCoord makes the StreamReader throw, and nothing here catches
    ''' it.
    ''' </summary>
    Private Sub CaricaCoordinateDaTracciare()
        ' Carica le coordinate
        ListOut.Items.Clear()
        ListOutView.Items.Clear()
        ' Riempe la listbox interna con I dati
        Dim STR1, StrFindM As String, NPun As Integer

        Using MReader As StreamReader = New StreamReader(FileCoord, Encoding.Default)

            'Carica un punto alla volta e cerca le quote
            Do Until MReader.EndOfStream
                STR1 = MReader.ReadLine
                ListOut.Items.Add(STR1)
                StrFindM = estrai(",", STR1, 5)
                NPun += 1
                ' NPun counts the rows added, so NPun - 1 is the row just created, and the second
                ' column is attached to it.
                ListOutView.Items.Add(StrEstr(0))
                ListOutView.Items(NPun - 1).SubItems.Add(StrEstr(4))

            Loop
        End Using

    End Sub
    ''' <summary>
    ''' Rewrites every ListOut line into ThpTempDir\ladstarespxyz.tmp with its fields reordered, for
    ''' RicaricaSuLandStar to upload. SiLL tells the caller whether FileKML exists. Returns False
    ''' with a message when the reload name is blank or the write fails.
    ''' </summary>
    Private Function CreaFilePerLandstar(ByRef SiLL As Boolean) As Boolean
        If TxtNomeFileRic.Text.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il nome del file di ricarico", striLingua, "TabMsg"),
                               TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                               MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
            Return False
        End If
        ' STR1 = ListOut.Items(0) lo uso per traslare le coordinate
        Dim STR1 As String = ListOut.Items(0).ToString
        estrai(",", STR1, 8)
        If File.Exists(FileKML) Then
            SiLL = True
        Else
            SiLL = False
        End If


        Try
            Dim i As Integer
            ' KML e coordinate Cartisane
            '----------------------------New (7.20.b)---------------------------
            ' Riscrive il file delle coordinate e nella forma corretta
            Dim FileTempCart As String = ThpTempDir & "\ladstarespxyz.tmp"
            ' Deleting first ensures no lines from an earlier reload remain in the file.
            If File.Exists(FileTempCart) Then System.IO.File.Delete(FileTempCart)

            Using SWriter As StreamWriter = New StreamWriter(FileTempCart, False, Encoding.Default)
                For i = 1 To ListOut.Items.Count
                    STR1 = ListOut.Items(i - 1).ToString
                    estrai(",", STR1, 5)
                    ' Fields are written in the order 0, 4, 2, 1, 3, so a line a,b,c,d,e becomes
                    ' a,e,c,b,d. Only StrEstr(0) to StrEstr(4) are carried over.
                    STR1 = StrEstr(0) & "," & StrEstr(4) & "," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3)
                    SWriter.WriteLine(STR1)
                Next
            End Using

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nel ricarico ", striLingua, "TabMsg") & ex.Message,
                                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Uploads the temp file from CreaFilePerLandstar as &lt;name&gt;_cartesiane.txt and FileKML as
    ''' &lt;name&gt;.kml into the project folder of the selected storage, where name is the trimmed
    ''' TxtNomeFileRic text. A file that does not exist locally is skipped, so True is returned even
    ''' if nothing was sent.
    ''' </summary>
    Private Function RicaricaSuLandStar() As Boolean
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim FileTempCart As String
            Dim NewFile As String
            Using device As MediaDevice = MediaDevice.GetDevices.First(
                    Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                device.Connect()

                ' KML e coordinate Cartisane
                FileTempCart = ThpTempDir & "\ladstarespxyz.tmp"
                If File.Exists(FileTempCart) Then
                    ' The target path is built the same way as in ListaLavori, so the files land
                    ' in the folder where jobs are listed.
                    NewFile = "\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("LandStarDirProj", "\CHCNAV\Projects") & "\" & TxtNomeFileRic.Text.Trim & "_cartesiane.txt"
                    ' An existing file with the target name is removed first, so the upload
                    ' creates it anew.
                    If device.FileExists(NewFile) Then
                        device.DeleteFile(NewFile)
                    End If
                    Using FileS As New FileStream(FileTempCart, FileMode.Open)
                        device.UploadFile(FileS, NewFile)
                    End Using
                End If

                'KML
                If File.Exists(FileKML) Then
                    NewFile = "\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("LandStarDirProj", "\CHCNAV\Projects") & "\" & TxtNomeFileRic.Text.Trim & ".kml"
                    If device.FileExists(NewFile) Then
                        device.DeleteFile(NewFile)
                    End If
                    Using FileS As New FileStream(FileKML, FileMode.Open)
                        device.UploadFile(FileS, NewFile)
                    End Using
                End If

                device.Disconnect()
            End Using

            Return True

        Catch ex As Exception
            ' Any failure, including no device matching the selected friendly name, shows the
            ' message and returns False.
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel ricarico del lavoro ", striLingua, "TabMsg") & ex.Message,
                                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
            Return False
        End Try

    End Function
#End Region

End Class
