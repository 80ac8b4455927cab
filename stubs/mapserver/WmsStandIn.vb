' Stand-in for the cadastral WMS server, the SRTM3 tile servers, the Bing Maps REST location and elevation
' services and the internet check page that 021_MappeInternet (and 004, 018) read.
' It listens on 127.0.0.1 only and computes its answers from each request:
'   ?SERVICE=WMS&REQUEST=GetCapabilities  -> WMS_Capabilities 1.3.0 (service limits, GetMap address, layers, CRS, styles)
'   ?...&REQUEST=GetMap&BBOX=...          -> PNG (WIDTH x HEIGHT) of the parcel lines and numbers inside BBOX
'   ?...&REQUEST=GetFeatureInfo&BBOX=...  -> HTML report of the parcel under the centre of BBOX
'   .../NxxEyyy.hgt.zip                   -> SRTM3 tile zip holding NxxEyyy.hgt: 1201x1201 big-endian Int16
'                                            heights computed from each cell's lat/lon (Height)
'   anything else                         -> a small page (the forms' "verifinternet" connectivity check)
' It also answers as an http proxy (absolute URI in the request line), reached with
' http_proxy=http://127.0.0.1:port: the SRTM3 dialogs' http hosts get the tiles, www.google.com the small page,
' dev.virtualearth.net/REST/v1/Locations a position in Italy hashed from the locality and
' /REST/v1/Elevation/List the heights of Height (sealevel) or Height + Geoid (ellipsoid) in Bing's reply layout,
' the map pages' cadastral WMS host the WMS answers above. Other proxied hosts or paths get 404.
' Parcels are a square grid of 50 units (metres for projected CRS; for EPSG:4326/4258 metres of a plain
' lon/lat scaling at 42 N); the sheet (foglio) is the 1000-unit block. Run: mono mapserver.exe [port]  (default 8021).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Public Class WmsStandIn
    Public Shared ReadOnly Layers As String() = {"CP.CadastralParcel", "fabbricati", "strade", "acque", "province", "CP.CadastralZoning", "vestizioni", "codice_plla"}
    ''' <summary>The http hosts the SRTM3 dialogs download from (the https ones are not proxied).</summary>
    Private Shared ReadOnly SrtmHosts As String() = {"firmware.ardupilot.org", "files.itinero.tech", "tile.mtbmap.cz"}
    ''' <summary>The cadastral WMS host the map pages' overlay asks through the proxy (http).</summary>
    Private Shared ReadOnly WmsHosts As String() = {"wms.cartografia.agenziaentrate.gov.it"}
    Private ReadOnly listener As TcpListener
    Public ReadOnly Property Url As String

    Public Sub New(port As Integer)
        Url = "http://127.0.0.1:" & port & "/wms"
        listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public Shared Sub Main(args As String())
        Dim srv As New WmsStandIn(If(args.Length > 0, CInt(args(0)), 8021))
        srv.Start()
        Console.WriteLine("WMS stand-in: " & srv.Url)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start()
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    ''' <summary>One request a connection: request line and headers (GET, no body), then the answer and close.</summary>
    Private Sub Serve()
        Do
            Dim c As TcpClient
            Try
                c = listener.AcceptTcpClient()
            Catch
                Return
            End Try
            Try
                Using c
                    Dim s = c.GetStream()
                    Dim r As New StreamReader(s, Encoding.ASCII)
                    Dim parts = If(r.ReadLine(), "").Split(" "c)
                    Do While Not String.IsNullOrEmpty(r.ReadLine())
                    Loop
                    Dim u As Uri = Nothing
                    If parts.Length < 2 OrElse Not Uri.TryCreate(New Uri("http://127.0.0.1/"), parts(1), u) Then u = New Uri("http://127.0.0.1/")
                    Dim type As String = "text/html"
                    Dim status As String = "200 OK"
                    Dim bytes = Answer(u, type, status)
                    Dim head = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: " & type & vbCrLf &
                                                       "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    s.Write(head, 0, head.Length)
                    If parts(0) <> "HEAD" Then s.Write(bytes, 0, bytes.Length)
                End Using
            Catch ex As IOException
            End Try
        Loop
    End Sub

    Private Function Answer(u As Uri, ByRef type As String, ByRef status As String) As Byte()
        Dim host = u.Host.ToLowerInvariant()
        Dim proxied = Not (host = "127.0.0.1" OrElse host = "localhost")
        Dim tile = Regex.Match(u.AbsolutePath, "([NS])(\d{2})([EW])(\d{3})\.hgt\.zip$", RegexOptions.IgnoreCase)
        If tile.Success AndAlso (Not proxied OrElse SrtmHosts.Contains(host)) Then
            type = "application/zip"
            Dim lat = CInt(tile.Groups(2).Value) * If(tile.Groups(1).Value.ToUpperInvariant() = "S", -1, 1)
            Dim lon = CInt(tile.Groups(4).Value) * If(tile.Groups(3).Value.ToUpperInvariant() = "W", -1, 1)
            Return SrtmTile(tile.Value.Substring(0, 7).ToUpperInvariant(), lat, lon)
        End If
        Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each kv In u.Query.TrimStart("?"c).Split("&"c)
            Dim i = kv.IndexOf("="c)
            If i > 0 Then q(Unescape(kv.Substring(0, i))) = Unescape(kv.Substring(i + 1))
        Next
        Dim path = u.AbsolutePath.ToLowerInvariant()
        If host = "dev.virtualearth.net" AndAlso (path = "/rest/v1/locations" OrElse path = "/rest/v1/elevation/list") Then
            type = "application/json"
            Return Encoding.UTF8.GetBytes(If(path.EndsWith("list"), BingElevation(q, status), BingLocation(q)))
        End If
        If proxied AndAlso Not ((host = "www.google.com" OrElse host = "google.com") AndAlso path = "/") AndAlso Not WmsHosts.Contains(host) Then
            status = "404 Not Found"
            Return Encoding.UTF8.GetBytes("<html><body>not found</body></html>")
        End If
        Dim req As String = If(q.ContainsKey("REQUEST"), q("REQUEST"), "")
        Dim body As String
        If req.Equals("GetCapabilities", StringComparison.OrdinalIgnoreCase) Then
            body = Capabilities() : type = "text/xml"
        ElseIf req.Equals("GetMap", StringComparison.OrdinalIgnoreCase) Then
            Return GetMap(q, type)
        ElseIf req.Equals("GetFeatureInfo", StringComparison.OrdinalIgnoreCase) Then
            body = FeatureInfo(q)
        Else
            body = "<html><head><title>" & host & "</title></head><body>ok</body></html>"
        End If
        Return Encoding.UTF8.GetBytes(body)
    End Function

    Private Shared Function Unescape(s As String) As String
        Return Uri.UnescapeDataString(s.Replace("+", " "))
    End Function

    ''' <summary>Height above sea level (metres) at lat/lon in degrees: 1000 + 300 sin(2 pi lat) + 200 cos(2 pi lon).</summary>
    Public Shared Function Height(lat As Double, lon As Double) As Double
        Return 1000 + 300 * Math.Sin(2 * Math.PI * lat) + 200 * Math.Cos(2 * Math.PI * lon)
    End Function

    ''' <summary>Geoid undulation (metres) at lat/lon in degrees: the plane of the shipped test grid Res/Grids/grid_it.e08.</summary>
    Public Shared Function Geoid(lat As Double, lon As Double) As Double
        Return 48 + 1.5 * (lat - 41) - (lon - 11)
    End Function

    ''' <summary>
    ''' The SRTM3 tile whose south-west corner is lat/lon: 1201 rows from north to south, 1201 columns from west
    ''' to east, 3" apart, heights from Height, zipped as name.hgt.
    ''' </summary>
    Public Shared Function SrtmTile(name As String, lat As Integer, lon As Integer) As Byte()
        Dim hgt(1201 * 1201 * 2 - 1) As Byte
        For row = 0 To 1200
            For col = 0 To 1200
                Dim h = CShort(Math.Round(Height(lat + 1 - row / 1200.0, lon + col / 1200.0)))
                Dim i = (row * 1201 + col) * 2
                hgt(i) = CByte((h >> 8) And &HFF)
                hgt(i + 1) = CByte(h And &HFF)
            Next
        Next
        Using ms As New MemoryStream()
            Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
                Using e = z.CreateEntry(name & ".hgt").Open()
                    e.Write(hgt, 0, hgt.Length)
                End Using
            End Using
            Return ms.ToArray()
        End Using
    End Function

    Private Function Capabilities() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sb.AppendLine("<WMS_Capabilities version=""1.3.0"" xmlns=""http://www.opengis.net/wms"" xmlns:xlink=""http://www.w3.org/1999/xlink"">")
        sb.AppendLine("<Service><Name>WMS</Name><Title>Cartografia catastale (stand-in)</Title><MaxWidth>2048</MaxWidth><MaxHeight>2048</MaxHeight></Service>")
        sb.AppendLine("<Capability><Request>")
        sb.AppendLine("<GetCapabilities><Format>text/xml</Format></GetCapabilities>")
        sb.AppendLine("<GetMap><Format>image/png</Format><DCPType><HTTP><Get><OnlineResource xlink:type=""simple"" xlink:href=""" & Url & """/></Get></HTTP></DCPType></GetMap>")
        sb.AppendLine("<GetFeatureInfo><Format>text/html</Format><DCPType><HTTP><Get><OnlineResource xlink:type=""simple"" xlink:href=""" & Url & """/></Get></HTTP></DCPType></GetFeatureInfo>")
        sb.AppendLine("</Request>")
        sb.AppendLine("<Layer><Title>Catasto</Title>")
        For Each crs In {"EPSG:4258", "EPSG:4326", "EPSG:25832", "EPSG:25833", "EPSG:25834"}
            sb.AppendLine("<CRS>" & crs & "</CRS>")
        Next
        For Each l In Layers
            sb.AppendLine("<Layer queryable=""1""><Name>" & l & "</Name><Title>" & l & "</Title><Style><Name>default</Name><Title>default</Title></Style></Layer>")
        Next
        sb.AppendLine("</Layer></Capability></WMS_Capabilities>")
        Return sb.ToString()
    End Function

    ''' <summary>The BBOX as (min x, min y, max x, max y) in parcel-grid units, or Nothing; crs is set.</summary>
    Private Shared Function Box(q As Dictionary(Of String, String), ByRef crs As String) As Double()
        crs = If(q.ContainsKey("CRS"), q("CRS"), If(q.ContainsKey("SRS"), q("SRS"), ""))
        Dim v = If(q.ContainsKey("BBOX"), q("BBOX"), "").Split(","c)
        If v.Length <> 4 Then Return Nothing
        Dim b(3) As Double
        For i = 0 To 3
            If Not Double.TryParse(v(i), NumberStyles.Float, CultureInfo.InvariantCulture, b(i)) Then Return Nothing
        Next
        If crs <> "EPSG:4326" AndAlso crs <> "EPSG:4258" Then Return b
        ' WMS 1.3.0 gives EPSG:4326/4258 boxes in the CRS's own axis order, latitude first; 1.1.x longitude first.
        If Not If(q.ContainsKey("VERSION"), q("VERSION"), "1.3.0").StartsWith("1.1") Then b = {b(1), b(0), b(3), b(2)}
        Const ky As Double = 111320, kx As Double = ky * 0.7431448   ' metres per degree of lat, of lon at 42 N
        Return {b(0) * kx, b(1) * ky, b(2) * kx, b(3) * ky}
    End Function

    ''' <summary>Sheet = 1000-unit block, parcel = 50-unit cell inside it, at x/y in grid units.</summary>
    Private Shared Sub Parcel(x As Double, y As Double, ByRef foglio As Long, ByRef particella As Long)
        foglio = (CLng(Math.Floor(x / 1000)) Mod 100) * 100 + CLng(Math.Floor(y / 1000)) Mod 100 + 1
        particella = CLng(Math.Floor((x Mod 1000) / 50)) + CLng(Math.Floor((y Mod 1000) / 50)) * 20 + 1
    End Sub

    ''' <summary>
    ''' GetMap: a WIDTH x HEIGHT PNG of BBOX (x to the right, y up) with the parcel lines every 50 units, the sheet
    ''' lines every 1000 units and each parcel's number where its cell is wide enough; transparent unless
    ''' TRANSPARENT=FALSE. A bad BBOX, size (over MaxWidth/MaxHeight) or FORMAT gives a ServiceExceptionReport.
    ''' </summary>
    Private Function GetMap(q As Dictionary(Of String, String), ByRef type As String) As Byte()
        Dim crs As String = ""
        Dim b = Box(q, crs)
        Dim w, h As Integer
        Dim err As String = Nothing
        If b Is Nothing OrElse b(2) <= b(0) OrElse b(3) <= b(1) Then
            err = "InvalidBBOX"
        ElseIf Not (Integer.TryParse(If(q.ContainsKey("WIDTH"), q("WIDTH"), ""), w) AndAlso Integer.TryParse(If(q.ContainsKey("HEIGHT"), q("HEIGHT"), ""), h) AndAlso
                    w >= 1 AndAlso h >= 1 AndAlso w <= 2048 AndAlso h <= 2048) Then
            err = "InvalidDimensionValue"
        ElseIf Not If(q.ContainsKey("FORMAT"), q("FORMAT"), "").Equals("image/png", StringComparison.OrdinalIgnoreCase) Then
            err = "InvalidFormat"
        End If
        If err IsNot Nothing Then
            type = "text/xml"
            Return Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<ServiceExceptionReport version=""1.3.0"" xmlns=""http://www.opengis.net/ogc"">" &
                                          "<ServiceException code=""" & err & """/></ServiceExceptionReport>")
        End If
        type = "image/png"
        Dim x0 = b(0), y0 = b(1), x1 = b(2), y1 = b(3)
        Dim sx = w / (x1 - x0), sy = h / (y1 - y0)   ' pixels per grid unit
        Using bmp As New Bitmap(w, h, PixelFormat.Format32bppArgb), g = Graphics.FromImage(bmp),
              thin As New Pen(Color.FromArgb(200, 0, 0), 1), thick As New Pen(Color.FromArgb(0, 0, 160), 2), font As New Font(FontFamily.GenericSansSerif, 8)
            If If(q.ContainsKey("TRANSPARENT"), q("TRANSPARENT"), "").Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then g.Clear(Color.White)
            For Each stepU In {50.0, 1000.0}
                If stepU * Math.Min(sx, sy) < 3 Then Continue For   ' lines closer than 3 px are left out
                Dim p = If(stepU = 50, thin, thick)
                For x = Math.Ceiling(x0 / stepU) * stepU To x1 Step stepU
                    g.DrawLine(p, CSng((x - x0) * sx), 0, CSng((x - x0) * sx), h)
                Next
                For y = Math.Ceiling(y0 / stepU) * stepU To y1 Step stepU
                    g.DrawLine(p, 0, CSng(h - (y - y0) * sy), w, CSng(h - (y - y0) * sy))
                Next
            Next
            If 50 * sx >= 30 AndAlso 50 * sy >= 12 Then
                For x = Math.Floor(x0 / 50) * 50 + 25 To x1 + 25 Step 50
                    For y = Math.Floor(y0 / 50) * 50 + 25 To y1 + 25 Step 50
                        Dim foglio, particella As Long
                        Parcel(x, y, foglio, particella)
                        g.DrawString(particella.ToString(), font, Brushes.Black, CSng((x - x0) * sx - 10), CSng(h - (y - y0) * sy - 6))
                    Next
                Next
            End If
            Using ms As New MemoryStream()
                bmp.Save(ms, ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>The parcel under the BBOX centre.</summary>
    Private Function FeatureInfo(q As Dictionary(Of String, String)) As String
        Dim crs As String = ""
        Dim b = Box(q, crs)
        If b Is Nothing Then Return "<html><head><title>Errore</title></head><body>BBOX mancante</body></html>"
        Dim foglio, particella As Long
        Parcel((b(0) + b(2)) / 2, (b(1) + b(3)) / 2, foglio, particella)
        Dim sb As New StringBuilder()
        sb.AppendLine("<html>")
        sb.AppendLine("<title>GetFeatureInfo " & If(q.ContainsKey("LAYERS"), q("LAYERS"), "") & "</title>")
        sb.AppendLine("<body>")
        sb.AppendLine("<table>")
        sb.AppendLine("<tbody>")
        sb.AppendLine("<tr><th scope=""col"">Sistema</th><td>" & crs & "</td></tr>")
        sb.AppendLine("<tr><th scope=""col"">Foglio</th><td>" & foglio & "</td></tr>")
        sb.AppendLine("<tr><th scope=""col"">Particella</th><td>" & particella & "</td></tr>")
        sb.AppendLine("</tbody>")
        sb.AppendLine("</table>")
        sb.AppendLine("</body>")
        sb.AppendLine("</html>")
        Return sb.ToString()
    End Function

    ''' <summary>The opening of every Bing REST reply (the copyright text holds one comma, as the real one does).</summary>
    Private Const BingHead As String = "{""authenticationResultCode"":""ValidCredentials"",""brandLogoUri"":""http:\/\/dev.virtualearth.net\/Branding\/logo_powered_by.png""," &
        """copyright"":""Computed by the map server stand-in on 127.0.0.1, not survey data."",""resourceSets"":[{""estimatedTotal"":"

    Private Shared Function BingTail(status As Integer, text As String) As String
        Return "}],""statusCode"":" & status & ",""statusDescription"":""" & text & """,""traceId"":""" & Guid.NewGuid().ToString("N") & """}"
    End Function

    Private Shared Function Num(v As Double) As String
        Return v.ToString("0.######", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Locations: the position of the locality is a hash of its text (FNV-1a, case and outer blanks ignored) spread
    ''' over Italy (lat 37..46, lon 7.5..17.5). No locality: no resources, as the real service answers.
    ''' </summary>
    Private Shared Function BingLocation(q As Dictionary(Of String, String)) As String
        Dim loc = If(q.ContainsKey("locality"), q("locality"), If(q.ContainsKey("query"), q("query"), "")).Trim()
        If loc = "" Then Return BingHead & "0,""resources"":[]" & BingTail(200, "OK")
        Dim hash As UInteger = 2166136261UI
        For Each c In Encoding.UTF8.GetBytes(loc.ToLowerInvariant())
            hash = CUInt((CULng(hash Xor c) * 16777619UL) And &HFFFFFFFFUL)
        Next
        Dim lat = Math.Round(37 + 9 * (hash And &HFFFFUI) / 65536.0, 6), lon = Math.Round(7.5 + 10 * (hash >> 16) / 65536.0, 6)
        Dim name = loc.Replace("\", "\\").Replace("""", "\""")
        Dim pt = "[" & Num(lat) & "," & Num(lon) & "]"
        Return BingHead & "1,""resources"":[{""__type"":""Location:http:\/\/schemas.microsoft.com\/search\/local\/ws\/rest\/v1""," &
            """bbox"":[" & Num(lat - 0.05) & "," & Num(lon - 0.05) & "," & Num(lat + 0.05) & "," & Num(lon + 0.05) & "],""name"":""" & name & ", Italy""," &
            """point"":{""type"":""Point"",""coordinates"":" & pt & "},""address"":{""countryRegion"":""Italy"",""formattedAddress"":""" & name & ", Italy"",""locality"":""" & name & """}," &
            """confidence"":""High"",""entityType"":""PopulatedPlace"",""geocodePoints"":[{""type"":""Point"",""coordinates"":" & pt & ",""calculationMethod"":""Rooftop"",""usageTypes"":[""Display""]}]," &
            """matchCodes"":[""Good""]}]" & BingTail(200, "OK")
    End Function

    ''' <summary>
    ''' Elevation/List: points=lat,lon[,lat,lon...] in degrees; one whole-metre height each, from Height (sealevel,
    ''' the default) or Height + Geoid (heights=ellipsoid). Odd or unreadable points: 400 with no resources.
    ''' </summary>
    Private Shared Function BingElevation(q As Dictionary(Of String, String), ByRef status As String) As String
        Dim v = If(q.ContainsKey("points"), q("points"), "").Split(","c)
        Dim c(v.Length - 1) As Double
        Dim ok = v.Length Mod 2 = 0
        For i = 0 To v.Length - 1
            ok = ok AndAlso Double.TryParse(v(i), NumberStyles.Float, CultureInfo.InvariantCulture, c(i))
        Next
        If Not ok Then
            status = "400 Bad Request"
            Return BingHead & "0,""resources"":[]" & BingTail(400, "Bad Request")
        End If
        Dim ell = If(q.ContainsKey("heights"), q("heights"), "").Equals("ellipsoid", StringComparison.OrdinalIgnoreCase)
        Dim h As New List(Of String)
        For i = 0 To v.Length - 1 Step 2
            h.Add(Math.Round(Height(c(i), c(i + 1)) + If(ell, Geoid(c(i), c(i + 1)), 0)).ToString(CultureInfo.InvariantCulture))
        Next
        Return BingHead & "1,""resources"":[{""__type"":""ElevationData:http:\/\/schemas.microsoft.com\/search\/local\/ws\/rest\/v1""," &
            """elevations"":[" & String.Join(",", h) & "],""zoomLevel"":14}]" & BingTail(200, "OK")
    End Function
End Class
