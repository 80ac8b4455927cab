' Offers a static InputBox-style call that builds a ZalvoroInputBoxForm, fills its prompt, title
' and default text, shows it modally and returns the typed text, or an empty string when the
' dialog is not closed with OK.
Imports System.Windows.Forms

Public NotInheritable Class ThpInputBox
    ''' <summary>
    ''' The private constructor keeps the class usable only through its shared methods.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared _result As String = String.Empty
    Private Shared _dialogResult As DialogResult = DialogResult.Cancel

    Public Shared Function Show(Prompt As String, Optional Title As String = "", Optional DefaultResponse As String = "", Optional XPos As Integer = -1, Optional YPos As Integer = -1) As String

        Using frm = New ZalvoroInputBoxForm()
            frm.SetPrompt(Prompt)
            ' An empty or missing title falls back to "Input".
            frm.SetTitle(If(String.IsNullOrEmpty(Title), "Input", Title))
            frm.SetDefaultText(DefaultResponse)

            ' The position is applied only when both coordinates are non-negative; -1 in either
            ' keeps the form's own start position.
            If XPos >= 0 AndAlso YPos >= 0 Then
                frm.StartPosition = FormStartPosition.Manual
                frm.Location = New Drawing.Point(XPos, YPos)
            End If

            ' A cancelled dialog and a confirmed empty entry both return an empty string.
            If frm.ShowDialog() = DialogResult.OK Then
                Return frm.GetInputText()
            Else
                Return String.Empty
            End If
        End Using

    End Function

    Public Shared Function InputBox(Prompt As String, Optional Title As String = "", Optional DefaultResponse As String = "", Optional XPos As Integer = -1, Optional YPos As Integer = -1) As String
        Return Show(Prompt, Title, DefaultResponse, XPos, YPos)
    End Function

End Class
