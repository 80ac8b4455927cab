Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net

Imports Language.Lingue


Partial Public Class FrmTheIA
    Inherits System.Windows.Forms.Form

    'Traduzioni

    'Chiavi per Google & Bing

    'Overlay unico per tutti i punti

    'Per escludere evento combobox quando carico il form

    'Riferimento alla lista originale per accesso diretto ai dati

    'Passaggio Formato Coordinate

    ' Form per visualizzare snapshot

    ''' <summary>
    ''' Salva le immagini snapshot dei punti raggruppati su disco
    ''' </summary>
    ''' <param name="puntiRaggruppati">Lista di punti raggruppati</param>
    ''' <param name="imagesDir">Directory dove salvare le immagini</param>
    Private Sub SalvaImmagini(puntiRaggruppati As List(Of PuntoRaggruppato), imagesDir As String)
        ' Walks every image of every grouped point by position, because the position i is part of
        ' the file name and must match the i that CreaFileHTML uses when it rebuilds the same
        ' name.
        For Each punto In puntiRaggruppati
            For i As Integer = 0 To punto.Immagini.Count - 1
                Dim immagine = punto.Immagini(i)
                If immagine.SnapShot IsNot Nothing Then
                    ' Images with no snapshot, or whose save fails, get no file and the loop goes
                    ' on. CreaFileHTML writes an img only for files that exist.
                    Try
                        ' Nome file sicuro con estensione corretta
                        Dim nomePulito As String = String.Format("{0}_{1}_{2}.png", punto.Nome, i, immagine.IndiceOriginale)
                        ' Splitting on every invalid file-name character and joining with "_"
                        ' swaps each such character for one underscore, e.g. Nome "P1/A", i 0,
                        ' IndiceOriginale 7 gives "P1/A_0_7.png", which becomes "P1_A_0_7.png".
                        ' Two entries that end up with the same name write to the same path, so
                        ' the later save replaces the earlier file.
                        nomePulito = String.Join("_", nomePulito.Split(Path.GetInvalidFileNameChars()))
                        ' For the page to show this file, imagesDir must be the "PointImages"
                        ' folder in the directory of the HTML path passed to CreaFileHTML, and
                        ' this method must run first.
                        Dim percorsoImmagine As String = Path.Combine(imagesDir, nomePulito)

                        ' Salva l'immagine come PNG
                        immagine.SnapShot.Save(percorsoImmagine, ImageFormat.Png)

                        ' NO MODIFICA DEI DATI - Immagine già salvata correttamente
                        Dim infoAggiornata As New InfoImmagine(immagine.SnapShot, immagine.NomeFile, immagine.IndiceOriginale)
                        ' The list entry is set by index to a new InfoImmagine built from the same
                        ' snapshot, file name and original index.
                        punto.Immagini(i) = infoAggiornata

                    Catch ex As Exception
                        ' Segnala errori nel salvataggio delle singole immagini
                        MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message,
                                        TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Crea file HTML con descrizioni formattate elegantemente e immagini con nomi file
    ''' </summary>
    Private Sub CreaFileHTML(puntiRaggruppati As List(Of PuntoRaggruppato), htmlPath As String)
        ' Builds the whole page in memory and writes it in one call at the end, so nothing is
        ' written to disk if an exception is thrown while building it.
        Dim htmlBuilder As New System.Text.StringBuilder()

        'Html Init
        htmlBuilder.AppendLine("<!DOCTYPE html>")
        ' The meta charset below declares UTF-8, which matches the encoding used by
        ' File.WriteAllText at the end of the method.
        htmlBuilder.AppendLine("<html lang=""it"">")
        htmlBuilder.AppendLine("<head>")
        htmlBuilder.AppendLine("    <meta charset=""UTF-8"">")
        htmlBuilder.AppendLine("    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">")

        ' StriLingua picks the page title. Any code other than the four listed falls back to the
        ' English title.
        Select Case StriLingua
            Case "ITA"
                htmlBuilder.AppendLine("    <title>Visualizzatore Punti Topografici</title>")
            Case "ENG"
                htmlBuilder.AppendLine("    <title>Topographic Points Viewer</title>")
            Case "SPA"
                htmlBuilder.AppendLine("    <title>Visualizador de Puntos Topográficos</title>")
            Case "FRA"
                htmlBuilder.AppendLine("    <title>Visualisateur de Points Topographiques</title>")
            Case Else
                htmlBuilder.AppendLine("    <title>Topographic Points Viewer</title>")
        End Select


        ' The embedded stylesheet keeps the page self-contained. Its class names must match the
        ' ones written in the body loop below.
        htmlBuilder.AppendLine("    <style>")
        htmlBuilder.AppendLine("        body {")
        htmlBuilder.AppendLine("            font-family: Arial, sans-serif;")
        htmlBuilder.AppendLine("            margin: 20px;")
        htmlBuilder.AppendLine("            background-color: #f5f5f5;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .container {")
        htmlBuilder.AppendLine("            max-width: 1400px;")
        htmlBuilder.AppendLine("            margin: 0 auto;")
        htmlBuilder.AppendLine("            background-color: white;")
        htmlBuilder.AppendLine("            padding: 20px;")
        htmlBuilder.AppendLine("            border-radius: 8px;")
        htmlBuilder.AppendLine("            box-shadow: 0 2px 10px rgba(0,0,0,0.1);")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        h1 {")
        htmlBuilder.AppendLine("            color: #333;")
        htmlBuilder.AppendLine("            text-align: center;")
        htmlBuilder.AppendLine("            border-bottom: 2px solid #4CAF50;")
        htmlBuilder.AppendLine("            padding-bottom: 10px;")
        htmlBuilder.AppendLine("            margin-bottom: 30px;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .punto {")
        htmlBuilder.AppendLine("            margin: 30px 0;")
        htmlBuilder.AppendLine("            padding: 20px;")
        htmlBuilder.AppendLine("            border: 2px solid #ddd;")
        htmlBuilder.AppendLine("            border-radius: 8px;")
        htmlBuilder.AppendLine("            background-color: #fafafa;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .punto-header {")
        htmlBuilder.AppendLine("            margin-bottom: 20px;")
        htmlBuilder.AppendLine("            padding-bottom: 15px;")
        htmlBuilder.AppendLine("            border-bottom: 1px solid #ccc;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .punto-nome {")
        htmlBuilder.AppendLine("            font-size: 24px;")
        htmlBuilder.AppendLine("            font-weight: bold;")
        htmlBuilder.AppendLine("            color: #2E7D32;")
        htmlBuilder.AppendLine("            margin-bottom: 8px;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .punto-descrizione {")
        htmlBuilder.AppendLine("            font-size: 16px;")
        htmlBuilder.AppendLine("            color: #555;")
        htmlBuilder.AppendLine("            font-style: italic;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .immagini-container {")
        htmlBuilder.AppendLine("            display: flex;")
        htmlBuilder.AppendLine("            flex-direction: column;")
        htmlBuilder.AppendLine("            gap: 15px;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .immagine-item {")
        htmlBuilder.AppendLine("            display: flex;")
        htmlBuilder.AppendLine("            align-items: flex-start;")
        htmlBuilder.AppendLine("            gap: 15px;")
        htmlBuilder.AppendLine("            padding: 10px;")
        htmlBuilder.AppendLine("            background-color: white;")
        htmlBuilder.AppendLine("            border-radius: 5px;")
        htmlBuilder.AppendLine("            border: 1px solid #e0e0e0;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .immagine-item img {")
        ' Images are boxed at 400×400 px with object-fit: contain, so any aspect ratio fits
        ' without cropping. The media query below shrinks the box to 300 px on screens up to 768
        ' px wide.
        htmlBuilder.AppendLine("            width: 400px;")
        htmlBuilder.AppendLine("            height: 400px;")
        htmlBuilder.AppendLine("            object-fit: contain;")
        htmlBuilder.AppendLine("            border: 1px solid #ccc;")
        htmlBuilder.AppendLine("            border-radius: 4px;")
        htmlBuilder.AppendLine("            background-color: #f9f9f9;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .immagine-info {")
        htmlBuilder.AppendLine("            display: flex;")
        htmlBuilder.AppendLine("            flex-direction: column;")
        htmlBuilder.AppendLine("            justify-content: center;")
        htmlBuilder.AppendLine("            gap: 8px;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .nome-file {")
        htmlBuilder.AppendLine("            font-family: monospace;")
        htmlBuilder.AppendLine("            font-size: 14px;")
        htmlBuilder.AppendLine("            font-weight: bold;")
        htmlBuilder.AppendLine("            color: #333;")
        htmlBuilder.AppendLine("            background-color: #e8f5e8;")
        htmlBuilder.AppendLine("            padding: 8px 12px;")
        htmlBuilder.AppendLine("            border-radius: 4px;")
        htmlBuilder.AppendLine("            border: 1px solid #c8e6c9;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .indice-originale {")
        htmlBuilder.AppendLine("            font-size: 12px;")
        htmlBuilder.AppendLine("            color: #666;")
        htmlBuilder.AppendLine("            background-color: #f0f0f0;")
        htmlBuilder.AppendLine("            padding: 4px 8px;")
        htmlBuilder.AppendLine("            border-radius: 3px;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .count-badge {")
        htmlBuilder.AppendLine("            display: inline-block;")
        htmlBuilder.AppendLine("            background-color: #4CAF50;")
        htmlBuilder.AppendLine("            color: white;")
        htmlBuilder.AppendLine("            padding: 4px 8px;")
        htmlBuilder.AppendLine("            border-radius: 12px;")
        htmlBuilder.AppendLine("            font-size: 12px;")
        htmlBuilder.AppendLine("            margin-left: 10px;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        .timestamp {")
        htmlBuilder.AppendLine("            text-align: center;")
        htmlBuilder.AppendLine("            color: #666;")
        htmlBuilder.AppendLine("            margin-top: 30px;")
        htmlBuilder.AppendLine("            font-style: italic;")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("        @media (max-width: 768px) {")
        htmlBuilder.AppendLine("            .immagine-item {")
        htmlBuilder.AppendLine("                flex-direction: column;")
        htmlBuilder.AppendLine("                align-items: center;")
        htmlBuilder.AppendLine("            }")
        htmlBuilder.AppendLine("            .immagine-item img {")
        htmlBuilder.AppendLine("                width: 300px;")
        htmlBuilder.AppendLine("                height: 300px;")
        htmlBuilder.AppendLine("            }")
        htmlBuilder.AppendLine("        }")
        htmlBuilder.AppendLine("    </style>")
        htmlBuilder.AppendLine("</head>")


        htmlBuilder.AppendLine("<body>")
        htmlBuilder.AppendLine("    <div class=""container"">")

        ' Uses the same language switch as the title, so the heading and the browser tab always
        ' agree.
        Select Case StriLingua
            Case "ITA"
                htmlBuilder.AppendLine("        <h1>Visualizzatore Punti Topografici</h1>")
            Case "ENG"
                htmlBuilder.AppendLine("        <h1>Topographic Points Viewer</h1>")
            Case "SPA"
                htmlBuilder.AppendLine("        <h1>Visualizador de Puntos Topográficos</h1>")
            Case "FRA"
                htmlBuilder.AppendLine("        <h1>Visualisateur de Points Topographiques</h1>")
            Case Else
                htmlBuilder.AppendLine("        <h1>Topographic Points Viewer</h1>")
        End Select

        'Html Core
        For Each punto In puntiRaggruppati
            ' Each grouped point becomes one card: a header with the encoded name and optional
            ' description, then one row per image.
            htmlBuilder.AppendLine("        <div class=""punto"">")
            htmlBuilder.AppendLine("            <div class=""punto-header"">")
            ' Name and description go through HtmlEncode, so characters such as < or & in survey
            ' data show as text instead of being read as markup.
            htmlBuilder.AppendLine($"                <div class=""punto-nome"">{System.Web.HttpUtility.HtmlEncode(punto.Nome)}")
            ' Only points with two or more images get a count badge.
            If punto.Immagini.Count > 1 Then
                htmlBuilder.AppendLine($"                    <span class=""count-badge"">{punto.Immagini.Count} immagini</span>")
            End If
            htmlBuilder.AppendLine("                </div>")
            If Not String.IsNullOrEmpty(punto.Descrizione) Then
                htmlBuilder.AppendLine($"                <div class=""punto-descrizione"">{System.Web.HttpUtility.HtmlEncode(punto.Descrizione)}</div>")
            End If
            htmlBuilder.AppendLine("            </div>")

            'Immagine
            If punto.Immagini.Count > 0 Then
                htmlBuilder.AppendLine("            <div class=""immagini-container"">")

                ' Aggiungi tutte le immagini con nomi file
                For i As Integer = 0 To punto.Immagini.Count - 1
                    Dim immagine = punto.Immagini(i)

                    ' Must build exactly the same name as SalvaImmagini, e.g. "P1_A_0_7.png". If
                    ' either method changes its pattern, the File.Exists check fails and the img
                    ' tag is dropped.
                    Dim nomePulito As String = String.Format("{0}_{1}_{2}.png", punto.Nome, i, immagine.IndiceOriginale)
                    nomePulito = String.Join("_", nomePulito.Split(Path.GetInvalidFileNameChars()))

                    htmlBuilder.AppendLine("                <div class=""immagine-item"">")
                    ' An img tag is written only when the image has a snapshot and the PNG exists
                    ' on disk. The file name and index text are still written, so every image
                    ' keeps a row either way.
                    If immagine.SnapShot IsNot Nothing AndAlso File.Exists(Path.Combine(Path.GetDirectoryName(htmlPath), "PointImages", nomePulito)) Then
                        ' EscapeDataString percent-encodes the file name for use in a URL, so
                        ' spaces or characters such as # in a point name do not break the relative
                        ' link.
                        htmlBuilder.AppendLine($"                    <img src=""PointImages/{Uri.EscapeDataString(nomePulito)}"" alt=""Snapshot {immagine.NomeFile}"">")
                    End If
                    htmlBuilder.AppendLine("                    <div class=""immagine-info"">")
                    htmlBuilder.AppendLine($"                        <div class=""nome-file"">{System.Web.HttpUtility.HtmlEncode(immagine.NomeFile)}</div>")
                    htmlBuilder.AppendLine($"                        <div class=""indice-originale"">Indice: {immagine.IndiceOriginale}</div>")
                    htmlBuilder.AppendLine("                    </div>")
                    htmlBuilder.AppendLine("                </div>")
                Next
                htmlBuilder.AppendLine("            </div>")
            Else
                ' Points with an empty image list get a placeholder paragraph instead of an empty
                ' container.
                htmlBuilder.AppendLine("            <p style=""color: #666; font-style: italic;"">Nessuna immagine disponibile per questo punto.</p>")
            End If
            htmlBuilder.AppendLine("        </div>")
        Next

        htmlBuilder.AppendLine("    </div>")
        htmlBuilder.AppendLine("</body>")
        htmlBuilder.AppendLine("</html>")

        ' Overwrites any existing file at htmlPath.
        File.WriteAllText(htmlPath, htmlBuilder.ToString(), System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Caricamento della mappa
    ''' </summary>
    Private Sub CaricaMappa()
        ' COntrolli iniziali
        'ottengo Accesso in internet
        If Not CheckForInternetConnection() Then
            ' Without a connection the map control is disabled and the method returns before it
            ' clears overlays or sets a provider, so existing markers and the current view stay as
            ' they are.
            MessageBox.Show(TradGlob.Traduci("Connessione Internet necessaria !", StriLingua, "TabMsg"),
                            TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            GMapControl.Enabled = False
            Exit Sub
        End If

        'Pulisco
        Try
            ' After this the map holds only the shared OverlayPunti, now with no markers.
            ' AggiornaPuntiSuMappa must be called again to show points. Any exception here is
            ' caught and ignored, and loading carries on.
            GMapControl.Overlays.Clear()
            OverlayPunti.Markers.Clear()
            GMapControl.Overlays.Add(OverlayPunti)
        Catch ex As Exception
            'Non ci sono punti da caricare
        End Try

        ' Imposta zoom range
        GMapControl.MinZoom = 1
        ' These bounds also limit the zoom buttons, which check MinZoom and MaxZoom before each
        ' step.
        GMapControl.MaxZoom = 23
        GMapControl.DragButton = Windows.Forms.MouseButtons.Left

        ' Abilita cache
        GMap.NET.GMaps.Instance.Mode = GMap.NET.AccessMode.ServerAndCache

        ' Imposta provider in base a ListMappe
        Select Case ListMappe.SelectedIndex
            ' Selected indexes 0–3 are Google, 4–6 Bing, 7–9 the OpenStreetMap family and 10–12
            ' Yandex. Any other index, including -1 when nothing is selected, falls back to Google
            ' satellite. The list items must stay in this order.
            Case 0
                GMapControl.MapProvider = GMap.NET.MapProviders.GoogleSatelliteMapProvider.Instance
                ' The key is set on the base Google provider instance, not on the variant that was
                ' selected. Bing cases set ClientKey on the base Bing instance in the same way.
                GMap.NET.MapProviders.GoogleMapProvider.Instance.ApiKey = KGoog
            Case 1
                GMapControl.MapProvider = GMap.NET.MapProviders.GoogleHybridMapProvider.Instance
                GMap.NET.MapProviders.GoogleMapProvider.Instance.ApiKey = KGoog
            Case 2
                GMapControl.MapProvider = GMap.NET.MapProviders.GoogleMapProvider.Instance
                GMap.NET.MapProviders.GoogleMapProvider.Instance.ApiKey = KGoog
            Case 3
                GMapControl.MapProvider = GMap.NET.MapProviders.GoogleTerrainMapProvider.Instance
                GMap.NET.MapProviders.GoogleMapProvider.Instance.ApiKey = KGoog
            Case 4
                GMapControl.MapProvider = GMap.NET.MapProviders.BingSatelliteMapProvider.Instance
                GMap.NET.MapProviders.BingMapProvider.Instance.ClientKey = KBing
            Case 5
                GMapControl.MapProvider = GMap.NET.MapProviders.BingHybridMapProvider.Instance
                GMap.NET.MapProviders.BingMapProvider.Instance.ClientKey = KBing
            Case 6
                GMapControl.MapProvider = GMap.NET.MapProviders.BingMapProvider.Instance
                GMap.NET.MapProviders.BingMapProvider.Instance.ClientKey = KBing
            Case 7
                ' The OpenStreetMap and Yandex cases set no key.
                GMapControl.MapProvider = GMap.NET.MapProviders.OpenStreetMapProvider.Instance
            Case 8
                GMapControl.MapProvider = GMap.NET.MapProviders.OpenCycleMapProvider.Instance
            Case 9
                GMapControl.MapProvider = GMap.NET.MapProviders.OpenCycleLandscapeMapProvider.Instance
            Case 10
                GMapControl.MapProvider = GMap.NET.MapProviders.YandexMapProvider.Instance
            Case 11
                GMapControl.MapProvider = GMap.NET.MapProviders.YandexSatelliteMapProvider.Instance
            Case 12
                GMapControl.MapProvider = GMap.NET.MapProviders.YandexHybridMapProvider.Instance
            Case Else
                GMapControl.MapProvider = GMap.NET.MapProviders.GoogleSatelliteMapProvider.Instance
                GMap.NET.MapProviders.GoogleMapProvider.Instance.ApiKey = KGoog
        End Select

        ' Zoom iniziale a 4 livelli
        GMapControl.Zoom = 4

        ' Every reload, including a change of provider, resets the view to zoom 4 at a fixed
        ' starting point and drops any earlier pan or zoom.
        GMapControl.ScaleMode = GMap.NET.WindowsForms.ScaleModes.Fractional

        GMapControl.Position = New GMap.NET.PointLatLng(54.9, 25.3167)

    End Sub

    ''' <summary>
    ''' Controllo Accesso Internet
    ''' </summary>
    Private Function CheckForInternetConnection() As Boolean
        Try
            ' Sends a plain HTTP request to a public site as the connectivity probe. It runs on
            ' the calling thread, so the caller can wait up to the 5-second timeout.
            Dim MyRequest As HttpWebRequest = CType(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            MyRequest.Timeout = 5000
            MyRequest.Credentials = CredentialCache.DefaultCredentials
            Using MyResponse As HttpWebResponse = CType(MyRequest.GetResponse(), HttpWebResponse)
                ' Only a 200 response counts as online. HttpWebRequest throws WebException for
                ' error statuses, timeouts and DNS failures, and the Catch turns each of them into
                ' False.
                Return MyResponse.StatusCode = HttpStatusCode.OK
            End Using
        Catch MyExcepion As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Al cambio di mappa aggiorna la mappa
    ''' </summary>
    Private Sub ListMappe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListMappe.SelectedIndexChanged
        ' OnLoading stops the form's initial setup of ListMappe from triggering a map load (and
        ' its internet probe) before loading is finished.
        If OnLoading Then Exit Sub
        CaricaMappa()
    End Sub

    ''' <summary>
    ''' Aggiorna i punti su mappa in base al raggruppamento configurato
    ''' </summary>
    Private Sub AggiornaPuntiSuMappa()
        ' With no points the method returns before clearing markers, so any markers already on the
        ' map stay.
        If PointListRil Is Nothing OrElse PointListRil.Count = 0 Then Exit Sub

        Try
            ' Pulisce solo i marker, mantiene l'overlay
            OverlayPunti.Markers.Clear()

            ' Aggiunge i punti originali alla mappa CON RIFERIMENTO AL INDICE
            For i = 0 To PointListRil.Count - 1
                Dim punto = PointListRil(i)

                ' Verifica che il punto abbia coordinate valide
                If punto.Posizione IsNot Nothing AndAlso punto.Posizione.IsValid Then
                    ' The marker's type is set by casting an integer to GMarkerGoogleType.
                    Dim latLng As New GMap.NET.PointLatLng(punto.Posizione.Latitude, punto.Posizione.Longitude)

                    ' Crea il marker
                    Dim marker As New GMap.NET.WindowsForms.Markers.GMarkerGoogle(latLng,
                                CType(33, GMap.NET.WindowsForms.Markers.GMarkerGoogleType))

                    ' Imposta tooltip
                    marker.ToolTipText = $"{String.Format("{0}", punto.Nome)}" & vbCrLf &
                            $"{String.Format("{0}", punto.Descrizione)}" & vbCrLf &
                            $"{String.Format("Cod: {0}", punto.Codice)}" & vbCrLf &
                            $"Lat: {String.Format("{0:F6}°", punto.Posizione.Latitude)}" & vbCrLf &
                            $"Lon: {String.Format("{0:F6}°", punto.Posizione.Longitude)}" & vbCrLf &
                            $"Alt: {String.Format("{0:F1}m", punto.Posizione.Height)}"

                    ' SALVA L'INDICE NEL TAG PER RIFERIMENTO DIRETTO
                    marker.Tag = i  ' Indice nella lista originale

                    ' Aggiunge all'overlay dedicato
                    OverlayPunti.Markers.Add(marker)
                End If
            Next

            ' Aggiorna visualizzazione
            GMapControl.Refresh()

        Catch ex As Exception
            ' A failure partway through leaves the markers added so far on the map.
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Centra la mappa su tutti i punti visibili
    ''' </summary>
    Public Sub CentraMappaSuTuttiIPunti()
        ' Does nothing when there are no markers. It fits the view to the bounding box of the
        ' markers in OverlayPunti, not to every entry in PointListRil.
        If OverlayPunti.Markers.Count > 0 Then
            Dim minLat As Double = Double.MaxValue
            Dim maxLat As Double = Double.MinValue
            Dim minLon As Double = Double.MaxValue
            Dim maxLon As Double = Double.MinValue

            For Each marker In OverlayPunti.Markers
                minLat = Math.Min(minLat, marker.Position.Lat)
                maxLat = Math.Max(maxLat, marker.Position.Lat)
                minLon = Math.Min(minLon, marker.Position.Lng)
                maxLon = Math.Max(maxLon, marker.Position.Lng)
            Next

            ' Calcola il centro
            Dim centroLat As Double = (minLat + maxLat) / 2
            ' The centre is the midpoint of the box. For example, latitudes 45.0 and 45.2 give
            ' 45.1.
            Dim centroLon As Double = (minLon + maxLon) / 2

            ' Centra la mappa
            GMapControl.Position = New GMap.NET.PointLatLng(centroLat, centroLon)

            ' Calcola lo zoom appropriato
            Dim deltaLat As Double = maxLat - minLat
            Dim deltaLon As Double = maxLon - minLon
            Dim maxDelta As Double = Math.Max(deltaLat, deltaLon)

            ' A single marker, or markers that all sit at the same spot, give a spread of 0. The
            ' map then centres on them and keeps the current zoom, since log2(0) has no value.
            If maxDelta > 0 Then
                ' zoom = 15 − log2(maxDelta·100), at least 1, rounded by CInt and capped at 18.
                ' For example, a spread of 0.01° gives 15, 1° gives 15 − 6.64 = 8.36 → 8, 0.001°
                ' gives 18.32 → 18, and 360° gives a value below zero → 1.
                Dim zoomLevel As Integer = CInt(Math.Max(1, 15 - Math.Log(maxDelta * 100, 2)))
                GMapControl.Zoom = Math.Min(zoomLevel, 18)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mostra lo snapshot del punto cliccato
    ''' </summary>
    Private Sub GMapControl_OnMarkerClick(ByVal item As GMap.NET.WindowsForms.GMapMarker, ByVal e As MouseEventArgs) Handles GMapControl.OnMarkerClick
        ' Only left clicks open the viewer. Other buttons pass through to the map.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Try
                ' Ottieni l'indice direttamente dal Tag
                Dim indice As Integer = CInt(item.Tag)

                ' The range check covers a list that has shrunk since the markers were built. In
                ' that case the click does nothing.
                If indice >= 0 AndAlso indice < PointListRil.Count Then
                    Dim punto As PuntoRilievo = PointListRil(indice) ' NO Ricerca
                    ' Crea o riutilizza il form
                    If snapshotViewer Is Nothing OrElse snapshotViewer.IsDisposed Then
                        ' One viewer instance is reused. A form shown with ShowDialog is hidden,
                        ' not disposed, when it closes, so it is only re-created after something
                        ' has disposed it.
                        snapshotViewer = New SnapshotViewerForm()
                    End If

                    snapshotViewer.MostraSnapshot(punto.SnapShot, punto.Nome, punto.Descrizione, punto.Codice)
                    ' Modal: the map form waits until the viewer is closed.
                    snapshotViewer.ShowDialog()
                End If

            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message,
                        TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub BtnExpMappa_Click(sender As Object, e As EventArgs) Handles BtnExpMappa.Click
        'Rappresenta lo Snapshot per tutti i punti che sono qui
        ConfermaPunti()
    End Sub

    ''' <summary>
    ''' Eventi Zoom x modalita' 4 del gmapcontrol
    ''' </summary>
    Private Sub BtnZoomP_Click(sender As Object, e As EventArgs) Handles BtnZoomP.Click
        ' Steps one zoom level at a time and stays within the MinZoom–MaxZoom range set in
        ' CaricaMappa.
        If GMapControl.Zoom < GMapControl.MaxZoom Then
            GMapControl.Zoom += 1
        End If
    End Sub

    Private Sub BtnZoomM_Click(sender As Object, e As EventArgs) Handles BtnZoomM.Click
        If GMapControl.Zoom > GMapControl.MinZoom Then
            GMapControl.Zoom -= 1
        End If
    End Sub

    ''' <summary>
    ''' Visualizzazione coordinate avanzata
    ''' </summary>
    Private Sub GMapControl_MouseMove_Avanzata(sender As Object, e As MouseEventArgs) Handles GMapControl.MouseMove
        Try
            ' Converts the cursor's pixel position to latitude and longitude on every mouse move.
            ' FormatoCoordinate picks the display: 0 plain decimal, 1 absolute value with a
            ' hemisphere letter, 2 degrees-minutes-seconds. Any other value leaves the label
            ' unchanged.
            Dim coordinatePosizione As GMap.NET.PointLatLng = GMapControl.FromLocalToLatLng(e.X, e.Y)
            Select Case FormatoCoordinate
                Case 0 ' Decimale
                    LblLL.Text = String.Format("Lat: {0:F6}° | Lon: {1:F6}°", coordinatePosizione.Lat, coordinatePosizione.Lng)

                Case 1 ' Decimale con segno
                    ' Zero counts as N or E. For example, latitude -12.5 shows as "12.500000°S".
                    Dim nord As String = If(coordinatePosizione.Lat >= 0, "N", "S")
                    Dim este As String = If(coordinatePosizione.Lng >= 0, "E", "W")
                    LblLL.Text = String.Format("{0:F6}°{1} | {2:F6}°{3}",
                                              Math.Abs(coordinatePosizione.Lat), nord,
                                              Math.Abs(coordinatePosizione.Lng), este)

                Case 2 ' Gradi, Minuti, Secondi
                    Dim latDMS As String = ConvertToDMS(coordinatePosizione.Lat, True)
                    Dim lonDMS As String = ConvertToDMS(coordinatePosizione.Lng, False)
                    LblLL.Text = String.Format("{0} | {1}", latDMS, lonDMS)
            End Select

        Catch
            ' Any failure during conversion or formatting replaces the readout with this fixed
            ' text instead of letting the exception reach the mouse event.
            LblLL.Text = "Coordinate non disponibili"
        End Try

    End Sub

    ''' <summary>
    ''' Traduco Interfaccia
    ''' </summary>
    Private Sub TraduciInterfaccia()

        ' Traduci Titolo Fisso Form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci tutti i controlli ricorsivamente
        TraduciControlli(Me.Controls)
        ' Goes through the form's direct child controls and translates any ToolStrip among them.
        If TypeOf Me Is Form Then
            For Each ctrl In Me.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(DirectCast(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(DirectCast(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Traduci il controllo corrente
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
                    TraduciToolStrip(DirectCast(ctrl, ToolStrip))

                Case Else

            End Select

            ' Traduci ricorsivamente i controlli figli
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        For Each ctrl As ToolStripItem In toolStrip.Items
            ' ToolStripStatusLabel derives from ToolStripLabel, so status bar labels also take
            ' this branch. Separators and hosted controls match no branch and keep their text.
            If TypeOf ctrl Is ToolStripButton OrElse TypeOf ctrl Is ToolStripLabel Then
                ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                ctrl.ToolTipText = TradGlob.TraduciDaMemoria(ctrl.ToolTipText)
            ElseIf TypeOf ctrl Is ToolStripMenuItem Then
                ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                ' Menu items translate their own text here, and their sub-items are handled by
                ' TraduciToolStripMenuItems.
                TraduciToolStripMenuItems(DirectCast(ctrl, ToolStripMenuItem))
            ElseIf TypeOf ctrl Is ToolStripDropDownButton Then
                ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                ctrl.ToolTipText = TradGlob.TraduciDaMemoria(ctrl.ToolTipText)
                ' ToolStripDropDownButton does not derive from ToolStripButton, so it reaches this
                ' branch and its drop-down items are handled by TraduciToolStripDropDownButton.
                TraduciToolStripDropDownButton(DirectCast(ctrl, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gradi decimali in gradi, minuti e secondi (es. 45°30'15.00"N)
    ''' </summary>
    Private Function ConvertToDMS(value As Double, isLatitude As Boolean) As String
        Dim emisfero As String
        If isLatitude Then emisfero = If(value >= 0, "N", "S") Else emisfero = If(value >= 0, "E", "W")
        ' Rounds to hundredths of a second before the split, so seconds can never show as 60.00. A
        ' value that is a hair short of a whole minute moves up to the next minute instead.
        Dim secondiTot As Double = Math.Round(Math.Abs(value) * 3600, 2)
        ' For example, 45.5042 gives 163815.12 s in total, which is 45° (162000 s) with 1815.12 s
        ' left, then 30' (1800 s) with 15.12" left, so the result is 45°30'15.12"N.
        Dim gradi As Integer = CInt(Math.Floor(secondiTot / 3600))
        Dim minuti As Integer = CInt(Math.Floor((secondiTot - gradi * 3600) / 60))
        Dim secondi As Double = secondiTot - gradi * 3600 - minuti * 60
        ' Invariant culture always uses a dot as the decimal separator. Minutes are padded to two
        ' digits and seconds to 00.00, e.g. 5°03'07.50"E.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0}°{1:00}'{2:00.00}""{3}", gradi, minuti, secondi, emisfero)
    End Function

End Class
