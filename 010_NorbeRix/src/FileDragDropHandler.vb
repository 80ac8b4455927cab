''' <summary>
''' Decides whether files dragged onto the editor can be dropped: exactly one file of a type the
''' editor opens (.rtf, .htm, .html, .txt, .pdf).
''' </summary>
Public Class FileDragDropHandler

    Private Shared ReadOnly Estensioni As String() = {".rtf", ".htm", ".html", ".txt", ".pdf"}

    Public Property CanDrop As Boolean
    Public Property FileName As String = ""

    Public Sub Reset()
        CanDrop = False
        FileName = ""
    End Sub

    ''' <summary>data is the DataFormats.FileDrop content (an array of paths) or Nothing.</summary>
    Public Sub CheckDraggedFiles(data As Object)
        Reset()
        Dim files = TryCast(data, String())
        If files Is Nothing OrElse files.Length <> 1 Then Exit Sub
        If Estensioni.Contains(IO.Path.GetExtension(files(0)).ToLowerInvariant()) Then
            FileName = files(0)
            CanDrop = True
        End If
    End Sub

    Public Function GetDragDropEffect(allowed As DragDropEffects) As DragDropEffects
        Return If((allowed And DragDropEffects.Copy) = DragDropEffects.Copy, DragDropEffects.Copy, DragDropEffects.None)
    End Function

End Class
