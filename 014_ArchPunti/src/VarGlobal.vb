''' <summary>
''' Holds module-wide helpers. estrai splits StriTot on the whole string cr into the shared StrEstr
''' array and returns the piece count. MyOutFormat formats a value, turns every comma into a period,
''' and right-pads the result with spaces to Campo characters.
''' </summary>
Module VarGlobal
    Public Annulla As Boolean
    Public StrEstr() As String
    Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim carSep() As String = New String() {cr}
        StrEstr = StriTot.Split(carSep, StringSplitOptions.None)
        Try
            estrai = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function
    Function MyOutFormat(MyValue As Object, MyDecimal As String, Optional Campo As Integer = 0) As String
        MyOutFormat = Format(MyValue, MyDecimal)
        MyOutFormat = MyOutFormat.Replace(",", ".")
        If Campo <> 0 Then
            If MyOutFormat.Length < Campo Then
                MyOutFormat += Space(Campo - MyOutFormat.Length)
            End If
        End If
    End Function
End Module
