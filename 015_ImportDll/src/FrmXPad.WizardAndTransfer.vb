' Runs the form's tablet transfer wizard and the file copies it leads to. ProceduraGuidata moves
' through the panels and checks each step's list selection before it shows the next one.
' ImportaFile and EsportaFile then read the tablet and memory chosen there. ImportaFile copies a
' job's raw file, and optionally its JPEG images, from the media device into ThpTempDir.
' EsportaFile builds a raw file locally through Esporta_XPadRaw and uploads it to the chosen site
' folder. The other helpers parse theme colours from settings and load coordinate and
' reference-system files into lists and Libretto.
Imports ConfigLib
Imports MediaDevices
Imports System.IO
Imports NorbeRix.XML
Imports System.Text.Encoding
Imports System.Windows.Forms
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the wizard panel for step passo, which must be 1, 2 or 3; any other value does
    ''' nothing. Steps 2 and 3 first require a selection in the previous step's list. Without one
    ''' they warn and leave the current panel in front, so the user cannot move on. modo picks the
    ''' branch: 1 leads to choosing a survey to import, 2 to choosing a site to reload into.
    ''' </summary>
    Private Sub ProceduraGuidata(ByVal passo As Int16)

        Select Case passo

            ' Step 1 fills the device list. Its instruction text depends on modo, and other modo
            ' values keep the old text.
            Case 1
                Panel1.BringToFront()
                ListaDevice()
                If modo = 1 Then
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato X-Pad ¤ o importa direttamente il file raw", striLingua, "TabMsg")
                ElseIf modo = 2 Then
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato XPad ¤ In alternativa crea direttamente il file raw", striLingua, "TabMsg")
                End If

            Case 2
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                lbl_istruz.Text = TradGlob.Traduci("Seleziona la memoria principale della periferica (tablet)", striLingua, "TabMsg")
                Panel2.BringToFront()
                ListaDischi()

            ' In modo 1 the third panel lists the jobs on the device, and in modo 2 the fourth
            ' panel lists the sites.
            Case 3
                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una memoria dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If modo = 1 Then
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona il rilievo da importare", striLingua, "TabMsg")
                    Panel3.BringToFront()
                    ListaLavori()
                ElseIf modo = 2 Then
                    lbl_istruz.Text = TradGlob.Traduci("Seleziona il cantiere dove ricaricare il lavoro", striLingua, "TabMsg")
                    Panel4.BringToFront()
                    ListaCantieri()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Copies the selected survey from the tablet into a fixed temp file and returns its path
    ''' through NomeFilePD. It returns False after a warning when nothing is selected, the name is
    ''' not found, or any download step throws.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String) As Boolean
        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim iCont, iFound As Int16
        Dim FolderPD As String
        Cursor.Current = Cursors.WaitCursor

        Try

            ' The device is matched by its FriendlyName against the tablet chosen in step 1. If no
            ' device matches, First throws and the outer Catch reports the error.
            Using tablet As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                iFound = -1
                ' Looks up the selected list row in ListLavoriXPad, ignoring case. With an empty
                ' array the upper bound is -1, the loop never runs, and iFound stays -1.
                For iCont = 0 To ListLavoriXPad.GetUpperBound(0)
                    If ListLavoriXPad(iCont).Name.ToLower = ListaRilievi.SelectedItems(0).Text.ToLower Then
                        iFound = iCont
                        Exit For
                    End If
                Next

                If iFound = -1 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                tablet.Connect()

                Dim stream As New MemoryStream()
                ' The file is read fully into memory first and only then written to disk. Any
                ' earlier xpad_project.raw is deleted, so each import replaces the previous one.
                tablet.DownloadFile(ListLavoriXPad(iFound).FullName, stream)


                If File.Exists(ThpTempDir & "\xpad_project.raw") Then
                    File.Delete(ThpTempDir & "\xpad_project.raw")
                End If
                Dim FileOut As New FileStream(ThpTempDir & "\xpad_project.raw", FileMode.Create, FileAccess.Write)
                stream.WriteTo(FileOut)
                FileOut.Close()

                NomeFilePD = ThpTempDir & "\xpad_project.raw"

                ' Importing images is optional, and its errors are handled here. A failure only
                ' shows a message, and the method still returns True for the raw file.
                If OpImpImg.Checked = True Then
                    Try
                        JobImgFolder = ""
                        FolderPD = ListLavoriXPad(iFound).FullName
                        ' The image folder sits beside the raw file. For example
                        ' "\Storage\X-PAD\Site1\Job1.raw" becomes "\Storage\X-PAD\Site1\Job1_Img".
                        ' Only the file's own extension is stripped.
                        FolderPD = FolderPD.Substring(0, FolderPD.LastIndexOf("."))
                        FolderPD = FolderPD & "_Img"
                        Dim imgList = tablet.GetDirectoryInfo(FolderPD).EnumerateFiles("*.jpg", SearchOption.TopDirectoryOnly)


                        JobImgFolder = ""
                        ' The destination dialog opens only when at least one .jpg exists, and
                        ' each image overwrites a same-named file in the chosen folder. If the
                        ' user cancels, JobImgFolder stays empty.
                        If imgList.Count > 0 Then
                            Using FolderDialog As New FolderBrowserDialog()
                            Dim CopiaFile As String
                            FolderDialog.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
                            If FolderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                JobImgFolder = FolderDialog.SelectedPath
                                For Each img In imgList
                                    If img.Name.ToLower.EndsWith(".jpg") Then
                                        Using StrImg As New MemoryStream()
                                            tablet.DownloadFile(img.FullName, StrImg)
                                            CopiaFile = JobImgFolder & "\" & img.Name
                                            If File.Exists(CopiaFile) Then
                                                File.Delete(CopiaFile)
                                            End If
                                            Using FileImg As New FileStream(CopiaFile, FileMode.Create, FileAccess.Write)
                                                StrImg.WriteTo(FileImg)
                                            End Using
                                        End Using
                                    End If
                                Next
                            End If
                            End Using
                        End If

                    Catch ex As Exception When JobImgFolder = ""
                        MessageBox.Show(TradGlob.Traduci("Il file selezionato non contiene immagini.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Catch ex As Exception
                        MessageBox.Show(TradGlob.Traduci("Errore inaspettao nell'importazione delle immagini ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        JobImgFolder = ""
                    End Try
                End If

                tablet.Disconnect()

                stream.Close()
                stream.Dispose()
                FileOut.Close()
                FileOut.Dispose()
            End Using

            Return True

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uploads the current job to the tablet as a .raw file in the selected site folder. It returns
    ''' False after a warning on a blank name, when no site is selected, when Esporta_XPadRaw fails,
    ''' or on any device error. It relies on the tablet and memory selections made in earlier wizard
    ''' steps.
    ''' </summary>
    Private Function EsportaFile() As Boolean


        Dim NomeLavoro As String
        NomeLavoro = TxtNomeJob.Text.Trim
        ' Replaces characters that would break the device path or file name. For example "Job 1/A"
        ' becomes "Job_1_A".
        NomeLavoro = NomeLavoro.Replace(",", "_").Replace(" ", "_").Replace("\", "_").Replace("/", "_").Replace(":", "_").Replace(";", "_").Replace("*", "_")

        If NomeLavoro.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il nome del lavoro da ricaricare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If ListCantieri.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il cantiere dove memorizzare il lavoro", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' The temp file is deleted before export so that a stale file from an earlier run is never
        ' uploaded.
        Dim NomeFileRaw As String
        NomeFileRaw = ThpTempDir & "\xpadraw.tmp"
        If File.Exists(NomeFileRaw) Then
            File.Delete(NomeFileRaw)
        End If
        If Esporta_XPadRaw(NomeFileRaw, NomeLavoro) = False Then
            Return False
        End If

        Try

            Using tablet As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                tablet.Connect()

                If File.Exists(NomeFileRaw) Then
                    Dim FilePd As String
                    ' The target path is built from the memory name, the XPadDirProj setting
                    ' (default "\X-PAD"), the site and the job. For example memory "Internal",
                    ' site "Site1" and job "Job_1" give "\Internal\X-PAD\Site1\Job_1.raw".
                    FilePd = "\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("XPadDirProj", "\X-PAD") & "\" & ListCantieri.SelectedItems(0).Text & "\" & NomeLavoro & ".raw"
                    ' A file already at the target path is deleted first, so the upload replaces
                    ' it.
                    If tablet.FileExists(FilePd) Then
                        tablet.DeleteFile(FilePd)
                    End If
                    Using str As New FileStream(NomeFileRaw, FileMode.Open)
                        tablet.UploadFile(str, FilePd)
                    End Using

                End If
                tablet.Disconnect()
            End Using

            Return True

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel ricarico del lavoro ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Converts an "R,G,B" setting into a Color. TypeC 1 to 7 picks the setting and its default,
    ''' and any other value gives black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As System.Drawing.Color

        Dim stColor As String
        Dim R, G, B As Int16


        Try
            Select Case TypeC
                Case 1                          '' Colore Sfondo Finestra
                    stColor = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2                          '' Colore sfondo ToolBar
                    stColor = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3                          '' Colore sfondo Label
                    stColor = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4                          '' Colore testo Label
                    stColor = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5                          '' Colore tema
                    stColor = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6                          '' Colore tema scuro
                    stColor = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7                          '' Colore più scuro 
                    stColor = ConfigManager.GetSetting("ClrScuro", "24,25,28")
                Case Else
                    stColor = "0,0,0"
            End Select
            stColor = stColor.Trim
            ' Splits on the first and last comma. For "218,222,230" the first comma is at 3 and
            ' the last at 7, so R = "218", G = Substring(4, 3) = "222" and B = Substring(8) =
            ' "230". With fewer than two commas, a non-number or a value over 255, an exception is
            ' thrown and Gray is returned.
            R = CInt(stColor.Substring(0, stColor.IndexOf(",")))
            G = CInt(stColor.Substring(stColor.IndexOf(",") + 1, stColor.LastIndexOf(",") - stColor.IndexOf(",") - 1))
            B = CInt(stColor.Substring(stColor.LastIndexOf(",") + 1))

            GetColorTheme = Drawing.Color.FromArgb(R, G, B)

        Catch ex As Exception
            GetColorTheme = System.Drawing.Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Reloads both coordinate lists from FileCoord, read with the system default encoding. Each
    ''' line is kept whole in ListOut and also shown in ListOutView, with StrEstr(0) as the item and
    ''' StrEstr(4) as a subitem, both read after estrai has been called on that line.
    ''' </summary>
    Private Sub CaricaCoordinateDaTracciare()
        Dim riga As String
        Dim Att As Integer
        Dim Tok As String

        ListOut.Items.Clear()
        ListOutView.Items.Clear()

        Using reader As New StreamReader(FileCoord, System.Text.Encoding.Default)

            While Not reader.EndOfStream
                riga = reader.ReadLine
                ListOut.Items.Add(riga)
                Tok = estrai(",", riga, 5)
                ' Att counts the lines added so far, so Att - 1 is the index of the row just added
                ' to ListOutView.
                Att = Att + 1
                ListOutView.Items.Add(StrEstr(0))
                ListOutView.Items(Att - 1).SubItems.Add(StrEstr(4))

            End While

        End Using

    End Sub

    Private Sub CaricaSistemaRiferimento()
        '' Legge da file le caratteristiche del sistema di Riferimento Corrente e le assegna a libretto'
        If File.Exists(FileSR) Then
            Using reader As New StreamReader(FileSR, System.Text.Encoding.Default)
                ' Reads a fixed block of 17 lines in this exact order: four Int16 fields, then
                ' thirteen numbers. If the file holds more lines, the loop reads another block and
                ' overwrites the values.
                While Not reader.EndOfStream

                    Libretto.TipoTrasfGPS = System.Convert.ToInt16(reader.ReadLine)
                    Libretto.TipoAltiGPS = System.Convert.ToInt16(reader.ReadLine)
                    Libretto.RifGPS = System.Convert.ToInt16(reader.ReadLine)
                    Libretto.FusoUTM = System.Convert.ToInt16(reader.ReadLine)
                    ' Val returns 0 for an empty or non-numeric line and always reads a period as
                    ' the decimal separator, whatever the system culture.
                    Libretto.OndulMedia = Val(reader.ReadLine)
                    Libretto.FattScala = Val(reader.ReadLine)
                    Libretto.Traslazione.x = Val(reader.ReadLine)
                    Libretto.Traslazione.y = Val(reader.ReadLine)
                    Libretto.Traslazione.z = Val(reader.ReadLine)
                    Libretto.Rotazione = Val(reader.ReadLine)
                    Libretto.Param1 = Val(reader.ReadLine)
                    Libretto.Param2 = Val(reader.ReadLine)
                    Libretto.Param3 = Val(reader.ReadLine)
                    Libretto.Param4 = Val(reader.ReadLine)
                    Libretto.Param5 = Val(reader.ReadLine)
                    Libretto.Param6 = Val(reader.ReadLine)
                    Libretto.Param7 = Val(reader.ReadLine)

                End While
            End Using
        End If

    End Sub

End Class
