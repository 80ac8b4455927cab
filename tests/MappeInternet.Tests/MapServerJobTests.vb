Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Xunit
Imports MappeInternet
Imports MapServer

''' <summary>J6 on the Bing map: the place search and the heights come from the Bing REST service, reached as the program's fixed http host through the map-server stand-in as proxy.</summary>
Public Class MapServerJobTests
    Implements IDisposable
    Private ReadOnly srv As WmsStandIn
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "mi_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldProxy As IWebProxy = WebRequest.DefaultWebProxy

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(dir)
        Dim common = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "DrasanexN")
        If Not Directory.Exists(Path.Combine(common, "Maps")) Then
            Directory.CreateDirectory(common)
            Process.Start("ln", "-s """ & Path.Combine(TestHost.ResDir, "DrasanexN", "Maps") & """ """ & Path.Combine(common, "Maps") & """").WaitForExit()
        End If
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        srv = New WmsStandIn(port)
        srv.Start()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WebRequest.DefaultWebProxy = oldProxy
        srv.Stop()
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub CoordinateFromBingMap()
        Dim c As New cls_mappe(TestHost.ResDir, dir, "")
        c.SetProp(1, 0)
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of TabControl)(f, "TabMappe").SelectedIndex = 1
                                WmsTests.Find(Of TextBox)(f, "TxtLocBing").Text = "Perugia"
                                WmsTests.Find(Of Button)(f, "BtnFindLocBing").PerformClick()
                                Dim map = WmsTests.Find(Of Control)(f, "webViewBing")
                                For Each n In {"OnMouseDown", "OnMouseUp"}
                                    GetType(Control).GetMethod(n, BindingFlags.NonPublic Or BindingFlags.Instance).
                                        Invoke(map, {New MouseEventArgs(MouseButtons.Left, 1, map.Width \ 2, map.Height \ 2, 0)})
                                Next
                                WmsTests.Find(Of Button)(f, "PosizGoogle").PerformClick()
                                WmsTests.Find(Of Button)(f, "BtnEsp").PerformClick()
                            End Sub)
        Dim la, lo As Double, h As Single
        Dim messages As New List(Of String)
        Using WmsTests.CloseMessages(messages)
            Assert.True(c.CoordinateDaMappa(Path.Combine(TestHost.ResDir, "Grids", "grid_it.e08"), la, lo, h))
        End Using
        Assert.Empty(messages)
        la = la * 180 / Math.PI : lo = lo * 180 / Math.PI
        ' The map was moved to where the location service puts Perugia, and the centre clicked.
        Dim found = Regex.Match(New WebClient().DownloadString("http://dev.virtualearth.net/REST/v1/Locations?countryRegion=IT&locality=Perugia&key="),
                                """coordinates"":\[([-\d.]+),([-\d.]+)\]")
        Assert.InRange(la - Double.Parse(found.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), -0.0001, 0.0001)
        Assert.InRange(lo - Double.Parse(found.Groups(2).Value, Globalization.CultureInfo.InvariantCulture), -0.0001, 0.0001)
        ' The exported height is the service's ellipsoidal elevation (whole metres).
        Assert.InRange(h - (WmsStandIn.Height(la, lo) + WmsStandIn.Geoid(la, lo)), -0.51, 0.51)
    End Sub
End Class
