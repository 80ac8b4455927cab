' Stand-in for the PointCab LSD SDK converter (a commercial Windows program) that 022_EditCloud's
' FrmPointCab runs as: LSDSDKExe -i "<las>" -o "<lsd>" -c --com "<company>" -t s|t|m --lic <key>
' It checks the command line and the input cloud as the converter would, then checks the licence key.
' A key can only be validated by the maker, so this stand-in accepts none (suite decision 11): it writes
' no output, and it exits 3 on a refused key (2 on a bad command line, 4 on a missing input file).
' Each call is appended to LSDConverter.log beside the program.
Imports System.IO

Module LSDConverter

    Function Main(args As String()) As Integer
        Dim inp As String = Nothing, outp As String = Nothing, tipo As String = Nothing, key As String = Nothing
        Dim i As Integer = 0
        Do While i < args.Length
            Dim hasValue = i + 1 < args.Length
            Select Case args(i)
                Case "-i" : If hasValue Then i += 1 : inp = args(i)
                Case "-o" : If hasValue Then i += 1 : outp = args(i)
                Case "-t" : If hasValue Then i += 1 : tipo = args(i)
                Case "--lic" : If hasValue Then i += 1 : key = args(i)
                Case "--com" : If hasValue Then i += 1
                Case "-c"
                Case Else
                    Return Finish(2, "unknown option " & args(i), args)
            End Select
            i += 1
        Loop
        If inp Is Nothing OrElse outp Is Nothing OrElse Not {"s", "t", "m"}.Contains(tipo) Then
            Return Finish(2, "usage: -i <las> -o <lsd> -c --com <company> -t s|t|m --lic <key>", args)
        End If
        If Not File.Exists(inp) Then Return Finish(4, "input not found: " & inp, args)
        If String.IsNullOrEmpty(key) Then Return Finish(3, "no licence key", args)
        Return Finish(3, "licence key refused", args)
    End Function

    Private Function Finish(code As Integer, message As String, args As String()) As Integer
        Console.Error.WriteLine("LSDConverter: " & message)
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LSDConverter.log")
        File.AppendAllText(log, String.Join(" ", args) & " -> " & code & " " & message & Environment.NewLine)
        Return code
    End Function

End Module
