Imports System.IO
Imports ContrGPS
Imports Xunit

Public Class ContrGPSTests
    Implements IDisposable
    ''' <summary>
    ''' Every test reads and writes the same Default settings object, so values persist from test to
    ''' test. This is one reason tests are not run in parallel (see the assembly attribute in
    ''' TestHost).
    ''' </summary>
    Private Shared ReadOnly Property Cfg As Global.ContrGPS.My.MySettings
        Get
            Return Global.ContrGPS.My.MySettings.Default
        End Get
    End Property
    ''' <summary>
    ''' Shared so that Dispose can stop the watchdog of the test that just ended; a timer left
    ''' running could close the windows of a later test.
    ''' </summary>
    Private Shared dog As Timer
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own temp folder.
    ''' </summary>
    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), "contrgps-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly ResDir As String = Path.Combine(Temp, "res")
    ' Receiver stand-in position: 45.5 N, 9.2 E, ellipsoidal height 150 m.
    Private Const Pos As String = "--pos 45.5,9.2,150"
    ''' <summary>
    ''' 57.29577951308232 is 180/π. The expected position is held in radians, the unit ReadGPS
    ''' reports.
    ''' </summary>
    Private ReadOnly LatRad As Double = 45.5 / 57.29577951308232, LonRad As Double = 9.2 / 57.29577951308232

    Public Sub New()
        TestHost.Init()
        ' The shipped Controller folders, in a copy the test may change.
        For Each f In Directory.GetFiles(Path.Combine(TestHost.ResDir, "ContrGPS"), "*", SearchOption.AllDirectories)
            ' The part of the path after the source root and its separator is kept, so the folder
            ' tree is rebuilt under ResDir.
            Dim dest = Path.Combine(ResDir, f.Substring(Path.Combine(TestHost.ResDir, "ContrGPS").Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            File.Copy(f, dest)
        Next
        With Cfg
            ' Serial settings are reset to Receiver.Port on every construction, whatever an
            ' earlier test saved.
            .COM_Name = Receiver.Port : .Baud = 9600 : .DataBits = 8 : .Parity = "N" : .StopBits = "1"
            .COMTimeout = 5 : .OpXon = False : .OpRTS = False : .OpDTR = False
            ' Network settings point at the loopback address and Receiver.TcpPort, which the tests
            ' using --tcp listen on.
            .IpAntenna = "127.0.0.1" : .IpPorta = Receiver.TcpPort : .MacAdAntenna = "" : .HostKey = "" : .WiFiTimeout = 5
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If dog IsNot Nothing Then dog.Dispose()
        dog = Nothing
        ' Removes the copied folders and anything a test wrote into them.
        Directory.Delete(Temp, True)
    End Sub

    ''' <summary>Closes every window left open after a while, so a test fails instead of hanging.</summary>
    Private Shared Sub Watchdog(Optional seconds As Integer = 60)
        ' Seconds to milliseconds: the default of 60 gives 60000.
        Dim tm As New Timer With {.Interval = seconds * 1000}
        dog = tm
        AddHandler tm.Tick, Sub()
                                tm.Stop()
                                ' Reverse closes the newest windows first, so a modal child closes
                                ' before its owner. ToList takes a copy, because closing changes
                                ' OpenForms while the loop runs.
                                For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                    f.Close()
                                Next
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Runs act on the first open window of type T, once it is there (a window shown without waiting).</summary>
    Private Shared Sub OnForm(Of T As Form)(act As Action(Of T))
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                ' FirstOrDefault returns the first open form of type T, and a form
                                ' not yet visible is skipped until a later tick.
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                If f Is Nothing OrElse Not f.Visible Then Return
                                tm.Stop()
                                act(f)
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>
    ''' act runs on the UI thread, so the timer fires only while act pumps messages, as a modal
    ''' message box does.
    ''' </summary>
    Private Shared Function Messages(act As Action) As List(Of String)
        ' Every message box that opens while act runs is answered Yes/OK; their texts are returned.
        Dim seen As New List(Of String)
        Dim tm As New Timer With {.Interval = 150}
        AddHandler tm.Tick, Sub()
                                ' LastOrDefault picks the newest visible message box.
                                Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name.Contains("MessageBox"))
                                If box Is Nothing Then Return
                                ' Mono's message box draws its text; the form keeps it in a private field.
                                Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                ' box.Text is the caption. When the private field is missing, only
                                ' the caption is recorded.
                                seen.Add(box.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(box))))
                                ' Any button with Yes or Sì in its text means a question, answered
                                ' Yes so the action carries on; any other box gets OK.
                                box.DialogResult = If(box.Controls.Cast(Of Control)().Any(Function(c) c.Text.Contains("Yes") OrElse c.Text.Contains("Sì")), DialogResult.Yes, DialogResult.OK)
                                box.Close()
                            End Sub
        tm.Start()
        act()
        ' Disposing stops the timer, so boxes opened after act are not answered or recorded.
        tm.Dispose()
        Return seen
    End Function

    ''' <summary>
    ''' The array holds, in order: ok, lat, lon, h, base, latB, pdop, vcv. With onlyCoordinates,
    ''' MisuraCoordinate fills only ok, lat, lon and h, and the rest keep their initial values.
    ''' </summary>
    Private Function Measure(g As ReadGPS, onlyCoordinates As Boolean, Optional precXY As Single = 0.05F) As Object()
        Using parent As New Form
            ' A shown form is passed as the parent of the measuring window and disposed with the
            ' Using block.
            parent.Show()
            Dim lat, lon, h, latB, lonB, hB As Double, base As String = "", pdop, gdop As Single, vcv As Single() = Nothing
            Dim ok = If(onlyCoordinates, g.MisuraCoordinate(parent, precXY, 0.1F, lat, lon, h, True, 2),
                        g.MisuraPunto(parent, precXY, 0.1F, lat, lon, h, base, latB, lonB, hB, pdop, gdop, vcv, True, 2))
            Return {ok, lat, lon, h, base, latB, pdop, vcv}
        End Using
    End Function

    <Fact>
    Public Sub MeasuredPointIsTheAverageOfTheReceiverPosition()
        ' TipoConn 0 goes with the serial-port tests and 1 with the tests whose receiver listens
        ' on --tcp.
        Cfg.AntennaType = "Geomax Zenit 10/20" : Cfg.TipoConn = 0
        Watchdog()
        Using rx As New Receiver("--model ""Geomax Zenit 10/20"" " & Pos & " --noise 0.01")
            Using g As New ReadGPS(Temp)
                Assert.True(g.StartMeasure())
                Dim r = Measure(g, False)
                Assert.True(CBool(r(0)))
                ' 1 cm of noise per epoch; 3 cm on the average is 5e-9 rad.
                Assert.Equal(LatRad, CDbl(r(1)), 8)
                Assert.Equal(LonRad, CDbl(r(2)), 8)
                ' The height must fall within 3 cm of the 150 m given in Pos.
                Assert.InRange(CDbl(r(3)), 149.97, 150.03)
                Assert.Equal("0125", CStr(r(4)))
                Assert.Equal(45.49 * Math.PI / 180, CDbl(r(5)), 9)
                Assert.Equal(1.8F, CSng(r(6)), 3)
                Assert.Equal(0.0001F, CType(r(7), Single())(1), 6)
                Assert.Equal("80", g.ChargeBatt)
                Assert.Equal(9S, g.SatGPS)
                g.StopCommunication()
                Assert.False(g.ConnActive)
            End Using
            ' Received is read after ReadGPS is disposed, so it holds every command the receiver
            ' got, in order.
            Dim cmds = rx.Received()
            ' Assert.Equal checks both order and count, so an extra or reordered command fails the
            ' test.
            Assert.Equal({"GET,DEVICE.INFO.SERIAL", "GET,DEVICE.INFO.FIRMWARE_VER", "LOG,GST,ONTIME,1HZ", "LOG,GSV,ONTIME,1HZ", "LOG,GSA,ONTIME,1HZ",
                          "LOG,GGA,ONTIME,5HZ", "LOG,GEREF,ONTIME,5S", "LOG,GEVCV,ONTIME,1HZ", "GET,DEVICE.POWER_LEVEL", "UNLOGALL"}, cmds)
        End Using
    End Sub

    <Fact>
    Public Sub WiFiReceiverIsFoundAtItsLastAddressAndMeasured()
        Cfg.AntennaType = "EMLID Reach RS" : Cfg.TipoConn = 1
        Watchdog()
        ' --tcp makes the receiver listen on TcpPort, where IpAntenna and IpPorta from the
        ' constructor point.
        Using New Receiver("--model ""EMLID Reach RS"" " & Pos & " --tcp " & Receiver.TcpPort)
            Using g As New ReadGPS(Temp)
                Assert.True(g.StartMeasure())
                Dim r = Measure(g, True)
                Assert.True(CBool(r(0)))
                Assert.Equal(LatRad, CDbl(r(1)), 8)
                Assert.Equal(LonRad, CDbl(r(2)), 8)
                Assert.InRange(CDbl(r(3)), 149.97, 150.03)
                g.StopCommunication()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub NoReceiverOnTheNetworkFailsTheStart()
        ' No receiver is started, so nothing answers on the configured address.
        Cfg.AntennaType = "NMEA generico" : Cfg.TipoConn = 1
        Using g As New ReadGPS(Temp)
            Dim sw = Stopwatch.StartNew()
            Assert.False(g.StartMeasure())
            ' The lower bound shows that the start kept trying for a while before giving up; the
            ' upper bound keeps a hang from passing.
            Assert.InRange(sw.Elapsed.TotalSeconds, 4, 20)
        End Using
    End Sub

    <Fact>
    Public Sub MeasureWaitsForThePrecisionAndCanBeCancelled()
        Cfg.AntennaType = "Obsato S8" : Cfg.TipoConn = 0
        Watchdog()
        ' 20 cm of noise: the receiver reports 0.28 m horizontal precision, more than the 5 cm asked.
        Using New Receiver("--model ""Obsato S8"" " & Pos & " --noise 0.2")
            Using g As New ReadGPS(Temp)
                Assert.True(g.StartMeasure())
                Dim info = ""
                ' Registered before Measure, which blocks until the measuring window is gone.
                OnForm(Of frm_misura)(Sub(f)
                                          ' After 2 s the label is read and Annulla is clicked;
                                          ' Dispose inside Tick keeps the timer from firing again.
                                          Dim tm As New Timer With {.Interval = 2000}
                                          AddHandler tm.Tick, Sub()
                                                                  tm.Dispose()
                                                                  info = f.LblInfo.Text
                                                                  f.BtnAnnulla.PerformClick()
                                                              End Sub
                                          tm.Start()
                                      End Sub)
                Dim r = Measure(g, False)
                ' A cancelled measure returns False.
                Assert.False(CBool(r(0)))
                Assert.Equal("Precisione NON raggiunta, attendere ...", info)
                g.StopCommunication()
            End Using
        End Using
    End Sub

    ''' <summary>Pumps window messages until cond holds or seconds pass.</summary>
    Private Shared Function WaitFor(cond As Func(Of Boolean), seconds As Integer) As Boolean
        Dim sw = Stopwatch.StartNew()
        ' DoEvents lets timers and other UI-loop work run while waiting; Sleep keeps the loop from
        ' spinning at full speed.
        Do Until cond() OrElse sw.Elapsed.TotalSeconds > seconds
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        ' cond is checked once more, so a condition that turned true just as time ran out still
        ' counts.
        Return cond()
    End Function

    <Fact>
    Public Sub StartAfterAFailedOpenReadsThePositionWithTheLogOn()
        Cfg.AntennaType = "NMEA generico" : Cfg.TipoConn = 0
        Watchdog()
        Using g As New ReadGPS(Temp) With {.LogON = True}
            ' The receiver is still off: no port.
            Dim msgs = Messages(Sub() Assert.False(g.StartMeasure()))
            Assert.Contains(msgs, Function(m) m.Contains("Errore nella comunicazione"))
            Using New Receiver("--model ""NMEA generico"" " & Pos)
                Assert.True(g.StartMeasure())
                ' LatRad > 0 works as a "position read" test because the position in Pos is north
                ' of the equator.
                Assert.True(WaitFor(Function() g.LatRad > 0, 10))
                Assert.Equal(LatRad, g.LatRad, 6)
                ' Logging is switched off before stopping the communication.
                g.LogON = False
                g.StopCommunication()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LostNetworkLinkIsReported()
        Cfg.AntennaType = "NMEA generico" : Cfg.TipoConn = 1
        Watchdog()
        ' Not in a Using block, because the receiver is disposed partway through the test.
        Dim rx As New Receiver("--model ""NMEA generico"" " & Pos & " --tcp " & Receiver.TcpPort)
        Using g As New ReadGPS(Temp)
            Assert.True(g.StartMeasure())
            Assert.True(WaitFor(Function() g.LatRad > 0, 10))
            ' The receiver is switched off while connected.
            Dim msgs = Messages(Sub()
                                    ' The receiver goes away while the link is open, and three
                                    ' seconds of message pumping let the loss be noticed and its
                                    ' box be shown inside Messages.
                                    rx.Dispose()
                                    WaitFor(Function() False, 3)
                                End Sub)
            Assert.Contains(msgs, Function(m) m.Contains("La connessione si è disattivata"))
            g.StopCommunication()
        End Using
    End Sub

    <Fact>
    Public Sub MeasureSecondsAboveTheLimitAreRefused()
        ' SecMis starts at 5, so an unchanged 5 after the click shows the value typed was not
        ' stored.
        Using f As New frm_ConfMis With {.SecMis = 5, .PrecXY = 0.05F, .PrecZ = 0.1F, .PrecTraccH = 0.1F, .PrecTraccV = 0.1F, .LimTracc = 1, .DistMinRic = 1, .MaxPtiMisCont = 100}
            f.Show()
            f.TxtSecMis.Text = "40000"
            Dim msgs = Messages(Sub() f.BtnConf.PerformClick())
            Assert.Contains(msgs, Function(m) m.Contains("Il numero di secondi della misura deve essere al massimo"))
            Assert.Equal(5S, f.SecMis)
        End Using
    End Sub

    Private Sub RunSetup(act As Action(Of frm_setup))
        ' The setup window works on the copied folders, so profiles and files it writes stay
        ' inside Temp.
        Using f As New frm_setup With {.ThpResDir = ResDir, .ThpTempDir = Temp}
            Watchdog()
            ' OnNextForm takes the newest visible form, which is the setup window itself once
            ' ShowDialog shows it.
            TestHost.OnNextForm(Sub(w) act(CType(w, frm_setup)))
            ' ShowDialog blocks until act closes the window or the watchdog does.
            f.ShowDialog()
        End Using
    End Sub

    Private Shared Sub SelectItem(list As ListView, text As String)
        ' First throws when no item has that text, which fails the test at once.
        Dim item = list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text)
        item.Selected = True
    End Sub

    <Fact>
    Public Sub ProgrammingSendsTheProfileAndMakesItCurrent()
        Dim msgs As List(Of String) = Nothing
        Using rx As New Receiver("--model ""Obsato S9""")
            RunSetup(Sub(f)
                         f.lst_porta.Text = Receiver.Port
                         f.TxtTimeout.Text = "1"
                         SelectItem(f.ListProfili, "Obsato S9.prf")
                         msgs = Messages(Sub() f.BtnProgAntenna.PerformClick())
                         f.Close()
                     End Sub)
            Dim profile = File.ReadAllLines(Path.Combine(ResDir, "Controller", "Profili", "Obsato S9.prf"))
            ' Everything after the "[start setup]" line is what the receiver should get. If the
            ' marker were missing, IndexOf gives −1, +1 gives 0, and the whole file would be
            ' expected.
            Dim sent = profile.Skip(Array.IndexOf(profile, "[start setup]") + 1).ToArray()
            Assert.Equal(sent, rx.Received())
        End Using
        Assert.Contains(msgs, Function(m) m.Contains("Ricevitore configurato con successo. Per attivare le modifiche"))
        ' After a successful programming, the profile becomes current and the receiver type is
        ' taken from it.
        Assert.Equal("Obsato S9.prf", Cfg.ProfiloCorr)
        Assert.Equal("Obsato S9", Cfg.AntennaType)
    End Sub

    <Fact>
    Public Sub EmptyNumericFieldNeitherStopsProgrammingNorLeavingTheWindow()
        Dim msgs As New List(Of String)
        Using New Receiver("--model ""Obsato S8""")
            RunSetup(Sub(f)
                         f.lst_porta.Text = Receiver.Port
                         f.TxtTimeout.Text = "1"
                         ' An empty numeric field, which must stop neither the programming nor the
                         ' save on leaving.
                         f.TxtPortaIp.Text = ""
                         SelectItem(f.ListProfili, "Obsato S8.prf")
                         msgs = Messages(Sub() f.BtnProgAntenna.PerformClick())
                         ' OnDeactivate is invoked on the Form base to raise Deactivate as leaving
                         ' the window does. An exception thrown there comes back as a
                         ' TargetInvocationException and fails the test.
                         GetType(Form).GetMethod("OnDeactivate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                         f.Close()
                     End Sub)
        End Using
        Assert.Contains(msgs, Function(m) m.Contains("Ricevitore configurato con successo"))
        Assert.Equal("Obsato S8.prf", Cfg.ProfiloCorr)
    End Sub

    <Fact>
    Public Sub ProgrammingStopsAtTheFirstError()
        Dim prf = Path.Combine(ResDir, "Controller", "Profili", "Prova.prf")
        ' Two header lines, the marker, then three commands. The receiver is expected to answer
        ' RESET,ALL with an error, so the third command must never be sent.
        File.WriteAllLines(prf, {"Geomax Zenit 10/20", "gps|Geomax Zenit 10/20", "[start setup]", "SET,GPS.ELE_MASK,10", "RESET,ALL", "SET,GPS.SBAS,DISABLE"})
        Dim msgs As List(Of String) = Nothing
        Using rx As New Receiver("--model ""Geomax Zenit 10/20""")
            RunSetup(Sub(f)
                         f.lst_porta.Text = Receiver.Port
                         f.TxtTimeout.Text = "1"
                         SelectItem(f.ListProfili, "Prova.prf")
                         msgs = Messages(Sub() f.BtnProgAntenna.PerformClick())
                         f.Close()
                     End Sub)
            ' Only the commands up to the one that failed reach the receiver.
            Assert.Equal({"SET,GPS.ELE_MASK,10", "RESET,ALL"}, rx.Received())
        End Using
        Assert.Contains(msgs, Function(m) m.Contains("Errore in fase di inizializzazione") AndAlso m.Contains("RESET,ALL,ERROR"))
        Assert.DoesNotContain(msgs, Function(m) m.Contains("configurato con successo"))
    End Sub

    ''' <summary>The setup's Ntrip tab downloads the sourcetable of the caster stand-in (user ab, password cd) with the given password; the messages shown are returned.</summary>
    Private Function DownloadSourcetable(password As String) As List(Of String)
        ' The .snt lines are name, host, port, user and password. Only the password varies, and it
        ' decides whether the caster accepts the login.
        File.WriteAllLines(Path.Combine(ResDir, "Controller", "Ntrip", "Caster locale.snt"), {"Caster locale", "127.0.0.1", CStr(Caster.Port), "ab", password})
        Dim msgs As List(Of String) = Nothing
        Using New Caster("ab", "cd")
            RunSetup(Sub(f)
                         ' BtnDownloadNtrip sits on the Ntrip tab, which is selected first.
                         f.TabSetup.SelectedTab = f.TabNtrip
                         SelectItem(f.ListNTrip, "Caster locale.snt")
                         msgs = Messages(Sub() f.BtnDownloadNtrip.PerformClick())
                         f.Close()
                     End Sub)
        End Using
        Return msgs
    End Function

    <Fact>
    Public Sub SourcetableIsDownloadedAndItsMountpointsListed()
        Dim msgs = DownloadSourcetable("cd")
        Assert.Contains(msgs, Function(m) m.Contains("Elenco mountpoints scaricato con successo"))
        Dim mou = Path.Combine(ResDir, "Controller", "Ntrip", "Caster locale.mou")
        ' The downloaded table is saved as the .mou file, checked here by its closing line.
        Assert.Contains("ENDSOURCETABLE", File.ReadAllText(mou))
        ' The mountpoint choice (frm_prof's button) lists each STR line and hands back its mountpoint and format.
        Dim rows As String()() = Nothing
        Using prof As New frm_prof With {.ThpResDir = ResDir}
            ' CaricaDati fills the lists before the window is shown.
            prof.CaricaDati()
            prof.Show()
            prof.ListRTK.SelectedIndex = 1
            prof.ListNtrip.Text = "Caster locale.snt"
            TestHost.OnNextForm(Sub(w)
                                    Dim sel = CType(w, frm_selmou)
                                    ' Each row becomes the texts of its subitems, in column order.
                                    rows = sel.ListMount.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(x) x.Text).ToArray()).ToArray()
                                    sel.ListMount.Items(2).Selected = True
                                    sel.ListMount.Items(2).Focused = True
                                    ' The non-public SelezionaMountPoint is invoked directly,
                                    ' after item 2 is selected and focused.
                                    GetType(frm_selmou).GetMethod("SelezionaMountPoint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(sel, Nothing)
                                    sel.BtnOk.PerformClick()
                                End Sub)
            prof.BtnSelMount.PerformClick()
            Assert.Equal({"NEAR_RTCM3", "RTCM 3.2", "GPS+GLO", "Rete di stazioni", "RTK L1 & L2"}, rows(0))
            Assert.Equal({"MI01_RTCM3", "RTCM 3.1", "GPS", "Base singola", "RTK L1"}, rows(2))
            Assert.Equal("MI01_RTCM3", prof.LblMount.Text)
            ' The format is shown without its space: "RTCM 3.1" from the row becomes "RTCM3.1".
            Assert.Equal("RTCM3.1", prof.LblFormato.Text)
        End Using
    End Sub

    <Fact>
    Public Sub WrongCredentialsAreReported()
        Dim msgs = DownloadSourcetable("xx")
        Assert.Contains(msgs, Function(m) m.Contains("Username e password non corretti"))
        ' With refused credentials no .mou file is written.
        Assert.False(File.Exists(Path.Combine(ResDir, "Controller", "Ntrip", "Caster locale.mou")))
    End Sub

    <Fact>
    Public Sub ProfileWithNtripCorrectionsIsWrittenAndReadBack()
        Dim ntrip = Path.Combine(ResDir, "Controller", "Ntrip")
        File.WriteAllLines(Path.Combine(ntrip, "Rete.snt"), {"Rete", "127.0.0.1", "2101", "ab", "cd"})
        ' A ready .mou file with one STR line means no caster is needed. Its fields, split on ';',
        ' give mountpoint VRS_RTCM3 and format RTCM 3.2.
        File.WriteAllText(Path.Combine(ntrip, "Rete.mou"), "SOURCETABLE 200 OK" & vbCrLf & "STR;VRS_RTCM3;VRS;RTCM 3.2;1004(1);2;GPS;Net;ITA;45;9;1;1;g;none;B;N;9600;" & vbCrLf & "ENDSOURCETABLE" & vbCrLf)
        ' Aggiungi profilo: the receiver, GPRS corrections through a provider and a caster's mountpoint.
        Dim said As List(Of String) = Nothing, enabled As Boolean
        RunSetup(Sub(f)
                     ' The profile window opens from BtnAggProf. The handler for the mountpoint
                     ' window is queued inside it, before BtnSelMount opens that window.
                     TestHost.OnNextForm(Sub(w)
                                             Dim prof = CType(w, frm_prof)
                                             prof.ListGPS.Text = "Geomax Zenit 10/20"
                                             prof.ListRTK.Text = "GPRS Interno"
                                             prof.ListProvider.Text = "TIM.pro"
                                             prof.ListNtrip.Text = "Rete.snt"
                                             prof.TxtProfilo.Text = "Cantiere"
                                             TestHost.OnNextForm(Sub(w2)
                                                                     Dim sel = CType(w2, frm_selmou)
                                                                     sel.ListMount.Items(0).Selected = True
                                                                     GetType(frm_selmou).GetMethod("SelezionaMountPoint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(sel, Nothing)
                                                                     sel.BtnOk.PerformClick()
                                                                 End Sub)
                                             prof.BtnSelMount.PerformClick()
                                             ' Read after the mountpoint window closes: the
                                             ' profile window must be enabled again.
                                             enabled = prof.Enabled
                                             said = Messages(Sub() prof.BtnConf.PerformClick())
                                             ' Closed only if saving left it open.
                                             If prof.Visible Then prof.Close()
                                         End Sub)
                     f.BtnAggProf.PerformClick()
                     f.Close()
                 End Sub)
        Assert.True(enabled)
        Assert.Equal({"Nuovo profilo: Profilo creato con successo"}, said)
        Dim lines = File.ReadAllLines(Path.Combine(ResDir, "Controller", "Profili", "Cantiere.prf"))
        ' The first line may start with a UTF-8 byte order mark (U+FEFF), which TrimStart removes.
        Assert.Equal("Geomax Zenit 10/20", lines(0).TrimStart(ChrW(&HFEFF)))
        Assert.Contains("SET,NETWORK.APN,ibox.tim.it", lines)
        Assert.Contains("SET,NETWORK.ADDR,127.0.0.1", lines)
        Assert.Contains("SET,NETWORK.MOUNTPOINT,VRS_RTCM3", lines)
        ' User and password are written as user|password.
        Assert.Contains("SET,NETWORK.MOUNTPOINTUSERPASS,ab|cd", lines)
        ' The difference type comes from the mountpoint's RTCM 3.2 format.
        Assert.Contains("SET,GPS.BASE.DIFF_TYPE,RTCM3", lines)
        ' Modifica profilo reads the header back into the profile window.
        Dim back As String() = Nothing
        RunSetup(Sub(f)
                     SelectItem(f.ListProfili, "Cantiere.prf")
                     TestHost.OnNextForm(Sub(w)
                                             Dim p = CType(w, frm_prof)
                                             back = {p.ListGPS.Text, p.ListRTK.Text, p.ListProvider.Text, p.ListNtrip.Text, p.LblMount.Text, p.LblFormato.Text, p.TxtProfilo.Text}
                                             p.BtnAnnulla.PerformClick()
                                         End Sub)
                     f.BtnModProf.PerformClick()
                     f.Close()
                 End Sub)
        ' Every field of the profile window comes back from the saved profile, with the format
        ' again written without its space.
        Assert.Equal({"Geomax Zenit 10/20", "GPRS Interno", "TIM.pro", "Rete.snt", "VRS_RTCM3", "RTCM3.2", "Cantiere"}, back)
    End Sub

    <Fact>
    Public Sub ProviderIsSavedAndShownAgain()
        Dim shown As String() = Nothing
        RunSetup(Sub(f)
                     ' The provider fields sit on TabPage1.
                     f.TabSetup.SelectedTab = f.TabPage1
                     f.TxtNomeProv.Text = "Vodafone" : f.TxtAPN.Text = "web.omnitel.it" : f.TxtUserID.Text = "u" : f.TxtPassword.Text = "p" : f.TxtPin.Text = "1234"
                     f.BtnAggProv.PerformClick()
                     ' The fields are cleared, so the values shown next can only come from the
                     ' saved file.
                     f.TxtNomeProv.Text = "" : f.TxtAPN.Text = ""
                     f.ListProvider.SelectedItem = "Vodafone.pro"
                     GetType(frm_setup).GetMethod("VisualizzaProvider", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
                     shown = {f.TxtNomeProv.Text, f.TxtAPN.Text, f.TxtUserID.Text, f.TxtPassword.Text, f.TxtPin.Text}
                     f.Close()
                 End Sub)
        ' The .pro file holds name, APN, user, password and PIN, one per line.
        Assert.Equal({"Vodafone", "web.omnitel.it", "u", "p", "1234"}, File.ReadAllLines(Path.Combine(ResDir, "Controller", "GPRSprov", "Vodafone.pro")))
        Assert.Equal({"Vodafone", "web.omnitel.it", "u", "p", "1234"}, shown)
    End Sub

    <Fact>
    Public Sub ConnectionSettingsAreSavedWhenTheWindowIsLeft()
        RunSetup(Sub(f)
                     f.lst_baud.Text = "38400"
                     f.OpWiFi.Checked = True
                     f.TxtPortaIp.Text = "5017"
                     f.TxtWiFiTimeout.Text = "2"
                     ' What the window manager raises when the operator leaves the window.
                     GetType(Form).GetMethod("OnDeactivate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                     f.Close()
                 End Sub)
        Assert.Equal(38400, Cfg.Baud)
        Assert.Equal(1S, Cfg.TipoConn)
        Assert.Equal(5017, Cfg.IpPorta)
        ' A search timeout outside 5..600 s falls back to 30.
        Assert.Equal(30S, Cfg.WiFiTimeout)
        ' Settings never saved before: a save that did not read the receiver type keeps its default (Mono wrote it as empty).
        For Each f In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories)
            File.Delete(f)
        Next
        ' Only Baud is set before saving; AntennaType is never read or assigned.
        Dim fresh As New Global.ContrGPS.My.MySettings With {.Baud = 4800}
        fresh.Save()
        ' A new instance reads back the saved file, and the receiver type must still be its
        ' default.
        Assert.Equal("Nessuno", New Global.ContrGPS.My.MySettings().AntennaType)
    End Sub
End Class
