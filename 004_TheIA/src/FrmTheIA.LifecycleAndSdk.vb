Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports System.Drawing.Drawing2D
Imports System.Math
Imports GMap.NET.WindowsForms.Markers
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports Language
Imports TheIA.TheiaSDK
Imports ConfigLib
Imports ConfigLib.ConfigManager

Partial Public Class FrmTheIA
    Inherits Form

    ''' <summary>
    ''' Restituisce una copia dei punti rilevati con le immagini duplicate
    ''' </summary>
    Public ReadOnly Property PuntiRilievoSafeList As List(Of PuntoRilievo)
        Get
            If PointListRil IsNot Nothing Then
                Dim SafeList As New List(Of PuntoRilievo)
                For Each Punto As PuntoRilievo In PointListRil
                    Dim Copia As PuntoRilievo = Punto
                    If Punto.SnapShot IsNot Nothing Then
                        ' Each non-null snapshot is drawn into a new Bitmap, so the returned list
                        ' does not share that image object with the original point.
                        Copia.SnapShot = New Bitmap(Punto.SnapShot)
                    End If
                    SafeList.Add(Copia)
                Next
                Return SafeList
            Else
                ' When there is no list, an empty list is returned instead of Nothing, so callers
                ' can iterate the result without checking for Nothing.
                Return New List(Of PuntoRilievo)
            End If
        End Get
    End Property

    Private _formClosing As Boolean = False

    'Riconosciamo le immagini rispetto a queste estensioni
    Dim ImageExtensions As List(Of String) = New List(Of String) From {".JPG", ".JPE", ".BMP", ".GIF", ".PNG", ".JPEG"}

    Dim DaSalvare As Boolean = False  'Indica se effetuare il salvataggio su uscita

    ''' <summary>
    ''' The language is read once, when the form is created.
    ''' </summary>
    Dim StriLingua As String = GetSetting("Language", "ITA")

    '*****************************************************************************
    '** Variabili per la visualizzazione punti selezionati GPS da immagine e grid
    '*****************************************************************************
    Public Property AnnullaExp As Boolean 'Variabile globale di uscita 

    Public Property LastNomeP As String
    Dim NomeIniziale As String = "P1"   'Stringa di appoggio del primo punto
    Dim NomeCambiato As Boolean = True  'Indica se è stato modificato il nome 

    '** Variabili per la tiratura del mirino 
    Dim CrossCursor As System.Drawing.Bitmap
    Dim IndRGB As System.Drawing.Bitmap
    Dim hIcon As IntPtr
    Dim Pan As System.Drawing.Point 'Punto di spostamento del pan
    Protected Overrides ReadOnly Property CreateParams As Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            ' Window class style 0x200 makes Windows send double-click messages to the form;
            ' without it the double-click handling never fires.
            Const CS_DBLCLKS As Integer = 512
            cp.ClassStyle = cp.ClassStyle Or CS_DBLCLKS
            ' Assigning to the property name sets the value returned by the getter.
            CreateParams = cp
        End Get
    End Property

    ''' <summary>
    ''' Crea la maschera 
    ''' </summary>
    Public Sub New(ByVal _ThpTempDir As String, _KGoog As String, _KBing As String, _TitLib As String)
        KGoog = _KGoog
        KBing = _KBing
        TitLib = _TitLib
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ThpTempDir = _ThpTempDir

        '** Inizializza il layer per visualizzare gli indicatori relativi al punto centrale corrente e ai marker
        OverlayPunti = New GMapOverlay("punti")

        '** Buffer di disegno per disegnare immagini e raster
        Using GrPic As Graphics = PicCad.CreateGraphics
            BufferBitmapImg = New Bitmap(PicCad.Size.Width, PicCad.Size.Height, GrPic)
        End Using
        BufferGraphicImg = Graphics.FromImage(BufferBitmapImg)
        SetGDIPerformance(BufferGraphicImg, 1)
        BufferGraphicImg.Clear(Color.Transparent)

        '** Buffer di disegno temporaneo
        Using GrPic As Graphics = PicCad.CreateGraphics
            BufferBmpTmp = New Bitmap(PicCad.Size.Width, PicCad.Size.Height, GrPic)
        End Using
        BufferGrTmp = Graphics.FromImage(BufferBmpTmp)
        SetGDIPerformance(BufferGrTmp, 1)
        BufferGrTmp.Clear(PicCad.BackColor)

        '** Inizializza le coordinate min e max del foglio di lavoro nelle due dimensioni
        'base 100 in quanto le coordinate vengono tutte parametrizzate
        'ovvero calcolate in rapporto alla dim min o max del foglio di lavoro
        MinPicX = 0
        MaxPicX = 100
        MinPicY = 0
        MaxPicY = 100

        '** Inizializza il fattore di zoom al 50% 
        'inteso come zoom corrente sul totale della pagina
        FattZoom = 50

        '** Inizializza le modalità di visualizzazione delle coordinate del punto doppio click
        FormatoCoordinate = 0

        '** Inizializzazione variabili relative al pan dinamico
        PanDin = False

        '** Inizializza le modalità di selezione di gruppi per Concentrate 
        VarCmdP = ""

        '** Disattiva la possibilità di interruzione toolbox
        Interrompi = False

        '** Nasconde il tasto interrompi
        buttonCancel.Visible = False

        '** Inizializza scroll e dragdrop per panel immagini
        PanelImg.AutoScroll = True
        PanelImg.AllowDrop = True
        PicCad.Cursor = Cursors.No

        '**Inizializza le modalità di apertura elementi da toolbox
        BtnPan.Checked = False
        BtnSelNorm.Checked = True

        '** Inizializzazione delle liste per la registrazione degli oggetti
        ImageListRil = New List(Of ImgRilievo)
        PointListRil = New List(Of PuntoRilievo)
        ' -1 stands for no current selection.
        IndexSel = -1

        '****** Inizializza lo schema per la lista dei punti di controllo disponibili in forma tabellare
        ListMarker.View = View.Details
        ListMarker.FullRowSelect = True
        ListMarker.GridLines = True
        ListMarker.MultiSelect = False

        '*** Intestazione
        ListMarker.Columns.Add(Lingue.TradGlob.Traduci("Nome", StriLingua, "TabMsg"), 100, HorizontalAlignment.Left)
        ListMarker.Columns.Add(Lingue.TradGlob.Traduci("Descrizione", StriLingua, "TabMsg"), 115, HorizontalAlignment.Left)
        ' A zero width keeps this column hidden while each row still holds a value in it.
        ListMarker.Columns.Add("idx", 0, HorizontalAlignment.Left)
        ImpostaInterfaccia()
        TraduciInterfaccia()
    End Sub

    ''' <summary>
    ''' Imposta la maschera
    ''' </summary>
    Private Sub FrmTheIA_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        OnLoading = True

        '** Questa modifica fittizia serve ad aggiornare la Grid prima della visualizzazione 
        'e ricostruire lo schema dello scroll orizzontale relativo, tale da consentire di vedere 
        '(scrollare) tutto il contenuto della Grid (che risulterebbe troncato)
        Width = Width + 1
        Height = Height + 1

        LblCoord.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblNomeFileImg.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblNumImg.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblTit1.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblTit2.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblTit3.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblTit4.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblTit5.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblTit6.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        LblInitTheIA.BackColor = GetSettingColor("ClrSfondoLbl", "34, 35, 38")
        Me.BackColor = GetSettingColor("ClrSfondoWin", "215, 218, 221")
        SplitContainer.Panel1.BackColor = GetSettingColor("ClrSfondoWork", "88, 96, 104")
        SplitContainer.Panel2.BackColor = GetSettingColor("ClrSfondoWork", "88, 96, 104")
        PanelPunti.BackColor = GetSettingColor("ClrSfondoWork", "88, 96, 104")

        '** Temi della toolbox "0 = dark - 1 = light"
        Dim TemiGraf As Integer = GetSetting("TemiGraf", "0") 'Indica se utilizzare il tema chiaro o scuro
        ' Values other than 0 and 1 leave the toolstrip renderers and colours unchanged.
        Select Case TemiGraf
            Case 0
                TbGCP.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)
                TbImg.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)
                TbCmdMappa.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)
                TbCmdGrid.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)
                Me.BackColor = GetSettingColor("ClrSfondoTb", "34, 35, 38")
                ListMappe.BackColor = GetSettingColor("ClrSfondoTb", "34, 35, 38")
                ListMappe.ForeColor = GetSettingColor("ClrTextLbl", "255, 255, 255")
                For Each aaa In TbGCP.Items
                    ' A string compared with Nothing is compared with "", so items with no text,
                    ' such as separators, keep their colour.
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.White
                Next
                For Each aaa In TbImg.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.White
                Next
                For Each aaa In TbCmdGrid.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.White
                Next
                For Each aaa In TbCmdMappa.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.White
                Next
            Case 1
                TbGCP.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)
                TbImg.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)
                TbCmdMappa.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)
                TbCmdGrid.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)
                Me.BackColor = GetSettingColor("ClrSfondoTb", "34, 35, 38")
                ListMappe.BackColor = GetSettingColor("ClrSfondoTb", "34, 35, 38")
                ListMappe.ForeColor = GetSettingColor("ClrTextLbl", "0, 0, 0")
                For Each aaa In TbGCP.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.Black
                Next
                For Each aaa In TbImg.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.Black
                Next
                For Each aaa In TbCmdGrid.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.Black
                Next
                For Each aaa In TbCmdMappa.Items
                    If aaa.Text <> Nothing Then aaa.Forecolor = Color.Black
                Next
        End Select

        '***********************
        '** Inizializza i TOOLTIP
        '***********************
        tooltipTemp = New ToolTip()
        tooltipTemp.InitialDelay = 0
        tooltipTemp.ReshowDelay = 0
        tooltipTemp.AutoPopDelay = 2000
        tooltipTemp.UseFading = True
        tooltipTemp.UseAnimation = True
        tooltipTemp.IsBalloon = False
        ' Setting AutomaticDelay overwrites the other delays: 200 gives InitialDelay 200,
        ' ReshowDelay 40 and AutoPopDelay 2000, so the values set above have no lasting effect and
        ' this line must stay after them.
        tooltipTemp.AutomaticDelay = 200
        tooltipTemp.InitialDelay = 200
        tooltipTemp.ToolTipIcon = ToolTipIcon.Info

        '** Inizializza il simbolo di cursore personalizzato per la griglia
        ImpostaCursorePersonalizzato()

        '***************************
        '** Inizializza le cartografie
        '***************************
        '** Inserisce gli oggetti nella toolbox
        ListMappe.Items.Add("Google satellite")
        ListMappe.Items.Add("Google hybrid")
        ListMappe.Items.Add("Google street")
        ListMappe.Items.Add("Google terrain")
        ListMappe.Items.Add("Bing satellite")
        ListMappe.Items.Add("Bing hybrid")
        ListMappe.Items.Add("Bing street")
        ListMappe.Items.Add("Openstreet")
        ListMappe.Items.Add("OpenCyrcle")
        ListMappe.Items.Add("OpenCyrcle landscape")
        ListMappe.Items.Add("Yandex")
        ListMappe.Items.Add("Yandex satellite")
        ListMappe.Items.Add("Yandex hybrid")

        '** Verifica se è presente la connessione a Internet 
        If Not CheckForInternetConnection() Then
            MessageBox.Show(Lingue.TradGlob.Traduci("Connessione Internet necessaria !", StriLingua, "TabMsg"),
                            Lingue.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        End If

        OnLoading = False

        ' This is set after OnLoading is back to False, so the change is not made while the
        ' loading flag is raised.
        ListMappe.SelectedIndex = 0

        TxtDescrP.Text = Lingue.TradGlob.Traduci("Punto da immagine", StriLingua, "TabMsg")
        TxtCodeP.Text = "IMGP"
        LblTitLib.Text = LblTitLib.Text + " " + TitLib

        '*** Lettura della connessione TheIA
        Dim LibVer As String = ""
        Dim LogFile As String
        ' The library's log file is written to the temporary folder given to the constructor.
        LogFile = ThpTempDir & "\theIAlog.txt"
        ' When initialisation fails the load button is disabled, so no project can be opened
        ' without the library.
        If InizializzaTheIA(LibVer, LogFile) Then
            LblInitTheIA.Text = "Library version " & LibVer
            LblInitTheIA.BackColor = Color.Green
            BtnLoadProject.Enabled = True
        Else
            LblInitTheIA.Text = "Library not initialized !"
            LblInitTheIA.BackColor = Color.Red
            BtnLoadProject.Enabled = False
        End If

        '**Assegna il nome al tracker 
        TxtNomeP.Text = NomePuntoProposto(LastNomeP)

    End Sub

    Private Sub FrmTheIA_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The flag makes the release below run only once, even if FormClosing is raised again.
        If Not _formClosing Then
            _formClosing = True

            ' Any error while releasing the library is ignored, so it can never block the form
            ' from closing.
            Try
                ' Rilascio delle risorse TheIA
                _theiaManager?.Dispose()
                _theiaManager = Nothing
            Catch ex As Exception
                ' Non interrompere la chiusura
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Gestisce la dimensione della maschera 
    ''' </summary>
    Private Sub FrmTheIA_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Layout errors are ignored, so resizing never raises an exception.
        Try
            LblTitLib.Dock = DockStyle.Top
            LblTitLib.Height = 22

            MenuTabTheIA.Left = 0
            MenuTabTheIA.Top = LblTitLib.Height
            MenuTabTheIA.Height = Me.ClientSize.Height - MenuTabTheIA.Top
            MenuTabTheIA.Width = Me.ClientSize.Width

            '*** Allinea la finestra delle immagini 
            'TabImmagini
            If MenuTabTheIA.SelectedIndex = 0 Then
                SplitContainer.Height = TabImmagini.Height - 6
                ' Leaves room for PanelPunti plus margins on the right: with a tab 1000 px wide
                ' and PanelPunti 250 px, the split is 741 px and PanelPunti starts 3 px past it.
                SplitContainer.Width = TabImmagini.Width - PanelPunti.Width - 9
                'TabGrid
            ElseIf MenuTabTheIA.SelectedIndex = 1 Then
                SplitContainer.Height = TabGrid.Height - 6
                SplitContainer.Width = TabGrid.Width - PanelPunti.Width - 9
                'TabMappa
            ElseIf MenuTabTheIA.SelectedIndex = 2 Then
                SplitContainer.Height = TabMappa.Height - 6
                SplitContainer.Width = TabMappa.Width - PanelPunti.Width - 9
            End If

            '*** Allinea la caratterizzazione dei punti
            PanelPunti.Left = SplitContainer.Left + SplitContainer.Width + 3
            PanelPunti.Height = SplitContainer.Height
            ' The controls are stacked from the bottom up, each one using the Top of the control
            ' placed just before it, so the order of these lines matters.
            BtnConf.Top = PanelPunti.Height - BtnConf.Height - 3
            BtnClose.Top = BtnConf.Top
            TbGCP.Top = BtnConf.Top - TbGCP.Height - 3
            LblTit6.Top = TbGCP.Top - LblTit6.Height - 3
            TxtTollIperdet.Top = LblTit6.Top - TxtTollIperdet.Height - 5
            LblTit5.Top = TxtTollIperdet.Top - LblTit5.Height - 3
            TxtCodeP.Top = LblTit5.Top - TxtCodeP.Height - 5
            LblTit4.Top = TxtCodeP.Top - LblTit4.Height - 3
            TxtDescrP.Top = LblTit4.Top - TxtDescrP.Height - 5
            LblTit3.Top = TxtDescrP.Top - LblTit3.Height - 3
            TxtNomeP.Top = LblTit3.Top - TxtNomeP.Height - 5
            LblTit2.Top = TxtNomeP.Top - LblTit2.Height - 3
            ' This works out to LblTit2.Top - ListMarker.Top - 5, so the list stops 5 px above
            ' LblTit2; with ListMarker.Top 40 and LblTit2.Top 300 the height is 255.
            ListMarker.Height = PanelPunti.Height - ListMarker.Top - (PanelPunti.Height - LblTit2.Top) - 5
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SplitContainer_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer.SplitterMoved
        Try
            '** Riposiziona il campo di predisposizione immagine sul pannello di lato sinistro
            PanelImg.Width = SplitContainer.Panel1.Width - 6
            ' The height leaves room for LblNumImg below the panel, which the next lines place 3
            ' px under it.
            PanelImg.Height = SplitContainer.Panel1.Height - PanelImg.Top - LblNumImg.Height - 6
            ProgLoad.Width = PanelImg.Width
            LblDirImg.Width = PanelImg.Width
            LblNumImg.Top = PanelImg.Top + PanelImg.Height + 3
            LblInitTheIA.Width = PanelImg.Width
            LblProgetto.Width = PanelImg.Width

            '** Riposiziona il campo di visualizzazione cad sul pannello di lato destro
            PicCad.Width = SplitContainer.Panel2.Width - 6
            ' The height leaves room for LblCoord and LblNomeFileImg plus 12 px of margins.
            PicCad.Height = SplitContainer.Panel2.Height - LblCoord.Height - LblNomeFileImg.Height - 12
            LblCoord.Top = PicCad.Top + PicCad.Height + 2
            LblNomeFileImg.Width = PicCad.Width
            TbImg.Top = PicCad.Top + PicCad.Height
            TbImg.Left = SplitContainer.Panel2.Width - TbImg.Width - 3
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Esce dalla maschera senza apportare modifiche 
    ''' </summary>
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click

        ' The prompt appears only when points exist; answering No leaves the form open with the
        ' data intact.
        If Not IsNothing(PointListRil) AndAlso PointListRil.Count > 0 Then
            If MessageBox.Show(
                   Lingue.TradGlob.Traduci("I punti rilevati non saranno importati nel rilievo ed andranno persi. Confermi ?", StriLingua, "TabMsg"),
                   Lingue.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                   MessageBoxButtons.YesNo,
                   MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then _
                Exit Sub
        End If

        '** Segnala uscita e svuota 
        AnnullaExp = True
        PointListRil.Clear()
        ImageListRil.Clear()

        '**Esce
        Me.Close()

    End Sub

    ''' <summary>
    ''' Conferma la selezione dei dati rilevati 
    ''' </summary>
    Private Sub BtnConf_Click(sender As Object, e As EventArgs) Handles BtnConf.Click
        '** Conferma i punti da esportare
        ConfermaPunti()

    End Sub

    Private Sub buttonBrowseFolder_Click(sender As Object, e As EventArgs) Handles BtnLoadProject.Click
        SelezionaProgetto()
    End Sub


    ''' <summary>
    ''' Every failure, whether a missing DLL, a library error or any other exception, gives False,
    ''' and version is set only on success.
    ''' </summary>
    Private Function InizializzaTheIA(ByRef version As String, LogFile As String) As Boolean

        Try
            ' Verifica che le librerie native siano disponibili
            If Not VerificaDLL() Then
                ' On this path no manager is created, so _theiaManager keeps whatever value it
                ' already had.
                Return False
            End If

            ' Crea una nuova istanza del manager TheIA
            _theiaManager = New TheiaManager()

            ' Inizializza la libreria, specificando il file di log
            _theiaManager.Initialize(LogFile)
            version = _theiaManager.GetVersion()
            Return True
        Catch ex As DllNotFoundException
            Return False
        Catch ex As TheiaException
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns False both when the library is not initialised and when LoadProject throws, so the
    ''' caller cannot tell the two apart.
    ''' </summary>
    Private Function CaricaProgetto(ByVal projectPath As String) As Boolean
        If Not _theiaManager.IsInitialized Then
            Return False
        End If

        Try
            Return _theiaManager.LoadProject(projectPath)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CalcolaPosizione(ByVal pixelX As Single, ByVal pixelY As Single) As PositionResult
        ' This throws rather than returning a result, and errors from ComputePosition also reach
        ' the caller.
        If Not _theiaManager.IsInitialized Then
            Throw New InvalidOperationException("Il sistema non è stato inizializzato")
        End If

        Return _theiaManager.ComputePosition(pixelX, pixelY)
    End Function

End Class
