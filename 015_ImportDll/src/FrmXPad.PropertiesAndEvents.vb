' A wizard form imports or exports X-Pad surveying jobs, either from a tablet connected as a media
' device or from a raw file on disk; the caller sets modo before showing it (1 = import, 2 =
' export) and Load builds the layout for that mode. The user picks a tablet, then one of its
' storage volumes, then jobs (.raw files) or sites (.site folders) under the X-Pad project folder,
' and the step buttons move through this via ProceduraGuidata. Each device method looks the tablet
' up again by the selected item's FriendlyName, connects, reads and disconnects. A successful
' import runs Importa_FileXPAD_Raw, then CreaFileTHR, then hides the form so the caller can read
' its properties; exports close it instead. Options are loaded at the end of Load and saved each
' time the form deactivates.
Imports System.IO
Imports MediaDevices
Imports ConfigLib
Imports Language

Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' BtnClose sets this to an empty string before hiding the form.
    ''' </summary>
    Public Property FileTHR As String
    Public Property ThpTempDir As String
    ''' <summary>
    ''' Copied from the OpElabLib checkbox only after a successful raw import, just before the form
    ''' hides.
    ''' </summary>
    Public Property ElabAuto As Boolean
    ''' <summary>
    ''' Folder that the job's .jpg images were copied to; reset to empty at the start of the image
    ''' step and again if that step fails unexpectedly.
    ''' </summary>
    Public Property JobImgFolder As String
    'modo = 1 import, = 2 export
    Public Property modo As Int16
    Public Property FileCoord As String
    Public Property FileSR As String

    ''' <summary>
    ''' The language setting is read before InitializeComponent, and the translation runs after it,
    ''' so that both striLingua and the controls exist when the interface text is translated.
    ''' </summary>
    Public Sub New()

        ' Imposta chiave registro Lingua
        striLingua = ConfigManager.GetSetting("Language", "ITA")

        ' Chiamata richiesta da Progettazione.
        InitializeComponent()

        TraduciInterfaccia()

    End Sub

    ''' <summary>
    ''' Branches on modo, so it must be set before the form is first shown; for any value other than
    ''' 1 or 2 neither layout branch runs and only CaricaOpzioni executes.
    ''' </summary>
    Private Sub FrmXPad_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ListaTablet.View = View.LargeIcon
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1

        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1

        ListaRilievi.View = View.LargeIcon
        ListaRilievi.MultiSelect = False
        ListaRilievi.LargeImageList = ImageList1

        ListCantieri.View = View.LargeIcon
        ListCantieri.MultiSelect = False
        ListCantieri.LargeImageList = ImageList1

        Me.BackColor = GetColorTheme(1)

        'Adegua form
        Dim BordoX As Int16 = Me.Width - Me.ClientRectangle.Width
        ' The border sizes let the form fit tightly around BtnClose with a 6-pixel margin, e.g.
        ' Width 816 with client width 800 gives BordoX 16, so Width = BtnClose right edge + 22.
        Dim BordoY As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + BordoX + 6
        Me.Height = BtnClose.Top + BtnClose.Height + BordoY + 6

        ' Import layout: shows both import buttons and the import options panel, and hides the
        ' export list and the raw-file creation button.
        If modo = 1 Then
            lbl_istruz.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato X-Pad ¤ o importa direttamente il file raw", striLingua, "TabMsg")
            BtnImp.Visible = True
            BtnImpFile.Visible = True
            Panel3.Visible = True
            Panel4.Visible = False
            BtnCreaFile.Visible = False
            LblOpImpExp.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Opzioni di importazione", striLingua, "TabMsg")
            ListOutView.Visible = False
        ElseIf modo = 2 Then
            ' Export layout: hides the import options and checkboxes, shows a two-column grid of
            ' points, and fills it with the points to stake out and the reference system.
            lbl_istruz.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato XPad ¤ In alternativa crea direttamente il file raw", striLingua, "TabMsg")
            BtnImp.Visible = False
            BtnImpFile.Visible = False
            Panel3.Visible = False
            Panel4.Visible = True
            BtnCreaFile.Visible = True
            LblOpImpExp.Text = Lingue.ModGlobalTranslate.TradGlob.Traduci("Lista dei punti da ricaricare", striLingua, "TabMsg")
            ListOutView.View = View.Details
            ListOutView.FullRowSelect = True
            ListOutView.GridLines = True
            ListOutView.MultiSelect = False
            ListOutView.Columns.Add(Lingue.ModGlobalTranslate.TradGlob.Traduci("Punto", striLingua, "TabMsg"), 110, HorizontalAlignment.Left)
            ListOutView.Columns.Add(Lingue.ModGlobalTranslate.TradGlob.Traduci("Descrizione", striLingua, "TabMsg"), 155, HorizontalAlignment.Left)
            OpElabLib.Visible = False
            OpElimDoppie.Visible = False
            OpEntCAD.Visible = False
            OpImpImg.Visible = False
            OpImpLL.Visible = False
            OpSistRif.Visible = False
            ListOutView.Visible = True
            CaricaCoordinateDaTracciare()
            CaricaSistemaRiferimento()
        End If

        ' Runs in both modes after the layout is set; SalvaOpzioni in Deactivate is its
        ' counterpart.
        CaricaOpzioni()

    End Sub

    ''' <summary>
    ''' Deactivate also fires when a dialog opens or the form is hidden, so options are saved on
    ''' each loss of focus, not only on exit.
    ''' </summary>
    Private Sub FrmXPad_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate

        SalvaOpzioni()

    End Sub

    ''' <summary>
    ''' Paints a 60-pixel header band in theme colour 2 and gives the instruction label the same
    ''' background so it blends into the band, then draws the 48x48 icon at (10,4) and a gray line
    ''' along the top edge.
    ''' </summary>
    Private Sub FrmXPad_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        Using penna As New SolidBrush(GetColorTheme(2))
            e.Graphics.FillRectangle(penna, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = penna.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using

        'Icona
        Using img As Bitmap = My.Resources.xpad_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        'Bordo
        Using peng As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(peng, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    ''' <summary>
    ''' Devices are listed on Shown rather than Load, so the window is already visible while the
    ''' device enumeration runs.
    ''' </summary>
    Private Sub FrmXPad_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Lista dei tablet connessi al pc
        ListaDevice()

    End Sub

    Private Sub BtnGetDevice_Click(sender As Object, e As EventArgs) Handles BtnGetDevice.Click

        ListaDevice()

    End Sub

    ''' <summary>
    ''' Hides instead of closing, so the caller can still read the properties of the form instance.
    ''' </summary>
    Private Sub BtnClose_Click_1(sender As Object, e As EventArgs) Handles BtnClose.Click

        ' Chiusura della maschera senza effettuare il caricamento
        FileTHR = ""
        Me.Hide()

    End Sub

    Private Sub BtnPasso1_Click(sender As Object, e As EventArgs) Handles BtnAvanti1.Click

        ' Lista delle memorie nel dispositivo selezionato
        ProceduraGuidata(2)

    End Sub

    Private Sub BtnAvanti2_Click(sender As Object, e As EventArgs) Handles BtnAvanti2.Click

        ' Lista dei lavori in formato X-Pad e nel relativo percorso.
        ProceduraGuidata(3)

    End Sub

    Private Sub BtnIndietro3_Click(sender As Object, e As EventArgs) Handles BtnIndietro3.Click

        ' Vainila al passo 2
        ProceduraGuidata(2)

    End Sub

    Private Sub BtnIndietro2_Click(sender As Object, e As EventArgs) Handles BtnIndietro2.Click

        ' Vainila al passo 1
        ProceduraGuidata(1)

    End Sub

    Private Sub BtnIndietro4_Click(sender As Object, e As EventArgs) Handles BtnIndietro4.Click

        ' Vainila al passo 2
        ProceduraGuidata(2)

    End Sub

    ''' <summary>
    ''' StringaIn starts empty and is passed to ImportaFile; only when ImportaFile returns True does
    ''' its value go to Importa_FileXPAD_Raw, and the form hides only when both succeed.
    ''' </summary>
    Private Sub BtnImp_Click(sender As Object, e As EventArgs) Handles BtnImp.Click

        Dim StringaIn As String = ""

        If ImportaFile(StringaIn) = True Then
            If Importa_FileXPAD_Raw(StringaIn) = True Then
                CreaFileTHR()
                ElabAuto = OpElabLib.Checked
                Me.Hide()
            End If
        End If

    End Sub

    ''' <summary>
    ''' When OpImpImg is checked, the images next to the chosen raw file are copied first; the raw
    ''' import then runs whatever the image step's outcome was.
    ''' </summary>
    Private Sub BtnImpFile_Click(sender As Object, e As EventArgs) Handles BtnImpFile.Click

        Dim BrowserFile As OpenFileDialog = New OpenFileDialog()

        BrowserFile.FileName = ""
        BrowserFile.Filter = "File X-Pad raw (*.raw)|*.raw"
        BrowserFile.FilterIndex = 0

        If BrowserFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpImpImg.Checked = True Then
                Try
                    Dim JobPath As String = BrowserFile.FileName
                    ' Example: "C:\Jobs\A.raw" becomes "C:\Jobs\A_Img". Only the file's own
                    ' extension is stripped.
                    JobPath = Path.Combine(Path.GetDirectoryName(JobPath), Path.GetFileNameWithoutExtension(JobPath))
                    ' Images are expected in a folder beside the raw file, named after it with
                    ' "_Img" appended.
                    JobPath += "_Img"
                    Dim di As New IO.DirectoryInfo(JobPath)
                    'Cerco tutti i file .jpg all'interno della cartella "Immagini"
                    Dim aryFi As IO.FileInfo() = di.GetFiles("*.jpg")
                    JobImgFolder = ""
                    ' With no .jpg files, no destination is asked for and JobImgFolder stays
                    ' empty.
                    If aryFi.Count > 0 Then
                        Dim fi As IO.FileInfo
                        'cerco la cartella  di destinazione
                        Using FolderDialog As New FolderBrowserDialog
                        FolderDialog.Description = Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
                        If FolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                            JobImgFolder = FolderDialog.SelectedPath
                            'carico le immagini
                            For Each fi In aryFi
                                ' The explicit extension test keeps only names that really end in
                                ' .jpg, in any letter case, since the search pattern alone is not
                                ' checked this strictly here.
                                If fi.Name.ToLower.EndsWith(".jpg") Then
                                    ' Existing files with the same name in the destination are
                                    ' overwritten.
                                    File.Copy(fi.FullName, JobImgFolder & "\" & fi.Name, True)
                                End If
                            Next
                        End If
                        End Using
                    End If
                Catch ex As DirectoryNotFoundException
                    ' rilievo senza immagini... non si fa il caricamento delle immagini
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Il file selezionato non contiene immagini.", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Catch ex As Exception
                    ' Any other failure clears JobImgFolder, so no partial destination is reported
                    ' to the caller.
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettao nell'importazione delle immagini ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    JobImgFolder = ""
                End Try
            End If
            ' Reached even after an image error, so a raw import can succeed with JobImgFolder
            ' empty.
            If Importa_FileXPAD_Raw(BrowserFile.FileName) = True Then
                CreaFileTHR()
                BrowserFile.Dispose()
                ElabAuto = OpElabLib.Checked
                Me.Hide()
            End If
        End If
        BrowserFile.Dispose()

    End Sub

    ''' <summary>
    ''' Sends the points to the tablet; the form is closed, not hidden, after the success message,
    ''' and nothing happens on failure.
    ''' </summary>
    Private Sub BtnRicarica_Click(sender As Object, e As EventArgs) Handles BtnRicarica.Click

        If EsportaFile() = True Then
            'messaggio di fine export
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Punti ricaricati con successo", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The raw file can be saved as .raw or .txt; the AppName setting, defaulting to "Drasanex", is
    ''' passed to Esporta_XPadRaw, and the form closes only when the export reports success.
    ''' </summary>
    Private Sub BtnCreaFile_Click(sender As Object, e As EventArgs) Handles BtnCreaFile.Click

        Using BrowserFileExp As SaveFileDialog = New SaveFileDialog()
            BrowserFileExp.FileName = ""
            BrowserFileExp.Filter = "Geomax XPad raw (*.raw)|*.raw|File di testo txt (*.txt)|*.txt"
            BrowserFileExp.FilterIndex = 0

            If BrowserFileExp.ShowDialog = Windows.Forms.DialogResult.OK Then
                'creo il file raw
                If Esporta_XPadRaw(BrowserFileExp.FileName, ConfigManager.GetSetting("AppName", "Drasanex")) = True Then
                    BrowserFileExp.Dispose()
                    Me.Close()
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Refills ListaTablet with the friendly name of each connected media device (image index 0);
    ''' later steps find the device again by that name. On error, BtnIndietro3 and BtnClose are
    ''' re-enabled so the user can still leave.
    ''' </summary>
    Private Sub ListaDevice()

        Try

            ' Legge i dispositivi USB collegati al computer
            Dim Dispositivi As IEnumerable(Of MediaDevice) = MediaDevice.GetDevices()

            ListaTablet.Items.Clear()

            For Each device As MediaDevice In Dispositivi
                'Lista delle periferiche
                ListaTablet.Items.Add(device.FriendlyName, 0)
            Next

        Catch ex As Exception
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try

    End Sub

    Private Sub ListaDischi()

        Try
            ' First throws when no device has the selected name, and SelectedItems(0) throws when
            ' no tablet is selected; both end in the Catch. If two devices share a name, the first
            ' one is used.
            Using device As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                ' If reading the drives throws, Disconnect is skipped, but the Using block still
                ' disposes the device.
                device.Connect()

                Dim Drives As MediaDriveInfo() = device.GetDrives()

                ListaMemorie.Items.Clear()

                For Each drive As MediaDriveInfo In Drives
                    ' Lista dei dischi nel tablet selezionato
                    ListaMemorie.Items.Add(drive.VolumeLabel, 1)
                Next

                device.Disconnect()
            End Using
        Catch ex As Exception
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento delle memorie ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub

    Private Sub ListaLavori()

        ' Lista dei lavori contenuti nel disco selezionato
        Try
            Cursor.Current = Cursors.WaitCursor
            Using Device As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                Device.Connect()

                ' The search path is "\" + the selected volume label + the XPadDirProj setting
                ' (default "\X-PAD"), and the search includes all subfolders.
                Dim ListaFiles As IEnumerable(Of MediaFileInfo) = Device.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("XPadDirProj", "\X-PAD")).EnumerateFiles("*.raw", SearchOption.AllDirectories)
                ListaRilievi.Items.Clear()

                ' The array is sized to the count of all enumerated files and trimmed afterwards;
                ' index i of ListLavoriXPad matches item i of ListaRilievi.
                ReDim ListLavoriXPad(ListaFiles.Count - 1)

                Dim i As Int16 = -1

                For Each File As MediaFileInfo In ListaFiles
                    ' Repeats the extension test on the name, so only names truly ending in .raw,
                    ' in any case, reach the list and the array.
                    If File.Name.ToLower.EndsWith(".raw") Then
                        ListaRilievi.Items.Add(File.Name, 2)
                        i += 1
                        ListLavoriXPad(i) = File
                    End If
                Next

                ' i is the last filled index, e.g. 5 files enumerated with 3 matching leaves i = 2
                ' and an array of length 3; with no matches i stays -1 and the array is empty.
                ReDim Preserve ListLavoriXPad(i)

                Device.Disconnect()
            End Using
            Cursor.Current = Cursors.Default
            ' Brings the form back to the front after the device access.
            BringToFront()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as ListaLavori, but for folders ending in .site, shown with the
    ''' "folder_xpad" image key of ImageList1; its Catch does not re-enable any buttons.
    ''' </summary>
    Private Sub ListaCantieri()

        ' Lista dei lavori contenuti nel disco selezionato
        Try
            Cursor.Current = Cursors.WaitCursor
            Using Device As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                Device.Connect()

                Dim ListaCant As IEnumerable(Of MediaDirectoryInfo) = Device.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("XPadDirProj", "\X-PAD")).EnumerateDirectories("*.site", SearchOption.AllDirectories)
                ListCantieri.Items.Clear()

                For Each cant As MediaDirectoryInfo In ListaCant
                    ' Lista dei cantieri
                    If cant.Name.ToLower.EndsWith(".site") Then
                        ListCantieri.Items.Add(cant.Name, "folder_xpad")
                    End If
                Next

                Device.Disconnect()
            End Using
            Cursor.Current = Cursors.Default
            BringToFront()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei cantieri ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

End Class
