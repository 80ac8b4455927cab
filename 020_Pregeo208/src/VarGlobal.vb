''' <summary>
''' Splits a string on a separator into the shared StrEstr array and returns how many pieces it
''' produced.
''' </summary>
Module VarGlobal
    Public FileScambio As String
    Public StrEstr() As String
    Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim vet(0) As String
        vet(0) = cr
        StrEstr = StriTot.Split(vet, StringSplitOptions.None)
        Try
            ' Upper bound plus one is the count, e.g. "a;b" on ";" gives 2; counts beyond Short
            ' range fall to 0.
            estrai = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function
End Module
