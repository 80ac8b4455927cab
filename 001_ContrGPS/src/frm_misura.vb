' Shows two buttons that set the public flags ForzaMis and AnnullaMis for calling code to read,
' and on load sizes the window to fit BtnForza.
Imports System.Windows.Forms

Public Class frm_misura
    Public Property ForzaMis As Boolean
    Public Property AnnullaMis As Boolean
    Private Sub frm_misura_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim L_corr, H_corr As Short
        ' The border and title-bar sizes are added back so the client area ends 6 pixels past
        ' BtnForza's right and bottom edges.
        L_corr = Me.Width - Me.ClientRectangle.Width
        H_corr = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnForza.Left + BtnForza.Width + L_corr + 6
        Me.Height = BtnForza.Top + BtnForza.Height + H_corr + 6
    End Sub
    Private Sub BtnForza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnForza.Click
        ForzaMis = True
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        AnnullaMis = True
    End Sub
End Class
