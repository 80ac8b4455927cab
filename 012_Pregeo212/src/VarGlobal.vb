''' <summary>
''' Splits a string on a whole separator string, storing the pieces in the shared StrEstr array and
''' returning how many there are.
''' </summary>
Module VarGlobal
    Public FileScambio As String
    Public StrEstr() As String
    Public Function estrai(cr As String, StriTot As String) As Short
        Dim numR As Short
        Dim CaratEstr(0) As String
        CaratEstr(0) = cr
        StrEstr = StriTot.Split(CaratEstr, StringSplitOptions.None)
        Try
            ' Empty pieces count, so "a;b;" split on ";" gives 3; if the count exceeds the Short
            ' range it becomes 0.
            numR = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1
        Catch ex As Exception
            numR = 0
        End Try
        estrai = numR
    End Function
End Module
