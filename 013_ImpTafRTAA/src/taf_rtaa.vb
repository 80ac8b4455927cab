' Exports the fiducial-point rows of one municipality from a Jet database table into a
' semicolon-separated text file, driven by a single tilde-separated command-line argument. Main
' first calls estrai, which splits the argument into the shared StrEstr array. For mode "1", Main
' then passes the database path, municipality code and output path from that array to
' LeggeTAF_PregeoRTAA. Any other mode, or fewer than four fields, prints an error and ends the
' program.
Imports System.IO
Imports System.Data.OleDb
Module taf_rtaa
    ''' <summary>
    ''' Filled by estrai and read afterwards by Main, so it holds only the fields of the most recent
    ''' split.
    ''' </summary>
    Private StrEstr() As String
    Sub Main()
        Dim StrParam As String
        Dim NoPar As Short
        StrParam = ""
        If My.Application.CommandLineArgs.Count > 0 Then
            ' Only the last argument is used, and it is trimmed; the municipality code arrives in lower case.
            StrParam = My.Application.CommandLineArgs(My.Application.CommandLineArgs.Count - 1).Trim
            ' For example, "1~C:\a.mdb~A12~out.txt" yields 4 fields: mode, database path,
            ' municipality code and output file. Any fields beyond the fourth are ignored.
            NoPar = estrai("~", StrParam)
            If NoPar >= 4 Then
                Select Case StrEstr(0)
                    Case "1"
                        If LeggeTAF_PregeoRTAA(StrEstr(1), StrEstr(2).ToLower, StrEstr(3)) = False Then
                            ' When the export reports failure, the partly written output file is
                            ' removed.
                            If File.Exists(StrEstr(3)) Then
                                File.Delete(StrEstr(3))
                            End If
                        End If
                    Case Else
                        Console.WriteLine("Parametri di comando non validi...")
                        End
                End Select
                End
            Else
                Console.WriteLine("Parametri di comando non validi...")
                End
            End If
        Else
            Console.WriteLine("Parametri di comando non validi...")
            End
        End If
    End Sub
    ''' <summary>
    ''' Splits on cr and keeps empty entries, storing the pieces in StrEstr and returning their
    ''' count. A string without the delimiter still yields one element, so "abc" returns 1.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim delimStr(0) As String
        Dim ex As Exception
        delimStr(0) = cr
        StrEstr = StriTot.Split(delimStr, System.StringSplitOptions.None)
        Try
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch ex
            estrai = 0
        End Try
    End Function
    Private Function LeggeTAF_PregeoRTAA(ByVal FileTAF_RTAA As String, ByVal CodeCom As String, ByVal FileTmp As String) As Boolean
        Dim oCmd As OleDbCommand
        Dim oDataReader As OleDbDataReader
        Dim StrDati As String
        Dim StrConn As String
        Dim oLinkSIT As OleDbConnection
        Dim StrCmd As String
        ' The output file is created or overwritten before the connection is opened.
        Dim wfile As New StreamWriter(FileTmp, False, Text.Encoding.Default)
        Dim IndPF As Integer
        Dim StrNomeST As String

        StrConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileTAF_RTAA
        oLinkSIT = New OleDbConnection(StrConn)
        oLinkSIT.Open()
        ' Every row is fetched, and the municipality filter is applied in code by comparing the
        ' trimmed PFID_COMU_ID with CodeCom as exact text.
        StrCmd = "SELECT * FROM [PGEO_PUNTIFIDUCIALI]"
        oCmd = New OleDbCommand(StrCmd, oLinkSIT)
        oDataReader = oCmd.ExecuteReader()
        Try
            IndPF = 0

            Do While oDataReader.Read() = True
                If oDataReader("PFID_COMU_ID").ToString.Trim = CodeCom Then
                    ' A single-character number gets a leading zero. For example, number 7 with
                    ' hundreds 3 gives "PF07/003/".
                    If oDataReader("PFID_NUMERO").ToString.Trim.Length = 1 Then
                        StrNomeST = "PF0" & oDataReader("PFID_NUMERO").ToString.Trim & "/00" & oDataReader("PFID_CENTINAIA_PF").ToString.Trim & "/"
                    Else
                        StrNomeST = "PF" & oDataReader("PFID_NUMERO").ToString.Trim & "/00" & oDataReader("PFID_CENTINAIA_PF").ToString.Trim & "/"
                    End If
                    ' The municipality code is left-padded with zeros to four characters, so "a12"
                    ' becomes "0a12". Codes of four or more characters are appended unchanged.
                    If CodeCom.Length = 1 Then
                        StrNomeST = StrNomeST & "000" & CodeCom
                    ElseIf CodeCom.Length = 2 Then
                        StrNomeST = StrNomeST & "00" & CodeCom
                    ElseIf CodeCom.Length = 3 Then
                        StrNomeST = StrNomeST & "0" & CodeCom
                    Else
                        StrNomeST = StrNomeST & CodeCom
                    End If
                    ' Decimal commas in the numeric fields become dots, and the comment field is
                    ' written untrimmed.
                    StrDati = StrNomeST & ";" _
                    & oDataReader("PFID_ID").ToString.Trim & ";" _
                    & oDataReader("PFID_X_UTM").ToString.Trim.Replace(",", ".") & ";" _
                    & oDataReader("PFID_Y_UTM").ToString.Trim.Replace(",", ".") & ";" _
                    & oDataReader("PFID_Z_UTM").ToString.Trim.Replace(",", ".") & ";" _
                    & oDataReader("PFID_X_GB").ToString.Trim.Replace(",", ".") & ";" _
                    & oDataReader("PFID_Y_GB").ToString.Trim.Replace(",", ".") & ";" _
                    & oDataReader("PFID_Z_ELLISSOIDICA").ToString.Trim.Replace(",", ".") & ";" _
                    & oDataReader("PFID_COMMENTO").ToString & ";" _
                    & oDataReader("PFID_ATTE_ID").ToString.Trim.Replace(",", ".")
                    wfile.WriteLine(StrDati)
                End If
            Loop
        Catch ex As Exception
            Console.WriteLine("Errone inaspettato nell'importazione dell'archivio...")
            wfile.Close()
            ' Returning False makes Main delete the output file.
            Return False
        End Try
        wfile.Close()
        wfile.Dispose()
        oDataReader.Close()
        oLinkSIT.Close()
        oLinkSIT.Dispose()
        oCmd.Dispose()
        Return True
    End Function

End Module
