Imports System.Globalization
Imports System.IO
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports Xunit

Public Class GisExeTests
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "gisexe_tests")
    Private ReadOnly Messaggi As New List(Of String)
    Private Shared ReadOnly Gf As New GeometryFactory
    Private Const X0 As Double = 1000, Y0 As Double = 2000

    Public Sub New()
        TestHost.Init()
        ' Each test instance rewrites the same three shapefiles into the shared temp folder. X0
        ' and Y0 offset every coordinate, so the building spans 1010–1040 by 2010–2030.
        Directory.CreateDirectory(Cartella)
        Scrivi("edificio.shp", Gf.CreatePolygon(Punti(10, 10, 10, 30, 40, 30, 40, 10, 10, 10)))
        Scrivi("strade.shp", Gf.CreateLineString(Punti(0, 0, 50, 5, 100, 0)),
               Gf.CreateMultiLineString({Gf.CreateLineString(Punti(0, 60, 100, 60)), Gf.CreateLineString(Punti(50, 60, 50, 100, 60, 110))}))
        ' Only the first point, at 25,25, lies inside the building's 10–40 by 10–30 box. The
        ' second, at 200,200, lies outside it.
        Scrivi("punti.shp", Gf.CreatePoint(New Coordinate(X0 + 25, Y0 + 25)), Gf.CreatePoint(New Coordinate(X0 + 200, Y0 + 200)))
    End Sub

    ''' <summary>
    ''' Reads the values as pairs of offsets. For example, Punti(10, 10, 10, 30) gives (1010, 2010)
    ''' and (1010, 2030). An odd trailing value is dropped by the integer division.
    ''' </summary>
    Private Shared Function Punti(ParamArray v As Double()) As Coordinate()
        Return Enumerable.Range(0, v.Length \ 2).Select(Function(i) New Coordinate(X0 + v(2 * i), Y0 + v(2 * i + 1))).ToArray
    End Function

    Private Sub Scrivi(nome As String, ParamArray forme As Geometry())
        ' Each feature gets an ID attribute numbered from 1 in the order the shapes are passed.
        Dim f = forme.Select(Function(g, i) CType(New Feature(g, New AttributesTable From {{"ID", i + 1}}), IFeature))
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(f, Path.Combine(Cartella, nome))
    End Sub

    Private Shared Sub Premi(f As Form, nome As String)
        ' Searches nested controls too. Indexing (0) throws if no control has that name.
        CType(f.Controls.Find(nome, True)(0), Button).PerformClick()
    End Sub

    Private Shared Function Tutti(c As Control) As IEnumerable(Of Control)
        ' Depth-first walk that yields each child before its own descendants.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Tutti(x)))
    End Function

    ''' <summary>
    ''' Answers the windows the form opens while act runs: the file dialog is sent to the test folder and then
    ''' gets the names typed in its file name box and Open; a message box is noted by its title and closed.
    ''' </summary>
    Private Sub Finestre(nomi As String, act As Action)
        ' Remembers which dialogs have already been sent to the folder.
        Dim visti As New HashSet(Of Form)
        ' A Tick handler runs on the UI thread. It keeps firing while act is blocked inside a
        ' modal dialog's message loop.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                ' Copied to a list because closing a form changes OpenForms during
                                ' the loop.
                                For Each f In Application.OpenForms.Cast(Of Form).ToList
                                    If Not f.Visible Then Continue For
                                    Dim apri = Tutti(f).OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Open")
                                    If f.GetType.Name.Contains("MessageBox") Then
                                        Messaggi.Add(f.Text)
                                        f.Close()
                                    ElseIf apri IsNot Nothing Then
                                        ' The exact ComboBox type in DropDown style is taken as
                                        ' the file name box. On a dialog's first tick, visti.Add
                                        ' returns True and the folder path is typed; on later
                                        ' ticks the file names are typed.
                                        Tutti(f).OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = If(visti.Add(f), Cartella, nomi)
                                        apri.PerformClick()
                                    End If
                                Next
                            End Sub
        tm.Start()
        Try
            act()
        Finally
            ' Stopped in Finally so a failing act cannot leave the timer answering windows in
            ' later tests.
            tm.Stop()
        End Try
    End Sub

    ''' <summary>Opens the shapefiles in frmShpIn through its Apri button, runs act, then Importa.</summary>
    Private Function Importa(nomi As String, act As Action(Of Form)) As gis_exe.frmShpIn
        Dim frm As New gis_exe.frmShpIn
        ' The callback first answers the open dialog, then lets the test change the form, then
        ' imports while answering any message boxes.
        TestHost.OnNextForm(Sub(f)
                                Finestre(nomi, Sub() Premi(f, "BtnOpen"))
                                act(f)
                                Finestre("", Sub() Premi(f, "BtnImpShp"))
                                ' Closing here lets ShowDialog return. The form is not disposed,
                                ' so its arrays stay readable.
                                If f.Visible Then f.Close()
                            End Sub)
        frm.ShowDialog()
        Return frm
    End Function

    <Fact>
    Public Sub ImportsEveryEntityOfTheShapefilesInTheView()
        Dim r = Importa("""edificio.shp"" ""strade.shp"" ""punti.shp""",
                        Sub(f)
                            Premi(f, "BtnZoomLimiti")
                            CType(f.Controls.Find("ListUnit", True)(0), ComboBox).Text = "Kilometri"
                        End Sub)
        Assert.Empty(Messaggi)
        ' One polygon, one polyline, one part of the two-part line and two points make five
        ' entities.
        Assert.Equal(5, r.NumEnt)
        ' NomeLayer keeps a leading slot before the layers, which Skip(1) removes.
        Assert.Equal({"edificio_shp", "strade_shp", "punti_shp"}, r.NomeLayer.Skip(1))
        ' The polygon, the polyline, the three-vertex part of the two-part line, the two points.
        Assert.Equal(New Short() {0, 2, 1, 1, 5, 5}, r.TypeEnt)
        ' Index 0 of the entity arrays is a leading slot. The building's five closed vertices come
        ' first.
        Assert.Equal({0, 5, 3, 3, 1, 1}, r.NumPointsEnt)
        Assert.Equal({0, 1, 2, 2, 3, 3}, r.ArrayLayer)
        ' 5 + 3 + 3 + 1 + 1 = 13 points.
        Assert.Equal(13, r.NumPoint)
        ' Kilometri scales every coordinate by 1000; the two-part line's entity holds only its second part.
        Assert.Equal({X0 + 50, X0 + 50, X0 + 60}.Select(Function(v) v * 1000), r.ArrayPointX.Skip(9).Take(3))
        Assert.Equal({Y0 + 60, Y0 + 100, Y0 + 110}.Select(Function(v) v * 1000), r.ArrayPointY.Skip(9).Take(3))
        ' Index 13 is the second point, so its Y is (2000 + 200) × 1000.
        Assert.Equal((Y0 + 200) * 1000, r.ArrayPointY(13))
    End Sub

    <Fact>
    Public Sub ImportsOnlyVisibleLayersAndEntitiesCentredInTheView()
        ' The view shows the first file opened, the building; its layer is then hidden.
        Dim r = Importa("""edificio.shp"" ""punti.shp""",
                        Sub(f) CType(f.Controls.Find("ListLayer", True)(0), ListView).Items(0).Checked = False)
        ' Only the point inside the building's bounds is imported, because the building's own
        ' layer is unchecked.
        Assert.Equal(1, r.NumEnt)
        Assert.Equal(New Short() {0, 5}, r.TypeEnt)
        ' The point belongs to the second layer opened, hence layer 2.
        Assert.Equal({0, 2}, r.ArrayLayer)
        ' The first point's X is 1000 + 25.
        Assert.Equal(X0 + 25, r.ArrayPointX(1))
    End Sub

    <Fact>
    Public Sub AShapefileWithOneShapeIsImported()
        Dim r = Importa("edificio.shp", Sub(f)
                                        End Sub)
        Assert.Empty(Messaggi)
        Assert.Equal(1, r.NumEnt)
        ' The polygon's five vertices include the closing one.
        Assert.Equal(5, r.NumPoint)
    End Sub

    <Fact>
    Public Sub AShapefileWithoutShapesLeavesTheFormUsable()
        ' Opening and disposing a writer with no features leaves a valid shapefile that has no
        ' shapes.
        NetTopologySuite.IO.Esri.Shapefile.OpenWrite(Path.Combine(Cartella, "vuoto.shp"),
            New NetTopologySuite.IO.Esri.Shapefiles.Writers.ShapefileWriterOptions(NetTopologySuite.IO.Esri.ShapeType.Polygon, New NetTopologySuite.IO.Esri.Dbf.Fields.DbfNumericInt32Field("ID"))).Dispose()
        Dim r = Importa("vuoto.shp", Sub(f)
                                     End Sub)
        Assert.Equal({"Attenzione"}, Messaggi)
        ' After the warning, the exit button must still be usable.
        Assert.True(r.Controls.Find("BtnExit", True)(0).Enabled)
    End Sub

    <Fact>
    Public Sub AFileTheMapCannotAddIsLeftOut()
        File.WriteAllText(Path.Combine(Cartella, "rotto.shp"), "non una forma")
        ' The broken file is listed first, so the building must still be imported after the
        ' warning.
        Dim r = Importa("""rotto.shp"" ""edificio.shp""", Sub(f)
                                                        End Sub)
        Assert.Equal({"Attenzione"}, Messaggi)
        Assert.Equal(1, r.NumEnt)
    End Sub

    <Fact>
    Public Sub ExportsTheRasterWithItsWorldFile()
        Dim src = Path.Combine(Cartella, "foto.png"), dest = Path.Combine(Cartella, "uscita.jpg")
        Using b As New Bitmap(40, 30)
            b.Save(src, Imaging.ImageFormat.Png)
        End Using
        ' The world file beside the source image. The export is expected to write the same six
        ' values.
        File.WriteAllLines(Path.Combine(Cartella, "foto.pgw"), {"0.25", "0", "0", "-0.5", "1000.125", "2029.75"})
        ' Removed first so a file left by an earlier run cannot satisfy the final check.
        File.Delete(Path.ChangeExtension(dest, ".jgw"))
        TestHost.OnNextForm(Sub(f) Finestre("", Sub() Premi(f, "BtnSave")))
        ' The form runs through Start.Program.Run with its name and properties as arguments, and
        ' exit code 0 is expected.
        Assert.Equal(0, Start.Program.Run({"gis_exe.frmRasIn", "Azione=1", "FileRas=" & src, "FileEsp=" & dest}))
        ' Exactly one message box must appear, with this title.
        Assert.Equal("Esporta raster", Messaggi.Single)
        Using b As New Bitmap(dest)
            Assert.Equal(New Size(40, 30), b.Size)
        End Using
        Dim w = File.ReadAllLines(Path.ChangeExtension(dest, ".jgw")).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture))
        ' The values are parsed with the invariant culture so the check does not depend on the
        ' machine's decimal separator.
        Assert.Equal({0.25, 0, 0, -0.5, 1000.125, 2029.75}, w)
    End Sub

    <Fact>
    Public Sub AnExportThatCannotBeWrittenIsNotReportedAsDone()
        ' The folder "manca" is never created, so the save must fail.
        Dim src = Path.Combine(Cartella, "foto2.png"), dest = Path.Combine(Cartella, "manca", "uscita.jpg")
        Using b As New Bitmap(40, 30)
            b.Save(src, Imaging.ImageFormat.Png)
        End Using
        Dim ancoraAperta As Boolean
        TestHost.OnNextForm(Sub(f)
                                Finestre("", Sub() Premi(f, "BtnSave"))
                                ' Recorded before closing. A failed save must leave the form open
                                ' with only a warning shown.
                                ancoraAperta = f.Visible
                                f.Close()
                            End Sub)
        Using frm As New gis_exe.frmRasIn With {.Azione = 1, .FileRas = src, .FileEsp = dest}
            frm.ShowDialog()
        End Using
        Assert.Equal({"Attenzione"}, Messaggi)
        Assert.True(ancoraAperta)
    End Sub

    <Fact>
    Public Sub ClosingWithoutImportingLeavesNoFileName()
        Using frm As New gis_exe.frmRasIn With {.Azione = 0, .FileRas = Path.Combine(Cartella, "importata.png")}
            TestHost.OnNextForm(Sub(f) f.Close())
            frm.ShowDialog()
            ' With action 0, closing without importing must clear FileRas.
            Assert.Equal("", frm.FileRas)
        End Using
    End Sub

    <Fact>
    Public Sub TheWindowSizeIsKeptForTheNextOpening()
        Using f As New gis_exe.frmRasIn
            TestHost.OnNextForm(Sub(x)
                                    ' This size must be stored when the form closes.
                                    x.Size = New Size(700, 500)
                                    x.Close()
                                End Sub)
            f.ShowDialog()
        End Using
        Using f As New gis_exe.frmRasIn
            ' A new instance reads the stored size as it is created, before it is shown.
            Assert.Equal(New Size(700, 500), f.Size)
        End Using
    End Sub
End Class
