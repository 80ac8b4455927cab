' Imports survey measurements from three models of total station into a tagged text file, and in a
' second mode writes a list of coordinates back into a job on the instrument. In import mode the
' user picks a portable device and the job files in a configured folder on it are listed. The
' chosen job is copied into ThpTempDir, one of three parsers fills the shared Libretto structure,
' and CreaFileTHR writes Libretto to the path in FileTHR. In reload mode the lines of FileCoord
' are loaded into ListOut, and one of three exporters writes them in the instrument's own layout.
' Every line is split by estrai into the shared StrEstr array, which each caller reads before the
' next split. Modo, and for reload also FileCoord and LibName, are read when the form loads, while
' ThpTempDir and FileTHR are read later during import.
Imports System.IO
Imports MediaDevices
Imports ConfigLib
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

''' <summary>
''' Callers drive the form through its properties. After an import it hides with FileTHR still set
''' and ElabAuto copied from OpElabLib. After BtnClose it hides with FileTHR blank. After a
''' successful reload it closes.
''' </summary>
Public Class FrmObsatoTPS

#Region "Structures"

    ''' <summary>
    ''' One alignment: start and end point, a correction angle, and parallel arrays that share one
    ''' index for each measured point. CreaFileTHR writes entries from index 1 and prefixes the
    ''' description with *S* when Strumentale is set.
    ''' </summary>
    Private Structure LibrettoAllin
        Dim PtoStart As String
        Dim PtoEnd As String
        Dim AngCorr As Single
        Dim DescrAllin As String
        Dim Strumentale As Boolean
        '
        Dim NomePtoRil() As String
        Dim Distanza() As Single
        Dim Squadro() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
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
    ''' GPS station record: header values are written one per line under #stazione_gps#, followed by
    ''' parallel arrays that share the same index for each surveyed point. CreaFileTHR reads every
    ''' array at each index p from 1 up to the upper bound of NomePtoRil, so all of them must be at
    ''' least that long.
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
        ''' <summary>
        ''' When written, Base_RTK True gives BAS and False gives RTK, and Mono_Doppia True gives L1
        ''' and False gives L2.
        ''' </summary>
        Dim Base_RTK As Boolean
        Dim Mono_Doppia As Boolean
        '
        Dim NomePtoRil() As String
        Dim BaselinePtoRil() As Co3D
        Dim HAntenna() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
        Dim Matrice() As String ' 0-1-2-3-4-5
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
    ''' CreaFileTHR writes each entry twice: its x and y under #ptorxy# and its z under #ptorz#.
    ''' </summary>
    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure

    ''' <summary>
    ''' Holds one point per entry rather than parallel arrays. An empty DataRil or OraRil is filled
    ''' with the current date or time when the THR file is written.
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

    ''' <summary>
    ''' An entry is written only when NomePtoOss is not empty.
    ''' </summary>
    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure

    ''' <summary>
    ''' The whole survey book that the import parsers fill and CreaFileTHR writes. Every array keeps
    ''' index 0 as an unused slot: each parser resets them all to a single element and fills from 1,
    ''' and every writing loop starts at 1.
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
        ''' <summary>
        ''' These transformation and projection scalars, with the ones that follow, are written as
        ''' they stand under #rifgps# and #falsaorigine#; none of the parsers in this class assigns
        ''' them.
        ''' </summary>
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

    ''' <summary>
    ''' One instrument station and its observations in parallel arrays, with angles held in gons
    ''' after parsing. The arrays are indexed by a point counter that runs over the whole file, so a
    ''' station's first observation need not sit at index 1. Slots below it hold Nothing names and
    ''' are skipped when written.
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
    ''' A point with known coordinates. In the R20 import its description and code are also copied
    ''' to station observations that have the same name.
    ''' </summary>
    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure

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
        Dim TipoPunto As Short 'Rilevato (0), Caricato (1)
        Dim PtoId1 As String
        Dim PtoId2 As String
        Dim DataRil As String
        Dim OraRil As String
        Dim Risorsa As String
    End Structure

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

    Private Structure Formati 'Formati de interscambio dati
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

#End Region

#Region "Dichiarazioni"

    ''' <summary>
    ''' The single survey book shared by the three parsers, ApplicaDescrizione, idStazione and
    ''' CreaFileTHR. A parser's result lasts only until the next parser resets it.
    ''' </summary>
    Private Libretto As LibrettoMisureTot
    Private EntCAD() As EntitaCAD
    ''' <summary>
    ''' Fields of the last line split by estrai; each call overwrites them.
    ''' </summary>
    Private StrEstr() As String
    ''' <summary>
    ''' Full paths of the job files listed in ListaRilievi. The array is 1-based, so entry i matches
    ''' list row i-1, and index 0 stays empty.
    ''' </summary>
    Private ListLavoriTPS() As String
    ''' <summary>
    ''' Language code read once when the form is created and passed to every Traduci call.
    ''' </summary>
    Private striLingua As String = ConfigManager.GetSetting("Language", "ITA")
    Dim _FileTHR As String
    Dim _FileCoord As String
    Dim _ThpTempDir As String
    ''' <summary>
    ''' Set to OpElabLib.Checked only after a successful import.
    ''' </summary>
    Dim _ElabAuto As Boolean
    ''' <summary>
    ''' 1 selects import and 2 selects reloading coordinates onto the instrument. Load reads it once
    ''' to show the matching controls.
    ''' </summary>
    Dim _Modo As Short
    ''' <summary>
    ''' Initial job name for reload mode; Load cuts it to the model's length and replaces separators
    ''' with underscores.
    ''' </summary>
    Dim _LibName As String

#End Region

