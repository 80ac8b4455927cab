''' <summary>
''' Asks for the number of rows and columns and inserts the table into TextControl at the input
''' position. ShowDialog returns OK only when the table was added.
''' </summary>
Public Class frmInsertTable

    Public Property TextControl As TXTextControl.TextControl

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        ' Table ids used by the report scripts start at 11; a table inserted here takes the next free id above 100.
        Dim id As Integer = 101
        While TextControl.Tables.Item(id) IsNot Nothing
            id += 1
        End While
        If TextControl.Tables.Add(CInt(NumRighe.Value), CInt(NumColonne.Value), id) Then
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Impossibile inserire la tabella in questa posizione"), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub frmInsertTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Text)
        LblRighe.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(LblRighe.Text)
        LblColonne.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(LblColonne.Text)
        BtnAnnulla.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(BtnAnnulla.Text)
    End Sub

End Class
