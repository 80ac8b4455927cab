' Imports a CHCNAV LandStar job, stored as an SQLite database, into the form's shared survey book
' `Libretto` and its CAD entity list `EntCAD`. The single function first reads every survey point
' into a local 1-based array. Later passes look points up in that array by their record id:
' quality data, total-station history, backsight and observation tables, image paths and line
' features. The points are then split into readings under each base in `LibGPS`, free geographic
' points in `LibLatLong` and, optionally, local coordinates in `LibXYZ`. After that come the
' shared post-processing steps and the temporary CAD and resource files. The order matters: the
' point array must be complete before any lookup pass, and `points_of_line` must set `PtoId2`
' before `linefeatures` resolves vertices.
Imports ImportDll.ModuloDwg
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SQLite
Imports ThDataExchange
Imports Language.Lingue

Partial Public Class FrmLandStar
    Inherits Form

    ''' <summary>
    ''' Returns True after a full import. Returns False when `GetDatabaseParam` rejects `FileStrum`,
    ''' the connection cannot be opened, or nothing usable was found. `FileStrum` is the job
    ''' database path, and `NomeLib` ends up as the book title. All `Libretto` sections and `EntCAD`
    ''' are reset at the start, so a failed run still leaves them emptied.
    ''' </summary>
    Private Function Importa_LandStardatabase(ByVal FileStrum As String, _
    ByVal NomeLib As String) As Boolean

        ' `x` receives the station slot returned by `idxStazione` and later a station index in the
        ' backsight and observation passes. The final emptiness check reads it.
        Dim x As Short = 0
        Dim y As Short
        Dim z As Short = 0
        Dim ao As Short = 0
        Dim ap As Short = 0
        Dim aq As Short = 0
        ' A single converter instance is reused for every geographic-to-geocentric conversion,
        ' both of bases and of surveyed points.
        Dim ar As New CalcGPS
        Dim tmpGeoKm As Co3D
        Dim tmpPosBase As Co3D
        Dim tmpDate As Date
        Dim Titolo As String
        Dim strDatabase As String
        ' Each base name found is carried forward to every point read after it, so reader order
        ' decides which base a rover point is linked to.
        Dim NomeBase As String = ""
        Dim strNomePto2 As String = ""
        Dim IdPuntoLinea As String
        Dim punto_vs_landstar As PuntoGPS()
        Dim NumP As Integer
        Dim IdxPto As Integer
        ' `varr` first holds the current capacity of the point array and is later reused as a loop
        ' index over stations and points.
        Dim varr As Integer
        Dim NumEntCAD As Short
        Dim totaleRif As Integer
        Dim nomeLayer As String
        Dim connSQL As SQLiteConnection
        Dim dataReader As SQLiteDataReader
        Dim command As SQLiteCommand
        Dim query As String
        Dim indStazione As Integer
        Dim descrizione As String
        Dim hStaz As Single
        Dim idStaz As Integer
        Dim Conta As Integer

        ' The base position stays at zero until a row with role 2 is met, so points read before
        ' any base get a zero `PosBase`.
        tmpPosBase.x = 0.0
        tmpPosBase.y = 0.0
        tmpPosBase.z = 0.0
        NumEntCAD = 0
        ' `EntCAD` is shrunk to slot 0 alone. Entities are stored from index 1, so `NumEntCAD`
        ' equals the count of entities.
        ReDim EntCAD(NumEntCAD)

        ' Each book section is cut back to its unused slot 0. An upper bound of 0 therefore means
        ' "empty", which the validity check near the end relies on for `LibGPS`.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)

        ReDim Libretto.Inquadramenti(0)

        ' Point records are 1-based: `NumP` is both the count and the index of the last stored
        ' point.
        ReDim punto_vs_landstar(0)
        NumP = 0

        Titolo = NomeLib

        ' Only the file name after the last backslash is kept; for example, a path ending in
        ' `\job1.db` gives `job1.db`. With no backslash, `LastIndexOf` returns -1 and the whole
        ' string is used.
        Libretto.Annotazioni = "CHCNAV LandStar" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)

        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        strDatabase = ""

        ' The wait cursor is reset explicitly only on the connection-failure path shown below.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' `GetDatabaseParam` is expected to leave the connection string in `strDatabase`, which is
        ' empty before the call and opened right after. A False result skips the whole import.
        If GetDatabaseParam(strDatabase, FileStrum) Then

            connSQL = Nothing
            dataReader = Nothing
            command = Nothing

            ' A failed open ends the import at once. Nothing has been read yet, so the book
            ' sections stay in their reset state.
            Try
                connSQL = New SQLiteConnection(strDatabase)
                connSQL.Open()
            Catch ex As System.Exception
                Cursor.Current = System.Windows.Forms.Cursors.Default
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Importa_LandStardatabase = False
                Exit Function
            End Try

            ' This try block covers the two core tables. If either fails, a message is shown and
            ' the code continues with the points already loaded, instead of returning.
            Try

                query = "SELECT * FROM surveypointbody"
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader
                ' Capacity grows in steps of 500. When `NumP` reaches 501, the array is resized
                ' with `Preserve` to upper bound 1000, and so on. Slot 0 is never filled.
                varr = 500
                ReDim punto_vs_landstar(varr)

                Do While dataReader.Read
                    ' Rows not flagged as deleted are always imported. Flagged rows are kept only
                    ' when their point name is blank; see the `Else` branch.
                    If dataReader.Item("isdeleted") = 0 Then
                        NumP = NumP + 1
                        If NumP > varr Then
                            varr = varr + 500
                            ReDim Preserve punto_vs_landstar(varr)
                        End If

                        punto_vs_landstar(NumP).Nome = dataReader.Item("pointName").ToString.Trim.ToUpper
                        ' The record id stored in `PtoId1` is the key every later pass matches on:
                        ' quality, station history, backsight, observations and media.
                        punto_vs_landstar(NumP).PtoId1 = dataReader.Item("id").ToString.Trim
                        punto_vs_landstar(NumP).PtoId2 = ""
                        punto_vs_landstar(NumP).Descr = dataReader.Item("description").ToString.Trim
                        punto_vs_landstar(NumP).Code = dataReader.Item("code").ToString.Trim

                        ' `Val` reads only a period as the decimal mark, so commas are swapped
                        ' first. Without the swap, `"12,5"` would be read as 12 instead of 12.5.
                        punto_vs_landstar(NumP).PosLoc.x = Val(dataReader.Item("localNehe").ToString.Replace(",", "."))
                        punto_vs_landstar(NumP).PosLoc.y = Val(dataReader.Item("localNehn").ToString.Replace(",", "."))
                        punto_vs_landstar(NumP).PosLoc.z = Val(dataReader.Item("localNehh").ToString.Replace(",", "."))

                        punto_vs_landstar(NumP).Lat = Val(dataReader.Item("wgsBlhb").ToString.Replace(",", "."))
                        punto_vs_landstar(NumP).Lon = Val(dataReader.Item("wgsBlhl").ToString.Replace(",", "."))
                        punto_vs_landstar(NumP).H_Ell = Val(dataReader.Item("wgsBlhh").ToString.Replace(",", "."))

                        ' The antenna height is added to the ellipsoidal height. For example,
                        ' `wgsBlhh` 120.5 and `antHeightToAPR` 1.8 give `H_Ell` 122.3, and that
                        ' summed value is what gets converted to geocentric and copied to
                        ' `LibLatLong`.
                        punto_vs_landstar(NumP).H_Ant = dataReader.Item("antHeightToAPR")
                        punto_vs_landstar(NumP).H_Ell = punto_vs_landstar(NumP).H_Ell + punto_vs_landstar(NumP).H_Ant

                        ' This is the default quality code. The `surveypointproperty` pass
                        ' overwrites it for points that have a matching row there.
                        punto_vs_landstar(NumP).Qual = 7
                        ' Allocates indices 0 to 6; only slots 1 to 6 are filled and exported.
                        ReDim punto_vs_landstar(NumP).MatrixVarCov(6)

                        ' An empty description falls back to the code, and then to `"nn"`. This
                        ' runs before the code fallback, so a point with neither gets description
                        ' `"nn"` and code `"NN"`.
                        If punto_vs_landstar(NumP).Descr = "" Then
                            If punto_vs_landstar(NumP).Code <> "" Then
                                punto_vs_landstar(NumP).Descr = punto_vs_landstar(NumP).Code
                            Else
                                punto_vs_landstar(NumP).Descr = "nn"
                            End If
                        End If
                        ' An empty code is filled from the description in upper case. For example,
                        ' a point with code `""` and description `"fence"` ends with code
                        ' `"FENCE"`.
                        If punto_vs_landstar(NumP).Code = "" Then
                            If punto_vs_landstar(NumP).Descr <> "" Then
                                punto_vs_landstar(NumP).Code = punto_vs_landstar(NumP).Descr.ToUpper
                            Else
                                punto_vs_landstar(NumP).Code = "NN"
                            End If
                        End If

                        ' When `RecordOK` rejects the datetime field, the point reuses `tmpDate`.
                        ' That variable holds the last date parsed from an earlier point, or the
                        ' default `Date` value if none has been parsed yet.
                        If RecordOK(dataReader, "datetime") Then
                            ' Both fields get the whole datetime text. The two `IsDate` blocks
                            ' below then reformat one as a date and the other as a time, and text
                            ' that is not a valid date is kept as it is.
                            punto_vs_landstar(NumP).DataRil = dataReader.Item("datetime").ToString.Trim
                            punto_vs_landstar(NumP).OraRil = dataReader.Item("datetime").ToString.Trim
                        Else
                            punto_vs_landstar(NumP).DataRil = Format(tmpDate, "dd/MM/yyyy")
                            punto_vs_landstar(NumP).OraRil = Format(tmpDate, "HH:mm:ss")
                        End If

                        If IsDate(punto_vs_landstar(NumP).DataRil) Then
                            tmpDate = Convert.ToDateTime(punto_vs_landstar(NumP).DataRil)
                            punto_vs_landstar(NumP).DataRil = Format(tmpDate, "dd/MM/yyyy")
                        End If

                        If IsDate(punto_vs_landstar(NumP).OraRil) Then
                            tmpDate = Convert.ToDateTime(punto_vs_landstar(NumP).OraRil)
                            punto_vs_landstar(NumP).OraRil = Format(tmpDate, "HH:mm:ss")
                        End If

                        ' A row with role 2 becomes the current base. Its name and geocentric
                        ' position are assigned to this point and to every later point, until
                        ' another role-2 row replaces them.
                        If dataReader.Item("role") = 2 Then
                            NomeBase = punto_vs_landstar(NumP).Nome
                            Call ar.GeograficheToGeocentriche(punto_vs_landstar(NumP).Lat, _
                                                    punto_vs_landstar(NumP).Lon, _
                                                    punto_vs_landstar(NumP).H_Ell, 3, tmpGeoKm.x, tmpGeoKm.y, tmpGeoKm.z)
                            tmpPosBase = tmpGeoKm
                        End If
                        punto_vs_landstar(NumP).Reference = NomeBase
                        punto_vs_landstar(NumP).PosBase = tmpPosBase
                    Else
                        ' This is the branch for rows flagged as deleted. It only acts when the
                        ' name is blank, and such a point is stored under a generated name built
                        ' from its index, for example `AUX_CAD12`.
                        strNomePto2 = dataReader.Item("pointName").ToString.Trim.ToUpper
                        ' The body below repeats the non-deleted branch field by field, except for
                        ' the generated name. A change to one copy usually needs the same change
                        ' in the other.
                        If strNomePto2.Trim = "" Then

                            NumP = NumP + 1
                            If NumP > varr Then
                                varr = varr + 500
                                ReDim Preserve punto_vs_landstar(varr)
                            End If

                            strNomePto2 = "AUX_CAD" & NumP.ToString.Trim

                            punto_vs_landstar(NumP).Nome = strNomePto2
                            punto_vs_landstar(NumP).PtoId1 = dataReader.Item("id").ToString.Trim
                            punto_vs_landstar(NumP).PtoId2 = ""
                            punto_vs_landstar(NumP).Descr = dataReader.Item("description").ToString.Trim
                            punto_vs_landstar(NumP).Code = dataReader.Item("code").ToString.Trim

                            punto_vs_landstar(NumP).PosLoc.x = Val(dataReader.Item("localNehe").ToString.Replace(",", "."))
                            punto_vs_landstar(NumP).PosLoc.y = Val(dataReader.Item("localNehn").ToString.Replace(",", "."))
                            punto_vs_landstar(NumP).PosLoc.z = Val(dataReader.Item("localNehh").ToString.Replace(",", "."))

                            punto_vs_landstar(NumP).Lat = Val(dataReader.Item("wgsBlhb").ToString.Replace(",", "."))
                            punto_vs_landstar(NumP).Lon = Val(dataReader.Item("wgsBlhl").ToString.Replace(",", "."))
                            punto_vs_landstar(NumP).H_Ell = Val(dataReader.Item("wgsBlhh").ToString.Replace(",", "."))

                            punto_vs_landstar(NumP).H_Ant = dataReader.Item("antHeightToAPR")
                            punto_vs_landstar(NumP).H_Ell = punto_vs_landstar(NumP).H_Ell + punto_vs_landstar(NumP).H_Ant

                            punto_vs_landstar(NumP).Qual = 7
                            ReDim punto_vs_landstar(NumP).MatrixVarCov(6)

                            If punto_vs_landstar(NumP).Descr = "" Then
                                If punto_vs_landstar(NumP).Code <> "" Then
                                    punto_vs_landstar(NumP).Descr = punto_vs_landstar(NumP).Code
                                Else
                                    punto_vs_landstar(NumP).Descr = "nn"
                                End If
                            End If
                            If punto_vs_landstar(NumP).Code = "" Then
                                If punto_vs_landstar(NumP).Descr <> "" Then
                                    punto_vs_landstar(NumP).Code = punto_vs_landstar(NumP).Descr.ToUpper
                                Else
                                    punto_vs_landstar(NumP).Code = "NN"
                                End If
                            End If

                            If RecordOK(dataReader, "datetime") Then
                                punto_vs_landstar(NumP).DataRil = dataReader.Item("datetime").ToString.Trim
                                punto_vs_landstar(NumP).OraRil = dataReader.Item("datetime").ToString.Trim
                            Else
                                punto_vs_landstar(NumP).DataRil = Format(tmpDate, "dd/MM/yyyy")
                                punto_vs_landstar(NumP).OraRil = Format(tmpDate, "HH:mm:ss")
                            End If

                            If IsDate(punto_vs_landstar(NumP).DataRil) Then
                                tmpDate = Convert.ToDateTime(punto_vs_landstar(NumP).DataRil)
                                punto_vs_landstar(NumP).DataRil = Format(tmpDate, "dd/MM/yyyy")
                            End If

                            If IsDate(punto_vs_landstar(NumP).OraRil) Then
                                tmpDate = Convert.ToDateTime(punto_vs_landstar(NumP).OraRil)
                                punto_vs_landstar(NumP).OraRil = Format(tmpDate, "HH:mm:ss")
                            End If

                            If dataReader.Item("role") = 2 Then
                                NomeBase = punto_vs_landstar(NumP).Nome
                                Call ar.GeograficheToGeocentriche(punto_vs_landstar(NumP).Lat, _
                                                        punto_vs_landstar(NumP).Lon, _
                                                        punto_vs_landstar(NumP).H_Ell, 3, tmpGeoKm.x, tmpGeoKm.y, tmpGeoKm.z)
                                tmpPosBase = tmpGeoKm
                            End If
                            punto_vs_landstar(NumP).Reference = NomeBase
                            punto_vs_landstar(NumP).PosBase = tmpPosBase
                        End If
                    End If
                Loop

                dataReader.Close()

                ' Trims the spare capacity, so `GetUpperBound(0)` equals `NumP` in the
                ' distribution loops further down.
                ReDim Preserve punto_vs_landstar(NumP)

                query = "select * from surveypointproperty"
                command.Dispose()
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader

                Do While dataReader.Read
                    ' Each property row is matched to a point by a linear search on `PtoId1`. Only
                    ' the first match is updated (`Exit For`), and rows with no match are ignored.
                    strNomePto2 = dataReader.Item("id").ToString.Trim

                    For IdxPto = 1 To NumP
                        If punto_vs_landstar(IdxPto).PtoId1 = strNomePto2 Then
                            punto_vs_landstar(IdxPto).Gdop = CSng(dataReader.Item("dopsgDop"))
                            punto_vs_landstar(IdxPto).Pdop = CSng(dataReader.Item("dopspDop"))
                            ' The horizontal precision is the planar combination of the x and y
                            ' precisions. For example, 0.012 and 0.009 give 0.015.
                            punto_vs_landstar(IdxPto).H_Prec = CSng(Math.Sqrt((dataReader.Item("xPrecision") ^ 2) + (dataReader.Item("yPrecision") ^ 2)))
                            punto_vs_landstar(IdxPto).V_Prec = CSng(dataReader.Item("verPrecision"))
                            punto_vs_landstar(IdxPto).NSat = CShort(dataReader.Item("satInfoInUseTotal"))
                            ' A negative satellite count is clamped to zero.
                            If punto_vs_landstar(IdxPto).NSat < 0 Then
                                punto_vs_landstar(IdxPto).NSat = 0
                            End If

                            ' Slots 1 to 6 are filled in the column order Vx, XY, XZ, VY, YZ, VZ.
                            ' Any field that `RecordOK` rejects becomes 0, and the same order is
                            ' kept when the values are joined into `Matrice` later.
                            If RecordOK(dataReader, "matrixInfoVx") Then
                                punto_vs_landstar(IdxPto).MatrixVarCov(1) = CSng(dataReader.Item("matrixInfoVx"))
                            Else
                                punto_vs_landstar(IdxPto).MatrixVarCov(1) = 0.0
                            End If

                            If RecordOK(dataReader, "matrixInfoXY") Then
                                punto_vs_landstar(IdxPto).MatrixVarCov(2) = CSng(dataReader.Item("matrixInfoXY"))
                            Else
                                punto_vs_landstar(IdxPto).MatrixVarCov(2) = 0.0
                            End If

                            If RecordOK(dataReader, "matrixInfoXZ") Then
                                punto_vs_landstar(IdxPto).MatrixVarCov(3) = CSng(dataReader.Item("matrixInfoXZ"))
                            Else
                                punto_vs_landstar(IdxPto).MatrixVarCov(3) = 0.0
                            End If

                            If RecordOK(dataReader, "matrixInfoVY") Then
                                punto_vs_landstar(IdxPto).MatrixVarCov(4) = CSng(dataReader.Item("matrixInfoVY"))
                            Else
                                punto_vs_landstar(IdxPto).MatrixVarCov(4) = 0.0
                            End If

                            If RecordOK(dataReader, "matrixInfoYZ") Then
                                punto_vs_landstar(IdxPto).MatrixVarCov(5) = CSng(dataReader.Item("matrixInfoYZ"))
                            Else
                                punto_vs_landstar(IdxPto).MatrixVarCov(5) = 0.0
                            End If

                            If RecordOK(dataReader, "matrixInfoVZ") Then
                                punto_vs_landstar(IdxPto).MatrixVarCov(6) = CSng(dataReader.Item("matrixInfoVZ"))
                            Else
                                punto_vs_landstar(IdxPto).MatrixVarCov(6) = 0.0
                            End If

                            strNomePto2 = dataReader.Item("solutionStatus").ToString.Trim.ToUpper

                            ' `solutionStatus` is mapped to a quality code: 2→4, 1→5, 0→7, and any
                            ' other value (including blank)→1.
                            Select Case strNomePto2
                                Case Is = "2"
                                    punto_vs_landstar(IdxPto).Qual = 4
                                Case Is = "1"
                                    punto_vs_landstar(IdxPto).Qual = 5
                                Case Is = "0"
                                    punto_vs_landstar(IdxPto).Qual = 7
                                Case Else
                                    punto_vs_landstar(IdxPto).Qual = 1
                            End Select

                            Exit For

                        End If
                    Next IdxPto
                Loop

                dataReader.Close()

            Catch ex As System.Exception
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If IsNothing(dataReader) = False Then
                    dataReader.Close()
                End If
            End Try

            ' Each total-station table is read only when `TableOK` reports it present, and none of
            ' these three blocks has its own error handler.
            If TableOK(connSQL, "TsStationHistoryTable") Then
                query = "select * from TsStationHistoryTable"
                command.Dispose()
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader

                Do While dataReader.Read
                    strNomePto2 = dataReader.Item("station_point_id").ToString.Trim

                    For IdxPto = 1 To NumP
                        ' There is no `Exit For` here, so every point with the matching id is
                        ' checked. A station is registered only when the history row's `pt_name`
                        ' equals that point's name, ignoring case and spaces.
                        If punto_vs_landstar(IdxPto).PtoId1 = strNomePto2 Then
                            idStaz = CInt(dataReader.Item("id").ToString.Trim)
                            descrizione = dataReader.Item("pt_name")

                            If descrizione.ToUpper.Trim = punto_vs_landstar(IdxPto).Nome.ToUpper.Trim Then
                                hStaz = Val(dataReader.Item("InstrumentHeight").ToString.Replace(",", "."))

                                ' `idxStazione` returns the `LibStaz` slot for this station, and
                                ' the backsight id and orientation are stored into that slot.
                                x = idxStazione(descrizione, hStaz, idStaz, indStazione)

                                Libretto.LibStaz(x).idBack = dataReader.Item("BackSightPointId").ToString.Trim

                                Libretto.LibStaz(x).OrientBack = Val(dataReader.Item("Orientation").ToString.Replace(",", "."))
                                ' Radians are converted to gons (200 per π). For example, 1.5708
                                ' rad becomes 100 gon.
                                Libretto.LibStaz(x).OrientBack = Libretto.LibStaz(x).OrientBack * 200 / Math.PI
                            End If
                        End If
                    Next IdxPto
                Loop

                dataReader.Close()
            End If

            If TableOK(connSQL, "TsBackSightPointTable") Then
                query = "select * from TsBackSightPointTable"
                command.Dispose()
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader

                Do While dataReader.Read
                    strNomePto2 = dataReader.Item("id").ToString.Trim

                    For IdxPto = 1 To NumP
                        If punto_vs_landstar(IdxPto).PtoId1 = strNomePto2 Then

                            ' For each backsight point, every station whose `idBack` equals its id
                            ' receives a reading to it, unless the station is that same point.
                            ' Several stations can share one backsight.
                            For varr = 1 To Libretto.LibStaz.GetUpperBound(0)
                                If Libretto.LibStaz(varr).idBack = strNomePto2 Then
                                    If Libretto.LibStaz(varr).NomeStaz <> punto_vs_landstar(IdxPto).Nome Then
                                        ' Each reading array grows by one. For example, an upper
                                        ' bound of 3 gives `Conta` 4, and all seven parallel
                                        ' arrays must be resized together so the indices stay
                                        ' aligned.
                                        Conta = Libretto.LibStaz(varr).NomePtoRil.GetUpperBound(0) + 1
                                        x = varr
                                        ReDim Preserve Libretto.LibStaz(x).NomePtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).AzimPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).ZenPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).HPrPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).DistPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).DescrPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).CodePtoRil(Conta)
                                        Libretto.LibStaz(x).NomePtoRil(Conta) = punto_vs_landstar(IdxPto).Nome
                                        ' The backsight reading uses the station orientation as
                                        ' its azimuth, a zenith of 100 gon (horizontal), and zero
                                        ' target height and distance.
                                        Libretto.LibStaz(x).AzimPtoRil(Conta) = Libretto.LibStaz(x).OrientBack
                                        Libretto.LibStaz(x).ZenPtoRil(Conta) = 100.0
                                        Libretto.LibStaz(x).HPrPtoRil(Conta) = 0.0
                                        Libretto.LibStaz(x).DistPtoRil(Conta) = 0.0
                                        Libretto.LibStaz(x).DescrPtoRil(Conta) = punto_vs_landstar(IdxPto).Descr
                                        Libretto.LibStaz(x).CodePtoRil(Conta) = punto_vs_landstar(IdxPto).Code
                                    End If
                                End If
                            Next varr
                            Exit For

                        End If
                    Next IdxPto
                Loop

                dataReader.Close()
            End If

            If TableOK(connSQL, "TsPointPropertyTable") Then
                query = "select * from TsPointPropertyTable"
                command.Dispose()
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader

                Do While dataReader.Read
                    strNomePto2 = dataReader.Item("id").ToString.Trim

                    For IdxPto = 1 To NumP
                        If punto_vs_landstar(IdxPto).PtoId1 = strNomePto2 Then
                            ' `HistoryId` links the observation to a station through
                            ' `LibStaz(...).id`. Only the first matching station receives it
                            ' (`Exit For`), and again only if the station is not the observed
                            ' point itself.
                            idStaz = CInt(dataReader.Item("HistoryId").ToString.Trim)

                            For varr = 1 To Libretto.LibStaz.GetUpperBound(0)
                                If Libretto.LibStaz(varr).id = idStaz Then
                                    If Libretto.LibStaz(varr).NomeStaz <> punto_vs_landstar(IdxPto).Nome Then
                                        Conta = Libretto.LibStaz(varr).NomePtoRil.GetUpperBound(0) + 1
                                        x = varr
                                        ReDim Preserve Libretto.LibStaz(x).NomePtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).AzimPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).ZenPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).HPrPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).DistPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).DescrPtoRil(Conta)
                                        ReDim Preserve Libretto.LibStaz(x).CodePtoRil(Conta)
                                        Libretto.LibStaz(x).NomePtoRil(Conta) = punto_vs_landstar(IdxPto).Nome

                                        ' Both angles are stored in the database in radians and
                                        ' converted to gons, the same way as the station
                                        ' orientation.
                                        Libretto.LibStaz(x).AzimPtoRil(Conta) = Val(dataReader.Item("Orientation").ToString.Trim.Replace(",", "."))
                                        Libretto.LibStaz(x).AzimPtoRil(Conta) = Libretto.LibStaz(x).AzimPtoRil(Conta) * 200 / Math.PI

                                        Libretto.LibStaz(x).ZenPtoRil(Conta) = Val(dataReader.Item("verticalAngle").ToString.Trim.Replace(",", "."))
                                        Libretto.LibStaz(x).ZenPtoRil(Conta) = Libretto.LibStaz(x).ZenPtoRil(Conta) * 200 / Math.PI

                                        Libretto.LibStaz(x).HPrPtoRil(Conta) = Val(dataReader.Item("TargetHeight").ToString.Trim.Replace(",", "."))
                                        ' The slope distance and target height are taken as
                                        ' stored, only with the decimal comma swapped for a
                                        ' period.
                                        Libretto.LibStaz(x).DistPtoRil(Conta) = Val(dataReader.Item("SlopeDist").ToString.Trim.Replace(",", "."))

                                        Libretto.LibStaz(x).DescrPtoRil(Conta) = punto_vs_landstar(IdxPto).Descr
                                        Libretto.LibStaz(x).CodePtoRil(Conta) = punto_vs_landstar(IdxPto).Code
                                        Exit For
                                    End If
                                End If
                            Next varr
                            Exit For

                        End If
                    Next IdxPto
                Loop

                dataReader.Close()

            End If

            ' Image paths are read only when the image option is checked and a job image folder is
            ' set. The same condition controls writing the resource file near the end.
            If OpImpImg.Checked And JobImgFolder <> "" Then
                Try

                    query = "select * from Point_Media_Info"
                    command.Dispose()
                    command = New SQLiteCommand(query, connSQL)
                    dataReader = command.ExecuteReader

                    Do While dataReader.Read
                        strNomePto2 = dataReader.Item("ID").ToString.Trim

                        For IdxPto = 1 To NumP
                            If punto_vs_landstar(IdxPto).PtoId1 = strNomePto2 Then

                                punto_vs_landstar(IdxPto).Risorsa = dataReader.Item("PicturePaths")
                                ' The stored value is treated as a bare file name. For example,
                                ' `PicturePaths` `IMG_01` becomes `JobImgFolder` &
                                ' `"\IMG_01.jpg"`.
                                punto_vs_landstar(IdxPto).Risorsa = JobImgFolder & _
                                                                  "\" & punto_vs_landstar(IdxPto).Risorsa & ".jpg"
                                Exit For

                            End If
                        Next IdxPto
                    Loop

                Catch ex As System.Exception
                    ' A missing table is not reported. Any other error is shown, and the import
                    ' goes on.
                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                        MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    If IsNothing(dataReader) = False Then dataReader.Close()
                End Try
                If IsNothing(dataReader) = False Then dataReader.Close()
            End If

            ' The line-feature block needs `points_of_line` first, because vertices in
            ' `linefeatures` refer to the line-point id copied into `PtoId2`, not to the survey
            ' point id.
            Try
                query = "select * from points_of_line"
                command.Dispose()
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader

                Do While dataReader.Read
                    IdPuntoLinea = dataReader.Item("survey_point_id").ToString.Trim.ToUpper

                    For IdxPto = 1 To NumP
                        If punto_vs_landstar(IdxPto).PtoId1.ToUpper = IdPuntoLinea Then
                            ' Only the first point with this survey id gets the line-point id.
                            ' Points with no row here keep the empty `PtoId2` set when they were
                            ' read.
                            punto_vs_landstar(IdxPto).PtoId2 = dataReader.Item("id")
                            Exit For
                        End If
                    Next IdxPto
                Loop

                dataReader.Close()

                query = "select * from linefeatures"
                command.Dispose()
                command = New SQLiteCommand(query, connSQL)
                dataReader = command.ExecuteReader
                ' `NumEntCAD` is reset just before filling, so `EntCAD` holds only the line
                ' features of this job.
                NumEntCAD = 0

                Do While dataReader.Read
                    nomeLayer = dataReader.Item("cadLayerName").ToString.Trim
                    ' `spointids` is a comma-separated list of line-point ids. `estrai` is called
                    ' on it, and its result is used as the vertex count, with the parts read from
                    ' `StrEstr(0)` to `StrEstr(totaleRif - 1)`.
                    strNomePto2 = dataReader.Item("spointids")

                    If strNomePto2.Trim <> "" Then
                        totaleRif = estrai(",", strNomePto2, 1)

                        ' A feature with fewer than two vertices is skipped and does not use an
                        ' entity slot.
                        If totaleRif >= 2 Then
                            NumEntCAD = NumEntCAD + 1
                            ReDim Preserve EntCAD(NumEntCAD)

                            ' Each entity is given type 8, flag 0 and the CAD layer name from the
                            ' row, and its vertex list is sized to the vertex count, filled from
                            ' index 1.
                            ReDim EntCAD(NumEntCAD).ListPoint(totaleRif)
                            EntCAD(NumEntCAD).Numv = totaleRif
                            EntCAD(NumEntCAD).Tipo = 8
                            EntCAD(NumEntCAD).Flag = 0
                            EntCAD(NumEntCAD).Layer = nomeLayer

                            ' Vertex IdxPto of StrEstr goes to ListPoint(IdxPto + 1), because the list
                            ' is 1-based. A vertex with no matching point leaves its slot empty.
                            For IdxPto = 0 To totaleRif - 1
                                For varr = 1 To NumP
                                    If punto_vs_landstar(varr).PtoId2.ToUpper = StrEstr(IdxPto).ToUpper Then
                                        EntCAD(NumEntCAD).ListPoint(IdxPto + 1) = punto_vs_landstar(varr).Nome
                                        Exit For
                                    End If
                                Next varr
                            Next IdxPto
                        End If
                    End If
                Loop

            Catch ex As System.Exception
                If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                    MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                If IsNothing(dataReader) = False Then
                    dataReader.Close()
                End If
            End Try

            ' The reader and connection are closed whether or not the line-feature block failed.
            If IsNothing(dataReader) = False Then
                dataReader.Close()
            End If
            connSQL.Close()

            command.Dispose()
            connSQL.Dispose()

            ' `LibGPS` was cut back to slot 0 at the start, so any base visited by the loop below
            ' has to come from this call. The loop reads each base's `NomeStaz` and
            ' `Geocentriche`.
            Call MemorizzaReferenceLandStar(punto_vs_landstar)

            ' Every point whose `Reference` equals a base name is appended as a reading of that
            ' base. `y` counts readings per base from 1, and all fourteen parallel arrays are
            ' grown together.
            For z = 1 To Libretto.LibGPS.GetUpperBound(0)
                y = 0

                For IdxPto = 1 To punto_vs_landstar.GetUpperBound(0)

                    If punto_vs_landstar(IdxPto).Reference = Libretto.LibGPS(z).NomeStaz Then
                        y = y + 1
                        ReDim Preserve Libretto.LibGPS(z).NomePtoRil(y)
                        ReDim Preserve Libretto.LibGPS(z).BaselinePtoRil(y)
                        ReDim Preserve Libretto.LibGPS(z).HAntenna(y)
                        ReDim Preserve Libretto.LibGPS(z).CodePtoRil(y)
                        ReDim Preserve Libretto.LibGPS(z).DescrPtoRil(y)
                        ReDim Preserve Libretto.LibGPS(z).Matrice(y)
                        ReDim Preserve Libretto.LibGPS(z).Pdop(y)
                        ReDim Preserve Libretto.LibGPS(z).Gdop(y)
                        ReDim Preserve Libretto.LibGPS(z).Hprec(y)
                        ReDim Preserve Libretto.LibGPS(z).Vprec(y)
                        ReDim Preserve Libretto.LibGPS(z).NSat(y)
                        ReDim Preserve Libretto.LibGPS(z).Qual(y)
                        ReDim Preserve Libretto.LibGPS(z).DataRil(y)
                        ReDim Preserve Libretto.LibGPS(z).OraRil(y)

                        Libretto.LibGPS(z).NomePtoRil(y) = punto_vs_landstar(IdxPto).Nome
                        ' The six covariance values are joined with commas. Any decimal comma
                        ' inside a value is first turned into a period, so commas in the string
                        ' only ever separate values.
                        Libretto.LibGPS(z).Matrice(y) = punto_vs_landstar(IdxPto).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & _
                                        punto_vs_landstar(IdxPto).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & _
                                        punto_vs_landstar(IdxPto).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & _
                                        punto_vs_landstar(IdxPto).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & _
                                        punto_vs_landstar(IdxPto).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & _
                                        punto_vs_landstar(IdxPto).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                        Call VerificaMatrice(Libretto.LibGPS(z).Matrice(y))
                        Libretto.LibGPS(z).Pdop(y) = punto_vs_landstar(IdxPto).Pdop
                        Libretto.LibGPS(z).Gdop(y) = punto_vs_landstar(IdxPto).Gdop
                        Libretto.LibGPS(z).DescrPtoRil(y) = punto_vs_landstar(IdxPto).Descr
                        Libretto.LibGPS(z).CodePtoRil(y) = punto_vs_landstar(IdxPto).Code
                        Libretto.LibGPS(z).Hprec(y) = punto_vs_landstar(IdxPto).H_Prec
                        Libretto.LibGPS(z).Vprec(y) = punto_vs_landstar(IdxPto).V_Prec
                        Libretto.LibGPS(z).NSat(y) = punto_vs_landstar(IdxPto).NSat
                        Libretto.LibGPS(z).Qual(y) = punto_vs_landstar(IdxPto).Qual

                        Libretto.LibGPS(z).HAntenna(y) = punto_vs_landstar(IdxPto).H_Ant
                        Libretto.LibGPS(z).DataRil(y) = punto_vs_landstar(IdxPto).DataRil
                        Libretto.LibGPS(z).OraRil(y) = punto_vs_landstar(IdxPto).OraRil

                        ' The rover point is converted with the same method and argument as the
                        ' base.
                        Call ar.GeograficheToGeocentriche(punto_vs_landstar(IdxPto).Lat, _
                                                punto_vs_landstar(IdxPto).Lon, _
                                                punto_vs_landstar(IdxPto).H_Ell, 3, tmpGeoKm.x, tmpGeoKm.y, tmpGeoKm.z)

                        ' The baseline is rover minus base in geocentric coordinates. For example,
                        ' a rover x of 4500010.0 and a base x of 4500000.0 give a baseline x of
                        ' 10.0.
                        Libretto.LibGPS(z).BaselinePtoRil(y).x = tmpGeoKm.x - Libretto.LibGPS(z).Geocentriche.x
                        Libretto.LibGPS(z).BaselinePtoRil(y).y = tmpGeoKm.y - Libretto.LibGPS(z).Geocentriche.y
                        Libretto.LibGPS(z).BaselinePtoRil(y).z = tmpGeoKm.z - Libretto.LibGPS(z).Geocentriche.z
                    End If
                Next IdxPto

            Next z

            ' `ap` counts the geographic-only points appended to `LibLatLong`.
            ap = 0

            For IdxPto = 1 To punto_vs_landstar.GetUpperBound(0)

                ' Points read before any base have an empty `Reference` and so never became base
                ' readings. They go to `LibLatLong` only if latitude or longitude is non-zero.
                If punto_vs_landstar(IdxPto).Reference = "" _
                And (punto_vs_landstar(IdxPto).Lat <> 0.0 Or punto_vs_landstar(IdxPto).Lon <> 0.0) Then
                    ap = ap + 1
                    ReDim Preserve Libretto.LibLatLong(ap)
                    Libretto.LibLatLong(ap).NomePtoRil = punto_vs_landstar(IdxPto).Nome

                    Libretto.LibLatLong(ap).LatPtoRil = punto_vs_landstar(IdxPto).Lat
                    Libretto.LibLatLong(ap).LongPtoRil = punto_vs_landstar(IdxPto).Lon
                    Libretto.LibLatLong(ap).HEllPtoRil = punto_vs_landstar(IdxPto).H_Ell
                    Libretto.LibLatLong(ap).HAnt = punto_vs_landstar(IdxPto).H_Ant
                    Libretto.LibLatLong(ap).DescrPtoRil = punto_vs_landstar(IdxPto).Descr
                    Libretto.LibLatLong(ap).CodePtoRil = punto_vs_landstar(IdxPto).Code
                    Libretto.LibLatLong(ap).PDop = punto_vs_landstar(IdxPto).Pdop
                    Libretto.LibLatLong(ap).GDop = punto_vs_landstar(IdxPto).Gdop
                    Libretto.LibLatLong(ap).HPrec = punto_vs_landstar(IdxPto).H_Prec
                    Libretto.LibLatLong(ap).VPrec = punto_vs_landstar(IdxPto).V_Prec
                    Libretto.LibLatLong(ap).NSat = punto_vs_landstar(IdxPto).NSat
                    Libretto.LibLatLong(ap).Matrice = punto_vs_landstar(IdxPto).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & _
                                    punto_vs_landstar(IdxPto).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & _
                                    punto_vs_landstar(IdxPto).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & _
                                    punto_vs_landstar(IdxPto).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & _
                                    punto_vs_landstar(IdxPto).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & _
                                    punto_vs_landstar(IdxPto).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    Call VerificaMatrice(Libretto.LibLatLong(ap).Matrice)

                    Libretto.LibLatLong(ap).Qual = punto_vs_landstar(IdxPto).Qual
                    Libretto.LibLatLong(ap).DataRil = punto_vs_landstar(IdxPto).DataRil
                    Libretto.LibLatLong(ap).OraRil = punto_vs_landstar(IdxPto).OraRil

                End If

            Next IdxPto

            aq = 0

            ' With the option checked, every point is copied with its local coordinates, including
            ' the generated `AUX_CAD` points.
            If OpPuntiLandStar.Checked Then
                For IdxPto = 1 To punto_vs_landstar.GetUpperBound(0)
                    aq = aq + 1
                    ReDim Preserve Libretto.LibXYZ(aq)
                    Libretto.LibXYZ(aq).NomePtoRil = punto_vs_landstar(IdxPto).Nome

                    Libretto.LibXYZ(aq).PosPtoRil = punto_vs_landstar(IdxPto).PosLoc

                    Libretto.LibXYZ(aq).DescrPtoRil = punto_vs_landstar(IdxPto).Descr
                    Libretto.LibXYZ(aq).CodePtoRil = punto_vs_landstar(IdxPto).Code
                Next IdxPto
            End If

            Libretto.Titolo = Titolo

            ' The import counts as failed when the station index is 0, `LibGPS` holds only slot 0,
            ' and nothing was added to `LibLatLong` or `LibXYZ`. The title has already been set at
            ' this point.
            If x = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And ao = 0 And ap = 0 And aq = 0 Then
                MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Importa_LandStardatabase = False
                Exit Function
            End If

            ' The three post-processing calls run only after a successful import, and in this
            ' order: duplicate removal (when its option is checked), then
            ' `SistemaPuntiLatLongSuBase`, then `AggiungiVRS`.
            If OpElimDoppie.Checked Then

                Call EliminaMisureGpsDoppie()

            End If

            Call SistemaPuntiLatLongSuBase()

            Call AggiungiVRS()

            ' The old file is deleted before any rewrite. That way a file from an earlier import
            ' never stays behind when the option is off or no line entities were built.
            If File.Exists(ThpTempDir & "\cadstrum.tdl") Then
                File.Delete(ThpTempDir & "\cadstrum.tdl")
            End If
            If OpEntCAD.Checked And NumEntCAD > 0 Then
                Call MemorizzaFileCAD(ThpTempDir & "\cadstrum.tdl")
            End If
            ' The resource file is likewise removed first and written again only under the same
            ' condition that allowed image paths to be read.
            If File.Exists(ThpTempDir & "\respti.tdl") Then
                File.Delete(ThpTempDir & "\respti.tdl")
            End If
            If OpImpImg.Checked And JobImgFolder <> "" Then
                MemorizzaFileRisorse(punto_vs_landstar, ThpTempDir & "\respti.tdl")
            End If

            Importa_LandStardatabase = True
        Else
            ' This path is taken only when `GetDatabaseParam` returns False; no connection is
            ' opened here.
            Importa_LandStardatabase = False
        End If
    End Function
End Class
