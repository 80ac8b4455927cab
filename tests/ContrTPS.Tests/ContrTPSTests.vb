Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>Starts the serial-line stand-in (socat pty pair and instrument.py) for one test and stops it.</summary>
Friend Class Instrument
    Implements IDisposable
    Public Const Port As String = "/dev/ttyUSB9"
    ''' <summary>
    ''' Resolved once, on first use of the class, so every Sh call runs the same script path.
    ''' </summary>
    Private Shared ReadOnly Script As String = FindScript()
    Public ReadOnly Log As String = "/tmp/serial-line-ttyUSB9/instrument.log"

    ' Station S1 (100,200,50), instrument height 1.5, prism height 1.5; P1 then P2 are aimed in turn.
    Public Sub New(model As String, Optional delay As String = "0.3")
        ' Worked numbers for P1: it lies 30 m east, 40 m north and 2 m above S1, and --hi equals
        ' --hp so the heights cancel. atan2(30, 40) = 36.87° = 40.9666 gon, and sqrt(50² + 2²) =
        ' 50.040 m. P2 is 20 m west and 20 m south, giving 225° = 250 gon and sqrt(28.284² + 1²) =
        ' 28.302 m. The delay is passed through as text; the stop test uses 20.
        Sh("start tps --model """ & model & """ --station 100,200,50 --hi 1.5 --hp 1.5 --delay " & delay &
           " --target P1,130,240,52 --target P2,80,180,49")
    End Sub

    ''' <summary>
    ''' Walks up from the test output folder, one parent at a time, so the stubs folder must sit in
    ''' one of its ancestors.
    ''' </summary>
    Private Shared Function FindScript() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "stubs", "serial-line", "serial-line.sh"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "stubs", "serial-line", "serial-line.sh")
    End Function

    Private Shared Sub Sh(args As String)
        ' The script's output is read to the end before WaitForExit, so a filled pipe cannot hold
        ' the script and the wait together. A non-zero exit becomes an exception carrying the
        ' arguments.
        Using p = Process.Start(New ProcessStartInfo("sh", """" & Script & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("serial-line.sh " & args)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sh("stop")
    End Sub
End Class

Public Class ContrTPSTests
    Implements IDisposable
    ''' <summary>
    ''' Shared, because Watchdog is Shared. xUnit builds one instance per test and disposes it
    ''' afterwards, so the timer of a finished test cannot close a later test's windows.
    ''' </summary>
    Private Shared dog As Timer
    ' P1 seen from S1: Hz 40.9666 gon, zenith 97.4549 gon, slope distance 50.040 m; P2: 250, 102.2499, 28.302.
    Public Sub New()
        TestHost.Init()
    End Sub

    Private Shared Function C(Of T As Control)(f As Control, name As String) As T
        ' Searches the whole control tree, since the search flag is True. Index 0 throws when no
        ' control has the name, and CType throws when the control is of another type.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Closes every window left open after a while, so a test fails instead of hanging.</summary>
    Private Shared Sub Watchdog(Optional seconds As Integer = 40)
        ' The interval is in milliseconds: the default 40 s gives 40000.
        Dim tm As New Timer With {.Interval = seconds * 1000}
        dog = tm
        ' The tick stops the timer first, so it fires once. The open forms are closed newest
        ' first, so message boxes and nested dialogs go before the forms that own them.
        AddHandler tm.Tick, Sub()
                                tm.Stop()
                                For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                    f.Close()
                                Next
                            End Sub
        tm.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If dog IsNot Nothing Then dog.Dispose()
        dog = Nothing
    End Sub

    ''' <summary>Sets the instrument tab as an operator does: the stand-in's port, the model, a short wait.</summary>
    Private Shared Sub Setup(f As Form, model As String, pointName As String)
        C(Of ComboBox)(f, "lst_porta").Text = Instrument.Port
        C(Of ListBox)(f, "ListStrum").SelectedItem = model
        C(Of ComboBox)(f, "LstAttesa").Text = "Molto Basso"
        C(Of TextBox)(f, "TxtTimeOut").Text = "10"
        ' The WM-less test display raises no Activated, which would copy NomePto into the box.
        C(Of TextBox)(f, "TxtNomePto").Text = pointName
    End Sub

    ''' <summary>
    ''' The callback is registered before ShowDialog, so it runs on the shown form inside the modal
    ''' loop. Without act, the form measures and then accepts. The caller still owns the returned
    ''' form and must dispose it.
    ''' </summary>
    Private Shared Function Measure(model As String, Optional act As Action(Of Form) = Nothing) As MeasurementForm
        ' The list of station names starts with an empty entry. OpensWithNoStationGiven passes
        ' that entry alone.
        Dim frm As New MeasurementForm With {.ListaNomiStaz = {"", "S1"}, .NomePto = "P1", .TitoloForm = "Misura"}
        Watchdog()
        TestHost.OnNextForm(Sub(f)
                                Setup(f, model, "P1")
                                If act Is Nothing Then
                                    C(Of Button)(f, "btn_mis_tot").PerformClick()
                                    C(Of Button)(f, "BtnAccetta").PerformClick()
                                Else
                                    act(f)
                                End If
                            End Sub)
        frm.ShowDialog()
        Return frm
    End Function

    <Theory>
    <InlineData("Geotronics serie 400/500/600")>
    <InlineData("Topcon GTS")>
    <InlineData("Leica TCR")>
    Public Sub MeasuresAnglesAndDistanceFromTheInstrument(model As String)
        Using New Instrument(model)
            Dim frm = Measure(model)
            Assert.False(frm.AnnullaMis)
            Assert.Equal(40.9666, frm.AzimutPass, 3)
            Assert.Equal(97.4549, frm.ZenitPass, 3)
            Assert.Equal(50.04, frm.DistPass, 3)
            Assert.Equal("S1", frm.NomeStaz)
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub AnglesOnlyKeepsTheDistanceAlreadyRead()
        Using New Instrument("Sokkia serie SET")
            Dim frm = Measure("Sokkia serie SET",
                Sub(f)
                    C(Of Button)(f, "btn_mis_tot").PerformClick()
                    ' A reading is pending, so the form asks before the new one.
                    TestHost.OnNextForm(Sub(box) box.DialogResult = DialogResult.Yes)
                    C(Of Button)(f, "btn_mis_ang").PerformClick()
                    C(Of Button)(f, "BtnAccetta").PerformClick()
                End Sub)
            Assert.Equal(250.0, frm.AzimutPass, 3)
            Assert.Equal(102.2499, frm.ZenitPass, 3)
            Assert.Equal(50.04, frm.DistPass, 3)
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub StopSendsTheStopCommandAndBreaksTheWait()
        ' With a 20 s delay, the reading would outlast the 10 s limit asserted below unless the
        ' stop command cuts the wait short.
        Using ins As New Instrument("Leica TCR", "20")
            Dim took As TimeSpan
            Dim frm = Measure("Leica TCR",
                Sub(f)
                    ' The Tick can only fire while btn_mis_tot's handler is still inside
                    ' PerformClick if that handler keeps pumping messages during its wait. The
                    ' stopwatch times the whole click.
                    Dim tm As New Timer With {.Interval = 1500}
                    AddHandler tm.Tick, Sub()
                                            tm.Stop()
                                            C(Of Button)(f, "BtnStop").PerformClick()
                                        End Sub
                    tm.Start()
                    Dim sw = Stopwatch.StartNew()
                    C(Of Button)(f, "btn_mis_tot").PerformClick()
                    took = sw.Elapsed
                    C(Of Button)(f, "BtnClose").PerformClick()
                End Sub)
            Assert.True(took.TotalSeconds < 10, took.ToString())
            ' After the cancelled reading and BtnClose, the distance box shows 0 and AnnullaMis is
            ' set.
            Assert.Equal("0", C(Of TextBox)(frm, "TxtDist").Text)
            Assert.True(frm.AnnullaMis)
            Dim log = File.ReadAllText(ins.Log)
            Assert.Contains("rx b'c'", log)
            Assert.DoesNotContain(" tx ", log)
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub InstrumentSettingsAreKeptForTheNextRun()
        Using New Instrument("Sokkia serie SET")
            ' The first run sets the timeout to 7 and raises OnDeactivate through reflection
            ' before closing. The second, fresh form then shows whether port, model and timeout
            ' carried over.
            Measure("Sokkia serie SET", Sub(f)
                                            C(Of TextBox)(f, "TxtTimeOut").Text = "7"
                                            ' What the window manager raises when the operator leaves the window.
                                            GetType(Form).GetMethod("OnDeactivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                                            f.Close()
                                        End Sub).Dispose()
            ' No OnNextForm handler is queued for the measurement here; the callback only reads
            ' the three boxes and closes the form.
            Dim frm As New MeasurementForm With {.ListaNomiStaz = {"", "S1"}}
            Dim port = "", model = "", timeout = ""
            TestHost.OnNextForm(Sub(f)
                                    port = C(Of ComboBox)(f, "lst_porta").Text
                                    model = CStr(C(Of ListBox)(f, "ListStrum").SelectedItem)
                                    timeout = C(Of TextBox)(f, "TxtTimeOut").Text
                                    f.Close()
                                End Sub)
            frm.ShowDialog()
            frm.Dispose()
            Assert.Equal({Instrument.Port, "Sokkia serie SET", "7"}, {port, model, timeout})
        End Using
    End Sub

    ''' <summary>Runs the reply parser on one line for the named instrument; returns Hz, V, D and the caption of any message.</summary>
    Private Shared Function Parse(model As String, tipo As Short, line As String, Optional message As Boolean = False) As Object()
        Using frm As New MeasurementForm
            Dim lst = C(Of ListBox)(frm, "ListStrum")
            ' The model is added to the list before it is selected, so a name that may be missing
            ' from the form's list can still be selected.
            lst.Items.Add(model)
            lst.SelectedItem = model
            Dim caption As String = ""
            If message Then TestHost.OnNextForm(Sub(box)
                                                    caption = box.Text
                                                    box.Close()
                                                End Sub)
            ' Reflection's Invoke copies ByRef results back into this array, so slots 2 to 4 carry
            ' Hz, V and D. Their starting -1 shows an output the parser left untouched.
            Dim args As Object() = {tipo, line, CSng(-1), CSng(-1), CSng(-1)}
            GetType(MeasurementForm).GetMethod("ProcessaStringaLettura", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, args)
            Return {args(2), args(3), args(4), caption}
        End Using
    End Function

    <Fact>
    Public Sub ReplyParserRules()
        ' GSI-16 block: the first word carries the '*' block mark, angles in 1e-5 gon, distance in mm.
        Dim r = Parse("Leica TCR", 1, "*21.324+0000000004096660 22.324+0000000009745490 31..00+0000000000050040" & vbCrLf)
        Assert.Equal({40.9666F, 97.4549F, 50.04F}, {CSng(r(0)), CSng(r(1)), CSng(r(2))})
        ' A request reading (angles only) always reports a zero distance.
        r = Parse("Geotronics serie 400/500/600", 2, "PN=P1" & vbCr & "HA=40.9666" & vbCr & "VA=97.4549" & vbCr & "DI=50.040" & vbCr)
        Assert.Equal({40.9666F, 97.4549F, 0F}, {CSng(r(0)), CSng(r(1)), CSng(r(2))})
        ' A lone NAK is an instrument error: message, outputs untouched.
        r = Parse("Sokkia serie SET", 1, Chr(&H15), True)
        Assert.Equal({-1.0F, "Attenzione"}, {CSng(r(0)), r(3)})
        ' The "Leica TPS TCxxx" reply reaches its own case, not "choose an instrument".
        r = Parse("Leica TPS TCxxx", 1, "31..00+00050040", True)
        Assert.Equal("Info temporanee", r(3))
    End Sub

    <Fact>
    Public Sub PackedDegreesOnAWholeMinuteGiveTheRightGon()
        ' Hi-Target "?" reply, DDD.MMSS: 90 30' 00" and 45 30' 00" are 100.5556 and 50.5556 gon.
        Dim r = Parse("Hi-Targhet ZTS", 1, "?+00050040+0903000+0453000")
        ' 0903000 reads as 90°30'00" = 90.5°, and 90.5 × 400 / 360 = 100.5556 gon. The V result
        ' r(1) is listed first in the comparison, then Hz r(0).
        Assert.Equal({100.5556, 50.5556}, {Math.Round(CSng(r(1)), 4), Math.Round(CSng(r(0)), 4)})
    End Sub

    <Fact>
    Public Sub OpensWithNoStationGiven()
        Dim frm As New MeasurementForm With {.ListaNomiStaz = {""}, .NomePto = "P1"}
        Dim station As String = Nothing
        Watchdog()
        TestHost.OnNextForm(Sub(f)
                                station = C(Of ComboBox)(f, "ListStaz").Text
                                f.Close()
                            End Sub)
        frm.ShowDialog()
        frm.Dispose()
        Assert.Equal("Nessuna stazione", station)
    End Sub

    <Fact>
    Public Sub StationFromTwoKnownPoints()
        Using New Instrument("Sokkia serie SET")
            ' The three input arrays are parallel, with slot 0 empty in each. The assertion below
            ' expects InListIndex back unchanged as OutListIndex.
            Dim frm As New frm_CalcStaz With {.InNomiPunti = {"", "P1", "P2"}, .InListIndex = {0, 11, 12}, .InDescriz = {"", "PF", "PF"}}
            ' Longer than the default, as the test takes two readings.
            Watchdog(60)
            TestHost.OnNextForm(Sub(f)
                                    C(Of TextBox)(f, "TxtNomeStaz").Text = "s1"
                                    Dim lst = C(Of ListView)(f, "ListMis")
                                    For i = 0 To 1
                                        ' Only one row is selected at each press of BtnAggMis.
                                        ' That row's name is handed to Setup as the point name for
                                        ' the measurement form that BtnAggMis opens.
                                        lst.Items(i).Selected = True
                                        Dim name = lst.Items(i).Text
                                        TestHost.OnNextForm(Sub(m)
                                                                Setup(m, "Sokkia serie SET", name)
                                                                C(Of Button)(m, "btn_mis_tot").PerformClick()
                                                                C(Of Button)(m, "BtnAccetta").PerformClick()
                                                            End Sub)
                                        C(Of Button)(f, "BtnAggMis").PerformClick()
                                        lst.Items(i).Selected = False
                                    Next
                                    C(Of Button)(f, "BtnOk").PerformClick()
                                End Sub)
            frm.ShowDialog()
            Assert.False(frm.AnnullaCalc)
            ' The assertion expects the station typed as s1 to come back upper-cased.
            Assert.Equal("S1", frm.OutNomeStaz)
            Assert.Equal({0, 11, 12}, frm.OutListIndex)
            Assert.Equal(40.9666F, frm.OutListAzimut(1), 3)
            Assert.Equal(250.0F, frm.OutListAzimut(2), 3)
            Assert.Equal(28.302F, frm.OutListDist(2), 3)
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub NewBookRefusesTheReservedTitle()
        Dim frm As New frm_NewLib
        Dim refused As String = ""
        Watchdog()
        TestHost.OnNextForm(Sub(f)
                                C(Of TextBox)(f, "TxtNomeStaz").Text = "100"
                                ' The comma decimal is read as 1.52, as the H_Staz assertion
                                ' shows.
                                C(Of TextBox)(f, "TxtHstaz").Text = "1,52"
                                C(Of TextBox)(f, "TxtTitLib").Text = "Proposta aggiornamento"
                                TestHost.OnNextForm(Sub(box)
                                                        refused = box.Text
                                                        box.Close()
                                                    End Sub)
                                ' The first press, with the reserved title, must raise a message
                                ' box; its caption is caught. The second press, with another
                                ' title, completes the form.
                                C(Of Button)(f, "BtnCrea").PerformClick()
                                C(Of TextBox)(f, "TxtTitLib").Text = "Rilievo lotto 12"
                                C(Of Button)(f, "BtnCrea").PerformClick()
                            End Sub)
        frm.ShowDialog()
        Assert.Equal("Attenzione", refused)
        ' DescrStaz is never typed, yet the form fills in Stazione.
        Assert.Equal({"100", "Rilievo lotto 12", "Stazione"}, {frm.NomeStaz, frm.TitLib, frm.DescrStaz})
        Assert.Equal(1.52F, frm.H_Staz)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub StakeOutSettingsRoundTrip()
        ' The arguments are ByRef. hs takes the typed 1.7, hp keeps 1.6, d3 stays True, voice is
        ' set by the check box, and BtnConf clears cancel.
        Dim hs As Single = 1.55F, hp As Single = 1.6F, d3 = True, voice = False, cancel = True
        TestHost.OnNextForm(Sub(f)
                                C(Of TextBox)(f, "TxtHstaz").Text = "1.7"
                                C(Of CheckBox)(f, "OpIstrVocal").Checked = True
                                C(Of Button)(f, "BtnConf").PerformClick()
                            End Sub)
        Call New GestTPS().ImpostazioniTracciamento(hs, hp, d3, voice, cancel, False)
        Assert.False(cancel)
        Assert.Equal({1.7F, 1.6F}, {hs, hp})
        Assert.True(d3 And voice)
    End Sub

    <Fact>
    Public Sub StakeOutHeightsTakeADecimalComma()
        Dim hs As Single = 1.55F, hp As Single = 1.6F, d3 = False, voice = False, cancel = True
        TestHost.OnNextForm(Sub(f)
                                ' Both heights use a decimal comma and must still parse to 1.7 and
                                ' 1.25.
                                C(Of TextBox)(f, "TxtHstaz").Text = "1,7"
                                C(Of TextBox)(f, "TxtHPrisma").Text = "1,25"
                                C(Of Button)(f, "BtnConf").PerformClick()
                            End Sub)
        Call New GestTPS().ImpostazioniTracciamento(hs, hp, d3, voice, cancel, False)
        Assert.Equal({1.7F, 1.25F}, {hs, hp})
    End Sub

    <Fact>
    Public Sub StakeOutReportRewritesTheFileWithoutDeletedStakes()
        Dim file = Path.GetTempFileName()
        ' The resource is copied to a temporary file, since the report rewrites the file it is
        ' given.
        IO.File.Copy(Path.Combine(TestHost.ResDir, "ContrTPS", "tracciamento.txt"), file, True)
        Watchdog()
        TestHost.OnNextForm(Sub(f)
                                ' Row 1 is deleted after the confirmation box is answered Yes. The
                                ' rewrite keeps the P1 row first and a P3 row next, with its
                                ' trailing time field intact.
                                C(Of ListView)(f, "ListMisTracc").Items(1).Selected = True
                                TestHost.OnNextForm(Sub(box) box.DialogResult = DialogResult.Yes)
                                C(Of Button)(f, "btn_elimina").PerformClick()
                                f.Close()
                            End Sub)
        Call New GestTPS().RapportoTracciamento(file, TestHost.ResDir, Path.GetTempPath(), False)
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal(2, lines.Length)
        Assert.StartsWith("P1;130.000;240.000;52.000;", lines(0))
        Assert.StartsWith("P3;", lines(1))
        Assert.EndsWith(";09:18:27;", lines(1))
        IO.File.Delete(file)
    End Sub
End Class
