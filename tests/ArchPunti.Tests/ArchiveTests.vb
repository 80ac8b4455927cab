Imports System.IO
Imports Xunit
Imports MappeN

''' <summary>Archives made, filled, returned and looked up as the program does.</summary>
Public Class ArchiveTests
    Implements IDisposable
    ''' <summary>
    ''' res is the directory handed to the forms and GestArch as ThpResDir and read back by Query;
    ''' tmp is where the tests put the points files.
    ''' </summary>
    Private res, tmp As String
    Private ReadOnly work As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts in a fresh work directory,
    ''' which Dispose deletes again.
    ''' </summary>
    Public Sub New()
        TestHost.Init()
        work = NewWorkDir(res, tmp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The first test switches PregeoTipo to RTAA in the in-memory settings; resetting it here
        ' keeps that switch from reaching the tests that run later.
        ConfigLib.ConfigManager.SetSettingOnMemory("PregeoTipo", "NAZ")
        Directory.Delete(work, True)
    End Sub

    <Fact>
    Public Sub CreatesArchivesStoresPointsAndLooksThemUp()
        ' A001 exists before the test; the form adds one table per name typed, and the expected
        ' list shows that "Rilievo 1.2" is stored as Rilievo_1_2.
        RunArchive(res, tmp, 4, Sub(f)
                                    For Each name In {"Rilievo 1.2", "RTAA12"}
                                        Find(Of TextBox)(f, "TxtNomeArch").Text = name
                                        Find(Of Button)(f, "BtnAggTable").PerformClick()
                                    Next
                                    f.Close()
                                End Sub)
        ' SQLite sorts names by byte value, so RTAA12 comes before Rilievo_1_2: 'T' (0x54) is
        ' lower than 'i' (0x69).
        Assert.Equal({"A001", "RTAA12", "Rilievo_1_2"}, Query(res, "SELECT name FROM sqlite_master WHERE type='table' ORDER BY name"))

        ' The points file goes into the chosen archive and is then deleted.
        Dim punti = Path.Combine(tmp, "punti.txt")
        ' The example file is copied because the form deletes the file it stores, as the check on
        ' File.Exists shows.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "examples", "punti_rilievo.txt"), punti)
        Dim fin As New frmInPunti With {.ThpResDir = res, .FilePunti = punti}
        WhenForm(Function(x) x Is fin, Sub(x)
                                          Find(Of ComboBox)(x, "ListTabelle").SelectedItem = "RTAA12"
                                          ' The closer is set up before the click, because
                                          ' PerformClick returns only after the click handler has
                                          ' finished.
                                          CloseNextMessage()
                                          Find(Of Button)(x, "BtnAggiungi").PerformClick()
                                      End Sub)
        ShowGuarded(fin)
        Assert.False(File.Exists(punti))
        ' Query joins the columns of each row with "|", so the expected rows also show the stored
        ' formats: three decimals for cx and cy, two for cz.
        Assert.Equal({"S1|1000.000|2000.000|100.50", "S2|1050.250|2010.750|101.20", "P100|1020.125|1990.500|99.80"},
                     Query(res, "SELECT nome,cx,cy,cz FROM RTAA12"))

        ' With PregeoTipo RTAA a municipality code "0012" names the table RTAA12.
        ConfigLib.ConfigManager.SetSettingOnMemory("PregeoTipo", "RTAA")
        Dim cx, cy, cz As Double, descr As String = ""
        Dim ga As New GestArch With {.ThpResDir = res}
        Assert.True(ga.RicavaCoordPunto("S2", "0012", cx, cy, cz, descr, True))
        Assert.Equal({1050.25, 2010.75, 101.2}, {cx, cy, cz})
        Assert.Equal("Stazione 2", descr)
        ' S9 is not in the points file, so the lookup fails even though the table exists.
        Assert.False(ga.RicavaCoordPunto("S9", "0012", cx, cy, cz, descr, True))
        Dim lat, lon, qt As Double
        Assert.True(ga.RicavaLatLongPunto("S1", "RTAA12", lat, lon, qt, descr))
        ' The latitude comes back in radians, compared to 12 decimals: 45°27'50" is 45.463889°,
        ' which is about 0.793494 rad.
        Assert.Equal((45 + 27 / 60.0 + 50 / 3600.0) * Math.PI / 180, lat, 12)
        Assert.Equal((9 + 11 / 60.0 + 20 / 3600.0) * Math.PI / 180, lon, 12)
        ' qt is the height, returned beside the latitude and longitude.
        Assert.Equal(150.2, qt)
    End Sub

    <Fact>
    Public Sub LooksUpAPointWithoutADescription()
        ' With descr set to NULL, the lookups must turn a database NULL into "". Both outputs
        ' start as "x" to prove they are overwritten.
        Query(res, "UPDATE A001 SET descr=NULL WHERE nome='PF01/0010/A001'")
        ' The timer runs only around the two lookups and is stopped before the assertions.
        Dim tm = AnswerMessages()
        Dim ga As New GestArch With {.ThpResDir = res}
        Dim cx, cy, cz As Double, descr As String = "x", descr2 As String = "x"
        Dim found = ga.RicavaCoordPunto("PF01/0010/A001", "A001", cx, cy, cz, descr, False)
        Dim foundLatLong = ga.RicavaLatLongPunto("PF01/0010/A001", "A001", cx, cy, cz, descr2)
        tm.Stop()
        Assert.Equal({True, True}, {found, foundLatLong})
        Assert.Equal({"", ""}, {descr, descr2})
    End Sub

    <Fact>
    Public Sub SearchesFiducialPointsWithinARadius()
        ' PF05 and PF06 have no lat/long: they are not found at the previous point's place.
        ' PF01 has no description: it is found with an empty one.
        Query(res, "UPDATE A001 SET descr=NULL WHERE nome='PF01/0010/A001'")
        Dim nomi() As String = Nothing, descr() As String = Nothing
        Dim lat() As Double = Nothing, lon() As Double = Nothing
        Dim c As New CalcGPS()
        Dim tm = AnswerMessages()
        Dim found = New GestArch With {.ThpResDir = res}.RicercaPFsuZona(c.DegToRad("45°27'51.12"""), c.DegToRad("9°11'24.00"""), 32, 1500, nomi, lat, lon, descr)
        tm.Stop()
        Assert.True(found)
        ' Slot 0 of each output array stays Nothing, so the results start at index 1; here four
        ' points are found.
        Assert.Equal({Nothing, "PF01/0010/A001", "PF02/0010/A001", "PF03/0010/A001", "PF04/0010/A001"}, nomi)
        Assert.Equal({Nothing, "", "Spigolo fabbricato 2", "Spigolo fabbricato 3", "Spigolo fabbricato 4"}, descr)
    End Sub

    <Fact>
    Public Sub ReturnsSelectedPointsWithLatLongAndHeight()
        Dim f = RunArchive(res, tmp, 4, Sub(x)
                                            ' Checking OpExpLatLonGrid adds the latitude,
                                            ' longitude and height fields that are read from
                                            ' fields(5) and fields(7).
                                            Find(Of CheckBox)(x, "OpExpLatLonGrid").Checked = True
                                            Dim grid = Find(Of DataGridView)(x, "GridPunti")
                                            grid.ClearSelection()
                                            ' Only row 1 is selected, so the export holds PF02
                                            ' alone and its record is the first line of the file.
                                            grid("nome", 1).Selected = True
                                            Find(Of Button)(x, "BtnEspSel").PerformClick()
                                        End Sub)
        ' The export fields are separated by Chr(1).
        Dim fields = File.ReadAllLines(f.FileEsp)(0).Split(Chr(1))
        Assert.Equal({"PF02/0010/A001", "4059.427", "5272.915", "122.00", "Spigolo fabbricato 2"}, fields.Take(5))
        Assert.Equal(New CalcGPS().DegToRad("45°28'12.36"""), Double.Parse(fields(5), Globalization.CultureInfo.InvariantCulture), 12)
        Assert.Equal("167", fields(7))
    End Sub

    ''' <summary>Answers every message box until stopped: Yes where there is one, else closes it.</summary>
    Private Shared Function AnswerMessages() As Timer
        ' seen makes each box handled once, since a box that was clicked or closed can still be
        ' listed as open and visible at the next tick, 150 ms later.
        Dim seen As New HashSet(Of Form)
        Dim tm As New Timer With {.Interval = 150}
        AddHandler tm.Tick, Sub()
                                ' Boxes are matched by their type name, not by their caption, so
                                ' every message box that is open and visible is caught.
                                For Each m In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                    If Not seen.Add(m) Then Continue For
                                    ' Yes is found either by its DialogResult or by its text with
                                    ' the accelerator "&" removed; a box without such a button,
                                    ' such as an OK-only one, is closed instead.
                                    Dim yes = m.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = DialogResult.Yes OrElse b.Text.Replace("&", "") = "Yes")
                                    If yes IsNot Nothing Then yes.PerformClick() Else m.Close()
                                Next
                            End Sub
        tm.Start()
        Return tm
    End Function

    <Fact>
    Public Sub ArchivesStayUsableAfterARenameFails()
        ' Renaming to a name already taken fails; the next archive is still created.
        Dim tm = AnswerMessages()
        RunArchive(res, tmp, 4, Sub(f)
                                    Find(Of TextBox)(f, "TxtNomeArch").Text = "B002"
                                    Find(Of Button)(f, "BtnAggTable").PerformClick()
                                    Find(Of ComboBox)(f, "ListTabelle").SelectedItem = "A001"
                                    Find(Of TextBox)(f, "TxtNomeArch").Text = "B002"
                                    ' A001 cannot take the name B002 because that table already
                                    ' exists; the box this shows is answered by the timer.
                                    Find(Of Button)(f, "BtnRenameArch").PerformClick()
                                    Find(Of TextBox)(f, "TxtNomeArch").Text = "C003"
                                    Find(Of Button)(f, "BtnAggTable").PerformClick()
                                    f.Close()
                                End Sub)
        tm.Stop()
        ' A001 keeps its name after the failed rename, and C003 is created all the same.
        Assert.Equal({"A001", "B002", "C003"}, Query(res, "SELECT name FROM sqlite_master WHERE type='table' ORDER BY name"))
    End Sub

    <Fact>
    Public Sub APointsFileWithAStoredNameStoresNothingAndIsKept()
        ' The second name is already in A001, so no point of the file is stored and the file stays.
        Dim punti = Path.Combine(tmp, "punti.txt")
        ' Each line holds a name followed by ten Chr(1) separators, so all the fields after the
        ' name are empty.
        File.WriteAllLines(punti, {"N1", "PF01/0010/A001"}.Select(Function(n) n & New String(Chr(1), 10)), Text.Encoding.Default)
        Dim tm = AnswerMessages()
        Dim fin As New frmInPunti With {.ThpResDir = res, .FilePunti = punti}
        WhenForm(Function(x) x Is fin, Sub(x)
                                          Find(Of ComboBox)(x, "ListTabelle").SelectedItem = "A001"
                                          Find(Of Button)(x, "BtnAggiungi").PerformClick()
                                          x.Close()
                                      End Sub)
        ShowGuarded(fin)
        tm.Stop()
        Assert.True(File.Exists(punti))
        Assert.Empty(Query(res, "SELECT nome FROM A001 WHERE nome='N1'"))
    End Sub

    <Fact>
    Public Sub LatitudeTypedAsWholeDegreesWithADotIsStored()
        ' "45." (degrees and a dot) is shown and stored as whole degrees.
        RunArchive(res, tmp, 4, Sub(f)
                                    Dim grid = Find(Of DataGridView)(f, "GridPunti")
                                    ' Row 4 of the grid is PF05, the point read back in the
                                    ' assertion below.
                                    grid.CurrentCell = grid("lat", 4)
                                    grid.BeginEdit(True)
                                    grid.EditingControl.Text = "45."
                                    grid.EndEdit()
                                    f.Close()
                                End Sub)
        ' The stored latitude is in degrees, minutes and seconds, with four decimals on the
        ' seconds.
        Assert.Equal({"45°00'00.0000"""}, Query(res, "SELECT lat FROM A001 WHERE nome='PF05/0010/A001'"))
    End Sub
End Class
