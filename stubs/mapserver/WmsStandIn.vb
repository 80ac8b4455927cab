' Stand-in for the cadastral WMS server (and the internet check page) that 021_MappeInternet reads.
' It listens on 127.0.0.1 only and computes its answers from each request:
'   ?SERVICE=WMS&REQUEST=GetCapabilities  -> WMS_Capabilities 1.3.0 (service limits, GetMap address, layers, CRS, styles)
'   ?...&REQUEST=GetFeatureInfo&BBOX=...  -> HTML report of the parcel under the centre of BBOX
'   .../NxxEyyy.hgt.zip                   -> SRTM3 tile zip holding NxxEyyy.hgt: 1201x1201 big-endian Int16
'                                            heights computed from each cell's lat/lon
'   anything else                         -> a small page (the forms' "verifinternet" connectivity check)
' It also answers as an http proxy (absolute URI in the request line): the SRTM3 dialogs' fixed http hosts
' reach it with http_proxy=http://127.0.0.1:port; other proxied hosts or paths get 404.
' Parcels are a square grid of Passo units (metres for projected CRS, degrees/2000 for EPSG:4326/4258);
' the sheet (foglio) is the 1000-unit block. Run: mono mapserver.exe [port]  (default 8021).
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
        Dim proxied = Not (u.Host = "127.0.0.1" OrElse u.Host = "localhost")
        Dim tile = Regex.Match(u.AbsolutePath, "([NS])(\d{2})([EW])(\d{3})\.hgt\.zip$", RegexOptions.IgnoreCase)
        If tile.Success AndAlso (Not proxied OrElse SrtmHosts.Contains(u.Host.ToLowerInvariant())) Then
            type = "application/zip"
            Dim lat = CInt(tile.Groups(2).Value) * If(tile.Groups(1).Value.ToUpperInvariant() = "S", -1, 1)
            Dim lon = CInt(tile.Groups(4).Value) * If(tile.Groups(3).Value.ToUpperInvariant() = "W", -1, 1)
            Return SrtmTile(tile.Value.Substring(0, 7).ToUpperInvariant(), lat, lon)
        End If
        If proxied Then
            status = "404 Not Found"
            Return Encoding.UTF8.GetBytes("<html><body>not found</body></html>")
        End If
        Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each kv In u.Query.TrimStart("?"c).Split("&"c)
            Dim i = kv.IndexOf("="c)
            If i > 0 Then q(Unescape(kv.Substring(0, i))) = Unescape(kv.Substring(i + 1))
        Next
        Dim req As String = If(q.ContainsKey("REQUEST"), q("REQUEST"), "")
        Dim body As String
        If req.Equals("GetCapabilities", StringComparison.OrdinalIgnoreCase) Then
            body = Capabilities() : type = "text/xml"
        ElseIf req.Equals("GetFeatureInfo", StringComparison.OrdinalIgnoreCase) Then
            body = FeatureInfo(q)
        Else
            body = "<html><head><title>WMS stand-in</title></head><body>ok</body></html>"
        End If
        Return Encoding.UTF8.GetBytes(body)
    End Function

    Private Shared Function Unescape(s As String) As String
        Return Uri.UnescapeDataString(s.Replace("+", " "))
    End Function

    ''' <summary>
    ''' The SRTM3 tile whose south-west corner is lat/lon: 1201 rows from north to south, 1201 columns from west
    ''' to east, 3" apart, height 1000 + 300 sin(2 pi lat) + 200 cos(2 pi lon) metres, zipped as name.hgt.
    ''' </summary>
    Public Shared Function SrtmTile(name As String, lat As Integer, lon As Integer) As Byte()
        Dim hgt(1201 * 1201 * 2 - 1) As Byte
        For row = 0 To 1200
            For col = 0 To 1200
                Dim h = CShort(Math.Round(1000 + 300 * Math.Sin(2 * Math.PI * (lat + 1 - row / 1200.0)) + 200 * Math.Cos(2 * Math.PI * (lon + col / 1200.0))))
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

    ''' <summary>The parcel under the BBOX centre: sheet = 1000-unit block, parcel = grid cell inside it.</summary>
    Private Function FeatureInfo(q As Dictionary(Of String, String)) As String
        Dim v = If(q.ContainsKey("BBOX"), q("BBOX"), "").Split(","c)
        If v.Length <> 4 Then Return "<html><head><title>Errore</title></head><body>BBOX mancante</body></html>"
        Dim b = v.Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
        Dim crs = If(q.ContainsKey("CRS"), q("CRS"), If(q.ContainsKey("SRS"), q("SRS"), ""))
        Dim unit As Double = If(crs = "EPSG:4326" OrElse crs = "EPSG:4258", 1 / 2000.0, 1.0)
        Dim x = (b(0) + b(2)) / 2 / unit, y = (b(1) + b(3)) / 2 / unit
        Dim foglio = (CLng(Math.Floor(x / 1000)) Mod 100) * 100 + CLng(Math.Floor(y / 1000)) Mod 100 + 1
        Dim particella = CLng(Math.Floor((x Mod 1000) / 50)) + CLng(Math.Floor((y Mod 1000) / 50)) * 20 + 1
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
End Class
