Imports System.IO
Imports Xunit
Imports MappeN

''' <summary>Lat/long added from a TAF-WGS84 file, missing lat/long computed, and the sexagesimal text stored in lat/longi.</summary>
Public Class LatLongTests
    Implements IDisposable
    ''' <summary>
    ''' NewWorkDir fills res and tmp through ByRef parameters: the copied archive folder and an
    ''' empty temp folder.
    ''' </summary>
    Private res, tmp As String
    Private ReadOnly work As String

    Public Sub New()
        TestHost.Init()
        ' Each test runs on its own copy of the archive, so database changes made in one test
        ' never reach another.
        work = NewWorkDir(res, tmp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes res and tmp with the work folder.
        Directory.Delete(work, True)
    End Sub

    <Fact>
    Public Sub RadToDegTextParsesBackThroughDegToRad()
        Dim c As New CalcGPS()
        ' The second argument is the number of decimals for seconds: 45.466° gives 0.466×60 =
        ' 27.96′, then 0.96×60 = 57.60″.
        Assert.Equal("45°27'57.60""", c.RadToDeg(45.466 * Math.PI / 180, 2))
        ' The minus sign comes before the degrees even when the degrees are 0: −0.5° becomes
        ' -0°30'0.000".
        Assert.Equal("-0°30'0.000""", c.RadToDeg(-0.5 * Math.PI / 180, 3))
        ' Seconds that round up to 60 carry into minutes and degrees.
        Assert.Equal("11°0'0.00""", c.RadToDeg((10 + 59 / 60.0 + 59.999 / 3600) * Math.PI / 180, 2))
        For Each deg In {45.4642, -12.3456789, 179.99999, 0.0001}
            ' Each angle goes to text with three decimals of seconds and back, then is compared to
            ' the original radians at 9 decimal places.
            Assert.Equal(deg * Math.PI / 180, c.DegToRad(c.RadToDeg(deg * Math.PI / 180, 3)), 9)
        Next
    End Sub

    <Fact>
    Public Sub ComputesMissingLatLongFromTheSimilarityFit()
        ' A001: PF01-PF04 have lat/long, PF05 and PF06 only plane coordinates (a rotated UTM frame).
        RunArchive(res, tmp, 4, Sub(f)
                                    ' The input box is accepted with its default value, and the
                                    ' message that follows is closed. Both are queued before the
                                    ' menu click, because the click opens them modally and blocks.
                                    WhenForm(Function(x) TypeOf x Is EvreRia.ZalvoroInputBoxForm, Sub(x) CType(x, EvreRia.ZalvoroInputBoxForm).AcceptButton.PerformClick())
                                    CloseNextMessage()
                                    ' Item also searches drop-down items, so a menu entry nested
                                    ' under a toolbar button is found.
                                    Item(Find(Of ToolStrip)(f, "TbGestArch"), "MnuLatLongManca").PerformClick()
                                    ' Closing the archive window lets RunArchive return, so the
                                    ' database can then be queried.
                                    f.Close()
                                End Sub)
        ' Query joins each row's columns with '|', so each expected string is
        ' nome|lat|longi|qt|datum.
        Assert.Equal({"PF05/0010/A001|45°27'57.60""|9°11'7.80""|0.00|WGS84", "PF06/0010/A001|45°27'39.60""|9°11'42.00""|0.00|WGS84"},
                     Query(res, "SELECT nome,lat,longi,qt,datum FROM A001 WHERE nome IN ('PF05/0010/A001','PF06/0010/A001')"))
    End Sub

    <Fact>
    Public Sub FewerThanFourKnownPointsComputeNothing()
        Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(res, "ArchPunti.db"))
            cn.Open()
            ' Clearing PF04 leaves three points with lat/long, one fewer than the four the fit
            ' needs.
            Using cmd As New System.Data.SQLite.SQLiteCommand("UPDATE A001 SET lat=NULL, longi=NULL WHERE nome='PF04/0010/A001'", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        RunArchive(res, tmp, 4, Sub(f)
                                    WhenForm(Function(x) TypeOf x Is EvreRia.ZalvoroInputBoxForm, Sub(x) CType(x, EvreRia.ZalvoroInputBoxForm).AcceptButton.PerformClick())
                                    CloseNextMessage()
                                    Item(Find(Of ToolStrip)(f, "TbGestArch"), "MnuLatLongManca").PerformClick()
                                    f.Close()
                                End Sub)
        ' PF04, PF05 and PF06 all stay NULL: nothing was computed.
        Assert.Equal(3, Query(res, "SELECT nome FROM A001 WHERE lat IS NULL").Count)
    End Sub

    <Fact>
    Public Sub AddsLatLongFromATafWgs84File()
        ' The file is placed in the archive's Taf folder, which is where frmTAFWGS84's list shows
        ' it.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "examples", "wgs84_A001.txt"), Path.Combine(res, "Taf", "wgs84_A001.txt"))
        RunArchive(res, tmp, 4, Sub(f)
                                    WhenForm(Function(x) TypeOf x Is frmTAFWGS84, Sub(x)
                                                                                     Find(Of ListBox)(x, "ListFile").SelectedItem = "wgs84_A001.txt"
                                                                                     Find(Of Button)(x, "BtnOk").PerformClick()
                                                                                 End Sub)
                                    Item(Find(Of ToolStrip)(f, "TbGestArch"), "MnuLatLongWEB").PerformClick()
                                    f.Close()
                                End Sub)
        ' Only names of this archive are used; "," is read as the decimal mark.
        Assert.Equal({"PF05/0010/A001|45°27'57.60""|9°11'7.80""", "PF06/0010/A001|45°27'39.60""|9°11'42.00"""},
                     Query(res, "SELECT nome,lat,longi FROM A001 WHERE nome IN ('PF05/0010/A001','PF06/0010/A001')"))
    End Sub
End Class
