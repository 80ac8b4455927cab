Imports System.IO
Imports System.Reflection
Imports TheIA
Imports Xunit

''' <summary>
''' FrmTheIA as the caller opens it (New FrmTheIA(TempDir, KGoog, KBing, TitLib), LastNomeP, Show), with the
''' positioning SDK stand-in beside TheIA.dll and the test project data/Progetto (progetto.dat with the image
''' shifts, Images\IMG_0001..3.jpg: the same red mark at column 300/340/380, row 250).
''' </summary>
Public Class TheIATests
    Implements IDisposable

    ''' <summary>
    ''' These flags reach private instance members, because the tests read the form's controls and
    ''' call its methods by reflection.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private ReadOnly dataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Progetto")
    ''' <summary>
    ''' A GUID makes the folder unique for each test instance. The form writes its log, reports and
    ''' exports here, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly tempDir As String = Path.Combine(Path.GetTempPath(), "theia_test_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Message boxes are modal, but their message loop still delivers this timer's ticks on the UI
    ''' thread. That lets the handler answer a box the form is waiting on.
    ''' </summary>
    Private ReadOnly answers As New Timer With {.Interval = 100}
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' A test changes answer before the action whose confirmation it wants refused; DeletesAPoint
    ''' sets No and then Yes.
    ''' </summary>
    Private answer As DialogResult = DialogResult.Yes
    Private f As FrmTheIA

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(tempDir)
        ' Every message box the form raises (no internet, confirmations, the browser that can't open) is
        ' recorded and answered with "answer".
        AddHandler answers.Tick, Sub()
                                     ' Every visible open form other than f is treated as a
                                     ' dialog. The text of its controls and its caption are
                                     ' recorded in messages.
                                     For Each m In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot f AndAlso x.Visible).ToList()
                                         messages.Add(String.Join(" ", m.Controls.Cast(Of Control)().Select(Function(c) c.Text)) & " " & m.Text)
                                         ' A button is matched either by its DialogResult or by
                                         ' its caption without the "&" mnemonic equalling the enum
                                         ' name, such as "Yes". Without such a button the dialog
                                         ' is simply closed.
                                         Dim b = m.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.DialogResult = answer OrElse x.Text.Replace("&", "") = answer.ToString())
                                         If b IsNot Nothing Then b.PerformClick() Else m.Close()
                                     Next
                                 End Sub
        answers.Start()
        ' With LastNomeP set to "P0", the first point measured is named "P1".
        f = New FrmTheIA(tempDir, "", "", "Test") With {.LastNomeP = "P0"}
        f.Show()
        ' DoEvents handles the messages that showing the form left pending before a test starts.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' BtnConf can already have disposed the form, so it is closed only if it still exists.
        If Not f.IsDisposed Then f.Close()
        answers.Stop()
        ' A failed delete is ignored, so cleanup can't turn a passing test into a failure.
        Try
            Directory.Delete(tempDir, True)
        Catch
        End Try
    End Sub

    Private Function Ctl(Of T)(name As String) As T
        ' A control declared WithEvents in Visual Basic is exposed as a property, so GetProperty
        ' reaches it.
        Return CType(GetType(FrmTheIA).GetProperty(name, Flags).GetValue(f), T)
    End Function

    Private Function Invoke(name As String, ParamArray args As Object()) As Object
        Return GetType(FrmTheIA).GetMethod(name, Flags).Invoke(f, args)
    End Function

    Private Shared Sub Raise(c As Object, method As String, e As EventArgs)
        ' Calling the protected On... method raises the event just as a real click or mouse press
        ' would, without any input on screen.
        c.GetType().GetMethod(method, Flags).Invoke(c, {e})
    End Sub

    ''' <summary>What SelezionaProgetto does once the .dat file is chosen in its dialog.</summary>
    Private Sub LoadProject()
        ' Thumbnails are loaded before the project. CaricaProgetto returns True when the .dat file
        ' is read.
        Invoke("CaricaMiniature", Path.Combine(dataDir, "Images"))
        Assert.True(CBool(Invoke("CaricaProgetto", Path.Combine(dataDir, "progetto.dat").Replace("\", "/"))))
    End Sub

    ''' <summary>Click on the thumbnail of an image, then with "Rileva punto" on its pixel (column, row from the top).</summary>
    Private Sub Measure(image As String, col As Single, row As Single)
        ' The thumbnail's index in PanelImg is taken from its position in ImageListRil, so both
        ' must list the images in the same order.
        Raise(Ctl(Of Control)("PanelImg").Controls(ImageIndex(image)), "OnClick", EventArgs.Empty)
        Ctl(Of ToolStripButton)("BtnInsPunto").PerformClick()
        Dim x = CSng(Invoke("RealToScreenX", CDbl(col)))
        ' The row counts from the top, while RealToScreenY takes 480 − row. Row 250 therefore
        ' becomes 230 counted from the bottom.
        Dim y = CSng(Invoke("RealToScreenY", CDbl(480 - row)))
        ' With BtnInsPunto active, a left press at the rounded screen point places a point.
        Raise(Ctl(Of PictureBox)("PicCad"), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(Math.Round(x)), CInt(Math.Round(y)), 0))
    End Sub

    Private Function ImageIndex(image As String) As Integer
        Dim list = CType(GetType(FrmTheIA).GetField("ImageListRil", Flags).GetValue(f), IList)
        For i = 0 To list.Count - 1
            ' Images are matched by file name alone. If none matches, -1 is returned.
            If Path.GetFileName(CStr(list(i).GetType().GetField("FileImg").GetValue(list(i)))) = image Then Return i
        Next
        Return -1
    End Function

    Private ReadOnly Property Points As List(Of FrmTheIA.PuntoRilievo)
        Get
            ' PuntiRilievoSafeList is the form's public view of its measured points.
            Return f.PuntiRilievoSafeList
        End Get
    End Property

    <Fact>
    Public Sub MeasuresAPointOnAnImageThroughThePositioningLibrary()
        ' The label reports the library version once the constructor has initialised the library.
        Assert.StartsWith("Library version", Ctl(Of Label)("LblInitTheIA").Text)
        Assert.NotEmpty(messages)       ' no internet here: the map warning
        LoadProject()
        ' There is one thumbnail for each of the three images.
        Assert.Equal(3, Ctl(Of Control)("PanelImg").Controls.Count)

        Measure("IMG_0001.jpg", 300, 250)

        Dim p = Assert.Single(Points)
        Assert.Equal("P1", p.Nome)
        ' In this setup the expected position moves 1e-7 degrees per pixel. Row 250 gives latitude
        ' 45 − 0.000025, and column 300 gives longitude 9 + 0.00003.
        Assert.Equal(45.0 - 250 * 0.0000001, p.Posizione.Latitude, 6)
        Assert.Equal(9.0 + 300 * 0.0000001, p.Posizione.Longitude, 6)
        Assert.Equal(100.0, p.Posizione.Height)
        Assert.Equal("IMGP", p.Codice)
        ' The snapshot stored with the point is a 200 × 200 crop.
        Assert.Equal(New Size(200, 200), p.SnapShot.Size)
        ' After P1 is placed, the proposed name moves on to P2.
        Assert.Equal("P2", Ctl(Of TextBox)("TxtNomeP").Text)
        Assert.Equal("P1", Ctl(Of ListView)("ListMarker").Items(0).Text)
        ' The measurement is also written to theIAlog.txt in the working folder as a $POSIM
        ' record.
        Assert.Contains("$POSIM", File.ReadAllText(Path.Combine(tempDir, "theIAlog.txt")))
    End Sub

    <Fact>
    Public Sub NamesPointsAndJoinsTheSamePointWithinTheTolerance()
        LoadProject()
        Measure("IMG_0001.jpg", 300, 250)
        Measure("IMG_0002.jpg", 352, 250)       ' 12 px = 0.09 m from P1: the same point
        Ctl(Of TextBox)("TxtTollIperdet").Text = "0.05"
        Measure("IMG_0003.jpg", 404, 250)       ' 0.09 m from the second is now too far: the proposed name
        Ctl(Of TextBox)("TxtNomeP").Text = "a 10"
        Measure("IMG_0001.jpg", 100, 400)
        Measure("IMG_0001.jpg", 500, 400)

        ' The second measurement joins P1, the third gets the proposed P2, and the last two follow
        ' the typed "a 10". The trailing number goes up while the "a " prefix is kept.
        Assert.Equal({"P1", "P1", "P2", "a 10", "a 11"}, Points.Select(Function(p) p.Nome).ToArray())
        Assert.Equal("a 12", Ctl(Of TextBox)("TxtNomeP").Text)
        ' The list has a row for each measurement, duplicates included, which makes five.
        Assert.Equal(5, Ctl(Of ListView)("ListMarker").Items.Count)
    End Sub

    <Fact>
    Public Sub WritesTheResidualReportOfPointsMeasuredMoreThanOnce()
        LoadProject()
        Measure("IMG_0001.jpg", 300, 250)
        Measure("IMG_0002.jpg", 340, 250)
        ' The mark in IMG_0003 is at column 380, so measuring at 386 puts the third P1 six pixels
        ' east.
        Measure("IMG_0003.jpg", 386, 250)
        Measure("IMG_0001.jpg", 100, 100)
        Assert.Equal({"P1", "P1", "P1", "P2"}, Points.Select(Function(p) p.Nome).ToArray())

        Ctl(Of ToolStripButton)("BtnAnalisiIperdet").PerformClick()

        Dim html = File.ReadAllText(Path.Combine(tempDir, "theiaiperdet.html"))
        ' Only P1, measured three times, goes into the report. P2, measured once, is left out.
        Assert.Contains("P1 (3", html)
        Assert.DoesNotContain("P2", html)
        ' The third was taken 6 px east of the other two (after the image shifts): mean and its residual.
        Dim lons = Points.Take(3).Select(Function(p) p.Posizione.Longitude).ToArray()
        ' The third longitude is about 6e-7 above the other two. The mean then sits 2e-7 above
        ' them, and the third's residual is about 4e-7.
        Assert.InRange(lons(2) - lons.Average(), 0.00000035, 0.00000045)
        ' The report is expected to print the mean with eight decimals and the residual in
        ' exponent form with six.
        Assert.Contains($"{lons.Average():F8}", html)
        Assert.Contains($"{lons(2) - lons.Average():E6}", html)
    End Sub

    <Fact>
    Public Sub ExportsThePointsToCsv()
        LoadProject()
        ' A semicolon and quotes in the description exercise CSV quoting; the code is left empty.
        Ctl(Of TextBox)("TxtDescrP").Text = "spigolo; muro ""nord"""
        Ctl(Of TextBox)("TxtCodeP").Text = ""
        Measure("IMG_0002.jpg", 340, 250)
        Dim csv = Path.Combine(tempDir, "punti.csv")

        Invoke("SalvaInFormatoCSV", csv)

        Dim lines = File.ReadAllLines(csv)
        Assert.Equal(2, lines.Length)
        ' The file may start with a UTF-8 byte order mark, so it is trimmed before the header is
        ' compared.
        Assert.StartsWith("Nome;Descrizione;Codice;Latitudine;Longitudine;Quota;HRMS;VRMS", lines(0).TrimStart(ChrW(&HFEFF)))
        ' The description is quoted with its inner quotes doubled, and an empty code is written as
        ' "-". Latitude and longitude have nine decimals, height three and the RMS values four,
        ' followed by date, time and the image name.
        Assert.Matches("^P1;""spigolo; muro """"nord"""""";-;44\.9999\d{5};9\.0000\d{5};100\.000;0\.0283;0\.0400;\d\d/\d\d/\d{4};\d\d:\d\d:\d\d;IMG_0002\.jpg$", lines(1))
    End Sub

    <Fact>
    Public Sub DeletesAPointAndHandsTheRestToTheCaller()
        LoadProject()
        Measure("IMG_0001.jpg", 300, 250)
        Measure("IMG_0001.jpg", 100, 100)
        ' BtnCancPunto makes the next press on the drawing delete the point under it.
        Ctl(Of ToolStripButton)("BtnCancPunto").PerformClick()
        Dim x = CInt(CSng(Invoke("RealToScreenX", 300.0)))
        ' These are the screen coordinates of pixel column 300, 230 from the bottom, where P1 was
        ' measured at row 250.
        Dim y = CInt(CSng(Invoke("RealToScreenY", 230.0)))
        ' When the confirmation is refused, both points stay.
        answer = DialogResult.No
        Raise(Ctl(Of PictureBox)("PicCad"), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Assert.Equal(2, Points.Count)
        answer = DialogResult.Yes
        Raise(Ctl(Of PictureBox)("PicCad"), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Assert.Equal({"P2"}, Points.Select(Function(p) p.Nome).ToArray())
        Assert.Equal("P2", Ctl(Of ListView)("ListMarker").Items(0).Text)

        ' BtnConf ends the form while keeping the remaining points for the caller. AnnullaExp
        ' stays False and LastNomeP holds the last name used.
        Ctl(Of Button)("BtnConf").PerformClick()

        Assert.True(f.IsDisposed OrElse Not f.Visible)
        Assert.False(f.AnnullaExp)
        Assert.Equal("P2", f.LastNomeP)
        ' The surviving point is the one at row 100, so its latitude is 45 − 0.00001.
        Assert.Equal(45.0 - 100 * 0.0000001, Assert.Single(f.PuntiRilievoSafeList).Posizione.Latitude, 6)
    End Sub

    <Fact>
    Public Sub GridNameRulesAndCancelDropsThePoints()
        ' The array is passed so that MethodInfo.Invoke writes the ByRef parameter's normalised
        ' value back into args(0). "p 1|a" becomes "P_1_A".
        Dim args As Object() = {"p 1|a"}
        Assert.True(CBool(Invoke("NomePuntoValido", args)))
        Assert.Equal("P_1_A", args(0))
        ' A blank name is refused, and so is a 31-character one.
        Assert.False(CBool(Invoke("NomePuntoValido", New Object() {"  "})))
        Assert.False(CBool(Invoke("NomePuntoValido", New Object() {New String("x"c, 31)})))

        LoadProject()
        Measure("IMG_0001.jpg", 300, 250)
        ' BtnClose cancels: AnnullaExp becomes True and the measured points are dropped.
        Ctl(Of Button)("BtnClose").PerformClick()
        Assert.True(f.AnnullaExp)
        Assert.Empty(f.PuntiRilievoSafeList)
    End Sub

    <Fact>
    Public Sub GridNameEditKeepsTheNormalisedName()
        LoadProject()
        Measure("IMG_0001.jpg", 300, 250)
        ' The grid is filled first. The end-edit handler is then invoked directly, because setting
        ' a cell's Value doesn't raise it.
        Invoke("AggiornaGrigliaPunti")
        Dim grid = Ctl(Of DataGridView)("GridPunti")
        grid.Rows(0).Cells("nome").Value = "p 2"
        Invoke("GridPunti_CellEndEdit", grid, New DataGridViewCellEventArgs(grid.Columns("nome").Index, 0))
        ' The edited name is normalised both in the cell and in the point it belongs to.
        Assert.Equal("P_2", grid.Rows(0).Cells("nome").Value)
        Assert.Equal("P_2", Assert.Single(Points).Nome)
    End Sub

    <Fact>
    Public Sub ExportsTheKmlDescriptionAsMarkup()
        LoadProject()
        Measure("IMG_0001.jpg", 300, 250)
        Dim kml = Path.Combine(tempDir, "punti.kml")
        Invoke("SalvaInFormatoKML", kml)
        ' Value returns the text with entities decoded. The check holds whether the markup was
        ' escaped or wrapped in CDATA.
        Dim desc = System.Xml.Linq.XDocument.Load(kml).Descendants().First(Function(x) x.Name.LocalName = "Placemark").Elements().First(Function(x) x.Name.LocalName = "description").Value
        Assert.StartsWith("<b>Punto:</b> P1<br/>", desc)
    End Sub

    <Fact>
    Public Sub SnapshotReportLinksTheImagesOfNamesWithSpaces()
        LoadProject()
        Ctl(Of TextBox)("TxtNomeP").Text = "a 10"
        Measure("IMG_0001.jpg", 300, 250)
        Ctl(Of ToolStripButton)("BtnAnalisiImg").PerformClick()
        ' The snapshot file keeps the space in the name, while the HTML link encodes it as %20.
        Assert.True(File.Exists(Path.Combine(tempDir, "PointImages", "a 10_0_0.png")))
        Assert.Contains("<img src=""PointImages/a%2010_0_0.png""", File.ReadAllText(Path.Combine(tempDir, "theiaptisnapshot.html")))
    End Sub
End Class
