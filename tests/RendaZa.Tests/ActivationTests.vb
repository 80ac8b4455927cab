Imports System.IO
Imports ConfigLib
Imports Xunit

''' <summary>Activation, verification and deactivation against the licence stand-in, which always refuses.</summary>
Public Class ActivationTests
    Implements IDisposable

    ''' <summary>
    ''' The result the activator returns when it grants no module: 17 characters, the same length as
    ''' the module strings these tests pass in, so an assert against it shows that every local
    ''' module flag was cleared.
    ''' </summary>
    Private Const Zeros As String = "00000000000000000"
    ''' <summary>
    ''' Records each request that reaches it as the script name, a space and the request body; the
    ''' tests read Received to learn which calls were sent, in which order and with which key.
    ''' </summary>
    Private ReadOnly server As New LicenceServer()

    Public Sub New()
        TestHost.Init()
        ' The internet check pings the host this setting names; here it is this machine.
        ConfigManager.SetSettingOnMemory("PingHost", "127.0.0.1")
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so the port is
    ''' released and PingHost is reset to loopback for the next test, because some tests point it at
    ''' an unreachable name.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
        ConfigManager.SetSettingOnMemory("PingHost", "127.0.0.1")
    End Sub

    ''' <summary>
    ''' The constructor takes the server's base URL and a second part joined by a pipe, the same
    ''' form the start-up test passes on the command line; each call gives a fresh activator.
    ''' </summary>
    Private Function Activator() As DrasanexActivator
        Return New DrasanexActivator(server.BaseUrl & "|TOKEN")
    End Function

    <Fact>
    Public Sub ActivationChecksTheInputAndIsRefusedByTheServer()
        ' The stored user is blanked first, so the final assert proves that a refused activation
        ' stores none.
        ConfigManager.SetSettingOnMemory("UtenteDrasanex", "")
        Dim mods = "11111111111111111", ute = "", key = "", data As Date
        ' The handler tries three inputs in turn, each answered by one message box: a header under
        ' 8 characters, a key of only four groups, then a well-formed key in lower case.
        Dim msgs = Dialogs.Run(Sub() Activator().AttivaLicenza(mods, "PCID", "PC01", ute, key, data),
                               Sub(f)
                                   Ctl(Of TextBox)(f, "TxtUte").Text = "SHORT"
                                   Ctl(Of TextBox)(f, "TxtChiave").Text = "AAAA-BBBB-CCCC-DDDD-EEEE"
                                   Click(f, "BtnCont")
                                   Ctl(Of TextBox)(f, "TxtUte").Text = "STUDIO ROSSI"
                                   Ctl(Of TextBox)(f, "TxtChiave").Text = "AAAA-BBBB-CCCC-DDDD"
                                   Click(f, "BtnCont")
                                   ' The lower-case key passes the format check and reaches the
                                   ' server, and both the recorded request and the key handed back
                                   ' are upper case, so the key is upper-cased before it is sent.
                                   Ctl(Of TextBox)(f, "TxtChiave").Text = "aaaa-bbbb-cccc-dddd-eeee"
                                   Click(f, "BtnCont")
                               End Sub)
        Assert.Equal({"Intestazione non corretta. Minimo 8 caratteri", "Formato della chiave non valido",
                      "Chiave di licenza o utente non trovati"}, msgs)
        Assert.Equal(Zeros, mods)
        Assert.Equal("AAAA-BBBB-CCCC-DDDD-EEEE", key)
        Assert.Contains(server.Received, Function(r) r.StartsWith("thp_attiva.php ") AndAlso r.Contains("""chiave"":""AAAA-BBBB-CCCC-DDDD-EEEE"""))
        Assert.Equal("", ConfigManager.GetSetting("UtenteDrasanex", ""))
    End Sub

    <Fact>
    Public Sub CancelledOrOfflineActivationGivesNoModules()
        Dim mods = "11111111111111111", ute = "", key = "", data As Date
        Dialogs.Run(Sub() Activator().AttivaLicenza(mods, "PCID", "PC01", ute, key, data), Sub(f) Click(f, "btn_annulla"))
        Assert.Equal(Zeros, mods)
        ' A name under .invalid never resolves, so the internet check fails before any request is
        ' made.
        ConfigManager.SetSettingOnMemory("PingHost", "offline.invalid")
        mods = "11111111111111111"
        Dim msgs = Dialogs.Run(Sub() Activator().AttivaLicenza(mods, "PCID", "PC01", ute, key, data))
        Assert.Equal({"Nessuna connessione Internet disponibile"}, msgs)
        Assert.Equal(Zeros, mods)
        ' Neither the cancelled nor the offline activation sent anything to the server.
        Assert.Empty(server.Received)
    End Sub

    <Fact>
    Public Sub VerificationRefusedOnlineKeepsLocalModulesOffline()
        Dim data As Date
        ' A reachable server that refuses gives all-zero modules, whatever the caller held
        ' locally.
        Assert.Equal(Zeros, Activator().VerificaLicenza("PCID", "STUDIO ROSSI", "AAAA-BBBB-CCCC-DDDD-EEEE", "11111111111111111", 1000000, data))
        Assert.StartsWith("thp_verifica.php ", server.Received.Single())
        ' No answer from the server (here: nothing listens) keeps the caller's modules, as does no internet.
        Dim down As New DrasanexActivator("http://127.0.0.1:1|TOKEN")
        Assert.Equal("10101010101010101", down.VerificaLicenza("PCID", "U", "K", "10101010101010101", 1000000, data))
        ConfigManager.SetSettingOnMemory("PingHost", "offline.invalid")
        Assert.Equal("10101010101010101", Activator().VerificaLicenza("PCID", "U", "K", "10101010101010101", 1000000, data))
        Assert.Single(server.Received)
    End Sub

    <Fact>
    Public Sub VerificationThroughTheStartOffline()
        ' Offline, Run builds the activator from the type name and its argument, calls the named
        ' method with the remaining strings, converting the number and the date, and prints the
        ' result, which is the local modules unchanged.
        ConfigManager.SetSettingOnMemory("PingHost", "offline.invalid")
        Dim out As New StringWriter()
        Dim old = Console.Out
        Console.SetOut(out)
        Try
            Assert.Equal(0, Start.Program.Run({"RendaZa.DrasanexActivator", server.BaseUrl & "|TOKEN", "VerificaLicenza",
                                               "PCID", "UTENTE01", "AAAA-BBBB-CCCC-DDDD-EEEE", "11100000000000000", "1000000", "2020-01-01"}))
        Finally
            Console.SetOut(old)
        End Try
        Assert.Contains("11100000000000000", out.ToString())
    End Sub

    <Fact>
    Public Sub DeactivationRefusedAndDiagnosticsReported()
        Dim act = Activator()
        Dim ok As Boolean = True
        ' DisattivaLicenza returns False on refusal and shows the server's message.
        Dim msgs = Dialogs.Run(Sub() ok = act.DisattivaLicenza("PCID", "STUDIO ROSSI", "AAAA-BBBB-CCCC-DDDD-EEEE"))
        Assert.False(ok)
        Assert.Equal({"Chiave non trovata"}, msgs)
        act.ResetOraAvvio("PCID", "STUDIO ROSSI", "AAAA-BBBB-CCCC-DDDD-EEEE")
        ' The reset is sent without a dialog, and both requests are recorded in the order they
        ' were called.
        Assert.Equal({"thp_disattiva.php", "thp_reset_avvio.php"}, server.Received.Select(Function(r) r.Split(" "c)(0)))
        Assert.Contains("✓ Raggiungibile", act.TestConnettivita())
        ' The log keeps the raw answer of every API call, here the refusal.
        Assert.Contains("ChiamaApi risposta: {""esito"":""NON_TROVATO""", File.ReadAllText(act.GetLogFilePath()))
    End Sub
End Class
