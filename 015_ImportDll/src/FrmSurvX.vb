' Imports a survey project stored as an SQLite .pd database, taken either from a portable MTP
' device through the MediaDevices library or from a local file, converts its points into the
' in-memory field book Libretto, and writes that book to the text archive named by FileTHR. On the
' device path the three panels lead from device to storage to project list. ImportaFile copies the
' chosen project and its SQLite companion files into ThpTempDir. Importa_KolidaSurvXdatabase then
' reads the Point, GPSCoordinate, Covariance, ImageRemark and CoordinateSystemDetail tables into a
' PuntoGPS array and splits it into GPS stations with baselines, latitude/longitude points and
' local XYZ points. VerificaDescrizCode must run before CreaFileTHR, because the archive is
' line-based and pipe-delimited, and it scrubs line breaks and pipes from the free-text fields.
' ThpTempDir and FileTHR must be set before an import; FileTHR, ElabAuto and JobImgFolder carry
' the results once the form hides itself.
Imports NorbeRix.ClassiCAD
Imports NorbeRix.ThDatabase
Imports MediaDevices
Imports System.Data.SQLite
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate
Imports ConfigLib.ConfigManager


''' <summary>
''' The form never closes itself: both import buttons end with Hide after a successful import, and
''' BtnClose does the same, so its public properties stay readable afterwards. BtnClose empties
''' FileTHR, so an empty path after the dialog means no archive was written. The option checkboxes
''' are restored on Load and saved on every Deactivate.
''' </summary>
Public Class FrmSurvX

#Region "Variabili private"
    'array delle entità lette
    Dim Libretto As LibrettoMisureTot
    ''' <summary>
    ''' CAD entities read by MemorizzaFileCAD, 1-based like the other arrays. The import resets it
    ''' to a single empty slot 0, so with no entities added the CAD writer would emit only a zero
    ''' count.
    ''' </summary>
    Dim EntCAD() As EntitaCAD
    ''' <summary>
    ''' Result buffer of estrai: each call replaces it with the pieces of the split string, so it
    ''' must be read right after the call. VerificaMatrice declares its own local StrEstr, which
    ''' hides this field inside that method.
    ''' </summary>
    Dim StrEstr() As String

    ' legato alla lettura rilievi da tablet con SurveyPad
    Dim ListLavoriSurvX() As MediaFileInfo
    ''' <summary>
    ''' Language code read once in the constructor and passed to every TradGlob.Traduci call for
    ''' message boxes and step instructions.
    ''' </summary>
    Private striLingua As String

    ''' <summary>
    ''' Destination of CreaFileTHR; the file at this path is overwritten on every successful import.
    ''' </summary>
    Private _FileTHR As String
    ''' <summary>
    ''' Local folder where ImportaFile writes survx_project.pd and its -journal, -shm and -wal
    ''' companions, replacing those left by any previous import.
    ''' </summary>
    Private _ThpTempDir As String
    ''' <summary>
    ''' Copy of OpElabLib.Checked, taken only at the end of a successful import.
    ''' </summary>
    Private _ElabAuto As Boolean

    ''' <summary>
    ''' Folder chosen for point images. The dialog sets it to empty on cancel. An empty value skips
    ''' image extraction and, because Directory.Exists fails on it, also skips the #dirimg# section
    ''' of the archive.
    ''' </summary>
    Private _JobImgFolder As String
    ''' <summary>
    ''' Three-component vector reused for local East/North/Height, geocentric X/Y/Z and baseline
    ''' differences between a point and its station.
    ''' </summary>
    Private Structure Co3D
        Public x As Double
        Public y As Double
        Public z As Double
    End Structure
    ''' <summary>
    ''' Plane pair, used only for the false origin written after #falsaorigine#.
    ''' </summary>
    Private Structure Co2D
        Public x As Double
        Public y As Double
    End Structure
    ''' <summary>
    ''' One CAD entity for MemorizzaFileCAD. ListPoint is 1-based with Numv used entries. A Tipo of
    ''' 0 marks an entity that is left out of both the output and its count.
    ''' </summary>
    Private Structure EntitaCAD
        Public Tipo As Short            ' tipo di entità (Polilinea - Cerchio - Punti - 3dFace etc....)
        Public idEnt As String
        Public Numv As Short            ' numero dei vertici
        Public ListPoint() As String    ' lista dei punti dell'entità
        Public Flag As Short
        Public Stri As String
        Public Layer As String
        Public Colore As Short
        Public TipoLinea As Short
        ''' <summary>
        ''' Two numeric extras written after the flag, with any decimal comma replaced by a dot.
        ''' </summary>
        Public Dato1 As Single
        Public Dato2 As Single
    End Structure
    'info per selezione file
    Private Structure Formati
        Public NomeFormato As String
        Public FileEsempio As String
        Public Filter As String
        Public id As Short
        Public DirHelp As String
        Public OpAgg1 As String
        Public OpAgg2 As String
        Public OpAgg3 As String
        Public OpAgg4 As String
        Public OpAgg5 As String
        Public OpAgg6 As String
        Public OpAgg7 As String
        Public OpEsp As Short
        Public Tipo As Short            ' 0= DXF area stazione  1= DXF allineamento
    End Structure
    ''' <summary>
    ''' Working record for one row of the Point table, later enriched from GPSCoordinate, Covariance
    ''' and ImageRemark. PtoId1 holds the GPSID column and is the join key for GPSCoordinate and
    ''' Covariance. PtoId2 holds the ID column and is the join key for ImageRemark. Nome is trimmed
    ''' and uppercased so that later name comparisons agree.
    ''' </summary>
    Private Structure PuntoGPS
        Public Nome As String
        ''' <summary>
        ''' Lat and Lon are stored in radians (degrees times PI/180) as soon as they are read, and
        ''' stay in radians all the way to the archive.
        ''' </summary>
        Public Lat As Double
        Public Lon As Double
        Public H_Ell As Single
        ''' <summary>
        ''' Local East, North and Height from the Point table; any non-zero component makes the
        ''' point a candidate for LibXYZ.
        ''' </summary>
        Public PosLoc As Co3D
        Public Descr As String
        Public Code As String
        Public H_Ant As Single
        ''' <summary>
        ''' Sized 0 to 6 for every point; only indices 1 to 6 are used, in the order xx, xy, xz, yy,
        ''' yz, zz that matches the Covariance columns.
        ''' </summary>
        Public MatrixVarCov() As Single
        ''' <summary>
        ''' Uppercased name of the base the point was measured from. It is emptied when the base
        ''' position is incomplete, which sends the point to the latitude/longitude list instead of
        ''' to a station.
        ''' </summary>
        Public Reference As String
        ''' <summary>
        ''' Geocentric X, Y, Z of the base, computed from the base latitude, longitude and altitude
        ''' in the GPSCoordinate row.
        ''' </summary>
        Public PosBase As Co3D
        Public V_Prec As Single
        Public H_Prec As Single
        Public Pdop As Single
        Public Gdop As Single
        Public NSat As Short
        ''' <summary>
        ''' Solution quality: 7 for points with no GPSCoordinate row; otherwise 4 fixed, 5 float, 2
        ''' DGNSS, 1 single, and 0 for PPP or any other state.
        ''' </summary>
        Public Qual As Short
        Public DateTime As String
        Public TipoPunto As Short
        Public PtoId1 As String
        Public PtoId2 As String
        Public DataRil As String
        Public OraRil As String
        Public Risorsa As String
    End Structure

    'definizione della struttura del libretto
    'libreto relativo alle stazioni Total Station
    Private Structure LibrettoTPS
        ''' <summary>
        ''' Total-station setup. The per-point arrays are parallel and share the same 1-based index,
        ''' and CreaFileTHR writes one line per named entry.
        ''' </summary>
        Public NomeStaz As String
        Public HStaz As Single
        Public DescrStaz As String
        Public NomePtoRil() As String
        Public AzimPtoRil() As Single
        Public ZenPtoRil() As Single
        Public DistPtoRil() As Single
        Public HPrPtoRil() As Single
        Public DescrPtoRil() As String
        Public CodePtoRil() As String
    End Structure
    'libreto relativo alle stazioni gps
    Private Structure LibrettoGPS
        ''' <summary>
        ''' GPS base station with its measured points. The per-point arrays from NomePtoRil to
        ''' OraRil are parallel and indexed from 1. Every place that adds a point grows all fourteen
        ''' together with ReDim Preserve, so they always have the same length.
        ''' </summary>
        Public NomeStaz As String
        Public HBase As Single
        Public DescrStaz As String
        ''' <summary>
        ''' Geocentric position of the station. Each BaselinePtoRil entry is the point's geocentric
        ''' position minus this one, so it must be set before points are attached.
        ''' </summary>
        Public Geocentriche As Co3D
        Public DataInizio As String
        Public OraInizio As String
        Public DataFine As String
        Public OraFine As String
        ''' <summary>
        ''' True writes BAS in the archive and False writes RTK; every station created in this
        ''' importer sets it to False.
        ''' </summary>
        Public Base_RTK As Boolean
        ''' <summary>
        ''' True writes L1 and False writes L2; this importer leaves it False, so stations come out
        ''' as L2.
        ''' </summary>
        Public Mono_Doppia As Boolean
        Public NomePtoRil() As String
        Public BaselinePtoRil() As Co3D
        Public HAntenna() As Single
        Public DescrPtoRil() As String
        Public CodePtoRil() As String
        ''' <summary>
        ''' Six comma-separated variance/covariance terms with dot decimals, in the form produced by
        ''' VerificaMatrice.
        ''' </summary>
        Public Matrice() As String
        Public Pdop() As Single
        Public Gdop() As Single
        Public Hprec() As Single
        Public Vprec() As Single
        Public NSat() As Short
        Public Qual() As Short
        Public DataRil() As String
        Public OraRil() As String
    End Structure
    'libreto relativo agli allineamenti
    Private Structure LibrettoAllin
        ''' <summary>
        ''' Alignment record written under #allineamento#: a line with start point, end point and
        ''' angle correction, a description line, then one line per point.
        ''' </summary>
        Public PtoStart As String
        Public PtoEnd As String
        Public AngCorr As Single
        Public DescrAllin As String
        Public Strumentale As Boolean
        Public NomePtoRil() As String
        Public Distanza() As Single
        Public Squadro() As Single
        Public DescrPtoRil() As String
        Public CodePtoRil() As String
    End Structure
    'libretto di punti noti rilevati da file checkpoint
    Private Structure LibrettoXYZ
        ''' <summary>
        ''' Known point in local coordinates, written under #passnoto#.
        ''' </summary>
        Public NomePtoRil As String
        Public PosPtoRil As Co3D
        Public DescrPtoRil As String
        Public CodePtoRil As String
    End Structure

    'libretto di punti rilevati in latitudine e longitudine
    Private Structure LibrettoLatLong
        ''' <summary>
        ''' Point kept as latitude/longitude in radians plus ellipsoid height, written under
        ''' #passll#. Every loop over this array treats a row with an empty name as deleted.
        ''' </summary>
        Public NomePtoRil As String
        Public LatPtoRil As Double
        Public LongPtoRil As Double
        ''' <summary>
        ''' Ellipsoid height as read. The antenna height is held separately in HAnt and is
        ''' subtracted only when the point is turned into a base by AggiungiBaseDaLatLong.
        ''' </summary>
        Public HEllPtoRil As Single
        Public HAnt As Single
        Public DescrPtoRil As String
        Public CodePtoRil As String
        Public PDop As Single
        Public GDop As Single
        Public HPrec As Single
        Public VPrec As Single
        Public Matrice As String
        Public NSat As Short
        Public Qual As Short
        Public DataRil As String
        Public OraRil As String
    End Structure
    'libretto relativo ai punti di livellazione..
    Private Structure LibrettoLivell
        ''' <summary>
        ''' Levelling reading written under #livello#; a row is skipped when the observed point has
        ''' no name.
        ''' </summary>
        Public NomePtoStaz As String
        Public NomePtoOss As String
        Public HLivello As Single
        Public Lettura As Single
    End Structure
    'libretto relativo agli inquadramenti
    Private Structure LibrettoInquadramenti
        ''' <summary>
        ''' Control point that CreaFileTHR writes twice: its plan position under #ptorxy# and its
        ''' height under #ptorz#.
        ''' </summary>
        Public NomePto As String
        Public PosPto As Co3D
        Public DescrPto As String
    End Structure
    'libretto completo di tutti gli elementi precedenti
    Private Structure LibrettoMisureTot
        ''' <summary>
        ''' Complete field book. The import creates every array field with a single empty slot 0 and
        ''' fills it from index 1, so loops from 1 to GetUpperBound(0) do nothing when the list is
        ''' empty.
        ''' </summary>
        Public Titolo As String
        Public Annotazioni As String
        Public LibGPS() As LibrettoGPS
        Public LibStaz() As LibrettoTPS
        Public LibAllin() As LibrettoAllin
        Public LibLatLong() As LibrettoLatLong
        Public LibXYZ() As LibrettoXYZ
        Public LibLivell() As LibrettoLivell
        Public Inquadramenti() As LibrettoInquadramenti
        Public DataOra As String
        ''' <summary>
        ''' Reference-system code chosen from the ellipsoid and projection names in
        ''' CoordinateSystemDetail; 0 when the names are not recognised.
        ''' </summary>
        Public TipoTrasfGPS As Short
        ''' <summary>
        ''' Seven transformation parameters, written in this order after the rotation in the
        ''' #rifgps# block.
        ''' </summary>
        Public Param1 As Double
        Public Param2 As Double
        Public Param3 As Double
        Public Param4 As Double
        Public Param5 As Double
        Public Param6 As Double
        Public Param7 As Double
        Public FusoUTM As Short
        Public RifGPS As Short
        Public TipoAltiGPS As Short
        Public OndulMedia As Single
        Public FattScala As Double
        Public Traslazione As Co3D
        Public Rotazione As Double
        ''' <summary>
        ''' False origin written under #falsaorigine#.
        ''' </summary>
        Public FalsaOrigine As Co2D
    End Structure
#End Region

