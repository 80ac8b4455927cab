Imports Language.Lingue.ModGlobalTranslate.TradGlob
Imports System.IO
Imports System.Data.SQLite

Partial Public Class FrmCube
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' verifica che il record esista all'interno delle tabelle del DB
    ''' </summary>
    ''' <param name="dr">tabella</param>
    ''' <param name="MyRec">record da controllare</param>
    ''' <returns>true o false</returns>
    Private Function RecordExist(ByVal dr As SQLiteDataReader, ByVal MyRec As String) As Boolean
        Try
            ' Reading a column that the reader does not have throws, so any exception here is
            ' taken to mean the column is absent.
            Dim rec = dr.Item(MyRec)
            Return True
        Catch ex As Exception

            Return False
        End Try


    End Function

    ''' <summary>
    ''' Restituisce la stringa di connessione ad un File DATABASE
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, ByVal FileDb As String) As Boolean
        'aggiunge Version=3 per inibire la ricerca alla v. 2 di SQLite
        'che creava problemi con DB 3.x che non sono una evoluzione della 2.x

        If Not File.Exists(FileDb) Then
            Return False
        End If

        StringaConn = "Data Source=" & FileDb & ";Version=3;"

        Try
            ' The connection is opened only to prove the file can be opened; it is closed straight
            ' away and the caller gets just the string.
            Using sqlite_conn = New SQLiteConnection(StringaConn)
                sqlite_conn.Open()
                sqlite_conn.Close()
            End Using

            Return True

        Catch ex As Exception
            MessageBox.Show(Traduci("Errore accesso al database ", striLingua, "TabMsg") & ex.Message, Traduci("Apertura file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Verifica la presenza della stazione nel libretto 
    ''' </summary>
    Private Function idStazione(ByVal NomeStaz As String, ByVal HStaz As Single, ByRef num_punto As Integer) As Short

        ' Index 0 is never used. The search runs downward, so the highest-index match wins. Names
        ' match ignoring case, heights match within teta, and a height of -1 matches any height.
        For i As Short = Libretto.LibStaz.GetUpperBound(0) To 1 Step -1
            If Libretto.LibStaz(i).NomeStaz.ToUpper = NomeStaz.ToUpper AndAlso (Math.Abs(Libretto.LibStaz(i).HStaz - HStaz) < teta Or HStaz = -1) Then
                idStazione = i
                num_punto = Libretto.LibStaz(i).NomePtoRil.GetUpperBound(0)
                Exit Function
            End If
        Next

        'se stazione non presente la aggiunge
        Dim appmax As Short

        appmax = Libretto.LibStaz.GetUpperBound(0) + 1
        ' When no station matches, a new one is appended at the end and its index is returned.
        ReDim Preserve Libretto.LibStaz(appmax)
        Libretto.LibStaz(appmax).NomeStaz = NomeStaz
        Libretto.LibStaz(appmax).DescrStaz = "Stazione"
        Libretto.LibStaz(appmax).HStaz = HStaz
        idStazione = appmax

        ' The new station starts with only the unused slot 0, so num_punto is 0.
        ReDim Libretto.LibStaz(appmax).NomePtoRil(0)
        num_punto = 0

    End Function


    ''' <summary>
    ''' Memorizza nel libretto GPS i dati dei punti di Reference delle misure Obsato
    ''' </summary>
    Private Sub MemorizzaReferenceObsato(ByVal PuntiLetti() As PuntoGPS)

        'Aggiunge i dati dei punti Reference al libretto Geocentriche
        Dim j As Integer
        Dim K As Short
        Dim appStaz() As String
        Dim nstaz As Short = 0
        Dim CurDate As Date

        ReDim appStaz(0)
        nstaz = 0
        For j = 1 To PuntiLetti.GetUpperBound(0)
            If PuntiLetti(j).Reference <> "" Then
                ' When no entry matches, the For loop ends with K one past the upper bound, and
                ' the test below relies on that.
                For K = 1 To appStaz.GetUpperBound(0)
                    If appStaz(K) = PuntiLetti(j).Reference.ToUpper Then Exit For
                Next

                If K > appStaz.GetUpperBound(0) Then
                    nstaz += 1
                    ReDim Preserve appStaz(nstaz)
                    appStaz(nstaz) = PuntiLetti(j).Reference.ToUpper
                End If

            End If
        Next

        ' If no point has a reference, LibGPS is left as it was.
        If nstaz Then
            ' This ReDim has no Preserve, so any existing GPS stations are dropped and rebuilt
            ' from the references only.
            ReDim Libretto.LibGPS(nstaz)
            For K = 1 To nstaz

                Libretto.LibGPS(K).NomeStaz = appStaz(K)

                For j = 1 To PuntiLetti.GetUpperBound(0)
                    If PuntiLetti(j).Reference.ToUpper = Libretto.LibGPS(K).NomeStaz Then
                        Libretto.LibGPS(K).Base_RTK = False
                        Libretto.LibGPS(K).HBase = 0
                        Libretto.LibGPS(K).DescrStaz = "Reference"
                        Libretto.LibGPS(K).Geocentriche = PuntiLetti(j).PosBase

                        'verifica la presenza del campo datetime (obsato) nel pto ref (npss)
                        If PuntiLetti(j).DateTime <> "" Then
                            ' Asking for 4 elements pads StrEstr, so StrEstr(3) exists even for a
                            ' short value. The date is taken from element 0 and the time from
                            ' element 3.
                            estrai(" ", PuntiLetti(j).DateTime, 4)
                            Try
                                ' A part that is not a date leaves that field unchanged. Only an
                                ' exception falls back to the current date and time.
                                If IsDate(StrEstr(0)) Then
                                    CurDate = Convert.ToDateTime(StrEstr(0))
                                    Libretto.LibGPS(K).DataInizio = Format(CurDate, "dd/MM/yyyy")
                                End If
                                If IsDate(StrEstr(3)) Then
                                    CurDate = Convert.ToDateTime(StrEstr(3))
                                    Libretto.LibGPS(K).OraInizio = Format(CurDate, "HH:mm")
                                End If
                            Catch ex As Exception
                                Libretto.LibGPS(K).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(K).OraInizio = Format(Now, "HH:mm")
                            End Try

                        Else
                            Libretto.LibGPS(K).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(K).OraInizio = Format(Now, "HH:mm")
                        End If
                        'legge data e ora dell'ultimo punto e le assegna come data e ora fine

                        If PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime <> "" Then
                            estrai(" ", PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime, 4)
                            Try
                                If IsDate(StrEstr(0)) Then
                                    CurDate = Convert.ToDateTime(StrEstr(0))
                                    Libretto.LibGPS(K).DataFine = Format(CurDate, "dd/MM/yyyy")
                                End If
                                If IsDate(StrEstr(3)) Then
                                    CurDate = Convert.ToDateTime(StrEstr(3))
                                    Libretto.LibGPS(K).OraFine = Format(CurDate, "HH:mm")
                                End If
                            Catch ex As Exception
                                Libretto.LibGPS(K).DataFine = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(K).OraFine = Format(Now, "HH:mm")
                            End Try
                        Else
                            Libretto.LibGPS(K).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(K).OraFine = Format(Now, "HH:mm")
                        End If

                        ' Only the first point with this reference supplies the position and the
                        ' start time.
                        Exit For

                    End If
                Next

            Next

        End If


    End Sub


    ''' <summary>
    ''' Verifica i dati della Matrice di rotazione letta da Canal o da DB
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)

        Dim i As Short
        Dim apkarray As String() = {","}
        Dim astr As String() = Matrice.Split(apkarray, StringSplitOptions.None)
        Dim nelem As Short

        ' An all-zero matrix is also what invalid input is reset to, so it is returned unchanged.
        If Matrice = "0,0,0,0,0,0" Then Exit Sub

        Try
            nelem = astr.GetUpperBound(0) + 1

        Catch ex As Exception

            nelem = 0
            Matrice = "0,0,0,0,0,0"

            Exit Sub
        End Try

        ' Any count other than 6 or 7 resets the matrix to zeros.
        If nelem < 6 Or nelem > 7 Then
            Matrice = "0,0,0,0,0,0"

            Exit Sub
        End If

        ' Example: "1,2,3,4,5,6,2" becomes 2,4,6,8,10,12, each formatted with "0.000000000".
        If nelem = 7 Then
            'in caso di 7 elementi i primi sei vengono moltiplicati per il settimo

            astr(0) = Convert.ToString(Val(astr(0)) * Val(astr(6))).Replace(",", ".")
            astr(1) = Convert.ToString(Val(astr(1)) * Val(astr(6))).Replace(",", ".")
            astr(2) = Convert.ToString(Val(astr(2)) * Val(astr(6))).Replace(",", ".")
            astr(3) = Convert.ToString(Val(astr(3)) * Val(astr(6))).Replace(",", ".")
            astr(4) = Convert.ToString(Val(astr(4)) * Val(astr(6))).Replace(",", ".")
            astr(5) = Convert.ToString(Val(astr(5)) * Val(astr(6))).Replace(",", ".")

            Matrice = MyOutFormat(Val(astr(0)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(1)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(2)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(3)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(4)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(5)), "0.000000000", 0)

            Exit Sub
        End If

        If nelem = 6 Then

            For i = 0 To 5
                astr(i) = astr(i).Replace(",", ".")
            Next

            Matrice = MyOutFormat(Val(astr(0)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(1)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(2)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(3)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(4)), "0.000000000", 0) & "," & MyOutFormat(Val(astr(5)), "0.000000000", 0)

        End If


    End Sub

    ''' <summary>
    ''' suddivide la stringa StriTot e memorizza in un vettore in cui ogni elemento
    ''' contiene una semilinea
    ''' </summary>
    ''' <param name="StriTot">stringa di testo da esaminare e suddividere</param>
    ''' <param name="ne">numero di elementi presunto</param>
    ''' <param name="cr">carattere di separazione</param>
    ''' <returns>numero intero degli elementi di StrEstr()</returns>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String,
                            ByVal ne As Short) As Short

        Dim j As Short
        Dim n As Short
        Dim sepstring(0) As String  'Variabile di separazione

        'Verifica il numero di elementi
        sepstring(0) = cr
        ' The result goes into the shared StrEstr and replaces whatever was there before.
        StrEstr = StriTot.Split(sepstring, StringSplitOptions.None)

        'sposta la variabile da ritornare
        Try
            n = StrEstr.GetUpperBound(0) + 1
            ' Example: "a b" with ne = 4 gives {"a","b","",""} and returns 4. A longer split is
            ' left as it is, and its real count is returned.
            If (ne > n) Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For j = 0 To ne - 1
                    If IsNothing(StrEstr(j)) Then
                        StrEstr(j) = ""
                    End If
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If

        Catch ex As Exception
            estrai = 0
        End Try

    End Function

    ''' <summary>
    ''' cancella le misure GPS effettuate nei punti di stazione totale perchè doppie
    ''' </summary>
    Private Sub EliminaMisureGpsDoppie()
        Dim nPtoGPS As Short

        ' First pass: GPS measurements whose name matches a reference or one of its points are
        ' blanked.
        For i As Short = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If PuntoBaselinePresente(Libretto.LibLatLong(i).NomePtoRil) Then
                Libretto.LibLatLong(i).NomePtoRil = ""
            End If
        Next

        nPtoGPS = 0
        ' Second pass: blank entries, including ones that were already blank, are squeezed out in
        ' order. Slot 0 is kept.
        For i As Short = 1 To Libretto.LibLatLong.GetUpperBound(0)

            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                nPtoGPS += 1
                Libretto.LibLatLong(nPtoGPS) = Libretto.LibLatLong(i)
            End If
        Next

        ReDim Preserve Libretto.LibLatLong(nPtoGPS)

    End Sub


    ''' <summary>
    ''' Verifica che il punto sia presente all'interno del libretto geocentriche
    ''' </summary>
    Private Function PuntoBaselinePresente(ByVal NomeP As String) As Boolean

        For i As Short = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Entries with an empty name are skipped.
            If Libretto.LibGPS(i).NomeStaz <> "" Then 'se non esiste il punto vuol dire che la misura non appartiene a nessuna stazione
                If Libretto.LibGPS(i).NomeStaz.ToUpper = NomeP.ToUpper Then
                    Return True
                End If

                For j As Short = 1 To Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(i).NomePtoRil(j).ToUpper = NomeP.ToUpper Then
                        Return True
                    End If
                Next

            End If
        Next

        Return False

    End Function

End Class
