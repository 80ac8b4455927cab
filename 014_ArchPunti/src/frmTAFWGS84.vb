Imports Language.Lingue.ModGlobalTranslate

''' <summary>
''' Chooses a TAF file with WGS84 longitude/latitude (tab-separated: name, longitude, latitude)
''' among the files of the Taf resource folder, with the maximum residual and whether points
''' that already have lat/long are computed again.
''' </summary>
Public Class frmTAFWGS84

    Public Property DrasanexResDir As String
    Public Property DrasanexTempDir As String
    Public Property FileTAFWGS84 As String = ""
    Public Property TollNPll As Single

    Private Sub frmTAFWGS84_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        For Each ctl As Control In Me.Controls
            ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
        Next
        ListFile.Items.Clear()
        If System.IO.Directory.Exists(DrasanexResDir & "\Taf") Then
            For Each f As String In System.IO.Directory.GetFiles(DrasanexResDir & "\Taf")
                If Not System.IO.Path.GetFileName(f).Equals("urltaf.dat", StringComparison.OrdinalIgnoreCase) Then
                    ListFile.Items.Add(System.IO.Path.GetFileName(f))
                End If
            Next
        End If
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        If ListFile.SelectedIndex < 0 Then
            MessageBox.Show(TradGlob.TraduciDaMemoria("Selezionare un file"), TradGlob.TraduciDaMemoria("Attenzione"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        FileTAFWGS84 = DrasanexResDir & "\Taf\" & ListFile.SelectedItem.ToString
        TollNPll = CSng(Val(TxtToll.Text.Replace(",", ".")))
        Me.Close()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        FileTAFWGS84 = ""
        Me.Close()
    End Sub
End Class
