''' <summary>
''' A modal text-input dialog built on FrmInputBox. Callers set the prompt, title and default text,
''' show it as a dialog, then read the entry back with GetInputText. The confirm and cancel buttons,
''' Enter and Escape each end the dialog with OK or Cancel. Once the form is shown, focus moves to
''' the text box with its contents selected, so typing replaces the default.
''' </summary>
Public Class ZalvoroInputBoxForm
    Inherits FrmInputBox

    Public Sub New()
        ' Init base UI first
        MyBase.New()

        ' Forza uno stile “da finestra”, non da body di pagina
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ShowInTaskbar = False

        ' Risultati dei pulsanti
        Me.btnConf.DialogResult = System.Windows.Forms.DialogResult.OK
        ' With DialogResult set on the buttons, a click alone would end ShowDialog, even apart
        ' from the click handlers below.
        Me.btn_annulla.DialogResult = System.Windows.Forms.DialogResult.Cancel

        ' AcceptButton/CancelButton impostati qui
        Me.AcceptButton = Me.btnConf
        ' These make Enter and Escape work even when focus is outside the text box.
        Me.CancelButton = Me.btn_annulla
    End Sub

    ' --- API semplice ---
    Public Sub SetPrompt(prompt As String)
        lbl_istruz.Text = prompt
    End Sub

    Public Sub SetTitle(title As String)
        Me.Text = title
    End Sub

    Public Sub SetDefaultText(defaultText As String)
        TxtInput.Text = defaultText
        ' Selecting the default lets the first keystroke overwrite it. Shown selects again once
        ' the form is visible.
        TxtInput.SelectAll()
    End Sub

    Public Function GetInputText() As String
        Return TxtInput.Text
    End Function

    ' --- Eventi minimi ---
    Private Sub ZalvoroInputBoxForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        TxtInput.Focus()
        TxtInput.SelectAll()
    End Sub

    Private Sub btnConf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConf.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btn_annulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter and Escape are routed through the buttons, so the same DialogResult and Close path
    ''' runs as for a mouse click.
    ''' </summary>
    Private Sub TxtInput_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtInput.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Suppressing the key keeps the text box from also processing it.
            e.SuppressKeyPress = True
            btnConf.PerformClick()
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Escape Then
            e.SuppressKeyPress = True
            btn_annulla.PerformClick()
        End If
    End Sub

End Class
