Imports Xunit

''' <summary>
''' Each test's constructor calls TestHost.Init before any dialog opens, so OnNextForm can hook the
''' next form that is shown.
''' </summary>
Public Class InputBoxTests
    Public Sub New()
        TestHost.Init()
    End Sub

    ''' <summary>
    ''' Searches the whole control tree, nested containers included, and takes the first match;
    ''' First throws when no control has that name, so a renamed control fails here.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True).First(), T)
    End Function

    <Fact>
    Public Sub ReturnsTheTypedTextOnConfirmAndEmptyOnCancel()
        Dim caption As String = Nothing
        ' The callback runs on the dialog that Show is about to open. It reads the cancel caption
        ' before pressing confirm, because the form is gone once confirm closes it.
        TestHost.OnNextForm(Sub(f)
                                caption = Find(Of Button)(f, "btn_annulla").Text
                                Find(Of TextBox)(f, "TxtInput").Text = "Punto 12"
                                Find(Of Button)(f, "btnConf").PerformClick()
                            End Sub)
        Assert.Equal("Punto 12", EvreRia.ThpInputBox.Show("Nome del punto", "Seleziona", "10", -1, -1))
        ' The caption went through the translator loaded from the database.
        Assert.Equal(Language.Lingue.TradGlob.TraduciDaMemoria("&Annulla"), caption)

        TestHost.OnNextForm(Sub(f)
                                Find(Of TextBox)(f, "TxtInput").Text = "scartato"
                                Find(Of Button)(f, "btn_annulla").PerformClick()
                            End Sub)
        ' Cancel throws away the typed text: the result is the empty string, not "scartato".
        Assert.Equal("", EvreRia.ThpInputBox.InputBox("Nome del punto", "", "x"))
    End Sub
End Class
