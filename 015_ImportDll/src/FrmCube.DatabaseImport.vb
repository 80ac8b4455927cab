' Reads a survey job saved as an SQLite database and turns it into the in-memory field book
' `Libretto`, along with the CAD entity list `EntCAD`. The import runs in stages. Points go into
' the staging array `PtsCube1`, then are enriched from the GPS, covariance and calculation tables,
' and journal rows become station observations. After that, CAD entities and vertices are linked
' to point names, and an optional coordinate-system table sets the transformation parameters. Once
' the connection is closed, the staged points are split into GPS baselines, standalone lat/long
' points and XYZ points. The rover stage needs `Libretto.LibGPS` base entries, and XYZ points
' added last reuse the transform chosen earlier. `TrasformaPosXYZ` applies that transform to one
' position.
Imports System.Math
Imports System.Data.SQLite
Imports Language

Partial Public Class FrmCube
    Inherits Form

    ''' <summary>
    ''' Returns True when at least one station, GPS set, alignment, lat/long point or XYZ point was
    ''' produced. Returns False when the connection parameters are refused, the connection fails,
    ''' the database image is reported malformed, or nothing usable was read. Apart from the
    ''' malformed image, a missing table is ignored silently and any other table error is shown and
    ''' then skipped, so a partial job can still import. The switches `OpInterMis`, `OpSistRif`,
    ''' `OpPuntiCube`, `OpElimDoppie` and `OpEntCAD` select the optional stages.
    ''' </summary>
    Private Function Importa_CubeAdatabase(ByVal FileStrum As String, ByVal NomeLib As String) As Boolean
        '------------------------------------------------------------
        'Importa dati da  file archivio Cube-a  con strutture database 
        '------------------------------------------------------------
        Dim conString, sql, striRead, strSQL, app1, NomeLibretto As String
        Dim AuxField As String = ""

        Dim IdStazRel, idLibGPS, idAllegatoPt, idLibBase, idLibAllin, IdTipoAlti As Short
        ' `TotLibStaz` is a running count of journal observations across all stations, not per
        ' station, and it is used as the upper index of the observation arrays of whichever
        ' station is current.
        Dim idLibLatLong, idLibXYZ, idLibLivell, TotLibStaz As Integer
        Dim idPM, NumRecord, idEnt, idPtEnt, idPuntoGeodetico As Integer

        ' `ptoset` holds the instrument height read for a station row. `dH` is reset to 0 at every
        ' station start and added to each azimuth read afterwards.
        Dim ptoset, dH As Single

        Dim Geo3D As Co3D
        Dim CalcGeoc As New CalcGPS
        Dim wLat, wLong As Double
        Dim wh_ell As Single
        Dim tm As DateTime

        ' `PtsCube1` is the staging list of points for the whole import, used from index 1 upward.
        ' Slot 0 stays empty, and `idPM` is the last filled index.
        Dim PtsCube1() As PuntoGPS

        '-------  parametri sistema di riferimento
        Dim strEasting, strNorthing, strDeltaZ, strDirectAngle, strScalingFact, strShiftStroke, strVertAxes As Double
        Dim Lat0Radio, Long0Radio, H_Ell0Radio As Double
        Dim TrasLocaleConPointSist As Co3D
        Dim strMeridCentr, StrOrigLat, StrOrigLong, StrScalaLoc As Double
        Dim strEllipse As String = ""
        Dim StrLocalSys As String = ""
        ' These flags and the variables above are filled only from the coordinate-system table and
        ' stay False or 0 when `OpSistRif` is off or the table is missing.
        Dim ConTraslRot As Boolean = False
        Dim TrasfLocaleConPointSist As Boolean = False
        Dim ScostOndulaz As Double = 0
        Dim ConGeoidApprox As Boolean = False
        Dim ConAltimTraped As Boolean = False
        Dim conGPS_XY As Boolean = False
        Dim XYZConTrasf As Boolean = False

        ' All counters start at 0 because every list below is 1-based. Incrementing before writing
        ' means the first entry lands at index 1, so a counter equals the number of entries.
        IdStazRel = 0 : idLibGPS = 0 : idLibAllin = 0 : idLibLatLong = 0 : idLibXYZ = 0 : idLibLivell = 0 : TotLibStaz = 0
        idEnt = 0
        ' Resets the CAD entity list to a single unused slot so that entities from a previous
        ' import are not carried over.
        ReDim EntCAD(idEnt)
        idPtEnt = 0

        '------------------------------------------------------
        'Dichiara valori di default Libretto trasferimento
        '------------------------------------------------------
        ReDim Libretto.LibStaz(0)
        ' Each section of the shared field book is reset to just slot 0. Later code appends with
        ' `ReDim Preserve` and reads `GetUpperBound(0)` as the entry count, so this reset is what
        ' makes those counts start from zero.
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' Reset to one slot here and resized again to 500 before points are read. If the point
        ' query fails, later loops over `PtsCube1.GetUpperBound(0)` still have a valid, possibly
        ' empty, range.
        ReDim PtsCube1(0)
        idPM = 0
        NomeLibretto = NomeLib

        ' Keeps only the file name after the last backslash. With no backslash, `LastIndexOf`
        ' returns -1, so `Substring(0)` keeps the whole string.
        Libretto.Annotazioni = "Importazione file formato Obsato Cube a pd" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        ' Stamps the book with the current local date and time in day/month/year 24-hour form, for
        ' example 05/03/2024 14:07.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        '------------------------------------------------------
        'recupero parametri connessione db cube-a accessibile
        '------------------------------------------------------
        conString = ""
        Cursor.Current = Cursors.WaitCursor

        ' The connection is attempted only when `GetDatabaseParam` returns True, using `conString`
        ' as it stands after that call. Otherwise the Else branch at the end restores the cursor
        ' and returns False.
        If GetDatabaseParam(conString, FileStrum) Then

            Dim conn As SQLiteConnection = Nothing
            Try
                ' Failure to open is the one connection error that aborts the whole import. The
                ' user is shown the message, and False is returned before any table is read.
                conn = New SQLiteConnection(conString)
                conn.Open()
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try

            'leggo record antenna
            Try
                sql = "SELECT * FROM Antenna"
                Using cmd As SQLiteCommand = New SQLiteCommand(sql, conn)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Values are read as text, decimal commas are swapped for periods, and
                            ' `Val` parses the result. `Val` stops at the first character it
                            ' cannot use and yields 0 for empty text, so "1,75" becomes 1.75 and
                            ' "" becomes 0.
                            Dim chStaz As Single = CSng(Val(reader("HL1").ToString.Replace(",", ".")))
                            Dim chOss As Single = CSng(Val(reader("HL2").ToString.Replace(",", ".")))
                        End While
                    End Using
                End Using
            Catch eex As Exception
                ' The antenna query is the first read of the file. A malformed-image error here
                ' disposes the connection and aborts with False. Any other error, except a missing
                ' table, is only shown, and the import continues.
                If eex.Message.ToLower.IndexOf("database disk image is malformed") >= 0 Then
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & "Il file del database non può essere aperto. Chiudere il lavoro all'interno di Cube-a",
                            Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    conn.Dispose()
                    Return False
                Else
                    ' A missing table is treated as normal, because not every job contains every
                    ' table, so no message is shown.
                    If eex.Message.ToLower.IndexOf("no such table") < 0 Then
                        MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & eex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End Try

            'leggo punti
            Try
                sql = "SELECT * FROM Point"
                Using cmdP = New SQLiteCommand(sql, conn)
                    Using readerP = cmdP.ExecuteReader()
                        ' The array grows in blocks of 500 instead of one slot per row. The 501st
                        ' kept point raises the bound to 1000, and the 1001st to 1500.
                        NumRecord = 500
                        ReDim PtsCube1(NumRecord)
                        While readerP.Read()
                            ' Rows whose `DeleteSign` equals 1 are skipped entirely and do not
                            ' take an index in `PtsCube1`.
                            If readerP("DeleteSign") <> 1 Then     'non è un punto eliminato
                                '1)			Elenco Punti 
                                idPM += 1
                                If idPM > NumRecord Then
                                    NumRecord = NumRecord + 500
                                    ReDim Preserve PtsCube1(NumRecord)
                                End If
                                ' The name is upper-cased here, and that upper-cased name is what
                                ' the intersection, vertex, GPS and XYZ stages later copy into the
                                ' book. `GPSID` is stored as `PtoId1` and `ID` as `PtoId2`, and
                                ' those two keys are what the later tables match on.
                                PtsCube1(idPM).Nome = readerP("NAME").ToString.Trim.ToUpper
                                PtsCube1(idPM).PtoId1 = readerP("GPSID").ToString.Trim
                                PtsCube1(idPM).PtoId2 = readerP("ID").ToString.Trim
                                PtsCube1(idPM).Code = readerP("CODE").ToString.Trim
                                'I codici e le descrizioni sono indipendenti
                                If RecordExist(readerP, "CodeName") Then PtsCube1(idPM).Descr = readerP("CodeName").ToString.Trim

                                ' Local East, North and Height are kept separately from the
                                ' geodetic values. The XYZ stage exports a point only when at
                                ' least one of these three is nonzero.
                                PtsCube1(idPM).PosLoc.x = Val(readerP("East").ToString.Replace(",", "."))
                                PtsCube1(idPM).PosLoc.y = Val(readerP("North").ToString.Replace(",", "."))
                                PtsCube1(idPM).PosLoc.z = Val(readerP("Height").ToString.Replace(",", "."))
                                ' Latitude and longitude are stored in radians, for example 45
                                ' degrees becomes 45 * PI / 180 ≈ 0.7854.
                                PtsCube1(idPM).Lat = Val(readerP("Latitude").ToString.Replace(",", ".")) * PI / 180
                                PtsCube1(idPM).Lon = Val(readerP("Longitude").ToString.Replace(",", ".")) * PI / 180
                                ' This height is increased later by the antenna height if a
                                ' matching GPS row exists.
                                PtsCube1(idPM).H_Ell = Val(readerP("Altitude").ToString.Replace(",", "."))

                                PtsCube1(idPM).H_Ant = 0
                                PtsCube1(idPM).Reference = ""
                                ' A point with no matching GPS row keeps quality 7 and a blank
                                ' reference.
                                PtsCube1(idPM).Qual = 7 ' qualità non valida -> verra sovrascritta
                                PtsCube1(idPM).Eliminato = False
                                ' Slots 1 to 6 hold the six distinct covariance terms, with slot 0
                                ' unused. All start at 0, so a point without a covariance row
                                ' exports zeros.
                                ReDim PtsCube1(idPM).MatrixVarCov(6)

                                ' Guarantees non-null strings, so the `.Trim` calls below cannot
                                ' fail on a missing value.
                                If IsNothing(PtsCube1(idPM).Descr) Then PtsCube1(idPM).Descr = ""
                                If IsNothing(PtsCube1(idPM).Code) Then PtsCube1(idPM).Code = ""

                                ' If the description is empty it takes the code. If both are empty
                                ' it becomes "nn". An empty code takes the upper-case description.
                                If PtsCube1(idPM).Descr.Trim = "" And PtsCube1(idPM).Code <> "" Then
                                    ' Example: code "PAL" with empty description gives description
                                    ' "PAL". With code "" and description "wall", the third rule
                                    ' gives code "WALL". With both empty, the description becomes
                                    ' "nn" and then the code becomes "NN".
                                    PtsCube1(idPM).Descr = PtsCube1(idPM).Code
                                End If
                                If PtsCube1(idPM).Descr.Trim = "" And PtsCube1(idPM).Code.Trim = "" Then
                                    PtsCube1(idPM).Descr = "nn"
                                End If
                                If PtsCube1(idPM).Code.Trim = "" Then
                                    PtsCube1(idPM).Code = PtsCube1(idPM).Descr.ToUpper()
                                End If
                            End If
                        End While
                    End Using
                End Using

                ' Trims the growth blocks so that `GetUpperBound(0)` equals `idPM` for every later
                ' loop over `PtsCube1`.
                ReDim Preserve PtsCube1(idPM)

                '----lettura tabella GPSCoordinate  (TABELLA CUBE-a)
                sql = "select * from GPSCoordinate"

                ' Each GPS row is matched to a staged point whose `PtoId1` equals the row's `ID`.
                ' The scan is linear and stops at the first match, and rows with no match are
                ' ignored.
                Using cmdGPS = New SQLiteCommand(sql, conn)
                    Using readerGPS = cmdGPS.ExecuteReader()
                        Do While readerGPS.Read()
                            AuxField = readerGPS("ID").ToString.Trim
                            idPuntoGeodetico = 1
                            While idPuntoGeodetico <= idPM
                                If PtsCube1(idPuntoGeodetico).PtoId1 = AuxField Then
                                    ' il punto master è quello associato ad uno strumento GPS 
                                    PtsCube1(idPuntoGeodetico).H_Ant = Val(readerGPS("Antenna_AntennaHeight").ToString.Replace(",", "."))
                                    ' The antenna height is added to the ellipsoidal height, so a
                                    ' point read at 250.00 with a 2.00 antenna becomes 252.00.
                                    ' This stage must run once per point, or the height would be
                                    ' added twice.
                                    PtsCube1(idPuntoGeodetico).H_Ell += PtsCube1(idPuntoGeodetico).H_Ant
                                    If RecordExist(readerGPS, "GDOP") Then
                                        PtsCube1(idPuntoGeodetico).Gdop = Val(readerGPS("GDOP").ToString.Replace(",", "."))
                                    Else
                                        PtsCube1(idPuntoGeodetico).Gdop = 0
                                    End If
                                    PtsCube1(idPuntoGeodetico).Pdop = Val(readerGPS("PDOP").ToString.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).H_Prec = Val(readerGPS("HRMS").ToString.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).V_Prec = Val(readerGPS("VRMS").ToString.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).NSat = Val(readerGPS("Satellite_Locked").ToString.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).Reference = readerGPS("Base_ID").ToString.ToUpper.Trim
                                    PtsCube1(idPuntoGeodetico).DataRil = readerGPS("LocalDate").ToString.Trim
                                    PtsCube1(idPuntoGeodetico).OraRil = readerGPS("LocalTime").ToString.Trim
                                    ' The date and time are normalised only when the text parses
                                    ' as a date under the current culture. Otherwise the raw text
                                    ' is kept unchanged.
                                    If IsDate(PtsCube1(idPuntoGeodetico).DataRil) Then
                                        tm = Convert.ToDateTime(PtsCube1(idPuntoGeodetico).DataRil)
                                        PtsCube1(idPuntoGeodetico).DataRil = Format(tm, "dd/MM/yyyy")
                                    End If
                                    If IsDate(PtsCube1(idPuntoGeodetico).OraRil) Then
                                        tm = Convert.ToDateTime(PtsCube1(idPuntoGeodetico).OraRil)
                                        PtsCube1(idPuntoGeodetico).OraRil = Format(tm, "HH:mm:ss")
                                    End If

                                    If PtsCube1(idPuntoGeodetico).Reference <> "" Then
                                        ' Base coordinates are read only for rover points, meaning
                                        ' points with a non-empty `Base_ID`. They are converted
                                        ' from degrees to radians and then to geocentric X, Y and
                                        ' Z, which are stored with the point.
                                        wLat = Val(readerGPS("Base_Latitude").ToString.Replace(",", ".")) * PI / 180
                                        wLong = Val(readerGPS("Base_Longitude").ToString.Replace(",", ".")) * PI / 180
                                        wh_ell = Val(readerGPS("Base_Altitude").ToString.Replace(",", "."))

                                        CalcGeoc.GeograficheToGeocentriche(wLat, wLong, wh_ell, 3, Geo3D.x, Geo3D.y, Geo3D.z)

                                        PtsCube1(idPuntoGeodetico).PosBase = Geo3D ' coordinate geocentriche della base
                                    End If
                                    ' The position state is compared after trimming and
                                    ' upper-casing, so "fixed" and " FIXED " both select quality
                                    ' 4.
                                    strSQL = readerGPS("Pos_State").ToString.Trim.ToUpper
                                    Select Case strSQL
                                        Case "FIXED"
                                            PtsCube1(idPuntoGeodetico).Qual = 4
                                        Case "FLOAT"
                                            PtsCube1(idPuntoGeodetico).Qual = 5
                                        Case "DGNSS"
                                            PtsCube1(idPuntoGeodetico).Qual = 2
                                        Case "SINGLE"
                                            PtsCube1(idPuntoGeodetico).Qual = 1
                                        Case "PPP"
                                            PtsCube1(idPuntoGeodetico).Qual = 0
                                        ' Any state not listed, including an empty one, gets the
                                        ' same quality 0 as "PPP".
                                        Case Else
                                            PtsCube1(idPuntoGeodetico).Qual = 0
                                    End Select
                                    ' Unlike `DataRil` and `OraRil` above, this combined field
                                    ' keeps the raw, unreformatted date and time text.
                                    PtsCube1(idPuntoGeodetico).DateTime = readerGPS("LocalDate").ToString.Trim & " " & readerGPS("LocalTime").ToString.Trim
                                    Exit While
                                End If
                                idPuntoGeodetico += 1
                            End While
                        Loop
                    End Using    'reader
                End Using   'command

                '2)      Cerca la deviazione standard delle rilevazioni
                sql = "select * from Covariance"
                ' Covariance rows are matched by `ID` against `PtoId1`, the same key used for GPS
                ' rows. Terms xx, xy, xz, yy, yz and zz go to slots 1 to 6 in that order.
                Using cmdCov = New SQLiteCommand(sql, conn)
                    Using readerCov = cmdCov.ExecuteReader()
                        While readerCov.Read()
                            AuxField = readerCov("ID").ToString.Trim
                            idPuntoGeodetico = 1
                            While idPuntoGeodetico <= idPM
                                If PtsCube1(idPuntoGeodetico).PtoId1 = AuxField Then
                                    PtsCube1(idPuntoGeodetico).MatrixVarCov(1) = Val(readerCov("Covxx").ToString.Trim.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).MatrixVarCov(2) = Val(readerCov("Covxy").ToString.Trim.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).MatrixVarCov(3) = Val(readerCov("Covxz").ToString.Trim.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).MatrixVarCov(4) = Val(readerCov("Covyy").ToString.Trim.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).MatrixVarCov(5) = Val(readerCov("Covyz").ToString.Trim.Replace(",", "."))
                                    PtsCube1(idPuntoGeodetico).MatrixVarCov(6) = Val(readerCov("Covzz").ToString.Trim.Replace(",", "."))
                                    Exit While
                                End If
                                idPuntoGeodetico += 1
                            End While
                        End While
                    End Using
                End Using

                '    Punto  rilevato tramite Intersezione
                If OpInterMis.Checked Then

                    ' Each `CalcPtInfo` row belongs to the point whose database `ID` (`PtoId2`)
                    ' equals `PointID`. Every matched row yields two alignment entries and,
                    ' depending on `ParamI3`, one levelling entry.
                    sql = "select * from CalcPtInfo"

                    Using cmdinter As SQLiteCommand = New SQLiteCommand(sql, conn)
                        Using readercalc = cmdinter.ExecuteReader()
                            Do While readercalc.Read()
                                AuxField = readercalc("PointID").ToString.Trim
                                idPuntoGeodetico = 1
                                While idPuntoGeodetico <= idPM
                                    If PtsCube1(idPuntoGeodetico).PtoId2 = AuxField Then

                                        ' The first alignment runs from `ParamS1` to `ParamS2`. It
                                        ' records this point with distance `ParamF7` and offset 0,
                                        ' and its correction angle is 50 when `ParamI4` is 1 and
                                        ' -50 otherwise.
                                        idLibAllin += 1
                                        ReDim Preserve Libretto.LibAllin(idLibAllin)
                                        Libretto.LibAllin(idLibAllin).PtoStart = readercalc("ParamS1").ToString.Trim
                                        Libretto.LibAllin(idLibAllin).PtoEnd = readercalc("ParamS2").ToString.Trim
                                        If readercalc("ParamI4") = 1 Then
                                            Libretto.LibAllin(idLibAllin).AngCorr = 50
                                        Else
                                            Libretto.LibAllin(idLibAllin).AngCorr = -50
                                        End If
                                        Libretto.LibAllin(idLibAllin).DescrAllin = "*S* Intersezione"

                                        'distanza/squadro 01
                                        idLibBase = 1
                                        ' For this first entry, the point arrays are sized to
                                        ' index 1, and the point is written at index 1.
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).NomePtoRil(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).Distanza(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).Squadro(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).DescrPtoRil(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).CodePtoRil(idLibBase)

                                        Libretto.LibAllin(idLibAllin).NomePtoRil(idLibBase) = PtsCube1(idPuntoGeodetico).Nome
                                        Libretto.LibAllin(idLibAllin).Distanza(idLibBase) = CType(readercalc("ParamF7"), Single)
                                        Libretto.LibAllin(idLibAllin).Squadro(idLibBase) = 0
                                        Libretto.LibAllin(idLibAllin).DescrPtoRil(idLibBase) = PtsCube1(idPuntoGeodetico).Descr
                                        Libretto.LibAllin(idLibAllin).CodePtoRil(idLibBase) = PtsCube1(idPuntoGeodetico).Code

                                        'scrive provenienza
                                        idLibAllin += 1
                                        ' The second alignment runs from `ParamS2` to the
                                        ' intersected point itself, with correction angle 0.
                                        ReDim Preserve Libretto.LibAllin(idLibAllin)
                                        Libretto.LibAllin(idLibAllin).PtoStart = readercalc("ParamS2").ToString.Trim
                                        Libretto.LibAllin(idLibAllin).PtoEnd = PtsCube1(idPuntoGeodetico).Nome
                                        Libretto.LibAllin(idLibAllin).AngCorr = 0
                                        Libretto.LibAllin(idLibAllin).DescrAllin = "*S* Intersezione"

                                        'distanza/squadro 02
                                        idLibBase += 1
                                        ' `idLibBase` is now 2, so this entry's point arrays have
                                        ' slot 1 left at default values and the measurement sits
                                        ' in slot 2.
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).NomePtoRil(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).Distanza(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).Squadro(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).DescrPtoRil(idLibBase)
                                        ReDim Preserve Libretto.LibAllin(idLibAllin).CodePtoRil(idLibBase)

                                        Libretto.LibAllin(idLibAllin).NomePtoRil(idLibBase) = PtsCube1(idPuntoGeodetico).Nome
                                        Libretto.LibAllin(idLibAllin).Distanza(idLibBase) = CType(readercalc("ParamF8"), Single)
                                        Libretto.LibAllin(idLibAllin).Squadro(idLibBase) = 0
                                        Libretto.LibAllin(idLibAllin).DescrPtoRil(idLibBase) = PtsCube1(idPuntoGeodetico).Descr
                                        Libretto.LibAllin(idLibAllin).CodePtoRil(idLibBase) = PtsCube1(idPuntoGeodetico).Code

                                        'misure altimetriche
                                        Select Case readercalc("ParamI3")
                                            ' Branches 0 and 3 store `ParamF3` minus the point's
                                            ' local height, measured from `ParamS1`. For example,
                                            ' 105.40 - 102.15 gives a reading of 3.25.
                                            Case 0
                                                idLibLivell += 1
                                                ReDim Preserve Libretto.LibLivell(idLibLivell)
                                                Libretto.LibLivell(idLibLivell).NomePtoStaz = readercalc("ParamS1").ToString.Trim
                                                Libretto.LibLivell(idLibLivell).HLivello = 0
                                                Libretto.LibLivell(idLibLivell).NomePtoOss = PtsCube1(idPuntoGeodetico).Nome
                                                Libretto.LibLivell(idLibLivell).Lettura = CType((readercalc("ParamF3") - PtsCube1(idPuntoGeodetico).PosLoc.z), Single)
                                            ' Branches 1 and 2 store `ParamF9` directly, with
                                            ' `ParamS1` or `ParamS2` as the station. Any other
                                            ' `ParamI3` value adds no levelling entry.
                                            Case 1
                                                idLibLivell += 1
                                                ReDim Preserve Libretto.LibLivell(idLibLivell)
                                                Libretto.LibLivell(idLibLivell).NomePtoStaz = readercalc("ParamS1").ToString.Trim
                                                Libretto.LibLivell(idLibLivell).HLivello = 0
                                                Libretto.LibLivell(idLibLivell).NomePtoOss = PtsCube1(idPuntoGeodetico).Nome
                                                Libretto.LibLivell(idLibLivell).Lettura = CType(readercalc("ParamF9"), Single)
                                            Case 2
                                                idLibLivell += 1
                                                ReDim Preserve Libretto.LibLivell(idLibLivell)
                                                Libretto.LibLivell(idLibLivell).NomePtoStaz = readercalc("ParamS2").ToString.Trim
                                                Libretto.LibLivell(idLibLivell).HLivello = 0
                                                Libretto.LibLivell(idLibLivell).NomePtoOss = PtsCube1(idPuntoGeodetico).Nome
                                                Libretto.LibLivell(idLibLivell).Lettura = CType(readercalc("ParamF9"), Single)
                                            Case 3
                                                idLibLivell += 1
                                                ReDim Preserve Libretto.LibLivell(idLibLivell)
                                                Libretto.LibLivell(idLibLivell).NomePtoStaz = readercalc("ParamS1").ToString.Trim
                                                Libretto.LibLivell(idLibLivell).HLivello = 0
                                                Libretto.LibLivell(idLibLivell).NomePtoOss = PtsCube1(idPuntoGeodetico).Nome
                                                Libretto.LibLivell(idLibLivell).Lettura = CType((readercalc("ParamF3") - PtsCube1(idPuntoGeodetico).PosLoc.z), Single)
                                        End Select

                                        ' Marking the point eliminated keeps it out of the GPS
                                        ' baseline and lat/long sections built later. The XYZ
                                        ' section does not test this flag.
                                        PtsCube1(idPuntoGeodetico).Eliminato = True
                                        Exit While
                                    End If
                                    idPuntoGeodetico += 1
                                End While
                            Loop
                        End Using
                    End Using

                End If

            Catch ex As Exception
                ' This one handler covers points, GPS, covariance and intersections, so an error
                ' in any of them skips the rest of this group. Points already staged are kept.
                If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End Try

            '-----------------------------------------------------------
            '  Lettura Istruzioni 
            '   Stazione: istruzione 100-101-102 e altro
            '-----------------------------------------------------------

            Try
                ' Only rows that are not deleted and have `ActionClass` 300 are considered.
                ' `ActionType` 100 to 102 and 110 open a station, while 120 and 1 add an
                ' observation to the station named in `ParamS1`.
                sql = "select * from Journal"
                Using cmdJour As SQLiteCommand = New SQLiteCommand(sql, conn)

                    Using readerJour As SQLiteDataReader = cmdJour.ExecuteReader()
                        Do While readerJour.Read()
                            If readerJour("Deleted") = False AndAlso Convert.ToInt16(readerJour("ActionClass")) = 300 Then
                                Select Case Convert.ToInt16(readerJour("ActionType"))
                                    ' The station index from `idStazione` is kept in `IdStazRel`.
                                    ' Later observation rows look their station up by name again,
                                    ' so they do not depend on this row coming first.
                                    Case 100, 101, 102 ' stazione

                                        striRead = readerJour("ParamS1").ToString.Trim.ToUpper
                                        If striRead <> "" Then
                                            ptoset = Val(readerJour("ParamF1"))
                                            ' `idStazione` gets the station name, the height read
                                            ' from `ParamF1` and the running total. The returned
                                            ' value is used as an index into `Libretto.LibStaz`.
                                            IdStazRel = idStazione(striRead, ptoset, TotLibStaz)
                                            'memorizza altezza stazione
                                            Libretto.LibStaz(IdStazRel).HStaz = ptoset
                                        End If

                                        dH = 0

                                    Case 110  'inizio base

                                        striRead = readerJour("ParamS1").ToString.Trim.ToUpper
                                        If striRead <> "" Then
                                            ptoset = Val(readerJour("ParamF1"))
                                            IdStazRel = idStazione(striRead, ptoset, TotLibStaz)
                                            'memorizza altezza stazione 
                                            Libretto.LibStaz(IdStazRel).HStaz = ptoset
                                        End If

                                        dH = 0

                                    ' Each observation row is wrapped in its own handler, so a
                                    ' malformed row is dropped without stopping the rest of the
                                    ' journal.
                                    Case 120

                                        ' ParamS2 nome punto, ParamF5 azimut, ParamF6 angolo verticale, ParamF1 altezza prisma
                                        Try
                                            striRead = readerJour("ParamS1").ToString.Trim.ToUpper
                                            If striRead <> "" Then
                                                ' Passes -1 as the height, unlike station rows,
                                                ' which pass the height read from `ParamF1`.
                                                IdStazRel = idStazione(striRead, -1, TotLibStaz)

                                                'ok inserisci un libretto
                                                TotLibStaz = TotLibStaz + 1
                                                ' The arrays grow to the global running total. If
                                                ' station A records observations 1 and 2 and station
                                                ' B records 3, B's arrays run to index 3, with slots
                                                ' 1 and 2 left at default values.
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).NomePtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).AzimPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).ZenPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).HPrPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).DistPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).DescrPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).CodePtoRil(TotLibStaz)

                                                ' For `ActionType` 120, the observed name comes from
                                                ' `ParamS2`, and the description and code are left
                                                ' empty.
                                                Libretto.LibStaz(IdStazRel).NomePtoRil(TotLibStaz) = readerJour("ParamS2").ToString.Trim.ToUpper
                                                ' The prism height is `ParamF1` plus `ParamF13`
                                                ' divided by 1000, so 1.50 and 20 give 1.52.
                                                Libretto.LibStaz(IdStazRel).HPrPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF1")) + Val(readerJour("ParamF13")) / 1000), Single)
                                                ' Converts radians to gon, where a full circle is
                                                ' 400, and adds `dH`. An azimuth of PI/2 becomes
                                                ' 100.
                                                Libretto.LibStaz(IdStazRel).AzimPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF5")) * 200 / PI + dH), Single)
                                                ' The vertical angle gets the same radians-to-gon
                                                ' scaling, so PI/2 becomes 100.
                                                Libretto.LibStaz(IdStazRel).ZenPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF6")) * 200 / PI), Single)
                                                ' The distance is `ParamF7` plus `ParamF10` divided
                                                ' by 1000, so 125.300 and 5 give 125.305.
                                                Libretto.LibStaz(IdStazRel).DistPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF7")) + Val(readerJour("ParamF10")) / 1000), Single)
                                                Libretto.LibStaz(IdStazRel).DescrPtoRil(TotLibStaz) = ""
                                                Libretto.LibStaz(IdStazRel).CodePtoRil(TotLibStaz) = ""

                                                If readerJour("Deleted") = True Then
                                                    Libretto.LibStaz(IdStazRel).CodePtoRil(TotLibStaz) = "#DEL#"
                                                End If
                                            End If
                                        Catch exc As Exception
                                        End Try


                                    ' `ActionType` 1 differs from 120 only in taking the point
                                    ' name from `ParamS3` and filling the description from
                                    ' `ParamS4`, plus an upper-cased copy of `ParamS4` as the
                                    ' code.
                                    Case 1
                                        Try
                                            striRead = readerJour("ParamS1").ToString.Trim.ToUpper
                                            If striRead <> "" Then
                                                IdStazRel = idStazione(striRead, -1, TotLibStaz)
                                                'ok inserisci un libretto
                                                TotLibStaz = TotLibStaz + 1
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).NomePtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).AzimPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).ZenPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).HPrPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).DistPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).DescrPtoRil(TotLibStaz)
                                                ReDim Preserve Libretto.LibStaz(IdStazRel).CodePtoRil(TotLibStaz)

                                                Libretto.LibStaz(IdStazRel).NomePtoRil(TotLibStaz) = readerJour("ParamS3").ToString.Trim.ToUpper
                                                Libretto.LibStaz(IdStazRel).HPrPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF1")) + Val(readerJour("ParamF13")) / 1000), Single)
                                                Libretto.LibStaz(IdStazRel).AzimPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF5")) * 200 / PI + dH), Single)
                                                Libretto.LibStaz(IdStazRel).ZenPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF6")) * 200 / PI), Single)
                                                Libretto.LibStaz(IdStazRel).DistPtoRil(TotLibStaz) = CType((Val(readerJour("ParamF7")) + Val(readerJour("ParamF10")) / 1000), Single)
                                                Libretto.LibStaz(IdStazRel).DescrPtoRil(TotLibStaz) = readerJour("ParamS4").ToString.Trim
                                                Libretto.LibStaz(IdStazRel).CodePtoRil(TotLibStaz) = readerJour("ParamS4").ToString.Trim.ToUpper

                                                If readerJour("Deleted") = True Then
                                                    Libretto.LibStaz(IdStazRel).CodePtoRil(TotLibStaz) = "#DEL#"
                                                End If
                                            End If
                                        Catch exc As Exception
                                        End Try
                                End Select
                            End If
                        Loop
                    End Using
                End Using
            Catch ex As Exception
                ' A journal error other than a missing table is reported. Observations already
                ' stored in `Libretto` remain.
                If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End Try

            ' leggo le entità nella tabella CADEntities
            Try

                'ora leggo dati del file cad
                sql = "select * from CADEntities"
                ' Entities flagged deleted take no slot. `idEnt` ends as the number of kept
                ' entities, stored from index 1.
                Using cmdEntity As SQLiteCommand = New SQLiteCommand(sql, conn)
                    Using readerEntit As SQLiteDataReader = cmdEntity.ExecuteReader()
                        idEnt = 0
                        Do While readerEntit.Read()
                            If readerEntit("Deleted") = False Then
                                idEnt = idEnt + 1
                                ReDim Preserve EntCAD(idEnt)
                                ' Vertex lists start with one empty slot 0, and vertices are
                                ' appended from index 1 as `Numv` grows.
                                ReDim EntCAD(idEnt).ListPoint(0)
                                ReDim EntCAD(idEnt).OrdineVertici(0)

                                ' `EntType` "1" leaves `Tipo` and `Flag` at their defaults. So
                                ' does any type other than "1" to "4".
                                Select Case readerEntit("EntType").ToString.Trim
                                    Case "1" ' This entity(1) contains the linework for arcs.
                                    Case "2" ' polilinea / testo
                                        ' `EntMode` text is compared against numeric `Case`
                                        ' labels, so it is converted to a number first. For
                                        ' example, "2" selects `Tipo` 51, and an unlisted mode
                                        ' falls back to `Tipo` 8.
                                        strSQL = readerEntit("EntMode").ToString.Trim
                                        Select Case strSQL
                                            Case 0
                                                EntCAD(idEnt).Tipo = 8
                                                If readerEntit("Closed") = False Then
                                                    EntCAD(idEnt).Flag = 0
                                                Else
                                                    EntCAD(idEnt).Flag = 1
                                                End If
                                            Case 2
                                                EntCAD(idEnt).Tipo = 51
                                            Case 3
                                                EntCAD(idEnt).Tipo = 53
                                            Case Else
                                                EntCAD(idEnt).Tipo = 8
                                                If readerEntit("Closed") = False Then
                                                    EntCAD(idEnt).Flag = 0
                                                Else
                                                    EntCAD(idEnt).Flag = 1
                                                End If
                                        End Select
                                    Case "3" ' arco

                                        strSQL = readerEntit("EntMode").ToString.Trim
                                        Select Case strSQL
                                            ' Every arc mode except 1 gets `Flag` 1, and mode 1
                                            ' gets `Flag` 2.
                                            Case 0  'true arc
                                                EntCAD(idEnt).Tipo = 3
                                                EntCAD(idEnt).Flag = 1
                                            Case 1  'arco ellittico
                                                EntCAD(idEnt).Tipo = 3
                                                EntCAD(idEnt).Flag = 2
                                            Case Else
                                                EntCAD(idEnt).Tipo = 3
                                                EntCAD(idEnt).Flag = 1
                                        End Select
                                    ' Circles get `Tipo` 4 and `Flag` 1 whatever the mode.
                                    Case "4" ' cerchio
                                        Select Case readerEntit("EntMode").ToString.Trim
                                            Case 0
                                                EntCAD(idEnt).Tipo = 4
                                                EntCAD(idEnt).Flag = 1
                                            Case Else
                                                EntCAD(idEnt).Tipo = 4
                                                EntCAD(idEnt).Flag = 1
                                        End Select
                                End Select

                                ' The database entity ID is kept as text, and the vertex table's
                                ' `ParentEntID` is matched against it.
                                EntCAD(idEnt).idEnt = readerEntit("ID").ToString.Trim ' Identifica l'ID entità
                                EntCAD(idEnt).Numv = 0
                                EntCAD(idEnt).Stri = readerEntit("ParamS1").ToString.Trim
                                EntCAD(idEnt).Layer = readerEntit("LayerID").ToString.Trim
                                EntCAD(idEnt).Colore = readerEntit("ColorID")
                                EntCAD(idEnt).TipoLinea = readerEntit("LineTypeID")
                                ' After this call, the colour value 256 and any line-type value
                                ' above 4 are replaced by -1.
                                CambiaTipolineaCubeDrasanex(EntCAD(idEnt).TipoLinea)

                                If EntCAD(idEnt).Colore = 256 Then EntCAD(idEnt).Colore = -1
                                If EntCAD(idEnt).TipoLinea > 4 Then EntCAD(idEnt).TipoLinea = -1

                            End If
                        Loop
                    End Using
                End Using

                ' Vertices and layer names are read only when at least one entity was kept.
                If idEnt > 0 Then
                    'Leggo Dettagli entità
                    sql = "select * from CADEntityVertices"
                    Using cmdEntiVert As SQLiteCommand = New SQLiteCommand(sql, conn)
                        Using readerEntiVert As SQLiteDataReader = cmdEntiVert.ExecuteReader()
                            Do While readerEntiVert.Read()
                                ' Each vertex row is attached to the first entity with the same
                                ' ID. Vertices are appended in table row order, and rows with no
                                ' matching entity are ignored.
                                strSQL = readerEntiVert("ParentEntID")
                                For j As Integer = 1 To idEnt
                                    If EntCAD(j).idEnt = strSQL Then
                                        AuxField = readerEntiVert("PointID").ToString.Trim

                                        ' `PointID` "-1" marks a vertex with its own coordinates,
                                        ' which is not tied to a surveyed point.
                                        If AuxField = "-1" Then

                                            'inserisce un punto "CAD Vertice" a sè stante
                                            idPtEnt = idPtEnt + 1
                                            ' Such a vertex becomes an XYZ book entry named
                                            ' AUX_CAD_1, AUX_CAD_2 and so on. The counter runs
                                            ' across all entities, so names are never reused
                                            ' within one import.
                                            idLibXYZ = idLibXYZ + 1
                                            ReDim Preserve Libretto.LibXYZ(idLibXYZ)
                                            Libretto.LibXYZ(idLibXYZ).NomePtoRil = "AUX_CAD_" & idPtEnt.ToString.Trim
                                            Libretto.LibXYZ(idLibXYZ).PosPtoRil.x = Val(readerEntiVert("Easting").ToString.Trim.Replace(",", "."))
                                            Libretto.LibXYZ(idLibXYZ).PosPtoRil.y = Val(readerEntiVert("Northing").ToString.Trim.Replace(",", "."))
                                            Libretto.LibXYZ(idLibXYZ).PosPtoRil.z = Val(readerEntiVert("Elevation").ToString.Trim.Replace(",", "."))
                                            Libretto.LibXYZ(idLibXYZ).DescrPtoRil = "Punto ausiliario CAD"
                                            Libretto.LibXYZ(idLibXYZ).CodePtoRil = "P_AUX_CAD"

                                            EntCAD(j).Numv = EntCAD(j).Numv + 1

                                            ReDim Preserve EntCAD(j).ListPoint(EntCAD(j).Numv)
                                            EntCAD(j).ListPoint(EntCAD(j).Numv) = "AUX_CAD_" & idPtEnt.ToString.Trim
                                            ReDim Preserve EntCAD(j).OrdineVertici(EntCAD(j).Numv)
                                            ' The default vertex order is zero-based position, so
                                            ' an entity's third vertex gets 2.
                                            EntCAD(j).OrdineVertici(EntCAD(j).Numv) = EntCAD(j).Numv - 1

                                        Else '    vertice punto rilevato associato all'entità CAD

                                            ' Otherwise the vertex is linked by database `ID` to a
                                            ' staged point, and the point name is stored in the
                                            ' list. If no point matches, the vertex is not added.
                                            For i As Integer = 1 To idPM
                                                If PtsCube1(i).PtoId2 = AuxField Then

                                                    EntCAD(j).Numv = EntCAD(j).Numv + 1
                                                    ReDim Preserve EntCAD(j).ListPoint(EntCAD(j).Numv)
                                                    EntCAD(j).ListPoint(EntCAD(j).Numv) = PtsCube1(i).Nome
                                                    ReDim Preserve EntCAD(j).OrdineVertici(EntCAD(j).Numv)
                                                    EntCAD(j).OrdineVertici(EntCAD(j).Numv) = EntCAD(j).Numv - 1

                                                    If RecordExist(readerEntiVert, "Ordering") Then    ' progressivo vertice
                                                        ' An `Ordering` column, when present and not
                                                        ' negative, replaces the default order. For example,
                                                        ' `Ordering` 5 on the second vertex stores 5, while
                                                        ' -1 keeps 1.
                                                        EntCAD(j).OrdineVertici(EntCAD(j).Numv) = CType(Val(readerEntiVert("Ordering").ToString.Trim.Replace(",", ".")), Integer)
                                                        'in un file DAT di Cube a, pare che il campo "Ordering" venga impostato a -1, anche se il suo uso sembra analogo al campo "EntOrder"
                                                        If EntCAD(j).OrdineVertici(EntCAD(j).Numv) < 0 Then
                                                            EntCAD(j).OrdineVertici(EntCAD(j).Numv) = EntCAD(j).Numv - 1
                                                        End If
                                                    End If
                                                    ' Stops at the first matching point. The outer Exit
                                                    ' For below likewise stops at the first matching
                                                    ' entity.
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        Exit For
                                    End If
                                Next
                            Loop
                        End Using
                    End Using
                    'necessario per leggere il nome dei layer, che nella tabella CADEntities è associato ad un codice
                    sql = "select * from CADLayers"
                    ' Layer rows turn the numeric layer codes stored on each entity into names.
                    ' Every entity with that code also gets the layer's colour and line type.
                    Using cmdEntiLayer As SQLiteCommand = New SQLiteCommand(sql, conn)
                        Using readerEntiLayer As SQLiteDataReader = cmdEntiLayer.ExecuteReader()
                            Do While readerEntiLayer.Read()
                                If readerEntiLayer("Deleted") = False Then
                                    Dim layerCode As String = readerEntiLayer("ID").ToString.Trim
                                    ' Rows flagged deleted are skipped, so entities on such layers
                                    ' keep the code instead of a name.
                                    Dim layerName As String = readerEntiLayer("Name")
                                    If Not IsNothing(layerName) Then
                                        For j As Integer = 1 To idEnt
                                            If EntCAD(j).Layer = layerCode Then
                                                EntCAD(j).Layer = layerName
                                                EntCAD(j).LayerColor = readerEntiLayer("ColorID")
                                                EntCAD(j).LayerTipoLin = readerEntiLayer("LnTypeID")
                                                CambiaTipolineaCubeDrasanex(EntCAD(j).LayerTipoLin)
                                                ' A layer line type of -1 after the conversion is
                                                ' stored as 0. At entity level, -1 is kept.
                                                If EntCAD(j).LayerTipoLin = -1 Then
                                                    EntCAD(j).LayerTipoLin = 0
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Loop
                        End Using
                    End Using
                End If
            Catch ex As Exception
                ' An error in the CAD section leaves any entities and AUX_CAD points stored up to
                ' that point in place.
                If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End Try

            'leggo il sistema di riferimento cubea
            If OpSistRif.Checked Then        'se è richiesto modificare i parametri di connessione
                Try
                    ' The table holds one Title/Value pair per row. Each recognised title sets one
                    ' variable, and titles that are not recognised are ignored.
                    sql = "select * from CoordinateSystemDetail"
                    Using cmdCdSyst As SQLiteCommand = New SQLiteCommand(sql, conn)
                        Using readerCdSyst As SQLiteDataReader = cmdCdSyst.ExecuteReader()
                            Do While readerCdSyst.Read()
                                ' Every test below runs for each row. When a title occurs more
                                ' than once, the last row read wins.
                                AuxField = readerCdSyst("Title")
                                app1 = readerCdSyst("Value")
                                If AuxField = "Ellipsoid_Name" Then
                                    strEllipse = app1
                                End If
                                If AuxField = "Projection" Then
                                    StrLocalSys = app1
                                End If

                                ' `Convert.ToInt32` throws on text that is not numeric. That
                                ' exception lands in this section's handler, which skips all
                                ' remaining coordinate-system processing.
                                If AuxField = "HorzAdjust" Then  ' valore 1 = applica trasformazione
                                    If Convert.ToInt32(app1) = 1 Then
                                        ConTraslRot = True
                                    Else
                                        ConTraslRot = False
                                    End If
                                End If
                                ' "0" turns plane adjustment off, and "100", "101" and "200" turn
                                ' it on. Any other value leaves the flag as set by an earlier row.
                                If AuxField = "LocalizationType" Then
                                    'valori possibili : 0=No Local Adjustment  
                                    '                    100=Helmert Horizontal + Vertical 
                                    '                    101=Helmert Only Vertical
                                    '                    200=Bursa-Wolf to Geocentric
                                    If app1 = "0" Then
                                        conGPS_XY = False
                                    ElseIf app1 = "100" OrElse app1 = "101" Then
                                        conGPS_XY = True
                                    ElseIf app1 = "200" Then
                                        conGPS_XY = True
                                    End If
                                End If

                                ' Note the cross-over: `HorzAdjust_Cx` feeds `strNorthing` and
                                ' `HorzAdjust_Cy` feeds `strEasting`. These become `Traslazione.y`
                                ' and `Traslazione.x` respectively.
                                If AuxField = "HorzAdjust_Cx" Then
                                    strNorthing = Val(app1)
                                End If
                                If AuxField = "HorzAdjust_Cy" Then
                                    strEasting = Val(app1)
                                End If
                                If AuxField = "LocalOffsets_dH" Then
                                    strDeltaZ = Val(app1)
                                End If
                                ' The rotation is read in degrees and stored in radians, so 90
                                ' becomes PI/2. That is exactly the case `TrasformaPosXYZ` treats
                                ' separately.
                                If AuxField = "HorzAdjust_Ca" Then   ' rotazione 
                                    strDirectAngle = Val(app1) * PI / 180
                                End If
                                If AuxField = "HorzAdjust_K" Then
                                    strScalingFact = Val(app1)
                                End If
                                ' `OrgX` goes to `strVertAxes` and `OrgY` to `strShiftStroke`.
                                ' Later, `OrigRoto.x` takes `strShiftStroke` and `OrigRoto.y`
                                ' takes `strVertAxes`.
                                If AuxField = "HorzAdjust_OrgX" Then
                                    strVertAxes = Val(app1)
                                End If
                                If AuxField = "HorzAdjust_OrgY" Then
                                    strShiftStroke = Val(app1)
                                End If
                                ' `GeoidFile` and `VertPlaneAdj` both set the same flag, so
                                ' whichever row comes last decides it.
                                If AuxField = "GeoidFile" Then        'usa file geoide
                                    If Convert.ToInt32(app1) = 1 Then
                                        ConGeoidApprox = True
                                    Else
                                        ConGeoidApprox = False
                                    End If
                                End If
                                ' Height type 4 is chosen only when the geoid file name contains
                                ' the EGM08 Italy grid name. Any other geoid file leaves the type
                                ' as it was.
                                If AuxField = "GeoidFile_File" Then
                                    If app1.IndexOf("Italy_EGM08_2_5min") >= 0 Then
                                        IdTipoAlti = 4
                                    End If
                                End If


                                If AuxField = "VertPlaneAdj" Then
                                    If Convert.ToInt32(app1) = 1 Then
                                        ConGeoidApprox = True
                                    Else
                                        ConGeoidApprox = False
                                    End If
                                End If
                                ' A vertical-plane offset sets height type 1. This offset and
                                ' `VertControl_A0` both write `ScostOndulaz`, so the later row
                                ' wins.
                                If AuxField = "VertPlaneAdj_DH" Then
                                    ScostOndulaz = Val(app1)
                                    IdTipoAlti = 1
                                End If

                                If AuxField = "VertControl" Then
                                    If Convert.ToInt32(app1) = 1 Then   'valore 1 = applica relazione altimetrica
                                        ConAltimTraped = True
                                    Else
                                        ConAltimTraped = False
                                    End If
                                End If
                                If AuxField = "VertControl_A0" Then
                                    ScostOndulaz = Val(app1)
                                End If

                                ' Any positive value enables the one-point localisation, which
                                ' later adds the ORIGSR point and overrides the transform type.
                                If AuxField = "OnePtGPSLoc" Then
                                    If Val(app1) > 0 Then
                                        TrasfLocaleConPointSist = True
                                    Else
                                        TrasfLocaleConPointSist = False
                                    End If
                                End If
                                ' The reference point's latitude and longitude are converted from
                                ' degrees to radians. The ellipsoidal height is kept as read.
                                If AuxField = "OnePtGPSLoc_gblRefPointLat" Then
                                    Lat0Radio = Val(app1)
                                    Lat0Radio = Lat0Radio * PI / 180
                                End If
                                If AuxField = "OnePtGPSLoc_gblRefPointLon" Then
                                    Long0Radio = Val(app1)
                                    Long0Radio = Long0Radio * PI / 180
                                End If
                                If AuxField = "OnePtGPSLoc_gblRefPointHEll" Then
                                    H_Ell0Radio = Val(app1)
                                End If

                                ' The local E, N and Z of the same reference point fill the
                                ' position given to ORIGSR and the translation used further down.
                                If AuxField = "OnePtGPSLoc_lclRefPointE" Then
                                    TrasLocaleConPointSist.x = Val(app1)
                                End If
                                If AuxField = "OnePtGPSLoc_lclRefPointN" Then
                                    TrasLocaleConPointSist.y = Val(app1)
                                End If
                                If AuxField = "OnePtGPSLoc_lclRefPointZ" Then
                                    TrasLocaleConPointSist.z = Val(app1)
                                End If
                                ' The projection parameters are only passed on to `Libretto` when
                                ' plane adjustment is on.
                                If AuxField = "Projection_CentralMeridian" Then
                                    strMeridCentr = Val(app1)
                                End If
                                If AuxField = "Projection_FalseNorthing" Then
                                    StrOrigLat = Val(app1)
                                End If

                                If AuxField = "Projection_FalseEasting" Then
                                    StrOrigLong = Val(app1)
                                End If
                                If AuxField = "Projection_ScaleFactor" Then
                                    StrScalaLoc = Val(app1)
                                End If
                            Loop
                        End Using
                    End Using

                    'gestione del trasl/rot per una connessione a un punto
                    If TrasfLocaleConPointSist Then
                        ' Appends a synthetic point ORIGSR after the real ones. It has no
                        ' reference, so it is exported as a lat/long point when its latitude or
                        ' longitude is nonzero, and as an XYZ point when `OpPuntiCube` is on.
                        idPM = idPM + 1
                        ReDim Preserve PtsCube1(idPM)
                        PtsCube1(idPM).Nome = "ORIGSR"
                        PtsCube1(idPM).PtoId1 = ""
                        PtsCube1(idPM).PtoId2 = ""
                        PtsCube1(idPM).Descr = "Origine [VRS]"
                        PtsCube1(idPM).PosLoc = TrasLocaleConPointSist
                        PtsCube1(idPM).Lat = Lat0Radio
                        PtsCube1(idPM).Lon = Long0Radio
                        PtsCube1(idPM).H_Ell = H_Ell0Radio
                        PtsCube1(idPM).H_Ant = 0
                        PtsCube1(idPM).Reference = ""
                        PtsCube1(idPM).Qual = 7 ' qualità non valida -> verra sovrascritta
                        PtsCube1(idPM).Eliminato = False
                        ReDim PtsCube1(idPM).MatrixVarCov(6)

                        ' The description was just set to a non-empty string, so this test never
                        ' changes it, and the code becomes the upper-cased description.
                        If PtsCube1(idPM).Descr = "" Then PtsCube1(idPM).Descr = "nn"
                        PtsCube1(idPM).Code = PtsCube1(idPM).Descr.ToUpper

                    End If

                    ' Picks a transform type from the ellipsoid name and the projection name. Any
                    ' unlisted pair gives 0. The two blocks that follow can overwrite this choice,
                    ' so their order matters.
                    Select Case strEllipse
                        Case "WGS-84", "GRS80", "WGS 84", "WGS84"
                            Select Case StrLocalSys
                                Case "UTM", "Gauss Krüger", "Gauss-Krüger"
                                    Libretto.TipoTrasfGPS = 2
                                Case "Mercatore Trasversa"
                                    Libretto.TipoTrasfGPS = 2
                                Case Else
                                    Libretto.TipoTrasfGPS = 0
                            End Select
                        ' "International" with a UTM-ED50 zone gives 4, while the listed UTM,
                        ' transverse Mercator and Gauss-Boaga names give 3.
                        Case "International"
                            Select Case StrLocalSys
                                Case "UTM"
                                    Libretto.TipoTrasfGPS = 3
                                Case "Mercatore Trasversa"
                                    Libretto.TipoTrasfGPS = 3
                                Case "Italy/ETRF2000-UTM-ED50 Fuso 32", "Italy/ETRF2000-UTM-ED50 Fuso 33"
                                    Libretto.TipoTrasfGPS = 4
                                Case "Italy/ETRF2000-Gauss Boaga Fuso Est", "Italy/ETRF2000-Gauss Boaga Fuso Ovest"
                                    Libretto.TipoTrasfGPS = 3
                                Case Else
                                    Libretto.TipoTrasfGPS = 0
                            End Select
                        ' "Bessel-1841" gives 9 only with "Cassini Soldner".
                        Case "Bessel-1841"
                            Select Case StrLocalSys
                                Case "Cassini Soldner"
                                    Libretto.TipoTrasfGPS = 9
                                Case Else
                                    Libretto.TipoTrasfGPS = 0
                            End Select
                        Case Else
                            Libretto.TipoTrasfGPS = 0
                    End Select

                    ' Plane adjustment overrides the ellipsoid-based choice. `Param1` to `Param4`
                    ' then carry the central meridian, false easting, false northing and scale
                    ' factor, in that order.
                    If conGPS_XY Then  ' 15 = Plane Coordinates adjustment (Helmert translation, rotation and scale)
                        Libretto.TipoTrasfGPS = 15

                        Libretto.Param1 = strMeridCentr
                        Libretto.Param2 = StrOrigLong
                        Libretto.Param3 = StrOrigLat
                        Libretto.Param4 = StrScalaLoc
                    End If

                    ' One-point localisation is tested last and wins over both earlier choices.
                    ' Both spellings "Mercatore Trasversa" and "Mercatore Traversa" are accepted
                    ' here.
                    If TrasfLocaleConPointSist Then
                        If StrLocalSys = "UTM" OrElse StrLocalSys = "Gauss Krüger" OrElse StrLocalSys = "Mercatore Trasversa" OrElse StrLocalSys = "Gauss-Krüger" OrElse StrLocalSys = "Mercatore Traversa" Then
                            Libretto.TipoTrasfGPS = 13 'trasl rot scal
                        Else
                            Libretto.TipoTrasfGPS = 1 'lat, long h_ell 
                        End If

                        ' `Param1` to `Param4` now hold the reference latitude and longitude in
                        ' radians, its ellipsoidal height, and 1. This replaces any projection
                        ' values set just above.
                        Libretto.Param1 = Lat0Radio
                        Libretto.Param2 = Long0Radio
                        Libretto.Param3 = H_Ell0Radio
                        Libretto.Param4 = 1

                        ' UTM zone and GPS reference are cleared for the one-point case.
                        Libretto.FusoUTM = 0
                        Libretto.RifGPS = 0
                        ' The translation becomes the reference point's local E and N, with no
                        ' rotation, unit scale and zero origin. That forces the translate/rotate
                        ' branch below to run.
                        strEasting = TrasLocaleConPointSist.x 'E=
                        strNorthing = TrasLocaleConPointSist.y  'N=

                        ' The height shift is local Z minus ellipsoidal height. For example,
                        ' 120.00 - 168.40 gives -48.40.
                        strDeltaZ = TrasLocaleConPointSist.z - H_Ell0Radio

                        strDirectAngle = 0
                        strScalingFact = 1
                        strShiftStroke = 0
                        strVertAxes = 0
                        ConTraslRot = True
                    End If

                    '---Trasf con rotazione
                    If ConTraslRot = True Then
                        ' These values are copied into `Libretto` before `TrasformaPosXYZ` is
                        ' called, because that routine reads its parameters only from `Libretto`.
                        Libretto.Traslazione.x = strEasting
                        Libretto.Traslazione.y = strNorthing
                        Libretto.Traslazione.z = strDeltaZ
                        Libretto.Rotazione = strDirectAngle
                        Libretto.FattScala = strScalingFact
                        ' The origin is stored but not read by `TrasformaPosXYZ`.
                        Libretto.OrigRoto.x = strShiftStroke
                        Libretto.OrigRoto.y = strVertAxes

                        ' At this point `LibXYZ` holds only the AUX_CAD vertices, so each one is
                        ' transformed exactly once here. Survey points are added later and
                        ' transformed as they are added.
                        For i As Integer = 1 To Libretto.LibXYZ.GetUpperBound(0)
                            TrasformaPosXYZ(Libretto.LibXYZ(i).PosPtoRil)
                        Next
                        ' This flag tells the XYZ export stage to apply the same transform to the
                        ' survey points.
                        XYZConTrasf = True
                    Else
                        ' A zero scale factor is stored when no translate/rotate transform was
                        ' requested.
                        Libretto.FattScala = 0
                    End If

                    ' The vertical relation sets height type 1 only when a nonzero offset was
                    ' read.
                    If ConAltimTraped Then
                        If ScostOndulaz <> 0 Then
                            Libretto.TipoAltiGPS = 1
                            Libretto.OndulMedia = ScostOndulaz
                        End If
                    End If

                    ' The geoid setting is applied after the vertical relation, so it wins when
                    ' both are set. With neither a geoid file match nor a plane offset,
                    ' `IdTipoAlti` is still 0.
                    If ConGeoidApprox Then
                        Libretto.TipoAltiGPS = IdTipoAlti
                        Libretto.OndulMedia = ScostOndulaz
                    End If

                Catch ex As Exception
                    ' An error here skips the rest of this coordinate-system section, including
                    ' ORIGSR and the transform settings, unless they were already applied.
                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                        MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End Try
            End If

            ' The database is not used after this point. Everything below works on `PtsCube1` and
            ' `Libretto` in memory.
            conn.Close()
            conn.Dispose()

            ' This runs before the loop below, which reads `Libretto.LibGPS`. That array was reset
            ' to one empty slot at the start of this function.
            MemorizzaReferenceObsato(PtsCube1)

            'compila tabella conn fra punto rover e punto base
            For l As Short = 1 To CShort(Libretto.LibGPS.GetUpperBound(0))

                ' For each GPS base entry `l`, the rover points are its non-eliminated staged
                ' points whose `Reference` equals the base's `NomeStaz`. They are numbered from 1
                ' within that base.
                idAllegatoPt = 0
                ' A point whose reference matches no base name is attached nowhere. Since its
                ' reference is not empty, the lat/long stage skips it too.
                For idPmp As Integer = 1 To PtsCube1.GetUpperBound(0)
                    If Not PtsCube1(idPmp).Eliminato AndAlso PtsCube1(idPmp).Reference = Libretto.LibGPS(l).NomeStaz Then
                        idAllegatoPt = idAllegatoPt + 1
                        ' Every per-rover array of this base is grown together, so the same index
                        ' addresses one rover in all of them.
                        ReDim Preserve Libretto.LibGPS(l).NomePtoRil(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).BaselinePtoRil(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).HAntenna(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).CodePtoRil(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).DescrPtoRil(idAllegatoPt)

                        ReDim Preserve Libretto.LibGPS(l).Matrice(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).Pdop(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).Gdop(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).Hprec(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).Vprec(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).NSat(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).Qual(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).DataRil(idAllegatoPt)
                        ReDim Preserve Libretto.LibGPS(l).OraRil(idAllegatoPt)

                        Libretto.LibGPS(l).NomePtoRil(idAllegatoPt) = PtsCube1(idPmp).Nome

                        ' The six covariance terms are joined with commas in xx, xy, xz, yy, yz,
                        ' zz order, for example "0.0004,0.0001,0,0.0005,0,0.0009". Decimal commas
                        ' are replaced first so that only separators remain.
                        Libretto.LibGPS(l).Matrice(idAllegatoPt) = PtsCube1(idPmp).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," &
                                PtsCube1(idPmp).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," &
                                PtsCube1(idPmp).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," &
                                PtsCube1(idPmp).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," &
                                PtsCube1(idPmp).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," &
                                PtsCube1(idPmp).MatrixVarCov(6).ToString.Trim.Replace(",", ".")

                        'BISOGNA CORREGGERE LA MATRICE VAR-COV CALCOLATA DALLO STRUMENTO
                        VerificaMatrice(Libretto.LibGPS(l).Matrice(idAllegatoPt))

                        Libretto.LibGPS(l).Pdop(idAllegatoPt) = PtsCube1(idPmp).Pdop
                        Libretto.LibGPS(l).Gdop(idAllegatoPt) = PtsCube1(idPmp).Gdop
                        Libretto.LibGPS(l).DescrPtoRil(idAllegatoPt) = PtsCube1(idPmp).Descr
                        Libretto.LibGPS(l).CodePtoRil(idAllegatoPt) = PtsCube1(idPmp).Code
                        Libretto.LibGPS(l).Hprec(idAllegatoPt) = PtsCube1(idPmp).H_Prec
                        Libretto.LibGPS(l).Vprec(idAllegatoPt) = PtsCube1(idPmp).V_Prec
                        Libretto.LibGPS(l).NSat(idAllegatoPt) = PtsCube1(idPmp).NSat
                        Libretto.LibGPS(l).Qual(idAllegatoPt) = PtsCube1(idPmp).Qual
                        Libretto.LibGPS(l).HAntenna(idAllegatoPt) = PtsCube1(idPmp).H_Ant
                        Libretto.LibGPS(l).DataRil(idAllegatoPt) = PtsCube1(idPmp).DataRil
                        Libretto.LibGPS(l).OraRil(idAllegatoPt) = PtsCube1(idPmp).OraRil

                        'prepara i dati geocentrici PM da base
                        CalcGeoc.GeograficheToGeocentriche(PtsCube1(idPmp).Lat, PtsCube1(idPmp).Lon, PtsCube1(idPmp).H_Ell, 3, Geo3D.x, Geo3D.y, Geo3D.z)
                        ' The baseline is the rover's geocentric position, built from its
                        ' antenna-corrected height, minus the base's stored geocentric
                        ' coordinates.
                        Libretto.LibGPS(l).BaselinePtoRil(idAllegatoPt).x = Geo3D.x - Libretto.LibGPS(l).Geocentriche.x
                        Libretto.LibGPS(l).BaselinePtoRil(idAllegatoPt).y = Geo3D.y - Libretto.LibGPS(l).Geocentriche.y
                        Libretto.LibGPS(l).BaselinePtoRil(idAllegatoPt).z = Geo3D.z - Libretto.LibGPS(l).Geocentriche.z

                    End If
                Next idPmp
            Next l
            ' The number of GPS bases is kept for the emptiness test at the end.
            idLibGPS = CShort(Libretto.LibGPS.GetUpperBound(0))
            idLibLatLong = 0

            'scrive dati punto baseGPS o posizione di partenza
            For ip As Integer = 1 To PtsCube1.GetUpperBound(0)
                ' Lat/long entries are points that are not eliminated, have no base reference and
                ' have a nonzero latitude or longitude. These are typically base or standalone
                ' points, and ORIGSR qualifies when its latitude or longitude is nonzero.
                If Not PtsCube1(ip).Eliminato AndAlso PtsCube1(ip).Reference = "" And (PtsCube1(ip).Lat <> 0 Or PtsCube1(ip).Lon <> 0) Then

                    idLibLatLong = idLibLatLong + 1
                    ReDim Preserve Libretto.LibLatLong(idLibLatLong)

                    Libretto.LibLatLong(idLibLatLong).NomePtoRil = PtsCube1(ip).Nome
                    Libretto.LibLatLong(idLibLatLong).LatPtoRil = PtsCube1(ip).Lat
                    Libretto.LibLatLong(idLibLatLong).LongPtoRil = PtsCube1(ip).Lon
                    Libretto.LibLatLong(idLibLatLong).HEllPtoRil = PtsCube1(ip).H_Ell
                    Libretto.LibLatLong(idLibLatLong).HAnt = PtsCube1(ip).H_Ant
                    Libretto.LibLatLong(idLibLatLong).DescrPtoRil = PtsCube1(ip).Descr
                    Libretto.LibLatLong(idLibLatLong).CodePtoRil = PtsCube1(ip).Code
                    Libretto.LibLatLong(idLibLatLong).PDop = PtsCube1(ip).Pdop
                    Libretto.LibLatLong(idLibLatLong).GDop = PtsCube1(ip).Gdop
                    Libretto.LibLatLong(idLibLatLong).HPrec = PtsCube1(ip).H_Prec
                    Libretto.LibLatLong(idLibLatLong).VPrec = PtsCube1(ip).V_Prec
                    Libretto.LibLatLong(idLibLatLong).NSat = PtsCube1(ip).NSat

                    ' The matrix string is built exactly as for rovers, so points without
                    ' covariance rows carry "0,0,0,0,0,0".
                    Libretto.LibLatLong(idLibLatLong).Matrice = PtsCube1(ip).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," &
                                            PtsCube1(ip).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," &
                                            PtsCube1(ip).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," &
                                            PtsCube1(ip).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," &
                                            PtsCube1(ip).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," &
                                            PtsCube1(ip).MatrixVarCov(6).ToString.Trim.Replace(",", ".")

                    'BISOGNA CORREGGERE LA MATRICE VAR-COV CALCOLATA DALLO STRUMENTO
                    VerificaMatrice(Libretto.LibLatLong(idLibLatLong).Matrice)

                    ' A point that never matched a GPS row keeps quality 7 here.
                    Libretto.LibLatLong(idLibLatLong).Qual = PtsCube1(ip).Qual
                    Libretto.LibLatLong(idLibLatLong).DataRil = PtsCube1(ip).DataRil
                    Libretto.LibLatLong(idLibLatLong).OraRil = PtsCube1(ip).OraRil

                End If
            Next

            'scrive punti tipo XYZ
            idLibXYZ = Libretto.LibXYZ.GetUpperBound(0)
            ' The counter continues from the AUX_CAD entries already present, so survey points are
            ' appended after them.
            If OpPuntiCube.Checked Then
                For ip As Integer = 1 To PtsCube1.GetUpperBound(0)
                    ' Any point with a nonzero local E, N or Z is exported, including points
                    ' marked eliminated by the intersection stage and ORIGSR.
                    If PtsCube1(ip).PosLoc.x <> 0 Or PtsCube1(ip).PosLoc.y <> 0 Or PtsCube1(ip).PosLoc.z <> 0 Then
                        'scrive coordinate X-Y-Z 
                        idLibXYZ = idLibXYZ + 1
                        ReDim Preserve Libretto.LibXYZ(idLibXYZ)

                        Libretto.LibXYZ(idLibXYZ).NomePtoRil = PtsCube1(ip).Nome
                        Libretto.LibXYZ(idLibXYZ).PosPtoRil = PtsCube1(ip).PosLoc
                        Libretto.LibXYZ(idLibXYZ).DescrPtoRil = PtsCube1(ip).Descr
                        Libretto.LibXYZ(idLibXYZ).CodePtoRil = PtsCube1(ip).Code
                        ' Applies the transform only when it was set up above, so that AUX_CAD
                        ' vertices and survey points end up in the same frame.
                        If XYZConTrasf Then TrasformaPosXYZ(Libretto.LibXYZ(idLibXYZ).PosPtoRil)

                    End If
                Next
            End If

            ' The title is set before the emptiness check, so it is already stored even when the
            ' import is then refused.
            Libretto.Titolo = NomeLibretto
            ' The import is refused when no station index, GPS base, alignment, lat/long point or
            ' XYZ point exists. Levelling entries and CAD entities alone do not count.
            If IdStazRel = 0 And idLibGPS = 0 And idLibAllin = 0 And idLibLatLong = 0 And idLibXYZ = 0 Then
                MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Duplicate removal runs before the lat/long fix-up and `AggiungiVRS`, so those two
            ' routines work on the reduced data.
            If OpElimDoppie.Checked Then
                EliminaMisureGpsDoppie()
            End If
            ' These run on every successful import, whatever options are set.
            SistemaPuntiLatLongSuBase()
            AggiungiVRS()

            ' Any CAD file left by a previous import is deleted first, so a job without entities,
            ' or with CAD output off, leaves no file behind.
            If IO.File.Exists(ThpTempDir & "\cadstrum.tdl") Then IO.File.Delete(ThpTempDir & "\cadstrum.tdl")
            ' The CAD file is written only when the option is on and at least one entity was kept.
            If OpEntCAD.Checked And idEnt > 0 Then MemorizzaFileCAD(ThpTempDir & "\cadstrum.tdl")

            ' The cursor is restored on this success path and on the refused-parameters path
            ' below.
            Cursor.Current = Cursors.Default
            Return True

        Else
            ' This path is reached when `GetDatabaseParam` returns False. No connection was
            ' opened.
            Cursor.Current = Cursors.Default
            Return False
        End If

    End Function

    ''' <summary>
    ''' Applies to one XYZ position the job's translation, rotation and scale.
    ''' </summary>
    Private Sub TrasformaPosXYZ(ByRef Pos As Co3D)
        ' At exactly PI/2 or 1.5·PI the tangent used below is undefined, so only the height shift
        ' is applied and X and Y stay as they are.
        If Libretto.Rotazione = PI / 2 Or Libretto.Rotazione = PI * 1.5 Then
            Pos.z = Pos.z - Libretto.Traslazione.z
        Else
            ' Algebraically, the denominator factor (tan·sin + cos) equals 1/cos. This gives y' =
            ' ((x−Tx)·sinθ + (y−Ty)·cosθ) / scale. With θ = 0, a scale of 2 and T = (100, 200),
            ' the point (150, 260) gives y' = 30. The scale must be nonzero.
            Dim AppFloat As Double = (Pos.y - Libretto.Traslazione.y + Pos.x * Tan(Libretto.Rotazione) - Libretto.Traslazione.x * Tan(Libretto.Rotazione)) / ((Tan(Libretto.Rotazione) * Sin(Libretto.Rotazione) + Cos(Libretto.Rotazione)) * Libretto.FattScala)
            ' Similarly x' = ((x−Tx)·cosθ − (y−Ty)·sinθ) / scale. With the same numbers, x' = (150
            ' − 100) / 2 = 25.
            Dim AppFloatX As Double = Pos.x / (Cos(Libretto.Rotazione) * Libretto.FattScala) - Libretto.Traslazione.x / (Cos(Libretto.Rotazione) * Libretto.FattScala) - AppFloat * Tan(Libretto.Rotazione)
            Pos.x = AppFloatX
            Pos.y = AppFloat
            ' The height is shifted by the translation's Z and not scaled, so 20.00 with
            ' `Traslazione.z` 5.00 becomes 15.00.
            Pos.z = Pos.z - Libretto.Traslazione.z
        End If
    End Sub

End Class
