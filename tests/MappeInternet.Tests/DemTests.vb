Imports System.IO
Imports System.IO.Compression
Imports Xunit
Imports MappeInternet

''' <summary>The DEM dialogs: TINITALY file choice (zip extracted) and the SRTM3 tile name.</summary>
Public Class DemTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets a fresh instance, so each gets its own folder under the temp path; the GUID
    ''' in "N" form has no hyphens, and Dispose removes the folder with everything the dialogs wrote
    ''' into it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "mi_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub TinitalyZipIsExtractedToItsTif()
        ' A TINITALY tile zip holds <name>/<name>.tif; its path here has '/' and mixed case.
        Dim src = Path.Combine(dir, "src", "W50060_s10")
        Directory.CreateDirectory(src)
        File.WriteAllBytes(Path.Combine(src, "W50060_s10.tif"), {73, 73, 42, 0})
        Dim zip = Path.Combine(dir, "Dati", "W50060_s10.zip")
        Directory.CreateDirectory(Path.GetDirectoryName(zip))
        ' Passing True for the base directory makes the entry W50060_s10/W50060_s10.tif, the
        ' folder-inside-zip layout the dialog must extract.
        ZipFile.CreateFromDirectory(src, zip, CompressionLevel.Fastest, True)
        Dim temp = Path.Combine(dir, "temp")
        Directory.CreateDirectory(temp)
        ' ShowDialog blocks until the dialog closes, so the steps are set up first; closing the
        ' form if it is still visible keeps the test from hanging.
        WmsTests.Steps(Sub(f)
                           WmsTests.Find(Of Label)(f, "LblFileDEM").Text = zip
                           WmsTests.Find(Of TextBox)(f, "TxtPassoX").Text = "10"
                           ' A comma decimal must come back as 20.5 in PassoY below.
                           WmsTests.Find(Of TextBox)(f, "TxtPassoY").Text = "20,5"
                           WmsTests.Find(Of Button)(f, "BtnElabDTM").PerformClick()
                           If f.Visible Then f.Close()
                       End Sub)
        Dim messages As New List(Of String)
        ' The guard collects any message box text, so the empty list below shows the processing
        ' raised none.
        Using f As New FrmTinIt With {.ThpTempDir = temp}, guard = WmsTests.CloseMessages(messages)
            f.ShowDialog()
            Assert.Empty(messages)
            Assert.False(f.Annulla)
            ' Separators are normalised to '/' so the comparison holds whichever separator FileDEM
            ' is built with; the tif must sit in a folder named after the zip inside ThpTempDir.
            Assert.Equal(Path.Combine(temp, "W50060_s10", "W50060_s10.tif"), f.FileDEM.Replace("\", "/"))
            Assert.True(File.Exists(f.FileDEM))
            Assert.Equal({10.0, 20.5}, {CDbl(f.PassoX), CDbl(f.PassoY)})
        End Using
    End Sub

    ''' <summary>The tile name pads latitude to 2 and longitude to 3 digits; closing clears FileHGT.</summary>
    <Theory>
    <InlineData("45", "9", "N45E009")>
    <InlineData("-5", "-73", "S05W073")>
    Public Sub SrtmTileNameFromDegrees(lat As String, lon As String, name As String)
        ' Both values are read inside the step, before btnClose, because closing clears FileHGT,
        ' as the last assertion checks.
        Dim shown As String = Nothing, hgt As String = Nothing
        WmsTests.Steps(Sub(f)
                           shown = WmsTests.Find(Of Label)(f, "LblFileHGT").Text
                           hgt = CType(f, frmSRTM3).FileHGT
                           WmsTests.Find(Of Button)(f, "btnClose").PerformClick()
                       End Sub)
        ' With lat "-5" and lon "-73", the negative signs give S and W, and the absolute values
        ' pad to 05 and 073, making S05W073.
        Using f As New frmSRTM3 With {.LatStri = lat, .LonStri = lon, .DrasanexTempDir = dir}
            f.ShowDialog()
            Assert.Equal(name & ".hgt.zip", shown)
            Assert.Equal(name & ".hgt", hgt)
            Assert.Equal("", f.FileHGT)
        End Using
    End Sub

    ''' <summary>An http server of the list, reached through http_proxy (the stand-in), gives the tile; it is unzipped.</summary>
    <Fact>
    Public Sub SrtmTileDownloadedThroughProxyAndUnzipped()
        Dim port As Integer
        Dim srv = WmsTests.StartStandIn(port)
        ' The old variable and proxy are kept so Finally can restore them; otherwise later tests
        ' would keep using this proxy.
        Dim oldEnv = Environment.GetEnvironmentVariable("http_proxy"), oldProxy = Net.WebRequest.DefaultWebProxy
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
        ' The system proxy is fetched again after the variable is set, so the default proxy points
        ' at the local server's port.
        Net.WebRequest.DefaultWebProxy = Net.WebRequest.GetSystemWebProxy()
        Try
            WmsTests.Steps(Sub(f)
                               WmsTests.Find(Of ComboBox)(f, "ListServer").SelectedIndex = 0
                               WmsTests.Find(Of TextBox)(f, "TxtNomeDEM").Text = "Prova"
                               WmsTests.Find(Of Button)(f, "btnDownload").PerformClick()
                           End Sub)
            Dim messages As New List(Of String)
            ' The 60-second timer closes the dialog, so a stalled download fails the test instead
            ' of blocking it.
            Using f As New frmSRTM3 With {.LatStri = "45", .LonStri = "9", .DrasanexTempDir = dir}, guard = WmsTests.CloseMessages(messages),
                  stopper As New Timer With {.Interval = 60000, .Enabled = True}
                AddHandler stopper.Tick, Sub() f.Close()
                f.ShowDialog()
                Assert.Equal("N45E009.hgt", f.FileHGT)
            End Using
            Dim hgt = File.ReadAllBytes(Path.Combine(dir, "N45E009.hgt"))
            ' 1201 x 1201 samples of two bytes each make 2,884,802 bytes.
            Assert.Equal(1201 * 1201 * 2, hgt.Length)
            ' Row 300, column 300 is 45.75 N 9.25 E: 1000 + 300 sin(2 pi 45.75) + 200 cos(2 pi 9.25) = 700 m, big-endian.
            Dim i = (300 * 1201 + 300) * 2
            Assert.Equal(700, hgt(i) * 256 + hgt(i + 1))
            ' After unzipping, only the .hgt file may remain.
            Assert.False(File.Exists(Path.Combine(dir, "N45E009.hgt.zip")))
        Finally
            Environment.SetEnvironmentVariable("http_proxy", oldEnv)
            Net.WebRequest.DefaultWebProxy = oldProxy
            srv.Stop()
        End Try
    End Sub
End Class