#Region "Proprietà"

    ''' <summary>
    ''' Path of the output file that CreaFileTHR writes; BtnClose blanks it.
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
    ''' Comma-separated coordinate file read in reload mode. Field 0 is shown as the point name and
    ''' field 4 as the description in ListOutView.
    ''' </summary>
    Public Property FileCoord() As String
        Get
            Return _FileCoord
        End Get
        Set(ByVal value As String)
            _FileCoord = value
        End Set
    End Property

    ''' <summary>
    ''' Folder where the selected job is copied before parsing. The copy is always named stonextps,
    ''' with the model's extension.
    ''' </summary>
    Public Property ThpTempDir() As String
        Get
            Return _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property

    Public Property ElabAuto() As Boolean
        Get
            Return _ElabAuto
        End Get
        Set(ByVal value As Boolean)
            _ElabAuto = value
        End Set
    End Property

    Public Property Modo() As Short
        Get
            Return _Modo
        End Get
        Set(ByVal value As Short)
            _Modo = value
        End Set
    End Property

    Public Property LibName() As String
        Get
            Return _LibName
        End Get
        Set(ByVal value As String)
            _LibName = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Translation runs after InitializeComponent because it walks the controls that call creates.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        TraduciInterfaccia()

    End Sub

#Region "Gestione della form"

    ''' <summary>
    ''' Builds the lists, sizes the window, restores the saved options and then adapts the controls
    ''' to Modo. CaricaOpzioni must follow the three ListStrum.Items.Add calls, because it sets
    ''' SelectedIndex from a saved value and an index beyond the existing items would raise.
    ''' </summary>
    Private Sub FrmObsatoTPS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ListaTablet.View = View.LargeIcon
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1
        ListaRilievi.View = View.Details
        ListaRilievi.FullRowSelect = True
        ListaRilievi.GridLines = True
        ListaRilievi.MultiSelect = False
        ListaRilievi.SmallImageList = ImageList2
        ListaRilievi.Columns.Add("JOB", 150, HorizontalAlignment.Left)
        ListaRilievi.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Data e Ora", striLingua, "TabMsg"), 150, HorizontalAlignment.Left)
        ListaRilievi.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Dimensione", striLingua, "TabMsg"), 100, HorizontalAlignment.Left)
        ListStrum.Items.Add("Obsato TPS R15 / R1Plus / R2Plus S")
        ListStrum.Items.Add("Obsato TPS R25 / R2Plus L")
        ListStrum.Items.Add("Obsato TPS R20")
        ' Setting the index raises SelectedIndexChanged, which sets TxtJobName.MaxLength to 16 for
        ' this first model.
        ListStrum.SelectedIndex = 0

        Me.BackColor = GetColorTheme(1)

        ' DifW and DifH are the border and title sizes outside the client area, so the window ends
        ' 6 pixels to the right of and below BtnClose. For example, a 16-pixel border width with
        ' BtnClose spanning 400 to 480 gives a width of 502.
        Dim DifW, DifH As Short
        DifW = Me.Width - Me.ClientRectangle.Width
        DifH = Me.Height - Me.ClientRectangle.Height

        Me.Width = BtnClose.Left + BtnClose.Width + DifW + 6
        Me.Height = BtnClose.Top + BtnClose.Height + DifH + 6

        CaricaOpzioni()

        'NASCONDI O VISUALIZZA CONTROLLI
        If Modo = 1 Then
            lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la stazione totale o la scheda di memoria contenente i lavori. ¤ In alternativa importa direttamente il file.", striLingua, "TabMsg")
            BtnRicarica.Visible = False
            BtnImp.Visible = True
            LblJobName.Visible = False
            TxtJobName.Visible = False
            LblListRic.Visible = False
            ListOutView.Visible = False
        ElseIf Modo = 2 Then
            ' Reload mode hides the direct-file import and the import options. It shows the job
            ' name box and the list of points that will be sent.
            lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la stazione totale o la scheda di memoria dove ricaricare i punti.", striLingua, "TabMsg")
            BtnImpFile.Visible = False
            LabelOpImp.Visible = False
            OpCoordTPS.Visible = False
            OpElabLib.Visible = False
            BtnImp.Visible = False
            BtnRicarica.Visible = True
            LblJobName.Visible = True
            TxtJobName.Visible = True
            TxtJobName.Text = LibName

            'IMPOSTA LISTVIEW
            ListOutView.View = View.Details
            ListOutView.FullRowSelect = True
            ListOutView.GridLines = True
            ListOutView.MultiSelect = False
            ListOutView.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Punto", striLingua, "TabMsg"), 110, HorizontalAlignment.Left)
            ListOutView.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Descrizione", striLingua, "TabMsg"), 155, HorizontalAlignment.Left)
            LblListRic.Visible = True
            ListOutView.Visible = True

            'LIMITA IL NOME DEL JOB IN BASE AL FORMATO DELLA TPS
            If ListStrum.SelectedIndex = 0 Then
                'Obsato R15 / R1Plus / R2Plus S
                If TxtJobName.Text.Length > 16 Then
                    ' The job name is cut to 16 characters for the first model, then spaces,
                    ' commas, dots and slashes become underscores. Replacing does not change the
                    ' length, so the 16-character limit still holds; for example "Lotto 3 b.2"
                    ' becomes "Lotto_3_b_2".
                    TxtJobName.Text = TxtJobName.Text.Substring(0, 16)
                End If
                TxtJobName.Text = TxtJobName.Text.Replace(" ", "_").Replace(",", "_").Replace(".", "_").Replace("/", "_").Replace("\", "_")
            ElseIf ListStrum.SelectedIndex = 1 Then
                'Obsato TPS R25 / R2Plus L
                If TxtJobName.Text.Length > 8 Then
                    ' The second model allows 8 characters and also turns colons into underscores.
                    ' The R20 model leaves LibName unchanged here; EsportaFileSuR20 checks it
                    ' later.
                    TxtJobName.Text = TxtJobName.Text.Substring(0, 8)
                End If
                TxtJobName.Text = TxtJobName.Text.Replace(" ", "_").Replace(",", "_").Replace(".", "_").Replace("/", "_").Replace("\", "_").Replace(":", "_")
            End If

            'CARICA I PUNTI DA RICARICARE NELLA TPS
            CaricaCoordinateDaTracciare()
        End If

    End Sub

    ''' <summary>
    ''' Options are saved each time the form is deactivated, so the stored model and checkboxes
    ''' follow the last ones shown.
    ''' </summary>
    Private Sub FrmObsatoTPS_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        SalvaOpzioni()
    End Sub

    ''' <summary>
    ''' Draws a 60-pixel band in theme colour 2 across the top and gives lbl_istruz the same
    ''' background with theme colour 4 text, so the label blends into the band. It then draws the
    ''' 48-pixel icon at the band's left and a gray line along the top edge. The brush and pen are
    ''' disposed after each paint.
    ''' </summary>
    Private Sub FrmObsatoTPS_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim mySFB As SolidBrush
        mySFB = New SolidBrush(GetColorTheme(2))
        e.Graphics.FillRectangle(mySFB, 0, 0, Me.ClientRectangle.Width, 60)
        lbl_istruz.BackColor = mySFB.Color
        lbl_istruz.ForeColor = GetColorTheme(4)
        mySFB.Dispose()

        Using img As Bitmap = My.Resources.cube_a_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        Dim myPen As Pen = New Pen(Drawing.Color.DarkGray, 1)
        e.Graphics.DrawLine(myPen, 0, 0, Me.ClientRectangle.Width, 0)
        myPen.Dispose()

    End Sub

#End Region

#Region "Pulsanti"

    Private Sub FrmObsatoTPS_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ListaDevice()

    End Sub

    Private Sub BtnGetDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGetDevice.Click
        ListaDevice()
    End Sub

    ''' <summary>
    ''' FileTHR is blanked before hiding, so a caller reading it after the form returns finds no
    ''' output path when the user closed without importing.
    ''' </summary>
    Private Sub BtnClose_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        FileTHR = ""
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The Next button moves to step 2, which needs a selected device; BtnIndietro3 returns to step
    ''' 1.
    ''' </summary>
    Private Sub BtnPasso1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAvanti1.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnIndietro3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIndietro3.Click
        ProceduraGuidata(1)
    End Sub

    Private Sub BtnImp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImp.Click
        ImportaFileDaTPS()
    End Sub

    Private Sub BtnRicarica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRicarica.Click
        EsportaSuTPS()
    End Sub

    ''' <summary>
    ''' Imports a job file chosen from disk instead of from a device. For each model, a successful
    ''' parse leads to CreaFileTHR, ElabAuto taken from OpElabLib, and hiding the form. A cancelled
    ''' dialog or a failed parse leaves the form open.
    ''' </summary>
    Private Sub BtnImpFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImpFile.Click

        Dim MyOFD As OpenFileDialog
        MyOFD = New OpenFileDialog()
        'SELEZIONA IMPORTAZIONE
        If ListStrum.SelectedIndex = 0 Then
            'Obsato R15 / R1Plus / R2Plus S
            MyOFD.FileName = ""
            ' The first model accepts both .r15 and .dat in one filter entry, matching the
            ' extensions ListaLavoriR15 lists.
            MyOFD.Filter = "Obsato R15 / R1Plus / R2Plus (*.r15)|*.r15;*.dat|Text file txt (*.txt)|*.txt|All file (*.*)|*.*"
            MyOFD.FilterIndex = 0
            If MyOFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                If Importa_ObsatoR1_R15(MyOFD.FileName) = True Then
                    CreaFileTHR()
                    MyOFD.Dispose()
                    Me.ElabAuto = OpElabLib.Checked
                    Me.Hide()
                End If
            End If
        ElseIf ListStrum.SelectedIndex = 1 Then
            'Obsato R25 R2Plus L
            MyOFD.FileName = ""
            MyOFD.Filter = "Obsato TPS R25 / R2Plus L|*.r25;*.mes|Text file txt (*.txt)|*.txt|All file (*.*)|*.*"
            MyOFD.FilterIndex = 0
            If MyOFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                If Importa_ObsatoR2Plus(MyOFD.FileName) = True Then
                    CreaFileTHR()
                    MyOFD.Dispose()
                    Me.ElabAuto = OpElabLib.Checked
                    Me.Hide()
                End If
            End If
        ElseIf ListStrum.SelectedIndex = 2 Then
            'Obsato R20
            MyOFD.FileName = ""
            MyOFD.Filter = "Obsato TPS R20|*.r20|Text file txt (*.txt)|*.txt|All files (*.*)|*.*"
            MyOFD.FilterIndex = 0
            If MyOFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                If Importa_ObsatoR20(MyOFD.FileName) = True Then
                    CreaFileTHR()
                    MyOFD.Dispose()
                    Me.ElabAuto = OpElabLib.Checked
                    Me.Hide()
                End If
            End If
        End If

        MyOFD.Dispose()

    End Sub

    ''' <summary>
    ''' Only the first two models set a limit; choosing the R20 model keeps whatever MaxLength was
    ''' set last.
    ''' </summary>
    Private Sub ListStrum_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListStrum.SelectedIndexChanged

        Select Case ListStrum.SelectedIndex
            Case 0
                TxtJobName.MaxLength = 16
            Case 1
                TxtJobName.MaxLength = 8
        End Select

    End Sub

#End Region

#Region "Metodi d'importazione"

    ''' <summary>
    ''' Runs download, then parse, then output for the model in ListStrum. The ImportaFileR* call
    ''' copies the selected job into ThpTempDir and returns its path through Nfile. The matching
    ''' parser fills Libretto from that copy, and CreaFileTHR writes FileTHR. Any step that returns
    ''' False stops the chain with the form still open.
    ''' </summary>
    Private Sub ImportaFileDaTPS()

        Dim Nfile As String = ""

        If ListStrum.SelectedIndex = 0 Then
            'OBSATO TPS R15 / R1Plus / R2Plus S
            If ImportaFileR15(Nfile) = True Then
                If Importa_ObsatoR1_R15(Nfile) = True Then
                    CreaFileTHR()
                    Me.ElabAuto = OpElabLib.Checked
                    Me.Hide()
                End If
            End If
        ElseIf ListStrum.SelectedIndex = 1 Then
            'OBSATO TPS R25 / R2Plus L
            If ImportaFileR25(Nfile) = True Then
                If Importa_ObsatoR2Plus(Nfile) = True Then
                    CreaFileTHR()
                    Me.ElabAuto = OpElabLib.Checked
                    Me.Hide()
                End If
            End If
        ElseIf ListStrum.SelectedIndex = 2 Then
            'OBSATO TPS R20
            If ImportaFileR20(Nfile) = True Then
                If Importa_ObsatoR20(Nfile) = True Then
                    CreaFileTHR()
                    Me.ElabAuto = OpElabLib.Checked
                    Me.Hide()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reload counterpart of ImportaFileDaTPS. For the first model, Nfile receives the full path of
    ''' the job selected on the device, and Esporta_ObsatoR1_R15 rewrites that file in place. For
    ''' the other two, Nfile receives the cleaned name from TxtJobName, from which the exporters
    ''' build a new file path. Success closes the form rather than hiding it.
    ''' </summary>
    Private Sub EsportaSuTPS()

        Dim Nfile As String = ""

        If ListStrum.SelectedIndex = 0 Then
            'OBSATO TPS R15 / R1Plus / R2Plus S
            If EsportaFileSuR15(Nfile) = True Then
                If Esporta_ObsatoR1_R15(Nfile) = True Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Punti correttamente caricati", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                End If
            End If
        ElseIf ListStrum.SelectedIndex = 1 Then
            'OBSATO TPS R25 / R2Plus L
            If EsportaFileSuR25(Nfile) = True Then
                If Esporta_Obsato_R25(Nfile) = True Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Punti correttamente caricati", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                End If
            End If
        ElseIf ListStrum.SelectedIndex = 2 Then
            'OBSATO TPS R20
            If EsportaFileSuR20(Nfile) = True Then
                If Esporta_Obsato_R20(Nfile) = True Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Punti correttamente caricati", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                End If
            End If
        End If

    End Sub

#End Region

#Region "Metodi di interazione sul Tablet"

    ''' <summary>
    ''' Fills ListaTablet with the friendly name of every portable device reported by
    ''' MediaDevice.GetDevices, each shown with the tps1_32 icon. Later steps build folder paths by
    ''' appending a configured folder to the selected item's text. On failure, the back and close
    ''' buttons are re-enabled so the user can go back or leave.
    ''' </summary>
    Private Sub ListaDevice()
        Try
            Dim Devices As IEnumerable(Of MediaDevice)
            Dim Device As MediaDevice
            Devices = MediaDevice.GetDevices()
            ListaTablet.Items.Clear()
            For Each Device In Devices
                ListaTablet.Items.Add(Device.FriendlyName, "tps1_32")
            Next Device
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Lists the .r15 and .dat jobs in the configured project folder of the selected device.
    ''' ListLavoriTPS is first sized to the count of all files, then filled from index 1 only for
    ''' matching files, so entry i is the path of list row i-1. It is then trimmed to the number of
    ''' matches. Any error, including having no device selected, is reported, and in reload mode
    ''' BtnRicarica is disabled.
    ''' </summary>
    Private Sub ListaLavoriR15()

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim infoReader As New System.IO.DirectoryInfo(ListaTablet.SelectedItems(0).Text & ConfigManager.GetSetting("ObsatoTpsDirProj", "FILE"))
            Dim fileList() As IO.FileInfo
            fileList = infoReader.GetFiles("*.*")
            ReDim ListLavoriTPS(fileList.Count)
            ListaRilievi.Items.Clear()
            Dim fileI As IO.FileInfo
            Dim i As Short
            For Each fileI In fileList
                ' The extension test ignores case, so .R15 and .DAT files are listed too.
                If fileI.Name.ToLower.EndsWith(".r15") Or fileI.Name.ToLower.EndsWith(".dat") Then
                    i += 1
                    ListaRilievi.Items.Add(fileI.Name, "icona_cube_a_16")
                    ' CreationTime and Length fill the date and size columns.
                    ListaRilievi.Items(i - 1).SubItems.Add(fileI.CreationTime)
                    ListaRilievi.Items(i - 1).SubItems.Add(fileI.Length)
                    ListLavoriTPS(i) = fileI.FullName
                End If
            Next
            ReDim Preserve ListLavoriTPS(i)
            If Modo = 2 Then
                BtnRicarica.Enabled = True
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
            If Modo = 2 Then
                BtnRicarica.Enabled = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same as ListaLavoriR15, but GetFiles already filters on *.r25, so every file matches and
    ''' ListLavoriTPS needs no trimming.
    ''' </summary>
    Private Sub ListaLavoriR25()

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim infoReader As New System.IO.DirectoryInfo(ListaTablet.SelectedItems(0).Text & ConfigManager.GetSetting("ObsatoTpsDirProj", "FILE"))
            Dim fileList() As IO.FileInfo
            fileList = infoReader.GetFiles("*.r25")
            ReDim ListLavoriTPS(fileList.Count)
            ListaRilievi.Items.Clear()
            Dim fileI As IO.FileInfo
            Dim i As Short
            For Each fileI In fileList
                i += 1
                ListaRilievi.Items.Add(fileI.Name, "icona_cube_a_16")
                ListaRilievi.Items(i - 1).SubItems.Add(fileI.CreationTime)
                ListaRilievi.Items(i - 1).SubItems.Add(fileI.Length)
                ListLavoriTPS(i) = fileI.FullName
            Next
            If Modo = 2 Then
                BtnRicarica.Enabled = True
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
            If Modo = 2 Then
                BtnRicarica.Enabled = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' R20 jobs come from a separate setting, ObsatoR20Project with default Jobs, and are filtered
    ''' on *.r20.
    ''' </summary>
    Private Sub ListaLavoriR20()

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim infoReader As New System.IO.DirectoryInfo(ListaTablet.SelectedItems(0).Text & ConfigManager.GetSetting("ObsatoR20Project", "Jobs"))
            Dim fileList() As IO.FileInfo
            fileList = infoReader.GetFiles("*.r20")
            ReDim ListLavoriTPS(fileList.Count)
            ListaRilievi.Items.Clear()
            Dim fileI As IO.FileInfo
            Dim i As Short
            For Each fileI In fileList
                i += 1
                ListaRilievi.Items.Add(fileI.Name, "icona_cube_a_16")
                ListaRilievi.Items(i - 1).SubItems.Add(fileI.CreationTime)
                ListaRilievi.Items(i - 1).SubItems.Add(fileI.Length)
                ListLavoriTPS(i) = fileI.FullName
            Next
            If Modo = 2 Then
                BtnRicarica.Enabled = True
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
            If Modo = 2 Then
                BtnRicarica.Enabled = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads FileCoord in reload mode. Each raw line goes into ListOut, from which the exporters
    ''' later rebuild their output, and its point name and description go into ListOutView for the
    ''' user to check. The file is read with Encoding.Default.
    ''' </summary>
    Private Sub CaricaCoordinateDaTracciare()

        Dim riga As String
        Dim ContaPunti As Integer

        ListOut.Items.Clear()
        ListOutView.Items.Clear()

        ' get file contents
        Using sr As StreamReader = New StreamReader(FileCoord, System.Text.Encoding.Default)

            Do While Not sr.EndOfStream
                riga = sr.ReadLine
                ListOut.Items.Add(riga)
                'estrai
                Dim nn As String = estrai(",", riga, 5)
                ' ContaPunti - 1 is the index of the row just added, used to attach its
                ' description.
                ContaPunti = ContaPunti + 1
                ListOutView.Items.Add(StrEstr(0))
                ListOutView.Items(ContaPunti - 1).SubItems.Add(StrEstr(4))  'Descrizione
            Loop

        End Using

    End Sub

#End Region

#Region "Metodi guidati"

    ''' <summary>
    ''' Step 1 returns to the device panel, reloads the devices and unlocks the model choice. Step 2
    ''' needs a selected device, then locks ListStrum so the job list, the download and the export
    ''' all use the same model. It brings the job panel forward and lists that model's jobs.
    ''' </summary>
    Private Sub ProceduraGuidata(ByVal passo As Short)

        Select Case passo
            Case 1
                Panel1.BringToFront()
                ListaDevice()
                If Modo = 1 Then
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la stazione totale o la scheda di memoria contenente i lavori. ¤ In alternativa importa direttamente il file", striLingua, "TabMsg")
                ElseIf Modo = 2 Then
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la stazione totale o la scheda di memoria dove ricaricare i punti", striLingua, "TabMsg")
                End If
                ListStrum.Enabled = True
            Case 2
                ' Without a selected device the step stops here, before any listing reads
                ' SelectedItems(0).
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ListStrum.Enabled = False
                If Modo = 1 Then
                    If ListStrum.SelectedIndex = 0 Then
                        'OBSATO TPS R15 / R1Plus / R2Plus S
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona il rilievo da importare", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavoriR15()
                    ElseIf ListStrum.SelectedIndex = 1 Then
                        'OBSATO TPS R25 / R2Plus L
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona il rilievo da importare", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavoriR25()
                    ElseIf ListStrum.SelectedIndex = 2 Then
                        'OBSATO TPS R20
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona il rilievo da importare", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavoriR20()
                    End If
                ElseIf Modo = 2 Then
                    If ListStrum.SelectedIndex = 0 Then
                        'OBSATO TPS R15 / R1Plus / R2Plus S
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona il JOB dove ricaricare i punti e poi premi il pulsante 'Ricarica'", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavoriR15()
                    ElseIf ListStrum.SelectedIndex = 1 Then
                        'OBSATO TPS R25 / R2Plus L
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Inserisci il nome del lavoro da ricaricare e poi premi il pulsante 'Ricarica' ¤ ( nome con massimo 8 caratteri )", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavoriR25()
                    ElseIf ListStrum.SelectedIndex = 2 Then
                        'OBSATO TPS R20
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Inserisci il nome del lavoro da ricaricare e poi premi il pulsante 'Ricarica' ¤ ( nome con massimo 8 caratteri )", striLingua, "TabMsg")
                        Panel3.BringToFront()
                        ListaLavoriR20()
                    End If
                End If

        End Select

    End Sub

#End Region

#Region "Import file da TPS"

    ''' <summary>
    ''' Finds the full path of the job selected in ListaRilievi by matching its file name against
    ''' ListLavoriTPS. It then copies the job to ThpTempDir as stonextps.r15, deleting any earlier
    ''' copy first, because File.Copy without overwrite raises if the target exists. The copy's path
    ''' is returned through NomeFileR. After success the wait cursor stays on until the end of
    ''' CreaFileTHR resets it.
    ''' </summary>
    Private Function ImportaFileR15(ByRef NomeFileR As String) As Boolean

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            Dim kk As Short = -1
            Dim i As Short
            ' ListLavoriTPS is 1-based and index 0 is unused. The full path whose file name
            ' equals the selected list text is taken.
            For i = 1 To ListLavoriTPS.GetUpperBound(0)
                If Path.GetFileName(ListLavoriTPS(i)) = ListaRilievi.SelectedItems(0).Text Then
                    kk = i
                    Exit For
                End If
            Next
            ' kk stays -1 only when no listed path has the selected name.
            If kk = -1 Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            If System.IO.File.Exists(ThpTempDir & "\stonextps.r15") Then
                System.IO.File.Delete(ThpTempDir & "\stonextps.r15")
            End If
            System.IO.File.Copy(ListLavoriTPS(kk), ThpTempDir & "\stonextps.r15")
            NomeFileR = ThpTempDir & "\stonextps.r15"
            Return True
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same steps as ImportaFileR15, copying to stonextps.r25 so that the parser reads a local file
    ''' rather than the one on the device.
    ''' </summary>
    Private Function ImportaFileR25(ByRef NomeFileR As String) As Boolean

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            Dim kk As Short = -1
            Dim i As Short
            For i = 1 To ListLavoriTPS.GetUpperBound(0)
                If Path.GetFileName(ListLavoriTPS(i)) = ListaRilievi.SelectedItems(0).Text Then
                    kk = i
                    Exit For
                End If
            Next
            If kk = -1 Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            If System.IO.File.Exists(ThpTempDir & "\stonextps.r25") Then
                System.IO.File.Delete(ThpTempDir & "\stonextps.r25")
            End If
            System.IO.File.Copy(ListLavoriTPS(kk), ThpTempDir & "\stonextps.r25")
            NomeFileR = ThpTempDir & "\stonextps.r25"
            Return True
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same steps again, with the copy named stonextps.r20.
    ''' </summary>
    Private Function ImportaFileR20(ByRef NomeFileR As String) As Boolean

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            Dim kk As Short = -1
            Dim i As Short
            For i = 1 To ListLavoriTPS.GetUpperBound(0)
                If Path.GetFileName(ListLavoriTPS(i)) = ListaRilievi.SelectedItems(0).Text Then
                    kk = i
                    Exit For
                End If
            Next
            If kk = -1 Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            If System.IO.File.Exists(ThpTempDir & "\stonextps.r20") Then
                System.IO.File.Delete(ThpTempDir & "\stonextps.r20")
            End If
            System.IO.File.Copy(ListLavoriTPS(kk), ThpTempDir & "\stonextps.r20")
            NomeFileR = ThpTempDir & "\stonextps.r20"
            Return True
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

#End Region

#Region "Esporta file su TPS"

    ''' <summary>
    ''' After the user confirms with Yes, returns the full path of the selected job as the reload
    ''' target; Esporta_ObsatoR1_R15 later overwrites that job. No selection, no matching path or a
    ''' No answer all return False.
    ''' </summary>
    Private Function EsportaFileSuR15(ByRef NomeJob As String) As Boolean

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il JOB dove ricaricare le coordinate", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            Dim kk As Short = -1
            Dim i As Short
            For i = 1 To ListLavoriTPS.GetUpperBound(0)
                If Path.GetFileName(ListLavoriTPS(i)) = ListaRilievi.SelectedItems(0).Text Then
                    kk = i
                    Exit For
                End If
            Next
            If kk = -1 Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare il JOB dove ricaricare le coordinate", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            Dim risp As Integer
            risp = MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Ricaricare i punti nel JOB", striLingua, "TabMsg") & vbCrLf & ListLavoriTPS(kk), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' 6 is the value of DialogResult.Yes.
            If risp = 6 Then
                NomeJob = ListLavoriTPS(kk)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nella selezione del JOB", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Takes the job name from TxtJobName instead of the device list. The name is trimmed and
    ''' rejected when empty or longer than 8 characters; then spaces, dots, slashes, colons and
    ''' commas become underscores. For example, " A 1.2 " trims to "A 1.2" and returns "A_1_2". The
    ''' length check comes before the replacing, which keeps the length, so the result has at most 8
    ''' characters.
    ''' </summary>
    Private Function EsportaFileSuR25(ByRef NomeJob As String) As Boolean

        NomeJob = TxtJobName.Text.Trim

        If NomeJob = "" Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Iserire il nome del lavoro (JOB)", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If NomeJob.Length > 8 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nome del lavoro con massimo 8 caratteri", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        NomeJob = NomeJob.Replace(" ", "_").Replace(".", "_").Replace("\", "_").Replace("/", "_").Replace(":", "_").Replace(",", "_")

        Return True

    End Function

    ''' <summary>
    ''' Same rules as EsportaFileSuR25, so R20 job names are also capped at 8 characters.
    ''' </summary>
    Private Function EsportaFileSuR20(ByRef NomeJob As String) As Boolean

        NomeJob = TxtJobName.Text.Trim

        If NomeJob = "" Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Iserire il nome del lavoro (JOB)", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If NomeJob.Length > 8 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nome del lavoro con massimo 8 caratteri", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        NomeJob = NomeJob.Replace(" ", "_").Replace(".", "_").Replace("\", "_").Replace("/", "_").Replace(":", "_").Replace(",", "_")

        Return True

    End Function

#End Region

#Region "Impostazioni"

    ''' <summary>
    ''' Reads an "R,G,B" setting for the requested role and builds a Color from it. R is the text
    ''' before the first comma, G the text between the first and last comma, and B the text after
    ''' the last. For "47,57,71" the commas sit at 2 and 5, giving 47, then the 2 characters from
    ''' position 3 ("57"), then 71. Unknown roles give black. Any value that fails to parse or lies
    ''' outside 0 to 255 ends in the Catch and gives Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color

        Try
            Dim strColor, strTemp As String
            Select Case TypeC
                Case 1 'SFONDO FORM
                    strColor = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'SFONDO TOOLBAR
                    strColor = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'SFONDO LABEL
                    strColor = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'TESTO LABEL
                    strColor = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5 'COLORE DEL TEMA
                    strColor = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6 'COLORE DEL TEMA SCURO
                    strColor = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7
                    strColor = ConfigManager.GetSetting("ClrScuro", "24,25,28")
                Case Else
                    strColor = "0,0,0"
            End Select
            strColor = strColor.Trim
            strTemp = strColor.Substring(0, strColor.IndexOf(","))
            Dim R As Short = CInt(strTemp)
            strTemp = strColor.Substring(strColor.IndexOf(",") + 1, strColor.LastIndexOf(",") - strColor.IndexOf(",") - 1)
            Dim G As Short = CInt(strTemp)
            strTemp = strColor.Substring(strColor.LastIndexOf(",") + 1)
            Dim B As Short = CInt(strTemp)

            Return Color.FromArgb(R, G, B)

        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Stores the model index and the two checkboxes as strings and saves the settings file;
    ''' CaricaOpzioni reads the same three keys back.
    ''' </summary>
    Private Sub SalvaOpzioni()

        ConfigManager.SetSettingOnMemory("Mod_TPS_Obsato", ListStrum.SelectedIndex.ToString.Trim)
        ConfigManager.SetSettingOnMemory("ObsatoTPS_coord", OpCoordTPS.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("ObsatoTPS_ElabAuto", OpElabLib.Checked.ToString.Trim)
        ConfigManager.SaveFileSetting()

    End Sub

    ''' <summary>
    ''' Strings are converted implicitly: the index from "0", and the checkboxes from the "True" or
    ''' "False" that SalvaOpzioni wrote. Setting SelectedIndex also raises
    ''' ListStrum_SelectedIndexChanged.
    ''' </summary>
    Private Sub CaricaOpzioni()

        ListStrum.SelectedIndex = ConfigManager.GetSetting("Mod_TPS_Obsato", "0")
        OpCoordTPS.Checked = ConfigManager.GetSetting("ObsatoTPS_coord", "True")
        OpElabLib.Checked = ConfigManager.GetSetting("ObsatoTPS_ElabAuto", "False")

    End Sub

#End Region

#Region "Importazione libretto TPS_Obsato_R1_R15"

    ''' <summary>
    ''' Parses an R15 / R1 Plus file line by line. Each line is split on commas into at least 8
    ''' fields, and field 0 picks the record type. C starts a station, E adds an observation with a
    ''' distance, and D adds one with distance 0. B and A add known-coordinate points when
    ''' OpCoordTPS is checked, and other record types are ignored. The file's encoding comes from
    ''' its byte order mark, or else the system default.
    ''' </summary>
    Private Function Importa_ObsatoR1_R15(ByVal FileStrum As String) As Boolean

        Dim i As Short
        Dim ID_Staz As Short
        Dim ID_Pto, ID_PtoXYZ As Short
        Dim ID_GPS As Short
        Dim ID_Allin As Short
        Dim strRig As String
        Dim Titolo As String
        ' cf is 3240, the number of arc seconds in one gon (1296000 seconds in a circle over 400
        ' gons). Angles read from the file are divided by it, so a raw 324000 becomes 100 and a
        ' raw 1296000 becomes 400.
        Dim cf As Double = ((360 * 3600 / 400))
        Dim iStaz As Integer

        ' Every array is reset to one empty slot, so nothing from an earlier import survives; data
        ' starts at index 1.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Titolo = "Obsato R1 Plus / R15"

        Dim swIn As StreamReader = New StreamReader(FileStrum, Me.GetFileEncoding(FileStrum))
        Try
            Do While swIn.EndOfStream <> True
                strRig = swIn.ReadLine
                'Diventere valuri tra virgola
                estrai(",", strRig, 8)

                'Analizza
                Select Case StrEstr(0).ToUpper
                    Case "C" 'Stazione

                        ' A C line with an empty name is skipped entirely, so the observations
                        ' that follow attach to the previous station.
                        If StrEstr(1).Trim = "" Then Continue Do ' Salta al loop successivo
                        ID_Staz = ID_Staz + 1
                        ReDim Preserve Libretto.LibStaz(ID_Staz)
                        ' The new station's name array is sized to the running point count ID_Pto,
                        ' which is not reset per station, so its observations fill the following
                        ' indices. Lower slots stay Nothing, and CreaFileTHR skips them. For
                        ' example, after 5 observations on station 1, station 2's first
                        ' observation lands at index 6.
                        ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                        Libretto.LibStaz(ID_Staz).NomeStaz = StrEstr(1).Trim

                        ' Field 5 is the station height and field 6 the description; Val returns 0
                        ' for an empty or non-numeric height.
                        Libretto.LibStaz(ID_Staz).HStaz = Val(StrEstr(5))
                        If StrEstr(6).Trim = "" Then StrEstr(6) = "Stazione"
                        Libretto.LibStaz(ID_Staz).DescrStaz = StrEstr(6).Trim


                    Case "E" 'rilievo

                        ' An E line before any C line goes into LibStaz(0), which CreaFileTHR
                        ' never writes.
                        ID_Pto = ID_Pto + 1

                        ' All seven arrays grow together, so they share the upper bound of
                        ' NomePtoRil that CreaFileTHR loops over.
                        ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto)

                        ' An empty name becomes non_valido, so the observation is not dropped as
                        ' empty when written. An empty description becomes nn, and the upper-cased
                        ' description also serves as the code.
                        If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                        Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto) = StrEstr(1).Trim
                        Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto) = Val(StrEstr(4).Trim)
                        If StrEstr(5).Trim = "" Then StrEstr(5) = "nn"
                        Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto) = StrEstr(5).Trim
                        Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto) = StrEstr(5).ToUpper.Trim
                        ' Fields 2 and 3 are the two angles, each converted through cf, and field
                        ' 6 is the distance.
                        Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Val(StrEstr(2))
                        Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) / cf
                        Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = Val(StrEstr(3))
                        Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = (Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)) / cf
                        Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto) = Val(StrEstr(6))

                    Case "D" 'rilievo

                        ID_Pto = ID_Pto + 1

                        ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto)

                        If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                        Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto) = StrEstr(1).Trim
                        Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto) = Val(StrEstr(4).Trim)
                        If StrEstr(5).Trim = "" Then StrEstr(5) = "nn"
                        Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto) = StrEstr(5).Trim
                        Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto) = StrEstr(5).ToUpper.Trim
                        Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Val(StrEstr(2))
                        Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) / cf
                        Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = Val(StrEstr(3))
                        Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = (Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)) / cf
                        ' D lines carry no distance, so 0 is stored.
                        Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto) = 0

                    Case "B" 'rilievo XYZ

                        ' Field 3 goes to x and field 2 to y, with field 4 as z. Field 6 is the
                        ' description, which also serves as the code.
                        If OpCoordTPS.Checked = True Then
                            ID_PtoXYZ = ID_PtoXYZ + 1

                            ReDim Preserve Libretto.LibXYZ(ID_PtoXYZ)

                            Libretto.LibXYZ(ID_PtoXYZ).NomePtoRil = StrEstr(1).Trim
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.x = Val(StrEstr(3))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.y = Val(StrEstr(2))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.z = Val(StrEstr(4))
                            If StrEstr(6).Trim = "" Then StrEstr(6) = "nn"
                            Libretto.LibXYZ(ID_PtoXYZ).DescrPtoRil = StrEstr(6).Trim
                            Libretto.LibXYZ(ID_PtoXYZ).CodePtoRil = StrEstr(6).Trim.ToUpper

                        End If

                    ' A lines are read exactly like B lines.
                    Case "A" 'allineamento

                        If OpCoordTPS.Checked = True Then
                            ID_PtoXYZ = ID_PtoXYZ + 1

                            ReDim Preserve Libretto.LibXYZ(ID_PtoXYZ)

                            Libretto.LibXYZ(ID_PtoXYZ).NomePtoRil = StrEstr(1).Trim
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.x = Val(StrEstr(3))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.y = Val(StrEstr(2))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.z = Val(StrEstr(4))
                            If StrEstr(6).Trim = "" Then StrEstr(6) = "nn"
                            Libretto.LibXYZ(ID_PtoXYZ).DescrPtoRil = StrEstr(6).Trim
                            Libretto.LibXYZ(ID_PtoXYZ).CodePtoRil = StrEstr(6).Trim.ToUpper

                        End If

                End Select

            Loop

        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' The title and notes are fixed for this model, and the timestamp is the import time in
        ' dd/MM/yyyy HH:mm.
        Libretto.Titolo = Titolo
        Libretto.Annotazioni = "Obsato R1 Plus / R15"
        Libretto.DataOra = Format$(Now(), "dd/MM/yyyy HH:mm")

        swIn.Close()
        swIn.Dispose()

        ' This parser never raises ID_GPS or ID_Allin, so the file counts as empty when it gave no
        ' station, no observation and no known point.
        If ID_Staz = 0 And ID_Pto = 0 And ID_GPS = 0 And ID_Allin = 0 And ID_PtoXYZ = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        'OK
        Return True

    End Function

#End Region

#Region "Importazione libretto TPS_Obsato_R2Plus"

    ''' <summary>
    ''' Parses an R2 Plus / R25 file like Importa_ObsatoR1_R15, but with a different layout. A lines
    ''' start stations, F, G and C lines are observations, and each line is split into at least 20
    ''' fields. With OpCoordTPS checked, every observation also yields a known point from its own
    ''' coordinate fields, so the two lists grow together.
    ''' </summary>
    Private Function Importa_ObsatoR2Plus(ByVal FileStrum As String) As Boolean

        Dim i As Short
        Dim ID_Staz As Short
        Dim ID_Pto, ID_PtoXYZ As Short
        Dim ID_GPS As Short
        Dim ID_Allin As Short
        Dim strRig As String
        Dim Titolo As String
        Dim cf As Double = ((360 * 3600 / 400))

        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Titolo = "Obsato R2 Plus"

        Dim swIn As StreamReader = New StreamReader(FileStrum, Me.GetFileEncoding(FileStrum))
        Try
            Do While swIn.EndOfStream <> True
                strRig = swIn.ReadLine
                'Diventere valuri tra virgola
                estrai(",", strRig, 20)

                'Analizza
                Select Case StrEstr(0).ToUpper
                    Case "A" 'Stazione

                        ' Unlike the R15 parser, this one keeps a station with an empty name.
                        ID_Staz = ID_Staz + 1
                        ReDim Preserve Libretto.LibStaz(ID_Staz)
                        ' Sized to the running point count, as in the R15 parser, so this
                        ' station's observations follow those of earlier stations.
                        ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                        Libretto.LibStaz(ID_Staz).NomeStaz = StrEstr(1).Trim

                        Libretto.LibStaz(ID_Staz).HStaz = Val(StrEstr(5))
                        If StrEstr(6).Trim = "" Then StrEstr(6) = "Stazione"
                        Libretto.LibStaz(ID_Staz).DescrStaz = StrEstr(6).Trim

                    Case "F", "G", "C" 'rilievo

                        ID_Pto = ID_Pto + 1

                        ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto)

                        If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                        Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto) = StrEstr(1).Trim
                        ' In this layout field 7 fills HPrPtoRil, field 5 is the distance and
                        ' field 19 the description. The angles in fields 2 and 3 go through the
                        ' same cf division.
                        Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto) = Val(StrEstr(7).Trim)
                        If StrEstr(19).Trim = "" Then StrEstr(19) = "nn"
                        Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto) = StrEstr(19).Trim
                        Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto) = StrEstr(19).ToUpper.Trim
                        Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Val(StrEstr(2))
                        Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) / cf
                        Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = Val(StrEstr(3))
                        Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = (Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)) / cf
                        Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto) = Val(StrEstr(5))

                        'ASSOCIA X Y Z AI PUNTI
                        If OpCoordTPS.Checked = True Then
                            ID_PtoXYZ = ID_PtoXYZ + 1

                            ReDim Preserve Libretto.LibXYZ(ID_PtoXYZ)

                            Libretto.LibXYZ(ID_PtoXYZ).NomePtoRil = StrEstr(1).Trim
                            ' x comes from field 9, y from field 8 and z from field 10. The
                            ' description is whatever field 19 holds after the nn default above.
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.x = Val(StrEstr(9))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.y = Val(StrEstr(8))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.z = Val(StrEstr(10))
                            Libretto.LibXYZ(ID_PtoXYZ).DescrPtoRil = StrEstr(19).Trim
                            Libretto.LibXYZ(ID_PtoXYZ).CodePtoRil = StrEstr(19).Trim.ToUpper

                        End If

                End Select

            Loop

        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Libretto.Titolo = Titolo
        Libretto.Annotazioni = "Obsato R2 Plus"
        Libretto.DataOra = Format$(Now(), "dd/MM/yyyy HH:mm")

        swIn.Close()
        swIn.Dispose()

        If ID_Staz = 0 And ID_Pto = 0 And ID_GPS = 0 And ID_Allin = 0 And ID_PtoXYZ = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        'OK
        Return True

    End Function

#End Region

#Region "Importazione libretto TPS_Obsato_R20"

    ''' <summary>
    ''' Parses an R20 file made of nested keyword blocks closed by END. stzPar works as a stack of
    ''' open block names, with TopVol as its top. HEADER, DATABASE and THEODOLITE open anywhere;
    ''' UNITS and PROJECT open only inside HEADER, POINTS inside DATABASE, and SETUP and SLOPE
    ''' inside THEODOLITE. Keyword lines set units, title and stations. Any other line is data for
    ''' the innermost block: a known point under POINTS or an observation under SLOPE.
    ''' </summary>
    Private Function Importa_ObsatoR20(ByVal FileStrum As String) As Boolean

        Dim i As Short
        Dim ID_Staz As Short
        Dim ID_Pto, ID_PtoXYZ As Short
        Dim ID_GPS As Short
        Dim ID_Allin As Short
        Dim strRig As String
        Dim Titolo As String

        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        '---------------------------------------------------------------------------------------------------
        'UNITS
        ' ANGULAR = 0 Non definito
        ' ANGULAR = 1 gons-grads
        ' ANGULAR = 2 gradi decimali
        ' ANGULAR = 3 Miliesimo(gon/16000) usato solo per gli altimetri elettronici
        ' ANGULAR = 4 gradi°, minuti', secondi"
        Dim stzPar(20) As String
        Dim iStaz As Integer
        Dim SysAngular As Short 'Sistem ag angolare ultizzato; default =1 gons
        Dim TopVol As Short 'Id Voce principale di aggiornamento del file dei punti
        ' Slots 1 to 20 are cleared so that comparisons against block names meet empty strings.
        ' Slot 0 is read only while no block is open.
        For i = 1 To 20
            stzPar(i) = ""
        Next
        ' SysAngular stays 1 (gons) unless an ANGULAR line is read inside a UNITS block.
        SysAngular = 1
        Titolo = "Obsato R20"
        Dim swIn As StreamReader = New StreamReader(FileStrum, Me.GetFileEncoding(FileStrum))
        Try
            Do While swIn.EndOfStream <> True
                strRig = swIn.ReadLine
                ' Tabs are removed so that keywords indented with tabs still match StartsWith at
                ' the start of the line.
                strRig = strRig.Replace(vbTab, "")

                If strRig.ToUpper.StartsWith("HEADER") Then
                    TopVol = TopVol + 1
                    stzPar(TopVol) = "HEADER"
                ElseIf strRig.ToUpper.StartsWith("UNITS") Then
                    ' UNITS opens only directly inside HEADER; anywhere else the line is ignored
                    ' and the stack is unchanged.
                    If stzPar(TopVol) = "HEADER" Then
                        TopVol = TopVol + 1
                        stzPar(TopVol) = "UNITS"
                    End If
                ElseIf strRig.ToUpper.StartsWith("ANGULAR") Then
                    If stzPar(TopVol) = "UNITS" Then
                        ' The keyword is removed and the rest picks the unit; any unknown unit
                        ' falls back to gons.
                        strRig = strRig.Replace("ANGULAR", "").Trim
                        Select Case strRig
                            Case "GRADS" 'gons,1
                                SysAngular = 1
                            Case "DEGS"
                                SysAngular = 2
                            Case "MIL"
                                SysAngular = 3
                            Case "DMS"
                                SysAngular = 4
                            Case Else
                                SysAngular = 1
                        End Select
                    End If
                ElseIf strRig.ToUpper.StartsWith("LINEAR") Then
                    If stzPar(TopVol) = "UNITS" Then
                        strRig = strRig.Replace("LINEAR", "").Trim
                        If strRig = "METRE" Then

                        End If
                    End If
                ElseIf strRig.ToUpper.StartsWith("PROJECT") Then
                    If stzPar(TopVol) = "HEADER" Then
                        TopVol = TopVol + 1
                        stzPar(TopVol) = "PROJECT"
                    End If
                ElseIf strRig.ToUpper.StartsWith("NAME") Then
                    If stzPar(TopVol) = "PROJECT" Then
                        ' A non-empty NAME in a PROJECT block replaces the default title "Obsato
                        ' R20".
                        strRig = strRig.Replace("NAME", "").Replace("""", "").Trim
                        If strRig <> "" Then
                            Titolo = strRig
                        End If
                    End If
                ElseIf strRig.ToUpper.StartsWith("DATABASE") Then
                    ' DATABASE and THEODOLITE open at any depth.
                    TopVol = TopVol + 1
                    stzPar(TopVol) = "DATABASE"
                ElseIf strRig.ToUpper.StartsWith("POINTS") Then
                    If stzPar(TopVol) = "DATABASE" Then
                        TopVol = TopVol + 1
                        stzPar(TopVol) = "POINTS"
                    End If
                ElseIf strRig.ToUpper.StartsWith("THEODOLITE") Then
                    TopVol = TopVol + 1
                    stzPar(TopVol) = "THEODOLITE"
                ElseIf strRig.ToUpper.StartsWith("SETUP") Then
                    If stzPar(TopVol) = "THEODOLITE" Then
                        TopVol = TopVol + 1
                        stzPar(TopVol) = "SETUP"
                    End If
                ElseIf strRig.ToUpper.StartsWith("STN_ID") Then
                    ' Each STN_ID inside SETUP starts a station with height 0 and description
                    ' Stazione, with quotes stripped from the name. Its name array is sized to the
                    ' running observation count, as in the other parsers.
                    If stzPar(TopVol) = "SETUP" Then
                        ID_Staz = ID_Staz + 1
                        ReDim Preserve Libretto.LibStaz(ID_Staz)
                        ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                        Libretto.LibStaz(ID_Staz).NomeStaz = strRig.Replace("STN_ID", "").Replace("""", "")
                        Libretto.LibStaz(ID_Staz).HStaz = 0
                        Libretto.LibStaz(ID_Staz).DescrStaz = "Stazione"
                    End If
                ElseIf strRig.ToUpper.StartsWith("INST_HT") Then 'Altezza stazione
                    ' INST_HT sets the height of the most recent station; the semicolon is dropped
                    ' before Val.
                    If stzPar(TopVol) = "SETUP" Then
                        Libretto.LibStaz(ID_Staz).HStaz = Val(strRig.Replace("INST_HT", "").Replace(";", ""))
                    End If
                ElseIf strRig.ToUpper.StartsWith("SLOPE") Then
                    If stzPar(TopVol) = "THEODOLITE" Then
                        TopVol = TopVol + 1
                        stzPar(TopVol) = "SLOPE"
                    End If
                ElseIf strRig.ToUpper.StartsWith("END") Then
                    ' END closes the innermost open block. An END with no open block is ignored,
                    ' so TopVol never drops below 0.
                    If TopVol > 0 Then
                        stzPar(TopVol) = ""
                        TopVol = TopVol - 1
                    End If
                Else
                    'svolge il comando
                    Select Case stzPar(TopVol)
                        ' POINTS data lines become known points in file order (name, x, y, z,
                        ' description), with quotes removed. They are collected even when
                        ' OpCoordTPS is unchecked, because ApplicaDescrizione needs them.
                        Case "POINTS"
                            estrai(",", strRig, 8)
                            ID_PtoXYZ = ID_PtoXYZ + 1
                            ReDim Preserve Libretto.LibXYZ(ID_PtoXYZ)
                            Libretto.LibXYZ(ID_PtoXYZ).NomePtoRil = StrEstr(1).Trim.Replace("""", "")
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.x = Val(StrEstr(2))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.y = Val(StrEstr(3))
                            Libretto.LibXYZ(ID_PtoXYZ).PosPtoRil.z = Val(StrEstr(4))
                            Libretto.LibXYZ(ID_PtoXYZ).DescrPtoRil = StrEstr(5).Trim.Replace("""", "")
                            Libretto.LibXYZ(ID_PtoXYZ).CodePtoRil = StrEstr(5).Trim.ToUpper.Replace("""", "")
                        Case "SLOPE"
                            ' SLOPE data lines are observations on the current station. Field 1 is
                            ' the point, fields 3 and 4 the two angles, field 5 the distance and
                            ' field 6 HPrPtoRil; description and code are filled after the loop.
                            estrai(",", strRig, 10)

                            ID_Pto = ID_Pto + 1
                            ReDim Preserve Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto)
                            ReDim Preserve Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto)
                            ReDim Preserve Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto)
                            ReDim Preserve Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto)
                            ReDim Preserve Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto)
                            ReDim Preserve Libretto.LibStaz(ID_Staz).DescrPtoRil(ID_Pto)
                            ReDim Preserve Libretto.LibStaz(ID_Staz).CodePtoRil(ID_Pto)

                            If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                            Libretto.LibStaz(ID_Staz).NomePtoRil(ID_Pto) = StrEstr(1).Trim.Replace("""", "")
                            Libretto.LibStaz(ID_Staz).HPrPtoRil(ID_Pto) = Val(StrEstr(6).Trim)
                            ' Angles are stored in gons whatever the unit. Degrees are scaled by
                            ' 200/180, so 90 becomes 100. MIL values are divided by 16, so 1600
                            ' becomes 100. DMS strings go through DegToRad_1 and the radians are
                            ' multiplied by 200/π, so 45.3000 (45°30') becomes about 50.556.
                            Select Case SysAngular
                                Case 1 'gons,grads

                                    Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = Val(StrEstr(3))
                                    Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = Val(StrEstr(4))

                                Case 2 'gradi decimali
                                    Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = (Val(StrEstr(3)) * 200.0F) / 180.0F
                                    Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = (Val(StrEstr(4)) * 200 / 180)
                                Case 3 'Miliesimo(gon/16000) usato solo per gli altimetri elettronici
                                    Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = (Val(StrEstr(3)) / 16)
                                    Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = (Val(StrEstr(4)) / 16)
                                Case 4 ' gradi°, minuti', secondi"
                                    Libretto.LibStaz(ID_Staz).AzimPtoRil(ID_Pto) = (DegToRad_1(StrEstr(3)) * 200) / Math.PI
                                    Libretto.LibStaz(ID_Staz).ZenPtoRil(ID_Pto) = (DegToRad_1(StrEstr(4)) * 200) / Math.PI
                            End Select

                            Libretto.LibStaz(ID_Staz).DistPtoRil(ID_Pto) = Val(StrEstr(5))

                    End Select

                End If


            Loop
            ' Once the whole file is read, every observation takes its description and code from
            ' the known point of the same name, wherever that point appears in the file.
            ' Observations without a match keep Nothing, which CreaFileTHR writes as empty text.
            For iStaz = 1 To Libretto.LibStaz.GetUpperBound(0) Step 1
                For i = 1 To Libretto.LibStaz(iStaz).NomePtoRil.GetUpperBound(0)
                    'Applica descrizione e codice
                    ApplicaDescrizione(Libretto.LibStaz(iStaz).NomePtoRil(i), iStaz, i)
                Next i
            Next iStaz
            ' Known points are dropped only after the descriptions have been copied. ID_PtoXYZ is
            ' zeroed too, so the emptiness check below then depends on stations and observations
            ' alone.
            If OpCoordTPS.Checked = False Then
                ID_PtoXYZ = 0
                ReDim Preserve Libretto.LibXYZ(ID_PtoXYZ)
            End If
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' A PROJECT NAME, if one was found, has replaced the default title; the notes always hold
        ' the model name.
        Libretto.Titolo = Titolo
        Libretto.Annotazioni = "Obsato R20"
        Libretto.DataOra = Format$(Now(), "dd/MM/yyyy HH:mm")

        swIn.Close()
        swIn.Dispose()

        If ID_Staz = 0 And ID_Pto = 0 And ID_GPS = 0 And ID_Allin = 0 And ID_PtoXYZ = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        'OK
        Return True

    End Function

#End Region

#Region "Esportazione Obsato TPS R1 R15"

    ''' <summary>
    ''' Rewrites a job file on the instrument with the points in ListOut, then writes its index
    ''' file. The new header keeps fields 0 and 3 of the old one and puts the point count into two
    ''' 4-character right-aligned fields, so 37 points give "  37,  37". The header is padded to 126
    ''' characters. Each point becomes an A record whose name is cut or padded to exactly 14
    ''' characters, followed by the next three fields and padded to 254 characters.
    ''' </summary>
    Private Function Esporta_ObsatoR1_R15(ByVal NomeJob As String) As Boolean

        Dim riga As String
        Dim i As Short
        Dim n As Short
        Dim npr As Short
        Dim tpp As String

        ' The job's existing header must be read before the writer below truncates the same file.
        ' Field 0 and the numeric field 3 are reused in the new header. This read sits inside the
        ' Try, so a missing file or a non-numeric field 3 ends in the Catch.
        Try
            Using reader As StreamReader = New StreamReader(NomeJob, System.Text.Encoding.Default)
                riga = reader.ReadLine
                n = estrai(",", riga, 5)
                npr = Convert.ToInt16(StrEstr(3))
                tpp = StrEstr(0)
            End Using

            Using writer As StreamWriter = New StreamWriter(NomeJob, False, System.Text.Encoding.Default)
                n = ListOut.Items.Count
                ' Space with a negative count raises. A count of more than 4 digits, a field 3 of
                ' more than 2 digits, or a line already longer than its padded width therefore
                ' ends in the Catch.
                riga = tpp + "," + Space(4 - n.ToString.Trim.Length) + n.ToString.Trim + "," + Space(4 - n.ToString.Trim.Length) + n.ToString.Trim + "," + Space(2 - npr.ToString.Trim.Length) + npr.ToString.Trim + ",1.000000,2,1,1,1,2,  20,1013.0,"
                riga = riga + Space(126 - riga.Length)
                writer.WriteLine(riga)
                For i = 1 To ListOut.Items.Count
                    riga = ListOut.Items(i - 1).ToString
                    n = estrai(",", riga, 5)
                    If StrEstr(0).Length > 14 Then StrEstr(0) = StrEstr(0).Substring(0, 14)
                    StrEstr(0) = StrEstr(0) + Space(14 - StrEstr(0).Length)
                    ' Fields 1 to 3 of the coordinate line are copied as they are; field 4, the
                    ' description, is not written to this record.
                    riga = "A," + StrEstr(0) + "," + StrEstr(1) + "," + StrEstr(2) + "," + StrEstr(3) + ","
                    riga = riga + Space(254 - riga.Length)
                    writer.WriteLine(riga)
                Next
            End Using
            ' The index file sits next to the job and has the same name with .INX. The extension
            ' is replaced in lower case when the job's extension is lower case.
            NomeJob = Path.ChangeExtension(NomeJob, If(Path.GetExtension(NomeJob) = Path.GetExtension(NomeJob).ToLower, ".inx", ".INX"))
            Using writer As StreamWriter = New StreamWriter(NomeJob, False, System.Text.Encoding.Default)
                n = ListOut.Items.Count
                ' The index header repeats the two counts and field 3, padded to 18 characters.
                ' Each point then gets an "A " line with its name cut to 14 and padded to 16, in
                ' the same order as the data records.
                riga = Space(4 - n.ToString.Trim.Length) + n.ToString.Trim + "," + Space(4 - n.ToString.Trim.Length) + n.ToString.Trim + "," + Space(2 - npr.ToString.Trim.Length) + npr.ToString.Trim + ","
                riga = riga + Space(18 - riga.Length)
                writer.WriteLine(riga)
                For i = 1 To ListOut.Items.Count
                    riga = ListOut.Items(i - 1).ToString
                    n = estrai(",", riga, 5)
                    If StrEstr(0).Length > 14 Then StrEstr(0) = StrEstr(0).Substring(0, 14)
                    riga = "A " + StrEstr(0)
                    riga = riga + Space(16 - riga.Length)
                    writer.WriteLine(riga)
                Next
            End Using
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nel ricarico ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        'OK
        Return True

    End Function

#End Region

#Region "Esportazione Obsato TPS R25 R2Plus L"

    ''' <summary>
    ''' Writes a new NAME.DAT and NAME.INX pair, named with the upper-cased job name, into the
    ''' configured project folder of the selected device, replacing any files of that name. Both
    ''' headers hold the name as passed, three dashed fields, the point count twice, and the current
    ''' time as two-digit year, month, day, hour, minute and second. Only the DAT header ends in
    ''' 0,0. Each point becomes a C record padded to 126 characters, and each file ends with a line
    ''' holding character 26.
    ''' </summary>
    Private Function Esporta_Obsato_R25(ByVal NomeJob As String) As Boolean

        Dim riga As String
        Dim i As Short
        Dim n As Short
        Dim DataOra = Now()
        Try

            ' For the name cava_1 the file is CAVA_1.DAT, while the header keeps cava_1.
            Dim NomeJobR25 As String = ListaTablet.SelectedItems(0).Text & ConfigManager.GetSetting("ObsatoTpsDirProj", "FILE") & "\" & NomeJob.ToUpper & ".DAT"

            Using writer As StreamWriter = New StreamWriter(NomeJobR25, False, System.Text.Encoding.Default)
                n = ListOut.Items.Count
                riga = " " & NomeJob & ",------,------,------," & n.ToString.Trim & "," & n.ToString.Trim & "," & Format$(Now(), "yy") & "," & Format$(Now(), "MM") & "," & Format$(Now(), "dd") & "," & Format$(Now(), "HH") & "," & Format$(Now(), "mm") & "," & Format$(Now(), "ss") & ",0,0,"
                riga = riga + Space(126 - riga.Length)
                writer.WriteLine(riga)
                For i = 1 To ListOut.Items.Count
                    riga = ListOut.Items(i - 1).ToString
                    n = estrai(",", riga, 5)
                    If StrEstr(0).Length > 14 Then StrEstr(0) = StrEstr(0).Substring(0, 14)
                    ' Unlike the R15 record, this one includes field 4, the description.
                    riga = "C," + StrEstr(0) + "," + StrEstr(1) + "," + StrEstr(2) + "," + StrEstr(3) + "," + StrEstr(4) + ","
                    riga = riga + Space(126 - riga.Length)
                    writer.WriteLine(riga)
                Next
                writer.WriteLine(Chr(26))
            End Using

            NomeJobR25 = ListaTablet.SelectedItems(0).Text & ConfigManager.GetSetting("ObsatoTpsDirProj", "FILE") & "\" & NomeJob.ToUpper & ".INX"

            Using writer As StreamWriter = New StreamWriter(NomeJobR25, False, System.Text.Encoding.Default)
                n = ListOut.Items.Count
                riga = " " & NomeJob & ",------,------,------," & n.ToString.Trim & "," & n.ToString.Trim & "," & Format$(Now(), "yy") & "," & Format$(Now(), "MM") & "," & Format$(Now(), "dd") & "," & Format$(Now(), "HH") & "," & Format$(Now(), "mm") & "," & Format$(Now(), "ss")
                riga = riga + Space(126 - riga.Length)
                writer.WriteLine(riga)
                For i = 1 To ListOut.Items.Count
                    riga = ListOut.Items(i - 1).ToString
                    n = estrai(",", riga, 5)
                    If StrEstr(0).Length > 14 Then StrEstr(0) = StrEstr(0).Substring(0, 14)
                    ' Index lines are "C " plus the name, cut to 14 characters and padded to 18.
                    riga = "C " + StrEstr(0)
                    riga = riga + Space(18 - riga.Length)
                    writer.WriteLine(riga)
                Next
                writer.WriteLine(Chr(26))
            End Using

        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nel ricarico ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        'OK
        Return True

    End Function

#End Region

#Region "Esportazione Obsato TPS R20"

    ''' <summary>
    ''' Writes NAME.TXT into the R20 jobs folder of the selected device, one comma-separated line
    ''' per point. Each line holds the name cut to 14 characters and the next four fields, with no
    ''' header, padding or end marker.
    ''' </summary>
    Private Function Esporta_Obsato_R20(ByVal NomeJob As String) As Boolean

        Dim riga As String
        Dim i As Short
        Dim n As Short
        Try

            Dim NomeJobR20 As String = ListaTablet.SelectedItems(0).Text & ConfigManager.GetSetting("ObsatoR20Project", "Jobs") & "\" & NomeJob.ToUpper & ".TXT"

            Using writer As New StreamWriter(NomeJobR20, False, System.Text.Encoding.Default)
                n = ListOut.Items.Count
                For i = 1 To ListOut.Items.Count
                    riga = ListOut.Items(i - 1).ToString
                    n = estrai(",", riga, 5)
                    If StrEstr(0).Length > 14 Then StrEstr(0) = StrEstr(0).Substring(0, 14)
                    riga = StrEstr(0) + "," + StrEstr(1) + "," + StrEstr(2) + "," + StrEstr(3) + "," + StrEstr(4)
                    writer.WriteLine(riga)
                Next
            End Using

        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nel ricarico ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        'OK
        Return True

    End Function

#End Region

#Region "Funzioni Importazione"

    ''' <summary>
    ''' Reads the whole file to look for a byte order mark and falls back to Encoding.Default when
    ''' none matches; the parsers pass the result to their StreamReader.
    ''' </summary>
    Private Function GetFileEncoding(ByVal filePath As String) As System.Text.Encoding
        Dim data = File.ReadAllBytes(filePath)

        Dim en = DetectEncodingFromBom(data)
        If en Is Nothing Then Return System.Text.Encoding.Default
        Return en
    End Function

    ''' <summary>
    ''' Tries the preamble of every encoding the system reports and returns the first one the data
    ''' starts with, or Nothing. Encodings with an empty preamble never match, and neither does data
    ''' shorter than the preamble. When two preambles fit the same start, as when one extends
    ''' another, the order returned by GetEncodings decides which encoding wins.
    ''' </summary>
    Private Function DetectEncodingFromBom(ByVal data() As Byte) As System.Text.Encoding
        Dim encoding As Text.Encoding = Nothing

        Dim encodings = System.Text.Encoding.GetEncodings

        For Each ec In encodings
            Dim en = ec.GetEncoding
            Dim bom = en.GetPreamble
            Dim match = True

            If bom.Length > 0 And bom.Length <= data.Length Then
                For b = 0 To bom.Length - 1
                    If bom(b) <> data(b) Then
                        match = False
                        Exit For
                    End If
                Next
            Else
                match = False
            End If

            If match = True Then
                encoding = en
                Exit For
            End If
        Next

        Return encoding
    End Function

    ''' <summary>
    ''' Returns the index of the station with this name, compared without case, and through
    ''' num_punto the upper bound of its name array, so a caller can keep appending. An unknown name
    ''' appends a new station with a single empty name slot and sets num_punto to 0.
    ''' </summary>
    Private Function idStazione(ByVal NomeStaz As String, ByRef num_punto As Integer) As Short

        Dim i As Short

        'controlla se non è già stata utilizzata la stazione
        For i = 1 To Libretto.LibStaz.GetUpperBound(0)
            If UCase(Libretto.LibStaz(i).NomeStaz) = NomeStaz.ToUpper Then
                idStazione = i
                num_punto = UBound(Libretto.LibStaz(i).NomePtoRil)
                Exit Function
            End If
        Next i

        'Creo una nuova stazione
        idStazione = Libretto.LibStaz.GetUpperBound(0) + 1
        ReDim Preserve Libretto.LibStaz(idStazione)

        Libretto.LibStaz(idStazione).NomeStaz = NomeStaz
        ReDim Libretto.LibStaz(idStazione).NomePtoRil(0)
        num_punto = 0

    End Function

    ''' <summary>
    ''' Splits StriTot on the separator cr into the shared StrEstr array and pads it with empty
    ''' strings up to ne entries, so callers can read indices 0 to ne - 1 without checking. It
    ''' returns the entry count, which is ne after padding; longer lines keep all their fields. For
    ''' example, "C,ST1,,1.55" with ne 8 splits into 4 fields, grows to 8 and returns 8. The Split
    ''' runs before the Try, so a Nothing line raises to the caller.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short

        Dim MyChar() As String = {cr}
        StrEstr = StriTot.Split(MyChar, StringSplitOptions.None)
        Try
            Dim n, z As Short
            z = StrEstr.GetUpperBound(0) + 1

            If ne > z Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For n = 0 To ne - 1
                    ' ReDim Preserve leaves the new slots Nothing; they become empty strings so
                    ' that callers can call .Trim on them.
                    If IsNothing(StrEstr(n)) = True Then StrEstr(n) = ""
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If
        Catch ex As Exception
            estrai = 0
        End Try

    End Function

    ''' <summary>
    ''' Formats a value with a format pattern, forces a dot as the decimal separator, and right-pads
    ''' to Campo characters. Campo defaults to Nothing, which for an Integer is 0, so no padding is
    ''' added when it is 0. For example, 1.5 with "0.000" gives "1.500" even where the system writes
    ''' 1,500, and with Campo 8 it gives "1.500" followed by three spaces.
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = Nothing) As String

        Dim MyString As String

        MyString = Format(MyValue, MyDecimal)
        'Controlla il separatore dei decimali
        MyString = MyString.Replace(",", ".")
        'Add Blank
        If Campo <> Nothing Then
            If MyString.Length < Campo Then MyString = MyString & Space(Campo - MyString.Length)
        End If

        MyOutFormat = MyString

    End Function

#End Region

#Region "Creazione file Thr"

    ''' <summary>
    ''' Writes Libretto to FileTHR as text sections, each beginning with a #tag# line. The sections
    ''' are: title, fixed location, type and angle unit, notes, GPS reference values, false origin,
    ''' stations with one pipe-separated line per observation, GPS stations, alignments, known
    ''' points, latitude/longitude points, levelling, framing points, and a closing origin line.
    ''' Every number is written with commas replaced by dots, so 1,5 on a comma-decimal system
    ''' becomes 1.5. Entries with empty names are skipped.
    ''' </summary>
    Private Sub CreaFileTHR()

        Dim i, p, n As Short
        Dim str1 As String

        Using sw As StreamWriter = New StreamWriter(FileTHR, False, System.Text.Encoding.Default)

            With Libretto
                sw.WriteLine("#titolo#")
                sw.WriteLine(.Titolo)
                sw.WriteLine("#loc#")
                sw.WriteLine("Nessuna")
                sw.WriteLine("#tipo#")
                sw.WriteLine("IZ")
                sw.WriteLine("#angoli#")
                ' All three parsers store angles in gons before they reach this file.
                sw.WriteLine("CENT")
                sw.WriteLine("#note#")
                ' Line breaks in the notes become character 1, so the notes stay on one line.
                sw.WriteLine(.Annotazioni.Replace(vbCrLf, Chr(1)))
                sw.WriteLine("#rifgps#")
                sw.WriteLine(.TipoTrasfGPS.ToString.Trim)
                sw.WriteLine(.TipoAltiGPS.ToString.Trim)
                sw.WriteLine(.RifGPS.ToString.Trim)
                sw.WriteLine(.FusoUTM.ToString.Trim)
                sw.WriteLine(.OndulMedia.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.FattScala.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Traslazione.x.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Traslazione.y.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Traslazione.z.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Rotazione.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param1.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param2.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param3.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param4.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param5.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param6.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.Param7.ToString.Trim.Replace(",", "."))
                sw.WriteLine("#falsaorigine#")
                sw.WriteLine(.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
                sw.WriteLine(.FalsaOrigine.y.ToString.Trim.Replace(",", "."))
                'Stazione Total Station
                For n = 1 To Libretto.LibStaz.GetUpperBound(0)
                    If Libretto.LibStaz(n).NomeStaz <> "" Then
                        sw.WriteLine("#stazione#")
                        sw.WriteLine(.LibStaz(n).NomeStaz)
                        sw.WriteLine(.LibStaz(n).HStaz.ToString.Trim.Replace(",", "."))
                        sw.WriteLine(.LibStaz(n).DescrStaz)
                        ' p runs to the upper bound of NomePtoRil, and the other arrays are read
                        ' at the same index. The parsers keep them long enough by growing all
                        ' seven arrays together.
                        For p = 1 To .LibStaz(n).NomePtoRil.GetUpperBound(0)
                            If .LibStaz(n).NomePtoRil(p) <> "" Then
                                ' Observation line: name, horizontal angle, zenith angle,
                                ' distance, HPrPtoRil, description and code, each followed by a
                                ' pipe.
                                str1 = .LibStaz(n).NomePtoRil(p) & "|" & .LibStaz(n).AzimPtoRil(p).ToString.Trim.Replace(",", ".") & "|" & .LibStaz(n).ZenPtoRil(p).ToString.Trim.Replace(",", ".") & "|" & .LibStaz(n).DistPtoRil(p).ToString.Trim.Replace(",", ".") & "|" & .LibStaz(n).HPrPtoRil(p).ToString.Trim.Replace(",", ".") & "|" & .LibStaz(n).DescrPtoRil(p) & "|" & .LibStaz(n).CodePtoRil(p) & "|"
                                sw.WriteLine(str1)
                            End If
                        Next p
                    End If
                Next n

                'Rilievo GPS
                For n = 1 To Libretto.LibGPS.GetUpperBound(0)
                    ' The parsers in this class leave LibGPS, LibAllin, LibLatLong, LibLivell and
                    ' Inquadramenti at their single empty slot, so after those imports these loops
                    ' write nothing.
                    If Libretto.LibGPS(n).NomeStaz <> "" Then
                        sw.WriteLine("#stazione_gps#")
                        sw.WriteLine(.LibGPS(n).NomeStaz)
                        sw.WriteLine(.LibGPS(n).Geocentriche.x.ToString.Trim.Replace(",", "."))
                        sw.WriteLine(.LibGPS(n).Geocentriche.y.ToString.Trim.Replace(",", "."))
                        sw.WriteLine(.LibGPS(n).Geocentriche.z.ToString.Trim.Replace(",", "."))
                        sw.WriteLine(.LibGPS(n).HBase.ToString.Trim.Replace(",", "."))
                        sw.WriteLine(.LibGPS(n).DescrStaz)
                        If .LibGPS(n).Base_RTK = True Then sw.WriteLine("BAS") Else sw.WriteLine("RTK")
                        If .LibGPS(n).Mono_Doppia = True Then sw.WriteLine("L1") Else sw.WriteLine("L2")
                        ' PDOP and 3.0 are written as fixed lines for every GPS station.
                        sw.WriteLine("PDOP")
                        sw.WriteLine("3.0")
                        sw.WriteLine(.LibGPS(n).DataInizio)
                        sw.WriteLine(.LibGPS(n).OraInizio)
                        sw.WriteLine(.LibGPS(n).DataFine)
                        sw.WriteLine(.LibGPS(n).OraFine)

                        'Dati dei punti
                        For p = 1 To .LibGPS(n).NomePtoRil.GetUpperBound(0)
                            If .LibGPS(n).NomePtoRil(p) <> "" Then
                                ' A missing or blank date or time on a GPS point is replaced with
                                ' the current one, and the new value is stored back into Libretto.
                                If IsNothing(.LibGPS(n).DataRil(p)) = True Then
                                    .LibGPS(n).DataRil(p) = Format$(Now(), "dd/MM/yyyy")
                                Else
                                    If .LibGPS(n).DataRil(p).Trim = "" Then .LibGPS(n).DataRil(p) = Format$(Now(), "dd/MM/yyyy")
                                End If
                                If IsNothing(.LibGPS(n).OraRil(p)) = True Then
                                    .LibGPS(n).OraRil(p) = Format$(Now(), "HH:mm:ss")
                                Else
                                    If .LibGPS(n).OraRil(p).Trim = "" Then .LibGPS(n).OraRil(p) = Format$(Now(), "HH:mm:ss")
                                End If

                                ' The precision fields go through MyOutFormat, so the dilution and
                                ' precision values always carry 3 or 4 decimals with a dot, and
                                ' the counts are whole numbers.
                                str1 = .LibGPS(n).NomePtoRil(p) & "|" & .LibGPS(n).BaselinePtoRil(p).x.ToString.Trim.Replace(",", ".") & "|" & .LibGPS(n).BaselinePtoRil(p).y.ToString.Trim.Replace(",", ".") & "|" & .LibGPS(n).BaselinePtoRil(p).z.ToString.Trim.Replace(",", ".") & "|" & .LibGPS(n).HAntenna(p).ToString.Trim.Replace(",", ".") & "|" & .LibGPS(n).DescrPtoRil(p) & "|" & .LibGPS(n).CodePtoRil(p) & "|" & .LibGPS(n).Matrice(p) & "|" & MyOutFormat(.LibGPS(n).Pdop(p), "0.000") & "|" & MyOutFormat(.LibGPS(n).Gdop(p), "0.000") & "|" & MyOutFormat(.LibGPS(n).Hprec(p), "0.0000") & "|" & MyOutFormat(.LibGPS(n).Vprec(p), "0.0000") & "|" & MyOutFormat(.LibGPS(n).NSat(p), "0") & "|" & MyOutFormat(.LibGPS(n).Qual(p), "0") & "|" & .LibGPS(n).DataRil(p) & "|" & .LibGPS(n).OraRil(p) & "|"
                                sw.WriteLine(str1)
                            End If
                        Next p
                    End If
                Next n

                'ALLINEAMENTI
                For n = 1 To .LibAllin.GetUpperBound(0)
                    If .LibAllin(n).PtoStart <> "" Then
                        sw.WriteLine("#allineamento#")
                        sw.WriteLine("allin|" & .LibAllin(n).PtoStart & "|" & .LibAllin(n).PtoEnd & "|" & .LibAllin(n).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                        If Libretto.LibAllin(n).Strumentale = True Then
                            sw.WriteLine("*S*" & .LibAllin(n).DescrAllin)
                        Else
                            sw.WriteLine(.LibAllin(n).DescrAllin)
                        End If
                        For p = 1 To .LibAllin(n).NomePtoRil.GetUpperBound(0)
                            If .LibAllin(n).NomePtoRil(p) <> "" Then
                                str1 = .LibAllin(n).NomePtoRil(p) & "|" & .LibAllin(n).Distanza(p).ToString.Trim.Replace(",", ".") & "|" & .LibAllin(n).Squadro(p).ToString.Trim.Replace(",", ".") & "|" & .LibAllin(n).DescrPtoRil(p) & "|" & .LibAllin(n).CodePtoRil(p) & "|"
                                sw.WriteLine(str1)
                            End If
                        Next p
                    End If
                Next n

                'Punto X Y Z Note
                For n = 1 To .LibXYZ.GetUpperBound(0)
                    If .LibXYZ(n).NomePtoRil <> "" Then
                        sw.WriteLine("#passnoto#")
                        ' Each known point gets its own #passnoto# tag, followed by name, x, y, z,
                        ' description and code.
                        str1 = .LibXYZ(n).NomePtoRil & "|" & .LibXYZ(n).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" & .LibXYZ(n).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" & .LibXYZ(n).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" & .LibXYZ(n).DescrPtoRil & "|" & .LibXYZ(n).CodePtoRil & "|"
                        sw.WriteLine(str1)
                    End If
                Next n

                'Punto latitudine Longitudine Note
                For n = 1 To .LibLatLong.GetUpperBound(0)
                    If Libretto.LibLatLong(n).NomePtoRil <> "" Then
                        sw.WriteLine("#passll#")
                        If IsNothing(.LibLatLong(n).DataRil) = True Then
                            .LibLatLong(n).DataRil = Format$(Now(), "dd/MM/yyyy")
                        Else
                            If .LibLatLong(n).DataRil.Trim = "" Then .LibLatLong(n).DataRil = Format$(Now(), "dd/MM/yyyy")
                        End If
                        If IsNothing(.LibLatLong(n).OraRil) = True Then
                            .LibLatLong(n).OraRil = Format$(Now(), "HH:mm:ss")
                        Else
                            If .LibLatLong(n).OraRil.Trim = "" Then .LibLatLong(n).OraRil = Format$(Now(), "HH:mm:ss")
                        End If

                        ' This line writes PDop, HPrec, VPrec and GDop in that order, which
                        ' differs from the field order of the structure.
                        str1 = .LibLatLong(n).NomePtoRil & "|" & .LibLatLong(n).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).HAnt.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).DescrPtoRil & "|" & .LibLatLong(n).CodePtoRil & "|" & .LibLatLong(n).PDop.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).HPrec.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).VPrec.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).GDop.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).NSat.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).Matrice & "|" & .LibLatLong(n).Qual.ToString.Trim.Replace(",", ".") & "|" & .LibLatLong(n).DataRil & "|" & .LibLatLong(n).OraRil & "|"
                        sw.WriteLine(str1)
                    End If
                Next n

                'Livellazione
                For n = 1 To .LibLivell.GetUpperBound(0)
                    If .LibLivell(n).NomePtoOss <> "" Then
                        sw.WriteLine("#livello#")
                        str1 = .LibLivell(n).NomePtoStaz & "|" & .LibLivell(n).HLivello.ToString.Trim.Replace(",", ".") & "|" & .LibLivell(n).NomePtoOss & "|" & .LibLivell(n).Lettura.ToString.Trim.Replace(",", ".") & "|"
                        sw.WriteLine(str1)
                    End If
                Next n

                'punto con coordinate x e y
                For n = 1 To .Inquadramenti.GetUpperBound(0)
                    If Libretto.Inquadramenti(n).NomePto <> "" Then
                        sw.WriteLine("#ptorxy#")
                        str1 = .Inquadramenti(n).NomePto & "|" & .Inquadramenti(n).PosPto.x.ToString.Trim.Replace(",", ".") & "|" & .Inquadramenti(n).PosPto.y.ToString.Trim.Replace(",", ".") & "|" & .Inquadramenti(n).DescrPto & "|"
                        sw.WriteLine(str1)
                        sw.WriteLine("#ptorz#")
                        str1 = .Inquadramenti(n).NomePto & "|" & .Inquadramenti(n).PosPto.z.ToString.Trim.Replace(",", ".") & "|" & .Inquadramenti(n).DescrPto & "|"
                        sw.WriteLine(str1)
                    End If
                Next n

                'origine
                sw.WriteLine("#origine#")
                ' The file always ends with an origin section of zeros.
                sw.WriteLine("|0|0|0|")
            End With
            sw.Close()

        End Using

        ' Resets the wait cursor that the download step left on.
        Cursor.Current = Cursors.Default

    End Sub

