' Supports importing survey data into the form's shared Libretto structure. One function checks
' that a SQLite file exists and can be opened. Another builds one Libretto.LibGPS record for each
' distinct reference name among the points read. A third removes Libretto.LibLatLong entries whose
' names already appear as a LibGPS station or one of its points, so LibGPS must be filled before
' it runs. The other helpers normalise a comma-separated list of numbers and split text into the
' shared StrEstr array, and the Libretto arrays are used 1-based with slot 0 unused.
Imports System.IO
Imports System.Math
Imports MediaDevices

Partial Public Class FrmLandStar
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' A missing file returns False and leaves StringaConn unchanged. Otherwise StringaConn is set
    ''' before the test, so it keeps the connection string even when opening fails and False is
    ''' returned.
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, ByVal FileDb As String) As Boolean
        If Not IO.File.Exists(FileDb) = True Then Return False
        StringaConn = "Data Source=" & FileDb & ";Version=3;"
        Try
            ' Opening and closing at once only checks that the file opens as a SQLite database.
            ' The Using block disposes the connection whether or not the open succeeds.
            Using myConn As New System.Data.SQLite.SQLiteConnection(StringaConn)
                myConn.Open()
                myConn.Close()
            End Using
        Catch ex As Exception
            Call MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore accesso al database ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Apertura file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        Return True
    End Function

    Private Sub MemorizzaReferenceLandStar(ByVal PuntiLetti() As PuntoGPS)
        Dim i As Integer, j As Short, NStaz As Short
        Dim MisRidData() As String
        ReDim MisRidData(0)
        ' The first pass collects distinct non-empty references, upper-cased, into 1-based
        ' MisRidData: references "a", "B", "A" give MisRidData(1)="A", MisRidData(2)="B" and
        ' NStaz=2.
        NStaz = 0
        For i = 1 To PuntiLetti.GetUpperBound(0)
            If PuntiLetti(i).Reference <> "" Then
                For j = 1 To MisRidData.GetUpperBound(0)
                    If MisRidData(j) = PuntiLetti(i).Reference.ToUpper Then Exit For
                Next
                ' j passes the upper bound only when no match was found. On the first reference
                ' the inner loop runs zero times, so j=1 exceeds bound 0 and the name is added.
                If j > MisRidData.GetUpperBound(0) Then
                    NStaz = NStaz + 1 : ReDim Preserve MisRidData(NStaz)
                    MisRidData(NStaz) = PuntiLetti(i).Reference.ToUpper
                End If
            End If
        Next
        ' If no point has a reference, LibGPS keeps its previous contents.
        If NStaz Then
            ReDim Libretto.LibGPS(NStaz)
            For j = 1 To NStaz
                Libretto.LibGPS(j).NomeStaz = MisRidData(j)
                ' Each station takes height, position and start date/time from the first point
                ' with its reference. End date/time come from the last point of the whole array,
                ' not the last with that reference, and empty values fall back to the current
                ' clock.
                For i = 1 To PuntiLetti.GetUpperBound(0)
                    If PuntiLetti(i).Reference.ToUpper = Libretto.LibGPS(j).NomeStaz Then
                        Libretto.LibGPS(j).Base_RTK = False
                        Libretto.LibGPS(j).HBase = PuntiLetti(i).H_Ant
                        Libretto.LibGPS(j).DescrStaz = "Reference"
                        Libretto.LibGPS(j).Geocentriche = PuntiLetti(i).PosBase
                        If PuntiLetti(i).DataRil <> "" Then
                            Libretto.LibGPS(j).DataInizio = PuntiLetti(i).DataRil
                        Else
                            Libretto.LibGPS(j).DataInizio = Format(Now, "dd/MM/yyyy")
                        End If
                        If PuntiLetti(i).OraRil <> "" Then
                            Libretto.LibGPS(j).OraInizio = PuntiLetti(i).OraRil
                        Else
                            Libretto.LibGPS(j).OraInizio = Format(Now, "HH:mm")
                        End If
                        If PuntiLetti(PuntiLetti.GetUpperBound(0)).DataRil <> "" Then
                            Libretto.LibGPS(j).DataFine = PuntiLetti(PuntiLetti.GetUpperBound(0)).DataRil
                        Else
                            Libretto.LibGPS(j).DataFine = Format(Now, "dd/MM/yyyy")
                        End If
                        If PuntiLetti(PuntiLetti.GetUpperBound(0)).OraRil <> "" Then
                            Libretto.LibGPS(j).OraFine = PuntiLetti(PuntiLetti.GetUpperBound(0)).OraRil
                        Else
                            Libretto.LibGPS(j).OraFine = Format(Now, "HH:mm")
                        End If
                        Exit For
                    End If
                Next
            Next j
        End If
    End Sub
    Private Sub VerificaMatrice(ByRef Matrice As String)
        Dim MatCorr() As String
        Dim Ts() As String = {","}
        Dim NumEl As Short, nviCor As Short
        MatCorr = Matrice.Split(Ts, StringSplitOptions.None)
        '0,0,0,0,0,0,000
        If Matrice <> "0,0,0,0,0,0" Then
            Try
                NumEl = MatCorr.GetUpperBound(0) + 1
            Catch ex As Exception
                NumEl = 0
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End Try

            ' Any element count other than six or seven resets Matrice to six zeros.
            If NumEl < 6 Or NumEl > 7 Then
                Matrice = "0,0,0,0,0,0"
            Else
                ' With seven values, the seventh multiplies the first six and is then dropped. For
                ' example, "1,2,3,4,5,6,2" becomes 2,4,6,8,10,12, each formatted by MyOutFormat
                ' with nine decimals.
                If NumEl = 7 Then
                    ' Convert.ToString follows the current culture, so a comma decimal separator
                    ' is turned into a point for Val, which stops reading at the first character
                    ' it does not accept.
                    MatCorr(0) = Convert.ToString(Val(MatCorr(0)) * Val(MatCorr(6))).Replace(",", ".")
                    MatCorr(1) = Convert.ToString(Val(MatCorr(1)) * Val(MatCorr(6))).Replace(",", ".")
                    MatCorr(2) = Convert.ToString(Val(MatCorr(2)) * Val(MatCorr(6))).Replace(",", ".")
                    MatCorr(3) = Convert.ToString(Val(MatCorr(3)) * Val(MatCorr(6))).Replace(",", ".")
                    MatCorr(4) = Convert.ToString(Val(MatCorr(4)) * Val(MatCorr(6))).Replace(",", ".")
                    MatCorr(5) = Convert.ToString(Val(MatCorr(5)) * Val(MatCorr(6))).Replace(",", ".")
                    Matrice = MyOutFormat(Val(MatCorr(0)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(1)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(2)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(3)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(4)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(5)), "0.000000000", 0)
                ElseIf NumEl = 6 Then
                    For nviCor = 0 To 5
                        MatCorr(nviCor) = MatCorr(nviCor).Replace(",", ".")
                    Next
                    Matrice = MyOutFormat(Val(MatCorr(0)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(1)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(2)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(3)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(4)), "0.000000000", 0) & "," & MyOutFormat(Val(MatCorr(5)), "0.000000000", 0)
                End If
            End If
        End If
    End Sub

    '**************************************************************************************
    '*
    '*   Riceve stringa e carattere di controllo restituisce array di stringhe del numero specificato
    '*   il carattere di controllo deve essere presente altrimenti viene restituito tutto nella prima stringa
    '*
    '**************************************************************************************
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short
        Dim i As Short, li As Short
        Dim StrSep(0) As String
        StrSep(0) = cr
        ' The pieces go to the shared StrEstr field and only the count is returned. If cr is
        ' absent, the whole string lands in StrEstr(0).
        StrEstr = StriTot.Split(StrSep, StringSplitOptions.None)
        Try
            'Verifica Numero elementi
            li = StrEstr.GetUpperBound(0) + 1
            ' With fewer pieces than ne, StrEstr is padded with empty strings up to ne and ne is
            ' returned: estrai(";", "a;b", 4) gives {"a","b","",""} and 4. With ne or more pieces,
            ' the real count is returned, which can exceed ne.
            If ne > li Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For i = 0 To ne - 1
                    If IsNothing(StrEstr(i)) = True Then
                        StrEstr(i) = ""
                    End If
                Next i
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If
        Catch ex As Exception
            estrai = 0
        End Try
    End Function

    Private Sub EliminaMisureGpsDoppie()
        Dim IndPunti As Short, NumPAtt As Short
        ' Entries are first marked by blanking their name and then compacted, so an entry that
        ' already had an empty name is dropped too.
        For IndPunti = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If PuntoBaselinePresente(Libretto.LibLatLong(IndPunti).NomePtoRil) Then
                Libretto.LibLatLong(IndPunti).NomePtoRil = ""
            End If
        Next
        NumPAtt = 0
        For IndPunti = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(IndPunti).NomePtoRil <> "" Then
                NumPAtt = NumPAtt + 1
                ' NumPAtt never gets ahead of IndPunti, so copying down never overwrites an entry
                ' not yet read. Slot 0 stays untouched, and the array is then cut to the kept
                ' count.
                Libretto.LibLatLong(NumPAtt) = Libretto.LibLatLong(IndPunti)
            End If
        Next
        ReDim Preserve Libretto.LibLatLong(NumPAtt)
    End Sub

    Private Function PuntoBaselinePresente(ByVal NomeP As String) As Boolean
        Dim IndBase As Short, IndRet As Short
        ' Names are compared without regard to case. A station with an empty name is skipped
        ' together with its point list.
        For IndBase = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(IndBase).NomeStaz <> "" Then
                If Libretto.LibGPS(IndBase).NomeStaz.ToUpper = NomeP.ToUpper Then Return True
                For IndRet = 1 To Libretto.LibGPS(IndBase).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(IndBase).NomePtoRil(IndRet).ToUpper = NomeP.ToUpper() Then Return True
                Next IndRet
            End If
        Next IndBase
        Return False
    End Function


End Class
