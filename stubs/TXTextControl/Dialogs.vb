' Stand-in for TX Text Control's built-in dialogs (paragraph, list, tabs, styles, image, table,
' page format; find and replace). Each dialog edits a small settings object in a property grid
' and the control applies the values to the selection or the document.
Imports System.ComponentModel

Namespace TXTextControl

    Friend Module PropertyDialog
        ''' <summary>
        ''' Every dialog in this stub is the same generic property grid over a settings object, with
        ''' OK and Annulla buttons. TX Text Control's own dialogs are dedicated forms with their own
        ''' fields.
        ''' </summary>
        Function Show(owner As IWin32Window, title As String, settings As Object) As DialogResult
            Using f As New Form With {.Text = title, .Width = 420, .Height = 360, .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                Dim grid As New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = settings, .ToolbarVisible = False, .HelpVisible = False}
                Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
                Dim cancel As New Button With {.Text = "Annulla", .DialogResult = DialogResult.Cancel}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
                panel.Controls.Add(cancel)
                panel.Controls.Add(ok)
                f.Controls.Add(grid)
                f.Controls.Add(panel)
                f.AcceptButton = ok
                f.CancelButton = cancel
                Return f.ShowDialog(owner)
            End Using
        End Function
    End Module

    Friend Class ParagraphSettings
        Public Property Allineamento As HorizontalAlignment
        Public Property RientroSinistroMm As Single
    End Class

    Friend Class ListSettings
        Public Property Tipo As ListType
        Public Property Numerazione As NumberFormat
        Public Property Livello As Integer = 1
    End Class

    Friend Class TabSettings
        <Description("Posizioni in millimetri separate da ;")>
        Public Property TabulazioniMm As String = ""
    End Class

    Friend Class StyleSettings
        Public Enum NamedStyle
            Normale
            Titolo1
            Titolo2
            Titolo3
        End Enum
        Public Property Stile As NamedStyle
    End Class

    Friend Class ImageSettings
        Public Property LarghezzaPixel As Integer
        Public Property AltezzaPixel As Integer
    End Class

    Friend Class TableSettings
        Public Property ColoreSfondo As Color
        <Description("Spessore dei bordi in twip (0 = nessun bordo)")>
        Public Property SpessoreBordi As Integer
    End Class

    Friend Class PageSettingsMm
        Public Property LarghezzaMm As Single
        Public Property AltezzaMm As Single
        Public Property MargineSuperioreMm As Single
        Public Property MargineInferioreMm As Single
        Public Property MargineSinistroMm As Single
        Public Property MargineDestroMm As Single
        Public Property Orizzontale As Boolean
        Public Property Intestazione As String = ""
        Public Property PieDiPagina As String = ""
    End Class

    ''' <summary>Find (and replace) dialog working on the control's text.</summary>
    Friend Class FindReplaceForm
        Inherits Form

        Private ReadOnly _tc As TextControl
        Friend ReadOnly FindBox As New TextBox With {.Left = 110, .Top = 12, .Width = 220}
        Friend ReadOnly ReplaceBox As New TextBox With {.Left = 110, .Top = 42, .Width = 220}
        Private ReadOnly _case As New CheckBox With {.Text = "Maiuscole/minuscole", .Left = 12, .Top = 74, .Width = 200}
        Private ReadOnly _status As New Label With {.Left = 12, .Top = 100, .Width = 320}

        Friend Sub New(tc As TextControl, replace As Boolean)
            _tc = tc
            Text = If(replace, "Sostituisci", "Trova")
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False : MaximizeBox = False : ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(460, 130)
            Controls.Add(New Label With {.Text = "Trova:", .Left = 12, .Top = 15, .Width = 90})
            Controls.Add(FindBox)
            Controls.Add(_case)
            Controls.Add(_status)
            Dim findNext As New Button With {.Text = "Trova successivo", .Left = 340, .Top = 10, .Width = 110}
            AddHandler findNext.Click, Sub() FindNextMatch()
            Controls.Add(findNext)
            AcceptButton = findNext
            If replace Then
                Controls.Add(New Label With {.Text = "Sostituisci con:", .Left = 12, .Top = 45, .Width = 95})
                Controls.Add(ReplaceBox)
                Dim one As New Button With {.Text = "Sostituisci", .Left = 340, .Top = 40, .Width = 110}
                AddHandler one.Click, Sub() ReplaceOne()
                Dim all As New Button With {.Text = "Sostituisci tutto", .Left = 340, .Top = 70, .Width = 110}
                AddHandler all.Click, Sub() ReplaceAll()
                Controls.Add(one)
                Controls.Add(all)
            End If
            FindBox.Text = tc.Box.SelectedText
        End Sub

        ''' <summary>
        ''' Only case matching can be set here, so each search runs forward and matches parts of
        ''' words. TX Text Control's own find dialog also offers whole-word and backward search.
        ''' </summary>
        Private ReadOnly Property Options As FindOptions
            Get
                Return If(_case.Checked, FindOptions.MatchCase, FindOptions.None)
            End Get
        End Property

        Friend Function FindNextMatch() As Boolean
            Dim i = _tc.Find(FindBox.Text, _tc.Box.SelectionStart + _tc.Box.SelectionLength, Options)
            If i < 0 Then i = _tc.Find(FindBox.Text, 0, Options)
            _status.Text = If(i < 0, "Testo non trovato", "")
            Return i >= 0
        End Function

        Friend Sub ReplaceOne()
            If String.Equals(_tc.Box.SelectedText, FindBox.Text, If(_case.Checked, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) AndAlso FindBox.Text <> "" Then
                _tc.Selection.Text = ReplaceBox.Text
            End If
            FindNextMatch()
        End Sub

        Friend Function ReplaceAll() As Integer
            Dim n = 0
            Dim pos = 0
            Do
                Dim i = _tc.Find(FindBox.Text, pos, Options)
                If i < 0 Then Exit Do
                _tc.Selection.Text = ReplaceBox.Text
                pos = i + ReplaceBox.Text.Length
                n += 1
            Loop
            _status.Text = n & " sostituzioni"
            Return n
        End Function
    End Class

End Namespace