#Region "Start UP"
    ''' <summary>
    ''' TraduciInterfaccia must come after InitializeComponent, because it walks the controls that
    ''' call creates. striLingua is filled first, so message boxes have a language from the start.
    ''' </summary>
    Public Sub New()

        'carico la lingua corrente
        striLingua = GetSetting("Language", "ITA")

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'traduzione automatica della maschera
        TraduciInterfaccia()

    End Sub

    ''' <summary>
    ''' Set before showing the form. After the form hides, an empty value means the user closed it
    ''' without importing.
    ''' </summary>
    Public Property FileTHR() As String
        Get
            Return _FileTHR
        End Get
        Set(ByVal value As String)
            _FileTHR = value
        End Set
    End Property
    ''' <summary>
    ''' Must name an existing, writable folder before the device import, because ImportaFile builds
    ''' its file paths by appending to it without checking.
    ''' </summary>
    Public Property ThpTempDir() As String
        Get
            Return _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property
    ''' <summary>
    ''' Updated only after a successful import; a cancelled dialog leaves the previous value.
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
    ''' Also assigned by the image-folder dialog inside the import, which replaces any value set
    ''' from outside whenever the image option is on.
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
    ''' Sets up the three icon lists, applies the theme colour, fits the window around its controls
    ''' and restores the saved options.
    ''' </summary>
    Private Sub FrmSurvX_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' configuro le liste
        ListaTablet.View = View.LargeIcon
        ' Single selection, because each later step reads only SelectedItems(0) of the previous
        ' list.
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1

        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1

        ListaRilievi.View = View.LargeIcon
        ListaRilievi.MultiSelect = False
        ListaRilievi.LargeImageList = ImageList1

        ' Back colour comes from GetColorTheme, so a malformed setting gives a grey form instead
        ' of an error.
        Me.BackColor = GetColorTheme(ThemeClr.BackGroundColor)

        'verifico le dimensioni della form
        Dim deltaW As Short = Me.Width - Me.ClientRectangle.Width
        Dim deltaH As Short = Me.Height - Me.ClientRectangle.Height
        ' The window is sized so that BtnClose sits 6 pixels from the right and bottom client
        ' edges; deltaW and deltaH add the border and title bar. Example: BtnClose at Left 500 and
        ' Width 100, with a 16-pixel border allowance, gives Width 500 + 100 + 16 + 6 = 622.
        Me.Width = BtnClose.Left + BtnClose.Width + deltaW + 6
        Me.Height = BtnClose.Top + BtnClose.Height + deltaH + 6

        ' Restoring the checkboxes last means the saved values override whatever the designer set.
        CaricaOpzioni()

    End Sub
    ''' <summary>
    ''' Options are saved whenever the form loses activation, so changes persist even if the user
    ''' then closes without importing.
    ''' </summary>
    Private Sub FrmSurvX_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        SalvaOpzioni()
    End Sub
    ''' <summary>
    ''' Paints a 60-pixel header band and gives lbl_istruz the same colours, so the label blends
    ''' into it.
    ''' </summary>
    Private Sub FrmSurvX_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using pennello As New SolidBrush(GetColorTheme(ThemeClr.ToolbarBackColor))
            e.Graphics.FillRectangle(pennello, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = pennello.Color
            lbl_istruz.ForeColor = GetColorTheme(ThemeClr.ToolbarLabelTextColor)
        End Using

        ' Draws the 48x48 icon at (10,4), inside the header band.
        Using img As Bitmap = My.Resources.kolida_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        ' One-pixel grey line along the top edge of the client area.
        Using StyleLine As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(StyleLine, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Device enumeration runs in Shown rather than Load, so the window is already on screen while
    ''' the device query runs.
    ''' </summary>
    Private Sub FrmSurvX_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' carico la lista dei device disponibili
        ListaDevice()
    End Sub
#End Region

#Region "Pulsanti di comando"
    ''' <summary>
    ''' Lets the user rescan after plugging in a device.
    ''' </summary>
    Private Sub BtnGetDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnGetDevice.Click
        ' aggiornamento della lista dei dispositivi disponibili
        ListaDevice()
    End Sub

    ''' <summary>
    ''' Clearing FileTHR is how the property reports that the form was closed without importing.
    ''' </summary>
    Private Sub BtnClose_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        ' azzero il file archivio
        FileTHR = ""

        ' chiudo la form
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The step buttons only call ProceduraGuidata. It checks the selection in the previous list
    ''' before moving forward, and going back needs no check.
    ''' </summary>
    Private Sub BtnPasso1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAvanti1.Click
        'passo al passo due
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnAvanti2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAvanti2.Click
        'passo al passo 3
        ProceduraGuidata(3)
    End Sub

    Private Sub BtnIndietro3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnIndietro3.Click
        'passo al passo due
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnIndietro2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnIndietro2.Click
        'passo al passo 1
        ProceduraGuidata(1)
    End Sub

    ''' <summary>
    ''' Each stage returns early on failure, leaving the form open and FileTHR untouched; only a
    ''' complete success stores ElabAuto and hides the form.
    ''' </summary>
    Private Sub BtnImp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnImp.Click
        'importo effettivamente il lavoro scelto..
        Dim NumLavoro As String = ""
        Dim NomeLib As String = ""

        'importo il file in locale e scopro il nome del lavoro
        If Not ImportaFile(NumLavoro, NomeLib) Then Return

        ' in base alle impostazioni faccio l'import
        If Not Importa_KolidaSurvXdatabase(NumLavoro, NomeLib) Then Return

        'verifico i campi Descrizione e Code
        VerificaDescrizCode()

        ' creo il file di archivio dei dati
        CreaFileTHR()

        ' memorizzo le opzioni per l'elaborazione automatica
        ElabAuto = OpElabLib.Checked

        'chiudo la form
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Local-file variant of the import. It skips the device steps and opens the chosen .pd file
    ''' where it is, then runs the same sequence of database read, text scrub and archive write.
    ''' </summary>
    Private Sub BtnImpFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnImpFile.Click
        Dim OpenDialog As New OpenFileDialog
        OpenDialog.FileName = ""
        ' Only .pd files are offered, the same extension ListaLavori looks for on the device.
        OpenDialog.Filter = "File SurvX (*.pd)|*.pd"
        OpenDialog.FilterIndex = 0
        If OpenDialog.ShowDialog = DialogResult.OK Then
            ' The project name is the file name without folder and extension. Example:
            ' C:\data\Job1.PD gives Job1.PD and then Job1. Replace removes every .pd or .PD, not
            ' only a trailing one, and a mixed-case .Pd is left as it is.
            Dim StrLib As String = OpenDialog.FileName.Substring(OpenDialog.FileName.LastIndexOf("\") + 1)
            StrLib = StrLib.Replace(".pd", "").Replace(".PD", "")

            ' in base alle impostazioni faccio l'import
            If Not Importa_KolidaSurvXdatabase(OpenDialog.FileName, StrLib) Then Return

            'verifico i campi Descrizione e Code
            VerificaDescrizCode()

            ' creo il file di archivio dei dati
            CreaFileTHR()

            OpenDialog.Dispose()

            ' memorizzo le opzioni per l'elaborazione automatica
            ElabAuto = OpElabLib.Checked

            'chiudo la form
            Me.Hide()
        End If

        OpenDialog.Dispose()
    End Sub
#End Region

#Region "Funzioni di supporto importazione"
    ''' <summary>
    ''' Fills ListaTablet with the friendly names of all connected portable devices. These names are
    ''' the only key later used to find the device again, so when two devices share a name the first
    ''' one enumerated is used.
    ''' </summary>
    Private Sub ListaDevice()

        Try
            'Get a collection of the portable devices connected to this computer
            Dim devices As IEnumerable(Of MediaDevice) = MediaDevice.GetDevices()

            'Pull back the computer's portable devices and store the information in a list...
            ListaTablet.Items.Clear()
            ' Each device becomes one icon item; nothing else about the device is kept on the
            ' form.
            For Each device In devices
                ' Image index 0 of ImageList1 is used for devices and index 1 for storages.
                ListaTablet.Items.Add(device.FriendlyName, 0)
            Next

        Catch ex As Exception
            ' On failure the back and close buttons are re-enabled, so the user can still go back
            ' or leave the form.
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try

    End Sub
    ''' <summary>
    ''' Connects to the device selected in ListaTablet and lists its storages by volume label.
    ''' ListaLavori later builds a path from the selected label, so the label also serves as the
    ''' root folder name.
    ''' </summary>
    Private Sub ListaDischi()

        Try
            'Get the selected portable device.
            Using mtpDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                ' First throws if the selected device is no longer present; that exception lands
                ' in the Catch and is shown as a message.
                mtpDevice.Connect()

                'Get a collection of storage objects on the device.
                Dim storages() As MediaDriveInfo = mtpDevice.GetDrives()

                'Store the device storages in a list...
                ListaMemorie.Items.Clear()
                ' GetDrives returns the storages in device order, and the list keeps that order.
                For Each storage In storages
                    ListaMemorie.Items.Add(storage.VolumeLabel, 1)
                Next

                ' The device is disconnected before leaving the Using block. Each device method
                ' opens and closes its own connection rather than keeping one open between steps.
                mtpDevice.Disconnect()
            End Using

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento delle memorie ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try


    End Sub
    ''' <summary>
    ''' Lists every .pd file below the project folder of the selected storage, subfolders included,
    ''' and records each file in ListLavoriSurvX in step with ListaRilievi.
    ''' </summary>
    Private Sub ListaLavori()
        Try
            Cursor.Current = Cursors.WaitCursor

            'Get the selected portable device
            Using phone = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                phone.Connect()

                ' The path is a backslash, the storage volume label, then the project subfolder
                ' from the SurvxDirProj setting, which has a built-in fallback. Example: label
                ' Phone and subfolder \P give \Phone\P.
                Dim pi = phone.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & GetSetting("SurvxDirProj", "\SurPad\Project"))

                ' AllDirectories makes the search recursive, so projects in nested folders are
                ' found too. The name check below repeats the extension test regardless of case.
                Dim filesList = pi.EnumerateFiles("*.pd", SearchOption.AllDirectories)

                'Store the project files in a list...
                ListaRilievi.Items.Clear()
                ' The array is sized for every enumerated file, then trimmed by ReDim Preserve to
                ' the count kept. With no match its upper bound becomes -1, an empty array, and
                ' ImportaFile then finds no selection. ListLavoriSurvX(i) always matches the i-th
                ' item of ListaRilievi.
                ReDim ListLavoriSurvX(filesList.Count - 1)
                ' ii starts at -1, so the first kept file lands at index 0, matching the first
                ' item added to ListaRilievi.
                Dim ii As Short = -1
                For Each filecfg In filesList
                    If filecfg.Name.ToLower.EndsWith(".pd") Then
                        ListaRilievi.Items.Add(filecfg.Name, "rilievo_surv_x")
                        ii += 1
                        ' The MediaFileInfo is stored so ImportaFile can reach its FullName after
                        ' the connection is closed.
                        ListLavoriSurvX(ii) = filecfg
                    End If
                Next
                ' Trims the array to the files actually kept; ii is still -1 when none matched.
                ReDim Preserve ListLavoriSurvX(ii)

                phone.Disconnect()
            End Using

            Cursor.Current = Cursors.Default
            Me.BringToFront()
        Catch ex As Exception
            ' The wait cursor is reset before the message box, so it does not linger while the
            ' error is shown.
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try


    End Sub
    ''' <summary>
    ''' Brings panel 1, 2 or 3 to the front and sets the matching instruction. Steps 2 and 3 refuse
    ''' to advance when nothing is selected in the list of the previous step. Each step reloads its
    ''' own list, so it reflects the current device.
    ''' </summary>
    Private Sub ProceduraGuidata(ByVal passo As Short)
        Select Case passo
            Case 1
                Panel1.BringToFront()
                'ricarico la lista dei device
                ListaDevice()
                lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato SurvXObject ¤ importa direttamente il file", striLingua, "TabMsg")
            Case 2
                ' Step 2 needs a device, because ListaDischi reads SelectedItems(0) of
                ' ListaTablet.
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                lbl_istruz.Text = TradGlob.Traduci("Seleziona la memoria principale della periferica (tablet)", striLingua, "TabMsg")
                'passo al pannello 2
                Panel2.BringToFront()
                'carico la lista dei dischi
                ListaDischi()
            Case 3
                ' Step 3 needs a storage, because ListaLavori builds its path from the selected
                ' volume label.
                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una memoria dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                lbl_istruz.Text = TradGlob.Traduci("Seleziona il rilievo da importare ¤ ( N.B: Il lavoro NON deve essere aperto su Surv-X )", striLingua, "TabMsg")
                'passo al pannello 3
                Panel3.BringToFront()
                'carico la lista dei lavori
                ListaLavori()
        End Select
    End Sub

    ''' <summary>
    ''' Copies the selected project from the device into ThpTempDir as survx_project.pd and returns
    ''' its local path and its name without extension through the ByRef parameters. Returns False
    ''' with a message when nothing is selected, when the name is not found in ListLavoriSurvX, or
    ''' when any device or file operation throws.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String, ByRef NomeLib As String) As Boolean

        ' Checked before any device access, so an empty selection never opens a connection.
        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor

        Dim fileStream As FileStream = Nothing
        Try
            'Get the selected portable device.
            Using mtpDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                '##########################
                ' Trovo il percorso del file selezionato
                Dim NumFile As Short
                ' -1 means not found; it is tested right after the search.
                Dim NumSel As Short = -1
                ' Case-insensitive lookup by file name. With the same name in two subfolders, the
                ' first one enumerated wins.
                For NumFile = 0 To ListLavoriSurvX.GetUpperBound(0)
                    If ListLavoriSurvX(NumFile).Name.ToLower = ListaRilievi.SelectedItems(0).Text.ToLower Then
                        NumSel = NumFile
                        Exit For
                    End If
                Next
                ' Reached when ListLavoriSurvX is empty or no longer matches the list shown.
                If NumSel = -1 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                '##########################
                mtpDevice.Connect()

                Dim memStream As New MemoryStream()
                ' The whole file is downloaded into memory first, then written to disk in one
                ' call.
                mtpDevice.DownloadFile(ListLavoriSurvX(NumSel).FullName, memStream)
                If IO.File.Exists(ThpTempDir & "\survx_project.pd") Then IO.File.Delete(ThpTempDir & "\survx_project.pd")

                ' FileMode.Create replaces any existing file; the stream stays open until the end
                ' of the block.
                fileStream = New FileStream(ThpTempDir & "\survx_project.pd", FileMode.Create, FileAccess.Write)
                memStream.WriteTo(fileStream)
                ' The local name is fixed, so each import replaces the previous local copy,
                ' whatever the project is called on the device.
                NomeFilePD = ThpTempDir & "\survx_project.pd"
                ' The name shown to the user comes from the device file, not from the fixed local
                ' copy. Example: Rilievo1.pd gives Rilievo1.
                NomeLib = ListLavoriSurvX(NumSel).Name.Replace(".pd", "").Replace(".PD", "")

                ' The -journal, -shm and -wal files are SQLite's rollback-journal and
                ' write-ahead-log companions. Stale local ones are deleted and the device's
                ' current ones are copied next to the main file. The database opened later then
                ' reflects the device's state, including changes still held in the log, rather
                ' than pairing with a leftover companion from an earlier import.
                If IO.File.Exists(ThpTempDir & "\survx_project.pd-journal") Then IO.File.Delete(ThpTempDir & "\survx_project.pd-journal")

                ' The same check, download and write is repeated for each of the three companions;
                ' a companion missing on the device is simply not copied.
                If mtpDevice.FileExists(ListLavoriSurvX(NumSel).FullName & "-journal") Then
                    Dim memStr As New MemoryStream()
                    mtpDevice.DownloadFile(ListLavoriSurvX(NumSel).FullName & "-journal", memStr)
                    Using fileStr As New FileStream(ThpTempDir & "\survx_project.pd-journal", FileMode.Create, FileAccess.Write)
                        memStr.WriteTo(fileStr)
                        fileStr.Close()
                    End Using
                End If

                If IO.File.Exists(ThpTempDir & "\survx_project.pd-shm") Then IO.File.Delete(ThpTempDir & "\survx_project.pd-shm")
                If mtpDevice.FileExists(ListLavoriSurvX(NumSel).FullName & "-shm") Then
                    Dim memStr As New MemoryStream()
                    mtpDevice.DownloadFile(ListLavoriSurvX(NumSel).FullName & "-shm", memStr)
                    Using fileStr As New FileStream(ThpTempDir & "\survx_project.pd-shm", FileMode.Create, FileAccess.Write)
                        memStr.WriteTo(fileStr)
                        fileStr.Close()
                    End Using
                End If

                If IO.File.Exists(ThpTempDir & "\survx_project.pd-wal") Then IO.File.Delete(ThpTempDir & "\survx_project.pd-wal")
                If mtpDevice.FileExists(ListLavoriSurvX(NumSel).FullName & "-wal") Then
                    Dim memStr As New MemoryStream()
                    mtpDevice.DownloadFile(ListLavoriSurvX(NumSel).FullName & "-wal", memStr)
                    Using fileStr As New FileStream(ThpTempDir & "\survx_project.pd-wal", FileMode.Create, FileAccess.Write)
                        memStr.WriteTo(fileStr)
                        fileStr.Close()
                    End Using
                End If

                ' The device is released and the main file stream closed only after all copies are
                ' done; the main file stays open for writing until here.
                mtpDevice.Disconnect()
                memStream.Close()
                memStream.Dispose()

                fileStream.Close()
                fileStream.Dispose()
            End Using

            ' The wait cursor is not reset on success; CreaFileTHR sets it back to default at the
            ' end of the import.
            Return True

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ' On error the main file stream is released, so the partial copy is not left locked.
            If fileStream IsNot Nothing Then fileStream.Dispose()
            MessageBox.Show(TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads an "R,G,B" string for the requested theme slot, with a built-in default for each slot,
    ''' and turns it into a Color. Anything it cannot parse yields Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Try
            Dim Stri As String
            Select Case TypeC
                Case ThemeClr.BackGroundColor
                    ' Each slot has its own setting key and default triple; the defaults apply
                    ' when the setting is absent.
                    Stri = GetSetting("ClrSfondoWin", "218,222,230")
                Case ThemeClr.ToolbarBackColor
                    Stri = GetSetting("ClrSfondoTb", "47,57,71")
                Case ThemeClr.ToolbarLabelBackColor
                    Stri = GetSetting("ClrSfondoLbl", "47,57,71")
                Case ThemeClr.ToolbarLabelTextColor
                    Stri = GetSetting("ClrTextLbl", "255,255,255")
                Case ThemeClr.HKomColor,
                     ThemeClr.MenuSelectionColor
                    ' Two theme slots share one setting, so they always get the same colour.
                    Stri = GetSetting("ClrTema", "67,151,29")
                Case ThemeClr.MenuSelectionBorderColor
                    Stri = GetSetting("ClrTemaScuro", "49,111,21")
                Case ThemeClr.IconsColor
                    Stri = GetSetting("ClrScuro", "24,25,28")
                Case Else
                    ' Unknown slots give black without reading any setting.
                    Stri = "0,0,0"
            End Select

            ' Outer spaces are trimmed; spaces next to the commas are left to CInt, which
            ' tolerates them.
            Stri = Stri.Trim
            ' R is the text before the first comma, G the text between the first and last comma,
            ' and B the text after the last. Example: "218,222,230" has commas at 3 and 7, giving
            ' substrings from 0 of length 3, from 4 of length 7 - 3 - 1 = 3, and from 8, so R 218,
            ' G 222, B 230.
            Dim R As Short = CInt(Stri.Substring(0, Stri.IndexOf(",")))
            Dim G As Short = CInt(Stri.Substring(Stri.IndexOf(",") + 1, Stri.LastIndexOf(",") - Stri.IndexOf(",") - 1))
            Dim B As Short = CInt(Stri.Substring(Stri.LastIndexOf(",") + 1))
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            ' Example: "12,34" has one comma, so the first and last index are both 2 and G asks
            ' for a substring of length -1, which throws and lands here. A component above 255,
            ' such as 300, makes FromArgb throw and also ends here.
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Reads the .pd database at FileStrum into Libretto. It resets Libretto's arrays, reads the
    ''' Point table into PuntiGPS, overlays GPSCoordinate data, covariances, images and the
    ''' reference system, builds stations from the base references, then runs the duplicate,
    ''' base-assignment and VRS passes. Returns True when at least one GPS station, lat/long point
    ''' or XYZ point results; returns False when the file is missing or unreadable or nothing usable
    ''' was found.
    ''' </summary>
    Private Function Importa_KolidaSurvXdatabase(ByVal FileStrum As String, ByVal NomeLib As String) As Boolean
        'controlla e verifica database
        '#############################################CONTROLLI PRELIMINARI#########################################
        Dim CoordCentOid As Co3D
        Dim StatoSoluzione As String
        Dim dataora As DateTime
        Dim CalcoloGPS As New CalcGPS
        Dim Latit As Double
        Dim Longit As Double
        Dim H_Ell As Single
        Dim DevSTD_V As Single
        Dim DevSTD_H As Single
        Dim PuntiGPS() As PuntoGPS
        ' NumRec counts the rows of Point and becomes the upper bound of PuntiGPS, so index 0 is
        ' never used for a point.
        Dim NumRec As Integer
        Dim IdPunto As String = ""

        ' NumStaz and NumAllin are never incremented in this method, so the final validity test
        ' depends on GPS stations, lat/long points and XYZ points.
        Dim NumStaz As Short = 0
        Dim NumStazGps As Short = 0
        Dim NumAllin As Short = 0
        Dim NumLatLong As Short = 0
        Dim NumXYZ As Short = 0
        Dim NumEntCorr As Short = 0

        Dim NumRigRitor As Short

        'contatori utilizzati
        Dim ii As Integer

        Dim TitoloLavoro As String

        'inizializzazione delle variabili
        EntCAD = New EntitaCAD(NumEntCorr) {}
        ' Each array starts with only slot 0, which holds no data, so GetUpperBound(0) = 0 means
        ' empty throughout the later passes.
        Libretto.LibStaz = New LibrettoTPS(0) {}
        Libretto.LibGPS = New LibrettoGPS(0) {}
        Libretto.LibAllin = New LibrettoAllin(0) {}
        Libretto.LibLatLong = New LibrettoLatLong(0) {}
        Libretto.LibLivell = New LibrettoLivell(0) {}
        Libretto.LibXYZ = New LibrettoXYZ(0) {}
        Libretto.Inquadramenti = New LibrettoInquadramenti(0) {}
        ' Same convention for the point array; it is sized properly once the rows are read.
        ReDim PuntiGPS(0)

        ' Reset here because the later loops run from 1 to NumRec.
        NumRec = 0

        ' The project name given by the caller becomes the title written after #titolo#.
        TitoloLavoro = NomeLib
        '###################### INTESTAZIONE LAVORO ###########################
        Libretto.Annotazioni = "SurvX file format" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        ' Annotazioni contains a line break between the label and the file name; CreaFileTHR turns
        ' it into ChrW(1) so the note stays on one line.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        'verifico se devo associare immagini ai punti
        Dim DirImage As String = ""

        ' The folder is asked for before the database is opened. A cancel leaves JobImgFolder
        ' empty, and image extraction is then skipped.
        If OpImpImg.Checked Then
            ' se immagini da associare
            Dim browserDir As New FolderBrowserDialog
            browserDir.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
            ' The chosen folder is used as is; image files are later placed in it by point name.
            If browserDir.ShowDialog = Windows.Forms.DialogResult.OK Then
                JobImgFolder = browserDir.SelectedPath
            Else
                JobImgFolder = ""
            End If
            browserDir.Dispose()
        End If

        ' Wait cursor for the database work; the error paths reset it before returning.
        Cursor.Current = Cursors.WaitCursor

        '############################LETTURA VERTICI############################
        If GetDatabaseParam(DirImage, FileStrum) Then
            'costruisco la stringa di accesso
            Dim conn As SQLiteConnection = Nothing
            Dim reader As SQLiteDataReader = Nothing
            Dim sqlCmd As SQLiteCommand = Nothing
            Dim sqlQuery As String

            'tento la connessione al db
            Try
                ' DirImage receives the connection string built by GetDatabaseParam, not a folder.
                conn = New SQLiteConnection(DirImage)
                ' GetDatabaseParam has already opened this database once, so a failure here means
                ' it changed or became locked in between.
                conn.Open()
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End Try


            'lettura tavola vertici
            Try
                ' leggo il numero dei record presenti in Point
                sqlQuery = "SELECT * FROM Point"
                ' Columns are read by name, so extra columns in Point are ignored, while a missing
                ' one throws and aborts the import through the Catch below.
                sqlCmd = New SQLiteCommand(sqlQuery, conn)
                reader = sqlCmd.ExecuteReader()
                ' Capacity grows in blocks of 500 and rows are stored from index 1. Example: the
                ' 501st row finds NumRec 501 above the upper bound 500, and the array grows to
                ' 1000. After the loop, ReDim Preserve trims it to NumRec, or to the single slot 0
                ' when the table is empty.
                ReDim PuntiGPS(500)
                Do While reader.Read()
                    ' Incremented before storing, so the first row goes to index 1.
                    NumRec += 1
                    If NumRec > PuntiGPS.GetUpperBound(0) Then
                        ReDim Preserve PuntiGPS(PuntiGPS.GetUpperBound(0) + 500)
                    End If

                    ' Names are trimmed and uppercased here because base references, duplicate
                    ' checks and the base the user picks are all matched against them.
                    PuntiGPS(NumRec).Nome = reader("NAME").ToString().Trim.ToUpper
                    PuntiGPS(NumRec).PtoId1 = reader("GPSID").ToString().Trim
                    ' ID is kept separately from GPSID because ImageRemark refers to points by ID.
                    PuntiGPS(NumRec).PtoId2 = reader("ID").ToString().Trim
                    PuntiGPS(NumRec).Descr = reader("CODE").ToString().Trim
                    ' Commas are turned into dots because Val reads only up to the first character
                    ' it does not understand: Val of 12,5 gives 12, while 12.5 gives 12.5. Val
                    ' also returns 0 for empty or non-numeric text, and a 0 is later read as a
                    ' missing coordinate.
                    PuntiGPS(NumRec).PosLoc.x = Val(reader("East").ToString.Replace(",", "."))
                    PuntiGPS(NumRec).PosLoc.y = Val(reader("North").ToString.Replace(",", "."))
                    PuntiGPS(NumRec).PosLoc.z = Val(reader("Height").ToString.Replace(",", "."))
                    ' Degrees to radians. Example: 45 * PI / 180 = 0.7854. All later geodetic
                    ' calls and the archive use radians.
                    PuntiGPS(NumRec).Lat = Val(reader("Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                    PuntiGPS(NumRec).Lon = Val(reader("Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                    ' Ellipsoid height from Point; GPSCoordinate may replace it below.
                    PuntiGPS(NumRec).H_Ell = Val(reader("Altitude").ToString.Replace(",", "."))
                    PuntiGPS(NumRec).Reference = ""
                    ' Default quality for points that never get a GPSCoordinate row; those points
                    ' also keep an empty Reference.
                    PuntiGPS(NumRec).Qual = 7
                    ' Allocated for every point, so the later writes to indices 1 to 6 always find
                    ' an array; points without GPS data keep six zeros.
                    ReDim PuntiGPS(NumRec).MatrixVarCov(6)
                    ' An empty CODE becomes nn, and Code repeats it in upper case, so neither
                    ' field reaches the archive empty.
                    If PuntiGPS(NumRec).Descr = "" Then PuntiGPS(NumRec).Descr = "nn"
                    PuntiGPS(NumRec).Code = PuntiGPS(NumRec).Descr.ToUpper
                Loop
                ' Closed before the next command, since each reader is opened on the same
                ' connection.
                reader.Close()
                ' Trimmed so that PuntiGPS.GetUpperBound(0) equals the number of rows, which every
                ' later loop relies on.
                ReDim Preserve PuntiGPS(NumRec)

                ' leggo la tavola dai riferimenti GPS
                sqlQuery = "select * from GPSCoordinate"
                ' The previous command is disposed before it is replaced; the same pattern repeats
                ' before each later query.
                sqlCmd.Dispose()
                sqlCmd = New SQLiteCommand(sqlQuery, conn)

                reader = sqlCmd.ExecuteReader()

                ' leggo il primo record della tavola
                Do While reader.Read()
                    ' For each GPSCoordinate row the matching point is found by GPSID with a
                    ' linear scan that stops at the first match; rows with no matching point are
                    ' ignored.
                    IdPunto = reader("ID").ToString.Trim
                    For ii = 1 To NumRec
                        If PuntiGPS(ii).PtoId1 = IdPunto Then
                            'imposto locazione del punto GPS
                            If RecordOK(reader, "CorrectX") And RecordOK(reader, "CorrectY") And RecordOK(reader, "CorrectH") Then
                                ' The WGS84 latitude, longitude, altitude and antenna height of
                                ' this row replace the values from Point when the three correction
                                ' columns exist and are all zero, or when any of them is missing.
                                ' When any correction is non-zero, the Point values are kept and
                                ' the antenna height is set to 0.
                                If (Val(reader("CorrectX").ToString.Replace(",", ".")) = 0 And Val(reader("CorrectY").ToString.Replace(",", ".")) = 0 And Val(reader("CorrectH").ToString.Replace(",", ".")) = 0) Then
                                    PuntiGPS(ii).Lat = Val(reader("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    PuntiGPS(ii).Lon = Val(reader("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    PuntiGPS(ii).H_Ell = Val(reader("WGS84Altitude").ToString.Replace(",", "."))
                                    PuntiGPS(ii).H_Ant = Val(reader("Antenna_AntennaHeight").ToString.Replace(",", "."))
                                Else
                                    ' In the corrected case the antenna height is 0, so the Point
                                    ' height is not reduced by the antenna anywhere later.
                                    PuntiGPS(ii).H_Ant = 0
                                End If
                            Else
                                PuntiGPS(ii).Lat = Val(reader("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                PuntiGPS(ii).Lon = Val(reader("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                PuntiGPS(ii).H_Ell = Val(reader("WGS84Altitude").ToString.Replace(",", "."))
                                PuntiGPS(ii).H_Ant = Val(reader("Antenna_AntennaHeight").ToString.Replace(",", "."))
                            End If
                            ' Precision data is taken from this row in both correction cases. GDOP
                            ' is not read anywhere, so it stays 0.
                            PuntiGPS(ii).Pdop = Val(reader("PDOP").ToString.Replace(",", "."))
                            PuntiGPS(ii).H_Prec = Val(reader("HRMS").ToString.Replace(",", "."))
                            PuntiGPS(ii).V_Prec = Val(reader("VRMS").ToString.Replace(",", "."))
                            ' Val returns a Double, which CShort narrows to the Short field; an
                            ' empty value gives 0 satellites.
                            PuntiGPS(ii).NSat = CShort(Val(reader("Satellite_Locked").ToString.Replace(",", ".")))
                            ' Uppercased so it matches the uppercased point names and the station
                            ' names built from it.
                            PuntiGPS(ii).Reference = reader("Base_ID").ToString.ToUpper.Trim
                            ' LocalDate and LocalTime are optional columns. When one is absent,
                            ' the value falls back to dataora, which holds whatever date or time
                            ' was last converted from an earlier row.
                            If RecordOK(reader, "LocalDate") Then
                                PuntiGPS(ii).DataRil = reader("LocalDate").ToString.Trim
                            Else
                                PuntiGPS(ii).DataRil = Format(dataora, "dd/MM/yyyy")
                            End If
                            If RecordOK(reader, "LocalTime") Then
                                PuntiGPS(ii).OraRil = reader("LocalTime").ToString.Trim
                            Else
                                PuntiGPS(ii).OraRil = Format(dataora, "HH:mm:ss")
                            End If
                            ' Valid dates and times are rewritten in a fixed format, dd/MM/yyyy
                            ' and HH:mm:ss; text that does not parse is kept as read.
                            If IsDate(PuntiGPS(ii).DataRil) Then
                                dataora = Convert.ToDateTime(PuntiGPS(ii).DataRil)
                                PuntiGPS(ii).DataRil = Format(dataora, "dd/MM/yyyy")
                            End If
                            If IsDate(PuntiGPS(ii).OraRil) Then
                                dataora = Convert.ToDateTime(PuntiGPS(ii).OraRil)
                                PuntiGPS(ii).OraRil = Format(dataora, "HH:mm:ss")
                            End If

                            ' imposto posizione baseline (se presente)
                            If Not PuntiGPS(ii).Reference = "" Then
                                ' The base position is kept only when latitude, longitude and
                                ' altitude are all non-zero. Otherwise the reference is dropped,
                                ' and the point is later treated as a plain lat/long point rather
                                ' than a baseline.
                                Latit = Val(reader("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                Longit = Val(reader("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                H_Ell = Val(reader("Base_Altitude").ToString.Replace(",", "."))

                                'se tutti dati presenti allora memorizzo punto di rifermaneto altrimenti annullo riferimento presente
                                If Not Latit = 0 And Not Longit = 0 And Not H_Ell = 0 Then
                                    ' The fourth argument, 3, is the same in every
                                    ' GeograficheToGeocentriche call in this file, so all
                                    ' geocentric values are computed with the same setting.
                                    CalcoloGPS.GeograficheToGeocentriche(Latit, Longit, H_Ell, 3, CoordCentOid.x, CoordCentOid.y, CoordCentOid.z)
                                    PuntiGPS(ii).PosBase = CoordCentOid
                                Else
                                    PuntiGPS(ii).PosBase.x = 0
                                    PuntiGPS(ii).PosBase.y = 0
                                    PuntiGPS(ii).PosBase.z = 0
                                    ' Clearing Reference is what moves this point to the lat/long
                                    ' list later.
                                    PuntiGPS(ii).Reference = ""
                                End If
                            End If

                            ' imposto il tipo di punto
                            StatoSoluzione = reader("Pos_State").ToString.Trim.ToUpper
                            ' The state was uppercased, so the match is case-insensitive. Both the
                            ' English and the Italian word for fixed map to 4, and PPP and unknown
                            ' states both give 0.
                            Select Case StatoSoluzione
                                Case "FIXED", "FISSATO"
                                    PuntiGPS(ii).Qual = 4
                                Case "FLOAT"
                                    PuntiGPS(ii).Qual = 5
                                Case "DGNSS"
                                    PuntiGPS(ii).Qual = 2
                                Case "SINGLE"
                                    PuntiGPS(ii).Qual = 1
                                Case "PPP"
                                    PuntiGPS(ii).Qual = 0
                                Case Else
                                    PuntiGPS(ii).Qual = 0
                            End Select

                            ' creo la matrice di varianza e covarianza
                            DevSTD_V = Val(reader("NRMS").ToString.Replace(",", "."))
                            ' Default covariance from the RMS columns, used when no Covariance row
                            ' exists: DevSTD_H comes from ERMS, DevSTD_V from NRMS and V_Prec from
                            ' VRMS. Example: ERMS 0.01, NRMS 0.02 and VRMS 0.03 give 0.0003,
                            ' 0.0002, 0.0003, 0.0012, 0.0006 and 0.0027 for indices 1 to 6.
                            DevSTD_H = Val(reader("ERMS").ToString.Replace(",", "."))
                            PuntiGPS(ii).MatrixVarCov(1) = DevSTD_H * DevSTD_H * 3
                            PuntiGPS(ii).MatrixVarCov(2) = DevSTD_H * DevSTD_V
                            PuntiGPS(ii).MatrixVarCov(3) = DevSTD_H * PuntiGPS(ii).V_Prec
                            PuntiGPS(ii).MatrixVarCov(4) = DevSTD_V * DevSTD_V * 3
                            PuntiGPS(ii).MatrixVarCov(5) = DevSTD_V * PuntiGPS(ii).V_Prec
                            PuntiGPS(ii).MatrixVarCov(6) = PuntiGPS(ii).V_Prec * PuntiGPS(ii).V_Prec * 3
                            ' Only the first point with this GPSID is updated.
                            Exit For
                        End If
                    Next
                Loop
                reader.Close()

                'leggo la tavola delle covarianze
                If TableOK(conn, "Covariance") Then
                    'verifico se tavola esistente
                    sqlQuery = "select * from Covariance"
                    ' TableOK is checked first because Covariance may be missing. When present,
                    ' its values replace the RMS-based matrix entirely.
                    sqlCmd.Dispose()
                    sqlCmd = New SQLiteCommand(sqlQuery, conn)
                    ' Opened only after the table check, so a database without Covariance keeps
                    ' the RMS matrices.
                    reader = sqlCmd.ExecuteReader()

                    ' leggo il primo record della tavola
                    Do While reader.Read()
                        IdPunto = reader("ID").ToString.Trim
                        For ii = 1 To NumRec
                            ' Matched by the same GPSID key as GPSCoordinate.
                            If PuntiGPS(ii).PtoId1 = IdPunto Then
                                'matrice di covarianza elaborata (utm)
                                PuntiGPS(ii).MatrixVarCov(1) = Val(reader("Covxx").ToString.Trim.Replace(",", "."))
                                ' Stored in the index order VerificaMatrice expects: xx, xy, xz,
                                ' yy, yz, zz.
                                PuntiGPS(ii).MatrixVarCov(2) = Val(reader("Covxy").ToString.Trim.Replace(",", "."))
                                PuntiGPS(ii).MatrixVarCov(3) = Val(reader("Covxz").ToString.Trim.Replace(",", "."))
                                PuntiGPS(ii).MatrixVarCov(4) = Val(reader("Covyy").ToString.Trim.Replace(",", "."))
                                PuntiGPS(ii).MatrixVarCov(5) = Val(reader("Covyz").ToString.Trim.Replace(",", "."))
                                PuntiGPS(ii).MatrixVarCov(6) = Val(reader("Covzz").ToString.Trim.Replace(",", "."))
                                Exit For
                            End If
                        Next
                    Loop
                    reader.Close()
                End If

            Catch ex As Exception
                ' Any failure while reading Point, GPSCoordinate or Covariance aborts the whole
                ' import; the reader and the connection are closed first.
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If Not IsNothing(reader) Then reader.Close()
                ' The connection is closed but not disposed on this path.
                conn.Close()
                Cursor.Current = Cursors.Default
                Return False
            End Try

            ' leggo le immagine associate ai punti
            If OpImpImg.Checked And Not JobImgFolder = "" Then
                'verifico immagini associate
                Try
                    ' Runs only with the image option on and a folder chosen; the Catch below
                    ' tolerates a missing ImageRemark table.
                    sqlQuery = "select * from ImageRemark"
                    sqlCmd.Dispose()
                    sqlCmd = New SQLiteCommand(sqlQuery, conn)
                    reader = sqlCmd.ExecuteReader()


                    ' ImgRec keeps the raw column value, passed unchanged to BinaryWriter.Write.
                    Dim ImgRec As Object
                    Dim ImgFileName As String

                    ' leggo la tavola dei punti presenti
                    Do While reader.Read()
                        ' PointID refers to the ID column of Point, stored as PtoId2, not to
                        ' GPSID.
                        IdPunto = reader("PointID").ToString.Trim

                        ' nome file immagine
                        ImgRec = reader("ImageRemark")

                        For ii = 1 To NumRec
                            If PuntiGPS(ii).PtoId2 = IdPunto Then
                                ' imposto la locazione del punto rilevato
                                ImgFileName = JobImgFolder & "\" & PuntiGPS(ii).Nome & ".jpg"
                                ' The image file is named after the point, so a point name
                                ' containing folder parts could place it outside JobImgFolder.
                                ' PercorsoInCartella rejects such names, and that image is
                                ' skipped.
                                If Not PercorsoInCartella(JobImgFolder, ImgFileName) Then Exit For
                                ' FileMode.Create overwrites an existing image of the same name,
                                ' so two points or rows with one name keep only the image written
                                ' last.
                                Using binWriter = New BinaryWriter(File.Open(ImgFileName, FileMode.Create))
                                    Try
                                        binWriter.Write(ImgRec)
                                    Finally
                                        binWriter.Close()
                                    End Try
                                End Using
                                ' Only the first point with this ID receives the image.
                                Exit For
                            End If
                        Next

                    Loop
                    ' Reached only when every row was handled; the Catch closes the reader on
                    ' failure.
                    reader.Close()

                Catch ex As Exception
                    ' una tavola mancante non la considero un errore
                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                        ' Errors other than a missing table are reported but do not abort the
                        ' import, and the points read so far stay valid.
                        MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    reader.Close()

                End Try
            End If

            ' leggo le impostazioni sistema
            If OpSistRif.Checked Then
                ' Runs only when the reference-system option is on; otherwise TipoTrasfGPS,
                ' FattScala and TipoAltiGPS keep whatever values Libretto already held.
                Try
                    'leggo la tavola dei paramentri ed importo sistemi di rif. se richiesto
                    If TableOK(conn, "CoordinateSystemDetail") Then
                        ' Checked with TableOK, so a database without this table leaves the
                        ' reference fields unchanged.
                        sqlQuery = "select * from CoordinateSystemDetail"
                        sqlCmd.Dispose()
                        sqlCmd = New SQLiteCommand(sqlQuery, conn)
                        reader = sqlCmd.ExecuteReader()

                        Dim Nome As String
                        Dim Value As String
                        Dim strEllips As String = ""
                        Dim strProj As String = ""

                        Do While reader.Read()
                            ' The table is a list of Title/Value pairs. Only two titles are used,
                            ' matched exactly, and when a title appears twice the last value wins.
                            Nome = CStr(reader("Title"))
                            Value = CStr(reader("Value"))
                            ' se info su ellissoide
                            If Nome = "Nome ellissoide" Then
                                strEllips = Value
                            End If
                            ' se info su modalita di proiezione
                            If Nome = "Modalità Proiezioni" Then
                                strProj = Value
                            End If
                        Loop
                        ' imposto sistema di riferimento
                        Select Case strEllips
                            ' Maps the ellipsoid and projection names to a transformation code.
                            ' WGS-84 or GRS80 with UTM or Mercatore Trasversa gives 2.
                            ' International 1924 with UTM, Mercatore Trasversale or a Gauss-Boaga
                            ' zone gives 3, and with an ED50 UTM zone gives 4. Bessel-1841 with
                            ' Cassini Soldner gives 9. Anything else gives 0. The comparisons are
                            ' exact and case-sensitive, so the spelling must match the table
                            ' exactly.
                            Case "WGS-84", "GRS80"
                                Select Case strProj
                                    Case "UTM"
                                        Libretto.TipoTrasfGPS = 2
                                    Case "Mercatore Trasversa"
                                        Libretto.TipoTrasfGPS = 2
                                    Case Else
                                        Libretto.TipoTrasfGPS = 0
                                End Select
                            Case "International 1924"
                                Select Case strProj
                                    Case "UTM"
                                        Libretto.TipoTrasfGPS = 3
                                    Case "Mercatore Trasversale"
                                        Libretto.TipoTrasfGPS = 3
                                    Case "Italy/ETRF2000-UTM-ED50 Fuso 32", "Italy/ETRF2000-UTM-ED50 Fuso 33"
                                        Libretto.TipoTrasfGPS = 4
                                    Case "Italy/ETRF2000-Gauss Boaga Fuso Est", "Italy/ETRF2000-Gauss Boaga Fuso Ovest"
                                        Libretto.TipoTrasfGPS = 3
                                    Case Else
                                        Libretto.TipoTrasfGPS = 0
                                End Select
                            Case "Bessel-1841"
                                Select Case strProj
                                    Case "Cassini Soldner"
                                        Libretto.TipoTrasfGPS = 9
                                    Case Else
                                        Libretto.TipoTrasfGPS = 0
                                End Select
                            Case Else
                                Libretto.TipoTrasfGPS = 0
                        End Select

                        'imposto i parametri per il sistema di riferimento
                        'parametri della rototraslazione
                        Libretto.FattScala = 0
                        ' Scale factor and height type are reset to 0 whenever this table is
                        ' present.
                        Libretto.TipoAltiGPS = 0

                    End If
                Catch ex As Exception
                    ' As with images, only a missing table is silent; other errors are shown and
                    ' the import goes on.
                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                        MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    If Not IsNothing(reader) Then
                        reader.Close()
                    End If
                End Try
                reader.Close()
            End If

            ' The database is no longer needed; everything from here on works on PuntiGPS and
            ' Libretto.
            conn.Close()
            sqlCmd.Dispose()
            conn.Dispose()

            ' memorizzo le reference dei punti rilevati
            MemorizzaReferenceObsato(PuntiGPS)

            'aggiungo i punti rilevati alle stazioni GPS
            For NumStazGps = 1 To Libretto.LibGPS.GetUpperBound(0)
                'conto quanti punti rilevati si hanno per la stazione in esame
                NumRigRitor = 0
                ' Builds each station's point list. A point joins the station whose name equals
                ' its Reference and whose base position has all three components non-zero.
                ' NumRigRitor restarts at 0 for each station, so each station's arrays are filled
                ' from index 1.
                For ii = 1 To PuntiGPS.GetUpperBound(0)
                    ' Each station was created from a reference, so every point listed here also
                    ' passed the all-non-zero base check.
                    If Not PuntiGPS(ii).Reference = "" And PuntiGPS(ii).Reference = Libretto.LibGPS(NumStazGps).NomeStaz And Not PuntiGPS(ii).PosBase.x = 0 And Not PuntiGPS(ii).PosBase.y = 0 And Not PuntiGPS(ii).PosBase.z = 0 Then
                        NumRigRitor = NumRigRitor + 1
                        ' All fourteen parallel arrays grow together, so index NumRigRitor is
                        ' valid in each of them.
                        ReDim Preserve Libretto.LibGPS(NumStazGps).NomePtoRil(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).BaselinePtoRil(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).HAntenna(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).CodePtoRil(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).DescrPtoRil(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).Matrice(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).Pdop(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).Gdop(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).Hprec(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).Vprec(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).NSat(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).Qual(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).DataRil(NumRigRitor)
                        ReDim Preserve Libretto.LibGPS(NumStazGps).OraRil(NumRigRitor)
                        ' The uppercased point name is the key later used by
                        ' EliminaMisureGpsDoppie and PuntoBaselinePresente.
                        Libretto.LibGPS(NumStazGps).NomePtoRil(NumRigRitor) = PuntiGPS(ii).Nome
                        ' The six matrix terms are joined with commas after any decimal comma is
                        ' turned into a dot, then normalised by VerificaMatrice.
                        Libretto.LibGPS(NumStazGps).Matrice(NumRigRitor) = PuntiGPS(ii).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                        VerificaMatrice(Libretto.LibGPS(NumStazGps).Matrice(NumRigRitor))
                        Libretto.LibGPS(NumStazGps).Pdop(NumRigRitor) = PuntiGPS(ii).Pdop
                        Libretto.LibGPS(NumStazGps).Gdop(NumRigRitor) = PuntiGPS(ii).Gdop
                        Libretto.LibGPS(NumStazGps).DescrPtoRil(NumRigRitor) = PuntiGPS(ii).Descr
                        Libretto.LibGPS(NumStazGps).CodePtoRil(NumRigRitor) = PuntiGPS(ii).Code
                        Libretto.LibGPS(NumStazGps).Hprec(NumRigRitor) = PuntiGPS(ii).H_Prec
                        Libretto.LibGPS(NumStazGps).Vprec(NumRigRitor) = PuntiGPS(ii).V_Prec
                        Libretto.LibGPS(NumStazGps).NSat(NumRigRitor) = PuntiGPS(ii).NSat
                        Libretto.LibGPS(NumStazGps).Qual(NumRigRitor) = PuntiGPS(ii).Qual
                        Libretto.LibGPS(NumStazGps).HAntenna(NumRigRitor) = PuntiGPS(ii).H_Ant
                        Libretto.LibGPS(NumStazGps).DataRil(NumRigRitor) = PuntiGPS(ii).DataRil
                        Libretto.LibGPS(NumStazGps).OraRil(NumRigRitor) = PuntiGPS(ii).OraRil
                        'trovo coordinate geocentriche rispetto alla stazione
                        CalcoloGPS.GeograficheToGeocentriche(PuntiGPS(ii).Lat, PuntiGPS(ii).Lon, PuntiGPS(ii).H_Ell, 3, CoordCentOid.x, CoordCentOid.y, CoordCentOid.z)
                        ' Baseline = point geocentric position minus station geocentric position.
                        ' Example: a point X of 4500010.0 and a station X of 4500000.0 give a
                        ' baseline X of 10.0.
                        Libretto.LibGPS(NumStazGps).BaselinePtoRil(NumRigRitor).x = CoordCentOid.x - Libretto.LibGPS(NumStazGps).Geocentriche.x
                        Libretto.LibGPS(NumStazGps).BaselinePtoRil(NumRigRitor).y = CoordCentOid.y - Libretto.LibGPS(NumStazGps).Geocentriche.y
                        Libretto.LibGPS(NumStazGps).BaselinePtoRil(NumRigRitor).z = CoordCentOid.z - Libretto.LibGPS(NumStazGps).Geocentriche.z
                    End If
                Next
            Next

            ' leggo e imposto i punti lat long non stazione..
            NumLatLong = 0
            ' Points without a base reference but with a non-zero latitude or longitude become
            ' lat/long points; points that still have a reference are not added here.
            For ii = 1 To PuntiGPS.GetUpperBound(0)
                'aggiunta in funzione dello stato di accensione..
                If PuntiGPS(ii).Reference = "" And (Not PuntiGPS(ii).Lat = 0 Or Not PuntiGPS(ii).Lon = 0) Then
                    NumLatLong = NumLatLong + 1
                    ' Grows by one each time, so LibLatLong's upper bound equals NumLatLong.
                    ReDim Preserve Libretto.LibLatLong(NumLatLong)
                    Libretto.LibLatLong(NumLatLong).NomePtoRil = PuntiGPS(ii).Nome
                    Libretto.LibLatLong(NumLatLong).LatPtoRil = PuntiGPS(ii).Lat
                    Libretto.LibLatLong(NumLatLong).LongPtoRil = PuntiGPS(ii).Lon
                    Libretto.LibLatLong(NumLatLong).HEllPtoRil = PuntiGPS(ii).H_Ell
                    Libretto.LibLatLong(NumLatLong).HAnt = PuntiGPS(ii).H_Ant
                    Libretto.LibLatLong(NumLatLong).DescrPtoRil = PuntiGPS(ii).Descr
                    Libretto.LibLatLong(NumLatLong).CodePtoRil = PuntiGPS(ii).Code

                    'sostituisco elementi reali
                    Libretto.LibLatLong(NumLatLong).PDop = PuntiGPS(ii).Pdop
                    Libretto.LibLatLong(NumLatLong).GDop = PuntiGPS(ii).Gdop
                    Libretto.LibLatLong(NumLatLong).HPrec = PuntiGPS(ii).H_Prec
                    Libretto.LibLatLong(NumLatLong).VPrec = PuntiGPS(ii).V_Prec
                    Libretto.LibLatLong(NumLatLong).NSat = PuntiGPS(ii).NSat

                    'inserisco la matrice di varianza e covarinaza
                    Libretto.LibLatLong(NumLatLong).Matrice = PuntiGPS(ii).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(ii).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibLatLong(NumLatLong).Matrice)

                    'completo la riga della tavola
                    Libretto.LibLatLong(NumLatLong).Qual = PuntiGPS(ii).Qual
                    Libretto.LibLatLong(NumLatLong).DataRil = PuntiGPS(ii).DataRil
                    Libretto.LibLatLong(NumLatLong).OraRil = PuntiGPS(ii).OraRil
                End If
            Next

            ' leggo e imposto i punti cartesianin non stazione..
            NumXYZ = 0
            ' Only with OpPuntiSurvX on. Every point with any non-zero local coordinate is also
            ' copied to LibXYZ, so one point can appear both as a GPS observation and as a known
            ' local point.
            If OpPuntiSurvX.Checked Then
                For ii = 1 To PuntiGPS.GetUpperBound(0)
                    'aggiunta in funzione dello stato di accensione..
                    If Not PuntiGPS(ii).PosLoc.x = 0 Or Not PuntiGPS(ii).PosLoc.y = 0 Or Not PuntiGPS(ii).PosLoc.z = 0 Then
                        NumXYZ = NumXYZ + 1
                        ReDim Preserve Libretto.LibXYZ(NumXYZ)
                        Libretto.LibXYZ(NumXYZ).NomePtoRil = PuntiGPS(ii).Nome
                        ' The whole Co3D value is copied at once: East, North and Height.
                        Libretto.LibXYZ(NumXYZ).PosPtoRil = PuntiGPS(ii).PosLoc
                        Libretto.LibXYZ(NumXYZ).DescrPtoRil = PuntiGPS(ii).Descr
                        Libretto.LibXYZ(NumXYZ).CodePtoRil = PuntiGPS(ii).Code
                    End If
                Next
            End If
        Else

            ' Reached when the file is missing or cannot be opened; in the second case
            ' GetDatabaseParam has already shown the error.
            Return False
        End If


        'imposto intestazione del lavoro
        Libretto.Titolo = TitoloLavoro

        'verifico la presenza di misure valide
        If NumStaz = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And NumAllin = 0 And NumLatLong = 0 And NumXYZ = 0 Then
            ' Example: a database whose points have no base reference, no latitude/longitude and
            ' no local coordinates leaves LibGPS at upper bound 0 and both counters at 0, so the
            ' import is refused.
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' faccio le eliminazioni dei punti doppi su GPS
        If OpElimDoppie.Checked Then
            ' Running this before SistemaPuntiLatLongSuBase removes lat/long copies of station and
            ' baseline names before they could be attached to a station a second time.
            EliminaMisureGpsDoppie()
        End If

        'aggiungo punti latlong a stazioni base note o punti lat long in base a quello che scelta e creo nuovi punti base o stazioni strumentali
        SistemaPuntiLatLongSuBase()

        'Eventuale aggiunta del flag [VRS]
        AggiungiVRS()

        Return True
    End Function
    ''' <summary>
    ''' Builds an SQLite connection string for FileDb in StringaConn and tests it by opening and
    ''' closing a connection once. Returns False without a message when the file does not exist, and
    ''' with a message when the open fails; StringaConn is already filled in that case.
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, ByVal FileDb As String) As Boolean
        ' verifico se il file del database esiste
        If Not File.Exists(FileDb) Then Return False

        'imposto stringa connessione a database
        StringaConn = "Data Source=" & FileDb & ";Version=3;"

        ' fase di controllo della connessione
        Try
            'provo ad aprire una connessione con le impostazioni ipotizzate
            Using cn As New SQLiteConnection(StringaConn)
                ' The test connection is closed right away; Importa_KolidaSurvXdatabase opens its
                ' own.
                cn.Open()
                cn.Close()
            End Using
            Return True
        Catch ex As Exception
            ' ex.Message() is the same property read as ex.Message.
            MessageBox.Show(TradGlob.Traduci("Errore accesso al database ", striLingua, "TabMsg") & ex.Message(), TradGlob.Traduci("Apertura file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Creates one GPS station per distinct base reference among the points, replacing LibGPS, and
    ''' takes each station's position from the first point that names it. Start and end times come
    ''' from the DateTime text of that first point and of the last point in the array, or from the
    ''' current time when that text is empty.
    ''' </summary>
    Private Sub MemorizzaReferenceObsato(ByVal PuntiLetti() As PuntoGPS)
        'se sono presenti punti reference etichetta "Reference"
        Dim ii, jj As Integer
        ' PtiRef is 1-based like the other lists, so slot 0 stays empty and the duplicate check
        ' starts at 1.
        Dim PtiRef(0) As String
        Dim NumReference As Short = 0
        Dim PresentRef As Boolean
        Dim dataora As DateTime

        'verifico quanti punti di reference sono presenti
        For ii = 1 To PuntiLetti.GetUpperBound(0)
            ' Points without a reference are skipped; they are handled as lat/long points.
            If Not PuntiLetti(ii).Reference = "" Then
                PresentRef = False
                'verifico che non siano gia memorizzati
                For jj = 1 To PtiRef.GetUpperBound(0)
                    ' Example: references B1, b1 and B2 give two stations, B1 and B2, because
                    ' every reference is compared in upper case.
                    If PtiRef(jj) = PuntiLetti(ii).Reference.ToUpper Then
                        PresentRef = True
                        Exit For
                    End If
                Next
                If Not PresentRef Then
                    ' Grows by one per new reference, so PtiRef's upper bound equals NumReference.
                    NumReference = NumReference + 1
                    ReDim Preserve PtiRef(NumReference)
                    PtiRef(NumReference) = PuntiLetti(ii).Reference.ToUpper
                End If
            End If
        Next
        If Not NumReference = 0 Then
            ' ReDim without Preserve discards the empty slot made at the start. When no point has
            ' a reference, LibGPS keeps that single empty slot.
            ReDim Libretto.LibGPS(NumReference)
            For ii = 1 To NumReference
                ' Station names come straight from the references, so they match the Reference
                ' test used when attaching points.
                Libretto.LibGPS(ii).NomeStaz = PtiRef(ii)
                'verifico se almeno un punto rilevato per la staz definita
                For jj = 1 To PuntiLetti.GetUpperBound(0)
                    ' Only the first point with this reference sets up the station; the Exit For
                    ' below stops there.
                    If PuntiLetti(jj).Reference.ToUpper = Libretto.LibGPS(ii).NomeStaz Then
                        Libretto.LibGPS(ii).Base_RTK = False
                        ' Base height is always 0 here; the antenna height is carried per point
                        ' instead.
                        Libretto.LibGPS(ii).HBase = 0
                        Libretto.LibGPS(ii).DescrStaz = "Reference"

                        ' assegno le coordinate alla stazione GPS
                        Libretto.LibGPS(ii).Geocentriche = PuntiLetti(jj).PosBase

                        ' DateTime is split on spaces, and estrai pads it to at least four pieces,
                        ' so StrEstr(0) and StrEstr(3) always exist; the first is read as the date
                        ' and the fourth as the time.
                        If Not PuntiLetti(jj).DateTime = "" Then
                            'reperisco data e ora
                            estrai(" ", PuntiLetti(jj).DateTime, 4)
                            Try
                                If IsDate(StrEstr(0)) Then
                                    dataora = Convert.ToDateTime(StrEstr(0))
                                    Libretto.LibGPS(ii).DataInizio = Format(dataora, "dd/MM/yyyy")
                                End If
                                If IsDate(StrEstr(3)) Then
                                    dataora = Convert.ToDateTime(StrEstr(3))
                                    Libretto.LibGPS(ii).OraInizio = Format(dataora, "HH:mm")
                                End If
                            Catch ex As Exception
                                ' If conversion throws, both start fields fall back to the current
                                ' date and time.
                                Libretto.LibGPS(ii).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(ii).OraInizio = Format(Now, "HH:mm")
                            End Try
                        Else
                            'dati fittizi
                            Libretto.LibGPS(ii).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(ii).OraInizio = Format(Now, "HH:mm")
                        End If

                        ' impostazione data e ora fine
                        If Not PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime = "" Then
                            'reperisco data e ora
                            estrai(" ", PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime, 4)
                            ' The end date uses the last point of the whole array, not the last
                            ' point of this station.
                            Try
                                If IsDate(StrEstr(0)) Then
                                    dataora = Convert.ToDateTime(StrEstr(0))
                                    Libretto.LibGPS(ii).DataFine = Format(dataora, "dd/MM/yyyy")
                                End If
                                If IsDate(StrEstr(3)) Then
                                    dataora = Convert.ToDateTime(StrEstr(3))
                                    Libretto.LibGPS(ii).OraFine = Format(dataora, "HH:mm")
                                End If
                            Catch ex As Exception
                                Libretto.LibGPS(ii).DataFine = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(ii).OraFine = Format(Now, "HH:mm")
                            End Try
                        Else
                            'dati fittizi
                            Libretto.LibGPS(ii).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(ii).OraFine = Format(Now, "HH:mm")
                        End If
                        Exit For
                    End If
                Next
            Next
        End If


    End Sub
    ''' <summary>
    ''' Normalises a covariance string to six comma-separated values with nine decimals and dot
    ''' separators. A seventh value, when present, multiplies the first six. Any other count turns
    ''' the string into six zeros.
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)
        'sistema riferimento e punti entrano con varianze e covarianze in Latitudine Longitudine
        'si utilizza come moltiplicatore di tutti gli elementi della matrice il settimo valore
        Dim Sep() As String = {","}
        Dim StrEstr() As String = Matrice.Split(Sep, StringSplitOptions.None)
        Dim NumValori As Short

        ' An all-zero string in exactly this form is returned untouched.
        If Not Matrice = "0,0,0,0,0,0" Then
            Try
                ' NumValori is the number of pieces; Split always returns at least one.
                NumValori = StrEstr.GetUpperBound(0) + 1
            Catch ex As Exception
                NumValori = 0
                ' Falls back to the zero matrix if the count cannot be taken.
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End Try
            ' Example: "1,2,3" has three values and becomes "0,0,0,0,0,0".
            If NumValori < 6 Or NumValori > 7 Then
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End If
            ' Example: "1,2,3,4,5,6,10" becomes 10.000000000, 20.000000000 and so on up to
            ' 60.000000000, the seventh value being the multiplier.
            If NumValori = 7 Then
                ' Each product is turned back to text with dot decimals so the following Val reads
                ' it whole.
                StrEstr(0) = Convert.ToString(Val(StrEstr(0)) * Val(StrEstr(6))).Replace(",", ".")
                StrEstr(1) = Convert.ToString(Val(StrEstr(1)) * Val(StrEstr(6))).Replace(",", ".")
                StrEstr(2) = Convert.ToString(Val(StrEstr(2)) * Val(StrEstr(6))).Replace(",", ".")
                StrEstr(3) = Convert.ToString(Val(StrEstr(3)) * Val(StrEstr(6))).Replace(",", ".")
                StrEstr(4) = Convert.ToString(Val(StrEstr(4)) * Val(StrEstr(6))).Replace(",", ".")
                StrEstr(5) = Convert.ToString(Val(StrEstr(5)) * Val(StrEstr(6))).Replace(",", ".")

                ' MyOutFormat gives nine decimals with a dot separator, so the result never
                ' contains a comma other than the six separators.
                Matrice = MyOutFormat(Val(StrEstr(0)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(1)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(2)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(3)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(4)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(5)), "0.000000000")

            ElseIf NumValori = 6 Then
                ' With six values the Replace changes nothing, since Split has already removed the
                ' commas; only the reformatting to nine decimals applies. Example: 0.0003 becomes
                ' 0.000300000.
                For jj As Short = 0 To 5
                    StrEstr(jj) = StrEstr(jj).Replace(",", ".")
                Next
                Matrice = MyOutFormat(Val(StrEstr(0)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(1)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(2)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(3)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(4)), "0.000000000") & "," & _
                          MyOutFormat(Val(StrEstr(5)), "0.000000000")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Splits StriTot on cr into the field StrEstr and returns the number of pieces, padding
    ''' StrEstr with empty strings up to ne when there are fewer. Example: estrai(" ", "a b", 4)
    ''' leaves a, b, empty, empty and returns 4; "a b c d e" with ne 4 keeps all five pieces and
    ''' returns 5.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short
        Dim Sep() As String = {cr}
        ' StringSplitOptions.None keeps empty pieces, so two spaces in a row shift the later
        ' fields by one.
        StrEstr = StriTot.Split(Sep, StringSplitOptions.None)
        Dim lungvet As Short
        Dim nn As Short
        Try
            lungvet = StrEstr.GetUpperBound(0) + 1
            ' Only a shorter result is padded; a longer one is left as split.
            If ne > lungvet Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For nn = 0 To ne - 1
                    If IsNothing(StrEstr(nn)) Then StrEstr(nn) = ""
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If
        Catch ex As Exception
            ' On any exception the count is 0, and StrEstr holds whatever Split produced.
            estrai = 0
        End Try
    End Function
    ''' <summary>
    ''' Blanks every lat/long point whose name matches a station or one of its baseline points, then
    ''' packs the survivors towards index 1. Example: A, B, C with B a baseline point become A, C,
    ''' with upper bound 2.
    ''' </summary>
    Private Sub EliminaMisureGpsDoppie()
        'procedura che elimina i punti rilevati su latitudine Longitudine cha hanno lo stesso nome di punti baseline rilevati da GPS
        Dim ii, jj As Short
        ' The first pass only blanks names, so the positions of later rows do not change while
        ' they are being checked.
        For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If PuntoBaselinePresente(Libretto.LibLatLong(ii).NomePtoRil) Then
                Libretto.LibLatLong(ii).NomePtoRil = ""
            End If
        Next
        ' Compaction copies each kept row down to the next free slot; jj never passes ii, so no
        ' row is overwritten before it is read.
        jj = 0
        For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                jj = jj + 1
                Libretto.LibLatLong(jj) = Libretto.LibLatLong(ii)
            End If
        Next
        ' Trims to the number kept; with none kept the list returns to its empty slot 0.
        ReDim Preserve Libretto.LibLatLong(jj)
    End Sub
    ''' <summary>
    ''' Case-insensitive search over station names and their point names; stations with an empty
    ''' name are skipped.
    ''' </summary>
    Private Function PuntoBaselinePresente(ByVal NomeP As String) As Boolean
        Dim ii, jj As Short
        For ii = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Not Libretto.LibGPS(ii).NomeStaz = "" Then
                ' A station name counts as present too, so a lat/long point named after a base is
                ' also removed.
                If Libretto.LibGPS(ii).NomeStaz.ToUpper = NomeP.ToUpper Then Return True
                For jj = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(ii).NomePtoRil(jj).ToUpper = NomeP.ToUpper Then Return True
                Next
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Moves lat/long points under a GPS station. With no station, the user chooses in FrmSelBase
    ''' whether to keep them as lat/long or to make one of them a base, after which all the others
    ''' become its baselines. With stations, the first station that has a name and a fully non-zero
    ''' position receives the lat/long points: all of them when no station has points yet, otherwise
    ''' only those not already present.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        'se vi sono punti LatLong vado a completare la matrice del libretto delle stazioni GPS 
        'verifico se nuovo jobfile per cui nuove stazioni e baseline
        Dim ii, jj, kk As Short
        Dim NumPtiSuBase As Short = 0
        Dim NumAll As Short = 0
        Dim CalcGPS As CalcGPS
        Dim CoordGeoOid As Co3D

        'verifico presenza di punti da trattare
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0 Then
            ' Nothing to do when both lists are empty.
            Return
        End If

        CalcGPS = New CalcGPS

        ' Only lat/long points and no station: the dialog lists the named points so one can be
        ' offered as the base.
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
            'nessuna stazione gps e soltanto punti latlong
            Dim BaseDaLatLL As New FrmSelBase
            ' ContPtiBase counts the names offered in the dialog.
            Dim ContPtiBase As Short = 0
            BaseDaLatLL.ListPuntiLL1.Items.Clear()
            For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' Rows blanked by EliminaMisureGpsDoppie are not offered.
                If Not Libretto.LibLatLong(ii).NomePtoRil.Trim = "" Then
                    BaseDaLatLL.ListPuntiLL1.Items.Add(Libretto.LibLatLong(ii).NomePtoRil)
                    ContPtiBase = ContPtiBase + 1
                End If
            Next
            ' The first entry is preselected, so a base name is available without a click.
            BaseDaLatLL.ListPuntiLL1.SelectedIndex = 0
            '#############################################################
            BaseDaLatLL.ShowDialog()
            ' Keeping the points as lat/long ends the method with the lists unchanged.
            If BaseDaLatLL.OpPuntiLatLon.Checked Then
                BaseDaLatLL.Close()
                BaseDaLatLL.Dispose()
                Exit Sub
            Else
                If BaseDaLatLL.OpSelBase.Checked Then
                    ' The selected list text is the name of the base point.
                    Dim NomeBase As String = BaseDaLatLL.ListPuntiLL1.Text
                    'aggiungo una staz baseline
                    If AggiungiBaseDaLatLong(NomeBase) Then
                        'aggiunta dei punti lat long che ricadono su di una baseline allo stato di Armamento
                        NumPtiSuBase = 1
                        ' kk counts the baselines added to station 1, starting from 1.
                        kk = 0
                        For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                                'aggiungo punto sul libretto delle stazioni Gps l'ultima inserita
                                CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(ii).LatPtoRil, Libretto.LibLatLong(ii).LongPtoRil, Libretto.LibLatLong(ii).HEllPtoRil, 3, CoordGeoOid.x, CoordGeoOid.y, CoordGeoOid.z)
                                kk = kk + 1
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).NomePtoRil(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).HAntenna(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).CodePtoRil(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).DescrPtoRil(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Matrice(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Pdop(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Gdop(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Hprec(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Vprec(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).NSat(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Qual(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).DataRil(kk)
                                ReDim Preserve Libretto.LibGPS(NumPtiSuBase).OraRil(kk)
                                Libretto.LibGPS(NumPtiSuBase).NomePtoRil(kk) = Libretto.LibLatLong(ii).NomePtoRil
                                ' Baselines are relative to the station created by
                                ' AggiungiBaseDaLatLong, which is station 1.
                                Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).x = CoordGeoOid.x - Libretto.LibGPS(NumPtiSuBase).Geocentriche.x
                                Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).y = CoordGeoOid.y - Libretto.LibGPS(NumPtiSuBase).Geocentriche.y
                                Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).z = CoordGeoOid.z - Libretto.LibGPS(NumPtiSuBase).Geocentriche.z
                                Libretto.LibGPS(NumPtiSuBase).HAntenna(kk) = Libretto.LibLatLong(ii).HAnt
                                Libretto.LibGPS(NumPtiSuBase).CodePtoRil(kk) = Libretto.LibLatLong(ii).CodePtoRil
                                Libretto.LibGPS(NumPtiSuBase).DescrPtoRil(kk) = Libretto.LibLatLong(ii).DescrPtoRil
                                Libretto.LibGPS(NumPtiSuBase).Matrice(kk) = Libretto.LibLatLong(ii).Matrice
                                Libretto.LibGPS(NumPtiSuBase).Pdop(kk) = Libretto.LibLatLong(ii).PDop
                                Libretto.LibGPS(NumPtiSuBase).Gdop(kk) = Libretto.LibLatLong(ii).GDop
                                Libretto.LibGPS(NumPtiSuBase).Hprec(kk) = Libretto.LibLatLong(ii).HPrec
                                Libretto.LibGPS(NumPtiSuBase).Vprec(kk) = Libretto.LibLatLong(ii).VPrec
                                Libretto.LibGPS(NumPtiSuBase).NSat(kk) = Libretto.LibLatLong(ii).NSat
                                Libretto.LibGPS(NumPtiSuBase).Qual(kk) = Libretto.LibLatLong(ii).Qual
                                Libretto.LibGPS(NumPtiSuBase).DataRil(kk) = Libretto.LibLatLong(ii).DataRil
                                Libretto.LibGPS(NumPtiSuBase).OraRil(kk) = Libretto.LibLatLong(ii).OraRil
                            End If
                        Next
                        ' All lat/long points are now baselines of the new station, so the list is
                        ' reset to its empty slot 0.
                        ReDim Libretto.LibLatLong(0)
                    End If
                    ' The dialog is closed and disposed on both outcomes before leaving.
                    BaseDaLatLL.Close()
                    BaseDaLatLL.Dispose()
                    Exit Sub
                End If
            End If
        End If
        '##############################aggiungo i punti lat long che ricadono su di una baseline allo stato di Armamento
        For ii = 1 To Libretto.LibGPS.GetUpperBound(0)
            'aggiunta in funzione dello stato di accensione..
            If Not Libretto.LibGPS(ii).NomeStaz.ToUpper = "" And Not Libretto.LibGPS(ii).Geocentriche.x = 0 And Not Libretto.LibGPS(ii).Geocentriche.y = 0 And Not Libretto.LibGPS(ii).Geocentriche.z = 0 Then
                ' Only the first qualifying station is remembered, and all lat/long points go to
                ' that one.
                If NumPtiSuBase = 0 Then
                    NumPtiSuBase = ii
                End If
                ' NumAll totals the named baseline points over all qualifying stations and decides
                ' which of the two branches below runs.
                For jj = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibGPS(ii).NomePtoRil(jj) = "" Then
                        NumAll = NumAll + 1
                    End If
                Next
            End If
        Next

        ' No station has points yet: every named lat/long point becomes a baseline of the chosen
        ' station, and the lat/long list is emptied.
        If NumAll = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And NumPtiSuBase > 0 Then
            'aggiunta dei punti lat long che ricadono su di una baseline senza caricamento di punti allineamento
            For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                    ' Same geocentric conversion as for points read from the database, so both
                    ' kinds of baselines are comparable.
                    CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(ii).LatPtoRil, Libretto.LibLatLong(ii).LongPtoRil, Libretto.LibLatLong(ii).HEllPtoRil, 3, CoordGeoOid.x, CoordGeoOid.y, CoordGeoOid.z)
                    ' kk is still 0 here, so the points fill the station from index 1.
                    kk = kk + 1
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).NomePtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).HAntenna(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).CodePtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).DescrPtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Matrice(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Pdop(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Gdop(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Hprec(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Vprec(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).NSat(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Qual(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).DataRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).OraRil(kk)
                    Libretto.LibGPS(NumPtiSuBase).NomePtoRil(kk) = Libretto.LibLatLong(ii).NomePtoRil
                    ' The chosen station's Geocentriche is non-zero by the selection test above.
                    Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).x = CoordGeoOid.x - Libretto.LibGPS(NumPtiSuBase).Geocentriche.x
                    Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).y = CoordGeoOid.y - Libretto.LibGPS(NumPtiSuBase).Geocentriche.y
                    Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).z = CoordGeoOid.z - Libretto.LibGPS(NumPtiSuBase).Geocentriche.z
                    Libretto.LibGPS(NumPtiSuBase).HAntenna(kk) = Libretto.LibLatLong(ii).HAnt
                    Libretto.LibGPS(NumPtiSuBase).CodePtoRil(kk) = Libretto.LibLatLong(ii).CodePtoRil
                    Libretto.LibGPS(NumPtiSuBase).DescrPtoRil(kk) = Libretto.LibLatLong(ii).DescrPtoRil
                    Libretto.LibGPS(NumPtiSuBase).Matrice(kk) = Libretto.LibLatLong(ii).Matrice
                    Libretto.LibGPS(NumPtiSuBase).Pdop(kk) = Libretto.LibLatLong(ii).PDop
                    Libretto.LibGPS(NumPtiSuBase).Gdop(kk) = Libretto.LibLatLong(ii).GDop
                    Libretto.LibGPS(NumPtiSuBase).Hprec(kk) = Libretto.LibLatLong(ii).HPrec
                    Libretto.LibGPS(NumPtiSuBase).Vprec(kk) = Libretto.LibLatLong(ii).VPrec
                    Libretto.LibGPS(NumPtiSuBase).NSat(kk) = Libretto.LibLatLong(ii).NSat
                    Libretto.LibGPS(NumPtiSuBase).Qual(kk) = Libretto.LibLatLong(ii).Qual
                    Libretto.LibGPS(NumPtiSuBase).DataRil(kk) = Libretto.LibLatLong(ii).DataRil
                    Libretto.LibGPS(NumPtiSuBase).OraRil(kk) = Libretto.LibLatLong(ii).OraRil

                End If
            Next
            ' All lat/long points have been moved, so the list returns to its empty slot 0.
            ReDim Libretto.LibLatLong(0)
        ElseIf NumAll > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And NumPtiSuBase > 0 Then
            'aggiunta dei punti lat long che ricadono su di una baseline con riempimento punti allineamento
            kk = Libretto.LibGPS(NumPtiSuBase).NomePtoRil.GetUpperBound(0)
            ' Some stations already have points: new baselines are appended after the existing
            ' ones of the chosen station, names already present as a station or baseline are
            ' skipped, and each moved row is blanked.
            For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' Example: a station with baselines P1 and P2 and lat/long points P2 and P3 gains
                ' only P3, at index 3; the lat/long P2 stays in the list.
                If PuntoBaselinePresente(Libretto.LibLatLong(ii).NomePtoRil) = False Then
                    'aggiungo punto sul libretto delle stazioni Gps l'ultima inserita
                    CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(ii).LatPtoRil, Libretto.LibLatLong(ii).LongPtoRil, Libretto.LibLatLong(ii).HEllPtoRil, 3, CoordGeoOid.x, CoordGeoOid.y, CoordGeoOid.z)
                    kk = kk + 1
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).NomePtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).HAntenna(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).CodePtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).DescrPtoRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Matrice(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Pdop(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Gdop(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Hprec(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Vprec(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).NSat(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).Qual(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).DataRil(kk)
                    ReDim Preserve Libretto.LibGPS(NumPtiSuBase).OraRil(kk)
                    Libretto.LibGPS(NumPtiSuBase).NomePtoRil(kk) = Libretto.LibLatLong(ii).NomePtoRil
                    Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).x = CoordGeoOid.x - Libretto.LibGPS(NumPtiSuBase).Geocentriche.x
                    Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).y = CoordGeoOid.y - Libretto.LibGPS(NumPtiSuBase).Geocentriche.y
                    Libretto.LibGPS(NumPtiSuBase).BaselinePtoRil(kk).z = CoordGeoOid.z - Libretto.LibGPS(NumPtiSuBase).Geocentriche.z
                    Libretto.LibGPS(NumPtiSuBase).HAntenna(kk) = Libretto.LibLatLong(ii).HAnt
                    Libretto.LibGPS(NumPtiSuBase).CodePtoRil(kk) = Libretto.LibLatLong(ii).CodePtoRil
                    Libretto.LibGPS(NumPtiSuBase).DescrPtoRil(kk) = Libretto.LibLatLong(ii).DescrPtoRil
                    Libretto.LibGPS(NumPtiSuBase).Matrice(kk) = Libretto.LibLatLong(ii).Matrice
                    Libretto.LibGPS(NumPtiSuBase).Pdop(kk) = Libretto.LibLatLong(ii).PDop
                    Libretto.LibGPS(NumPtiSuBase).Gdop(kk) = Libretto.LibLatLong(ii).GDop
                    Libretto.LibGPS(NumPtiSuBase).Hprec(kk) = Libretto.LibLatLong(ii).HPrec
                    Libretto.LibGPS(NumPtiSuBase).Vprec(kk) = Libretto.LibLatLong(ii).VPrec
                    Libretto.LibGPS(NumPtiSuBase).NSat(kk) = Libretto.LibLatLong(ii).NSat
                    Libretto.LibGPS(NumPtiSuBase).Qual(kk) = Libretto.LibLatLong(ii).Qual
                    Libretto.LibGPS(NumPtiSuBase).DataRil(kk) = Libretto.LibLatLong(ii).DataRil
                    Libretto.LibGPS(NumPtiSuBase).OraRil(kk) = Libretto.LibLatLong(ii).OraRil
                    ' Blanking marks the row for the compaction below. A later row with the same
                    ' name is then skipped, since the name is already among the station's
                    ' baselines.
                    Libretto.LibLatLong(ii).NomePtoRil = ""
                End If
            Next
            ' Same packing as in EliminaMisureGpsDoppie: rows with a name are kept, in their
            ' original order.
            jj = 0
            For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                    jj = jj + 1
                    Libretto.LibLatLong(jj) = Libretto.LibLatLong(ii)
                End If
            Next
            ' What remains are the lat/long points whose names were already present as a station
            ' or baseline.
            ReDim Preserve Libretto.LibLatLong(jj)
        End If
    End Sub

    ''' <summary>
    ''' Turns the lat/long point named NomeB into the only GPS station, replacing LibGPS, and
    ''' removes every lat/long row with that name. Returns False, leaving LibGPS untouched, when no
    ''' row has that name.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(ByVal NomeB As String) As Boolean
        'aggiunge uno stazione base GPS partendo da LatLong
        'verifco presenza punto baseline e memorizzo numero riga
        Dim NumPt As Integer
        Dim NumRig As Integer = 0
        For NumPt = 1 To Libretto.LibLatLong.GetUpperBound(0)
            ' Exact, case-sensitive match against the name chosen in the dialog, which comes from
            ' the same list.
            If Libretto.LibLatLong(NumPt).NomePtoRil = NomeB Then
                ' The first matching row supplies the coordinates; later rows with the same name
                ' are only blanked.
                If NumRig = 0 Then NumRig = NumPt
                Libretto.LibLatLong(NumPt).NomePtoRil = ""
            End If
        Next
        'esco con errore se non trovato
        If NumRig = 0 Then Return False
        'aggiunge nuova baseline allo stato di Armamento
        ReDim Libretto.LibGPS(1)
        ' The station takes the point's name, so PuntoBaselinePresente will later report that name
        ' as present.
        Libretto.LibGPS(1).NomeStaz = NomeB
        Libretto.LibGPS(1).Base_RTK = False
        Libretto.LibGPS(1).HBase = 0
        Libretto.LibGPS(1).DescrStaz = "Reference"
        Dim CalcGPS As New CalcGPS
        Dim CoordBase As Co3D

        ' The station height is the ellipsoid height minus the antenna height. Example: HEll 100.5
        ' and HAnt 2.0 place the base at 98.5.
        CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(NumRig).LatPtoRil, Libretto.LibLatLong(NumRig).LongPtoRil, Libretto.LibLatLong(NumRig).HEllPtoRil - Libretto.LibLatLong(NumRig).HAnt, 3, CoordBase.x, CoordBase.y, CoordBase.z)

        ' The blanked row still holds its coordinates, which are read here after its name was
        ' cleared.
        Libretto.LibGPS(1).Geocentriche = CoordBase

        ' inserisco data e ora della linea di base come quella del punto usato
        If IsDate(Libretto.LibLatLong(NumRig).DataRil) Then
            ' Start and end are the same instant, the measurement time of that point, or the
            ' current date or time when the text is not valid.
            Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(NumRig).DataRil
            Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(NumRig).DataRil
        Else
            Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
            Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
        End If

        If IsDate(Libretto.LibLatLong(NumRig).OraRil) Then
            Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(NumRig).OraRil
            Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(NumRig).OraRil
        Else
            Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
            Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
        End If

        Return True

    End Function
    ''' <summary>
    ''' Makes sure at least one named point carries a [VRS] tag. If none does, the first named
    ''' baseline point of the first named station gets [VRS] appended to its description, or,
    ''' failing that, the first named lat/long point. Example: nn becomes nn[VRS].
    ''' </summary>
    Private Sub AggiungiVRS()
        'se il flag [VRS] non è presente lo aggiungo al primo punto valido
        If VerificaPresenzaVRS() Then Return
        'Trattamento dei punti GPS
        For ii As Short = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Stations are tried before lat/long points, so a baseline point gets the tag whenever
            ' one exists.
            If Not Libretto.LibGPS(ii).NomeStaz.ToUpper = "" Then
                For kk As Short = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibGPS(ii).NomePtoRil(kk) = "" Then
                        Libretto.LibGPS(ii).DescrPtoRil(kk) = Libretto.LibGPS(ii).DescrPtoRil(kk) & "[VRS]"
                        ' Returns after the first tag, so only one point is changed.
                        Return
                    End If
                Next
            End If
        Next
        'Trattamento dei punti LatLong
        For ii As Short = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                Libretto.LibLatLong(ii).DescrPtoRil = Libretto.LibLatLong(ii).DescrPtoRil & "[VRS]"
                Return
            End If
        Next
    End Sub
    ''' <summary>
    ''' Case-insensitive check over named baseline and lat/long points only; rows with an empty name
    ''' do not count.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        For ii As Short = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Not Libretto.LibGPS(ii).NomeStaz.ToUpper = "" Then
                For kk As Short = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    ' AndAlso skips the description of rows with an empty name.
                    If Not Libretto.LibGPS(ii).NomePtoRil(kk) = "" AndAlso Libretto.LibGPS(ii).DescrPtoRil(kk).ToUpper.IndexOf("[VRS]") >= 0 Then
                        Return True
                    End If
                Next
            End If
        Next
        For ii As Short = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Not Libretto.LibLatLong(ii).NomePtoRil = "" AndAlso Libretto.LibLatLong(ii).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Cleans EntCAD and writes it to FileCAD. Blank vertex entries are removed, entities with too
    ''' few vertices are marked Tipo 0, 3D faces with 6, 9, 12 or 15 vertices are split into
    ''' triangles, and the rest are written after a leading count.
    ''' </summary>
    Private Sub MemorizzaFileCAD(ByVal FileCAD As String)
        ' controllo delle entità e scrittura su file
        Dim ii, jj As Short

        Dim ListaPtiTemp() As String
        Dim nn As Short
        Dim NumV1 As Integer
        '#############scrittura delle entita su file temporaneo

        ' correggo entità con errori e dati mancanti
        NumV1 = EntCAD.GetUpperBound(0)
        ' The upper bound is taken once, so entities appended by splitting inside the loop are not
        ' revisited; VB evaluates the For limit only at the start.
        For ii = 1 To NumV1
            nn = 0
            ' The temporary list is sized to the current vertex count and filled from index 1.
            ReDim ListaPtiTemp(EntCAD(ii).Numv)
            For jj = 1 To EntCAD(ii).Numv
                If Not IsNothing(EntCAD(ii).ListPoint(jj)) Then
                    If Not EntCAD(ii).ListPoint(jj).Trim = "" Then
                        nn = nn + 1
                        ListaPtiTemp(nn) = EntCAD(ii).ListPoint(jj)
                    End If
                End If
            Next
            ' Only entities that lost vertices are rebuilt. Example: points A, empty, B with Numv
            ' 3 become A, B with Numv 2.
            If nn <> EntCAD(ii).Numv Then
                ReDim EntCAD(ii).ListPoint(nn)
                EntCAD(ii).Numv = nn
                For jj = 1 To nn
                    EntCAD(ii).ListPoint(jj) = ListaPtiTemp(jj)
                Next
            End If
            ' trasformo le entità 3dface in più facce 3d
            Select Case EntCAD(ii).Tipo
                ' An entity with fewer vertices than its type needs is set to Tipo 0 and is left
                ' out of the output.
                Case 1 'face 3d
                    If EntCAD(ii).Numv < 2 Then
                        EntCAD(ii).Tipo = 0
                    End If
                Case 3  ' punti
                    If EntCAD(ii).Numv = 0 Then EntCAD(ii).Tipo = 0
                ' Four or more vertices are taken as consecutive triples. Each extra triple
                ' becomes a copy of the entity with three vertices, and the original keeps its
                ' first three.
                Case 4  '3dface
                    If EntCAD(ii).Numv < 3 Then
                        EntCAD(ii).Tipo = 0
                    ElseIf EntCAD(ii).Numv > 3 Then
                        Select Case EntCAD(ii).Numv
                            ' Example: Numv 6 adds one entity with vertices 4 to 6, and Numv 9
                            ' adds two (4 to 6 and 7 to 9). Counts that are not 6, 9, 12 or 15,
                            ' such as 7, add nothing but are still cut to three.
                            Case 6
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                ' The copy inherits type, layer, colour and the other attributes;
                                ' only its vertex list is replaced.
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(3 + jj)
                                Next
                            Case 9
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(3 + jj)
                                Next
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(6 + jj)
                                Next
                            Case 12
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(3 + jj)
                                Next
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(6 + jj)
                                Next
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(9 + jj)
                                Next
                            Case 15
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(3 + jj)
                                Next
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(6 + jj)
                                Next
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(9 + jj)
                                Next
                                NumV1 = NumV1 + 1
                                ReDim Preserve EntCAD(NumV1)
                                EntCAD(NumV1) = EntCAD(ii)
                                EntCAD(NumV1).Numv = 3
                                ReDim EntCAD(NumV1).ListPoint(3)
                                For jj = 1 To 3
                                    EntCAD(NumV1).ListPoint(jj) = EntCAD(ii).ListPoint(12 + jj)
                                Next
                        End Select
                        EntCAD(ii).Numv = 3
                        ' ReDim Preserve drops the vertices that moved into the copies.
                        ReDim Preserve EntCAD(ii).ListPoint(3)
                    End If
                ' Two vertices turn a type-8 entity into type 1; fewer drop it.
                Case 8  '3dTxt
                    If EntCAD(ii).Numv = 2 Then EntCAD(ii).Tipo = 1
                    If EntCAD(ii).Numv < 2 Then EntCAD(ii).Tipo = 0
                Case 10 'long desc
                    If EntCAD(ii).Numv = 0 Then EntCAD(ii).Tipo = 0
                Case 51 'freccia2d
                    If EntCAD(ii).Numv < 2 Then EntCAD(ii).Tipo = 0
                Case 52 'tip2d
                    If EntCAD(ii).Numv < 2 Then EntCAD(ii).Tipo = 0
                Case 53 'croce2d
                    If EntCAD(ii).Numv < 3 Then EntCAD(ii).Tipo = 0
            End Select
        Next

        '##############################
        Dim Appo As Short = 0
        ' Appo is the count of entities written, so it must skip the same Tipo 0 entries as the
        ' loop below.
        For ii = 1 To EntCAD.GetUpperBound(0)
            If Not EntCAD(ii).Tipo = 0 Then Appo = Appo + 1
        Next
        Using sw As New StreamWriter(FileCAD, False, System.Text.Encoding.Default)
            sw.WriteLine(Appo.ToString.Trim)
            ' Written in array order, including the triangles appended at the end by the split.
            For ii = 1 To EntCAD.GetUpperBound(0)
                If Not EntCAD(ii).Tipo = 0 Then
                    ' One header line per entity with fields separated by ChrW(1), ending with the
                    ' vertex count, followed by one line per vertex.
                    sw.WriteLine("ec" & ChrW(1) & EntCAD(ii).Tipo.ToString.Trim & ChrW(1) & EntCAD(ii).idEnt & ChrW(1) & EntCAD(ii).Layer & ChrW(1) & EntCAD(ii).Stri & ChrW(1) & EntCAD(ii).Colore.ToString.Trim & ChrW(1) & EntCAD(ii).TipoLinea.ToString.Trim & ChrW(1) & EntCAD(ii).Flag.ToString.Trim & ChrW(1) & EntCAD(ii).Dato1.ToString.Trim.Replace(",", ".") & ChrW(1) & EntCAD(ii).Dato2.ToString.Trim.Replace(",", ".") & ChrW(1) & EntCAD(ii).Numv.ToString.Trim)
                    For jj = 1 To EntCAD(ii).Numv
                        sw.WriteLine(EntCAD(ii).ListPoint(jj))
                    Next
                End If
            Next
            sw.Close()
        End Using

    End Sub
    ''' <summary>
    ''' Formats a value with a VB format pattern, forces a dot decimal separator and, when Campo is
    ''' non-zero, pads on the right to that width. Example: 1.5 with "0.000" and Campo 8 gives
    ''' "1.500" followed by three spaces; a longer result is never truncated.
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String
        MyOutFormat = Format(MyValue, MyDecimal)
        ' Replacing every comma also turns any grouping commas into dots, so patterns used here
        ' contain no thousands grouping.
        MyOutFormat = MyOutFormat.Replace(",", ".")
        If Not Campo = 0 Then
            If MyOutFormat.Length < Campo Then
                MyOutFormat = MyOutFormat & Space(Campo - MyOutFormat.Length)
            End If
        End If
    End Function
#End Region
 
#Region "Scrittura file THR"
    ''' <summary>
    ''' Writes Libretto to FileTHR as a sequence of #tag# headers, each followed by its lines.
    ''' Per-point lines are fields joined and ended by |, and numbers use dot decimals. Rows with an
    ''' empty name are skipped in every section, and missing GPS dates and times are filled with the
    ''' current moment.
    ''' </summary>
    Private Sub CreaFileTHR()
        Dim ii, jj As Short
        Dim Stri As String

        'creo l'accesso al file
        Using sw As New StreamWriter(FileTHR, False, System.Text.Encoding.Default)

            'scrivo l'intestazione del lavoro
            sw.WriteLine("#titolo#")
            ' Header sections come first, always in this order: title, location, survey type,
            ' angle unit, notes, GPS reference block and false origin.
            sw.WriteLine(Libretto.Titolo)
            sw.WriteLine("#loc#")
            sw.WriteLine("Nessuna")
            sw.WriteLine("#tipo#")
            sw.WriteLine("IZ")
            sw.WriteLine("#angoli#")
            sw.WriteLine("CENT")
            sw.WriteLine("#note#")
            ' ChrW(1) stands in for line breaks, so the notes occupy a single line.
            sw.WriteLine(Libretto.Annotazioni.Replace(vbCrLf, ChrW(1)))
            sw.WriteLine("#rifgps#")
            ' Seventeen values in fixed order follow #rifgps#: TipoTrasfGPS, TipoAltiGPS, RifGPS,
            ' FusoUTM, OndulMedia, FattScala, the three translations, the rotation and Param1 to
            ' Param7.
            sw.WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
            sw.WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
            sw.WriteLine(Libretto.RifGPS.ToString.Trim)
            sw.WriteLine(Libretto.FusoUTM.ToString.Trim)
            sw.WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            ' Every numeric ToString is followed by a comma-to-dot replace, so the file reads the
            ' same whatever the machine's decimal separator.
            sw.WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))
            ' Always written, even when both values are 0.
            sw.WriteLine("#falsaorigine#")
            sw.WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            ' se sono disponibili immagini associate ai punti salvo la directory
            If IO.Directory.Exists(JobImgFolder) Then
                ' Written only when the image folder actually exists.
                sw.WriteLine("#dirimg#")
                sw.WriteLine(JobImgFolder)
            End If

            'inserisco le stazioni
            For ii = 1 To Libretto.LibStaz.GetUpperBound(0)
                ' Station block: name, height and description, then one line per observed point.
                If Not Libretto.LibStaz(ii).NomeStaz = "" Then
                    sw.WriteLine("#stazione#")
                    'controllo
                    sw.WriteLine(Libretto.LibStaz(ii).NomeStaz)
                    sw.WriteLine(Libretto.LibStaz(ii).HStaz.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Libretto.LibStaz(ii).DescrStaz)

                    ' Observed points with an empty name are skipped.
                    For jj = 1 To Libretto.LibStaz(ii).NomePtoRil.GetUpperBound(0)
                        If Not Libretto.LibStaz(ii).NomePtoRil(jj) = "" Then
                            ' Seven fields per line, each followed by |, so the line ends with a
                            ' separator.
                            Stri = Libretto.LibStaz(ii).NomePtoRil(jj) & "|" & _
                                   Libretto.LibStaz(ii).AzimPtoRil(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                   Libretto.LibStaz(ii).ZenPtoRil(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                   Libretto.LibStaz(ii).DistPtoRil(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                   Libretto.LibStaz(ii).HPrPtoRil(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                   Libretto.LibStaz(ii).DescrPtoRil(jj) & "|" & _
                                   Libretto.LibStaz(ii).CodePtoRil(jj) & "|"
                            sw.WriteLine(Stri)
                        End If
                    Next
                End If
            Next

            'inserisco le stazioni gps
            For ii = 1 To Libretto.LibGPS.GetUpperBound(0)
                ' GPS station block: name, geocentric X, Y, Z, base height, description, BAS or
                ' RTK, L1 or L2, a fixed PDOP limit, start date and time, end date and time, then
                ' one line per baseline point.
                If Not Libretto.LibGPS(ii).NomeStaz = "" Then
                    sw.WriteLine("#stazione_gps#")
                    'controllo
                    sw.WriteLine(Libretto.LibGPS(ii).NomeStaz)
                    sw.WriteLine(Libretto.LibGPS(ii).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Libretto.LibGPS(ii).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Libretto.LibGPS(ii).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Libretto.LibGPS(ii).HBase.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Libretto.LibGPS(ii).DescrStaz)
                    ' Base_RTK True writes BAS, otherwise RTK.
                    If Libretto.LibGPS(ii).Base_RTK Then
                        sw.WriteLine("BAS")
                    Else
                        sw.WriteLine("RTK")
                    End If
                    ' Mono_Doppia True writes L1, otherwise L2.
                    If Libretto.LibGPS(ii).Mono_Doppia Then
                        sw.WriteLine("L1")
                    Else
                        sw.WriteLine("L2")
                    End If
                    ' The PDOP label and its 3.0 value are the same for every station.
                    sw.WriteLine("PDOP")
                    sw.WriteLine("3.0")
                    ' data e ora inizio
                    sw.WriteLine(Libretto.LibGPS(ii).DataInizio) 'data inizio
                    sw.WriteLine(Libretto.LibGPS(ii).OraInizio)  'ora inizio
                    ' data e ora fine
                    sw.WriteLine(Libretto.LibGPS(ii).DataFine) 'data fine
                    sw.WriteLine(Libretto.LibGPS(ii).OraFine)  'ora fine

                    ' Points with an empty name are skipped, as in the other sections.
                    For jj = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                        If Not Libretto.LibGPS(ii).NomePtoRil(jj) = "" Then
                            'gestione inserimento dataora non disponibili
                            If IsNothing(Libretto.LibGPS(ii).DataRil(jj)) Then
                                ' Missing or blank dates and times are replaced in Libretto
                                ' itself, not only in the output.
                                Libretto.LibGPS(ii).DataRil(jj) = Format(Now, "dd/MM/yyyy")
                            ElseIf Libretto.LibGPS(ii).DataRil(jj).Trim = "" Then
                                Libretto.LibGPS(ii).DataRil(jj) = Format(Now, "dd/MM/yyyy")
                            End If
                            If IsNothing(Libretto.LibGPS(ii).OraRil(jj)) Then
                                Libretto.LibGPS(ii).OraRil(jj) = Format(Now, "HH:mm:ss")
                            ElseIf Libretto.LibGPS(ii).OraRil(jj).Trim = "" Then
                                Libretto.LibGPS(ii).OraRil(jj) = Format(Now, "HH:mm:ss")
                            End If
                            ' Baseline line order: name, dX, dY, dZ, antenna height, description,
                            ' code, matrix, PDOP, GDOP, horizontal and vertical precision,
                            ' satellites, quality, date and time.
                            Stri = Libretto.LibGPS(ii).NomePtoRil(jj) & "|" & _
                                Libretto.LibGPS(ii).BaselinePtoRil(jj).x.ToString.Trim.Replace(",", ".") & "|" & _
                                Libretto.LibGPS(ii).BaselinePtoRil(jj).y.ToString.Trim.Replace(",", ".") & "|" & _
                                Libretto.LibGPS(ii).BaselinePtoRil(jj).z.ToString.Trim.Replace(",", ".") & "|" & _
                                Libretto.LibGPS(ii).HAntenna(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                Libretto.LibGPS(ii).DescrPtoRil(jj) & "|" & _
                                Libretto.LibGPS(ii).CodePtoRil(jj) & "|" & _
                                Libretto.LibGPS(ii).Matrice(jj) & "|" & _
                                MyOutFormat(Libretto.LibGPS(ii).Pdop(jj), "0.000") & "|" & _
                                MyOutFormat(Libretto.LibGPS(ii).Gdop(jj), "0.000") & "|" & _
                                MyOutFormat(Libretto.LibGPS(ii).Hprec(jj), "0.0000") & "|" & _
                                MyOutFormat(Libretto.LibGPS(ii).Vprec(jj), "0.0000") & "|" & _
                                MyOutFormat(Libretto.LibGPS(ii).NSat(jj), "0") & "|" & _
                                MyOutFormat(Libretto.LibGPS(ii).Qual(jj), "0") & "|" & _
                                Libretto.LibGPS(ii).DataRil(jj) & "|" & _
                                Libretto.LibGPS(ii).OraRil(jj) & "|"
                            sw.WriteLine(Stri)
                        End If
                    Next
                End If
            Next

            'inserisco gli allineamenti
            For ii = 1 To Libretto.LibAllin.GetUpperBound(0)
                ' Alignments with no start point are skipped.
                If Not Libretto.LibAllin(ii).PtoStart = "" Then
                    sw.WriteLine("#allineamento#")
                    'prima riga punto iniziale -punto finale - correzione
                    sw.WriteLine("allin|" & Libretto.LibAllin(ii).PtoStart & "|" & Libretto.LibAllin(ii).PtoEnd & "|" & Libretto.LibAllin(ii).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                    'seconda riga descrizione allineamento ed impostazione stumentale
                    If Libretto.LibAllin(ii).Strumentale Then
                        ' A *S* prefix on the description line marks an instrument alignment.
                        sw.WriteLine("*S*" & Libretto.LibAllin(ii).DescrAllin)
                    Else
                        sw.WriteLine(Libretto.LibAllin(ii).DescrAllin)
                    End If
                    'righe successive punti di allineamento con distanze e descrizioni
                    For jj = 1 To Libretto.LibAllin(ii).NomePtoRil.GetUpperBound(0)
                        If Not Libretto.LibAllin(ii).NomePtoRil(jj) = "" Then
                            Stri = Libretto.LibAllin(ii).NomePtoRil(jj) & "|" & _
                                   Libretto.LibAllin(ii).Distanza(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                   Libretto.LibAllin(ii).Squadro(jj).ToString.Trim.Replace(",", ".") & "|" & _
                                   Libretto.LibAllin(ii).DescrPtoRil(jj) & "|" & _
                                   Libretto.LibAllin(ii).CodePtoRil(jj) & "|"
                            sw.WriteLine(Stri)
                        End If
                    Next
                End If
            Next

            'inserisco i punti noti
            For ii = 1 To Libretto.LibXYZ.GetUpperBound(0)
                ' Each known point gets its own #passnoto# tag line.
                If Not Libretto.LibXYZ(ii).NomePtoRil = "" Then
                    sw.WriteLine("#passnoto#")
                    Stri = Libretto.LibXYZ(ii).NomePtoRil & "|" & _
                           Libretto.LibXYZ(ii).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" & _
                           Libretto.LibXYZ(ii).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" & _
                           Libretto.LibXYZ(ii).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" & _
                           Libretto.LibXYZ(ii).DescrPtoRil & "|" & _
                           Libretto.LibXYZ(ii).CodePtoRil & "|"
                    sw.WriteLine(Stri)
                End If
            Next

            'inserisco i punti latitudine longitudine
            For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                    ' Each lat/long point gets its own #passll# line; empty dates and times are
                    ' filled as for GPS points.
                    sw.WriteLine("#passll#")
                    'gestione inserimento dataora non disponibili
                    If IsNothing(Libretto.LibLatLong(ii).DataRil) Then
                        Libretto.LibLatLong(ii).DataRil = Format(Now, "dd/MM/yyyy")
                    ElseIf Libretto.LibLatLong(ii).DataRil.Trim = "" Then
                        Libretto.LibLatLong(ii).DataRil = Format(Now, "dd/MM/yyyy")
                    End If
                    If IsNothing(Libretto.LibLatLong(ii).OraRil) Then
                        Libretto.LibLatLong(ii).OraRil = Format(Now, "HH:mm:ss")
                    ElseIf Libretto.LibLatLong(ii).OraRil.Trim = "" Then
                        Libretto.LibLatLong(ii).OraRil = Format(Now, "HH:mm:ss")
                    End If

                    ' The field order differs from the baseline lines: after the code come PDOP,
                    ' horizontal precision, vertical precision, GDOP and satellites, then matrix,
                    ' quality, date and time. Latitude and longitude are written in radians.
                    Stri = Libretto.LibLatLong(ii).NomePtoRil & "|" & _
                       Libretto.LibLatLong(ii).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).HAnt.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).DescrPtoRil & "|" & _
                       Libretto.LibLatLong(ii).CodePtoRil & "|" & _
                       Libretto.LibLatLong(ii).PDop.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).HPrec.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).VPrec.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).GDop.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).NSat.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).Matrice & "|" & _
                       Libretto.LibLatLong(ii).Qual.ToString.Trim.Replace(",", ".") & "|" & _
                       Libretto.LibLatLong(ii).DataRil & "|" & _
                       Libretto.LibLatLong(ii).OraRil & "|"
                    sw.WriteLine(Stri)
                End If
            Next

            'inserisco il libretto delle livellazioni
            For ii = 1 To Libretto.LibLivell.GetUpperBound(0)
                ' Levelling rows are written only when the observed point has a name.
                If Not Libretto.LibLivell(ii).NomePtoOss = "" Then
                    sw.WriteLine("#livello#")
                    Stri = Libretto.LibLivell(ii).NomePtoStaz & "|" & _
                           Libretto.LibLivell(ii).HLivello.ToString.Trim.Replace(",", ".") & "|" & _
                           Libretto.LibLivell(ii).NomePtoOss & "|" & _
                           Libretto.LibLivell(ii).Lettura.ToString.Trim.Replace(",", ".") & "|"
                    sw.WriteLine(Stri)
                End If
            Next

            'inserisco i punti di inquadramento
            For ii = 1 To Libretto.Inquadramenti.GetUpperBound(0)
                If Not Libretto.Inquadramenti(ii).NomePto = "" Then
                    ' Each control point produces two tagged lines, one for plan position and one
                    ' for height.
                    sw.WriteLine("#ptorxy#")
                    Stri = Libretto.Inquadramenti(ii).NomePto & "|" & _
                    Libretto.Inquadramenti(ii).PosPto.x.ToString.Trim.Replace(",", ".") & "|" & _
                    Libretto.Inquadramenti(ii).PosPto.y.ToString.Trim.Replace(",", ".") & "|" & _
                    Libretto.Inquadramenti(ii).DescrPto & "|"
                    sw.WriteLine(Stri)
                    sw.WriteLine("#ptorz#")
                    Stri = Libretto.Inquadramenti(ii).NomePto & "|" & _
                    Libretto.Inquadramenti(ii).PosPto.z.ToString.Trim.Replace(",", ".") & "|" & _
                    Libretto.Inquadramenti(ii).DescrPto & "|"
                    sw.WriteLine(Stri)
                End If
            Next

            'inserisco le coordinate del punto origine 
            sw.WriteLine("#origine#")
            ' A fixed origin with an empty name and zero coordinates closes the file.
            sw.WriteLine("|0|0|0|")

            sw.Close()
        End Using

        ' Resets the wait cursor left by the import steps.
        Cursor.Current = Cursors.Default

    End Sub
#End Region

#Region "Salvataggio e lettura opzioni"
    ''' <summary>
    ''' Stores the five option checkboxes as True/False text; CaricaOpzioni reads the same five keys
    ''' back.
    ''' </summary>
    Private Sub SalvaOpzioni()

        ' Boolean.ToString gives True or False, which CBool in CaricaOpzioni reads back.
        SetSettingOnMemory("SurvxOpCoord", OpPuntiSurvX.Checked.ToString.Trim)
        SetSettingOnMemory("SurvxOpDoppie", OpElimDoppie.Checked.ToString.Trim)
        SetSettingOnMemory("SurvxOpSR", OpSistRif.Checked.ToString.Trim)
        SetSettingOnMemory("SurvxOpImg", OpImpImg.Checked.ToString.Trim)
        SetSettingOnMemory("SurvxOpElabAuto", OpElabLib.Checked.ToString.Trim)

        ' Writes the settings held in memory to the settings file, once all five values are set.
        SaveFileSetting()

    End Sub
    ''' <summary>
    ''' CBool parses the stored True/False text. The defaults turn every option on except automatic
    ''' processing.
    ''' </summary>
    Private Sub CaricaOpzioni()
        OpPuntiSurvX.Checked = CBool(GetSetting("SurvxOpCoord", "True"))
        OpElimDoppie.Checked = CBool(GetSetting("SurvxOpDoppie", "True"))
        OpSistRif.Checked = CBool(GetSetting("SurvxOpSR", "True"))
        OpImpImg.Checked = CBool(GetSetting("SurvxOpImg", "True"))
        OpElabLib.Checked = CBool(GetSetting("SurvxOpElabAuto", "False"))
    End Sub
#End Region

#Region "Funzioni di gestione dei dati del libretto"
    ''' <summary>
    ''' Replaces Nothing descriptions and codes with a placeholder and turns CR, LF and | into _ in
    ''' every named row, because CreaFileTHR writes one record per line with | as the separator.
    ''' Example: wall|north becomes wall_north.
    ''' </summary>
    Private Sub VerificaDescrizCode()

        'verifico i campi descrizione e code dei dati provenienti dal libretto
        For ii As Short = 1 To Libretto.LibStaz.GetUpperBound(0)
            If Not Libretto.LibStaz(ii).NomeStaz = "" Then
                ' Station descriptions default to Stazione, alignment descriptions to
                ' Allineamento, and point fields to _.
                If IsNothing(Libretto.LibStaz(ii).DescrStaz) Then Libretto.LibStaz(ii).DescrStaz = "Stazione"
                ' vbCrLf is replaced before vbCr and vbLf, so a CR LF pair becomes a single _
                ' rather than two.
                Libretto.LibStaz(ii).DescrStaz = Libretto.LibStaz(ii).DescrStaz.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                For jj As Short = 1 To Libretto.LibStaz(ii).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibStaz(ii).NomePtoRil(jj) = "" Then
                        ' Nothing is replaced before Replace is called on the string.
                        If IsNothing(Libretto.LibStaz(ii).DescrPtoRil(jj)) Then Libretto.LibStaz(ii).DescrPtoRil(jj) = "_"
                        Libretto.LibStaz(ii).DescrPtoRil(jj) = Libretto.LibStaz(ii).DescrPtoRil(jj).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        If IsNothing(Libretto.LibStaz(ii).CodePtoRil(jj)) Then Libretto.LibStaz(ii).CodePtoRil(jj) = "_"
                        Libretto.LibStaz(ii).CodePtoRil(jj) = Libretto.LibStaz(ii).CodePtoRil(jj).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    End If
                Next
            End If
        Next
        For ii As Short = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Not Libretto.LibGPS(ii).NomeStaz = "" Then
                'il campo descrizione non può essere nullo
                If IsNothing(Libretto.LibGPS(ii).DescrStaz) Then Libretto.LibGPS(ii).DescrStaz = "Stazione"
                ' Same scrub for GPS stations and their baseline points.
                Libretto.LibGPS(ii).DescrStaz = Libretto.LibGPS(ii).DescrStaz.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                For jj As Short = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibGPS(ii).NomePtoRil(jj) = "_" Then
                        'il campo descrizione/codice non possono essere nulli
                        If IsNothing(Libretto.LibGPS(ii).DescrPtoRil(jj)) Then Libretto.LibGPS(ii).DescrPtoRil(jj) = "_"
                        Libretto.LibGPS(ii).DescrPtoRil(jj) = Libretto.LibGPS(ii).DescrPtoRil(jj).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        If IsNothing(Libretto.LibGPS(ii).CodePtoRil(jj)) Then Libretto.LibGPS(ii).CodePtoRil(jj) = "_"
                        Libretto.LibGPS(ii).CodePtoRil(jj) = Libretto.LibGPS(ii).CodePtoRil(jj).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    End If
                Next
            End If
        Next
        For ii As Short = 1 To Libretto.LibAllin.GetUpperBound(0)
            If Not Libretto.LibAllin(ii).PtoStart = "" Then
                'il campo descrizione non può essere nullo
                If IsNothing(Libretto.LibAllin(ii).DescrAllin) Then Libretto.LibAllin(ii).DescrAllin = "Allineamento"
                Libretto.LibAllin(ii).DescrAllin = Libretto.LibAllin(ii).DescrAllin.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                For jj As Short = 1 To Libretto.LibAllin(ii).NomePtoRil.GetUpperBound(0)
                    If Not Libretto.LibAllin(ii).NomePtoRil(jj) = "" Then
                        'il campo descrizione/codice non possono essere nulli
                        If IsNothing(Libretto.LibAllin(ii).DescrPtoRil(jj)) Then Libretto.LibAllin(ii).DescrPtoRil(jj) = "_"
                        Libretto.LibAllin(ii).DescrPtoRil(jj) = Libretto.LibAllin(ii).DescrPtoRil(jj).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        If IsNothing(Libretto.LibAllin(ii).CodePtoRil(jj)) Then Libretto.LibAllin(ii).CodePtoRil(jj) = "_"
                        Libretto.LibAllin(ii).CodePtoRil(jj) = Libretto.LibAllin(ii).CodePtoRil(jj).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    End If
                Next
            End If
        Next
        For ii As Short = 1 To Libretto.LibXYZ.GetUpperBound(0)
            If Not Libretto.LibXYZ(ii).NomePtoRil = "" Then
                'il campo descrizione/codice non possono essere nulli
                If IsNothing(Libretto.LibXYZ(ii).DescrPtoRil) Then Libretto.LibXYZ(ii).DescrPtoRil = "_"
                Libretto.LibXYZ(ii).DescrPtoRil = Libretto.LibXYZ(ii).DescrPtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                If IsNothing(Libretto.LibXYZ(ii).CodePtoRil) Then Libretto.LibXYZ(ii).CodePtoRil = "_"
                Libretto.LibXYZ(ii).CodePtoRil = Libretto.LibXYZ(ii).CodePtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
            End If
        Next
        For ii As Short = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Not Libretto.LibLatLong(ii).NomePtoRil = "" Then
                'il campo descrizione/codice non possono essere nulli
                If IsNothing(Libretto.LibLatLong(ii).DescrPtoRil) Then Libretto.LibLatLong(ii).DescrPtoRil = "_"
                Libretto.LibLatLong(ii).DescrPtoRil = Libretto.LibLatLong(ii).DescrPtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                If IsNothing(Libretto.LibLatLong(ii).CodePtoRil) Then Libretto.LibLatLong(ii).CodePtoRil = "_"
                Libretto.LibLatLong(ii).CodePtoRil = Libretto.LibLatLong(ii).CodePtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
            End If
        Next
        For ii As Short = 1 To Libretto.Inquadramenti.GetUpperBound(0)
            If Not Libretto.Inquadramenti(ii).NomePto = "" Then
                'il campo descrizione/codice non possono essere nulli
                If IsNothing(Libretto.Inquadramenti(ii).DescrPto) Then Libretto.Inquadramenti(ii).DescrPto = "_"
                Libretto.Inquadramenti(ii).DescrPto = Libretto.Inquadramenti(ii).DescrPto.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
            End If
        Next
    End Sub
    ''' <summary>
    ''' True when NomeFile, after . and .. segments are resolved, lies inside Cartella. The
    ''' separator appended to the base stops a sibling folder with a longer name from passing.
    ''' Example: with Cartella C:\img, C:\img\P1.jpg passes, C:\img\..\P1.jpg resolves to C:\P1.jpg
    ''' and fails, and C:\img2\P1.jpg fails because it does not start with C:\img\.
    ''' </summary>
    Private Function PercorsoInCartella(ByVal Cartella As String, ByVal NomeFile As String) As Boolean
        Dim baseDir As String = Path.GetFullPath(Cartella).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(NomeFile)
        ' OrdinalIgnoreCase, so differences in letter case between the two paths do not matter.
        Return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Tests whether the current row has a column named StriRec by reading it and catching the
    ''' exception thrown for an unknown name; the value itself is discarded.
    ''' </summary>
    Private Function RecordOK(ByVal dr As SQLiteDataReader, ByVal StriRec As String) As Boolean
        Try
            ' Reading through the indexer is the test; any exception, whatever its cause, gives
            ' False.
            Dim appo As Object = dr(StriRec)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Looks the table name up in sqlite_master with a bound parameter and reports whether any row
    ''' came back.
    ''' </summary>
    Private Function TableOK(ByVal openConnection As System.Data.SQLite.SQLiteConnection, ByVal tableName As String) As Boolean
        ' The name is passed as a parameter, so it is compared as a value and never becomes part
        ' of the SQL text.
        Dim sqlQuery As String = "SELECT name FROM sqlite_master WHERE type='table' AND name=@name;"
        If openConnection.State = ConnectionState.Open Then
            Using command As New SQLiteCommand(sqlQuery, openConnection)
                command.Parameters.AddWithValue("@name", tableName)
                Using tblReader As SQLiteDataReader = command.ExecuteReader()
                    ' HasRows is enough; the row content is not read.
                    If tblReader.HasRows Then
                        'la tavola è presente
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        Else
            ' Throws rather than opening the connection itself, so callers must pass a connection
            ' that is already open.
            Throw New ArgumentException("Data.ConnectionState must be open")
        End If
    End Function
#End Region

#Region "Traduzione automatica"
    ''' <summary>
    ''' Translates the caption, then all nested controls, then the top-level tool strips and menu
    ''' items.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)

        ' Me is always a Form here, so the top-level pass always runs.
        If TypeOf Me Is Form Then
            For Each c As Object In Me.Controls
                If TypeOf c Is ToolStrip Then
                    TraduciToolStrip(DirectCast(c, ToolStrip))
                End If
                If TypeOf c Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(DirectCast(c, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Recurses into every control that has children, so controls inside panels and group boxes are
    ''' translated too; only the listed control types have their Text replaced.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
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
                    TraduciToolStrip(DirectCast(ctl, ToolStrip))

                Case Else

            End Select

            ' The recursion runs for every control with children, including those whose own Text
            ' was not translated.
            If ctl.HasChildren Then
                TraduciControlli(ctl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buttons and labels get their text and tooltip translated; menu items and drop-down buttons
    ''' also recurse into their drop-down items.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each tsItem As ToolStripItem In toolStrip.Items
            If TypeOf tsItem Is ToolStripButton OrElse TypeOf tsItem Is ToolStripLabel Then
                tsItem.Text = TradGlob.TraduciDaMemoria(tsItem.Text)
                tsItem.ToolTipText = TradGlob.TraduciDaMemoria(tsItem.ToolTipText)
            ElseIf TypeOf tsItem Is ToolStripMenuItem Then
                tsItem.Text = TradGlob.TraduciDaMemoria(tsItem.Text)
                TraduciToolStripMenuItems(DirectCast(tsItem, ToolStripMenuItem))
            ElseIf TypeOf tsItem Is ToolStripDropDownButton Then
                tsItem.Text = TradGlob.TraduciDaMemoria(tsItem.Text)
                tsItem.ToolTipText = TradGlob.TraduciDaMemoria(tsItem.ToolTipText)
                TraduciToolStripDropDownButton(DirectCast(tsItem, ToolStripDropDownButton))
            End If
        Next

    End Sub
    ''' <summary>
    ''' Recurses through submenus to any depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each tsItem As ToolStripItem In menuItem.DropDownItems
            tsItem.Text = TradGlob.TraduciDaMemoria(tsItem.Text)
            tsItem.ToolTipText = TradGlob.TraduciDaMemoria(tsItem.ToolTipText)
            If TypeOf tsItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(tsItem, ToolStripMenuItem))
            End If
        Next

    End Sub
    ''' <summary>
    ''' Same as TraduciToolStripMenuItems, but starting from a drop-down button's items.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each tsItem As ToolStripItem In dropDownButton.DropDownItems
            tsItem.Text = TradGlob.TraduciDaMemoria(tsItem.Text)
            tsItem.ToolTipText = TradGlob.TraduciDaMemoria(tsItem.ToolTipText)
            If TypeOf tsItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(tsItem, ToolStripMenuItem))
            End If
        Next

    End Sub
#End Region

End Class
