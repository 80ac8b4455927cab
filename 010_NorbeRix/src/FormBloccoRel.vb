''' <summary>
''' Asks the title and the text of a report text block. Annulla stays True unless the block is
''' confirmed with OK.
''' </summary>
Public Class FormBloccoRel

    Public Property Annulla As Boolean = True

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        Annulla = False
        Close()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        Annulla = True
        Close()
    End Sub

    Private Sub FormBloccoRel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Annulla = True
        For Each c As Control In {Me, LblTitolo, LblContenuto, BtnOk, BtnAnnulla}
            c.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
        Next
    End Sub

End Class
