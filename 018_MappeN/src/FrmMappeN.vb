' Shows a web map in a GMap.NET control, lets the user choose the tile source from a list, and
' hands a saved map image with its georeference back to the caller. The constructor only stores
' the centre, the optional bounds rectangle and the provider keys. Showing the form selects the
' first list entry, which makes CaricaMappa rebuild the overlays and centre the view. A rectangle
' selected on the map can be measured in metres through InfoArea, or passed to MappaStatic, whose
' results are copied into the public fields before the form hides itself.
Imports System.Net
Imports GMap.NET.MapProviders
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports Language.Lingue.ModGlobalTranslate

Public Class FrmMappeN

    ''' <summary>
    ''' Recreated at the map centre on every CaricaMappa call and added to PrimoPiano.
    ''' </summary>
    Private CrossMarker As GMarkerCross
    ''' <summary>
    ''' Overlay holding the centre cross; it is added after Limiti, so it is drawn above the bounds
    ''' rectangle.
    ''' </summary>
    Private ReadOnly PrimoPiano As New GMapOverlay()
    ''' <summary>
    ''' Overlay for the bounds rectangle; it is emptied and refilled on every map load.
    ''' </summary>
    Friend ReadOnly Limiti As New GMapOverlay("Limiti")

    ''' <summary>
    ''' Results read by the caller once the form hides: an empty FileRas means no image was saved,
    ''' otherwise the four values below come from MappaStatic.
    ''' </summary>
    Public FileRas As String = ""
    Public OrigLat As Double
    Public OrigLng As Double
    Public ScaleX As Double
    Public ScaleY As Double

    '**** Parametri per ellittide WGS84
    Private Const SaWgs84 As Double = 6378137.0   'semiasse 6378137   (semiasse maggiore)
    Private Const E2Wgs84 As Double = 0.00669437999015  'eccentricità al quadrato (e2= 1- b^2/a^2)
    '****
    Private CenterLat As Double
    Private CenterLong As Double
    Dim KGoog As String
    Dim KBing As String
    ''' <summary>
    ''' Bounds corners in degrees; the rectangle is drawn only when OkLimiti is true.
    ''' </summary>
    Dim LatMin As Double
    Dim LatMax As Double
    Dim LonMin As Double
    Dim LonMax As Double
    Dim OkLimiti As Boolean
    ''' <summary>
    ''' Captured in Load and used by Resize as the minimum window size.
    ''' </summary>
    Private FormSize As Size
    ''' <summary>
    ''' Read once when the form is created, default "ITA", and passed to every translated message
    ''' box.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' Stores the arguments only; no map is loaded here, because loading is driven by the list
    ''' selection made in Shown.
    ''' </summary>
    Public Sub New(ByVal _CenterLat As Double, ByVal _CenterLong As Double, ByVal _KGoog As String, ByVal _KBing As String, ByVal _LatMin As Double, ByVal _LatMax As Double, ByVal _LonMin As Double, ByVal _LonMax As Double, ByVal _OkLimiti As Boolean)

        ' Chiamata necessaria per la finestra di progettazione.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione sotto questa riga.
        TraduciInterfaccia()

        CenterLat = _CenterLat
        CenterLong = _CenterLong
        LatMin = _LatMin
        LatMax = _LatMax
        LonMin = _LonMin
        LonMax = _LonMax
        OkLimiti = _OkLimiti
        KGoog = _KGoog
        KBing = _KBing

    End Sub

    '****************************************************************************************
    '****************************************************************************************
    Private Sub FrmMappeN_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Window background from the configured "R,G,B" string, or gray if that string cannot be
        ' parsed.
        BackColor = GetColorTheme(1)
        LblLL.BackColor = Color.FromArgb(255, 240, 240, 240)

        '************ lista delle mappe(BING richiede mappa iniziale scuro)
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
        '************

        FormSize = Size

    End Sub

    '*****************************************************************************
    Private Sub CaricaMappa()

        ' Without connectivity only a warning is shown and the control keeps whatever overlays it
        ' already had.
        If CheckForInternetConnection() = False Then  ' check for internet connection
            MessageBox.Show(TradGlob.Traduci("Connessione Internet assente. Mappa non caricata.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            '******* Cerca una mappa su web per visualizzarla
            Try
                ' Overlays are emptied and detached before reloading so that the cross and the
                ' bounds are not duplicated on each provider switch; exceptions here are ignored.
                PrimoPiano.Clear()
                Limiti.Clear()
                GMapControl.Overlays.Clear()
            Catch ex As Exception
            End Try

            GMapControl.MinZoom = 1
            GMapControl.MaxZoom = 21 'Le mappe Google vanno da 0 a 21+
            ' Tiles are requested from the server and also stored in the local cache.
            GMaps.Instance.Mode = AccessMode.ServerAndCache

            '*** mappa di default selezionata
            Select Case ListMappe.SelectedIndex

                ' The key is written to the shared base provider instance, not to the variant
                ' instance that was just selected.
                Case 0
                    GMapControl.MapProvider = GoogleSatelliteMapProvider.Instance
                    GoogleMapProvider.Instance.ApiKey = KGoog

                Case 1
                    GMapControl.MapProvider = GoogleHybridMapProvider.Instance
                    GoogleMapProvider.Instance.ApiKey = KGoog

                Case 2
                    GMapControl.MapProvider = GoogleMapProvider.Instance
                    GoogleMapProvider.Instance.ApiKey = KGoog

                Case 3
                    GMapControl.MapProvider = GoogleTerrainMapProvider.Instance
                    GoogleMapProvider.Instance.ApiKey = KGoog

                Case 4
                    GMapControl.MapProvider = BingSatelliteMapProvider.Instance
                    BingMapProvider.Instance.ClientKey = KBing
                Case 5
                    GMapControl.MapProvider = BingHybridMapProvider.Instance
                    BingMapProvider.Instance.ClientKey = KBing
                Case 6
                    GMapControl.MapProvider = BingMapProvider.Instance
                    BingMapProvider.Instance.ClientKey = KBing

                ' The providers from here on get no key.
                Case 7
                    GMapControl.MapProvider = OpenStreetMapProvider.Instance

                Case 8
                    GMapControl.MapProvider = OpenCycleMapProvider.Instance

                Case 9
                    GMapControl.MapProvider = OpenCycleLandscapeMapProvider.Instance

                Case 10
                    GMapControl.MapProvider = YandexMapProvider.Instance

                Case 11
                    GMapControl.MapProvider = YandexSatelliteMapProvider.Instance

                Case 12
                    GMapControl.MapProvider = YandexHybridMapProvider.Instance

            End Select


            ' Every load resets the view to zoom 15, which lies inside the 1 to 21 range set
            ' above.
            GMapControl.Zoom = 15
            ' Fractional mode lets the zoom take non-integer values.
            GMapControl.ScaleMode = ScaleModes.Fractional
            GMapControl.Position = New PointLatLng(CenterLat, CenterLong)


            '*** disegna i limiti inizio
            GMapControl.Overlays.Add(Limiti)
            ' Added after Limiti so the cross marker renders over the bounds outline.
            GMapControl.Overlays.Add(PrimoPiano)

            CrossMarker = New GMarkerCross(GMapControl.Position)
            PrimoPiano.Markers.Add(CrossMarker)

            '**** Disegna limiti se ileggibili graficamente
            If OkLimiti = True Then DisegnaLimitiGrafica()

        End If

    End Sub
    '***************************************************************************** 
    Private Sub ImmagineStatica()

        If GMapControl.SelectedArea.IsEmpty Then 'attenzione GMapControll.SelectedArea è anche un VARIANT standard in VB superato!!!!

            MessageBox.Show(TradGlob.Traduci("Selezionare l'area da salvare (ALT + tasto sx mouse)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Else
            '*** Selezione area mappa con ALT+left mouse
            Dim ImgStat As New MappaStatic(GMapControl)
            ' Modal, so the lines below run only after MappaStatic closes.
            ImgStat.ShowDialog()

            '**** Se chiude senza annullare salva i risultati
            If ImgStat.AnnullaMappa = False Then
                FileRas = ImgStat.FileRas
                ScaleX = ImgStat.ScaleX
                ScaleY = ImgStat.ScaleY
                OrigLat = ImgStat.OrigLat
                OrigLng = ImgStat.OrigLng
                ' Hide rather than Close, so the caller can still read the public fields after its
                ' own ShowDialog returns.
                Me.Hide()
            Else
                ' Cleared so that a cancel is visible to the caller even if an earlier save had
                ' set it.
                FileRas = ""
            End If

            ' A form opened with ShowDialog is not disposed when it closes, so it is released
            ' explicitly here.
            ImgStat.Close()
            ImgStat.Dispose()

        End If

    End Sub
    ''' <summary>
    ''' Adds the bounds as a closed red outline with a transparent fill to Limiti; nothing is drawn
    ''' while the map control is disabled.
    ''' </summary>
    Private Sub DisegnaLimitiGrafica()

        '***
        If GMapControl.Enabled = True Then

            ' The four corners go around the rectangle starting from (LatMin, LonMin); the polygon
            ' closes from the fourth corner back to the first.
            Dim lla As New List(Of PointLatLng)

            '**** impedendo lo scorrimento mappa i limiti possono essere disegnati
            'una volta sola  1-sopra_sx(NO) 2-sopra_dx(NO) 3-sotto_dx(NO) 4-sotto_sx(NO)

            lla.Add(New PointLatLng(LatMin, LonMin)) 'primo vertice 
            lla.Add(New PointLatLng(LatMin, LonMax)) 'secondo vertice 
            lla.Add(New PointLatLng(LatMax, LonMax)) 'terzo vertice 
            lla.Add(New PointLatLng(LatMax, LonMin)) 'quarto vertice
            Dim Quad As New GMapPolygon(lla, "limiti_grafica")
            Quad.Stroke.Color = Color.Red
            Quad.Stroke.Width = 2
            Quad.Fill = New SolidBrush(Color.Transparent)

            '**** disegna limiti modello per punti in rosso
            Limiti.Polygons.Add(Quad)
            lla.Clear()

            '**** end limiti modello
        End If

    End Sub
    ''' <summary>
    ''' Every selection change rebuilds the map completely, including the overlays and the centre
    ''' position.
    ''' </summary>
    Private Sub ListMappe_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListMappe.SelectedIndexChanged

        '*** carica la mappa selezionata
        CaricaMappa()

    End Sub
    Private Sub BtnCreaMappa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCreaMappa.Click

        ImmagineStatica()

    End Sub
    Private Sub FrmMappeN_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ' The list starts with no selection, so this assignment raises SelectedIndexChanged and
        ' performs the first load after the form is visible.
        ListMappe.SelectedIndex = 0

    End Sub

    Private Sub FrmMappeN_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

        ' Paints a light header band 60 px high; the two labels are given the same color so they
        ' blend into it.
        Using rb As New SolidBrush(Color.FromArgb(255, 240, 240, 240))
            e.Graphics.FillRectangle(rb, 0, 0, ClientRectangle.Width, 60)
            lbl_istruz.BackColor = rb.Color
            LblTit1.BackColor = rb.Color
        End Using

        ' Header icon drawn at 48x48 pixels, 10 px from the left and 4 px from the top.
        e.Graphics.DrawImage(My.Resources.drasanex_mappe, 10, 4, 48, 48)
        Using gp As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(gp, 0, 0, ClientRectangle.Width, 0)
        End Using

    End Sub

    Private Sub FrmMappeN_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize

        ' Blocca il ridimensionamento del form a quello iniziale
        If Size.Width <= FormSize.Width Then
            ' A smaller size snaps back to the initial one, for example an initial width of 800
            ' dragged to 700 is reset to 800; width and height are checked independently.
            Width = FormSize.Width
        End If
        If Size.Height <= FormSize.Height Then
            Height = FormSize.Height
        End If

        '*** ridimensiona GmapControl al resize del form
        GMapControl.Width = DisplayRectangle.Width - (12)
        ' The map fills the client area below its own top, leaving 12 px of total horizontal
        ' margin and 6 px at the bottom; the cancel button is right-aligned with the map's right
        ' edge.
        GMapControl.Height = DisplayRectangle.Height - (GMapControl.Top) - (6)
        BtnAnnulla.Left = GMapControl.Left + GMapControl.Width - BtnAnnulla.Width

    End Sub
    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' The probe address is read from the application settings, with a default. Success needs only
    ''' that the stream opens, since its content is never read. Any exception returns False.
    ''' </summary>
    Friend Shared Function CheckForInternetConnection() As Boolean
        Try
            Using client = New WebClient()
                Dim html As String = GetSetting("DrasanexN", "generale", "verifinternet", "http://www.google.com")
                Using stream = client.OpenRead(html)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    '''<summary> Import colori generali funzionamento </summary>
    Friend Shared Function GetColorTheme(TypeC As Short) As Color
        '1=colore sfondo finestra;2=colore sfondo toolbar;3=colore sfondo Ly,3=lbl inverse mode
        Dim clrStr As String
        Try
            ' Each setting is an "R,G,B" string; unknown TypeC values give black.
            Select Case TypeC
                Case 1
                    clrStr = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    clrStr = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    clrStr = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    clrStr = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    clrStr = "0,0,0"
            End Select

            clrStr = clrStr.Trim

            ' Example with "218,222,230": the first comma is at 3, so red is "218"; the last comma
            ' is at 7, so green is Substring(4, 3) = "222" and blue is Substring(8) = "230".
            Dim br As Int16 = CInt(clrStr.Substring(0, clrStr.IndexOf(",")))
            Dim bg As Int16 = CInt(clrStr.Substring(clrStr.IndexOf(",") + 1, clrStr.LastIndexOf(",") - clrStr.IndexOf(",") - 1))
            Dim bb As Int16 = CInt(clrStr.Substring(clrStr.LastIndexOf(",") + 1))

            Return Color.FromArgb(br, bg, bb)

        Catch ex As Exception
            ' Any malformed string, such as one with a missing comma, a non-numeric part or a
            ' component outside 0 to 255, ends here and gives gray.
            Return Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Reports the selected rectangle's width and height in metres, measured on a local sphere
    ''' whose radius is taken at the rectangle's middle latitude.
    ''' </summary>
    Private Sub InfoArea()

        Dim AreaImg As RectLatLng? = Nothing
        AreaImg = GMapControl.SelectedArea
        If AreaImg.Value.IsEmpty Then

            MessageBox.Show(TradGlob.Traduci("Selezionare l'area da salvare (ALT + tasto sx mouse)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Else

            ' The angular height and width of the area are converted from degrees to radians.
            Dim GHt As Double = AreaImg.Value.HeightLat * Math.PI / 180.0 'passaggio in Rad
            Dim GWd As Double = AreaImg.Value.WidthLng * Math.PI / 180.0  'passaggio in Rad

            'prende la latitudine media dell'area come centro dell'immagine 
            'e ne calcola le dimensioni reali in m
            Dim CentIma As Double = AreaImg.Value.Bottom * Math.PI / 180.0 + GHt / 2
            ' The width is shrunk by the cosine of the middle latitude. For example, 0.01° of
            ' latitude near the equator is 0.000174533 rad × about 6356752 m, which gives about
            ' 1109.5 m of height.
            Dim lm As Double = Math.Cos(CentIma) * GWd * RaggioSferaLoc(CentIma)
            Dim hm As Double = GHt * RaggioSferaLoc(CentIma)
            ' Both sizes are shown in metres with three decimals.
            MessageBox.Show(TradGlob.Traduci("Dimensione area selezionata :", striLingua, "TabMsg") & vbNewLine & TradGlob.Traduci("Base = ", striLingua, "TabMsg") & Format(lm, TradGlob.Traduci("0.000", striLingua, "TabMsg")) & vbNewLine & "Altezza = " & Format(hm, "0.000"), "Info dimensioni", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

    'funzioni per raggio della sfera media
    Private Function RaggioSferaLoc(Lat As Double) As Double
        'prende la latitudine media dell'area come centro dell'immagine 
        'e ne calcola le dimensioni reali in m
        Dim Rm As Double
        ' The radius returned is the geometric mean sqrt(N·ρ) of the two principal curvature
        ' radii. At latitude 0 it equals a·sqrt(1−e²), about 6356752 m for the WGS84 constants.
        Dim NGa As Double
        Dim RoG As Double
        Dim sn As Double = Math.Sin(Lat)
        AssiCurvatura(sn, SaWgs84, E2Wgs84, NGa, RoG, 1)
        Rm = Math.Sqrt(NGa * RoG) 'Raggio della sfera media ,locale
        Return Rm

    End Function
    ''' <summary>
    ''' Computes the prime vertical radius N = a·cm/G and the meridian radius ρ = a·cm·(1−e²)/G³,
    ''' both returned ByRef. Here cm is a scale multiplier, passed as 1 by RaggioSferaLoc.
    ''' </summary>
    Private Sub AssiCurvatura(sn As Double, semi_asse As Double, param As Double, ByRef nf As Double, ByRef ro As Double, cm As Single)

        ' G = sqrt(1 − e²·sin²φ), which is 1 at the equator and decreases toward the poles.
        Dim G As Double = Math.Sqrt(1.0 - param * Math.Pow(sn, 2))
        nf = semi_asse * cm / G                         'Raggio di curvatura nel primo verticale (Gauss)
        ro = semi_asse * cm * (1.0 - param) / Math.Pow(G, 3) 'Raggio di curvatura in meridiano (Gauss)

    End Sub


    Private Sub BtnInfo_Click(sender As Object, e As EventArgs) Handles BtnInfo.Click

        InfoArea()

    End Sub

    Private Sub GMapControl_MouseMove(sender As Object, e As MouseEventArgs) Handles GMapControl.MouseMove

        ' Converts the cursor pixel to latitude and longitude using the control's current zoom and
        ' position, then shows them with ten decimals.
        Dim GPL = GMapControl.FromLocalToLatLng(e.X, e.Y)
        LblLL.Text = "( Lat = " & Format(GPL.Lat, "0.0000000000") & " ; Lon = " & Format(GPL.Lng, "0.0000000000") & " )"

    End Sub

#Region "Traduzione automatica interfaccia"


    ''' <summary>
    ''' Replaces the displayed texts with translations, using TradGlob.TraduciDaMemoria for each
    ''' string; it runs once from the constructor, before any list items exist.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduce il titolo del Form
        Text = TradGlob.TraduciDaMemoria(Text)

        ' Traduce tutti i controlli sul Form
        TraduciControlli(Controls)

        ' Traduce i Menu (MenuStrip o ContextMenuStrip)
        If TypeOf Me Is Form Then
            For Each ctrl As Object In Me.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Select Case True runs only the first branch whose type test matches.
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else
            End Select

            ' Ricorsivamente traduce i controlli figli
            If ctrl.HasChildren Then
                ' Recursion reaches controls nested inside panels, group boxes and tab pages,
                ' whatever the parent's own type.
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ' Traduzione per i controlli nei ToolStrip
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        ' Button and label items get their text and tooltip translated; menu items and drop-down
        ' buttons also have their sub-items walked.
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

    ' Traduzione per i ToolStripMenuItem
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        ' Each sub-item's text and tooltip are translated, descending through nested submenus to
        ' any depth.
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            ' Ricorsivamente traduce gli elementi figli
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ' Traduzione per i ToolStripDropDownButton
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        ' Each item's text and tooltip are translated, and menu items among them are passed on to
        ' TraduciToolStripMenuItems for their own submenus.
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

#End Region 'Traduzione automatica interfaccia

End Class
