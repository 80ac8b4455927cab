' Imports one survey job from a SQLite project database, taken either from a connected portable
' media device through a three-panel wizard (device, storage volume, job) or from a local file,
' and turns it into a section-tagged text file at the path in FileTHR. The import runs in a fixed
' order: download into ThpTempDir, read the point, property and media tables into a working point
' array, build GPS stations with baselines, then optional duplicate removal, attaching loose
' lat/long points to a base, tagging one description, text cleanup and finally writing the file.
' The form-level record Libretto is shared by every helper and is reset at the start of each
' database read, so helpers change it in place and rely on that order. The Libretto arrays and the
' working point array are used from index 1, with slot 0 left empty, so an upper bound of 0 means
' a section has no entries. After a successful import the form only hides, leaving FileTHR,
' ElabAuto and JobImgFolder for the caller to read.
Imports System.IO
Imports System.Data.SQLite
Imports System.Math
Imports System.ComponentModel
Imports MediaDevices
Imports ConfigLib
Imports Language.Lingue

''' <summary>
''' Besides the designer controls, the form holds the fields below, which carry state between the
''' wizard steps and the import helpers.
''' </summary>
Public Class FrmHiSurvey
    ''' <summary>
    ''' Whole survey record written by CreaFileTHR: one array per kind of measurement plus the
    ''' reference-frame parameters. The database import here fills only the GPS, lat/long and XYZ
    ''' sections together with Titolo, Annotazioni and DataOra; the other sections stay at their
    ''' single empty slot and the numeric parameters keep their zero defaults, which are still
    ''' written to the output.
    ''' </summary>
    Private Structure LibrettoMisureTot
        Dim Titolo As String
        Dim Annotazioni As String
        Dim LibGPS() As LibrettoGPS
        Dim LibStaz() As LibrettoTPS
        Dim LibAllin() As LibrettoAllin
        Dim LibLatLong() As LibrettoLatLong
        Dim LibXYZ() As LibrettoXYZ
        Dim LibLivell() As LibrettoLivell
        Dim Inquadramenti() As LibrettoInquadramenti
        Dim DataOra As String
        Dim TipoTrasfGPS As Short
        Dim Param1 As Double
        Dim Param2 As Double
        Dim Param3 As Double
        Dim Param4 As Double
        Dim Param5 As Double
        Dim Param6 As Double
        Dim Param7 As Double
        Dim FusoUTM As Short
        Dim RifGPS As Short
        Dim TipoAltiGPS As Short
        Dim OndulMedia As Single
        Dim FattScala As Double
        Dim Traslazione As Co3D
        Dim Rotazione As Double
        Dim FalsaOrigine As Co2D
    End Structure
    Private Structure Formati
        Dim NomeFormato As String
        Dim FileEsempio As String
        Dim Filter As String
        Dim id As Short
        Dim DirHelp As String
        Dim OpAgg1 As String
        Dim OpAgg2 As String
        Dim OpAgg3 As String
        Dim OpAgg4 As String
        Dim OpAgg5 As String
        Dim OpAgg6 As String
        Dim OpAgg7 As String
        Dim OpEsp As Short
        Dim Tipo As Short
    End Structure
    ''' <summary>
    ''' Total-station setup in parallel arrays indexed by observed point; CreaFileTHR writes one
    ''' pipe-separated line per named point under a station tag.
    ''' </summary>
    Private Structure LibrettoTPS
        Dim NomeStaz As String
        Dim HStaz As Single
        Dim DescrStaz As String
        Dim NomePtoRil() As String
        Dim AzimPtoRil() As Single
        Dim ZenPtoRil() As Single
        Dim DistPtoRil() As Single
        Dim HPrPtoRil() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    ''' <summary>
    ''' GPS base station and its points. The per-point arrays are parallel and are always resized
    ''' together, because the writer reads all of them with the same index; BaselinePtoRil holds
    ''' each point's triple minus the station's Geocentriche.
    ''' </summary>
    Private Structure LibrettoGPS
        Dim NomeStaz As String
        Dim HBase As Single
        Dim DescrStaz As String
        Dim Geocentriche As Co3D
        Dim DataInizio As String
        Dim OraInizio As String
        Dim DataFine As String
        Dim OraFine As String
        Dim Base_RTK As Boolean
        Dim Mono_Doppia As Boolean
        Dim NomePtoRil() As String
        Dim BaselinePtoRil() As Co3D
        Dim HAntenna() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
        Dim Matrice() As String
        Dim Pdop() As Single
        Dim Gdop() As Single
        Dim Hprec() As Single
        Dim Vprec() As Single
        Dim NSat() As Short
        Dim Qual() As Short
        Dim DataRil() As String
        Dim OraRil() As String
    End Structure
    ''' <summary>
    ''' Alignment between two named points with offsets of its points; written with the Strumentale
    ''' flag turned into a prefix on the description line.
    ''' </summary>
    Private Structure LibrettoAllin
        Dim PtoStart As String
        Dim PtoEnd As String
        Dim AngCorr As Single
        Dim DescrAllin As String
        Dim Strumentale As Boolean
        Dim NomePtoRil() As String
        Dim Distanza() As Single
        Dim Squadro() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure
    ''' <summary>
    ''' Point with local coordinates, filled from the local coordinate columns of the survey table
    ''' when the local-points check box is on.
    ''' </summary>
    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure
    ''' <summary>
    ''' Point kept in geographic form because no station owns it. HEllPtoRil already includes the
    ''' antenna height added while reading, which is why AggiungiBaseDaLatLong subtracts HAnt when
    ''' it turns such a point into a base.
    ''' </summary>
    Private Structure LibrettoLatLong
        Dim NomePtoRil As String
        Dim LatPtoRil As Double
        Dim LongPtoRil As Double
        Dim HEllPtoRil As Single
        Dim HAnt As Single
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
        Dim PDop As Single
        Dim GDop As Single
        Dim HPrec As Single
        Dim VPrec As Single
        Dim Matrice As String
        Dim NSat As Short
        Dim Qual As Short
        Dim DataRil As String
        Dim OraRil As String
    End Structure
    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure
    ''' <summary>
    ''' Working row for one non-deleted point of the survey table before it is redistributed into
    ''' Libretto. PtoId1 is the table row id used to join the property and media tables, while
    ''' Reference and PosBase hold the base that was current when the row was read.
    ''' </summary>
    Private Structure PuntoGPS
        Dim Nome As String
        Dim Lat As Double
        Dim Lon As Double
        Dim H_Ell As Single
        Dim PosLoc As Co3D
        Dim Descr As String
        Dim Code As String
        Dim H_Ant As Single
        Dim MatrixVarCov() As Single
        Dim Reference As String
        Dim PosBase As Co3D
        Dim V_Prec As Single
        Dim H_Prec As Single
        Dim Pdop As Single
        Dim Gdop As Single
        Dim NSat As Short
        Dim Qual As Short
        Dim DateTime As String
        Dim TipoPunto As Short
        Dim PtoId1 As String
        Dim PtoId2 As String
        Dim DataRil As String
        Dim OraRil As String
        Dim Risorsa As String
    End Structure
    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure
    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure
    ''' <summary>
    ''' Drawing entity whose vertex names sit in ListPoint from index 1, with Numv as their count;
    ''' MemorizzaFileCAD sets Tipo to 0 to drop an entity from its output.
    ''' </summary>
    Private Structure EntitaCAD
        Dim Tipo As Short
        Dim idEnt As String
        Dim Numv As Short
        Dim ListPoint() As String
        Dim Flag As Short
        Dim Stri As String
        Dim Layer As String
        Dim Colore As Short
        Dim TipoLinea As Short
        Dim Dato1 As Single
        Dim Dato2 As Single
    End Structure
    ''' <summary>
    ''' Shared survey record: the database import fills it, the helpers after it adjust it in place
    ''' and CreaFileTHR serialises it.
    ''' </summary>
    Private Libretto As LibrettoMisureTot
    ''' <summary>
    ''' Drawing entities; the import resets this to a single empty slot and MemorizzaFileCAD cleans
    ''' and writes it.
    ''' </summary>
    Private EntCAD() As EntitaCAD
    ''' <summary>
    ''' Fields from the most recent estrai call, padded with empty strings up to the count it was
    ''' asked for.
    ''' </summary>
    Private StrEstr() As String
    ''' <summary>
    ''' Job database files found on the selected volume, in the order their names were added to
    ''' ListaRilievi; ImportaFile finds the selected one by name and downloads it by full path.
    ''' </summary>
    Private ListaLavoriHS() As MediaFileInfo
    ''' <summary>
    ''' Language code read once when the form is constructed, with ITA as the default, and passed to
    ''' every translated message box.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")
    ''' <summary>
    ''' Translation runs right after InitializeComponent so the designer texts already exist when
    ''' they are replaced.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        TraduciInterfaccia()
    End Sub
    Private _FileTHR As String
    ''' <summary>
    ''' Output path for the intermediate file. CreaFileTHR writes to it, so it has to be set before
    ''' an import, and closing the form clears it so no path from an earlier import remains.
    ''' </summary>
    Public Property FileTHR() As String
        Get
            Return _FileTHR
        End Get
        Set(ByVal value As String)
            _FileTHR = value
        End Set
    End Property
    Private _ThpTempDir As String
    ''' <summary>
    ''' Working folder: the downloaded database, its journal, -shm and -wal companions and the
    ''' picture list respti.tdl are written here under fixed names, so each import overwrites what
    ''' the previous one left.
    ''' </summary>
    Public Property ThpTempDir() As String
        Get
            Return _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property
    Private _ElabAuto As Boolean
    ''' <summary>
    ''' Copied from the automatic-processing check box only after an import succeeds, so it reflects
    ''' the choice made for that import.
    ''' </summary>
    Public Property ElabAuto() As Boolean
        Get
            Return _ElabAuto
        End Get
        Set(ByVal value As Boolean)
            _ElabAuto = value
        End Set
    End Property
    Private _JobImgFolder As String
    ''' <summary>
    ''' Folder chosen for downloaded pictures. An empty value means no pictures were saved, which
    ''' disables the media-table read, picture paths on points and the resource list.
    ''' </summary>
    Public Property JobImgFolder() As String
        Get
            Return _JobImgFolder
        End Get
        Set(ByVal value As String)
            _JobImgFolder = value
        End Set
    End Property
    '*** Gestione form
    Private Sub FrmLandStar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Disegno icona dispositivi
        ListaTablet.View = View.LargeIcon
        ' The three lists allow one selection each because later steps read SelectedItems(0) to
        ' find the device, volume and job.
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1
        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1
        ListaRilievi.View = View.LargeIcon
        ListaRilievi.MultiSelect = False
        ListaRilievi.LargeImageList = ImageList1

        'Disegno della form - colore sfondo
        BackColor = GetColorTheme(1)

        'Imposto il form alla dimensione minima
        Dim LrgBordo As Short = Me.Width - Me.ClientRectangle.Width
        ' Border sizes are the difference between outer and client size; adding them to the close
        ' button's right and bottom edges plus a 6-pixel margin shrinks the window to just enclose
        ' that button. E.g. a width of 816 over a client of 800 gives a border of 16, and a button
        ' ending at 500 gives a width of 522.
        Dim HltBordo As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + LrgBordo + 6
        Me.Height = BtnClose.Top + BtnClose.Height + HltBordo + 6
        ' Saved options are loaded after the layout so the check boxes show the stored choices
        ' before the user sees the form.
        CaricaOpzioni()
    End Sub
    ''' <summary>
    ''' Options are written to settings every time the form loses activation, not only when it is
    ''' closed.
    ''' </summary>
    Private Sub FrmLandStar_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        SalvaOpzioni()
    End Sub
    ''' <summary>
    ''' Fills a 60-pixel header band in theme color 2, draws the 48-pixel icon in it and a one-pixel
    ''' top line; the instruction label is recolored on each paint so its background matches the
    ''' band.
    ''' </summary>
    Private Sub FrmLandStar_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Using DisegnoFondoTestata As New SolidBrush(GetColorTheme(2))
            e.Graphics.FillRectangle(DisegnoFondoTestata, 0, 0, Me.ClientRectangle.Width, 60)

            'Colore etichette istruzioni
            lbl_istruz.BackColor = DisegnoFondoTestata.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using
        'Disegno icona
        Using img As Bitmap = My.Resources.landstar_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        'Disegno il bordo
        Using PennaBordo As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(PennaBordo, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub
    ''' <summary>
    ''' The device list is filled once the form is visible, so an enumeration error appears over a
    ''' window that is already on screen.
    ''' </summary>
    Private Sub FrmHiSurvey_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ListaDevice()
    End Sub
    '*** Gestione bottoni
    Private Sub BtnGetDevice_Click(sender As Object, e As EventArgs) Handles BtnGetDevice.Click
        ' Lets the user re-enumerate devices, for example after plugging a tablet in while the
        ' form is open.
        ListaDevice()
    End Sub
    Private Sub BtnClose_Click_1(sender As Object, e As EventArgs) Handles BtnClose.Click
        ' Clears the output path before hiding so no path from an earlier import is left behind.
        FileTHR = ""
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Wizard navigation buttons only name the target step; the selection checks and list refreshes
    ''' live in ProceduraGuidata.
    ''' </summary>
    Private Sub BtnPasso1_Click(sender As Object, e As EventArgs) Handles BtnAvanti1.Click
        ProceduraGuidata(2)
    End Sub
    Private Sub BtnAvanti2_Click(sender As Object, e As EventArgs) Handles BtnAvanti2.Click
        ProceduraGuidata(3)
    End Sub
    Private Sub BtnIndietro3_Click(sender As Object, e As EventArgs) Handles BtnIndietro3.Click
        ProceduraGuidata(2)
    End Sub
    Private Sub BtnIndietro2_Click(sender As Object, e As EventArgs) Handles BtnIndietro2.Click
        ProceduraGuidata(1)
    End Sub
    ''' <summary>
    ''' Device import: download into the temp folder, read the database, clean the texts, write the
    ''' output, then hide. Each failing step returns before CreaFileTHR, so the output file is
    ''' produced only when the database was read successfully.
    ''' </summary>
    Private Sub BtnImp_Click(sender As Object, e As EventArgs) Handles BtnImp.Click
        'Importo il database
        Dim FileDati As String = ""
        Dim NomeLib As String = ""
        If ImportaFile(FileDati, NomeLib) = False Then Exit Sub

        ' FileDati is the path of the local copy and NomeLib the job name without extension, both
        ' set by ImportaFile through ByRef.
        If Importa_HiSurveyDatabase(FileDati, NomeLib) = False Then Exit Sub

        'Passo i dati alla libreria: verifico e correggo eventuali incongruenze
        VerificaDescrizCode()

        'Salvo i dati nel file di appoggio
        CreaFileTHR()
        ' Set only after the output file exists, so the caller sees the choice tied to this
        ' import.
        ElabAuto = OpElabLib.Checked
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Local-file import: the same read, cleanup and write steps as the device path, without
    ''' download and without pictures.
    ''' </summary>
    Private Sub BtnImpFile_Click(sender As Object, e As EventArgs) Handles BtnImpFile.Click

        ' Pictures sit in a folder beside the database on the device, so they cannot be fetched
        ' for a local file; after the warning the import continues, and clearing JobImgFolder
        ' below turns the picture handling off.
        If OpImpImg.Checked = True Then
            MessageBox.Show(TradGlob.Traduci("Le immagini possono essere importate solo tramite collegamento diretto con tablet.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Dim DialogFile As New OpenFileDialog
        DialogFile.FileName = ""
        ' Only .tdb files are offered here, while the device path lists .db files; both are opened
        ' the same way as SQLite databases.
        DialogFile.Filter = "File HiTarghet HiSurvey (*.tdb)|*.tdb"
        DialogFile.FilterIndex = 0

        If DialogFile.ShowDialog = DialogResult.OK Then
            ' The file name without extension becomes the survey title written after the #titolo#
            ' tag.
            Dim NomeLib As String = Path.GetFileNameWithoutExtension(DialogFile.FileName)
            JobImgFolder = ""
            ' A failed read returns before anything is written or the form is hidden.
            If Importa_HiSurveyDatabase(DialogFile.FileName, NomeLib) = False Then Exit Sub

            VerificaDescrizCode()

            'Salvo i dati nel file di appoggio
            CreaFileTHR()
            DialogFile.Dispose()
            ElabAuto = OpElabLib.Checked
            Me.Hide()
        End If
        DialogFile.Dispose()
    End Sub
    '**************************** Lista dispositivi
    Private Sub ListaDevice()
        ' Lists connected portable media devices by friendly name; later steps open the device
        ' again by matching this name and take the first device that has it.
        Try
            Dim devices = MediaDevice.GetDevices
            ListaTablet.Items.Clear()
            For Each Dispositivo In devices
                ListaTablet.Items.Add(Dispositivo.FriendlyName, 0)
            Next
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' On failure the back and close buttons are enabled so the user can still leave the
            ' wizard.
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub
    Private Sub ListaDischi()
        Try
            ' The device is opened again by name for each step instead of being kept connected;
            ' Using disposes it whether or not listing succeeds.
            Using Device As MediaDevice = (MediaDevice.GetDevices).First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                Device.Connect()
                Dim Dischi = Device.GetDrives

                ListaMemorie.Items.Clear()
                For Each Disko In Dischi
                    ' Each volume label becomes an item text, later used as the first folder of
                    ' the path searched for jobs.
                    ListaMemorie.Items.Add(Disko.VolumeLabel, 1)
                Next
                Device.Disconnect()
            End Using
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento delle memorie ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub
    Private Sub ListaLavori()
        Dim ListaFile As IEnumerable(Of MediaDevices.MediaFileInfo)
        Dim PuntCf As Short

        Try
            ' The wait cursor is reset both after the listing and in the error path, since a
            ' recursive search of the volume can take a while.
            Cursor.Current = Cursors.WaitCursor
            Using Device As MediaDevice = (MediaDevice.GetDevices).First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                Device.Connect()
                ' Searches the selected volume below the folder given by the project-folder
                ' setting, or its default path, for .db files in every subfolder. E.g. a volume
                ' labelled Internal gives a search root of a backslash, Internal, then that folder
                ' path.
                ListaFile = Device.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("HiSurveyDirProj", "\ZHD\Projet\Road")).EnumerateFiles("*.db", SearchOption.AllDirectories)
                ListaRilievi.Items.Clear()
                ' The array is first sized to the full match count and trimmed to the kept entries
                ' after the loop; when nothing is kept PuntCf stays -1 and the trim leaves an
                ' empty array.
                ReDim ListaLavoriHS(ListaFile.Count - 1)
                PuntCf = -1

                For Each FileLavoro As MediaFileInfo In ListaFile
                    ' The extra name test drops the helper databases attribute.db and option.db,
                    ' which are not jobs; names are compared in lower case, so Option.DB is
                    ' dropped as well.
                    If FileLavoro.Name.ToLower.EndsWith(".db") And
                        FileLavoro.Name.ToLower <> "attribute.db" And
                        FileLavoro.Name.ToLower <> "option.db" Then
                        ListaRilievi.Items.Add(FileLavoro.Name, "rilievo_landstar")
                        PuntCf += 1
                        ' The file entry is kept in step with the list item so ImportaFile can
                        ' download it by its full device path.
                        ListaLavoriHS(PuntCf) = FileLavoro
                    End If
                Next

                ReDim Preserve ListaLavoriHS(PuntCf)
                Device.Disconnect()
            End Using

            Cursor.Current = Cursors.Default
            ' Brings the form forward again after the device access.
            BringToFront()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub
    '*******************************************
    Private Sub ProceduraGuidata(passo As Short)
        ' Steps are 1 device, 2 volume and 3 job. Moving forward first checks that the previous
        ' list has a selection and otherwise shows a message and stays on the current panel; each
        ' step then refreshes its own list from the device. E.g. pressing forward on step 1 with
        ' no device selected keeps Panel1 in front.
        Select Case passo
            Case 1
                Panel1.BringToFront()
                ListaDevice()
                'Aggiorno l'istruzione
                lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato LandStarObject ¤  importa direttamente il file", striLingua, "TabMsg")
            Case 2
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                'Aggiorno l'istruzione
                lbl_istruz.Text = TradGlob.Traduci("Seleziona la memoria principale della periferica (tablet)", striLingua, "TabMsg")
                Panel2.BringToFront()
                ListaDischi()
            Case 3
                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una memoria dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                'Aggiorno l'istruzione
                lbl_istruz.Text = TradGlob.Traduci("Seleziona il rilievo da importare ¤ ( N.B: Il lavoro NON deve essere aperto su LandStar )", striLingua, "TabMsg")
                Panel3.BringToFront()
                ListaLavori()
        End Select
    End Sub
    ''' <summary>
    ''' Downloads the selected job database, plus any journal, -shm and -wal companion found beside
    ''' it on the device, into ThpTempDir under a fixed name, and optionally copies the job's
    ''' pictures to a folder chosen by the user. Returns the local path and the job name through its
    ''' ByRef arguments and False after showing a message on any failure.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String, ByRef NomeLib As String) As Boolean
        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Cursor.Current = Cursors.WaitCursor
        Try

            'Apro la periferica
            Using Device As MediaDevice = MediaDevice.GetDevices.First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                Dim PuntCf As Short = -1
                ' Finds the device file whose name matches the selected item, ignoring case; the
                ' first match wins, and no match shows the selection message again.
                For Puntos As Short = 0 To ListaLavoriHS.GetUpperBound(0)
                    If ListaLavoriHS(Puntos).Name.ToLower = ListaRilievi.SelectedItems(0).Text.ToLower Then
                        PuntCf = Puntos
                        Exit For
                    End If
                Next
                If PuntCf = -1 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' The connection is opened only after the job has been found, so a missing
                ' selection never connects.
                Device.Connect()

                ' The download goes into a memory stream that WriteTo then copies to the local
                ' file in one call.
                Dim Ricezione As New MemoryStream()
                Device.DownloadFile(ListaLavoriHS(PuntCf).FullName, Ricezione)

                ' An older local copy is removed first; the Create mode would truncate it anyway.
                If File.Exists(ThpTempDir & "\landstar_project.db") Then
                    File.Delete(ThpTempDir & "\landstar_project.db")
                End If
                Dim FileLoc = New FileStream(ThpTempDir & "\landstar_project.db", FileMode.Create, FileAccess.Write)
                Ricezione.WriteTo(FileLoc)
                FileLoc.Close()
                NomeFilePD = ThpTempDir & "\landstar_project.db"
                ' The job name is the device file name with .db or .DB removed. E.g. Job1.db gives
                ' Job1.
                NomeLib = ListaLavoriHS(PuntCf).Name.Replace(".db", "").Replace(".DB", "")

                ' SQLite can keep changes in the -journal, -shm and -wal files next to the
                ' database, so each companion is first deleted locally and then copied if it
                ' exists on the device; this way no companion from an earlier job sits beside the
                ' new copy.
                If File.Exists(ThpTempDir & "\landstar_project.db-journal") Then
                    File.Delete(ThpTempDir & "\landstar_project.db-journal")
                End If
                If Device.FileExists(ListaLavoriHS(PuntCf).FullName & "-journal") Then
                    Dim RicezioneJournal As New MemoryStream()
                    Device.DownloadFile(ListaLavoriHS(PuntCf).FullName & "-journal", RicezioneJournal)
                    Dim FileLocJournal = New FileStream(ThpTempDir & "\landstar_project.db-journal", FileMode.Create, FileAccess.Write)
                    RicezioneJournal.WriteTo(FileLocJournal)
                    FileLocJournal.Close()
                    FileLocJournal.Dispose()
                End If
                If File.Exists(ThpTempDir & "\landstar_project.db-shm") Then
                    File.Delete(ThpTempDir & "\landstar_project.db-shm")
                End If
                If Device.FileExists(ListaLavoriHS(PuntCf).FullName & "-shm") Then
                    Dim RicezioneShm As New MemoryStream()
                    Device.DownloadFile(ListaLavoriHS(PuntCf).FullName & "-shm", RicezioneShm)
                    Dim FileLocShm = New FileStream(ThpTempDir & "\landstar_project.db-shm", FileMode.Create, FileAccess.Write)
                    RicezioneShm.WriteTo(FileLocShm)
                    FileLocShm.Close()
                    FileLocShm.Dispose()
                End If
                If File.Exists(ThpTempDir & "\landstar_project.db-wal") Then
                    File.Delete(ThpTempDir & "\landstar_project.db-wal")
                End If
                If Device.FileExists(ListaLavoriHS(PuntCf).FullName & "-wal") Then
                    Dim RicezioneWal As New MemoryStream()
                    Device.DownloadFile(ListaLavoriHS(PuntCf).FullName & "-wal", RicezioneWal)
                    Dim FileLocWal = New FileStream(ThpTempDir & "\landstar_project.db-wal", FileMode.Create, FileAccess.Write)
                    RicezioneWal.WriteTo(FileLocWal)
                    FileLocWal.Close()
                    FileLocWal.Dispose()
                End If
                'Se devo importare le immagini 
                'copio le immagini associate ai punti
                If OpImpImg.Checked Then
                    ' The picture folder path is built by removing the file name from the
                    ' database's full device path and appending Media and Picture.
                    Dim pathPun As String = ListaLavoriHS(PuntCf).FullName
                    pathPun = pathPun.Replace(ListaLavoriHS(PuntCf).Name, "")
                    pathPun = pathPun & "\Media\Picture"

                    ' Only top-level .jpg files are listed. The folder dialog appears only when at
                    ' least one picture exists, and cancelling it leaves JobImgFolder empty, so no
                    ' picture is linked to any point later.
                    Dim ListaImg = Device.GetDirectoryInfo(pathPun).EnumerateFiles("*.jpg", SearchOption.TopDirectoryOnly)
                    JobImgFolder = ""
                    If ListaImg.Count > 0 Then
                        Dim FileImg As String
                        Dim MyFolderBrowser As New FolderBrowserDialog
                        MyFolderBrowser.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
                        If MyFolderBrowser.ShowDialog = DialogResult.OK Then
                            'Devo importare le immagini
                            JobImgFolder = MyFolderBrowser.SelectedPath
                            For Each FilImg As MediaFileInfo In ListaImg
                                If FilImg.Name.ToLower.EndsWith(".jpg") Then

                                    Using RicezioneIMG As New MemoryStream()
                                        Device.DownloadFile(FilImg.FullName, RicezioneIMG)
                                        ' Pictures keep their device file names, and a local file
                                        ' with the same name is replaced.
                                        FileImg = JobImgFolder & "\" & FilImg.Name
                                        If IO.File.Exists(FileImg) Then
                                            File.Delete(FileImg)
                                        End If
                                        Using FileLocImg = New FileStream(FileImg, FileMode.Create, FileAccess.Write)
                                            RicezioneIMG.WriteTo(FileLocImg)
                                        End Using
                                    End Using
                                End If
                            Next
                        End If
                        MyFolderBrowser.Dispose()
                    End If


                End If


                ' The device connection and the download buffer are released here, after the
                ' pictures are copied. The copy is complete only once this method returns True.
                Device.Disconnect()
                Ricezione.Close()
                Ricezione.Dispose()
                FileLoc.Close()
                FileLoc.Dispose()
            End Using
            ' Reached only when every download step above completed without an exception.
            Return True
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads an R,G,B setting for theme slot 1 to 7 and builds a color from it; other slots give
    ''' black, and any parse or range failure gives gray. E.g. the default 47,57,71 gives red 47,
    ''' green 57 and blue 71.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Try
            Dim ReadColor As String
            Dim RedByte As Short
            Dim GreenByte As Short
            Dim BlueByte As Short

            Select Case TypeC
                Case 1
                    ReadColor = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    ReadColor = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    ReadColor = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    ReadColor = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5
                    ReadColor = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6
                    ReadColor = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7
                    ReadColor = ConfigManager.GetSetting("ClrScuro", "24,25,28")
                Case Else
                    ReadColor = "0,0,0"
            End Select

            ReadColor = ReadColor.Trim
            ' The value is split at the first and last comma. With only two parts the green length
            ' comes out negative and the conversion fails to gray; with four parts green receives
            ' the text between the outer commas, which does not convert and also gives gray.
            RedByte = CInt(ReadColor.Substring(0, ReadColor.IndexOf(",")))
            GreenByte = CInt(ReadColor.Substring(ReadColor.IndexOf(",") + 1, ReadColor.LastIndexOf(",") - ReadColor.IndexOf(",") - 1))
            BlueByte = CInt(ReadColor.Substring(ReadColor.LastIndexOf(",") + 1))
            Return Color.FromArgb(RedByte, GreenByte, BlueByte)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function
    '****************************************************
    '* Funzione che importa tutti i dati di lavoro HiTargethiSurvey
    '****************************************************
    Private Function Importa_HiSurveyDatabase(FileStrum As String, NomeLib As String) As Boolean
        ' Reads the project database in up to three passes: the point table into PtosRil, then the
        ' property table and, when pictures were saved, the media table, both joined back by row
        ' id. It then builds one GPS station per distinct base name with a baseline per point,
        ' puts points with no base into the lat/long section and, with the local-points option on,
        ' points with local coordinates into the XYZ section. Returns False after a message when
        ' the database cannot be opened or yields nothing; a read error midway is reported and the
        ' points read so far are still used.
        Dim CalcoliGPS As New CalcGPS
        Dim CoordGeoc As Co3D
        Dim DatRil As DateTime
        Dim DataBaseHSurvey As String
        Dim TmpStrCamp As String
        Dim Punt1 As Short
        Dim Punt2 As Short
        Dim Punt3 As Short
        Dim Punt4 As Short
        Dim Punt5 As Short
        Dim IdPunt As String = ""
        Dim PtosRil() As PuntoGPS
        Dim ArrCounter As Integer
        Dim ArrMax As Integer
        Dim NomeBase As String = ""
        Dim CoordBase As Co3D
        Dim Co_BaseTmp As Co3D
        ' The base starts at zero, so points read before any base row carry a zero base position
        ' along with an empty base name.
        CoordBase.x = 0
        CoordBase.y = 0
        CoordBase.z = 0

        Dim PunCad As Short = 0

        Dim ConHSur As SQLiteConnection
        Dim ReadData As SQLiteDataReader
        Dim StrComand As String
        Dim ComHSur As SQLiteCommand

        ' Every section is reset to one empty slot, so nothing from a previous import in the same
        ' form survives into this one.
        ReDim EntCAD(PunCad)
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ReDim PtosRil(0)

        ArrCounter = 0

        'imposto le variabili del Libretto
        TmpStrCamp = NomeLib
        ' The notes hold a fixed source label and the database file name after the last backslash,
        ' separated by a line break that CreaFileTHR turns into ChrW(1).
        Libretto.Annotazioni = "CHCNAV LandStar" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        'apro il database
        DataBaseHSurvey = ""
        Cursor.Current = Cursors.WaitCursor

        ' GetDatabaseParam builds the connection string and also test-opens it, so a missing or
        ' unreadable file stops the import here.
        If GetDatabaseParam(DataBaseHSurvey, FileStrum) = False Then Return False

        Try
            ConHSur = New SQLiteConnection(DataBaseHSurvey)
            ConHSur.Open()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        Try
            StrComand = "SELECT * FROM surveypointbody"

            ComHSur = New SQLiteCommand(StrComand, ConHSur)
            ReadData = ComHSur.ExecuteReader
            ' PtosRil grows in blocks of 500 and is trimmed to ArrCounter after the loop, with
            ' index 0 unused. E.g. 1203 live rows grow it to 1500 slots and the trim leaves 1203
            ' points.
            ArrMax = 500
            ReDim PtosRil(ArrMax)
            While ReadData.Read()
                ' Rows flagged as deleted take no slot, so they cannot be matched by the property
                ' or media passes either.
                If ReadData("isdeleted") = 0 Then
                    ArrCounter += 1
                    If ArrCounter > ArrMax Then
                        ArrMax += 500
                        ReDim Preserve PtosRil(ArrMax)
                    End If
                    ' Names are trimmed and upper-cased here; station names built later are
                    ' upper-cased too, so matching points to stations by plain equality works.
                    PtosRil(ArrCounter).Nome = ReadData("pointName").ToString.Trim.ToUpper
                    PtosRil(ArrCounter).PtoId1 = ReadData("id").ToString.Trim
                    PtosRil(ArrCounter).PtoId2 = ""
                    PtosRil(ArrCounter).Descr = ReadData("description").ToString.Trim
                    PtosRil(ArrCounter).Code = ReadData("code").ToString.Trim
                    ' Numeric columns are read as text, commas become points and Val parses them;
                    ' Val reads a leading number and gives 0 for empty or non-numeric text. E.g.
                    ' 4512,375 becomes 4512.375.
                    PtosRil(ArrCounter).PosLoc.x = Val(ReadData("localNehe").ToString.Replace(",", "."))
                    PtosRil(ArrCounter).PosLoc.y = Val(ReadData("localNehn").ToString.Replace(",", "."))
                    PtosRil(ArrCounter).PosLoc.z = Val(ReadData("localNehh").ToString.Replace(",", "."))
                    PtosRil(ArrCounter).Lat = Val(ReadData("wgsBlhb").ToString.Replace(",", "."))
                    PtosRil(ArrCounter).Lon = Val(ReadData("wgsBlhl").ToString.Replace(",", "."))
                    PtosRil(ArrCounter).H_Ell = Val(ReadData("wgsBlhh").ToString.Replace(",", "."))
                    ' The antenna height is added to the ellipsoidal height, so every stored H_Ell
                    ' includes it. E.g. 215.20 plus 1.80 gives 217.00, and AggiungiBaseDaLatLong
                    ' subtracts the 1.80 again when such a point becomes a base.
                    PtosRil(ArrCounter).H_Ant = ReadData("antHeightToAPR")
                    PtosRil(ArrCounter).H_Ell += PtosRil(ArrCounter).H_Ant
                    ' Quality starts at 7 and changes only when the property table has a row with
                    ' this point's id.
                    PtosRil(ArrCounter).Qual = 7
                    ' The covariance array gets slots 0 to 6 and is not filled here, so the matrix
                    ' strings built from slots 1 to 6 below are all zeros.
                    ReDim PtosRil(ArrCounter).MatrixVarCov(6)
                    ' Empty descriptions and codes get the placeholders nn and NN so no field of
                    ' the pipe-separated output lines is blank.
                    If PtosRil(ArrCounter).Descr = "" Then PtosRil(ArrCounter).Descr = "nn"
                    If PtosRil(ArrCounter).Code = "" Then PtosRil(ArrCounter).Code = "NN"
                    ' When the datetime column exists, date and time both start from its text and
                    ' are reformatted separately below; otherwise they come from DatRil, which
                    ' holds the last parsed value from an earlier point or the default DateTime
                    ' when none has parsed yet.
                    If RecordOK(ReadData, "datetime") Then
                        PtosRil(ArrCounter).DataRil = ReadData("datetime").ToString.Trim
                        PtosRil(ArrCounter).OraRil = ReadData("datetime").ToString.Trim
                    Else
                        PtosRil(ArrCounter).DataRil = Format(DatRil, "dd/MM/yyyy")
                        PtosRil(ArrCounter).OraRil = Format(DatRil, "HH:mm:ss")
                    End If
                    ' IsDate guards each conversion, so text that does not parse is kept as read,
                    ' while a parseable value is rewritten as day/month/year or as
                    ' hours:minutes:seconds. DatRil keeps the parsed value for the next row.
                    If IsDate(PtosRil(ArrCounter).DataRil) Then
                        DatRil = Convert.ToDateTime(PtosRil(ArrCounter).DataRil)
                        PtosRil(ArrCounter).DataRil = Format(DatRil, "dd/MM/yyyy")
                    End If
                    If IsDate(PtosRil(ArrCounter).OraRil) Then
                        DatRil = Convert.ToDateTime(PtosRil(ArrCounter).OraRil)
                        PtosRil(ArrCounter).OraRil = Format(DatRil, "HH:mm:ss")
                    End If
                    ' A row with role 2 becomes the current base: its name and the triple from
                    ' GeograficheToGeocentriche apply to this row and to every later row until
                    ' another role-2 row is read.
                    If ReadData("role") = 2 Then
                        NomeBase = PtosRil(ArrCounter).Nome
                        CalcoliGPS.GeograficheToGeocentriche(PtosRil(ArrCounter).Lat, PtosRil(ArrCounter).Lon, PtosRil(ArrCounter).H_Ell, 3,
                                                        Co_BaseTmp.x, Co_BaseTmp.y, Co_BaseTmp.z)
                        CoordBase = Co_BaseTmp
                    End If
                    PtosRil(ArrCounter).Reference = NomeBase
                    PtosRil(ArrCounter).PosBase = CoordBase
                End If
            End While
            ReadData.Close()
            ReDim Preserve PtosRil(ArrCounter)

            ' Each property row is matched to a point by a linear search on id; only the first
            ' point with that id is updated, and rows with no matching point are ignored.
            StrComand = "select * from surveypointproperty"

            ComHSur.Dispose()
            ComHSur = New SQLiteCommand(StrComand, ConHSur)
            ReadData = ComHSur.ExecuteReader
            While ReadData.Read()

                'Riposiziono il puntatore
                IdPunt = ReadData("id").ToString.Trim

                For PunCont As Integer = 1 To ArrCounter
                    If PtosRil(PunCont).PtoId1 = IdPunt Then
                        PtosRil(PunCont).Gdop = ReadData("dopsgDop")
                        PtosRil(PunCont).Pdop = ReadData("dopspDop")
                        ' Horizontal precision is the root sum of squares of the x and y
                        ' precisions. E.g. 0.012 and 0.009 give 0.015.
                        PtosRil(PunCont).H_Prec = Sqrt(ReadData("xPrecision") ^ 2 + ReadData("yPrecision") ^ 2)
                        PtosRil(PunCont).V_Prec = ReadData("verPrecision")
                        PtosRil(PunCont).NSat = ReadData("satInfoInUseTotal")
                        ' A negative satellite count is clamped to 0.
                        If PtosRil(PunCont).NSat < 0 Then PtosRil(PunCont).NSat = 0
                        ' Status text 2 gives quality 4, 0 gives 5, and any other value gives 1.
                        Select Case ReadData("solutionStatus").ToString.Trim.ToUpper
                            Case "2" 'Fix
                                PtosRil(PunCont).Qual = 4
                            Case "0" 'Empty
                                PtosRil(PunCont).Qual = 5
                            Case Else
                                PtosRil(PunCont).Qual = 1
                        End Select
                        Exit For
                    End If
                Next PunCont
            End While
            ReadData.Close()
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            If ReadData IsNot Nothing Then ReadData.Close()
        End Try
        ' Runs only when pictures were saved. Each matching point's Risorsa becomes the picture
        ' folder, a backslash, the PicturePaths value and .jpg; e.g. folder C:\Img with value P12
        ' gives C:\Img\P12.jpg.
        If OpImpImg.Checked And JobImgFolder <> "" Then
            Try
                StrComand = "select * from Point_Media_Info"

                ComHSur.Dispose()
                ComHSur = New SQLiteCommand(StrComand, ConHSur)
                ReadData = ComHSur.ExecuteReader
                While ReadData.Read()

                    'Riposiziono il puntatore
                    IdPunt = ReadData("ID").ToString.Trim

                    For PunCont As Integer = 1 To ArrCounter
                        If PtosRil(PunCont).PtoId1 = IdPunt Then
                            PtosRil(PunCont).Risorsa = CType(ReadData("PicturePaths"), String)
                            PtosRil(PunCont).Risorsa = JobImgFolder & "\" & PtosRil(PunCont).Risorsa & ".jpg"
                            Exit For
                        End If
                    Next PunCont
                End While
            Catch ex As Exception
                ' A no-such-table error is passed over without a message; other errors are
                ' reported, and the points keep whatever paths were set before the error.
                If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                    MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                If ReadData IsNot Nothing Then ReadData.Close()
            End Try
            If ReadData IsNot Nothing Then ReadData.Close()
        End If
        If ReadData IsNot Nothing Then ReadData.Close()
        ConHSur.Close()
        ComHSur.Dispose()
        ConHSur.Dispose()

        ' Builds LibGPS with one station per distinct base name before the loop below assigns
        ' points to stations.
        MemorizzaReferenceLandStar(PtosRil)

        ' Each point whose Reference equals a station name is appended to that station. Punt2
        ' counts points for the current station, and all fourteen per-point arrays grow together
        ' so their indices stay aligned.
        Punt3 = Libretto.LibGPS.GetUpperBound(0)
        For Punt1 = 1 To Punt3
            Punt2 = 0
            For PunCont As Integer = 1 To PtosRil.GetUpperBound(0)
                If PtosRil(PunCont).Reference = Libretto.LibGPS(Punt1).NomeStaz Then
                    Punt2 += 1
                    ReDim Preserve Libretto.LibGPS(Punt1).NomePtoRil(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).BaselinePtoRil(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).HAntenna(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).CodePtoRil(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).DescrPtoRil(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).Matrice(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).Pdop(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).Gdop(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).Hprec(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).Vprec(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).NSat(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).Qual(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).DataRil(Punt2)
                    ReDim Preserve Libretto.LibGPS(Punt1).OraRil(Punt2)
                    Libretto.LibGPS(Punt1).NomePtoRil(Punt2) = PtosRil(PunCont).Nome
                    ' Slots 1 to 6 of the covariance array are joined with commas after turning
                    ' any decimal comma into a point, then normalised by VerificaMatrice.
                    Libretto.LibGPS(Punt1).Matrice(Punt2) = PtosRil(PunCont).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibGPS(Punt1).Matrice(Punt2))
                    Libretto.LibGPS(Punt1).Pdop(Punt2) = PtosRil(PunCont).Pdop
                    Libretto.LibGPS(Punt1).Gdop(Punt2) = PtosRil(PunCont).Gdop
                    Libretto.LibGPS(Punt1).DescrPtoRil(Punt2) = PtosRil(PunCont).Descr
                    Libretto.LibGPS(Punt1).CodePtoRil(Punt2) = PtosRil(PunCont).Code
                    Libretto.LibGPS(Punt1).Hprec(Punt2) = PtosRil(PunCont).H_Prec
                    Libretto.LibGPS(Punt1).Vprec(Punt2) = PtosRil(PunCont).V_Prec
                    Libretto.LibGPS(Punt1).NSat(Punt2) = PtosRil(PunCont).NSat
                    Libretto.LibGPS(Punt1).Qual(Punt2) = PtosRil(PunCont).Qual
                    Libretto.LibGPS(Punt1).HAntenna(Punt2) = PtosRil(PunCont).H_Ant
                    Libretto.LibGPS(Punt1).DataRil(Punt2) = PtosRil(PunCont).DataRil
                    Libretto.LibGPS(Punt1).OraRil(Punt2) = PtosRil(PunCont).OraRil
                    CalcoliGPS.GeograficheToGeocentriche(PtosRil(PunCont).Lat, PtosRil(PunCont).Lon, PtosRil(PunCont).H_Ell, 3,
                                                        CoordGeoc.x, CoordGeoc.y, CoordGeoc.z)
                    ' The baseline is the point's triple minus the station's. E.g. a point at
                    ' (4400010, 900020, 4500030) with the station at (4400000, 900000, 4500000)
                    ' gives (10, 20, 30).
                    Libretto.LibGPS(Punt1).BaselinePtoRil(Punt2).x = CoordGeoc.x - Libretto.LibGPS(Punt1).Geocentriche.x
                    Libretto.LibGPS(Punt1).BaselinePtoRil(Punt2).y = CoordGeoc.y - Libretto.LibGPS(Punt1).Geocentriche.y
                    Libretto.LibGPS(Punt1).BaselinePtoRil(Punt2).z = CoordGeoc.z - Libretto.LibGPS(Punt1).Geocentriche.z
                End If
            Next PunCont
        Next Punt1

        ' Points with no base and a nonzero latitude or longitude become lat/long points; a point
        ' at exactly 0,0 goes into neither section.
        Punt4 = 0
        For PunCont As Integer = 1 To PtosRil.GetUpperBound(0)
            If PtosRil(PunCont).Reference = "" And (PtosRil(PunCont).Lat <> 0 Or PtosRil(PunCont).Lon <> 0) Then
                Punt4 += 1
                ReDim Preserve Libretto.LibLatLong(Punt4)
                Libretto.LibLatLong(Punt4).NomePtoRil = PtosRil(PunCont).Nome
                Libretto.LibLatLong(Punt4).LatPtoRil = PtosRil(PunCont).Lat
                Libretto.LibLatLong(Punt4).LongPtoRil = PtosRil(PunCont).Lon
                Libretto.LibLatLong(Punt4).HEllPtoRil = PtosRil(PunCont).H_Ell
                Libretto.LibLatLong(Punt4).HAnt = PtosRil(PunCont).H_Ant
                Libretto.LibLatLong(Punt4).DescrPtoRil = PtosRil(PunCont).Descr
                Libretto.LibLatLong(Punt4).CodePtoRil = PtosRil(PunCont).Code
                Libretto.LibLatLong(Punt4).PDop = PtosRil(PunCont).Pdop
                Libretto.LibLatLong(Punt4).GDop = PtosRil(PunCont).Gdop
                Libretto.LibLatLong(Punt4).HPrec = PtosRil(PunCont).H_Prec
                Libretto.LibLatLong(Punt4).VPrec = PtosRil(PunCont).V_Prec
                Libretto.LibLatLong(Punt4).NSat = PtosRil(PunCont).NSat
                Libretto.LibLatLong(Punt4).Matrice = PtosRil(PunCont).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PtosRil(PunCont).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                VerificaMatrice(Libretto.LibLatLong(Punt4).Matrice)
                Libretto.LibLatLong(Punt4).Qual = PtosRil(PunCont).Qual
                Libretto.LibLatLong(Punt4).DataRil = PtosRil(PunCont).DataRil
                Libretto.LibLatLong(Punt4).OraRil = PtosRil(PunCont).OraRil
            End If
        Next PunCont
        Punt5 = 0
        ' With the local-points option on, any point with a nonzero local coordinate is also
        ' written as an XYZ point, so the same point can appear both here and in a GPS or lat/long
        ' section.
        If OpPuntiHS.Checked Then
            For PunCont As Integer = 1 To PtosRil.GetUpperBound(0)
                If PtosRil(PunCont).PosLoc.x <> 0 Or PtosRil(PunCont).PosLoc.y <> 0 Or PtosRil(PunCont).PosLoc.z <> 0 Then
                    Punt5 += 1
                    ReDim Preserve Libretto.LibXYZ(Punt5)
                    Libretto.LibXYZ(Punt5).NomePtoRil = PtosRil(PunCont).Nome
                    Libretto.LibXYZ(Punt5).PosPtoRil = PtosRil(PunCont).PosLoc
                    Libretto.LibXYZ(Punt5).DescrPtoRil = PtosRil(PunCont).Descr
                    Libretto.LibXYZ(Punt5).CodePtoRil = PtosRil(PunCont).Code
                End If
            Next PunCont
        End If
        'Memorizzo il titolo che utilizzero per nominare il file
        Libretto.Titolo = TmpStrCamp
        'Se non ho stazioni ne punti non c'e nessun rilievo importato
        If Punt2 = 0 And Punt3 = 0 And Punt4 = 0 And Punt5 = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Duplicate removal runs before lat/long points are attached to a base, so a lat/long
        ' point that is already a station or station point is dropped instead of being added under
        ' a base a second time.
        If OpElimDoppie.Checked = True Then
            EliminaMisureGpsDoppie()
        End If

        'Se i punti lat/long non hanno punti di base, seleziono una base in modo da poterli elaborare
        SistemaPuntiLatLongSuBase()

        'Se i punti lat/long sono in modalita va aggiunta la segnalazione nella descrizione
        AggiungiVRS()

        'Salvo l'elenco delle risorse
        If File.Exists(ThpTempDir & "\respti.tdl") Then
            File.Delete(ThpTempDir & "\respti.tdl")
        End If
        If OpImpImg.Checked And JobImgFolder <> "" Then
            MemorizzaFileRisorse(PtosRil, ThpTempDir & "\respti.tdl")
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds the SQLite connection string for the file and test-opens it; a missing file returns
    ''' False with no message, and a failed open returns False after showing the error.
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, FileDb As String) As Boolean
        If Not File.Exists(FileDb) Then Return False
        StringaConn = "Data Source=" & FileDb & ";Version=3;"

        'Verifico la stringa di connessione
        Try
            Using TestConn As New SQLiteConnection(StringaConn)
                TestConn.Open()
                TestConn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore accesso al database ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Apertura file", striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Replaces LibGPS with one station per distinct non-empty Reference, in first-seen order and
    ''' compared in upper case. Each station takes antenna height, base triple and start date and
    ''' time from the first point that references it, and end date and time from the last point of
    ''' the whole array, using the current date and time where those are empty. E.g. references B1,
    ''' B1, B2 give two stations, B1 then B2.
    ''' </summary>
    Private Sub MemorizzaReferenceLandStar(PuntiLetti() As PuntoGPS)
        Dim Punt1 As Integer
        Dim Punt2 As Short
        Dim NomeBase() As String
        Dim PuntCont As Short = 0

        ReDim NomeBase(0)

        For Punt1 = 1 To PuntiLetti.GetUpperBound(0)
            If PuntiLetti(Punt1).Reference = "" Then Continue For
            'Verifico se il ponto e gia presente
            For Punt2 = 1 To NomeBase.GetUpperBound(0)
                If NomeBase(Punt2) = PuntiLetti(Punt1).Reference.ToUpper Then Exit For
            Next Punt2
            ' The inner loop ends one past the last index only when no stored name matched, which
            ' is how a new base name is detected.
            If Punt2 = NomeBase.GetUpperBound(0) + 1 Then
                'Punto non trovato, lo aggiungo
                PuntCont += 1
                ReDim Preserve NomeBase(PuntCont)
                NomeBase(PuntCont) = PuntiLetti(Punt1).Reference.ToUpper
            End If
        Next Punt1
        ' With no referenced points LibGPS keeps the single empty slot it got from the caller's
        ' reset.
        If PuntCont = 0 Then Exit Sub

        'Devo aggiungere delle stazioni, memorizzo i nomi
        ReDim Libretto.LibGPS(PuntCont)
        For Punt2 = 1 To PuntCont
            Libretto.LibGPS(Punt2).NomeStaz = NomeBase(Punt2)
            'Cerco i dati dell'altezza della base e le coordinate
            For Punt1 = 1 To PuntiLetti.GetUpperBound(0)
                If PuntiLetti(Punt1).Reference.ToUpper = Libretto.LibGPS(Punt2).NomeStaz Then
                    Libretto.LibGPS(Punt2).Base_RTK = False
                    Libretto.LibGPS(Punt2).HBase = PuntiLetti(Punt1).H_Ant
                    Libretto.LibGPS(Punt2).DescrStaz = "Reference"
                    Libretto.LibGPS(Punt2).Geocentriche = PuntiLetti(Punt1).PosBase
                    If PuntiLetti(Punt1).DataRil <> "" Then
                        Libretto.LibGPS(Punt2).DataInizio = PuntiLetti(Punt1).DataRil
                    Else
                        Libretto.LibGPS(Punt2).DataInizio = Format(Now(), "dd/MM/yyyy")
                    End If
                    If PuntiLetti(Punt1).OraRil <> "" Then
                        Libretto.LibGPS(Punt2).OraInizio = PuntiLetti(Punt1).OraRil
                    Else
                        Libretto.LibGPS(Punt2).OraInizio = Format(Now(), "HH:mm")
                    End If
                    ' End date and time come from the last point in the array whatever base it
                    ' belongs to, so every station built here gets the same end.
                    If PuntiLetti(PuntiLetti.GetUpperBound(0)).DataRil <> "" Then
                        Libretto.LibGPS(Punt2).DataFine = PuntiLetti(PuntiLetti.GetUpperBound(0)).DataRil
                    Else
                        Libretto.LibGPS(Punt2).DataFine = Format(Now(), "dd/MM/yyyy")
                    End If
                    If PuntiLetti(PuntiLetti.GetUpperBound(0)).OraRil <> "" Then
                        Libretto.LibGPS(Punt2).OraFine = PuntiLetti(PuntiLetti.GetUpperBound(0)).OraRil
                    Else
                        Libretto.LibGPS(Punt2).OraFine = Format(Now(), "HH:mm")
                    End If

                    Exit For
                End If
            Next Punt1
        Next Punt2
    End Sub
    ''' <summary>
    ''' Normalises a comma-separated covariance string in place. The all-zero string is left as is,
    ''' a count other than 6 or 7 becomes all zeros, 6 values are rewritten with nine decimals, and
    ''' with 7 values the first six are multiplied by the seventh. E.g. 1,2,3,4,5,6,2 becomes
    ''' 2.000000000 through 12.000000000 in six fields.
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)
        Dim ArrMatrx() As String
        ArrMatrx = Matrice.Split({","}, StringSplitOptions.None)
        Dim Punt1 As Short
        Dim NumDatas As Short

        'Verifico il numero di elementi
        If Matrice <> "0,0,0,0,0,0" Then
            Try
                NumDatas = ArrMatrx.GetUpperBound(0) + 1
            Catch ex As Exception
                NumDatas = 0
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End Try
            If NumDatas < 6 Or NumDatas > 7 Then
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End If
            'Correggo e metto in formato americano
            If Not ArrMatrx.GetUpperBound(0) = 6 Then
                For Punt1 = 0 To 5
                    ArrMatrx(Punt1) = ArrMatrx(Punt1).Replace(",", ".")
                Next
                ' Val reads each value with a point as decimal separator, and MyOutFormat writes
                ' nine decimals with a point, so the result is the same whatever the regional
                ' settings.
                Matrice = MyOutFormat(Val(ArrMatrx(0)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(1)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(2)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(3)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(4)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(5)), "0.000000000")
            Else
                ' The seventh value scales the first six before they are formatted, and only six
                ' values are written back.
                ArrMatrx(0) = (Val(ArrMatrx(0)) * Val(ArrMatrx(6))).ToString.Replace(",", ".")
                ArrMatrx(1) = (Val(ArrMatrx(1)) * Val(ArrMatrx(6))).ToString.Replace(",", ".")
                ArrMatrx(2) = (Val(ArrMatrx(2)) * Val(ArrMatrx(6))).ToString.Replace(",", ".")
                ArrMatrx(3) = (Val(ArrMatrx(3)) * Val(ArrMatrx(6))).ToString.Replace(",", ".")
                ArrMatrx(4) = (Val(ArrMatrx(4)) * Val(ArrMatrx(6))).ToString.Replace(",", ".")
                ArrMatrx(5) = (Val(ArrMatrx(5)) * Val(ArrMatrx(6))).ToString.Replace(",", ".")
                Matrice = MyOutFormat(Val(ArrMatrx(0)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(1)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(2)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(3)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(4)), "0.000000000") & "," &
                               MyOutFormat(Val(ArrMatrx(5)), "0.000000000")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Splits StriTot on cr into StrEstr and returns the field count. When fewer than ne fields
    ''' exist, the array is padded with empty strings up to ne entries and ne is returned. E.g. a|b
    ''' split on | with ne 4 gives a, b and two empty strings and returns 4.
    ''' </summary>
    Private Function estrai(cr As String, StriTot As String, ne As Short) As Short
        Dim PunCont As Short
        Dim NumCl As Short
        Dim ArrStr() As String
        ArrStr = StriTot.Split({cr}, StringSplitOptions.None)
        StrEstr = ArrStr
        Try
            NumCl = StrEstr.GetUpperBound(0) + 1
            If ne > NumCl Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For PunCont = 0 To ne - 1
                    If IsNothing(StrEstr(PunCont)) Then StrEstr(PunCont) = ""
                Next PunCont
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If
        Catch ex As Exception
            estrai = 0
        End Try
    End Function
    ''' <summary>
    ''' Blanks every lat/long point whose name is a station or a station point, then moves the
    ''' survivors to the front and trims the array. E.g. names A, B, C with B already under a
    ''' station leave A at 1 and C at 2.
    ''' </summary>
    Private Sub EliminaMisureGpsDoppie()
        Dim Puntos As Short
        Dim PtosLib As Short

        'Elimino le posizioni geografiche con module uguale a punti gps
        For Puntos = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If PuntoBaselinePresente(Libretto.LibLatLong(Puntos).NomePtoRil) = True Then
                Libretto.LibLatLong(Puntos).NomePtoRil = ""
            End If
        Next
        'Comprimo larray
        PtosLib = 0
        For Puntos = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(Puntos).NomePtoRil <> "" Then
                PtosLib += 1
                Libretto.LibLatLong(PtosLib) = Libretto.LibLatLong(Puntos)
            End If
        Next
        ReDim Preserve Libretto.LibLatLong(PtosLib)
    End Sub
    ''' <summary>
    ''' Compares the name case-insensitively against every named station and the point names under
    ''' it; stations with an empty name are skipped.
    ''' </summary>
    Private Function PuntoBaselinePresente(NomeP As String) As Boolean
        Dim Punt1 As Short
        Dim Punt2 As Short

        'Cerco se il nome punto passato e presente in una baseline
        For Punt1 = 1 To Libretto.LibGPS.GetUpperBound(0)
            'Controllo se e un punto di quella base
            If Libretto.LibGPS(Punt1).NomeStaz <> "" Then
                If Libretto.LibGPS(Punt1).NomeStaz.ToUpper = NomeP.ToUpper Then
                    Return True
                End If
                For Punt2 = 1 To Libretto.LibGPS(Punt1).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(Punt1).NomePtoRil(Punt2).ToUpper = NomeP.ToUpper Then
                        Return True
                    End If
                Next Punt2
            End If
        Next Punt1
        Return False
    End Function
    ''' <summary>
    ''' Gives lat/long points a base so they can be handled as baselines. With no stations, the user
    ''' picks a lat/long point to become the base or keeps the points geographic. With stations, the
    ''' first station whose three coordinates are all nonzero receives them: all lat/long points
    ''' when no valid station has named points yet, otherwise only those not already found on any
    ''' station.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        Dim PuntRet As Short
        Dim BaseDaUsare As Short
        Dim CntBsDaUsare As Short = 0
        Dim Punt1 As Short
        Dim Punt2 As Short
        Dim PuntBsD As Short
        Dim CoordGeoc As Co3D
        Dim co3DTmp As Co3D
        Dim CntAtt As Short

        ' Nothing to do when both the station and lat/long sections are empty.
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0 Then Exit Sub
        Dim FSelBase As FrmSelBase
        Dim TotPuntBase As Short
        Dim NomePBK As String
        Dim Punt4 As Short
        Dim PuntBsKo As Short

        Dim CalcoliGPS As New CalcGPS
        ' The dialog lists the non-empty lat/long names with the first one preselected; its
        ' OpPuntiLatLon choice leaves the points geographic and its OpSelBase choice turns the
        ' selected name into the base.
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
            FSelBase = New FrmSelBase
            TotPuntBase = 0
            FSelBase.ListPuntiLL1.Items.Clear()
            For Punt1 = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(Punt1).NomePtoRil.Trim <> "" Then
                    FSelBase.ListPuntiLL1.Items.Add(Libretto.LibLatLong(Punt1).NomePtoRil)
                    TotPuntBase += 1
                End If
            Next Punt1
            FSelBase.ListPuntiLL1.SelectedIndex = 0
            FSelBase.ShowDialog()
            If FSelBase.OpPuntiLatLon.Checked = True Then
                FSelBase.Close()
                FSelBase.Dispose()
                Exit Sub
            End If
            If FSelBase.OpSelBase.Checked = True Then
                'sposto i punti lat long sulle nordest
                NomePBK = FSelBase.ListPuntiLL1.Text
                ' AggiungiBaseDaLatLong blanks the chosen name in the lat/long list, so the loop
                ' below moves every other named point under the new station 1.
                If AggiungiBaseDaLatLong(NomePBK) = True Then
                    Punt1 = 1
                    PuntBsKo = 0
                    For Punt4 = 1 To Libretto.LibLatLong.GetUpperBound(0)
                        If Libretto.LibLatLong(Punt4).NomePtoRil <> "" Then
                            ' These baselines use each point's height as stored, antenna height
                            ' included, while the base position was computed with its antenna
                            ' height removed.
                            CalcoliGPS.GeograficheToGeocentriche(Libretto.LibLatLong(Punt4).LatPtoRil, Libretto.LibLatLong(Punt4).LongPtoRil, Libretto.LibLatLong(Punt4).HEllPtoRil, 3,
                                                        co3DTmp.x, co3DTmp.y, co3DTmp.z)
                            PuntBsKo += 1
                            ReDim Preserve Libretto.LibGPS(Punt1).NomePtoRil(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).BaselinePtoRil(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).HAntenna(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).CodePtoRil(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).DescrPtoRil(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).Matrice(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).Pdop(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).Gdop(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).Hprec(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).Vprec(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).NSat(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).Qual(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).DataRil(PuntBsKo)
                            ReDim Preserve Libretto.LibGPS(Punt1).OraRil(PuntBsKo)
                            Libretto.LibGPS(Punt1).NomePtoRil(PuntBsKo) = Libretto.LibLatLong(Punt4).NomePtoRil
                            Libretto.LibGPS(Punt1).BaselinePtoRil(PuntBsKo).x = co3DTmp.x - Libretto.LibGPS(Punt1).Geocentriche.x
                            Libretto.LibGPS(Punt1).BaselinePtoRil(PuntBsKo).y = co3DTmp.y - Libretto.LibGPS(Punt1).Geocentriche.y
                            Libretto.LibGPS(Punt1).BaselinePtoRil(PuntBsKo).z = co3DTmp.z - Libretto.LibGPS(Punt1).Geocentriche.z
                            Libretto.LibGPS(Punt1).HAntenna(PuntBsKo) = Libretto.LibLatLong(Punt4).HAnt
                            Libretto.LibGPS(Punt1).CodePtoRil(PuntBsKo) = Libretto.LibLatLong(Punt4).CodePtoRil
                            Libretto.LibGPS(Punt1).DescrPtoRil(PuntBsKo) = Libretto.LibLatLong(Punt4).DescrPtoRil
                            Libretto.LibGPS(Punt1).Matrice(PuntBsKo) = Libretto.LibLatLong(Punt4).Matrice
                            Libretto.LibGPS(Punt1).Pdop(PuntBsKo) = Libretto.LibLatLong(Punt4).PDop
                            Libretto.LibGPS(Punt1).Gdop(PuntBsKo) = Libretto.LibLatLong(Punt4).GDop
                            Libretto.LibGPS(Punt1).Hprec(PuntBsKo) = Libretto.LibLatLong(Punt4).HPrec
                            Libretto.LibGPS(Punt1).Vprec(PuntBsKo) = Libretto.LibLatLong(Punt4).VPrec
                            Libretto.LibGPS(Punt1).NSat(PuntBsKo) = Libretto.LibLatLong(Punt4).NSat
                            Libretto.LibGPS(Punt1).Qual(PuntBsKo) = Libretto.LibLatLong(Punt4).Qual
                            Libretto.LibGPS(Punt1).DataRil(PuntBsKo) = Libretto.LibLatLong(Punt4).DataRil
                            Libretto.LibGPS(Punt1).OraRil(PuntBsKo) = Libretto.LibLatLong(Punt4).OraRil
                        End If
                    Next

                    ' Every remaining point now sits under the new base, so the lat/long section
                    ' is emptied.
                    ReDim Libretto.LibLatLong(0)
                End If
                FSelBase.Close()
                FSelBase.Dispose()
                Exit Sub
            End If
        End If

        'Verifico se in memoria ho delle stazioni incomplete, se le ho cerco baseline e stazione propria
        For Punt1 = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(Punt1).NomeStaz.ToUpper <> "" Then
                ' A station counts as valid only when none of its three coordinates is exactly
                ' zero; the first valid one is the one that receives lat/long points.
                If Not (Libretto.LibGPS(Punt1).Geocentriche.x = 0 Or Libretto.LibGPS(Punt1).Geocentriche.y = 0 Or Libretto.LibGPS(Punt1).Geocentriche.z = 0) Then
                    'Stazione valida
                    If BaseDaUsare = 0 Then
                        'Prendo la prima baseline che trovo
                        BaseDaUsare = Punt1
                    End If
                    ' Counts named points under valid stations to decide between the two branches
                    ' below.
                    For Punt2 = 1 To Libretto.LibGPS(Punt1).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(Punt1).NomePtoRil(Punt2) <> "" Then
                            'Esiste almeno un punto con le baseline
                            CntBsDaUsare += 1
                        End If
                    Next Punt2
                End If
            End If
        Next Punt1

        ' No valid station has named points yet: every named lat/long point is appended to the
        ' chosen station and the lat/long section is emptied.
        If CntBsDaUsare = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And BaseDaUsare > 0 Then
            'Devo aggiungere tutti i punti lat/long come punti con baseline a 0, copiandoli dalla terna sopra
            CntAtt = 0
            For Punt1 = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(Punt1).NomePtoRil <> "" Then
                    CalcoliGPS.GeograficheToGeocentriche(Libretto.LibLatLong(Punt1).LatPtoRil, Libretto.LibLatLong(Punt1).LongPtoRil, Libretto.LibLatLong(Punt1).HEllPtoRil, 3,
                                                        CoordGeoc.x, CoordGeoc.y, CoordGeoc.z)
                    CntAtt += 1
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).NomePtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).HAntenna(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).CodePtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).DescrPtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Matrice(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Pdop(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Gdop(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Hprec(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Vprec(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).NSat(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Qual(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).DataRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).OraRil(CntAtt)
                    Libretto.LibGPS(BaseDaUsare).NomePtoRil(CntAtt) = Libretto.LibLatLong(Punt1).NomePtoRil
                    Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt).x = CoordGeoc.x - Libretto.LibGPS(BaseDaUsare).Geocentriche.x
                    Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt).y = CoordGeoc.y - Libretto.LibGPS(BaseDaUsare).Geocentriche.y
                    Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt).z = CoordGeoc.z - Libretto.LibGPS(BaseDaUsare).Geocentriche.z
                    Libretto.LibGPS(BaseDaUsare).HAntenna(CntAtt) = Libretto.LibLatLong(Punt1).HAnt
                    Libretto.LibGPS(BaseDaUsare).CodePtoRil(CntAtt) = Libretto.LibLatLong(Punt1).CodePtoRil
                    Libretto.LibGPS(BaseDaUsare).DescrPtoRil(CntAtt) = Libretto.LibLatLong(Punt1).DescrPtoRil
                    Libretto.LibGPS(BaseDaUsare).Matrice(CntAtt) = Libretto.LibLatLong(Punt1).Matrice
                    Libretto.LibGPS(BaseDaUsare).Pdop(CntAtt) = Libretto.LibLatLong(Punt1).PDop
                    Libretto.LibGPS(BaseDaUsare).Gdop(CntAtt) = Libretto.LibLatLong(Punt1).GDop
                    Libretto.LibGPS(BaseDaUsare).Hprec(CntAtt) = Libretto.LibLatLong(Punt1).HPrec
                    Libretto.LibGPS(BaseDaUsare).Vprec(CntAtt) = Libretto.LibLatLong(Punt1).VPrec
                    Libretto.LibGPS(BaseDaUsare).NSat(CntAtt) = Libretto.LibLatLong(Punt1).NSat
                    Libretto.LibGPS(BaseDaUsare).Qual(CntAtt) = Libretto.LibLatLong(Punt1).Qual
                    Libretto.LibGPS(BaseDaUsare).DataRil(CntAtt) = Libretto.LibLatLong(Punt1).DataRil
                    Libretto.LibGPS(BaseDaUsare).OraRil(CntAtt) = Libretto.LibLatLong(Punt1).OraRil
                End If
            Next Punt1
            ReDim Libretto.LibLatLong(0)
            Exit Sub
        End If
        ' Appending starts after the chosen station's existing points. Each lat/long point not
        ' found on any station is appended and blanked, then the remaining ones are compacted as
        ' in EliminaMisureGpsDoppie.
        If CntBsDaUsare > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And BaseDaUsare > 0 Then
            'Esiste almeno una stazione valida con baseline, alcuni punti potrebbero essere gia su una baseline

            CntAtt = Libretto.LibGPS(BaseDaUsare).NomePtoRil.GetUpperBound(0)

            'verifico se un punto lat/long e presente sulle baseline

            For PuntBsD = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If PuntoBaselinePresente(Libretto.LibLatLong(PuntBsD).NomePtoRil) = False Then
                    'Se non è presente, va aggiunto
                    CalcoliGPS.GeograficheToGeocentriche(Libretto.LibLatLong(PuntBsD).LatPtoRil, Libretto.LibLatLong(PuntBsD).LongPtoRil, Libretto.LibLatLong(PuntBsD).HEllPtoRil, 3,
                                                        CoordGeoc.x, CoordGeoc.y, CoordGeoc.z)
                    CntAtt += 1
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).NomePtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).HAntenna(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).CodePtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).DescrPtoRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Matrice(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Pdop(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Gdop(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Hprec(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Vprec(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).NSat(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).Qual(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).DataRil(CntAtt)
                    ReDim Preserve Libretto.LibGPS(BaseDaUsare).OraRil(CntAtt)
                    Libretto.LibGPS(BaseDaUsare).NomePtoRil(CntAtt) = Libretto.LibLatLong(PuntBsD).NomePtoRil
                    Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt).x = CoordGeoc.x - Libretto.LibGPS(BaseDaUsare).Geocentriche.x
                    Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt).y = CoordGeoc.y - Libretto.LibGPS(BaseDaUsare).Geocentriche.y
                    Libretto.LibGPS(BaseDaUsare).BaselinePtoRil(CntAtt).z = CoordGeoc.z - Libretto.LibGPS(BaseDaUsare).Geocentriche.z
                    Libretto.LibGPS(BaseDaUsare).HAntenna(CntAtt) = Libretto.LibLatLong(PuntBsD).HAnt
                    Libretto.LibGPS(BaseDaUsare).CodePtoRil(CntAtt) = Libretto.LibLatLong(PuntBsD).CodePtoRil
                    Libretto.LibGPS(BaseDaUsare).DescrPtoRil(CntAtt) = Libretto.LibLatLong(PuntBsD).DescrPtoRil
                    Libretto.LibGPS(BaseDaUsare).Matrice(CntAtt) = Libretto.LibLatLong(PuntBsD).Matrice
                    Libretto.LibGPS(BaseDaUsare).Pdop(CntAtt) = Libretto.LibLatLong(PuntBsD).PDop
                    Libretto.LibGPS(BaseDaUsare).Gdop(CntAtt) = Libretto.LibLatLong(PuntBsD).GDop
                    Libretto.LibGPS(BaseDaUsare).Hprec(CntAtt) = Libretto.LibLatLong(PuntBsD).HPrec
                    Libretto.LibGPS(BaseDaUsare).Vprec(CntAtt) = Libretto.LibLatLong(PuntBsD).VPrec
                    Libretto.LibGPS(BaseDaUsare).NSat(CntAtt) = Libretto.LibLatLong(PuntBsD).NSat
                    Libretto.LibGPS(BaseDaUsare).Qual(CntAtt) = Libretto.LibLatLong(PuntBsD).Qual
                    Libretto.LibGPS(BaseDaUsare).DataRil(CntAtt) = Libretto.LibLatLong(PuntBsD).DataRil
                    Libretto.LibGPS(BaseDaUsare).OraRil(CntAtt) = Libretto.LibLatLong(PuntBsD).OraRil
                    'Distruggo il punto lat/long
                    Libretto.LibLatLong(PuntBsD).NomePtoRil = ""
                End If
            Next PuntBsD
            PuntRet = 0
            For Punt1 = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(Punt1).NomePtoRil <> "" Then
                    PuntRet += 1
                    Libretto.LibLatLong(PuntRet) = Libretto.LibLatLong(Punt1)
                End If
            Next Punt1
            ReDim Preserve Libretto.LibLatLong(PuntRet)
        End If
    End Sub
    ''' <summary>
    ''' Turns the named lat/long point into the only GPS station. Every lat/long entry with exactly
    ''' that name is blanked, the first one supplies the base position with its antenna height
    ''' subtracted, and its date and time become both start and end when they parse. Returns False
    ''' and leaves LibGPS unchanged when the name is not found. E.g. a stored height of 217.00 with
    ''' antenna 1.80 places the base at 215.20.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(NomeB As String) As Boolean
        Dim Punt4 As Integer
        Dim BasePar As Integer
        Dim Co3DTmp As Co3D
        'Cerco il punto lat/long con quel nome e lo distruggo
        BasePar = 0
        For Punt4 = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(Punt4).NomePtoRil = NomeB Then
                If BasePar = 0 Then BasePar = Punt4
                Libretto.LibLatLong(Punt4).NomePtoRil = ""
            End If
        Next Punt4
        If BasePar = 0 Then
            Return False
        Else
            ' ReDim without Preserve drops any previous stations, and NomePtoRil gets one empty
            ' slot so later bound checks on it find an array.
            ReDim Libretto.LibGPS(1)
            ReDim Libretto.LibGPS(1).NomePtoRil(0)
            Libretto.LibGPS(1).NomeStaz = NomeB
            Libretto.LibGPS(1).Base_RTK = False
            Libretto.LibGPS(1).HBase = 0
            Libretto.LibGPS(1).DescrStaz = "Reference"
            Dim CalcoliGPS As New CalcGPS
            CalcoliGPS.GeograficheToGeocentriche(Libretto.LibLatLong(BasePar).LatPtoRil, Libretto.LibLatLong(BasePar).LongPtoRil,
                                                 Libretto.LibLatLong(BasePar).HEllPtoRil - Libretto.LibLatLong(BasePar).HAnt, 3,
                                                 Co3DTmp.x, Co3DTmp.y, Co3DTmp.z)
            Libretto.LibGPS(1).Geocentriche = Co3DTmp
            If IsDate(Libretto.LibLatLong(BasePar).DataRil) Then
                Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(BasePar).DataRil
                Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(BasePar).DataRil
            Else
                Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
                Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
            End If
            If IsDate(Libretto.LibLatLong(BasePar).OraRil) Then
                Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(BasePar).OraRil
                Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(BasePar).OraRil
            Else
                Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
                Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Unless some point already has [VRS] in its description, appends [VRS] to exactly one
    ''' description: the first named point of the first named station, or failing that the first
    ''' named lat/long point.
    ''' </summary>
    Private Sub AggiungiVRS()
        Dim Punt1 As Short
        Dim Punt2 As Short

        If VerificaPresenzaVRS() = True Then Exit Sub
        'Scansiono le stazioni
        For Punt1 = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(Punt1).NomeStaz.ToUpper <> "" Then
                'Verifico i punti
                For Punt2 = 1 To Libretto.LibGPS(Punt1).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(Punt1).NomePtoRil(Punt2) <> "" Then
                        Libretto.LibGPS(Punt1).DescrPtoRil(Punt2) = Libretto.LibGPS(Punt1).DescrPtoRil(Punt2) & "[VRS]"
                        Exit Sub
                    End If
                Next
            End If
        Next Punt1
        For Punt1 = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(Punt1).NomePtoRil <> "" Then
                Libretto.LibLatLong(Punt1).DescrPtoRil = Libretto.LibLatLong(Punt1).DescrPtoRil & "[VRS]"
                Exit Sub
            End If
        Next Punt1
    End Sub
    ''' <summary>
    ''' True when any named station point or named lat/long point contains [VRS] in its description,
    ''' compared in upper case.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        Dim Punt1 As Short
        Dim Punt2 As Short

        'Scansiono le stazioni
        For Punt1 = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(Punt1).NomeStaz.ToUpper <> "" Then
                'Verifico i punti
                For Punt2 = 1 To Libretto.LibGPS(Punt1).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(Punt1).NomePtoRil(Punt2) <> "" Then
                        If Libretto.LibGPS(Punt1).DescrPtoRil(Punt2).ToUpper.IndexOf("[VRS]") >= 0 Then
                            Return True
                        End If
                    End If
                Next
            End If
        Next Punt1
        For Punt1 = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(Punt1).NomePtoRil <> "" Then
                If Libretto.LibLatLong(Punt1).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then
                    Return True
                End If
            End If
        Next Punt1
        Return False
    End Function
    ''' <summary>
    ''' Cleans EntCAD and writes it as a text file. Blank vertex names are removed and Numv
    ''' recounted, entities with too few vertices for their Tipo get Tipo 0, and type-4 entities
    ''' with 6, 9, 12 or 15 vertices are split into three-vertex copies appended at the end. The
    ''' file begins with the number of kept entities, then for each one a ChrW(1)-separated header
    ''' line and one line per vertex.
    ''' </summary>
    Private Sub MemorizzaFileCAD(FileCAD As String)
        Dim Punt1 As Short
        Dim Punt2 As Short
        Dim PuntCont As Short
        Dim TemArr() As String
        Dim UbE As Integer
        UbE = EntCAD.GetUpperBound(0)

        ' The For limit is evaluated once, so copies appended below during the loop are not
        ' revisited by it.
        For Punt1 = 1 To UbE
            'Pulisco
            PuntCont = 0
            ' TemArr collects the non-blank vertex names from index 1, and ListPoint is rebuilt
            ' only when some were dropped. E.g. Numv 4 with one blank name ends with Numv 3.
            ReDim TemArr(EntCAD(Punt1).Numv)
            For Punt2 = 1 To EntCAD(Punt1).Numv
                If Not IsNothing(EntCAD(Punt1).ListPoint(Punt2)) Then
                    If EntCAD(Punt1).ListPoint(Punt2).Trim <> "" Then
                        PuntCont += 1
                        TemArr(PuntCont) = EntCAD(Punt1).ListPoint(Punt2)
                    End If
                End If
            Next Punt2
            If PuntCont <> EntCAD(Punt1).Numv Then
                ReDim EntCAD(Punt1).ListPoint(PuntCont)
                EntCAD(Punt1).Numv = PuntCont
                For Punt2 = 1 To PuntCont
                    EntCAD(Punt1).ListPoint(Punt2) = TemArr(Punt2)
                Next
            End If
            'Verifico se e corretto
            Select Case EntCAD(Punt1).Tipo
                ' Minimum vertices per type: 2 for types 1, 51 and 52, 3 for type 53, at least one
                ' for types 3 and 10; an entity below its minimum gets Tipo 0 and is not written.
                Case 1 'punto
                    If EntCAD(Punt1).Numv < 2 Then EntCAD(Punt1).Tipo = 0
                Case 3 'Circle
                    If EntCAD(Punt1).Numv = 0 Then EntCAD(Punt1).Tipo = 0
                ' Type 4 needs 3 vertices. With 6, 9, 12 or 15, each further group of three
                ' becomes a new entity copied from the original; any count above 3 then cuts the
                ' original to its first three. E.g. Numv 9 keeps vertices 1 to 3 and adds entities
                ' holding 4 to 6 and 7 to 9.
                Case 4 'Polilinea
                    If EntCAD(Punt1).Numv < 3 Then
                        EntCAD(Punt1).Tipo = 0
                    ElseIf EntCAD(Punt1).Numv > 3 Then
                        Select Case EntCAD(Punt1).Numv
                            Case 6 'DimV
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(3 + Punt2)
                                Next Punt2

                            Case 9 'DimV
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(3 + Punt2)
                                Next Punt2
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(6 + Punt2)
                                Next Punt2
                            Case 12 'DimV
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(3 + Punt2)
                                Next Punt2
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(6 + Punt2)
                                Next Punt2
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(9 + Punt2)
                                Next Punt2
                            Case 15 'DimV
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(3 + Punt2)
                                Next Punt2
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(6 + Punt2)
                                Next Punt2
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(9 + Punt2)
                                Next Punt2
                                UbE += 1
                                ReDim Preserve EntCAD(UbE)
                                EntCAD(UbE) = EntCAD(Punt1)
                                EntCAD(UbE).Numv = 3
                                ReDim EntCAD(UbE).ListPoint(3)
                                For Punt2 = 1 To 3
                                    EntCAD(UbE).ListPoint(Punt2) = EntCAD(Punt1).ListPoint(12 + Punt2)
                                Next Punt2
                        End Select
                        EntCAD(Punt1).Numv = 3
                        ReDim Preserve EntCAD(Punt1).ListPoint(3)
                    End If
                Case 8 'paline
                    ' Type 8 with exactly 2 vertices becomes type 1, and with fewer it is dropped.
                    If EntCAD(Punt1).Numv = 2 Then EntCAD(Punt1).Tipo = 1
                    If EntCAD(Punt1).Numv < 2 Then EntCAD(Punt1).Tipo = 0
                Case 10 'Face
                    If EntCAD(Punt1).Numv = 0 Then EntCAD(Punt1).Tipo = 0
                Case 51 'Superficie eliche
                    If EntCAD(Punt1).Numv < 2 Then EntCAD(Punt1).Tipo = 0
                Case 52 'Inquadramento
                    If EntCAD(Punt1).Numv < 2 Then EntCAD(Punt1).Tipo = 0
                Case 53 'Block
                    If EntCAD(Punt1).Numv < 3 Then EntCAD(Punt1).Tipo = 0
            End Select
        Next
        'creo il file
        Dim Cntr As Short
        ' Counting first lets the first line of the file give the number of entities actually
        ' written.
        Cntr = 0
        Dim UpB As Integer
        UpB = EntCAD.GetUpperBound(0)
        For Punt1 = 1 To UpB
            If EntCAD(Punt1).Tipo <> 0 Then
                Cntr += 1
            End If
        Next
        Using FileCadWriter = New StreamWriter(FileCAD, False, System.Text.Encoding.Default)
            FileCadWriter.WriteLine(Cntr.ToString.Trim)
            UpB = EntCAD.GetUpperBound(0)
            For Punt1 = 1 To UpB
                If EntCAD(Punt1).Tipo <> 0 Then
                    ' Header fields in order: ec, Tipo, idEnt, Layer, Stri, Colore, TipoLinea,
                    ' Flag, Dato1, Dato2 and Numv, joined by ChrW(1), with decimal commas in the
                    ' two data values turned into points.
                    FileCadWriter.WriteLine("ec" & ChrW(1) & EntCAD(Punt1).Tipo.ToString.Trim & ChrW(1) & EntCAD(Punt1).idEnt & ChrW(1) & EntCAD(Punt1).Layer & ChrW(1) & EntCAD(Punt1).Stri & ChrW(1) & _
                                        EntCAD(Punt1).Colore.ToString.Trim & ChrW(1) & EntCAD(Punt1).TipoLinea.ToString.Trim & ChrW(1) & _
                                        EntCAD(Punt1).Flag.ToString.Trim & ChrW(1) & EntCAD(Punt1).Dato1.ToString.Trim.Replace(",", ".") & ChrW(1) & _
                                        EntCAD(Punt1).Dato2.ToString.Trim.Replace(",", ".") & ChrW(1) & EntCAD(Punt1).Numv.ToString.Trim)
                    For Punt2 = 1 To EntCAD(Punt1).Numv
                        FileCadWriter.WriteLine(EntCAD(Punt1).ListPoint(Punt2))
                    Next Punt2
                End If
            Next Punt1
            FileCadWriter.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Formats with a VB format pattern, turns any decimal comma into a point and, when Campo is
    ''' nonzero, pads with spaces on the right up to Campo characters. E.g. 3.5 with 0.000 and Campo
    ''' 8 gives 3.500 followed by three spaces.
    ''' </summary>
    Private Function MyOutFormat(MyValue As Object, MyDecimal As String, Optional Campo As Integer = 0) As String
        Dim st1 As String
        st1 = Format(MyValue, MyDecimal)
        st1 = st1.Replace(",", ".")
        If Campo <> 0 Then
            If st1.Length < Campo Then
                st1 += Space(Campo - st1.Length)
            End If
        End If
        Return st1
    End Function
    ''' <summary>
    ''' Writes Libretto to FileTHR, overwriting it: fixed header tags, the reference parameters, the
    ''' picture folder when it exists, then one tagged block per station, GPS station, alignment,
    ''' XYZ point, lat/long point, level reading and framework point, and a closing origin line.
    ''' Point lines separate and end their fields with |, numbers use a point as decimal separator,
    ''' and entries with a blank name are skipped.
    ''' </summary>
    Private Sub CreaFileTHR()
        Dim PtoLib2 As Short
        Dim PunCou As Short
        Dim PuntC As Short
        Dim StringaScrivi As String

        'Creo il file
        Using FS As New StreamWriter(FileTHR, False, System.Text.Encoding.Default)
            'Scrivo il tipo di file
            FS.WriteLine("#titolo#")
            FS.WriteLine(Libretto.Titolo)
            FS.WriteLine("#loc#")
            ' The values after the #loc#, #tipo# and #angoli# tags are constants for this
            ' importer.
            FS.WriteLine("Nessuna")
            FS.WriteLine("#tipo#")
            FS.WriteLine("IZ")
            FS.WriteLine("#angoli#")
            FS.WriteLine("CENT")
            FS.WriteLine("#note#")
            ' Line breaks in the notes become ChrW(1) so the notes stay on the single line after
            ' their tag.
            FS.WriteLine(Libretto.Annotazioni.Replace(vbCrLf, ChrW(1)))
            'Se ho dei dati riferiti alle coordinate GPS li memorizzo
            FS.WriteLine("#rifgps#")
            ' The reference-frame values are written in this fixed order and stay at their
            ' defaults for this importer, since the database read does not set them.
            FS.WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
            FS.WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
            FS.WriteLine(Libretto.RifGPS.ToString.Trim)
            FS.WriteLine(Libretto.FusoUTM.ToString.Trim)
            FS.WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))
            FS.WriteLine("#falsaorigine#")
            FS.WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            FS.WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            ' The picture folder tag is written only when the folder exists, so an empty
            ' JobImgFolder leaves it out.
            If Directory.Exists(JobImgFolder) Then
                FS.WriteLine("#dirimg#")
                FS.WriteLine(JobImgFolder)
            End If

            'Scrivo le stazioni
            PunCou = Libretto.LibStaz.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.LibStaz(PuntC).NomeStaz = "" Then
                    FS.WriteLine("#stazione#")
                    FS.WriteLine(Libretto.LibStaz(PuntC).NomeStaz)
                    FS.WriteLine(Libretto.LibStaz(PuntC).HStaz.ToString.Trim.Replace(",", "."))
                    FS.WriteLine(Libretto.LibStaz(PuntC).DescrStaz)
                    'Scrivo i punti rilevati
                    For PtoLib2 = 1 To Libretto.LibStaz(PuntC).NomePtoRil.GetUpperBound(0)
                        If Not Libretto.LibStaz(PuntC).NomePtoRil(PtoLib2) = "" Then
                            StringaScrivi = Libretto.LibStaz(PuntC).NomePtoRil(PtoLib2) & "|" & Libretto.LibStaz(PuntC).AzimPtoRil(PtoLib2).ToString.Trim.Replace(",", ".") &
                                       "|" & Libretto.LibStaz(PuntC).ZenPtoRil(PtoLib2).ToString.Trim.Replace(",", ".") &
                                       "|" & Libretto.LibStaz(PuntC).DistPtoRil(PtoLib2).ToString.Trim.Replace(",", ".") &
                                       "|" & Libretto.LibStaz(PuntC).HPrPtoRil(PtoLib2).ToString.Trim.Replace(",", ".") &
                                       "|" & Libretto.LibStaz(PuntC).DescrPtoRil(PtoLib2) & "|" & Libretto.LibStaz(PuntC).CodePtoRil(PtoLib2) & "|"
                            FS.WriteLine(StringaScrivi)
                        End If
                    Next PtoLib2
                End If
            Next PuntC
            'Scrivo le stazioni gps
            PunCou = Libretto.LibGPS.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.LibGPS(PuntC).NomeStaz = "" Then
                    FS.WriteLine("#stazione_gps#")
                    FS.WriteLine(Libretto.LibGPS(PuntC).NomeStaz)
                    FS.WriteLine(Libretto.LibGPS(PuntC).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    FS.WriteLine(Libretto.LibGPS(PuntC).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    FS.WriteLine(Libretto.LibGPS(PuntC).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    FS.WriteLine(Libretto.LibGPS(PuntC).HBase.ToString.Trim.Replace(",", "."))
                    FS.WriteLine(Libretto.LibGPS(PuntC).DescrStaz)
                    ' Base_RTK True writes BAS and False writes RTK; the stations created in this
                    ' form all have it False.
                    If Libretto.LibGPS(PuntC).Base_RTK Then FS.WriteLine("BAS") Else FS.WriteLine("RTK")
                    ' Mono_Doppia is not set anywhere in this form, so its default False writes
                    ' L2.
                    If Libretto.LibGPS(PuntC).Mono_Doppia Then FS.WriteLine("L1") Else FS.WriteLine("L2")
                    ' The PDOP label and the 3.0 value are written as constants for every GPS
                    ' station.
                    FS.WriteLine("PDOP")
                    FS.WriteLine("3.0")
                    FS.WriteLine(Libretto.LibGPS(PuntC).DataInizio)
                    FS.WriteLine(Libretto.LibGPS(PuntC).OraInizio)
                    FS.WriteLine(Libretto.LibGPS(PuntC).DataFine)
                    FS.WriteLine(Libretto.LibGPS(PuntC).OraFine)
                    'Scrivo i punti rilevati
                    For PtoLib2 = 1 To Libretto.LibGPS(PuntC).NomePtoRil.GetUpperBound(0)
                        If Not Libretto.LibGPS(PuntC).NomePtoRil(PtoLib2) = "" Then
                            ' Missing or blank dates and times on a point are filled with the
                            ' current ones, and the filled value is stored back into Libretto as
                            ' well as written.
                            If IsNothing(Libretto.LibGPS(PuntC).DataRil(PtoLib2)) Then
                                Libretto.LibGPS(PuntC).DataRil(PtoLib2) = Format(Now, "dd/MM/yyyy")
                            ElseIf Libretto.LibGPS(PuntC).DataRil(PtoLib2).Trim = "" Then
                                Libretto.LibGPS(PuntC).DataRil(PtoLib2) = Format(Now, "dd/MM/yyyy")
                            End If
                            If IsNothing(Libretto.LibGPS(PuntC).OraRil(PtoLib2)) Then
                                Libretto.LibGPS(PuntC).OraRil(PtoLib2) = Format(Now, "HH:mm:ss")
                            ElseIf Libretto.LibGPS(PuntC).OraRil(PtoLib2).Trim = "" Then
                                Libretto.LibGPS(PuntC).OraRil(PtoLib2) = Format(Now, "HH:mm:ss")
                            End If
                            ' GPS point line fields: name, baseline x, y and z, antenna height,
                            ' description, code, matrix, PDOP and GDOP with three decimals,
                            ' horizontal and vertical precision with four, satellites, quality,
                            ' date and time. E.g. a horizontal precision of 0.015 is written as
                            ' 0.0150.
                            StringaScrivi = Libretto.LibGPS(PuntC).NomePtoRil(PtoLib2) & "|" &
                                       (Libretto.LibGPS(PuntC).BaselinePtoRil(PtoLib2).x.ToString.Trim.Replace(",", ".")) &
                                       "|" & (Libretto.LibGPS(PuntC).BaselinePtoRil(PtoLib2).y.ToString.Trim.Replace(",", ".")) &
                                       "|" & (Libretto.LibGPS(PuntC).BaselinePtoRil(PtoLib2).z.ToString.Trim.Replace(",", ".")) &
                                       "|" & (Libretto.LibGPS(PuntC).HAntenna(PtoLib2).ToString.Trim.Replace(",", ".")) & "|" & (Libretto.LibGPS(PuntC).DescrPtoRil(PtoLib2)) &
                                        "|" & (Libretto.LibGPS(PuntC).CodePtoRil(PtoLib2)) & "|" &
                                        (Libretto.LibGPS(PuntC).Matrice(PtoLib2)) & "|" & (MyOutFormat(Libretto.LibGPS(PuntC).Pdop(PtoLib2), "0.000")) & "|" &
                                        (MyOutFormat(Libretto.LibGPS(PuntC).Gdop(PtoLib2), "0.000")) & "|" &
                                        (MyOutFormat(Libretto.LibGPS(PuntC).Hprec(PtoLib2), "0.0000")) & "|" &
                                        (MyOutFormat(Libretto.LibGPS(PuntC).Vprec(PtoLib2), "0.0000")) & "|" &
                                        (MyOutFormat(Libretto.LibGPS(PuntC).NSat(PtoLib2), "0")) & "|" &
                                        (MyOutFormat(Libretto.LibGPS(PuntC).Qual(PtoLib2), "0")) & "|" &
                                        (Libretto.LibGPS(PuntC).DataRil(PtoLib2)) & "|" &
                                        (Libretto.LibGPS(PuntC).OraRil(PtoLib2)) & "|"

                            FS.WriteLine(StringaScrivi)
                        End If
                    Next PtoLib2
                End If
            Next PuntC
            'Scrivo gli allineamenti
            PunCou = Libretto.LibAllin.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.LibAllin(PuntC).PtoStart = "" Then
                    FS.WriteLine("#allineamento#")
                    FS.WriteLine("allin" & "|" & Libretto.LibAllin(PuntC).PtoStart & "|" & Libretto.LibAllin(PuntC).PtoEnd & "|" & Libretto.LibAllin(PuntC).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                    ' The *S* prefix on the description line marks an alignment whose Strumentale
                    ' flag is set.
                    If Libretto.LibAllin(PuntC).Strumentale Then
                        FS.WriteLine("*S*" & Libretto.LibAllin(PuntC).DescrAllin)
                    Else
                        FS.WriteLine(Libretto.LibAllin(PuntC).DescrAllin)
                    End If
                    For PtoLib2 = 1 To Libretto.LibAllin(PuntC).NomePtoRil.GetUpperBound(0)
                        If Not Libretto.LibAllin(PuntC).NomePtoRil(PtoLib2) = "" Then
                            StringaScrivi = Libretto.LibAllin(PuntC).NomePtoRil(PtoLib2) & "|" &
                                        Libretto.LibAllin(PuntC).Distanza(PtoLib2).ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibAllin(PuntC).Squadro(PtoLib2).ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibAllin(PuntC).DescrPtoRil(PtoLib2) & "|" & Libretto.LibAllin(PuntC).CodePtoRil(PtoLib2) & "|"

                            FS.WriteLine(StringaScrivi)
                        End If
                    Next PtoLib2
                End If
            Next PuntC
            'scrivo le coordinate x,y,z
            PunCou = Libretto.LibXYZ.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.LibXYZ(PuntC).NomePtoRil = "" Then
                    ' The #passnoto# tag precedes every single XYZ point line rather than a block
                    ' of them.
                    FS.WriteLine("#passnoto#")
                    StringaScrivi = Libretto.LibXYZ(PuntC).NomePtoRil & "|" &
                                        Libretto.LibXYZ(PuntC).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibXYZ(PuntC).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibXYZ(PuntC).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibXYZ(PuntC).DescrPtoRil & "|" & Libretto.LibXYZ(PuntC).CodePtoRil & "|"
                    FS.WriteLine(StringaScrivi)
                End If
            Next PuntC
            'scrivo le coordinate lat long
            PunCou = Libretto.LibLatLong.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.LibLatLong(PuntC).NomePtoRil = "" Then
                    ' The #passll# tag likewise precedes each lat/long line, and missing dates and
                    ' times are filled and stored back as for GPS points.
                    FS.WriteLine("#passll#")
                    If IsNothing(Libretto.LibLatLong(PuntC).DataRil) Then
                        Libretto.LibLatLong(PuntC).DataRil = Format(Now, "dd/MM/yyyy")
                    ElseIf Libretto.LibLatLong(PuntC).DataRil.Trim = "" Then
                        Libretto.LibLatLong(PuntC).DataRil = Format(Now, "dd/MM/yyyy")
                    End If
                    If IsNothing(Libretto.LibLatLong(PuntC).OraRil) Then
                        Libretto.LibLatLong(PuntC).OraRil = Format(Now, "HH:mm:ss")
                    ElseIf Libretto.LibLatLong(PuntC).OraRil.Trim = "" Then
                        Libretto.LibLatLong(PuntC).OraRil = Format(Now, "HH:mm:ss")
                    End If
                    ' Lat/long line order differs from the GPS point line: GDOP comes after the
                    ' two precisions, and the matrix after the satellite count; values are written
                    ' with ToString rather than a fixed number of decimals.
                    StringaScrivi = Libretto.LibLatLong(PuntC).NomePtoRil & "|" &
                                        Libretto.LibLatLong(PuntC).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).HAnt.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).DescrPtoRil & "|" &
                                        Libretto.LibLatLong(PuntC).CodePtoRil & "|" &
                                        Libretto.LibLatLong(PuntC).PDop.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).HPrec.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).VPrec.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).GDop.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).NSat.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).Matrice & "|" &
                                        Libretto.LibLatLong(PuntC).Qual.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.LibLatLong(PuntC).DataRil & "|" &
                                        Libretto.LibLatLong(PuntC).OraRil & "|"
                    FS.WriteLine(StringaScrivi)
                End If
            Next PuntC
            PunCou = Libretto.LibLivell.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.LibLivell(PuntC).NomePtoOss = "" Then
                    FS.WriteLine("#livello#")
                    ' Level line: station point, instrument height, observed point and reading;
                    ' entries are skipped when the observed name is blank.
                    StringaScrivi = Libretto.LibLivell(PuntC).NomePtoStaz & "|" &
                                    Libretto.LibLivell(PuntC).HLivello.ToString.Trim.Replace(",", ".") & "|" &
                                    Libretto.LibLivell(PuntC).NomePtoOss & "|" &
                                    Libretto.LibLivell(PuntC).Lettura.ToString.Trim.Replace(",", ".") & "|"

                    FS.WriteLine(StringaScrivi)
                End If
            Next PuntC

            PunCou = Libretto.Inquadramenti.GetUpperBound(0)
            For PuntC = 1 To PunCou
                If Not Libretto.Inquadramenti(PuntC).NomePto = "" Then
                    ' Each framework point produces two tagged lines, the plane coordinates under
                    ' #ptorxy# and the height under #ptorz#.
                    FS.WriteLine("#ptorxy#")
                    StringaScrivi = Libretto.Inquadramenti(PuntC).NomePto & "|" &
                                        Libretto.Inquadramenti(PuntC).PosPto.x.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.Inquadramenti(PuntC).PosPto.y.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.Inquadramenti(PuntC).DescrPto & "|"
                    FS.WriteLine(StringaScrivi)
                    FS.WriteLine("#ptorz#")
                    StringaScrivi = Libretto.Inquadramenti(PuntC).NomePto & "|" &
                                        Libretto.Inquadramenti(PuntC).PosPto.z.ToString.Trim.Replace(",", ".") & "|" &
                                        Libretto.Inquadramenti(PuntC).DescrPto & "|"
                    FS.WriteLine(StringaScrivi)
                End If
            Next PuntC

            FS.WriteLine("#origine#")
            ' The origin block is always written as three zeros.
            StringaScrivi = "|" & "0" & "|" & "0" & "|" & "0" & "|"
            FS.WriteLine(StringaScrivi)
            FS.Close()
        End Using
        Cursor.Current = Cursors.Default
    End Sub
    '* Gestione opzioni salvate
    Private Sub SalvaOpzioni()
        ' The four check boxes are stored in memory first and then saved to the settings file in
        ' one write.
        ConfigManager.SetSettingOnMemory("HiSurveyOpCoord", OpPuntiHS.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("HiSurveyOpDoppie", OpElimDoppie.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("HiSurveyOpImg", OpImpImg.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("HiSurveyOpElabAuto", OpElabLib.Checked.ToString.Trim)
        ConfigManager.SaveFileSetting()
    End Sub
    Private Sub CaricaOpzioni()
        ' Defaults turn on local points, duplicate removal and picture import, and leave automatic
        ' processing off.
        OpPuntiHS.Checked = CBool(ConfigManager.GetSetting("HiSurveyOpCoord", "True"))
        OpElimDoppie.Checked = CBool(ConfigManager.GetSetting("HiSurveyOpDoppie", "True"))
        OpImpImg.Checked = CBool(ConfigManager.GetSetting("HiSurveyOpImg", "True"))
        OpElabLib.Checked = CBool(ConfigManager.GetSetting("HiSurveyOpElabAuto", "False"))
    End Sub
    '****************************
    'Routine che verifica e corregge
    'descrizioni e codici
    '****************************
    Private Sub VerificaDescrizCode()
        ' Makes every description and code safe to write as one pipe-separated field: missing
        ' texts get a placeholder (Stazione for stations, Allineamento for alignments, _ for
        ' points), and CR, LF and | become _. CR LF is replaced before the single characters, so a
        ' pair becomes one underscore; e.g. wall|corner becomes wall_corner. Only named entries
        ' are touched.
        Dim Punt1 As Short
        Dim Punt2 As Short

        'Verifico le stazioni
        For Punt1 = 1 To Libretto.LibStaz.GetUpperBound(0)
            If Not Libretto.LibStaz(Punt1).NomeStaz = "" Then
                If IsNothing(Libretto.LibStaz(Punt1).DescrStaz) Then Libretto.LibStaz(Punt1).DescrStaz = "Stazione"
                Libretto.LibStaz(Punt1).DescrStaz = Libretto.LibStaz(Punt1).DescrStaz.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                For Punt2 = 1 To Libretto.LibStaz(Punt1).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibStaz(Punt1).NomePtoRil(Punt2) = "" Then
                        If IsNothing(Libretto.LibStaz(Punt1).DescrPtoRil(Punt2)) Then Libretto.LibStaz(Punt1).DescrPtoRil(Punt2) = "_"
                        Libretto.LibStaz(Punt1).DescrPtoRil(Punt2) = Libretto.LibStaz(Punt1).DescrPtoRil(Punt2).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        If IsNothing(Libretto.LibStaz(Punt1).CodePtoRil(Punt2)) Then Libretto.LibStaz(Punt1).CodePtoRil(Punt2) = "_"
                        Libretto.LibStaz(Punt1).CodePtoRil(Punt2) = Libretto.LibStaz(Punt1).CodePtoRil(Punt2).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    End If
                Next Punt2
            End If
        Next Punt1

        'Verifico le stazioni
        For Punt1 = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Not Libretto.LibGPS(Punt1).NomeStaz = "" Then
                If IsNothing(Libretto.LibGPS(Punt1).DescrStaz) Then Libretto.LibGPS(Punt1).DescrStaz = "Stazione"
                Libretto.LibGPS(Punt1).DescrStaz = Libretto.LibGPS(Punt1).DescrStaz.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                For Punt2 = 1 To Libretto.LibGPS(Punt1).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibGPS(Punt1).NomePtoRil(Punt2) = "" Then
                        If IsNothing(Libretto.LibGPS(Punt1).DescrPtoRil(Punt2)) Then Libretto.LibGPS(Punt1).DescrPtoRil(Punt2) = "_"
                        Libretto.LibGPS(Punt1).DescrPtoRil(Punt2) = Libretto.LibGPS(Punt1).DescrPtoRil(Punt2).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        If IsNothing(Libretto.LibGPS(Punt1).CodePtoRil(Punt2)) Then Libretto.LibGPS(Punt1).CodePtoRil(Punt2) = "_"
                        Libretto.LibGPS(Punt1).CodePtoRil(Punt2) = Libretto.LibGPS(Punt1).CodePtoRil(Punt2).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    End If
                Next Punt2
            End If
        Next Punt1

        'Verifico gli allineamenti
        For Punt1 = 1 To Libretto.LibAllin.GetUpperBound(0)
            If Not Libretto.LibAllin(Punt1).PtoStart = "" Then
                If IsNothing(Libretto.LibAllin(Punt1).DescrAllin) Then Libretto.LibAllin(Punt1).DescrAllin = "Allineamento"
                Libretto.LibAllin(Punt1).DescrAllin = Libretto.LibAllin(Punt1).DescrAllin.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                For Punt2 = 1 To Libretto.LibAllin(Punt1).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibAllin(Punt1).NomePtoRil(Punt2) = "" Then
                        If IsNothing(Libretto.LibAllin(Punt1).DescrPtoRil(Punt2)) Then Libretto.LibAllin(Punt1).DescrPtoRil(Punt2) = "_"
                        Libretto.LibAllin(Punt1).DescrPtoRil(Punt2) = Libretto.LibAllin(Punt1).DescrPtoRil(Punt2).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        If IsNothing(Libretto.LibAllin(Punt1).CodePtoRil(Punt2)) Then Libretto.LibAllin(Punt1).CodePtoRil(Punt2) = "_"
                        Libretto.LibAllin(Punt1).CodePtoRil(Punt2) = Libretto.LibAllin(Punt1).CodePtoRil(Punt2).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    End If
                Next Punt2
            End If
        Next Punt1

        'Verifico i passnoto
        For Punt1 = 1 To Libretto.LibXYZ.GetUpperBound(0)
            If Not Libretto.LibXYZ(Punt1).NomePtoRil = "" Then
                If IsNothing(Libretto.LibXYZ(Punt1).DescrPtoRil) Then Libretto.LibXYZ(Punt1).DescrPtoRil = "_"
                Libretto.LibXYZ(Punt1).DescrPtoRil = Libretto.LibXYZ(Punt1).DescrPtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                If IsNothing(Libretto.LibXYZ(Punt1).CodePtoRil) Then Libretto.LibXYZ(Punt1).CodePtoRil = "_"
                Libretto.LibXYZ(Punt1).CodePtoRil = Libretto.LibXYZ(Punt1).CodePtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
            End If
        Next Punt1

        'Verifico i passll
        For Punt1 = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Not Libretto.LibLatLong(Punt1).NomePtoRil = "" Then
                If IsNothing(Libretto.LibLatLong(Punt1).DescrPtoRil) Then Libretto.LibLatLong(Punt1).DescrPtoRil = "_"
                Libretto.LibLatLong(Punt1).DescrPtoRil = Libretto.LibLatLong(Punt1).DescrPtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                If IsNothing(Libretto.LibLatLong(Punt1).CodePtoRil) Then Libretto.LibLatLong(Punt1).CodePtoRil = "_"
                Libretto.LibLatLong(Punt1).CodePtoRil = Libretto.LibLatLong(Punt1).CodePtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
            End If
        Next Punt1

        'Verifico gli inquadramenti
        For Punt1 = 1 To Libretto.Inquadramenti.GetUpperBound(0)
            If Not Libretto.Inquadramenti(Punt1).NomePto = "" Then
                If IsNothing(Libretto.Inquadramenti(Punt1).DescrPto) Then Libretto.Inquadramenti(Punt1).DescrPto = "_"
                Libretto.Inquadramenti(Punt1).DescrPto = Libretto.Inquadramenti(Punt1).DescrPto.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
            End If
        Next Punt1
    End Sub
    ''' <summary>
    ''' Reports whether the reader has a column with this name by trying to read it; any exception
    ''' from the read gives False.
    ''' </summary>
    Private Function RecordOK(dr As SQLiteDataReader, StriRec As String) As Boolean
        Try
            Dim val1 = dr(StriRec)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes one line per point with a non-blank Risorsa, name and picture path joined by ChrW(1);
    ''' when no line was written the empty file is deleted so it is left only when resources exist.
    ''' </summary>
    Private Sub MemorizzaFileRisorse(PuntiGPS() As PuntoGPS, FileRes As String)
        'Memorizzo su un file tutti i punti che hanno risorse associate
        Dim Punt1 As Short
        Dim RisOk As Boolean = False

        Using FileRis = New StreamWriter(FileRes, False, System.Text.Encoding.Default)

            For Punt1 = 1 To PuntiGPS.GetUpperBound(0)
                If Not IsNothing(PuntiGPS(Punt1).Risorsa) Then
                    If PuntiGPS(Punt1).Risorsa.Trim <> "" Then
                        FileRis.WriteLine(PuntiGPS(Punt1).Nome & ChrW(1) & PuntiGPS(Punt1).Risorsa)
                        RisOk = True
                    End If
                End If
            Next Punt1
            FileRis.Close()
        End Using
        If RisOk = False Then
            If File.Exists(FileRes) Then File.Delete(FileRes)
        End If
    End Sub

#Region "Form Translate"
    ''' <summary>
    ''' Translates the form title and, recursively through TraduciControlli, the texts of its
    ''' controls via TradGlob.TraduciDaMemoria; the loop below also handles tool strips and menu
    ''' items found directly among the top-level controls.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)

        If TypeOf Me Is Form Then
            For Each ctl In Me.Controls
                If TypeOf ctl Is ToolStrip Then
                    TraduciToolStrip(CType(ctl, ToolStrip))
                End If

                If TypeOf ctl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True applies the first matching type; only the listed control types have their
    ''' Text translated, while children are visited for every control that has any.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctl As Control In controls
            Select Case True
                Case TypeOf ctl Is Button
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is Label
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is CheckBox
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is RadioButton
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is TabPage
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is GroupBox
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is ToolStrip
                    TraduciToolStrip(CType(ctl, ToolStrip))
            End Select

            If ctl.HasChildren Then
                TraduciControlli(ctl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buttons, labels and drop-down buttons get both text and tooltip translated; menu items get
    ''' their text translated before their sub-items are walked.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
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
    ''' Walks nested drop-down items recursively, translating text and tooltip at every level.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translates each item of a drop-down button and descends into any menu items it contains.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub
#End Region

End Class
