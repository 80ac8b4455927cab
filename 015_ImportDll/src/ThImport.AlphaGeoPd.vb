' Builds the survey book (Libretto) from an Alpha Geo .pd project, which is a SQLite database
' whose connection string GetDatabaseParam derives from the instrument file. First every row of
' Point becomes a 1-based PuntoGPS entry. Next, GPSCoordinate rows, then optional Covariance rows,
' are joined to those entries through Point.GPSID, refining positions, quality, precision and the
' six covariance terms. The points are then handed to MemorizzaReferenceObsato and distributed
' into Libretto: LibGPS entries get the points whose Reference matches their NomeStaz,
' unreferenced geographic points go to LibLatLong, and local coordinates go to LibXYZ when OpAgg1
' is checked. Libretto and EntCAD are module state that this method clears at the start and leaves
' filled for the post-processing calls at the end.
Imports System.Data.SQLite
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports a Point / GPSCoordinate / optional Covariance SQLite project into Libretto. Returns
    ''' False when the database path is not resolved, the connection fails, a read fails, or nothing
    ''' was imported.
    ''' </summary>
    Private Function Importa_AlphaGeoDatabase_PD(FileStrum As String, NomeLib As String) As Boolean
        Dim RetVal As Boolean
        Dim DatabasePath As String
        Dim Titolo As String
        Dim GpsID As String
        Dim DataOra As Date
        Dim CalcGPS As New CalcGPS
        Dim Lat As Double, [Long] As Double
        Dim hEll As Single
        Dim P As Co3D

        Dim Pto() As PuntoGPS
        Dim NumPuntiTot As Integer
        Dim Index As Integer
        Dim NumStaz As Short
        Dim NumPtiStaz As Short
        Dim NumPtiAllin As Short
        Dim NumPtiLoc As Short

        Dim Var1 As Single
        Dim Var2 As Single

        Dim NumPunti As Short

        ' Counts the LibXYZ entries appended in the OpAgg1 pass and feeds the final
        ' nothing-imported test.
        Dim TotLocXYZ As Short
        TotLocXYZ = 0

        NumStaz = 0
        NumPtiStaz = 0
        NumPtiAllin = 0
        NumPtiLoc = 0

        ' Every list is reset to a single unused slot 0, because entries are stored from index 1.
        ' A GetUpperBound(0) of 0 therefore means empty, and the closing test relies on this.
        ReDim EntCAD(0)
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' Pto is 1-based like the Libretto lists, so slot 0 is never filled.
        ReDim Pto(0)
        NumPuntiTot = 0

        GpsID = ""

        'Lavoro n. 20201218
        Titolo = NomeLib
        ' The title is taken from NomeLib, but it is only written to Libretto at the end, after
        ' the reads succeed.
        Libretto.Annotazioni = "Importazione file formato .pd di Alpha Geo"

        'Lavoro n. 20201007
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        'Lavoro n. 20210302
        DatabasePath = ""

        ' The wait cursor is restored only on the connection failure path.
        Cursor.Current = Cursors.WaitCursor

        ' DatabasePath stays empty until this call. It is then used as the whole SQLite connection
        ' string. When the call returns False, nothing is read and the function returns False.
        If GetDatabaseParam(DatabasePath, FileStrum) Then

            Dim connectionSplit As SQLiteConnection
            Dim drSplit As SQLiteDataReader
            Dim commandSplit As SQLiteCommand

            'Open the Sqlite file (database) to be splitted
            Try
                ' On a connection failure, Libretto has already been cleared, and the function
                ' returns False after warning the user.
                connectionSplit = New SQLiteConnection(DatabasePath)
                connectionSplit.Open()
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End Try

            ' This one Try covers all three table reads. Any exception closes the reader,
            ' connection and command, then returns False before any point reaches Libretto.
            Try

                'Leggo tutti i punti Gps
                Dim sqlSplit As String = "SELECT * FROM Point"
                commandSplit = New SQLiteCommand(sqlSplit, connectionSplit)
                drSplit = commandSplit.ExecuteReader()
                ' Pto grows in blocks of 500. When the 501st row arrives, MaxNumPunti becomes 1000
                ' and the array is resized keeping its contents.
                Dim MaxNumPunti As Integer
                MaxNumPunti = 500
                ReDim Pto(MaxNumPunti)

                Do While drSplit.Read

                    NumPuntiTot = NumPuntiTot + 1

                    If NumPuntiTot > MaxNumPunti Then
                        MaxNumPunti = MaxNumPunti + 500
                        ReDim Preserve Pto(MaxNumPunti)
                    End If

                    ' PtoId1, taken from GPSID, is the key that later matches GPSCoordinate.ID and
                    ' Covariance.ID. PtoId2 keeps the Point table's own ID.
                    Pto(NumPuntiTot).Nome = drSplit.Item("NAME").ToString.Trim.ToUpper
                    Pto(NumPuntiTot).PtoId1 = drSplit.Item("GPSID").ToString.Trim
                    Pto(NumPuntiTot).PtoId2 = drSplit.Item("ID").ToString.Trim

                    Pto(NumPuntiTot).Descr = drSplit.Item("CODE").ToString.Trim

                    ' Val always reads a dot as the decimal separator and stops at a comma. "12,5"
                    ' would give 12, so commas are replaced first and the value becomes 12.5. Text
                    ' that is empty or not numeric yields 0.
                    Pto(NumPuntiTot).PosLoc.x = Val(drSplit.Item("East").ToString.Replace(",", "."))
                    Pto(NumPuntiTot).PosLoc.y = Val(drSplit.Item("North").ToString.Replace(",", "."))
                    Pto(NumPuntiTot).PosLoc.z = Val(drSplit.Item("Height").ToString.Replace(",", "."))

                    ' Degrees become radians, so 45 becomes about 0.7854. All later geodetic calls
                    ' expect radians.
                    Pto(NumPuntiTot).Lat = Val(drSplit.Item("Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                    Pto(NumPuntiTot).Lon = Val(drSplit.Item("Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                    Pto(NumPuntiTot).H_Ell = Val(drSplit.Item("Altitude").ToString.Replace(",", "."))

                    ' An empty Reference marks a point with no base station. It changes only if a
                    ' GPSCoordinate row supplies Base_ID.
                    Pto(NumPuntiTot).Reference = ""


                    'LavoroCorrente

                    Pto(NumPuntiTot).Qual = 7
                    ' Seven elements (0 to 6) are allocated, but only 1 to 6 are used. They hold
                    ' xx, xy, xz, yy, yz, zz, matching the Covariance column order. Qual 7 stays
                    ' on points that have no GPSCoordinate row.
                    Pto(NumPuntiTot).MatrixVarCov = New Single(6) {}

                    ' An empty code becomes "nn", and Code is always the upper-case copy of Descr.
                    If Pto(NumPuntiTot).Descr = "" Then
                        Pto(NumPuntiTot).Descr = "nn"
                    End If
                    Pto(NumPuntiTot).Code = Pto(NumPuntiTot).Descr.ToUpper

                    'Lavoro n. 20210131
                    If RecordOK(drSplit, "EndTime") Then
                        ' When EndTime is missing or not a date, the fallback is DataOra. That is
                        ' the last timestamp parsed from an earlier row, or Date's default value
                        ' before any row has parsed.
                        Pto(NumPuntiTot).DataRil = drSplit.Item("EndTime").ToString.Trim
                        If IsDate(Pto(NumPuntiTot).DataRil) Then
                            DataOra = Convert.ToDateTime(Pto(NumPuntiTot).DataRil)
                            Pto(NumPuntiTot).DataRil = Format(DataOra, "dd/MM/yyyy")
                            Pto(NumPuntiTot).OraRil = Format(DataOra, "HH:mm:ss")
                        Else
                            Pto(NumPuntiTot).DataRil = Format(DataOra, "dd/MM/yyyy")
                            Pto(NumPuntiTot).OraRil = Format(DataOra, "HH:mm:ss")
                        End If
                    Else
                        Pto(NumPuntiTot).DataRil = Format(DataOra, "dd/MM/yyyy")
                        Pto(NumPuntiTot).OraRil = Format(DataOra, "HH:mm:ss")
                    End If
                    'Lavoro n. 20210131
                    'Fine del lavoro

                Loop

                ' The reader is closed before the next query runs on the same connection.
                drSplit.Close()


                ' The spare capacity is trimmed, so Pto.GetUpperBound(0) equals NumPuntiTot for
                ' the later loops.
                ReDim Preserve Pto(NumPuntiTot)

                'Leggo tutte le coordinate Gps
                sqlSplit = "select * from GPSCoordinate"
                commandSplit.Dispose()
                commandSplit = New SQLiteCommand(sqlSplit, connectionSplit)
                drSplit = commandSplit.ExecuteReader()

                Do While drSplit.Read

                    GpsID = drSplit.Item("ID").ToString.Trim

                    ' This is a linear search, and Exit For stops at the first match. If two Point
                    ' rows share a GPSID, only the first gets the GPSCoordinate data.
                    For Index = 1 To NumPuntiTot

                        'Lavoro n.20210111
                        If Pto(Index).PtoId1 = GpsID Then
                            ' When RecordOK accepts all three tilt fields and all three are zero,
                            ' the WGS84 position and antenna height replace the Point values. When
                            ' any tilt is non-zero, the Point position is kept and the antenna
                            ' height is 0. Without the tilt fields, the WGS84 values are always
                            ' taken.
                            If RecordOK(drSplit, "Pitch") And RecordOK(drSplit, "Roll") And RecordOK(drSplit, "Rot") Then
                                If Val(drSplit.Item("Pitch").ToString.Replace(",", ".")) = 0 And Val(drSplit.Item("Roll").ToString.Replace(",", ".")) = 0 And Val(drSplit.Item("Rot").ToString.Replace(",", ".")) = 0 Then
                                    Pto(Index).Lat = Val(drSplit.Item("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    Pto(Index).Lon = Val(drSplit.Item("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    Pto(Index).H_Ell = Val(drSplit.Item("WGS84Altitude").ToString.Replace(",", "."))
                                    Pto(Index).H_Ant = Val(drSplit.Item("Antenna_AntennaHeight").ToString.Replace(",", "."))
                                Else
                                    Pto(Index).H_Ant = 0
                                End If
                            Else
                                Pto(Index).Lat = Val(drSplit.Item("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                Pto(Index).Lon = Val(drSplit.Item("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                Pto(Index).H_Ell = Val(drSplit.Item("WGS84Altitude").ToString.Replace(",", "."))
                                Pto(Index).H_Ant = Val(drSplit.Item("Antenna_AntennaHeight").ToString.Replace(",", "."))
                            End If
                            Pto(Index).Pdop = Val(drSplit.Item("PDOP").ToString.Replace(",", "."))
                            Pto(Index).H_Prec = Val(drSplit.Item("HRMS").ToString.Replace(",", "."))
                            Pto(Index).V_Prec = Val(drSplit.Item("VRMS").ToString.Replace(",", "."))
                            ' CShort truncates nothing here but overflows on a satellite count
                            ' above 32767.
                            Pto(Index).NSat = CShort(Val(drSplit.Item("Satellite_Locked").ToString.Replace(",", ".")))
                            ' Base_ID is upper-cased so it can be compared with station names, and
                            ' a non-empty value makes the point a base-referenced candidate.
                            Pto(Index).Reference = drSplit.Item("Base_ID").ToString.ToUpper.Trim
                            ' LocalDate and LocalTime override the dates taken from EndTime,
                            ' falling back to DataOra when absent.
                            If RecordOK(drSplit, "LocalDate") Then
                                Pto(Index).DataRil = drSplit.Item("LocalDate").ToString.Trim
                            Else
                                Pto(Index).DataRil = Format(DataOra, "dd/MM/yyyy")
                            End If
                            If RecordOK(drSplit, "LocalTime") Then
                                Pto(Index).OraRil = drSplit.Item("LocalTime").ToString.Trim
                            Else
                                Pto(Index).OraRil = Format(DataOra, "HH:mm:ss")
                            End If

                            ' Parseable strings are normalised to dd/MM/yyyy and HH:mm:ss, while
                            ' others are kept as read. DataOra is updated here too, so later rows
                            ' fall back to this point's time.
                            If IsDate(Pto(Index).DataRil) Then
                                DataOra = Convert.ToDateTime(Pto(Index).DataRil)
                                Pto(Index).DataRil = Format(DataOra, "dd/MM/yyyy")
                            End If
                            If IsDate(Pto(Index).OraRil) Then
                                DataOra = Convert.ToDateTime(Pto(Index).OraRil)
                                Pto(Index).OraRil = Format(DataOra, "HH:mm:ss")
                            End If

                            'Lavoro n. 20201220
                            If Pto(Index).Reference <> "" Then
                                Lat = Val(drSplit.Item("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                [Long] = Val(drSplit.Item("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                hEll = Val(drSplit.Item("Base_Altitude").ToString.Replace(",", "."))
                                If Lat <> 0 And [Long] <> 0 And hEll <> 0 Then
                                    CalcGPS.GeograficheToGeocentriche(Lat, [Long], hEll, 3, P.x, P.y, P.z)
                                    Pto(Index).PosBase = P
                                Else
                                    Pto(Index).PosBase.x = 0
                                    Pto(Index).PosBase.y = 0
                                    Pto(Index).PosBase.z = 0
                                    Pto(Index).Reference = ""
                                End If
                            End If

                            ' Pos_State maps to Qual as FIXED or FISSATO to 4, FLOAT to 5, DGNSS
                            ' to 2, SINGLE to 1, and PPP or any other text to 0.
                            Select Case drSplit.Item("Pos_State").ToString.Trim.ToUpper

                                Case "FIXED", "FISSATO"
                                    Pto(Index).Qual = 4

                                Case "FLOAT"
                                    Pto(Index).Qual = 5

                                Case "DGNSS"
                                    Pto(Index).Qual = 2

                                Case "SINGLE"
                                    Pto(Index).Qual = 1

                                Case "PPP"
                                    Pto(Index).Qual = 0

                                Case Else
                                    Pto(Index).Qual = 0

                            End Select

                            ' The covariance is derived from NRMS (Var1), ERMS (Var2) and VRMS
                            ' (V_Prec). Diagonals are a sigma squared times 3, and off-diagonals
                            ' are products of two sigmas. With NRMS 0.01, ERMS 0.02 and VRMS 0.03,
                            ' terms 1 to 6 are 0.0012, 0.0002, 0.0006, 0.0003, 0.0003 and 0.0027.
                            Var1 = Val(drSplit.Item("NRMS").ToString.Replace(",", "."))
                            Var2 = Val(drSplit.Item("ERMS").ToString.Replace(",", "."))
                            Pto(Index).MatrixVarCov(1) = Var2 * Var2 * 3
                            Pto(Index).MatrixVarCov(2) = Var2 * Var1
                            Pto(Index).MatrixVarCov(3) = Var2 * Pto(Index).V_Prec
                            Pto(Index).MatrixVarCov(4) = Var1 * Var1 * 3
                            Pto(Index).MatrixVarCov(5) = Var1 * Pto(Index).V_Prec
                            Pto(Index).MatrixVarCov(6) = Pto(Index).V_Prec * Pto(Index).V_Prec * 3
                            Exit For
                            'Fine del lavoro n. 20201220

                        End If
                        'Fine del lavoro n.20201130.2


                    Next

                Loop

                drSplit.Close()

                'Lavoro n. 20210222
                If TableOK(connectionSplit, "Covariance") Then
                    sqlSplit = "select * from Covariance"
                    commandSplit.Dispose()
                    commandSplit = New SQLiteCommand(sqlSplit, connectionSplit)
                    drSplit = commandSplit.ExecuteReader()

                    Do While drSplit.Read

                        GpsID = drSplit.Item("ID").ToString.Trim

                        For Index = 1 To NumPuntiTot

                            'Lavoro n.20210111
                            If Pto(Index).PtoId1 = GpsID Then
                                Pto(Index).MatrixVarCov(1) = Val(drSplit.Item("Covxx").ToString.Trim.Replace(",", "."))
                                Pto(Index).MatrixVarCov(2) = Val(drSplit.Item("Covxy").ToString.Trim.Replace(",", "."))
                                Pto(Index).MatrixVarCov(3) = Val(drSplit.Item("Covxz").ToString.Trim.Replace(",", "."))
                                Pto(Index).MatrixVarCov(4) = Val(drSplit.Item("Covyy").ToString.Trim.Replace(",", "."))
                                Pto(Index).MatrixVarCov(5) = Val(drSplit.Item("Covyz").ToString.Trim.Replace(",", "."))
                                Pto(Index).MatrixVarCov(6) = Val(drSplit.Item("Covzz").ToString.Trim.Replace(",", "."))
                                Exit For
                            End If
                            'Fine del lavoro n.20201130.2


                        Next

                    Loop

                    drSplit.Close()
                End If
                'Fine Lavoro n. 20210222

            Catch ex As Exception
                ' The reader may be Nothing if the failure happened before the first
                ' ExecuteReader, hence the check.
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If drSplit IsNot Nothing Then drSplit.Close()
                connectionSplit.Close()
                commandSplit.Dispose()
                Return False
            End Try

            ' On success the connection and command are released before the in-memory distribution
            ' begins.
            connectionSplit.Close()
            commandSplit.Dispose()
            connectionSplit.Dispose()

            'LavoroCorrente
            MemorizzaReferenceObsato(Pto)

            ' LibGPS was reset to slot 0 above, so this loop covers only station entries appended
            ' after that reset. For each station, it gathers the points observed from it.
            For NumStaz = 1 To Libretto.LibGPS.GetUpperBound(0)

                NumPunti = 0

                'Lavoro n. 20201220
                'Ora scorro tutti i punti per vedere quali sono legati a tale stazione
                For Index = 1 To Pto.GetUpperBound(0)
                    ' The match is an exact string comparison with the upper-cased Base_ID. A
                    ' point must also have all three geocentric base components non-zero.
                    If Pto(Index).Reference <> "" And Pto(Index).Reference = Libretto.LibGPS(NumStaz).NomeStaz Then
                        If Pto(Index).PosBase.x <> 0 And Pto(Index).PosBase.y <> 0 And Pto(Index).PosBase.z <> 0 Then
                            NumPunti = NumPunti + 1
                            ' These fourteen parallel arrays grow together so that index NumPunti
                            ' describes the same point in each. A new per-point field needs its
                            ' own ReDim Preserve here.
                            ReDim Preserve Libretto.LibGPS(NumStaz).NomePtoRil(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).HAntenna(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).CodePtoRil(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).DescrPtoRil(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).Matrice(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).Pdop(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).Gdop(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).Hprec(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).Vprec(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).NSat(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).Qual(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).DataRil(NumPunti)
                            ReDim Preserve Libretto.LibGPS(NumStaz).OraRil(NumPunti)
                            Libretto.LibGPS(NumStaz).NomePtoRil(NumPunti) = Pto(Index).Nome
                            ' The six covariance terms are serialised as dot-decimal text
                            ' separated by commas, and the Replace keeps a comma locale from
                            ' breaking that layout. The string is then handed to VerificaMatrice.
                            Libretto.LibGPS(NumStaz).Matrice(NumPunti) = Pto(Index).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                            VerificaMatrice(Libretto.LibGPS(NumStaz).Matrice(NumPunti))
                            Libretto.LibGPS(NumStaz).Pdop(NumPunti) = Pto(Index).Pdop
                            Libretto.LibGPS(NumStaz).Gdop(NumPunti) = Pto(Index).Gdop
                            Libretto.LibGPS(NumStaz).DescrPtoRil(NumPunti) = Pto(Index).Descr
                            Libretto.LibGPS(NumStaz).CodePtoRil(NumPunti) = Pto(Index).Code
                            Libretto.LibGPS(NumStaz).Hprec(NumPunti) = Pto(Index).H_Prec
                            Libretto.LibGPS(NumStaz).Vprec(NumPunti) = Pto(Index).V_Prec
                            Libretto.LibGPS(NumStaz).NSat(NumPunti) = Pto(Index).NSat
                            Libretto.LibGPS(NumStaz).Qual(NumPunti) = Pto(Index).Qual
                            Libretto.LibGPS(NumStaz).HAntenna(NumPunti) = Pto(Index).H_Ant
                            Libretto.LibGPS(NumStaz).DataRil(NumPunti) = Pto(Index).DataRil
                            Libretto.LibGPS(NumStaz).OraRil(NumPunti) = Pto(Index).OraRil


                            'Lavoro n.20200325
                            CalcGPS.GeograficheToGeocentriche(Pto(Index).Lat, Pto(Index).Lon, Pto(Index).H_Ell, 3, P.x, P.y, P.z)
                            ' The baseline is the point's geocentric position minus the station's
                            ' Geocentriche. A point 10 m further along X than its station
                            ' therefore stores x = 10.
                            Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPunti).x = P.x - Libretto.LibGPS(NumStaz).Geocentriche.x
                            Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPunti).y = P.y - Libretto.LibGPS(NumStaz).Geocentriche.y
                            Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPunti).z = P.z - Libretto.LibGPS(NumStaz).Geocentriche.z
                        End If
                    End If
                Next
                ' This runs once per station, after all its points have been appended.
                ModificaDataOraInizioFine(NumStaz)

            Next NumStaz

            NumPtiLoc = 0

            'Lavoro n. 20201220
            'Ora scorro tutti i punti per vedere quali sono dei punti Lat Long
            For Index = 1 To Pto.GetUpperBound(0)
                ' Points with no Reference and a non-zero latitude or longitude become LibLatLong
                ' entries. This includes points whose base was discarded above. A point whose
                ' Reference matches no station name lands in neither list.
                If Pto(Index).Reference = "" And (Pto(Index).Lat <> 0 Or Pto(Index).Lon <> 0) Then
                    NumPtiLoc = NumPtiLoc + 1
                    ReDim Preserve Libretto.LibLatLong(NumPtiLoc)
                    Libretto.LibLatLong(NumPtiLoc).NomePtoRil = Pto(Index).Nome
                    Libretto.LibLatLong(NumPtiLoc).LatPtoRil = Pto(Index).Lat
                    Libretto.LibLatLong(NumPtiLoc).LongPtoRil = Pto(Index).Lon
                    Libretto.LibLatLong(NumPtiLoc).HEllPtoRil = Pto(Index).H_Ell
                    Libretto.LibLatLong(NumPtiLoc).HAnt = Pto(Index).H_Ant
                    Libretto.LibLatLong(NumPtiLoc).DescrPtoRil = Pto(Index).Descr
                    Libretto.LibLatLong(NumPtiLoc).CodePtoRil = Pto(Index).Code
                    Libretto.LibLatLong(NumPtiLoc).PDop = Pto(Index).Pdop
                    Libretto.LibLatLong(NumPtiLoc).GDop = Pto(Index).Gdop
                    Libretto.LibLatLong(NumPtiLoc).HPrec = Pto(Index).H_Prec
                    Libretto.LibLatLong(NumPtiLoc).VPrec = Pto(Index).V_Prec
                    Libretto.LibLatLong(NumPtiLoc).NSat = Pto(Index).NSat
                    Libretto.LibLatLong(NumPtiLoc).Matrice = Pto(Index).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & Pto(Index).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibLatLong(NumPtiLoc).Matrice)
                    Libretto.LibLatLong(NumPtiLoc).Qual = Pto(Index).Qual
                    Libretto.LibLatLong(NumPtiLoc).DataRil = Pto(Index).DataRil
                    Libretto.LibLatLong(NumPtiLoc).OraRil = Pto(Index).OraRil
                End If
            Next
            'Fine del lavoro n. 20201220

            TotLocXYZ = 0
            ' This pass is independent of the GPS lists, so a point with any non-zero local
            ' coordinate is copied even if it also appears as a GPS or lat/long point.
            If OpAgg1.Checked Then
                'Ora scorro tutti i punti per vedere quali sono dei punti locali
                For Index = 1 To Pto.GetUpperBound(0)
                    If Pto(Index).PosLoc.x <> 0 Or Pto(Index).PosLoc.y <> 0 Or Pto(Index).PosLoc.z <> 0 Then
                        TotLocXYZ = TotLocXYZ + 1
                        ReDim Preserve Libretto.LibXYZ(TotLocXYZ)
                        Libretto.LibXYZ(TotLocXYZ).NomePtoRil = Pto(Index).Nome
                        Libretto.LibXYZ(TotLocXYZ).PosPtoRil = Pto(Index).PosLoc
                        Libretto.LibXYZ(TotLocXYZ).DescrPtoRil = Pto(Index).Descr
                        Libretto.LibXYZ(TotLocXYZ).CodePtoRil = Pto(Index).Code
                    End If
                Next
            End If

            ' The title is set on both outcomes, including when the import is then reported as
            ' invalid.
            Libretto.Titolo = Titolo
            'Lavoro n. 20201228
            If Libretto.LibGPS.GetUpperBound(0) = 0 And NumPtiStaz = 0 And NumPtiAllin = 0 And NumPtiLoc = 0 And TotLocXYZ = 0 Then
                ' This is reached when no station, lat/long or local point was produced.
                MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                RetVal = False
            Else
                ' With OpAgg2 checked, duplicate GPS measurements are removed before
                ' SistemaPuntiLatLongSuBase and AggiungiVRS run on the final lists.
                If OpAgg2.Checked Then
                    EliminaMisureGpsDoppie()
                End If
                SistemaPuntiLatLongSuBase()

                AggiungiVRS()

                RetVal = True
            End If
        Else
            RetVal = False
        End If

        Return RetVal

    End Function

End Class