#End Region

#Region "Funzioni ausiliarie"

    ''' <summary>
    ''' Turns an angle written as degrees.minutesseconds into radians. The integer part is degrees,
    ''' the first two decimals are minutes and the next two are seconds; each is scaled to degrees,
    ''' and the total is divided by 57.29577951308232, the degrees in one radian. For "45.3015": m =
    ''' 45, 30 minutes give 0.5 and 15 seconds give 0.0041667, so 45.5041667° becomes about 0.7942
    ''' rad. A negative input is converted as positive and the sign is restored at the end.
    ''' </summary>
    Private Function DegToRad_1(ByVal AngDeg As String) As Double

        Dim b As Boolean
        Dim n, m, s, rs As Double
        n = Val(AngDeg)
        If n < 0 Then
            b = 1
            n = n * -1
        End If
        m = Int(n)
        ' The fraction is taken in Decimal so that, for instance, 45.30 yields exactly 30 minutes
        ' rather than a binary remainder that Int would truncate to 29.
        s = Int((CDec(n) - CDec(m)) * 100)
        s = s / 60
        rs = (CDec(n) - CDec(m)) * 100
        ' Seconds are the next two decimals: the fractional part of the minutes figure times 100.
        n = (rs - Int(rs)) * 100
        rs = n / 3600
        DegToRad_1 = (m + s + rs) / 57.29577951308232
        If b Then DegToRad_1 = DegToRad_1 * -1

    End Function

    ''' <summary>
    ''' Copies the description and code from the first known point in LibXYZ whose name equals the
    ''' observation's name, compared with case. Without a match, the observation is left unchanged.
    ''' </summary>
    Private Sub ApplicaDescrizione(ByVal NomeP As String, ByVal idxSt As Integer, ByVal idxPt As Integer)

        Dim i As Integer

        For i = 1 To Libretto.LibXYZ.GetUpperBound(0)

            If Libretto.LibStaz(idxSt).NomePtoRil(idxPt) = Libretto.LibXYZ(i).NomePtoRil Then
                Libretto.LibStaz(idxSt).DescrPtoRil(idxPt) = Libretto.LibXYZ(i).DescrPtoRil
                Libretto.LibStaz(idxSt).CodePtoRil(idxPt) = Libretto.LibXYZ(i).CodePtoRil
                Exit Sub
            End If
        Next
    End Sub

#End Region

#Region "Traduzione"

    ''' <summary>
    ''' Translates the form caption and, through TraduciControlli, the text of every control at any
    ''' depth. A second pass over the top-level controls sends each ToolStrip to TraduciToolStrip.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduce il titolo della form stessa
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduce i controlli della form
        TraduciControlli(Me.Controls)

        ' Verifica se il form eredita da Form
        If TypeOf Me Is System.Windows.Forms.Form Then
            Dim parentForm As System.Windows.Forms.Form = Me

            ' Traduce i controlli all'interno di un form derivato
            For Each ctrl As Object In parentForm.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub

    ' Funzione di traduzione ricorsiva per tutti i controlli nel form
    Private Sub TraduciControlli(ByVal controls As System.Windows.Forms.Control.ControlCollection)
        ' Only buttons, labels, checkboxes, radio buttons, tab pages and group boxes get their
        ' Text translated. Other controls keep their text, but the recursion below still visits
        ' the children of every control that has them.
        For Each ctrl As Control In controls
            ' Traduci il testo del controllo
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
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else
            End Select

            ' Controlla ricorsivamente i controlli figlio
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub


    ''' <summary>
    ''' ToolStrip items are not controls, so they are walked here. Buttons and labels get their text
    ''' and tooltip translated; menu items get their text and then their submenus; drop-down buttons
    ''' get their text, tooltip and drop-down items. Other item kinds are left as they are.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                ' Traduci il testo per i pulsanti e le etichette
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                ' Traduce il testo per i menu item
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                ' Passa ricorsivamente al menu
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                ' Traduce il testo per i pulsanti dropdown
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ' Funzione per tradurre ricorsivamente i menu items e i loro elementi interni
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Translates the text and tooltip of each drop-down entry and recurses into nested menu
        ' items, so menus of any depth are covered.
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            ' Traduce il testo del menu e del sottoelemento
            subItem.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            ' Se il sottoelemento ha ulteriori menu/submenu
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ' Funzione separata per tradurre ToolStripDropDownButton
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Traduce gli item del bottone dropdown
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            ' Each drop-down entry gets its text and tooltip translated; entries that are menu
            ' items are then passed to TraduciToolStripMenuItems for their submenus.
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)

            ' Se l'item è un ToolStripMenuItem, tradurre ricorsivamente
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

#End Region

End Class
