Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Xunit
Imports MappeInternet
Imports MapServer

''' <summary>
''' The map dialogs on the shipped map pages, as a user works them: the internet check and the Bing
''' services go through the map-server stand-in as the http proxy, the clicks land on the map control.
''' </summary>
Public Class MapPageTests
    Implements IDisposable
    Private ReadOnly srv As WmsStandIn
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "mi_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldProxy As IWebProxy = WebRequest.DefaultWebProxy
    Private Const Lat As Double = 42.3, Lon As Double = 12.4

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(dir)
        ' The pages are read from CommonApplicationData\DrasanexN\Maps (/usr/share under Mono).
        Dim common = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "DrasanexN")
        If Not Directory.Exists(Path.Combine(common, "Maps")) Then
            Directory.CreateDirectory(common)
            Process.Start("ln", "-s """ & Path.Combine(TestHost.ResDir, "DrasanexN", "Maps") & """ """ & Path.Combine(common, "Maps") & """").WaitForExit()
        End If
        Dim port As Integer
        srv = WmsTests.StartStandIn(port)
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WebRequest.DefaultWebProxy = oldProxy
        srv.Stop()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>A mouse press and release on the control at (x, y), released at (x2, y2) when given.</summary>
    Private Shared Sub MouseAt(c As Control, x As Integer, y As Integer, Optional x2 As Integer = -1, Optional y2 As Integer = -1)
        Dim handler = Function(n As String) GetType(Control).GetMethod(n, BindingFlags.NonPublic Or BindingFlags.Instance)
        handler("OnMouseDown").Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        handler("OnMouseUp").Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, If(x2 < 0, x, x2), If(y2 < 0, y, y2), 0)})
    End Sub

    Private Shared Sub Near(expected As Double, actual As Double, tolerance As Double)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    Private Shared Function Centre(map As Control) As Point
        Return New Point(map.Width \ 2, map.Height \ 2)
    End Function

    Private Shared Function Geoid(latDeg As Double, lonDeg As Double) As Double
        Dim g As New MappeN.CalcGPS(TestHost.ResDir)
        Assert.True(g.CaricaGrigliaEGM2008(True))
        Return g.OndulazioneEGM2008(latDeg * Math.PI / 180, lonDeg * Math.PI / 180, False)
    End Function

    ''' <summary>The point clicked on the Google map comes back in radians with its ellipsoidal height; in the geoid
    ''' grid's last row, past its last node, with its map height and a warning.</summary>
    <Theory>
    <InlineData(Lat, Lon, 0)>
    <InlineData(44.01, Lon, 1)>
    Public Sub CoordinateFromMapClick(pLat As Double, pLon As Double, warnings As Integer)
        Dim c As New cls_mappe(TestHost.ResDir, dir, "")
        c.SetProp(1, 0)
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of TextBox)(f, "TxtLocGoogle").Text = pLat & ", " & pLon
                                WmsTests.Find(Of Button)(f, "BtnFinLocGoogle").PerformClick()
                                Dim map = WmsTests.Find(Of Control)(f, "webViewGoogle")
                                MouseAt(map, Centre(map).X, Centre(map).Y)
                                WmsTests.Find(Of Button)(f, "PosizGoogle").PerformClick()
                                WmsTests.Find(Of Button)(f, "BtnEsp").PerformClick()
                                If f.Visible Then f.Close()
                            End Sub)
        Dim la, lo As Double, h As Single
        Dim messages As New List(Of String)
        Using WmsTests.CloseMessages(messages)
            Assert.True(c.CoordinateDaMappa(Path.Combine(TestHost.ResDir, "Grids", "grid_it.e08"), la, lo, h))
        End Using
        Assert.Equal(warnings, messages.Count)
        la = la * 180 / Math.PI : lo = lo * 180 / Math.PI
        Assert.Equal(pLat, la, 4)
        Assert.Equal(pLon, lo, 4)
        Dim ground = WmsStandIn.Height(la, lo)
        ' Outside the grid Geoid gives 0.
        Near(ground + Geoid(la, lo), h, 0.01)
    End Sub

    ''' <summary>From Google Earth (016's ge_exe, its own process): the point comes back and the host's window gets the focus.</summary>
    <Fact>
    Public Sub CoordinateFromGoogleEarth()
        ' ge_exe's two buttons are pressed through X.
        Dim press = Sub(b As String) Process.Start("timeout", "60 xdotool search --sync --onlyvisible --name ""^" & b & "$"" mousemove --window %1 5 5 click 1").WaitForExit()
        Dim buttons = Task.Run(Sub()
                                   press("Leggi coordinate")
                                   press("Esporta")
                               End Sub)
        Dim out As New StringWriter, old = Console.Out
        Console.SetOut(out)
        Try
            Assert.Equal(0, Start.Program.Run({"MappeInternet.cls_mappe", TestHost.ResDir, dir, "", "SetProp", "1", "1", "+",
                                               "CoordinateDaMappa", Path.Combine(TestHost.ResDir, "Grids", "grid_it.e08"), "0", "0", "0"}))
        Finally
            Console.SetOut(old)
        End Try
        buttons.Wait()
        Assert.Contains("Result: True", out.ToString())
        Assert.Matches("LatP: 0\.\d+", out.ToString())
    End Sub

    ''' <summary>A point captured on Google (page height + EGM2008) and two on Bing (REST heights), the last deleted, exported 1-based.</summary>
    <Fact>
    Public Sub PointsCapturedOnBothMaps()
        Dim log As New List(Of String)
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of TextBox)(f, "TxtLocGoogle").Text = Lat & ", " & Lon
                                WmsTests.Find(Of Button)(f, "BtnFinLocGoogle").PerformClick()
                                Dim map = WmsTests.Find(Of Control)(f, "webViewGoogle")
                                MouseAt(map, Centre(map).X, Centre(map).Y)
                                WmsTests.Find(Of TextBox)(f, "TxtNomeGogle").Text = "P1"
                                WmsTests.Find(Of Button)(f, "PosizGoogle").PerformClick()
                                log.Add(WmsTests.Find(Of TextBox)(f, "TxtNomeBing").Text)
                                WmsTests.Find(Of TabControl)(f, "TabMappe").SelectedIndex = 1
                                WmsTests.Find(Of TextBox)(f, "TxtLocBing").Text = "Perugia"
                                WmsTests.Find(Of Button)(f, "BtnFindLocBing").PerformClick()
                                Dim bing = WmsTests.Find(Of Control)(f, "webViewBing")
                                MouseAt(bing, Centre(bing).X + 40, Centre(bing).Y)
                                WmsTests.Find(Of Button)(f, "PosizBing").PerformClick()
                                WmsTests.Find(Of Button)(f, "PosizBing").PerformClick()
                                WmsTests.Find(Of TabControl)(f, "TabMappe").SelectedIndex = 2
                                ' Only the last row (P3) clicked, then Cancella punti: that row alone goes.
                                Dim grid = WmsTests.Find(Of DataGridView)(f, "GridMisLatLong")
                                grid.CurrentCell = grid("nome", 2)
                                grid.ClearSelection()
                                grid("nome", 2).Selected = True
                                WmsTests.Steps(Sub(m) WmsTests.Press(m, "Yes", "Sì"))
                                WmsTests.Find(Of Button)(f, "BtnCancRow").PerformClick()
                                log.Add(grid.RowCount.ToString())
                                WmsTests.Find(Of Button)(f, "BtnEsp").PerformClick()
                                If f.Visible Then f.Close()
                            End Sub)
        Using f As New FrmRilMap(TestHost.ResDir, dir, "")
            f.ShowDialog()
            Assert.Equal({"P2", "2"}, log)
            Assert.False(f.Annulla)
            Assert.Equal({Nothing, "P1", "P2"}, f.NomiPti)
            Dim la1 = f.LatPti(1) * 180 / Math.PI, lo1 = f.LonPti(1) * 180 / Math.PI
            Assert.Equal(Lat, la1, 4)
            Assert.Equal(Lon, lo1, 4)
            Dim ground = WmsStandIn.Height(la1, lo1)
            Near(ground + Geoid(la1, lo1), f.QtPti(1), 0.01)
            ' The Bing point: east of the found place, its ellipsoidal height from the REST elevation service.
            Dim la2 = f.LatPti(2) * 180 / Math.PI, lo2 = f.LonPti(2) * 180 / Math.PI
            Assert.True(lo2 > 0 AndAlso la2 > 0)
            Near(WmsStandIn.Height(la2, lo2) + WmsStandIn.Geoid(la2, lo2), f.QtPti(2), 0.5)
            Assert.Equal("Punto mappa Bing", f.DescrPti(2))
        End Using
    End Sub

    ''' <summary>A scan of the area round the survey gives the sea-level heights of all grid nodes, none missing:
    ''' 5 x 5 cells, and 35 x 10 cells, whose summed steps end just past the last column and row.</summary>
    <Theory>
    <InlineData(0, 0)>
    <InlineData(6, 1)>
    Public Sub DtmGridOfMapHeights(eastIndex As Integer, northIndex As Integer)
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of ComboBox)(f, "GridEstOvest").SelectedIndex = eastIndex
                                WmsTests.Find(Of ComboBox)(f, "GridNordSud").SelectedIndex = northIndex
                                WmsTests.Find(Of Button)(f, "BtnZoomRil").PerformClick()
                                WmsTests.Find(Of Button)(f, "BtnDTM").PerformClick()
                                If f.Visible Then f.Close()
                            End Sub)
        Using f As New frmDTM_maps(TestHost.ResDir, dir, "", Lat * Math.PI / 180, Lon * Math.PI / 180)
            f.ShowDialog()
            Assert.True(f.DTM_ok)
            Assert.Equal(1S, f.SistRif)
            Assert.Equal({5 * (eastIndex + 1), 5 * (northIndex + 1)}, {CInt(f.PassoE), CInt(f.PassoN)})
            For i = 1 To f.PassoN + 1
                For j = 1 To f.PassoE + 1
                    Dim la = f.LatRad(i, j) * 180 / Math.PI, lo = f.LonRad(i, j) * 180 / Math.PI
                    Assert.InRange(la, Lat - 0.01, Lat + 0.01)
                    Assert.InRange(lo, Lon - 0.01, Lon + 0.01)
                    Near(WmsStandIn.Height(la, lo), f.QtSLM(i, j), 0.01)
                Next
            Next
            ' Rows go north, columns east.
            Assert.True(f.LatRad(6, 1) > f.LatRad(1, 1) AndAlso f.LonRad(1, 6) > f.LonRad(1, 1))
        End Using
    End Sub

    ''' <summary>After a point named without digits, the next name proposed is that name numbered 1.</summary>
    <Fact>
    Public Sub NextNameAfterNameWithoutDigits()
        Dim proposed As String = Nothing
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of TextBox)(f, "TxtLocGoogle").Text = Lat & ", " & Lon
                                WmsTests.Find(Of Button)(f, "BtnFinLocGoogle").PerformClick()
                                Dim map = WmsTests.Find(Of Control)(f, "webViewGoogle")
                                MouseAt(map, Centre(map).X, Centre(map).Y)
                                WmsTests.Find(Of TextBox)(f, "TxtNomeGogle").Text = "Casa"
                                WmsTests.Find(Of Button)(f, "PosizGoogle").PerformClick()
                                proposed = WmsTests.Find(Of TextBox)(f, "TxtNomeGogle").Text
                                f.Close()
                            End Sub)
        Using f As New FrmRilMap(TestHost.ResDir, dir, "")
            f.ShowDialog()
        End Using
        Assert.Equal("Casa1", proposed)
    End Sub

    ''' <summary>A line and a circle drawn on the map are exported to dismapgoog.tmp.</summary>
    <Fact>
    Public Sub DrawnShapesExported()
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of Button)(f, "BtnZoomRil").PerformClick()
                                Dim map = WmsTests.Find(Of Control)(f, "webViewGoogle")
                                Dim tools = map.Controls.OfType(Of ToolStrip)().Single()
                                Dim c = Centre(map)
                                tools.Items.Cast(Of ToolStripItem)().Single(Function(t) t.Text = "polyline").PerformClick()
                                MouseAt(map, c.X - 100, c.Y)
                                MouseAt(map, c.X, c.Y - 50)
                                MouseAt(map, c.X + 100, c.Y)
                                GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                                    Invoke(map, {New MouseEventArgs(MouseButtons.Left, 2, c.X + 100, c.Y, 0)})
                                tools.Items.Cast(Of ToolStripItem)().Single(Function(t) t.Text = "circle").PerformClick()
                                MouseAt(map, c.X, c.Y + 50, c.X + 30, c.Y + 50)
                                WmsTests.Find(Of Button)(f, "BtnFindCAD").PerformClick()
                                If f.Visible Then f.Close()
                            End Sub)
        Using f As New frmDisMap(TestHost.ResDir, dir, "") With {.LatC = Lat * Math.PI / 180, .LonC = Lon * Math.PI / 180}
            f.ShowDialog()
        End Using
        Dim lines = File.ReadAllLines(Path.Combine(dir, "dismapgoog.tmp"))
        Assert.Equal(6, lines.Length)
        Assert.Equal({"[polyline]", "1"}, lines.Take(2))
        Assert.Equal(3, lines(2).Split(";"c).Length)
        Assert.Equal({"[circle]", "1"}, lines.Skip(3).Take(2))
        Dim circle = lines(5).Split(";"c)
        Dim centreLat = Double.Parse(circle(0).Split(","c)(0), Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(centreLat, Lat - 0.01, Lat)
        ' 30 px at zoom 18 is about 13.2 m at this latitude (0.44 m a pixel).
        Assert.InRange(Double.Parse(circle(1), Globalization.CultureInfo.InvariantCulture), 12.5, 14.0)
    End Sub

    ''' <summary>Each map window is made from the start, although the browser environment comes back through the
    ''' window thread's message queue (its own process: a hang must not stop the other tests).</summary>
    <Theory>
    <InlineData("frmDisMap", "")>
    <InlineData("FrmRilMap", "")>
    <InlineData("frmDTM_maps", " 0.7382742 0.2164208")>
    <InlineData("frm_CoordMap", "")>
    Public Sub MapWindowMadeWhileBrowserStarts(cls As String, more As String)
        Dim args = "Start.exe MappeInternet." & cls & " """ & TestHost.ResDir & """ """ & dir & """ """"" & more & " Dispose"
        Using p = Process.Start(New ProcessStartInfo("mono", args) With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
            Dim made = p.WaitForExit(30000)
            If Not made Then p.Kill()
            Assert.True(made)
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub CoordinateFromBingMap()
        ' On the Bing tab: the place search and the heights come from the Bing REST service, the
        ' program's fixed http host reached through the map-server stand-in as proxy.
        Dim c As New cls_mappe(TestHost.ResDir, dir, "")
        c.SetProp(1, 0)
        TestHost.OnNextForm(Sub(f)
                                WmsTests.Find(Of TabControl)(f, "TabMappe").SelectedIndex = 1
                                WmsTests.Find(Of TextBox)(f, "TxtLocBing").Text = "Perugia"
                                WmsTests.Find(Of Button)(f, "BtnFindLocBing").PerformClick()
                                Dim map = WmsTests.Find(Of Control)(f, "webViewBing")
                                MouseAt(map, Centre(map).X, Centre(map).Y)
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
