Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports Language.Lingue.ModGlobalTranslate

''' <summary>
''' Map point picker used by ClsMappeN.CoordinateDaMappa: a click on the map sets the point, the
''' height typed by the user (above mean sea level) plus the EGM2008 undulation gives the
''' ellipsoidal height. Conferma leaves Annulla False and the point in LatPtoEsp/LonPtoEsp (degrees)
''' and QtPtoEsp; Annulla or closing the window leaves Annulla True.
''' </summary>
Public Class FrmCoordMappa

    ''' <summary>
    ''' Annulla stays True unless Conferma is pressed, so the caller can read it after ShowDialog
    ''' returns, whatever way the window was closed.
    ''' </summary>
    Public Annulla As Boolean = True
    Public LatPtoEsp As Double
    Public LonPtoEsp As Double
    ''' <summary>
    ''' Set only in BtnConferma_Click: the typed height plus Ondulazione.
    ''' </summary>
    Public QtPtoEsp As Single

    ' Same list and order as FrmMappeN.
    Private Shared ReadOnly Mappe As (Nome As String, Provider As GMapProvider)() = {
        ("Google satellite", GoogleSatelliteMapProvider.Instance), ("Google hybrid", GoogleHybridMapProvider.Instance),
        ("Google street", GoogleMapProvider.Instance), ("Google terrain", GoogleTerrainMapProvider.Instance),
        ("Bing satellite", BingSatelliteMapProvider.Instance), ("Bing hybrid", BingHybridMapProvider.Instance),
        ("Bing street", BingMapProvider.Instance), ("Openstreet", OpenStreetMapProvider.Instance),
        ("OpenCyrcle", OpenCycleMapProvider.Instance), ("OpenCyrcle landscape", OpenCycleLandscapeMapProvider.Instance),
        ("Yandex", YandexMapProvider.Instance), ("Yandex satellite", YandexSatelliteMapProvider.Instance),
        ("Yandex hybrid", YandexHybridMapProvider.Instance)}

    ''' <summary>
    ''' ThpResDir is handed to CalcGPS when the grid is loaded. KGoog and KBing are applied to the
    ''' providers when a map is selected.
    ''' </summary>
    Private ReadOnly ThpResDir, KGoog, KBing As String
    ''' <summary>
    ''' PrimoPiano holds at most one cross marker. Its presence in GMapControl.Overlays is what the
    ''' click and mouse-move handlers test to know that a map has been loaded.
    ''' </summary>
    Private ReadOnly PrimoPiano As New GMapOverlay("punto")
    ''' <summary>
    ''' Created on the first click. It is set back to Nothing if the grid fails to load, so the next
    ''' click tries again.
    ''' </summary>
    Private Calc As CalcGPS
    Private Ondulazione As Single
    Private ReadOnly striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    Public Sub New(ResDir As String, KGoog As String, KBing As String)
        InitializeComponent()
        ThpResDir = ResDir
        Me.KGoog = KGoog
        Me.KBing = KBing
        Text = TradGlob.TraduciDaMemoria(Text)
        ' Only direct children of the form are walked, so buttons and labels inside containers
        ' keep their designer text.
        For Each c As Control In Controls
            If TypeOf c Is Button OrElse TypeOf c Is Label Then c.Text = TradGlob.TraduciDaMemoria(c.Text)
        Next
        BackColor = FrmMappeN.GetColorTheme(1)
        ' Items are added in the same order as Mappe, so ListMappe.SelectedIndex indexes Mappe
        ' directly.
        For Each m In Mappe
            ListMappe.Items.Add(m.Nome)
        Next
    End Sub

    Private Sub FrmCoordMappa_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Moving from no selection to 0 raises SelectedIndexChanged, which loads the first map
        ' once the form is visible.
        ListMappe.SelectedIndex = 0
    End Sub

    Private Sub ListMappe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListMappe.SelectedIndexChanged
        If FrmMappeN.CheckForInternetConnection() = False Then
            MessageBox.Show(TradGlob.Traduci("Connessione Internet assente. Mappa non caricata.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' No provider or overlay is set, so clicks stay ignored until a later selection
            ' succeeds.
            Return
        End If
        Dim provider = Mappe(ListMappe.SelectedIndex).Provider
        If TypeOf provider Is GoogleMapProvider Then GoogleMapProvider.Instance.ApiKey = KGoog
        If TypeOf provider Is BingMapProvider Then BingMapProvider.Instance.ClientKey = KBing
        GMaps.Instance.Mode = AccessMode.ServerAndCache
        ' Reselecting the map already shown does nothing once a map is loaded.
        If GMapControl.MapProvider Is provider AndAlso GMapControl.Overlays.Count > 0 Then Return
        GMapControl.MinZoom = 1
        GMapControl.MaxZoom = 21
        GMapControl.MapProvider = provider
        ' The start view (lat 42.0, lon 12.5, zoom 6) and the overlay are set only for the first
        ' map loaded. Later switches keep the current position and zoom.
        If GMapControl.Overlays.Count = 0 Then
            GMapControl.Position = New PointLatLng(42.0, 12.5)
            GMapControl.Zoom = 6
            GMapControl.Overlays.Add(PrimoPiano)
        End If
    End Sub

    ''' <summary>A left click (without ALT) on a loaded map sets the point.</summary>
    Private Sub GMapControl_MouseClick(sender As Object, e As MouseEventArgs) Handles GMapControl.MouseClick
        If e.Button <> MouseButtons.Left OrElse GMapControl.Overlays.Count = 0 OrElse (ModifierKeys And Keys.Alt) = Keys.Alt Then Return
        ImpostaPunto(GMapControl.FromLocalToLatLng(e.X, e.Y))
    End Sub

    ''' <summary>Marks the point and looks up the EGM2008 undulation there.</summary>
    Friend Sub ImpostaPunto(p As PointLatLng)
        LatPtoEsp = p.Lat
        LonPtoEsp = p.Lng
        ' Clearing first keeps a single marker, the last point clicked.
        PrimoPiano.Markers.Clear()
        PrimoPiano.Markers.Add(New GMarkerCross(p))
        If Calc Is Nothing Then
            Calc = New CalcGPS(ThpResDir)
            If Not Calc.CaricaGrigliaEGM2008(False) Then Calc = Nothing
        End If
        ' Starting True with Ondulazione 0 means that, without a loaded grid, the label shows
        ' "fuori griglia" and nothing is added to the height.
        Dim fuori As Boolean = True
        Ondulazione = 0
        If Calc IsNot Nothing Then Ondulazione = Calc.OndulazioneEGM2008(p.Lat * Math.PI / 180, p.Lng * Math.PI / 180, fuori)
        LblPunto.Text = "Lat = " & Format(p.Lat, "0.00000000") & " ; Lon = " & Format(p.Lng, "0.00000000") & " ; N = " &
            If(fuori, TradGlob.Traduci("fuori griglia", striLingua, "TabMsg"), Format(Ondulazione, "0.000"))
        ' Conferma becomes usable here, after a point exists.
        BtnConferma.Enabled = True
    End Sub

    Private Sub BtnConferma_Click(sender As Object, e As EventArgs) Handles BtnConferma.Click
        ' Val reads only a dot as the decimal separator. "12,5" becomes 12.5, and with N = 47.3
        ' the result is 59.8. A blank box gives just N.
        QtPtoEsp = CSng(Val(TxtQuota.Text.Replace(",", "."))) + Ondulazione
        Annulla = False
        Close()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        Annulla = True
        Close()
    End Sub

    Private Sub GMapControl_MouseMove(sender As Object, e As MouseEventArgs) Handles GMapControl.MouseMove
        If GMapControl.Overlays.Count = 0 Then Return
        Dim GPL = GMapControl.FromLocalToLatLng(e.X, e.Y)
        ' Shows the coordinates under the cursor while moving, separately from the chosen point in
        ' LblPunto.
        LblLL.Text = "( Lat = " & Format(GPL.Lat, "0.00000000") & " ; Lon = " & Format(GPL.Lng, "0.00000000") & " )"
    End Sub

End Class
