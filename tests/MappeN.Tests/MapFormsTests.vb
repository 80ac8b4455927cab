Imports System.IO
Imports Xunit
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports MappeN

''' <summary>The map picker and the static-map export, driven as a user does.</summary>
Public Class MapFormsTests
    Implements IDisposable
    Private Const Deg As Double = Math.PI / 180
    ''' <summary>
    ''' GetTempFileName creates an empty file, so the setting names a page that exists locally.
    ''' Dispose removes the file.
    ''' </summary>
    Private ReadOnly page As String = Path.GetTempFileName()

    Public Sub New()
        TestHost.Init()
        ' The forms' internet check opens the page that this setting names: a local one here.
        SaveSetting("DrasanexN", "generale", "verifinternet", New Uri(page).AbsoluteUri)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteSetting("DrasanexN", "generale", "verifinternet")
        File.Delete(page)
    End Sub

    ''' <summary>Runs act on the first visible form of type T (once).</summary>
    Private Shared Sub WhenForm(Of T As Form)(act As Action(Of T))
        ' The timer stops before act runs, so windows that act opens do not trigger it again.
        ' Unlike the WMS Steps helper, the form is not closed here.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                If f Is Nothing Then Return
                                tm.Stop()
                                act(f)
                            End Sub
        tm.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True).First(), T)
    End Function

    <Fact>
    Public Sub PickerReturnsRadiansAndEllipsoidalHeight()
        Dim lat As Double = 1, lon As Double = 2
        Dim qt As Single = 3
        ' Cancel leaves the arguments alone.
        WhenForm(Of FrmCoordMappa)(Sub(f) Find(Of Button)(f, "BtnAnnulla").PerformClick())
        ' On cancel CoordinateDaMappa returns False and leaves its ByRef arguments at 1, 2 and 3.
        Assert.False(New ClsMappeN(TestHost.ResDir, Path.GetTempPath(), "", "").CoordinateDaMappa(lat, lon, qt))
        Assert.Equal({1.0, 2.0, 3.0}, {lat, lon, CDbl(qt)})
        Dim picked As PointLatLng
        WhenForm(Of FrmCoordMappa)(
            Sub(f)
                Dim map = Find(Of GMapControl)(f, "GMapControl")
                ' The click lands 20 px right of and 20 px above the map centre, and the same
                ' pixel is converted to picked for comparison.
                Dim x = map.Width \ 2 + 20, y = map.Height \ 2 - 20
                picked = map.FromLocalToLatLng(x, y)
                ' A left click on the map sets the point.
                GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(map, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
                Find(Of TextBox)(f, "TxtQuota").Text = "100"
                Find(Of Button)(f, "BtnConferma").PerformClick()
            End Sub)
        Assert.True(New ClsMappeN(TestHost.ResDir, Path.GetTempPath(), "", "").CoordinateDaMappa(lat, lon, qt))
        Assert.InRange(picked.Lat, 42.0, 44.0)
        Assert.InRange(picked.Lng, 12.5, 14.0)
        ' Latitude and longitude come back in radians.
        Assert.Equal(picked.Lat * Deg, lat, 12)
        Assert.Equal(picked.Lng * Deg, lon, 12)
        ' Height above sea level plus the grid's undulation there.
        Assert.Equal(100 + 48 + 1.5 * (picked.Lat - 41) - (picked.Lng - 11), qt, 2)
    End Sub

    <Fact>
    Public Sub ExportGivesImageScaleAndOrigin()
        Dim file = Path.Combine(Path.GetTempPath(), "mappen_test.png")
        ' A file left by an earlier run is removed, so only this export can satisfy the checks.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        ' GMap's RectLatLng takes the top-left corner, then the width in longitude and the height
        ' in latitude: 0.02° by 0.01°, with its top at 42.005.
        Dim area As New RectLatLng(42.005, 12.49, 0.02, 0.01)
        Dim frm As New FrmMappeN(42.0, 12.5, "kg", "kb", 41.995, 42.005, 12.49, 12.51, True)
        WhenForm(Of FrmMappeN)(
            Sub(f)
                Find(Of GMapControl)(f, "GMapControl").SelectedArea = area
                ' The MappaStatic handler is registered before BtnCreaMappa, so it catches the
                ' window that the click opens.
                WhenForm(Of MappaStatic)(
                    Sub(s)
                        Find(Of NumericUpDown)(s, "NumZoom").Value = 16
                        Find(Of TextBox)(s, "TxtFile").Text = file
                        Find(Of Button)(s, "BtnSalva").PerformClick()
                    End Sub)
                Find(Of Button)(f, "BtnCreaMappa").PerformClick()
            End Sub)
        frm.ShowDialog()
        frm.Dispose()
        Assert.Equal(file, frm.FileRas)
        ' The origin is the selected area's top-left corner.
        Assert.Equal(42.005, frm.OrigLat, 9)
        Assert.Equal(12.49, frm.OrigLng, 9)
        Using img = Image.FromFile(file)
            ' 0.02° of longitude at zoom 16 is 0.02/360 of 256·2^16 pixels.
            Assert.Equal(CInt(Math.Round(0.02 / 360 * 256 * 65536)), img.Width)
            ' Metres per pixel: the ground resolution of the map at that zoom and latitude.
            Dim res = 2 * Math.PI * 6378137 * Math.Cos(42 * Deg) / (256 * 65536)
            Assert.InRange(frm.ScaleX, res * 0.995, res * 1.005)
            Assert.InRange(frm.ScaleY, res * 0.995, res * 1.005)
            ' The 0.01° of latitude spans about 1110 m, so pixel height times ScaleY must fall
            ' near that.
            Assert.InRange(frm.ScaleY * img.Height, 1100.0, 1120.0)
        End Using
    End Sub
End Class
