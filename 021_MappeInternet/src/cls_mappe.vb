' Gets a point's coordinates in one of two ways, chosen by a saved setting: an interactive map
' form, or an external Google Earth helper process that writes them to a file. Either way the
' result comes back in radians, with an ellipsoidal height. It also builds a parcel information
' page. A WMS GetFeatureInfo response is saved as HTML in the temp folder, then rewritten by a
' chain of helpers that add a head block, an address from reverse geocoding, a satellite image, a
' link and an optional error row. Every helper round-trips through the same temphtm.tmp, so they
' must run one after another.
#Region "Imports"
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text
Imports NorbeRix
#End Region 'Imports

''' <summary>
''' Holds only the three strings given to the constructor, so a new instance is needed to change
''' folders or key.
''' </summary>
Public Class cls_mappe
    '
    Private ThpResDir, ThpTempDir, KeyGoog As String
    '
    Public Sub New(ByVal ResDir As String, ByVal TempDir As String, KGoog As String)
        ' ThpTempDir names every working file below; ThpResDir and KeyGoog are only passed on to
        ' the map form, while InfoParticella uses its own KGoog argument.
        ThpResDir = ResDir
        ThpTempDir = TempDir
        KeyGoog = KGoog
    End Sub
    '
    Public Sub SetProp(ByVal Tipo As Short, ByVal Value As Short)
        ' Only Tipo 1 is recognised; any other Tipo changes nothing but still saves the settings.
        Select Case Tipo
            Case 1
                My.Settings.CoordFrom = Value
        End Select
        My.Settings.Save()
    End Sub
    '
    Public Function CoordinateDaMappa(ByVal FileGrid As String, ByRef LatP As Double, ByRef LonP As Double, ByRef QtEllP As Single, Optional ByVal Istruz As String = "") As Boolean
        ' CoordFrom 0 opens the map form and 1 runs the Google Earth helper. Any other value
        ' returns False and leaves LatP, LonP and QtEllP untouched. Istruz matters only on the map
        ' path.
        Select Case My.Settings.CoordFrom
            Case 0
                CoordinateDaMappa = CoordFromMappa(FileGrid, LatP, LonP, QtEllP, Istruz)
            Case 1
                CoordinateDaMappa = CoordFromGoogleEarth(FileGrid, LatP, LonP, QtEllP)
            Case Else
                CoordinateDaMappa = False
        End Select
    End Function
    '
    Public Sub InfoParticella(ByVal xUTM As Double, ByVal yUTM As Double, ByVal LatP As Double, ByVal LonP As Double, ByVal fusoUTM As Short, ByVal fattX As Single, ByVal fattY As Single, ByVal KGoog As String)
        '
        Dim webClientP As New Net.WebClient
        Dim CRSvar As String
        Dim xminP, yminP As Double
        Dim BBOXpart, HTTPpart As String
        Dim hwpart As Short
        Dim ServerWMS, VersWMS, LayP, maxP As String
        Dim errG As Boolean = False
        '
        Cursor.Current = Cursors.WaitCursor
        '
        hwpart = 100
        ' The box is 100 pixels wide, centred on the point, with fattX and fattY scaling pixels to
        ' UTM units: xUTM 500000 and fattX 0.5 give xmin 499975 and xmax 500025.
        xminP = xUTM - hwpart / 2 * fattX
        yminP = yUTM - hwpart / 2 * fattY
        ServerWMS = My.Settings.ServerWMS
        VersWMS = My.Settings.VerServerWMS
        LayP = My.Settings.LayerParticelle
        '
        Select Case fusoUTM
            Case 32
                CRSvar = "EPSG:25832"
            Case 33
                CRSvar = "EPSG:25833"
            Case 34
                CRSvar = "EPSG:25834"
            Case Else
                CRSvar = "EPSG:25833"
        End Select
        '
        BBOXpart = Format(xminP, "0.00").Replace(",", ".").Trim & "," & Format(yminP, "0.00").Replace(",", ".").Trim & "," & Format(xminP + hwpart * fattX, "0.00").Replace(",", ".").Trim & "," & Format(yminP + hwpart * fattY, "0.00").Replace(",", ".").Trim
        ' Removing the old page first keeps a stale file from passing the Exists check below when
        ' this download fails.
        If System.IO.File.Exists(ThpTempDir & "\featurepart.htm") Then IO.File.Delete(ThpTempDir & "\featurepart.htm")
        ' x and y are 50, the centre pixel of the 100x100 image, which is the UTM point itself.
        HTTPpart = ServerWMS & "?SERVICE=WMS&VERSION=" & VersWMS & "&REQUEST=GetFeatureInfo&BBOX=" & BBOXpart & "&CRS=" & CRSvar & "&WIDTH=" & hwpart.ToString.Trim & "&HEIGHT=" & hwpart.ToString.Trim & "&LAYERS=" & LayP & "&query_layers=" & LayP & "&info_format=text/html&x=" & (hwpart / 2).ToString.Trim & "&y=" & (hwpart / 2).ToString.Trim & "&feature_count=50"
        Try
            webClientP.DownloadFile(HTTPpart, ThpTempDir & "\featurepart.htm")
        Catch err As Exception
            ' On a failed WMS request no page is built and nothing else is downloaded.
            MessageBox.Show("Errore inaspettato : " & err.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            webClientP.Dispose()
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try
        '
        If System.IO.File.Exists(ThpTempDir & "\featurepart.htm") Then
            AggiungiMetaTag(ThpTempDir & "\featurepart.htm")
            ' LatP and LonP arrive in radians; they become "lat,lon" in degrees with ten decimals,
            ' shared by both Google requests.
            maxP = Format(LatP * 180 / Math.PI, "0.0000000000").Replace(",", ".").Trim() & "," & Format(LonP * 180 / Math.PI, "0.0000000000").Replace(",", ".").Trim
            HTTPpart = "https://maps.googleapis.com/maps/api/geocode/xml?latlng=" & maxP & "&key=" & KGoog
            If IO.File.Exists(ThpTempDir & "\addresspart.xml") Then IO.File.Delete(ThpTempDir & "\addresspart.xml")
            Try
                ' A failure here or in the map download only sets errG, so the page is still
                ' shown, just without that row.
                webClientP.DownloadFile(HTTPpart, ThpTempDir & "\addresspart.xml")
                If IO.File.Exists(ThpTempDir & "\addresspart.xml") Then AggiungiDatiXML(ThpTempDir & "\featurepart.htm", ThpTempDir & "\addresspart.xml")
            Catch err As Exception
                errG = True
            End Try
            '
            HTTPpart = "https://maps.googleapis.com/maps/api/staticmap?center=" & maxP & "&zoom=18&size=400x400&format=png&maptype=satellite&sensor=false&key=" & KGoog
            If IO.File.Exists(ThpTempDir & "\mappapart.png") Then IO.File.Delete(ThpTempDir & "\mappapart.png")
            Try
                webClientP.DownloadFile(HTTPpart, ThpTempDir & "\mappapart.png")
                If IO.File.Exists(ThpTempDir & "\mappapart.png") Then AggiungiMappaGoogle(ThpTempDir & "\featurepart.htm", ThpTempDir & "\mappapart.png")
            Catch err As Exception
                errG = True
            End Try
            '
            AggiungiLinkRendite(ThpTempDir & "\featurepart.htm")
            If errG Then
                AggiungiErroreGoogle(ThpTempDir & "\featurepart.htm")
            End If
            '
            Using EditH As New NorbeRix.ShowEditor
                ' The wait cursor is cleared before the editor is shown, not after it returns.
                Cursor.Current = Cursors.Default
                EditH.VisualizzaEditor(ThpTempDir & "\featurepart.htm", 9, Nothing, 0, 0)
            End Using
            '
        End If
        ' Reached whether or not the WMS page exists, so the client and cursor are always released
        ' on this path.
        webClientP.Dispose()
        Cursor.Current = Cursors.Default
        '
    End Sub
    '
    Private Function CoordFromGoogleEarth(ByVal FileGrid As String, ByRef LatP As Double, ByRef LonP As Double, ByRef QtEllP As Single) As Boolean
        Dim LatGE, LonGE As Double
        Dim QtEllGE As Single
        Try
            Dim proc As New Process()

            ' The helper gets one quoted argument, "1~grid file~output file", split by tildes, and
            ' the call blocks until it exits.
            proc.StartInfo.FileName = "ge_exe.exe"
            proc.StartInfo.UseShellExecute = True
            proc.StartInfo.Arguments = Chr(34) & "1" & "~" & _
                                       FileGrid & "~" & _
                                       ThpTempDir & "\coordge.tmp" & Chr(34)
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            ' A leftover file from an earlier run would otherwise be read as this run's result.
            If System.IO.File.Exists(ThpTempDir & "\coordge.tmp") Then IO.File.Delete(ThpTempDir & "\coordge.tmp")
            proc.Start()
            proc.WaitForExit()
            proc.Dispose()
            If System.IO.File.Exists(ThpTempDir & "\coordge.tmp") Then
                Using sr1 As IO.StreamReader = New System.IO.StreamReader(ThpTempDir & "\coordge.tmp", System.Text.Encoding.Default)
                    ' Read each line.
                    LatGE = Val(sr1.ReadLine())
                    ' The file holds latitude, longitude and height on three lines, in degrees.
                    ' Val reads dot decimals regardless of locale and yields 0 for text it cannot
                    ' parse. If no file appears, the ByRef values keep their incoming values.
                    LonGE = Val(sr1.ReadLine())
                    QtEllGE = Val(sr1.ReadLine())
                    sr1.Close()
                    LatP = LatGE * Math.PI / 180
                    LonP = LonGE * Math.PI / 180
                    QtEllP = QtEllGE
                End Using
            End If
        Catch err As Exception
            MessageBox.Show("Errore inaspettato nella letture delle coordinate da Google Earth" & vbCrLf & err.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CoordFromGoogleEarth = False
            Exit Function
        End Try
        '
        Try
            ' Brings back to the front the window whose title is read from the registry settings.
            ' If no such window exists, the function returns False even though coordinates may
            ' already have been written.
            AppActivate(GetSetting("DrasanexN", "generale", "nomeprg", "Drasanex"))
        Catch err As Exception
            CoordFromGoogleEarth = False
            Exit Function
        End Try
        CoordFromGoogleEarth = True
    End Function
    '
    Private Function CoordFromMappa(ByVal FileGrid As String, ByRef LatP As Double, ByRef LonP As Double, ByRef QtEllP As Single, ByVal Istruz As String) As Boolean
        '
        Dim FormCoord As New frm_CoordMap(ThpResDir, ThpTempDir, KeyGoog)
        '
        FormCoord.FileGridEGM = FileGrid
        ' An empty Istruz keeps the label text set by the form.
        If Istruz <> "" Then FormCoord.LblIstruz.Text = Istruz
        FormCoord.ShowDialog()
        ' The form works in degrees; the values are converted to radians to match the Google Earth
        ' path. On cancel the ByRef values stay unchanged.
        If Not FormCoord.Annulla Then
            LatP = FormCoord.LatPtoEsp * Math.PI / 180
            LonP = FormCoord.LonPtoEsp * Math.PI / 180
            QtEllP = FormCoord.QtPtoEsp
            FormCoord.Close()
            FormCoord.Dispose()
            CoordFromMappa = True
        Else
            FormCoord.Close()
            FormCoord.Dispose()
            CoordFromMappa = False
            Exit Function
        End If
        '
    End Function
    '
    Private Sub AggiungiDatiXML(ByVal FileHTML As String, ByVal FileXML As String)
        '
        Dim nome As String
        Dim Lavoro As Boolean
        Dim nodeType As XmlNodeType
        Dim iaddress As String
        Dim sDr As IO.StreamReader
        Dim sDw As IO.StreamWriter
        Dim stringa, StringaN As String
        '
        ' Create an XmlReader
        Dim reader As New XmlTextReader(FileXML)
        ' With no resolver, the reader does not fetch external resources named in the downloaded
        ' XML.
        reader.XmlResolver = Nothing
        ' Lavoro is true only between the start and end tags of formatted_address, so only that
        ' element's text is taken.
        Lavoro = False
        iaddress = "Non trovato"
        Try
            Do While (reader.Read())
                nodeType = reader.NodeType
                Select Case nodeType
                    Case XmlNodeType.Element     ' The node is an element.
                        nome = reader.Name
                        '
                        If nome = "formatted_address" Then
                            Lavoro = True
                        End If
                    Case XmlNodeType.Text
                        If Lavoro Then
                            iaddress = reader.Value
                            ' Only the first formatted_address is kept, the most specific one in
                            ' the usual geocoding order; later results are ignored.
                            Exit Do
                        End If
                    Case XmlNodeType.EndElement
                        nome = reader.Name
                        '
                        If nome = "formatted_address" Then
                            Lavoro = False
                        End If
                End Select
            Loop
        Catch

        End Try
        '
        reader.Close()
        reader.Dispose()
        sDr = New IO.StreamReader(FileHTML, System.Text.Encoding.Default)
        sDw = New IO.StreamWriter(ThpTempDir & "\temphtm.tmp", False, System.Text.Encoding.Default)
        Do While Not sDr.EndOfStream
            ' Each line is trimmed, because the match below compares the whole line to "</tbody>".
            ' The rewritten file therefore loses its indentation.
            stringa = sDr.ReadLine().Trim()
            StringaN = stringa

            If StringaN = "</tbody>" Then
                ' A row goes before each line that is exactly "</tbody>", so a page with several
                ' tables gets one row per table.
                sDw.WriteLine("<tr><th scope=" & Apici("col") & ">Indirizzo</th><td>" & iaddress & "</td></tr>")
            End If
            '
            sDw.WriteLine(StringaN)

        Loop
        '
        sDr.Close()
        sDw.Close()
        sDr.Dispose()
        sDw.Dispose()
        ' The original is replaced by copy rather than move, and the temp file is removed so the
        ' next helper starts fresh.
        IO.File.Delete(FileHTML)
        IO.File.Copy(ThpTempDir & "\temphtm.tmp", FileHTML)
        IO.File.Delete(ThpTempDir & "\temphtm.tmp")
    End Sub
    '
    Private Sub AggiungiMappaGoogle(ByVal FileHTML As String, ByVal FilePNG As String)
        '
        Dim sDr As IO.StreamReader
        Dim sDw As IO.StreamWriter
        Dim stringa, StringaN As String
        '
        sDr = New IO.StreamReader(FileHTML, System.Text.Encoding.Default)
        sDw = New IO.StreamWriter(ThpTempDir & "\temphtm.tmp", False, System.Text.Encoding.Default)
        Do While Not sDr.EndOfStream
            stringa = sDr.ReadLine().Trim()
            StringaN = stringa
            '
            If StringaN = "</tbody>" Then
                ' The image points to the PNG's local path in the temp folder, so the page shows
                ' it only while that file exists; the next query deletes it.
                sDw.WriteLine("<tr><th scope=" & Apici("col") & ">Ortofoto satellitare</th><td><img src=" & Apici(FilePNG) & " alt=" & Apici("Ortofoto") & " /></td></tr>")
            End If
            '
            sDw.WriteLine(StringaN)
        Loop
        '
        sDr.Close()
        sDw.Close()
        sDr.Dispose()
        sDw.Dispose()
        IO.File.Delete(FileHTML)
        IO.File.Copy(ThpTempDir & "\temphtm.tmp", FileHTML)
        IO.File.Delete(ThpTempDir & "\temphtm.tmp")
    End Sub
    '
    Private Sub AggiungiLinkRendite(ByVal FileHTML As String)
        '
        Dim sDr As IO.StreamReader
        Dim sDw As IO.StreamWriter
        Dim stringa, StringaN As String
        Dim linkrend As String
        '
        sDr = New IO.StreamReader(FileHTML, System.Text.Encoding.Default)
        sDw = New IO.StreamWriter(ThpTempDir & "\temphtm.tmp", False, System.Text.Encoding.Default)
        ' The target link comes from settings, so changing it needs no code change.
        linkrend = My.Settings.URLrendite
        Do While Not sDr.EndOfStream
            stringa = sDr.ReadLine().Trim()
            StringaN = stringa
            '
            If StringaN = "</tbody>" Then
                sDw.WriteLine("<tr><th scope=" & Apici("col") & ">Consulta rendite</th><td><a href=" & Apici(linkrend) & " target=" & Apici("_blank") & " >Accedi al servizio</a></td></tr>")
            End If
            '
            sDw.WriteLine(StringaN)
        Loop
        '
        sDr.Close()
        sDw.Close()
        sDr.Dispose()
        sDw.Dispose()
        IO.File.Delete(FileHTML)
        IO.File.Copy(ThpTempDir & "\temphtm.tmp", FileHTML)
        IO.File.Delete(ThpTempDir & "\temphtm.tmp")
    End Sub
    '
    Private Sub AggiungiMetaTag(ByVal FileHTML As String)
        '
        Dim sDr As IO.StreamReader
        Dim sDw As IO.StreamWriter
        Dim stringa, StringaN As String
        '
        sDr = New IO.StreamReader(FileHTML, System.Text.Encoding.Default)
        sDw = New IO.StreamWriter(ThpTempDir & "\temphtm.tmp", False, System.Text.Encoding.Default)
        ' "<head>" is written unconditionally as the first line, but "</head>" is written only
        ' after a line starting with "<title>". A page without one gets an unclosed head.
        sDw.WriteLine("<head>")
        Do While Not sDr.EndOfStream
            stringa = sDr.ReadLine().Trim()
            StringaN = stringa
            '
            If StringaN.StartsWith("<title>") Then
                sDw.WriteLine(StringaN)
                ' IE=edge asks Internet Explorer–based rendering to use its newest document mode.
                sDw.WriteLine("<meta http-equiv=" & Apici("X-UA-Compatible") & " content=" & Apici("IE=edge") & ">")
                sDw.WriteLine("</head>")
            Else
                sDw.WriteLine(StringaN)
            End If
        Loop
        '
        sDr.Close()
        sDw.Close()
        sDr.Dispose()
        sDw.Dispose()
        IO.File.Delete(FileHTML)
        IO.File.Copy(ThpTempDir & "\temphtm.tmp", FileHTML)
        IO.File.Delete(ThpTempDir & "\temphtm.tmp")
    End Sub
    '
    Private Sub AggiungiErroreGoogle(ByVal FileHTML As String)
        '
        Dim sDr As IO.StreamReader
        Dim sDw As IO.StreamWriter
        Dim stringa, StringaN As String
        Dim linkrend As String
        '
        sDr = New IO.StreamReader(FileHTML, System.Text.Encoding.Default)
        sDw = New IO.StreamWriter(ThpTempDir & "\temphtm.tmp", False, System.Text.Encoding.Default)
        ' A fixed link to Google's page on getting an API key, added only when a Google download
        ' failed.
        linkrend = "https://developers.google.com/maps/documentation/javascript/get-api-key"
        Do While Not sDr.EndOfStream
            stringa = sDr.ReadLine().Trim()
            StringaN = stringa
            '
            If StringaN = "</tbody>" Then
                sDw.WriteLine("<tr><th scope=" & Apici("col") & ">Servizi Google non attivi</th><td><a href=" & Apici(linkrend) & " target=" & Apici("_blank") & " >Ottenere chiave Google</a></td></tr>")
            End If
            '
            sDw.WriteLine(StringaN)
        Loop
        '
        sDr.Close()
        sDw.Close()
        sDr.Dispose()
        sDw.Dispose()
        IO.File.Delete(FileHTML)
        IO.File.Copy(ThpTempDir & "\temphtm.tmp", FileHTML)
        IO.File.Delete(ThpTempDir & "\temphtm.tmp")
    End Sub
    '
    Private Function Apici(ByVal Stri As String) As String
        ' Wraps the text in double quotes without escaping, so any quote inside Stri would end the
        ' HTML attribute early.
        Apici = Chr(34) & Stri & Chr(34)
    End Function
    '
End Class
