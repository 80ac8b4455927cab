''' <summary>
''' Fills a caller-supplied colour table from cadrgb.txt in the startup folder. GetColorCad reads
''' the file line by line, and Estrai splits each line into the shared StrEstr array. Only lines
''' with exactly four fields become colours.
''' </summary>
Public Class EditCloud
    Private StrEstr() As String
#Region "variabile pubbliche"
#End Region
#Region "variabile private"
#End Region
    Public Sub New()
    End Sub
#Region "Sezione Colori"
    Public Sub GetColorCad(ByRef ColorTable() As Color)
        Dim filecolor As New System.IO.StreamReader(Application.StartupPath & "\cadrgb.txt", System.Text.Encoding.Default)
        Dim strRiga As String
        Dim i As Short = 0

        Try
        While filecolor.EndOfStream <> True
            strRiga = filecolor.ReadLine
            If Estrai(";", strRiga) = 4 Then
                Dim r As Short = Convert.ToInt32(StrEstr(1))
                Dim g As Short = Convert.ToInt32(StrEstr(2))
                Dim b As Short = Convert.ToInt32(StrEstr(3))
                ColorTable(i) = Color.FromArgb(r, g, b)
                i += 1
                ' Stops after 262 colours, so ColorTable needs at least that many slots unless the
                ' file has fewer valid lines.
                If i >= 262 Then Exit While
            End If
        End While
        Finally
        filecolor.Close()
        filecolor.Dispose()
        End Try
    End Sub
    Private Function Estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim sep(0) As String
        sep(0) = cr
        ' StrEstr is overwritten on every call, so the caller must read it before splitting again;
        ' "x;255;128;0" gives four fields, and field 0 is ignored.
        StrEstr = StriTot.Split(sep, StringSplitOptions.None)
        Try
            Return StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region
End Class
