Public Class frm_infoCMD

    Public SiBmp As Boolean 'booleana c'è bitmap
    Public ImgCMD As Bitmap 'immagine del cmd

    'sub chiude form
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    'sub che carica la bitmap e il rettangolo
    Private Sub frm_infoCMD_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

        'Inserisce bitmap se c'è
        If SiBmp = True Then
            Dim dimbmp As Single
            ' Width-to-height ratio; ImgCMD must be set whenever SiBmp is True. A 200x100 image
            ' gives 2.
            dimbmp = ImgCMD.Width / ImgCMD.Height
            If ImgCMD.Height > Me.Height - 10 Then
                ' A tall image is scaled to Height-20. With Height 550 and ratio 0.5 it is drawn
                ' 265x530, and the form width becomes 450+12+265+10=737.
                Me.Width = BtnClose.Left + BtnClose.Width + 12 + (Me.Height - 20) * dimbmp + 10
                e.Graphics.DrawImage(ImgCMD, LblDescr.Left + LblDescr.Width + 10, 10, (Me.Height - 20) * dimbmp, Me.Height - 20)
            Else
                Me.Width = BtnClose.Left + BtnClose.Width + 12 + ImgCMD.Width + 10
                e.Graphics.DrawImage(ImgCMD, LblDescr.Left + LblDescr.Width + 10, 10, ImgCMD.Width, ImgCMD.Height)
            End If
        End If

        'Crea rettengolo che separa la form dal restante della pagina
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, Me.Width - 1, Me.Height - 1)
    End Sub


    Private Sub BtnVideo_Click(sender As Object, e As EventArgs) Handles BtnVideo.Click
        Dim Link As String = LblVideo.Text
        ' "Video" is the designer's default text and means no link was given.
        If Link = "Video" Or Link.Trim = "" Then Exit Sub
        'avvia link
        Try
            Process.Start(Link)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
