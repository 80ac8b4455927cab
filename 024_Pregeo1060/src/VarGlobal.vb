Module VarGlobal
    Public FileScambio As String
    Public StrEstr() As String

    'estrae una sottostringa da una stringa usando il carattere divisore
    'cr è il carattere che divide (che non deve rimanere nella stringa estratta)
    Public Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim Divisori() As String

        Divisori = {cr}
        ' None keeps empty pieces, so "a;b;" split on ";" gives 3. An empty cr splits on
        ' whitespace.
        StrEstr = StriTot.Split(Divisori, StringSplitOptions.None)

        Try

            ' More than 32767 pieces overflows Int16, and 0 is returned.
            estrai = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1

        Catch ex As Exception
            estrai = 0
        End Try

    End Function

End Module
