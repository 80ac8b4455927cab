Imports System.IO
Imports Xunit

''' <summary>Each geometry kind: exchange file -> shapefile, then shapefile -> exchange file.</summary>
Public Class ReadWriteShapeTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes one instance per test, so each test gets its own GUID-named folder, which
    ''' Dispose deletes.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "shp005_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly shape As New ShapeFile.ReadWriteShape()
    ''' <summary>
    ''' Separator between a field's name and value, and between the parts of an element tag, in the
    ''' exchange lines read back.
    ''' </summary>
    Private Shared ReadOnly S As String = ChrW(1)

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Function Exchange(name As String, ParamArray lines As Object()) As String
        Dim file = Path.Combine(dir, name)
        ' Invariant culture makes numbers be written with a point whatever the machine's culture;
        ' Encoding.Default is used both for writing here and for reading back in Import.
        IO.File.WriteAllLines(file, lines.Select(Function(l) Convert.ToString(l, Globalization.CultureInfo.InvariantCulture)), System.Text.Encoding.Default)
        Return file
    End Function

    ''' <summary>Runs ImportaFileShape on the shapefile and returns the exchange file's lines and the EPSG code handed back.</summary>
    Private Function Import(shp As String, ByRef epsg As Integer) As String()
        ' The output is named after the shapefile plus _out.txt, in the same folder.
        Dim txt = Path.Combine(dir, Path.GetFileNameWithoutExtension(shp) & "_out.txt")
        Assert.True(shape.ImportaFileShape(shp, txt, epsg))
        Return IO.File.ReadAllLines(txt, System.Text.Encoding.Default)
    End Function

    <Fact>
    Public Sub PointsKeepCoordinatesFieldsAndEpsg()
        ' Input layout, as used by these tests: EPSG code, element count, field count, then for
        ' each element its coordinates followed by the name, value and type of each field.
        Dim src = Exchange("punti.txt", 25832, 2, 5,
                           512345.25, 5034567.5, 102.75, "NOME", "P1", 5, "QUOTA", "102.75", 3, "NUM", 7, 4, "DATA", "2024-03-15", 2, "RILEVATO", "True", 1,
                           512400.5, 5034600, 98.5, "NOME", "P2", 5, "QUOTA", "98.5", 3, "NUM", 8, 4, "DATA", "2024-03-16", 2, "RILEVATO", "False", 1)
        Dim shp = Path.Combine(dir, "punti.shp")
        ' The third argument keeps Z; the polyline test passes False and gets 0.00 back for every
        ' Z.
        shape.FileShapePunti(src, shp, True)
        ' The .prj written beside the shapefile carries the EPSG code as its authority.
        Assert.Contains("AUTHORITY[""EPSG"",""25832""]]", IO.File.ReadAllText(Path.ChangeExtension(shp, ".prj")))

        Dim epsg As Integer
        Dim lines = Import(shp, epsg)
        Assert.Equal(25832, epsg)
        ' Output layout: EPSG, field count and field names, then per element a tag, coordinates,
        ' field count and one name-separator-value line per field.
        Assert.Equal({"25832", "5", "NOME", "QUOTA", "NUM", "DATA", "RILEVATO"}, lines.Take(7))
        Assert.Equal({"ec" & S & "pt" & S & "1", "512345.25", "5034567.5", "102.75", "5", "NOME" & S & "P1", "QUOTA" & S & "102.75", "NUM" & S & "7"}, lines.Skip(7).Take(8))
        ' The date is compared via CDate because its text depends on the machine's culture.
        Assert.Equal(#3/15/2024#, CDate(lines(15).Split(ChrW(1))(1)))
        Assert.Equal("RILEVATO" & S & "True", lines(16))
        Assert.Equal({"ec" & S & "pt" & S & "1", "512400.5", "5034600", "98.5", "5", "NOME" & S & "P2", "QUOTA" & S & "98.5", "NUM" & S & "8"}, lines.Skip(17).Take(8))
        Assert.Equal("RILEVATO" & S & "False", lines(26))
        ' 7 header lines plus 10 lines for each of the 2 points make 27.
        Assert.Equal(27, lines.Length)
    End Sub

    <Fact>
    Public Sub PolylinesDropZWithout3DAndSkipUnknownFieldTypes()
        ' Two elements; the field of type 9 is read and dropped, and the second element still lines up.
        Dim src = Exchange("linee.txt", 25833, 2, 2,
                           3, 100, 200, 10, 150.5, 260.25, 11, 210, 300, 12.5, "NOME", "asse", 5, "X9", "?", 9,
                           2, 0, 0, 1, 5, 5, 2, "NOME", "bordo", 5, "X9", "?", 9)
        Dim shp = Path.Combine(dir, "linee.shp")
        ' Without 3D, Z is dropped and comes back as 0.00; the type-9 field disappears, leaving a
        ' field count of 1.
        shape.FileShapePolilinee(src, shp, False)

        Dim epsg As Integer
        Dim lines = Import(shp, epsg)
        Assert.Equal(25833, epsg)
        Assert.Equal({"25833", "1", "NOME",
                      "ec" & S & "pa" & S & "3", "100", "200", "0.00", "150.5", "260.25", "0.00", "210", "300", "0.00", "1", "NOME" & S & "asse",
                      "ec" & S & "pa" & S & "2", "0", "0", "0.00", "5", "5", "0.00", "1", "NOME" & S & "bordo"}, lines)
    End Sub

    <Fact>
    Public Sub PolygonRingComesBackClosed()
        ' Five vertices with the first repeated as the last, closing the square ring.
        Dim src = Exchange("poligoni.txt", 4326, 1, 1,
                           5, 11.1, 46.1, 0, 11.2, 46.1, 0, 11.2, 46.2, 0, 11.1, 46.2, 0, 11.1, 46.1, 0, "NOME", "lotto", 5)
        Dim shp = Path.Combine(dir, "poligoni.shp")
        shape.FileShapePoligoni(src, shp, False)

        Dim epsg As Integer
        Dim lines = Import(shp, epsg)
        Assert.Equal({"4326", "1", "NOME", "ec" & S & "pc" & S & "5"}, lines.Take(4))
        ' The shapefile stores the outer ring clockwise, so the vertices may come back in the other order.
        Dim ring = Enumerable.Range(0, 5).Select(Function(i) lines(4 + 3 * i) & " " & lines(5 + 3 * i) & " " & lines(6 + 3 * i)).ToArray()
        Assert.Equal(ring(0), ring(4))
        ' The repeated closing vertex is skipped and the rest sorted, so the check holds in either
        ' winding.
        Assert.Equal({"11.1 46.1 0.00", "11.1 46.2 0.00", "11.2 46.1 0.00", "11.2 46.2 0.00"}, ring.Skip(1).OrderBy(Function(v) v))
        ' 4 header lines plus 5 vertices of 3 lines each put the field count at index 19.
        Assert.Equal({"1", "NOME" & S & "lotto"}, lines.Skip(19))
    End Sub

    <Fact>
    Public Sub Faces3DKeepZAndNoneMeansNoProjection()
        ' "none" as the code means no projection: no .prj is written and the import hands back -1.
        Dim src = Exchange("facce.txt", "none", 2, 1,
                           4, 0, 0, 10, 10, 0, 11, 0, 10, 12, 0, 0, 10, "FACCIA", 1, 4,
                           4, 10, 0, 11, 10, 10, 13, 0, 10, 12, 10, 0, 11, "FACCIA", 2, 4)
        Dim shp = Path.Combine(dir, "facce.shp")
        shape.FileShapeFacce3D(src, shp, True)
        Assert.False(IO.File.Exists(Path.ChangeExtension(shp, ".prj")))

        ' Starts at 99 to show that the import overwrites it.
        Dim epsg As Integer = 99
        Dim lines = Import(shp, epsg)
        Assert.Equal(-1, epsg)
        Assert.Equal({"-1", "1", "FACCIA"}, lines.Take(3))
        Assert.Equal(2, lines.Count(Function(l) l = "ec" & S & "pc" & S & "4"))
        ' Z is kept and the first face comes back closed with its middle vertices in reverse
        ' order, (10,0,11) and (0,10,12) swapped.
        Assert.Equal({"0 0 10", "0 10 12", "10 0 11", "0 0 10"}, Enumerable.Range(0, 4).Select(Function(i) lines(4 + 3 * i) & " " & lines(5 + 3 * i) & " " & lines(6 + 3 * i)))
        ' 3 header lines, a tag and 4 vertices of 3 lines put the first face's field count at
        ' index 16.
        Assert.Equal({"1", "FACCIA" & S & "1"}, lines.Skip(16).Take(2))
        Assert.Equal("FACCIA" & S & "2", lines.Last())
    End Sub

    <Fact>
    Public Sub ImportAppendsAndAMissingShapefileReturnsFalse()
        Dim src = Exchange("p.txt", 25834, 1, 1, 1, 2, 3, "N", "a", 5)
        Dim shp = Path.Combine(dir, "p.shp")
        shape.FileShapePunti(src, shp, True)
        Dim txt = Path.Combine(dir, "out.txt")
        Dim epsg As Integer
        Assert.True(shape.ImportaFileShape(shp, txt, epsg))
        ' A second import into the same file appends, so the output holds the first import's lines
        ' twice.
        Assert.True(shape.ImportaFileShape(shp, txt, epsg))
        Dim once = {"25834", "1", "N", "ec" & S & "pt" & S & "1", "1", "2", "3", "1", "N" & S & "a"}
        Assert.Equal(once.Concat(once), IO.File.ReadAllLines(txt, System.Text.Encoding.Default))

        Dim message As String = Nothing
        ' The missing-shapefile warning opens as a window whose caption is read here; closing it
        ' lets ImportaFileShape return False.
        TestHost.OnNextForm(Sub(f)
                                message = f.Text
                                f.Close()
                            End Sub)
        Assert.False(shape.ImportaFileShape(Path.Combine(dir, "nessuno.shp"), txt, epsg))
        Assert.Equal("Attenzione", message)
    End Sub
End Class
