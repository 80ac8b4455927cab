' Stand-in for the cadastral WMS server (and the internet check page) that 021_MappeInternet reads.
' It listens on 127.0.0.1 only and computes its answers from each request:
'   ?SERVICE=WMS&REQUEST=GetCapabilities  -> WMS_Capabilities 1.3.0 (service limits, GetMap address, layers, CRS, styles)
'   ?...&REQUEST=GetFeatureInfo&BBOX=...  -> HTML report of the parcel under the centre of BBOX
'   anything else                         -> a small page (the forms' "verifinternet" connectivity check)
' Parcels are a square grid of Passo units (metres for projected CRS, degrees/2000 for EPSG:4326/4258);
' the sheet (foglio) is the 1000-unit block. Run: mono mapserver.exe [port]  (default 8021).
Imports System.Globalization
Imports System.Net
Imports System.Text

Public Class WmsStandIn
    Public Shared ReadOnly Layers As String() = {"CP.CadastralParcel", "fabbricati", "strade", "acque", "province", "CP.CadastralZoning", "vestizioni", "codice_plla"}
    Private ReadOnly listener As New HttpListener()
    Public ReadOnly Property Url As String

    Public Sub New(port As Integer)
        Url = "http://127.0.0.1:" & port & "/wms"
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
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
        listener.Close()
    End Sub

    Private Sub Serve()
        Do While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch
                Return
            End Try
            Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each k As String In ctx.Request.QueryString.AllKeys
                If k IsNot Nothing Then q(k) = ctx.Request.QueryString(k)
            Next
            Dim req As String = If(q.ContainsKey("REQUEST"), q("REQUEST"), "")
            Dim body As String, type As String = "text/html"
            If req.Equals("GetCapabilities", StringComparison.OrdinalIgnoreCase) Then
                body = Capabilities() : type = "text/xml"
            ElseIf req.Equals("GetFeatureInfo", StringComparison.OrdinalIgnoreCase) Then
                body = FeatureInfo(q)
            Else
                body = "<html><head><title>WMS stand-in</title></head><body>ok</body></html>"
            End If
            Dim bytes = Encoding.UTF8.GetBytes(body)
            ctx.Response.ContentType = type
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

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
