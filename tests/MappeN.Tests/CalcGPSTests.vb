Imports Xunit
Imports MappeN

''' <summary>The geodesy helpers against points computed independently.</summary>
Public Class CalcGPSTests
    ''' <summary>
    ''' Factor from degrees to radians; every CalcGPS angle here is in radians.
    ''' </summary>
    Private Const Deg As Double = Math.PI / 180

    Public Sub New()
        TestHost.Init()
    End Sub

    <Fact>
    Public Sub UtmMatchesKnownPointsInEachDatumAndInverts()
        ' Built with the resource folder, which the EGM2008 grid test needs; the geocentric test
        ' uses the parameterless constructor.
        Dim calc As New CalcGPS(TestHost.ResDir)
        Dim e, n As Double
        ' Six-degree UTM zones: 12.5°E lies in 12–18°, zone 33, and 9°E lies in 6–12°, zone 32.
        Assert.Equal(33S, calc.DeterminaFuso(12.5 * Deg))
        Assert.Equal(32S, calc.DeterminaFuso(9 * Deg))
        ' 42°N 12.5°E, zone 33: WGS84, Hayford and Bessel (reference values from the Krüger series).
        calc.GeograficheToUTM(42 * Deg, 12.5 * Deg, e, n, 3, 33)
        ' Datum codes as used here: 3 is WGS84, 2 Hayford and 4 Bessel, and 1 is Gauss-Boaga,
        ' which takes zone 32 for its west zone.
        Assert.Equal(292948.962, e, 2)
        Assert.Equal(4652799.807, n, 2)
        calc.GeograficheToUTM(42 * Deg, 12.5 * Deg, e, n, 2, 33)
        Assert.Equal(292939.498, e, 2)
        Assert.Equal(4652882.324, n, 2)
        calc.GeograficheToUTM(42 * Deg, 12.5 * Deg, e, n, 4, 33)
        ' The Bessel point is checked to one decimal only.
        Assert.Equal(292973.91, e, 1)
        Assert.Equal(4652331.221, n, 1)
        ' Gauss-Boaga west zone: 9°E lies on its central meridian, false easting 1500000.
        calc.GeograficheToUTM(45 * Deg, 9 * Deg, e, n, 1, 32)
        Assert.Equal(1500000.0, e, 3)
        Assert.Equal(4983043.122, n, 2)
        ' Each datum must map forward and back to the same point. Seven decimals of a radian leave
        ' a few decimetres on the ground.
        For Each datum As Short In {1S, 2S, 3S, 4S}
            Dim fuso As Short = If(datum = 1, 32S, 33S)
            Dim lat, lon As Double
            calc.GeograficheToUTM(43.2 * Deg, 11.7 * Deg, e, n, datum, fuso)
            calc.UTMToGeografiche(e, n, lat, lon, datum, fuso)
            Assert.Equal(43.2 * Deg, lat, 7)
            Assert.Equal(11.7 * Deg, lon, 7)
        Next
    End Sub

    <Fact>
    Public Sub GeocentricRoundTripAndSexagesimalText()
        Dim calc As New CalcGPS()
        Dim x, y, z, lat, lon, h As Double
        ' A point 100 m above the WGS84 ellipsoid (datum 3).
        calc.GeograficheToGeocentriche(42 * Deg, 12.5 * Deg, 100, 3, x, y, z)
        Assert.Equal(4634548.691, x, 2)
        Assert.Equal(1027454.709, y, 2)
        Assert.Equal(4245670.749, z, 2)
        calc.GeocentricheToGeografiche(x, y, z, 3, lat, lon, h)
        Assert.Equal(42 * Deg, lat, 9)
        Assert.Equal(12.5 * Deg, lon, 12)
        Assert.Equal(100.0, h, 2)
        ' DegToRad parses the degree, minute and second symbols and accepts a comma as the decimal
        ' separator. A leading minus negates the whole value, even when degrees are 0, so "-0°30'"
        ' gives -0.5°.
        Assert.Equal(42.5 * Deg, calc.DegToRad("42°30'00"""), 12)
        Assert.Equal(-(12 + 15 / 60.0 + 30.5 / 3600) * Deg, calc.DegToRad("-12°15'30,5"""), 12)
        Assert.Equal(-0.5 * Deg, calc.DegToRad("-0°30'"), 12)
        Assert.Equal(0.0, calc.DegToRad("45°"))
    End Sub

    <Fact>
    Public Sub UndulationFromTheShippedGrid()
        Dim calc As New CalcGPS(TestHost.ResDir)
        Dim fuori As Boolean
        ' The grid must load before any undulation is asked for.
        Assert.True(calc.CaricaGrigliaEGM2008(False))
        ' The shipped grid (41-44°N, 11-14°E, 2' step) holds N = 48 + 1.5(lat-41) - (lon-11), so
        ' the bilinear value is that plane.
        Assert.Equal(48.0, calc.OndulazioneEGM2008(42 * Deg, 12.5 * Deg, fuori), 3)
        Assert.False(fuori)
        ' This point lies between grid nodes, so the interpolation itself is tested.
        Dim lat = 42.0803, lon = 12.5216
        Assert.Equal(48 + 1.5 * (lat - 41) - (lon - 11), calc.OndulazioneEGM2008(lat * Deg, lon * Deg, fuori), 3)
        ' 45°N is north of the grid's 44° limit: the value is 0 and fuori is set.
        Assert.Equal(0.0F, calc.OndulazioneEGM2008(45 * Deg, 12.5 * Deg, fuori))
        Assert.True(fuori)
    End Sub
End Class
