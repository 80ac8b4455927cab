Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports MappeInternet
Imports MapServer

''' <summary>The WMS dialogs and the parcel report, driven as a user does, against the loopback WMS stand-in.</summary>
Public Class WmsTests
    Implements IDisposable
    ''' <summary>
    ''' One server per test: xUnit builds a new instance of the class for each test, so every test
    ''' gets its own port and its own folder, and Dispose stops this server.
    ''' </summary>
    Private ReadOnly srv As WmsStandIn
    ''' <summary>
    ''' A unique temporary folder, with the Guid in "N" format so it has no hyphens. Both dialogs
    ''' receive it and write their wmsM, wmsG and wmsB subfolders here, and the parcel lookup writes
    ''' featurepart.htm here. Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "mi_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' TestHost.Init runs first, before any form or setting is touched. The port is known only
    ''' after StartStandIn has filled it through its ByRef argument, which is why the setting is
    ''' saved last.
    ''' </summary>
    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(dir)
        Dim port As Integer
        srv = StartStandIn(port)
        ' The dialogs' internet check opens the page this setting names: the stand-in here.
        SaveSetting("DrasanexN", "generale", "verifinternet", "http://127.0.0.1:" & port & "/")
    End Sub

    ''' <summary>The map-server stand-in, started on a free loopback port.</summary>
    Friend Shared Function StartStandIn(ByRef port As Integer) As WmsStandIn
        ' Binding to port 0 lets the operating system choose a free loopback port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        ' LocalEndpoint holds the assigned port only after Start has bound the socket.
        port = CType(l.LocalEndpoint, IPEndPoint).Port
        ' The probe listener is stopped so that WmsStandIn can bind the same port next.
        l.Stop()
        Dim srv As New WmsStandIn(port)
        srv.Start()
        Return srv
    End Function

    ''' <summary>
    ''' The server stops first, then the setting is removed so that later tests do not find a URL
    ''' that no longer answers, and then the folder and all its files are deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        srv.Stop()
        DeleteSetting("DrasanexN", "generale", "verifinternet")
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Runs each step on the next new visible window (the dialog, then the windows it opens).</summary>
    Friend Shared Sub Steps(ParamArray acts As Action(Of Form)())
        ' Steps are consumed strictly in order. The WinForms timer keeps ticking inside any modal
        ' loop that an action opens with ShowDialog or a message box, so a window opened by one
        ' step receives the next step.
        Dim q As New Queue(Of Action(Of Form))(acts)
        Dim seen As New HashSet(Of Form)
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                ' The last visible entry of Application.OpenForms is taken as the
                                ' newest window.
                                Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                                ' Waits for the next tick when nothing is visible, when this
                                ' window already had its step, or when no steps remain.
                                If f Is Nothing OrElse seen.Contains(f) OrElse q.Count = 0 Then Return
                                seen.Add(f)
                                Dim act = q.Dequeue()
                                ' The timer stops before the last action runs, because that action
                                ' may block in a nested modal loop and no further ticks are
                                ' wanted.
                                If q.Count = 0 Then tm.Stop()
                                act(f)
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Answers every message box that opens (its caption logged) until the returned timer is disposed.</summary>
    Friend Shared Function CloseMessages(log As List(Of String)) As Timer
        ' The caller must dispose the returned timer, as the Using at the refusal test does. Until
        ' then, every visible window whose runtime type name is "MessageBoxForm" is logged by
        ' caption and closed.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                ' ToList takes a snapshot because closing a form changes OpenForms
                                ' while it is being enumerated.
                                For Each m In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToList()
                                    log.Add(m.Text)
                                    m.Close()
                                Next
                            End Sub
        tm.Start()
        Return tm
    End Function

    Friend Shared Function Find(Of T As Control)(f As Form, name As String) As T
        ' Controls.Find with True searches nested containers as well. First throws when no control
        ' has the name and CType throws on the wrong type, so a renamed control fails the test at
        ' once.
        Return CType(f.Controls.Find(name, True).First(), T)
    End Function

    ''' <summary>Clicks the message box button whose caption starts with one of the given texts.</summary>
    Friend Shared Sub Press(f As Form, ParamArray captions As String())
        ' Only the direct buttons of f are searched. "&" mnemonics are removed and a
        ' case-insensitive prefix match is used, so "Yes" and "Sì" can both be offered. When no
        ' button matches, the window is simply closed.
        Dim b = f.Controls.Cast(Of Control)().OfType(Of Button)().
            FirstOrDefault(Function(x) captions.Any(Function(c) x.Text.Replace("&", "").StartsWith(c, StringComparison.OrdinalIgnoreCase)))
        If b IsNot Nothing Then b.PerformClick() Else f.Close()
    End Sub

    ''' <summary>The connection file is named after the connection, characters illegal in file names made "_".</summary>
    <Theory>
    <InlineData("Catasto prova", "Catasto_prova")>
    <InlineData("Catasto 1/2", "Catasto_1_2")>
    Public Sub ConnectionFileHoldsCapabilities(name As String, fileName As String)
        Dim messages As New List(Of String)
        ' The single step runs on FrmCfgWmsMap once ShowDialog below has shown it.
        Steps(Sub(f)
                  Find(Of TextBox)(f, "TxtServerWMS").Text = srv.Url
                  Find(Of Button)(f, "BtnConfig").PerformClick()
                  Find(Of TextBox)(f, "TxtNomeServer").Text = name
                  ' Larger than the server's MaxHeight (2048): refused with a message.
                  Find(Of ComboBox)(f, "ListTileSize").Text = "4096"
                  ' The hook is registered before the first BtnSel click, so the refusal box it
                  ' opens is captured and answered OK. Assert.Single later proves that the second
                  ' click, with 512, saved without any message.
                  TestHost.OnNextForm(Sub(m)
                                          messages.Add(m.Text)
                                          Press(m, "OK")
                                      End Sub)
                  Find(Of Button)(f, "BtnSel").PerformClick()
                  Find(Of ComboBox)(f, "ListTileSize").Text = "512"
                  Find(Of Button)(f, "BtnSel").PerformClick()
              End Sub)
        ' ShowDialog returns only when the step's actions have closed the dialog.
        Using f As New FrmCfgWmsMap(dir, dir)
            f.ShowDialog()
        End Using
        Assert.Single(messages)
        ' The file name comes from the Theory data: in "Catasto 1/2" both the space and the slash
        ' become "_", giving "Catasto_1_2".
        Dim lines = File.ReadAllLines(Path.Combine(dir, "wmsM", fileName))
        Dim c1 = Chr(1)
        ' Expected lines are the URL with "?" appended, the tile size twice, then the version and
        ' the "CRS" keyword of 1.3.0. The list lines end every item with Chr(1), including the
        ' last, so two layers A and B give "A" & c1 & "B" & c1. Styles hold one "default" per
        ' layer.
        Assert.Equal({srv.Url & "?", "512", "512", "1.3.0", "CRS", "upgrade", "upgrade",
                      String.Join(c1, WmsStandIn.Layers) & c1,
                      String.Join(c1, {"EPSG:4258", "EPSG:4326", "EPSG:25832", "EPSG:25833", "EPSG:25834"}) & c1,
                      String.Concat(Enumerable.Repeat("default" & c1, WmsStandIn.Layers.Length))}, lines)
    End Sub

    <Fact>
    Public Sub OverlayScriptsForGoogleAndBing()
        Steps(Sub(f)
                  Find(Of TextBox)(f, "TxtServerWMS").Text = srv.Url
                  Find(Of Button)(f, "BtnConfig").PerformClick()
                  ' The dot in "Cat.2" turns into "_" both in the file name and in the JavaScript
                  ' variable WMS_Cat_2.
                  Find(Of TextBox)(f, "TxtNomeServer").Text = "Cat.2"
                  Find(Of TextBox)(f, "TxtWMS_ver").Text = "1.3.0"
                  Dim layers = Find(Of CheckedListBox)(f, "ListLayer")
                  ' Only the first two layers are checked, so LAYERS lists exactly those two, in
                  ' list order.
                  layers.SetItemChecked(0, True)
                  layers.SetItemChecked(1, True)
                  Find(Of Button)(f, "BtnSel").PerformClick()
              End Sub)
        Using f As New FrmCfgWMS(dir, dir)
            f.ShowDialog()
        End Using
        ' wmsG holds the Google Maps ImageMapType script and wmsB the Bing TileLayer script for
        ' the same connection.
        Dim g = File.ReadAllText(Path.Combine(dir, "wmsG", "Cat_2"))
        Assert.StartsWith("var WMS_Cat_2 = new google.maps.ImageMapType({", g)
        Assert.Contains("var url = """ & srv.Url & "?"";", g)
        Assert.Contains("url += ""&LAYERS=CP.CadastralParcel,fabbricati"";", g)
        Assert.Contains("url += ""&SRS=EPSG:4326"";", g)
        Assert.Contains("opacity:0.5,", g)
        Dim b = File.ReadAllLines(Path.Combine(dir, "wmsB", "Cat_2"))
        Assert.Equal("uriConstructor: '" & srv.Url & "?REQUEST=GetMap&SERVICE=WMS&VERSION=1.3.0&LAYERS=CP.CadastralParcel,fabbricati&FORMAT=image/png&TRANSPARENT=TRUE&SRS=EPSG:4326&CRS=EPSG:4326&STYLES=" &
                     String.Join(",", Enumerable.Repeat("default", 2)) & "&BBOX={bbox}&WIDTH=256&HEIGHT=256',", b(1))
        Assert.Equal("WMS_Cat_2 = new Microsoft.Maps.TileLayer({", b(5))
    End Sub

    ''' <summary>The capabilities are shown in the text editor, then Yes fills version and image size.</summary>
    <Fact>
    Public Sub CatastoSettingsFromCapabilities()
        ' Windows are recorded as type name plus hash code, so each one is handled only once. Two
        ' are expected: the capabilities shown in the editor, and the Yes box.
        Dim version As String = Nothing, width As String = Nothing, others As New List(Of String)
        Steps(Sub(f)
                  ' This inner timer is started before BtnConfig, so it runs inside the modal
                  ' loops that the click opens.
                  Dim tm As New Timer With {.Interval = 200}
                  AddHandler tm.Tick, Sub()
                                          Dim w = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                                          If w Is Nothing OrElse w Is f OrElse others.Contains(w.GetType().Name & w.GetHashCode()) Then Return
                                          others.Add(w.GetType().Name & w.GetHashCode())
                                          ' A message box is answered Yes in English or Italian;
                                          ' any other window, such as the editor, is closed.
                                          If w.GetType().Name = "MessageBoxForm" Then Press(w, "Yes", "Sì") Else w.Close()
                                      End Sub
                  tm.Start()
                  Find(Of TextBox)(f, "TxtServerWMS").Text = srv.Url
                  Find(Of Button)(f, "BtnConfig").PerformClick()
                  ' It is disposed once BtnConfig returns, so the later cancel click opens nothing
                  ' that it would handle.
                  tm.Dispose()
                  ' The values are read before cancelling, because Cancel closes the dialog.
                  version = Find(Of TextBox)(f, "TxtVerServer").Text
                  width = Find(Of TextBox)(f, "TxtWidth").Text
                  Find(Of Button)(f, "btn_annulla").PerformClick()
              End Sub)
        Using f As New frm_CfgMapCat With {.ThpTempDir = dir}
            f.ShowDialog()
        End Using
        Assert.Equal(2, others.Count)
        ' The width is 2048, the server's MaxHeight.
        Assert.Equal({"1.3.0", "2048"}, {version, width})
    End Sub

    ''' <summary>An image width that is not a number is refused with a warning, and the dialog stays open.</summary>
    <Fact>
    Public Sub CatastoSettingsWithNonNumericWidthRefused()
        Dim messages As New List(Of String), stillOpen As Boolean
        Steps(Sub(f)
                  ' Every other required field gets "1", so only the width can cause the refusal.
                  For Each n In {"TxtServerWMS", "TxtVerServer", "TxtHeight", "TxtLayerParticelle", "TxtLayerFabbricati", "TxtLayerStrade", "TxtLayerAcque", "TxtLayerProvince", "TxtLayerFogli", "TxtLayerGraffe", "TxtLayerNumeri"}
                      Find(Of TextBox)(f, n).Text = "1"
                  Next
                  ' The letter O in place of a zero makes the width non-numeric.
                  Find(Of TextBox)(f, "TxtWidth").Text = "2O48"
                  ' Disposing the timer at End Using confines the captured messages to those
                  ' raised by this click.
                  Using CloseMessages(messages)
                      Find(Of Button)(f, "BtnSel").PerformClick()
                  End Using
                  ' The dialog is still visible after the click only if the save was refused.
                  stillOpen = f.Visible
                  f.Close()
              End Sub)
        Using f As New frm_CfgMapCat With {.ThpTempDir = dir}
            f.ShowDialog()
        End Using
        ' Exactly one message box was raised, captioned "Attenzione".
        Assert.Equal({"Attenzione"}, messages)
        Assert.True(stillOpen)
    End Sub

    ''' <summary>Cadastral WMS settings typed and saved, then read by the parcel lookup: the parcel report from GetFeatureInfo.</summary>
    <Fact>
    Public Sub ParcelReportFromSavedServer()
        ' The first dialog saves the cadastral settings, and the lookup below reads them back.
        Steps(Sub(f)
                  Find(Of TextBox)(f, "TxtServerWMS").Text = srv.Url
                  Find(Of TextBox)(f, "TxtVerServer").Text = "1.3.0"
                  Find(Of TextBox)(f, "TxtWidth").Text = "2048"
                  Find(Of TextBox)(f, "TxtHeight").Text = "2048"
                  For Each n In {"TxtLayerParticelle", "TxtLayerFabbricati", "TxtLayerStrade", "TxtLayerAcque", "TxtLayerProvince", "TxtLayerFogli", "TxtLayerGraffe", "TxtLayerNumeri"}
                      ' All eight layer fields name the same server layer.
                      Find(Of TextBox)(f, n).Text = "CP.CadastralParcel"
                  Next
                  Find(Of Button)(f, "BtnSel").PerformClick()
              End Sub)
        Using f As New frm_CfgMapCat With {.ThpTempDir = dir}
            f.ShowDialog()
        End Using
        Dim shown As String = Nothing
        ' A second Steps catches the window that InfoParticella opens and closes it, so the call
        ' can return. If no window opens, shown stays Nothing.
        Steps(Sub(f)
                  shown = f.GetType().Name
                  f.Close()
              End Sub)
        ' x=500050, y=4600050 in zone 33: sheet 1, parcel 22 of the stand-in's 50 m grid.
        Call New cls_mappe(TestHost.ResDir, dir, "").InfoParticella(500050, 4600050, 0.7, 0.26, 33, 1, 1, "")
        Assert.NotNull(shown)
        ' featurepart.htm is written into dir. Rows are counted back from "</tbody>": tb-1 is the
        ' Google error row, tb-2 the link, tb-3 the parcel and tb-5 the system, where zone 33
        ' shows as EPSG:25833.
        Dim html = File.ReadAllLines(Path.Combine(dir, "featurepart.htm"))
        Assert.Equal("<head>", html(0))
        Assert.Equal("<meta http-equiv=""X-UA-Compatible"" content=""IE=edge"">", html(3))
        Dim tb = Array.IndexOf(html, "</tbody>")
        Assert.Equal("<tr><th scope=""col"">Particella</th><td>22</td></tr>", html(tb - 3))
        Assert.Equal("<tr><th scope=""col"">Sistema</th><td>EPSG:25833</td></tr>", html(tb - 5))
        Assert.Equal("<tr><th scope=""col"">Consulta rendite</th><td><a href=""https://sister.agenziaentrate.gov.it/CitizenVisure/index.do"" target=""_blank"" >Accedi al servizio</a></td></tr>",
                     html(tb - 2))
        ' The Google services (https, not reachable here) add their error row last.
        Assert.StartsWith("<tr><th scope=""col"">Servizi Google non attivi</th>", html(tb - 1))
    End Sub
End Class
