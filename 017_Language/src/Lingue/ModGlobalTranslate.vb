Namespace Lingue
Public Class ModGlobalTranslate
    Private Shared _tradGlob As Traduttore

    Public Shared Sub InizializzaTraduttore(ByVal databasePath As String)
        ' Only the first path counts; TradGlob stays Nothing until this runs.
        If _tradGlob Is Nothing Then
            _tradGlob = New Traduttore(databasePath)
        End If
    End Sub

    Public Shared ReadOnly Property TradGlob As Traduttore
        Get
            Return _tradGlob
        End Get
    End Property
End Class
End Namespace
