' Drives a form that either imports a Cube-a survey job or reloads points onto a tablet, chosen by
' Modo before the form loads, and hands its results back to the caller through public properties.
' Tablets are reached through the MediaDevices library in steps that each need a selection in the
' previous list: ListaDevice fills ListaTablet, ListaDischi lists the chosen tablet's drives and
' ListaLavori finds .pd jobs on the chosen drive. A successful import, from the tablet or from a
' .pd file picked on disk, runs Importa_CubeAdatabase, VerificaDescrizCode and CreaFileTHR, sets
' ElabAuto and hides the form so the caller can read FileTHR, ElabAuto and JobImgFolder. Options
' are loaded on Load and saved each time the form is deactivated.
Imports Language.Lingue.ModGlobalTranslate
Imports MediaDevices
Partial Public Class FrmCube
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read once when the form is created, defaulting to "ITA", and passed as the language to every
    ''' TradGlob.Traduci call in this form.
    ''' </summary>
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    'Costruttore della classe
    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
        TraduciInterfaccia()

    End Sub

    ''' <summary>
    ''' Contiene il nome con percorso del file thr da importare
    ''' </summary>
    Public Property FileTHR() As String
        Get
            Return _FileTHR
        End Get
        Set(ByVal value As String)
            _FileTHR = value
        End Set
    End Property

    Public Property ThpTempDir() As String
        Get
            Return _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property

    ''' <summary>
    ''' True se si richiede da Thalete di far eseguire in automatico l'elaborazione dell'ultimo libretto inserito (dopo aver nascosto o reso invisibile il programma Elamag
    ''' </summary>
    Public Property ElabAuto() As Boolean
        Get
            Return _ElabAuto
        End Get
        Set(ByVal value As Boolean)
            _ElabAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Ritorna il folder dove sono state copiate le immagini in caso di import trimble tablet e impostazione di import delle immagini attivata
    ''' </summary>
    Public Property JobImgFolder() As String
        Get
            Return _JobImgFolder
        End Get
        Set(ByVal value As String)
            _JobImgFolder = value
        End Set
    End Property
    ''' <summary>
    ''' Imposta Modo 1 per import di rilievo da creare nuovi punti
    ''' Modo 2 per aggiungere punti alla lista per ricaricamento su Cube
    ''' </summary>
    ''' <value>The modo.</value>
    Public Property Modo() As Short
        Get
            Return _Modo
        End Get
        Set(ByVal value As Short)
            _Modo = value
        End Set
    End Property


    ''' <summary>
    ''' File di ricarica CUBE solo cartesiano
    ''' </summary>
    ''' <value>The file coord.</value>
    Public Property FileCoord() As String
        Get
            Return _FileCoord
        End Get
        Set(ByVal value As String)
            _FileCoord = value
        End Set
    End Property


    ''' <summary>
    ''' File di ricarica CUBE KML
    ''' </summary>
    ''' <value>The file KML.</value>
    Public Property FileKML() As String
        Get
            Return _FileKML
        End Get
        Set(ByVal value As String)
            _FileKML = value
        End Set
    End Property

    Private Sub FrmCube_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Forzo la vista icone grandi
        ListaTablet.View = View.LargeIcon
        ' Single selection keeps SelectedItems(0) the one tablet, drive or job that ListaDischi
        ' and ListaLavori act on.
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1
        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1
        ListaRilievi.View = View.LargeIcon
        ListaRilievi.MultiSelect = False
        ListaRilievi.LargeImageList = ImageList1

        Me.BackColor = GetColorTheme(ThemeColor.Generic)
        ' Border sizes are the difference between the outer size and the client area, so the form
        ' can be sized to end 6 pixels past BtnClose; for example BtnClose.Left 500, Width 100 and
        ' a 16 pixel border give Me.Width = 622.
        Dim WBordo As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim HBordo As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + WBordo + 6
        Me.Height = BtnClose.Top + BtnClose.Height + HBordo + 6
        Panel1.BringToFront()

        'Carico le opzioni memorizzate
        CaricaOpzioni()

        ' Any Modo other than 1 or 2 leaves the controls as the designer set them and loads no
        ' coordinates.
        If Modo = 1 Then
            lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona la periferica (tablet) dove è installato Cube-a ¤ o importa direttamente il file")
            BtnImp.Visible = True
            BtnImpFile.Visible = True
            BtnExpKML.Visible = False
            Panel3.Visible = True
            Panel4.Visible = False
            LblOpImpExp.Text = TradGlob.TraduciDaMemoria("Opzioni di importazione")
            ListOutView.Visible = False
        ElseIf Modo = 2 Then
            lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona la periferica (tablet) dove è installato Cube-a")
            BtnImp.Visible = False
            BtnImpFile.Visible = False
            BtnExpKML.Visible = True
            Panel3.Visible = False
            Panel4.Visible = True
            LblOpImpExp.Text = TradGlob.TraduciDaMemoria("Lista dei punti da ricaricare")
            With ListOutView
                .View = View.Details
                .FullRowSelect = True
                .GridLines = True
                .MultiSelect = False
                .Columns.Add("Punto", 110, HorizontalAlignment.Left)
                .Columns.Add("Descrizione", 155, HorizontalAlignment.Left)
            End With

            ' Import options have no effect on a reload, so they are hidden in mode 2.
            OpElabLib.Visible = False
            OpElimDoppie.Visible = False
            OpEntCAD.Visible = False
            OpImpImg.Visible = False
            OpPuntiCube.Visible = False
            OpSistRif.Visible = False
            ListOutView.Visible = True

            ' Called after the two columns are added, so the list can be filled into them.
            CaricaCoordinateDaTracciare()

        End If
    End Sub
    Private Sub FrmCube_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' Deactivate fires whenever the form loses activation, so the current option choices are
        ' saved even when the form is only hidden and not closed.
        SalvaOpzioni()
    End Sub

    Private Sub FrmCube_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Paints a 60 pixel header band across the client width; the instruction label takes the
        ' band's color so it blends into it.
        Using tBrush As New SolidBrush(GetColorTheme(ThemeColor.PrimoSfumato))
            e.Graphics.FillRectangle(tBrush, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = tBrush.Color
            lbl_istruz.ForeColor = GetColorTheme(ThemeColor.TestoTitolo)
        End Using
        ' The 48x48 icon is drawn at (10,4), inside the band, and the bitmap is disposed after
        ' each paint.
        Using img As Bitmap = My.Resources.cube_a_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using
        Using tPen As New Pen(Drawing.Color.DarkGray, 1)
            e.Graphics.DrawLine(tPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Devices are listed once the form is on screen and again whenever BtnGetDevice is clicked.
    ''' </summary>
    Private Sub FrmCube_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        ListaDevice()

    End Sub

    Private Sub BtnGetDevice_Click(sender As System.Object, e As System.EventArgs) Handles BtnGetDevice.Click
        ListaDevice()
    End Sub

    Private Sub BtnClose_Click_1(sender As System.Object, e As System.EventArgs) Handles BtnClose.Click
        ' An empty FileTHR tells the caller, after the form hides, that no import took place.
        FileTHR = ""
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Wizard navigation: BtnAvanti1 goes to step 2, BtnAvanti2 to step 3, BtnIndietro3 and
    ''' BtnPasso2Ric back to step 2, BtnIndietro2 back to step 1.
    ''' </summary>
    Private Sub BtnPasso1_Click(sender As System.Object, e As System.EventArgs) Handles BtnAvanti1.Click
        ProceduraGuidata(2)
    End Sub


    Private Sub BtnAvanti2_Click(sender As System.Object, e As System.EventArgs) Handles BtnAvanti2.Click
        ProceduraGuidata(3)
    End Sub

    Private Sub BtnIndietro3_Click(sender As System.Object, e As System.EventArgs) Handles BtnIndietro3.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnIndRic_Click(sender As System.Object, e As System.EventArgs) Handles BtnPasso2Ric.Click
        ProceduraGuidata(2)

    End Sub

    Private Sub BtnIndietro2_Click(sender As System.Object, e As System.EventArgs) Handles BtnIndietro2.Click
        ProceduraGuidata(1)
    End Sub
    Private Sub BtnImp_Click(sender As System.Object, e As System.EventArgs) Handles BtnImp.Click
        Dim tSourceFolder As String = ""
        Dim tSourceFile As String = ""
        ' Importa_CubeAdatabase runs only when ImportaFile returns True, and receives the folder
        ' and file variables that were passed to ImportaFile.
        If ImportaFile(tSourceFolder, tSourceFile) Then
            If Importa_CubeAdatabase(tSourceFolder, tSourceFile) Then
                'Se gientro significa che ho importato e devo verificare il descrittore
                VerificaDescrizCode()

                CreaFileTHR()

                ' ElabAuto is set only after a successful import and before the form hides, since
                ' hiding is the point where the caller reads it.
                ElabAuto = OpElabLib.Checked 'Se ho selezionato elabora libretto nelle opzioni di import, devo informare thalete che dovra eseguire l'elaborazione del libretto di campagna inserito una volta nascosto o invisibile elamag
                Me.Hide()
            End If
        End If
    End Sub

    Private Sub BtnImpFile_Click(sender As System.Object, e As System.EventArgs) Handles BtnImpFile.Click
        Dim OpenFileDialog As New OpenFileDialog()
        OpenFileDialog.FileName = ""
        OpenFileDialog.Filter = "File Cube A (*.pd)|*.pd" ' Cube A files (*.pd)|*.pd
        OpenFileDialog.FilterIndex = 0
        'Visualizzo la finestra di dialogo Apri
        If (OpenFileDialog.ShowDialog() = DialogResult.OK) Then
            ' Keeps the name after the last backslash and strips the extension;
            ' "C:\Job\Data\Rilievo1.pd" gives "Rilievo1".
            Dim tSourceFile As String = OpenFileDialog.FileName.Substring(OpenFileDialog.FileName.LastIndexOf("\") + 1)
            tSourceFile = tSourceFile.Replace(".pd", "").Replace(".PD", "")

            If OpImpImg.Checked Then
                'Verifico se sono presenti delle immagini da importare
                Dim tPhotoFolder As String
                Try
                    ' Expects the photos in a Photos folder beside the Data folder;
                    ' "C:\Job\Data\Rilievo1.pd" becomes "C:\Job.pd", then "C:\Job", then
                    ' "C:\Job\Photos".
                    tPhotoFolder = OpenFileDialog.FileName.Replace("\Data\" & tSourceFile, "").Replace(".pd", "").Replace(".PD", "") & "\Photos"
                    If IO.Directory.Exists(tPhotoFolder) Then
                        'Directory presente, chiedo in quale cartella inserirle
                        Using tFld As New FolderBrowserDialog
                        tFld.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
                        If tFld.ShowDialog() = DialogResult.OK Then
                            ' JobImgFolder is set as soon as a folder is chosen, so it is returned
                            ' even if no picture is copied.
                            JobImgFolder = tFld.SelectedPath
                            Dim tFolder As New IO.DirectoryInfo(tPhotoFolder)

                            ' The pattern matches any name with ".jpg" followed by anything, such
                            ' as "P1.jpg".
                            Dim tList As IO.FileInfo() = tFolder.GetFiles("*.jpg*")
                            Dim tFile As IO.FileInfo
                            Dim tRgxPattern As String = "\[.*?\]"
                            Dim tString As String = ""

                            For Each tFile In tList
                                ' Names are cleaned in a fixed order: bracketed parts, then one
                                ' leading "_", then a leading "o__"; "_o__P10[2].jpg" becomes
                                ' "_o__P10.jpg", then "o__P10.jpg", then "P10.jpg".
                                tString = System.Text.RegularExpressions.Regex.Replace(tFile.Name, tRgxPattern, "") 'Elimino l'elemeto fra parentesi quadre, compresa la parentesi
                                If tString.StartsWith("_") Then tString = tString.Substring(1)
                                If tString.StartsWith("o__") Then tString = tString.Substring(3)

                                ' On a name clash the existing picture is replaced only when the
                                ' source is larger; an equal or smaller source leaves it
                                ' untouched.
                                If IO.File.Exists(JobImgFolder & "\" & tString) Then
                                    'File presente controllo che sia più piccolo
                                    Dim fi As New System.IO.FileInfo(JobImgFolder & "\" & tString)
                                    Dim fiold As New System.IO.FileInfo(tFile.FullName)
                                    If fiold.Length > fi.Length Then
                                        IO.File.Delete(JobImgFolder & "\" & tString)
                                        IO.File.Copy(tFile.FullName, JobImgFolder & "\" & tString)
                                    End If
                                Else
                                    IO.File.Copy(tFile.FullName, JobImgFolder & "\" & tString)
                                End If
                            Next
                        End If
                        End Using
                    End If
                Catch ex As Exception
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettao nell'importazione delle immagini ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Any error while copying pictures clears JobImgFolder, but the job import
                    ' below still runs.
                    JobImgFolder = ""
                End Try
            End If

            ' Here the full path of the .pd file goes in as the first argument, where BtnImp_Click
            ' passes the folder from ImportaFile.
            If Importa_CubeAdatabase(OpenFileDialog.FileName, tSourceFile) Then
                'Se gientro significa che ho importato e devo verificare il descrittore
                VerificaDescrizCode()
                CreaFileTHR()

                OpenFileDialog.Dispose()
                ElabAuto = OpElabLib.Checked 'Se ho selezionato elabora libretto nelle opzioni di import, devo informare thalete che dovra eseguire l'elaborazione del libretto di campagna inserito una volta nascosto o invisibile elamag
                Me.Hide()
            End If
        End If
        OpenFileDialog.Dispose()
    End Sub

    Private Sub BtnRicarica_Click(sender As System.Object, e As System.EventArgs) Handles BtnRicarica.Click
        Dim tbExport3D As Boolean
        ' tbExport3D starts False and is passed to both calls; its value after them decides
        ' whether the KML and geocentric file names are listed.
        If CreaFilePerCube(tbExport3D) Then
            If RicaricaSuCube(tbExport3D) Then
                ' The folder shown comes from the CubeInput setting, with "\ObsatoCube\Input" as
                ' default.
                Dim sMess As String = TradGlob.Traduci("Nella cartella ", striLingua, "TabMsg") & ConfigLib.ConfigManager.GetSetting("CubeInput", "\ObsatoCube\Input") & TradGlob.Traduci(" del tablet sono stati creati i seguenti file:", striLingua, "TabMsg") & vbCrLf & vbCrLf
                ' File names are built from TxtNomeFileRic.Text; "Lotto" is listed as
                ' "Lotto_cartesiane.txt" and, with 3D export, "Lotto.kml" and
                ' "Lotto_geocentriche.txt".
                sMess &= TxtNomeFileRic.Text & "_cartesiane.txt" & vbCrLf
                sMess &= TradGlob.Traduci("( formato: nome, est, nord, quota, codice )", striLingua, "TabMsg") & vbCrLf & vbCrLf
                If tbExport3D Then
                    sMess &= TxtNomeFileRic.Text & ".kml" & vbCrLf
                    sMess &= "( Google KML format)" & vbCrLf
                    sMess &= TxtNomeFileRic.Text & "_geocentriche.txt" & vbCrLf
                    sMess &= TradGlob.Traduci("( formato: nome, ecefx, ecefy, ecefz, codice )", striLingua, "TabMsg") & vbCrLf & vbCrLf
                End If
                sMess &= TradGlob.Traduci("Utilizzare la funzione di importazione di Cube a per caricare le coordinate.", striLingua, "TabMsg")

                ' The message is shown only when both CreaFilePerCube and RicaricaSuCube return
                ' True; otherwise LblInfoRic keeps its previous text.
                LblInfoRic.Text = sMess
            End If
        End If
    End Sub
    Private Sub ListaDevice()
        Try
            Dim devices As IEnumerable(Of MediaDevice) = MediaDevice.GetDevices()
            ' Cleared only after GetDevices returns, so a failure leaves the previous device list
            ' in place; each device uses image index 0 of ImageList1.
            ListaTablet.Items.Clear()
            For Each device As MediaDevice In devices
                ListaTablet.Items.Add(device.FriendlyName, 0)
            Next
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' After any failure BtnIndietro3 and BtnClose are enabled, so the user can still go
            ' back or close.
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub
    Private Sub ListaDischi()
        Try
            ' The tablet is found again by the FriendlyName of the selected item; with no
            ' selection, SelectedItems(0) throws into the Catch below, and when two devices share
            ' a name First takes the first one.
            Using tablet As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                tablet.Connect()
                Dim theDrives As MediaDriveInfo() = tablet.GetDrives()
                ListaMemorie.Items.Clear()
                For Each tDrive As MediaDriveInfo In theDrives
                    ' Drives are listed by volume label with image index 1; ListaLavori later
                    ' builds its search path from this label.
                    ListaMemorie.Items.Add(tDrive.VolumeLabel, 1)
                Next

                ' If an error occurs before this line, Disconnect is skipped, but the Using block
                ' still disposes the device.
                tablet.Disconnect()
            End Using

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento delle memorie ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub

    Private Sub ListaLavori()
        Try
            Cursor.Current = Cursors.WaitCursor
            Using tablet As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                tablet.Connect()
                ' Builds the path from the drive's volume label plus the CubeDirProj setting. For
                ' example, label "Memoria interna" gives "\Memoria interna\ObsatoCube\Project".
                ' Subfolders are searched too.
                Dim TDir As IEnumerable(Of MediaFileInfo) = tablet.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & ConfigLib.ConfigManager.GetSetting("CubeDirProj", "\ObsatoCube\Project")).EnumerateFiles("*.pd", IO.SearchOption.AllDirectories)
                ListaRilievi.Items.Clear()
                ' The array is sized to all .pd files found and trimmed after filtering, so
                ' ListLavoriCube(i) matches item i of ListaRilievi; for 5 files with one backup, N
                ' ends at 3 and four entries remain, and with no match N stays -1 and the array
                ' ends empty.
                ReDim ListLavoriCube(TDir.Count - 1)
                Dim N As Short = -1
                For Each theFile As MediaFileInfo In TDir
                    ' The name test ignores case, and any file whose path contains "bak_pre_" in
                    ' any case is left out of both the list and the array.
                    If theFile.Name.ToLower.EndsWith(".pd") And Not theFile.FullName.ToLower.Contains("bak_pre_") Then
                        ListaRilievi.Items.Add(theFile.Name, 2)
                        N += 1
                        ListLavoriCube(N) = theFile
                    End If
                Next
                ReDim Preserve ListLavoriCube(N)
                tablet.Disconnect()
            End Using
            ' The wait cursor is reset here and in the Catch, so an error does not leave it
            ' showing.
            Cursor.Current = Cursors.Default
            ' Brought to the front after the device access so the form stays in front with the job
            ' list.
            Me.BringToFront()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub
End Class
