Imports System.IO
Imports Xunit

''' <summary>
''' The field-controller forms and the drone-mission sender, run as the start shows them, on a copy of the sample
''' device folder (Data/Devices; the Obsato TPS memory Data/TPS as the drive-like device "E:") served by the
''' MediaDevices stand-in.
''' </summary>
Public Class DeviceTests
    ''' <summary>
    ''' Root is the device tree the forms browse and Tmp receives temporary files and the .thr
    ''' output; both sit under a per-test folder.
    ''' </summary>
    Private ReadOnly Root As String
    Private ReadOnly Tmp As String
    Private ReadOnly Data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    Public Sub New()
        TestHost.Init()
        ' A new GUID folder for each test keeps one test's file edits away from the others;
        ' nothing here deletes it afterwards.
        Dim d = Path.Combine(Path.GetTempPath(), "ImportDllDevices", Guid.NewGuid().ToString("N"))
        Root = Path.Combine(d, "root")
        Tmp = Path.Combine(d, "tmp")
        Directory.CreateDirectory(Tmp)
        Copy(Path.Combine(Data, "Devices"), Root)
        ' The instrument memory is copied into a folder literally named "E:" inside Root, which
        ' the instrument tests then pick as a drive.
        Copy(Path.Combine(Data, "TPS"), Path.Combine(Root, "E:"))
        ' Set for the whole process, so each test points the forms at its own copy.
        Environment.SetEnvironmentVariable("MEDIADEVICES_ROOT", Root)
    End Sub

    Private Shared Sub Copy(src As String, dst As String)
        For Each f In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
            ' Keeps each file's path relative to src; the + 1 skips the separator after src.
            Dim t = Path.Combine(dst, f.Substring(src.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(t))
            File.Copy(f, t)
        Next
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Pick(f As Form, list As String, text As String)
        Dim lv = Ctl(Of ListView)(f, list)
        ' Selects the first item whose text matches exactly; First throws if there is none.
        lv.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text).Selected = True
    End Sub

    Private Shared Sub Click(f As Form, name As String)
        Ctl(Of Button)(f, name).PerformClick()
    End Sub

    ''' <summary>Shows the form modally, runs act on it, answers its message boxes with their first button, and
    ''' closes it if act left it open.</summary>
    Private Shared Sub Show(frm As Form, act As Action(Of Form))
        ' A WinForms timer ticks on the UI thread inside the modal loop, so every 200 ms it can
        ' press the first button of any visible message box that would otherwise block ShowDialog.
        Dim boxes As New Timer With {.Interval = 200}
        AddHandler boxes.Tick, Sub()
                                   ' ToList takes a snapshot, because pressing a button closes a
                                   ' box and changes OpenForms while the loop runs.
                                   For Each m In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                       m.Controls.OfType(Of Button)().First().PerformClick()
                                   Next
                               End Sub
        boxes.Start()
        TestHost.OnNextForm(Sub(f)
                                act(f)
                                ' When act leaves the form open, closing it here ends ShowDialog.
                                If f.Visible Then f.Close()
                            End Sub)
        frm.ShowDialog()
        ' The timer is stopped and the form disposed only after the modal loop has returned.
        boxes.Stop()
        frm.Dispose()
    End Sub

    ''' <summary>Device, memory and job chosen on the wizard's three pages, then Import.</summary>
    Private Function ImportFrom(frm As Form, job As String, Optional opts As String() = Nothing, Optional off As String() = Nothing) As String
        Dim thr = Path.Combine(Tmp, "out.thr")
        ' CallByName sets the properties late-bound, so one helper serves every form type.
        CallByName(frm, "FileTHR", CallType.Let, thr)
        CallByName(frm, "ThpTempDir", CallType.Let, Tmp)
        ' The property is found ignoring case, so both "Modo" and "modo" match; forms without it
        ' are left as they are. Imports here use 1, while the reload tests use 2.
        Dim modo = frm.GetType().GetProperty("Modo", Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
        If modo IsNot Nothing Then modo.SetValue(frm, 1S)
        Show(frm, Sub(f)
                      ' Photos would ask for a folder; automatic processing only tells the caller.
                      For Each o In {"OpImpImg", "OpElabLib"}.Concat(If(off, {}))
                          For Each c In f.Controls.Find(o, True).OfType(Of CheckBox)()
                              c.Checked = False
                          Next
                      Next
                      For Each o In If(opts, {})
                          Ctl(Of CheckBox)(f, o).Checked = True
                      Next
                      ' The pages are walked in order (device, memory, job), each Next click
                      ' coming after its pick.
                      Pick(f, "ListaTablet", "Tablet1")
                      Click(f, "BtnAvanti1")
                      Pick(f, "ListaMemorie", "Interna")
                      Click(f, "BtnAvanti2")
                      Pick(f, "ListaRilievi", job)
                      Click(f, "BtnImp")
                  End Sub)
        ' CR is removed so assertions can use vbLf alone; when no file was written the result is
        ' "".
        Return If(File.Exists(thr), File.ReadAllText(thr).Replace(vbCr, ""), "")
    End Function

    <Theory>
    <InlineData("FrmXPad", "Rilievo1.raw", "#titolo#~Cantiere1", "#stazione_gps#~BASE1", "P1|", "#stazione#~S1~1.55")>
    <InlineData("FrmCube", "Lotto1.pd", "#stazione_gps#~BASE1", "P1|", "P3|")>
    <InlineData("FrmSurvX", "Strada1.pd", "#stazione_gps#~BASE1", "P2|")>
    <InlineData("FrmSurvPad", "Strada1.pd", "#stazione_gps#~BASE1", "P2|")>
    <InlineData("FrmNuva", "Nuwa1.tw", "#stazione_gps#~BASE1", "P1|")>
    <InlineData("FrmLandStar", "Piazza1.db", "#stazione_gps#~BASE1", "P1|", "#stazione#~S1~1.55", "|10:34:00|~#passnoto#~S1|1000|2000|100|")>
    <InlineData("FrmHiSurvey", "Viale1.db", "#stazione_gps#~BASE1", "P3|")>
    Public Sub ImportsAJobFromTheController(form As String, job As String, ParamArray expected As String())
        ' The form type is looked up by name in the assembly that holds ThImport.
        Dim frm = CType(Activator.CreateInstance(GetType(ImportDll.ThImport).Assembly.GetType("ImportDll." & form)), Form)
        Dim thr = ImportFrom(frm, job)
        Assert.StartsWith("#titolo#", thr)
        For Each block In expected
            ' Expected blocks use "~" for line breaks, which is turned into vbLf before the
            ' search.
            Assert.Contains(block.Replace("~", vbLf), thr)
        Next
    End Sub

    <Fact>
    Public Sub ImportsACubeJobWhosePointsAllHangOnABase()
        ' Without the Cube's own plane coordinates, the rovers tied to BASE1 are the whole survey.
        Dim thr = ImportFrom(New ImportDll.FrmCube, "Lotto1.pd", off:={"OpPuntiCube"})
        Assert.Contains("#stazione_gps#" & vbLf & "BASE1", thr)
        Assert.Contains("P2|", thr)
    End Sub

    <Fact>
    Public Sub CubePolylineKeepsItsVertexOrderWhenAPointWithoutNameIsDropped()
        Dim dir = Path.Combine(Root, "Tablet1", "Interna", "ObsatoCube", "Project", "Lotto1", "Data")
        ' Only the copy is edited, so Lotto1.pd stays as shipped.
        File.Copy(Path.Combine(dir, "Lotto1.pd"), Path.Combine(dir, "Lotto2.pd"))
        ' Stored in the order P1, (no name), P2, P3; by their Ordering the line runs (no name), P2, P1, P3.
        Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(dir, "Lotto2.pd"))
            cn.Open()
            ' The nameless point 4 is added, and the vertex Ordering values are 2, 0, 1 and 3 for
            ' points 1, 4, 2 and 3. Sorted by Ordering the line runs 4, P2, P1, P3.
            Using cmd As New System.Data.SQLite.SQLiteCommand("INSERT INTO Point VALUES(4,104,'','','',0,1040,2060,103,45.467,9.193,152.5); DELETE FROM CADEntityVertices;" &
                                                              "INSERT INTO CADEntityVertices VALUES(1,1,0,0,0,2),(1,4,0,0,0,0),(1,2,0,0,0,1),(1,3,0,0,0,3)", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Once the nameless vertex is dropped, the line is P2, P1, P3; written from the last
        ' vertex back it ends P3, P1, P2.
        ImportFrom(New ImportDll.FrmCube, "Lotto2.pd")
        ' The polyline is written from its last vertex back.
        Assert.EndsWith(vbLf & "P3" & vbLf & "P1" & vbLf & "P2" & vbLf, File.ReadAllText(Path.Combine(Tmp, "cadstrum.tdl")).Replace(vbCr, ""))
    End Sub

    ''' <summary>Instrument (index in ListStrum) and job chosen on the Obsato wizard's drive "E:", then Import.</summary>
    Private Function ImportObsato(strum As Integer, job As String) As String
        Dim thr = Path.Combine(Tmp, "out.thr")
        ' The drive is listed as the "E:" folder path with a trailing separator; strum is the
        ' ListStrum index, with 0 used for .R15 and 2 for .r20 jobs.
        Show(New ImportDll.FrmObsatoTPS With {.FileTHR = thr, .ThpTempDir = Tmp, .Modo = 1},
             Sub(f)
                 Ctl(Of ComboBox)(f, "ListStrum").SelectedIndex = strum
                 Ctl(Of CheckBox)(f, "OpElabLib").Checked = False
                 Pick(f, "ListaTablet", Path.Combine(Root, "E:") & Path.DirectorySeparatorChar)
                 Click(f, "BtnAvanti1")
                 Pick(f, "ListaRilievi", job)
                 Click(f, "BtnImp")
             End Sub)
        Return File.ReadAllText(thr).Replace(vbCr, "")
    End Function

    <Fact>
    Public Sub ImportsAnObsatoJobFromTheInstrumentDrive()
        Dim txt = ImportObsato(0, "JOB1.R15")
        Assert.Contains("#stazione#" & vbLf & "S1" & vbLf & "1.55", txt)
        Assert.Contains("T2|", txt)
    End Sub

    <Fact>
    Public Sub ObsatoR20WithoutUnitsKeepsItsAnglesInGons()
        File.WriteAllText(Path.Combine(Root, "E:", "Jobs", "JOB4.r20"),
                          "THEODOLITE" & vbCrLf & vbTab & "SETUP" & vbCrLf & vbTab & vbTab & "STN_ID ""S1""" & vbCrLf & vbTab & vbTab & "INST_HT 1.550;" & vbCrLf & vbTab & "END" & vbCrLf &
                          vbTab & "SLOPE" & vbCrLf & vbTab & vbTab & "1,""T1"",0,50.0000,100.0000,14.142,1.800" & vbCrLf & vbTab & "END" & vbCrLf & "END" & vbCrLf)
        ' Without a UNITS block the angles pass through as gons: 50.0000 and 100.0000 are written
        ' as 50 and 100.
        Assert.Contains(vbLf & "T1|50|100|14.142|1.8|", ImportObsato(2, "JOB4.r20"))
    End Sub

    <Fact>
    Public Sub ObsatoR20InDmsReadsWholeMinutes()
        File.WriteAllText(Path.Combine(Root, "E:", "Jobs", "JOB5.r20"),
                          "HEADER" & vbCrLf & vbTab & "UNITS" & vbCrLf & vbTab & vbTab & "ANGULAR DMS" & vbCrLf & vbTab & "END" & vbCrLf & "END" & vbCrLf &
                          "THEODOLITE" & vbCrLf & vbTab & "SETUP" & vbCrLf & vbTab & vbTab & "STN_ID ""S1""" & vbCrLf & vbTab & vbTab & "INST_HT 1.550;" & vbCrLf & vbTab & "END" & vbCrLf &
                          vbTab & "SLOPE" & vbCrLf & vbTab & vbTab & "1,""T1"",0,45.3000,90.0000,14.142,1.800" & vbCrLf & vbTab & "END" & vbCrLf & "END" & vbCrLf)
        ' In DMS, 45.3000 reads as 45°30', which is 45.5° × 400/360 = 50.55556 gons, and 90°
        ' becomes 100 gons.
        Assert.Contains(vbLf & "T1|50.55556|100|14.142|1.8|", ImportObsato(2, "JOB5.r20"))
    End Sub

    <Fact>
    Public Sub NuwaProjectWithoutPointsIsRefused()
        Dim dir = Path.Combine(Root, "Tablet1", "Interna", "TersusSurvey", "Projects")
        File.Copy(Path.Combine(dir, "Nuwa1.tw"), Path.Combine(dir, "Vuoto.tw"))
        Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(dir, "Vuoto.tw"))
            cn.Open()
            ' The copy is emptied of points, so the import must refuse it and write no .thr file.
            Using cmd As New System.Data.SQLite.SQLiteCommand("DELETE FROM TbSurveyPoint", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ImportFrom(New ImportDll.FrmNuva, "Vuoto.tw")
        Assert.False(File.Exists(Path.Combine(Tmp, "out.thr")))
    End Sub

    <Fact>
    Public Sub FetchesATPadBookWithItsPhotos()
        ' Driven without Show, so no timer answers message boxes; the job name, the imported file
        ' and the photo folder are read from the form afterwards.
        Dim frm As New ImportDll.FrmImpTPad With {.ThpTempDir = Tmp, .modo = 1}
        TestHost.OnNextForm(Sub(f)
                                Pick(f, "ListaTablet", "Tablet1")
                                Click(f, "BtnAvanti1")
                                Pick(f, "ListaMemorie", "Interna")
                                Click(f, "BtnAvanti2")
                                Pick(f, "ListaRilievi", "Libretto1")
                                Click(f, "BtnImp")
                                If f.Visible Then f.Close()
                            End Sub)
        frm.ShowDialog()
        Assert.Equal("Libretto1", frm.NomeJob)
        Assert.True(File.Exists(frm.FileImp))
        Assert.True(File.Exists(Path.Combine(frm.FolderImg, "P1.jpg")))
        frm.Dispose()
    End Sub

    ''' <summary>zone, when given, replaces the UTM zone (line 4) of the sample sr.txt; zone 33 is centred on
    ''' 15 degrees east: 0.261799 rad.</summary>
    <Theory>
    <InlineData(Nothing, "Ricarico 1", "Ricarico_1.raw", "NMP2")>
    <InlineData("33", "Zona33", "Zona33.raw", "LCS,NMUTM 33,PJTM,DMWGS84,EPWGS84,LT0.000000000000,LN0.261799387799,")>
    Public Sub ReloadsPointsAsAnXPadJobOnTheTablet(zone As String, job As String, rawName As String, expected As String)
        Dim sr = Path.Combine(Data, "sr.txt")
        If zone IsNot Nothing Then
            sr = Path.Combine(Tmp, "sr" & zone & ".txt")
            ' Only the line at zero-based index 3 is replaced; all other lines of sr.txt are
            ' copied unchanged.
            File.WriteAllLines(sr, File.ReadAllLines(Path.Combine(Data, "sr.txt")).Select(Function(l, i) If(i = 3, zone, l)))
        End If
        ' With modo 2 the form writes the points of coord.txt onto the tablet as a new job, using
        ' the reference system in sr.
        Show(New ImportDll.FrmXPad With {.ThpTempDir = Tmp, .modo = 2, .FileCoord = Path.Combine(Data, "coord.txt"), .FileSR = sr},
             Sub(f)
                 Pick(f, "ListaTablet", "Tablet1")
                 Click(f, "BtnAvanti1")
                 Pick(f, "ListaMemorie", "Interna")
                 Click(f, "BtnAvanti2")
                 Pick(f, "ListCantieri", "Cantiere1.site")
                 Ctl(Of TextBox)(f, "TxtNomeJob").Text = job
                 Click(f, "BtnRicarica")
             End Sub)
        Dim raw = Path.Combine(Root, "Tablet1", "Interna", "X-PAD", "Cantiere1.site", rawName)
        ' The space in "Ricarico 1" becomes an underscore in the file name. Zone 33 gives a
        ' central meridian of 15° = 0.2617993878 rad.
        Assert.Contains(expected, File.ReadAllText(raw))
    End Sub

    <Fact>
    Public Sub ReloadsCoordinatesIntoTheCubeInputFolder()
        Show(New ImportDll.FrmCube With {.ThpTempDir = Tmp, .Modo = 2, .FileCoord = Path.Combine(Data, "coord.txt"), .FileKML = ""},
             Sub(f)
                 Pick(f, "ListaTablet", "Tablet1")
                 Click(f, "BtnAvanti1")
                 Pick(f, "ListaMemorie", "Interna")
                 Click(f, "BtnAvanti2")
                 Ctl(Of TextBox)(f, "TxtNomeFileRic").Text = "ric1"
                 Click(f, "BtnRicarica")
             End Sub)
        Dim dir = Path.Combine(Root, "Tablet1", "Interna", "ObsatoCube", "Input")
        ' The name "ric1" yields two files, a cartesian one with three decimals and a geocentric
        ' one.
        Assert.StartsWith("P1,1000.000,2000.000,100.000,CASA", File.ReadAllText(Path.Combine(dir, "ric1_cartesiane.txt")))
        Assert.True(File.Exists(Path.Combine(dir, "ric1_geocentriche.txt")))
    End Sub

    <Fact>
    Public Sub SendsADroneMissionToLitchi()
        Dim missions = Path.Combine(Root, "Tablet1", "Interna", "Android", "data", "com.aryuthere.visionplus", "files", "missions")
        Dim send = Sub()
                       ' The mission path is passed with backslashes even though the test builds
                       ' it with forward slashes.
                       Show(New ImportDll.FrmExpMiss With {.NomeFileMiss = Path.Combine(Data, "missione1.csv").Replace("/", "\"), .TipoApp = 1, .ThpTempDir = Tmp},
                            Sub(f)
                                Pick(f, "ListaTablet", "Tablet1")
                                Click(f, "BtnAvanti1")
                                Pick(f, "ListaMemorie", "Interna")
                                Click(f, "BtnCarica")
                            End Sub)
                   End Sub
        send()
        Assert.Equal(File.ReadAllText(Path.Combine(Data, "missione1.csv")), File.ReadAllText(Path.Combine(missions, "missione1.csv")))
        ' A mission of the same name already on the tablet is left alone.
        File.WriteAllText(Path.Combine(missions, "missione1.csv"), "old")
        ' The second send finds a mission of the same name and leaves it as it is; the timer
        ' answers whatever box that raises with its first button.
        send()
        Assert.Equal("old", File.ReadAllText(Path.Combine(missions, "missione1.csv")))
    End Sub
End Class
