Imports Language.Lingue
Imports Xunit

Public Class TraduttoreTests
    Public Sub New()
        TestHost.Init()
    End Sub

    <Fact>
    Public Sub TranslatesFromTheShippedDatabase()
        Assert.Equal("Warning", Traduci("Attenzione", "ENG", "TabMsg"))
        Assert.Equal("Atención", TradGlob.Traduci("Attenzione", "SPA", "TabMsg"))
        ' Spaces at the ends come back one each side; a missing row keeps the Italian text.
        Assert.Equal(" &Cancel ", TradGlob.Traduci("  &Annulla  ", "ENG"))
        Assert.Equal("Nessuna riga", TradGlob.Traduci("Nessuna riga", "ENG", "TabMsg"))
        ' Italian: line-break marks only.
        Assert.Equal("a" & vbCrLf & "b", TradGlob.Traduci("a¤b", "ITA", "TabMsg"))
        ' No text gives an empty one in every language, Italian too.
        Assert.Equal("", TradGlob.Traduci(Nothing, "ITA"))
        ' A language or table name that is no identifier never reaches the database.
        Assert.Equal("Attenzione", TradGlob.Traduci("Attenzione", "ENG; DROP", "TabMsg"))
    End Sub

    <Fact>
    Public Sub LoadsCaptionsIntoMemory()
        Dim t As New Traduttore(IO.Path.Combine(TestHost.ResDir, "Lingue.db"))
        Assert.True(t.CaricaTraduzioniInMemoria(IO.Path.Combine(TestHost.ResDir, "Lingue.db"), "FRA"))
        Assert.Equal("&Confirmer", t.TraduciDaMemoria("&Conferma"))
        Assert.Equal("Sconosciuto", t.TraduciDaMemoria("Sconosciuto"))
    End Sub
End Class
