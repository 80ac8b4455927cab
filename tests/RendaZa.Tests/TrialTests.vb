Imports ConfigLib
Imports Xunit

''' <summary>Trial, update and registration paths; the trial and update calls refuse here.</summary>
Public Class TrialTests
    Public Sub New()
        TestHost.Init()
    End Sub

    <Fact>
    Public Sub TrialAndUpdateRefuseWithoutTheirServers()
        ' With no server reachable, every call below takes its failure path.
        Dim web As New ClsWeb With {.VerPers = 0}
        Dim ok As Boolean = True
        ' The trial is refused with a message and TrialAttivata returns False.
        Dim msgs = Dialogs.Run(Sub() ok = web.TrialAttivata("PCID", "key", 1000000))
        Assert.False(ok)
        Assert.Equal({"Per avviare la versione dimostrativa è necessario disporre di una connessione Internet attiva."}, msgs)
        Dim fileAgg = "x"
        ' With the last argument False the failure is shown; the call with True below shows
        ' nothing, and both clear fileAgg.
        msgs = Dialogs.Run(Sub() web.VerificaAggiornamenti(1000000, "LIC01", "key", fileAgg, False))
        Assert.Equal("", fileAgg)
        Assert.StartsWith("Impossibile recuperare le informazioni di aggiornamento.", msgs.Single())
        fileAgg = "x"
        Assert.Empty(Dialogs.Run(Sub() web.VerificaAggiornamenti(1000000, "LIC01", "key", fileAgg, True)))
        Assert.Equal("", fileAgg)
        Dim pwd = "x"
        ' TrovaPassword clears its ByRef argument when it finds no password.
        web.TrovaPassword(pwd, "key", 1)
        Assert.Equal("", pwd)
    End Sub

    <Fact>
    Public Sub TrialCodeNeedsSixCharacters()
        Using f As New frm_codetrial()
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       ' Five characters are refused with a message; the
                                       ' six-character code is accepted and the form closes
                                       ' itself, since the handler never closes it.
                                       Ctl(Of TextBox)(d, "TxtCode").Text = "12345"
                                       Click(d, "BtnRegistra")
                                       Ctl(Of TextBox)(d, "TxtCode").Text = "123456"
                                       Click(d, "BtnRegistra")
                                   End Sub)
            Assert.Equal({"Inserire il codice corretto"}, msgs)
            ' Annulla stays False after a valid code, and the code stays readable in the text box
            ' after closing.
            Assert.False(f.Annulla)
            Assert.Equal("123456", Ctl(Of TextBox)(f, "TxtCode").Text)
        End Using
    End Sub

    <Fact>
    Public Sub DemoRegistrationValidatesThenStopsAtTheUnreachableService()
        Using f As New frm_regute()
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       ' Clicking with every field blank gives the first message,
                                       ' about surname or company.
                                       Click(d, "BtnRegistra")
                                       For Each kv In {("TxtCognome", "Rossi"), ("TxtNome", "Mario"), ("TxtSoc", "Studio Rossi"), ("TxtIndirizzo", "Via Roma 1"),
                                                       ("TxtCitta", "Roma"), ("TxtCAP", "00100"), ("TxtEmail", "mario@rossi.example"),
                                                       ("TxtEmailRip", "mario@rossi.example"), ("TxtTelefono", "061234567")}
                                           Ctl(Of TextBox)(d, kv.Item1).Text = kv.Item2
                                       Next
                                       ' The filled form reaches the database, which fails; the
                                       ' form stays open, so the handler's own assert passes.
                                       Click(d, "BtnRegistra")
                                       Assert.True(d.Visible)
                                       ' Cancelling closes the form and sets Annulla; the three
                                       ' messages arrive in the order asserted below.
                                       Click(d, "BtnAnnulla")
                                   End Sub)
            Assert.Equal("Inserire il cognome o la società", msgs(0))
            Assert.StartsWith("Errore di accesso al database [", msgs(1))
            Assert.Equal("Utente già registrato. Impossibile procedere con una nuova registrazione.", msgs(2))
            Assert.True(f.Annulla)
        End Using
    End Sub

    <Fact>
    Public Sub CubeRegistrationRequiresThePurchaseCodeAndStoresTheData()
        ' Blanked first, so the final assert shows the registration stored the code.
        ConfigManager.SetSettingOnMemory("cube_desk_pp", "")
        Using f As New FrmRegCube()
            Dim msgs = Dialogs.Run(Sub() f.ShowDialog(),
                                   Sub(d)
                                       For Each kv In {("TxtNome", "Mario"), ("TxtCognome", "Rossi"), ("TxtSocieta", "Studio Rossi"), ("TxtIndirizzo1", "Roma"),
                                                       ("TxtIndirizzo2", "Via Roma 1"), ("TxtCountry", "Italia"), ("TxtTelefono", "061234567"),
                                                       ("TxtEmail", "mario@rossi.example"), ("TxtCode", "")}
                                           Ctl(Of TextBox)(d, kv.Item1).Text = kv.Item2
                                       Next
                                       ' Everything is filled except the code, which gives the
                                       ' only message; with the code given, the form stores it in
                                       ' purchaseCode and in the setting, then closes.
                                       Click(d, "BtnRegistra")
                                       Ctl(Of TextBox)(d, "TxtCode").Text = "PC-0001"
                                       Click(d, "BtnRegistra")
                                   End Sub)
            Assert.Equal({"Inserire il codice di attivazione"}, msgs)
            Assert.False(f.Annulla)
            Assert.Equal("PC-0001", f.purchaseCode)
            Assert.Equal("PC-0001", ConfigManager.GetSetting("cube_desk_pp", ""))
        End Using
    End Sub

    <Fact>
    Public Sub ActivationChannelIsTheChosenOption()
        Using f As New FrmOpAttivazione()
            Dialogs.Run(Sub() f.ShowDialog(), Sub(d)
                                                  ' OpREG gives channel 3; the same instance is shown
                                                  ' again and cancelling resets TipoAtt to 0.
                                                  Ctl(Of RadioButton)(d, "OpREG").Checked = True
                                                  Click(d, "BtnCont")
                                              End Sub)
            Assert.Equal(3, f.TipoAtt)
            Dialogs.Run(Sub() f.ShowDialog(), Sub(d) Click(d, "btn_annulla"))
            Assert.Equal(0, f.TipoAtt)
        End Using
    End Sub
End Class
