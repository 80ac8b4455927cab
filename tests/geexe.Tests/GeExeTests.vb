Imports System.Globalization
Imports System.IO
Imports Xunit

Public Class GeExeTests
    ''' <summary>
    ''' Passo is the node spacing that the index formula below divides by; it is in radians, like
    ''' the grid's origin.
    ''' </summary>
    Private Const Passo As Double = 0.0005817764173314432
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "geexe_tests")

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(Cartella)
    End Sub

    ''' <summary>A geoid grid of 6 x 6 nodes, N = 40 + 2 i + j, whose node (1, 1) lies at the given point.</summary>
    Private Function Griglia(lat As Double, lon As Double) As String
        Dim percorso = Path.Combine(Cartella, "grid.e08")
        ' The header holds two counts followed by the origin's latitude and longitude in radians.
        ' These are written with "R" and the invariant culture so they read back exactly.
        Dim righe As New List(Of String) From {"6", "6", (lat * Math.PI / 180).ToString("R", CultureInfo.InvariantCulture),
                                               (lon * Math.PI / 180).ToString("R", CultureInfo.InvariantCulture)}
        For i = 1 To 6
            For j = 1 To 6
                ' The values are written row by row, with i as the row and j as the column.
                righe.Add((40 + 2 * i + j).ToString(CultureInfo.InvariantCulture))
            Next
        Next
        File.WriteAllLines(percorso, righe)
        Return percorso
    End Function

    Private Shared Sub Premi(f As Form, nome As String)
        ' Find searches nested containers too, so a button inside a panel is still found.
        CType(f.Controls.Find(nome, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>Runs ge_exe as 021 does and presses the buttons; returns the output file and the form's corner.</summary>
    Private Function Esegui(grid As String, ByRef angolo As Point, ParamArray bottoni As String()) As String
        Dim uscita = Path.Combine(Cartella, "coordge.tmp"), pos As Point
        ' The output file is deleted first so that ClosingWritesNoFile can't see a file left by an
        ' earlier test.
        File.Delete(uscita)
        TestHost.OnNextForm(Sub(f)
                                ' The form's position is recorded before any button is pressed.
                                pos = f.Location
                                For Each b In bottoni
                                    Premi(f, b)
                                Next
                            End Sub)
        ' The single argument joins "1", the grid path and the output path with "~".
        Assert.Equal(0, Start.Program.Run({"ge_exe.ModGeExe", "Main", "1~" & grid & "~" & uscita}))
        angolo = pos
        Return uscita
    End Function

    ''' <summary>The stand-in's terrain under the form's corner in its 1024 x 768 render window.</summary>
    Private Shared Function SottoLaForm(angolo As Point) As EARTHLib.PointOnTerrainGE
        ' The corner is mapped to the −1..1 range, with Y flipped. The corner (0,0) becomes (−1,
        ' 1), the top left.
        Return New EARTHLib.ApplicationGE().GetPointOnTerrainFromScreenCoords(2 * angolo.X / 1024 - 1, 1 - 2 * angolo.Y / 768)
    End Function

    <Fact>
    Public Sub WritesCoordinatesAndEllipsoidalHeightOfThePointUnderTheForm()
        Dim angolo As Point
        Dim righe = File.ReadAllLines(Esegui(Griglia(44.95, 8.95), angolo, "BtnReadCoord", "BtnEsporta"))
        Dim p = SottoLaForm(angolo)
        Assert.Equal(p.Latitude, Val(righe(0)), 9)
        Assert.Equal(p.Longitude, Val(righe(1)), 9)
        ' N is linear in the node indexes, so the bilinear interpolation gives it exactly.
        Dim i = 1 + (p.Latitude - 44.95) * Math.PI / 180 / Passo, j = 1 + (p.Longitude - 8.95) * Math.PI / 180 / Passo
        ' The expected height is the terrain altitude plus N at the fractional indexes i and j.
        Assert.Equal(p.Altitude + 40 + 2 * i + j, Val(righe(2)), 3)
    End Sub

    <Fact>
    Public Sub OutsideTheGridTheHeightAboveSeaLevelIsWritten()
        Dim angolo As Point
        ' The grid sits at 40°, 8°, away from the point under the form, so no geoid value applies.
        Dim righe = File.ReadAllLines(Esegui(Griglia(40, 8), angolo, "BtnReadCoord", "BtnEsporta"))
        Assert.Equal(SottoLaForm(angolo).Altitude, Val(righe(2)), 3)
    End Sub

    <Fact>
    Public Sub ClosingWritesNoFile()
        Dim angolo As Point
        ' BtnClose exits without writing the output file.
        Assert.False(File.Exists(Esegui(Griglia(44.95, 8.95), angolo, "BtnReadCoord", "BtnClose")))
    End Sub

    <Fact>
    Public Sub DtmSamplesTheWholeViewAndDrawsItsOutline()
        Using f As New ge_exe.frm_DtmGoog
            ' The callback presses BtnCalcDTM as soon as the dialog opens.
            TestHost.OnNextForm(Sub(x) Premi(x, "BtnCalcDTM"))
            f.ShowDialog()
            ' The window was moved to the render window's corner (user32 GetWindowRect).
            Assert.Equal(New Point(0, 0), f.Location)
            Assert.False(f.Annulla)
            Dim ge As New EARTHLib.ApplicationGE
            ' The screen corners (−1,−1) and (1,1) give the terrain at the bottom-left and
            ' top-right of the view.
            Dim basso = ge.GetPointOnTerrainFromScreenCoords(-1, -1), alto = ge.GetPointOnTerrainFromScreenCoords(1, 1)
            ' The grids are 1-based with 36 rows and 46 columns, so their first and last nodes
            ' match the two corners.
            Assert.Equal(36, f.LatGrid.GetUpperBound(0))
            Assert.Equal(46, f.LatGrid.GetUpperBound(1))
            ' The grid stores angles in radians, so the degree values are converted before
            ' comparing.
            Assert.Equal(basso.Latitude * Math.PI / 180, f.LatGrid(1, 1), 12)
            Assert.Equal(basso.Longitude * Math.PI / 180, f.LongGrid(1, 1), 12)
            Assert.Equal(alto.Latitude * Math.PI / 180, f.LatGrid(36, 46), 12)
            Assert.Equal(alto.Longitude * Math.PI / 180, f.LongGrid(36, 46), 12)
            Assert.Equal(alto.Altitude, f.AltitGrid(36, 46), 9)
            Dim kml = EARTHLib.ApplicationGE.LastKml
            ' The outline is written in KML as longitude, latitude, 0 with invariant decimals.
            Assert.Contains(basso.Longitude.ToString(CultureInfo.InvariantCulture) & "," & basso.Latitude.ToString(CultureInfo.InvariantCulture) & ",0", kml)
        End Using
    End Sub
End Class
