Namespace Lingue
Public Module ModGlobalTranslate
    ''' <summary>
    ''' Single translator shared by all the module's functions; nothing here resets or replaces it
    ''' once set.
    ''' </summary>
    Private _tradGlob As Traduttore

    Public Sub InizializzaTraduttore(ByVal databasePath As String)
        ' Only the first path counts; TradGlob stays Nothing until this runs.
        If _tradGlob Is Nothing Then
            _tradGlob = New Traduttore(databasePath)
        End If
    End Sub

    Public ReadOnly Property TradGlob As Traduttore
        Get
            Return _tradGlob
        End Get
    End Property

    ''' <summary>
    ''' Passes "TabInter" as the table unless the caller names one; InizializzaTraduttore must
    ''' already have run.
    ''' </summary>
    Public Function Traduci(testoItaliano As String, lingua As String, Optional tabella As String = "TabInter") As String
        Return TradGlob.Traduci(testoItaliano, lingua, tabella)
    End Function

    ''' <summary>
    ''' Also requires InizializzaTraduttore to have run first.
    ''' </summary>
    Public Function TraduciDaMemoria(testoITA As String) As String
        Return TradGlob.TraduciDaMemoria(testoITA)
    End Function
End Module
End Namespace
