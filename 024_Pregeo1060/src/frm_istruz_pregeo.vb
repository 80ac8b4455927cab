''' <summary>
''' Instruction dialog whose continue button simply closes it.
''' </summary>
Public Class frm_istruz_pregeo

    Private Sub btnProsegui_Click(sender As Object, e As EventArgs) Handles btnProsegui.Click
        Me.Close()
    End Sub
End Class
