''' <summary>
''' Splits a string on a separator, storing the pieces in the shared StrEstr and returning how many
''' there are.
''' </summary>
Module VarGlobal
    Public FileScambio As String
    Public StrEstr() As String
    Public Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim dimArr() As String = {cr}
        StrEstr = StriTot.Split(dimArr, StringSplitOptions.None)
        Try
            ' The count is the upper bound plus one, so an empty input still gives one piece.
            estrai = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function

End Module
