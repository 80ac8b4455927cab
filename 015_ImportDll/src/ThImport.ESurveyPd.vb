' Imports the points of an e-Survey .pd SQLite database into the shared Libretto survey book. The
' reader builds one 1-based array of PuntoGPS records, from the Point table when it exists and
' then from GPSCoordinate, and can then overwrite each record's variance-covariance terms from the
' Covariance table. After the connection closes, the records are spread into the book: GPS groups
' get points whose base matches their station, LatLong gets points with no usable base, and XYZ
' gets points with local coordinates when OpAgg1 is checked. The post-processing steps run only
' when something was imported, and the Boolean result reports success.
Imports System.IO
Imports System.Data.SQLite
Imports System.Linq.Expressions
Imports Language
Imports ImportDll.ThImport.Costanti
Imports ImportDll.ThImport

Partial Public Class ThImport
	Inherits System.Windows.Forms.Form

#Region "Importazione file DB Esurvey"

#If CrossExe = True Then
	''' <summary>
	''' Compiled only when CrossExe is defined. FileStrum is the database file handed to
	''' GetDatabaseParam and NomeLib becomes the book title. Returns False if the connection cannot
	''' be built or opened, if any read fails, or if nothing usable is found.
	''' </summary>
	Private Function Importa_ESurveyDatabase_PD(ByVal FileStrum As String, ByVal NomeLib As String) As Boolean
		Dim ConnectionDB As String, Datarilievo As DateTime, i As Integer
		Dim NPuntiGPS As Short
		Dim ArrPuntiGPS() As PuntoGPS, NumPunti As Integer
		Dim DBName As String, TipoPosizione As String
		Dim NumGruppi As Short = 0, NumPuntiGPS As Short = 0, NumPuntiLatLong As Short = 0, NumPuntiLivell As Short = 0, NumPuntiXYZ As Short = 0
		Dim NumRecord As Integer, PosGeoBase As New Co3D
		Dim CalcoloGPS As New CalcGPS, Lat As Double, Long1 As Double, H As Single, RMS_N As Single, RMS_E As Single
		Dim PtoId1 As String = ""

		' Inizializzazione variabili
		NumGruppi = 0 : NumPuntiGPS = 0 : NumPuntiLatLong = 0 : NumPuntiLivell = 0 : NumPuntiXYZ = 0
		' All book sections are reset to a single unused slot 0, because every array here is
		' filled from index 1 and its upper bound is later read as its item count.
		ReDim EntCAD(0)
		ReDim Libretto.LibStaz(0)
		ReDim Libretto.LibGPS(0)
		ReDim Libretto.LibAllin(0)
		ReDim Libretto.LibLatLong(0)
		ReDim Libretto.LibLivell(0)
		ReDim Libretto.LibXYZ(0)
		ReDim Libretto.Inquadramenti(0)
		ReDim ArrPuntiGPS(0)
		NumPunti = 0

		' titolo della libreria
		DBName = NomeLib

		' Fixed annotation; DataOra records the import time, not the survey time.
		Libretto.Annotazioni = "File .pd e-Survey"
		Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

		' Connessione con database
		ConnectionDB = ""
		Cursor.Current = Cursors.WaitCursor
		' GetDatabaseParam fills ConnectionDB from the file path; when it returns False the
		' function returns False without opening anything.
		If GetDatabaseParam(ConnectionDB, FileStrum) = True Then
			Dim objConnection As SQLiteConnection = Nothing, objDSet As SQLiteDataReader = Nothing, objCmd As SQLiteCommand = Nothing
			Dim SQLString As String
			Try
				objConnection = New SQLiteConnection(ConnectionDB)
				'Apre la connessione
				objConnection.Open()
			Catch ex As Exception
				' Failure to open restores the normal cursor, reports the error and returns False.
				Cursor.Current = Cursors.Default
				MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Importa_ESurveyDatabase_PD = False
				Exit Function
			End Try
			Try
				' Importazione misure d'archivio e doppie
				If TableOK(objConnection, "Point") = True Then

					' Each Point row becomes one record; GPS attributes are added later by
					' matching the GPSCoordinate rows to these records.
					SQLString = "SELECT * FROM Point"
					objCmd = New SQLiteCommand(SQLString, objConnection)
					objDSet = objCmd.ExecuteReader

					' The array grows in chunks of 500 slots so that ReDim Preserve is not run on
					' every row; for example, the 501st row enlarges it to 1000.
					NumRecord = 500
					ReDim ArrPuntiGPS(NumRecord)

					While objDSet.Read = True

						' Impostazione istanza corrente
						NumPunti += 1
						If NumPunti > NumRecord Then
							NumRecord += 500
							ReDim Preserve ArrPuntiGPS(NumRecord)
						End If

						' Numero punto da rilievo NAME
						ArrPuntiGPS(NumPunti).Nome = objDSet("NAME").ToString.Trim.ToUpper

						' PtoId1 holds GPSID, the key later compared with the ID column of
						' GPSCoordinate and of Covariance; PtoId2 keeps the row's own ID.
						ArrPuntiGPS(NumPunti).PtoId1 = objDSet("GPSID").ToString.Trim
						ArrPuntiGPS(NumPunti).PtoId2 = objDSet("ID").ToString.Trim

						' Codice
						ArrPuntiGPS(NumPunti).Descr = objDSet("CODE").ToString.Trim
						' Any line break in the code is turned into an underscore so the
						' description stays on one line.
						ArrPuntiGPS(NumPunti).Descr = ArrPuntiGPS(NumPunti).Descr.Replace(vbCrLf, "_").Replace(vbLf, "_").Replace(vbCr, "_")

						' Coordinate locali
						ArrPuntiGPS(NumPunti).PosLoc.x = Val(objDSet("East").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).PosLoc.y = Val(objDSet("North").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).PosLoc.z = Val(objDSet("Height").ToString.Replace(",", "."))

						' Coordinate geografiche
						ArrPuntiGPS(NumPunti).Lat = Val(objDSet("Latitude").ToString.Replace(",", ".")) * Math.PI / 180#
						ArrPuntiGPS(NumPunti).Lon = Val(objDSet("Longitude").ToString.Replace(",", ".")) * Math.PI / 180#
						ArrPuntiGPS(NumPunti).H_Ell = Val(objDSet("Altitude").ToString.Replace(",", "."))

						' Altezze antenna
						ArrPuntiGPS(NumPunti).H_Ant = 0

						' Varianze-covarianze
						ArrPuntiGPS(NumPunti).MatrixVarCov = New Single(6) {}  ' 7 elementi

					End While

					' The reader must be closed before the next command runs on the same
					' connection.
					objDSet.Close()

					' Trims the spare chunk slots so GetUpperBound(0) equals the number of points
					' read.
					ReDim Preserve ArrPuntiGPS(NumPunti)
					NumRecord = NumPunti

				Else

					' With no Point table the array holds only slot 0 and NumRecord is still 0, so
					' the first GPSCoordinate row below grows the array to 500.
					NumPunti = 0
					ReDim Preserve ArrPuntiGPS(NumPunti)

				End If

				SQLString = "SELECT * FROM GPSCoordinate"
				' Frees the Point command, if one was created, before reusing the variable.
				If objCmd IsNot Nothing Then objCmd.Dispose()
				objCmd = New SQLiteCommand(SQLString, objConnection)
				objDSet = objCmd.ExecuteReader

				' Decides the mode: with points already read, GPSCoordinate rows only enrich them;
				' otherwise each GPSCoordinate row creates a new point.
				If NumPunti > 0 Then

					' Importazione misure
					While objDSet.Read = True

						' Linear search for the point whose GPSID equals this row's ID. Only the
						' first match is updated, and rows with no match are ignored.
						PtoId1 = objDSet("ID").ToString.Trim
						For i = 1 To NumPunti
							If ArrPuntiGPS(i).PtoId1 = PtoId1 Then
								If RecordOK(objDSet, "Pitch") And RecordOK(objDSet, "Roll") And RecordOK(objDSet, "Rot") Then
									' Only when Pitch, Roll and Rot all exist and are all zero are
									' the position and antenna height taken from the WGS84
									' columns; otherwise the Point table values stay.
									If Val(objDSet("Pitch").ToString.Replace(",", ".")) = 0 And Val(objDSet("Roll").ToString.Replace(",", ".")) = 0 And Val(objDSet("Rot").ToString.Replace(",", ".")) = 0 Then
										ArrPuntiGPS(i).Lat = Val(objDSet("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180#
										ArrPuntiGPS(i).Lon = Val(objDSet("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180#
										ArrPuntiGPS(i).H_Ell = Val(objDSet("WGS84Altitude").ToString.Replace(",", "."))
										ArrPuntiGPS(i).H_Ant = Val(objDSet("Antenna_AntennaHeight").ToString.Replace(",", "."))
									End If
								End If
								ArrPuntiGPS(i).Qual = 7  ' Non rilevabile dal dato bisogna inserire un default pari a 7
								' An empty code becomes "nn"; Code is its upper-case copy.
								If ArrPuntiGPS(i).Descr = "" Then ArrPuntiGPS(i).Descr = "nn"
								ArrPuntiGPS(i).Code = ArrPuntiGPS(i).Descr.ToUpper
								ArrPuntiGPS(i).Pdop = Val(objDSet("PDOP").ToString.Replace(",", "."))
								ArrPuntiGPS(i).H_Prec = Val(objDSet("HRMS").ToString.Replace(",", "."))
								ArrPuntiGPS(i).V_Prec = Val(objDSet("VRMS").ToString.Replace(",", "."))
								ArrPuntiGPS(i).NSat = Val(objDSet("Satellite_Locked").ToString.Replace(",", "."))
								' Reference
								ArrPuntiGPS(i).Reference = objDSet("Base_ID").ToString.ToUpper.Trim
								' Data
								If RecordOK(objDSet, "LocalDate") Then
									' Without LocalDate or LocalTime, the fallback is Datarilievo,
									' the value last parsed from an earlier record; before any
									' parse it is the DateTime default.
									ArrPuntiGPS(i).DataRil = objDSet("LocalDate").ToString.Trim
								Else
									ArrPuntiGPS(i).DataRil = Format(Datarilievo, "dd/MM/yyyy")
								End If
								' Ora
								If RecordOK(objDSet, "LocalTime") Then
									ArrPuntiGPS(i).OraRil = objDSet("LocalTime").ToString.Trim()
								Else
									ArrPuntiGPS(i).OraRil = Format(Datarilievo, "HH:mm:ss")
								End If
								' Parseable date and time strings are rewritten in fixed formats;
								' text that IsDate rejects is kept exactly as read.
								If IsDate(ArrPuntiGPS(i).DataRil) = True Then
									Datarilievo = Convert.ToDateTime(ArrPuntiGPS(i).DataRil)
									ArrPuntiGPS(i).DataRil = Format(Datarilievo, "dd/MM/yyyy")
								End If
								If IsDate(ArrPuntiGPS(i).OraRil) = True Then
									Datarilievo = Convert.ToDateTime(ArrPuntiGPS(i).OraRil)
									ArrPuntiGPS(i).OraRil = Format(Datarilievo, "HH:mm:ss")
								End If

								' Coordinate geocentriche base
								If ArrPuntiGPS(i).Reference <> "" Then
									' Base coordinates are read only for points that name a base,
									' and are converted to radians like the point's own
									' coordinates.
									Lat = Val(objDSet("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180#
									Long1 = Val(objDSet("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180#
									H = Val(objDSet("Base_Altitude").ToString.Replace(",", "."))
									' Any zero among base latitude, longitude and height counts as
									' no base: the position is zeroed and Reference cleared, so
									' the point goes to LatLong instead of a GPS group.
									If Lat <> 0 And Long1 <> 0 And H <> 0 Then
										' Converts the base to geocentric X, Y, Z using the option
										' value 3 of CalcGPS.
										CalcoloGPS.GeograficheToGeocentriche(Lat, Long1, H, 3, PosGeoBase.x, PosGeoBase.y, PosGeoBase.z)
										ArrPuntiGPS(i).PosBase = PosGeoBase
									Else
										ArrPuntiGPS(i).PosBase.x = 0
										ArrPuntiGPS(i).PosBase.y = 0
										ArrPuntiGPS(i).PosBase.z = 0
										ArrPuntiGPS(i).Reference = ""
									End If
								End If

								' Tipo punto
								TipoPosizione = objDSet("Pos_State").ToString.Trim.ToUpper
								' Maps the fix state to the quality code: FIXED or FISSATO gives
								' 4, FLOAT 5, DGNSS 2, SINGLE 1, and PPP or anything else 0.
								Select Case TipoPosizione
									Case "FIXED", "FISSATO"
										ArrPuntiGPS(i).Qual = 4
									Case "FLOAT"
										ArrPuntiGPS(i).Qual = 5
									Case "DGNSS"
										ArrPuntiGPS(i).Qual = 2
									Case "SINGLE"
										ArrPuntiGPS(i).Qual = 1
									Case "PPP"
										ArrPuntiGPS(i).Qual = 0
									Case Else
										ArrPuntiGPS(i).Qual = 0
								End Select
								' Variazione covarianze
								RMS_N = Val(objDSet("NRMS").ToString.Replace(",", "."))
								RMS_E = Val(objDSet("ERMS").ToString.Replace(",", "."))
								' Derived covariance terms: the diagonal terms are squared RMS
								' times 3, and the off-diagonal terms are plain products. For ERMS
								' 0.01, NRMS 0.02 and VRMS 0.03 the six values are 0.0003, 0.0002,
								' 0.0003, 0.0012, 0.0006, 0.0027.
								ArrPuntiGPS(i).MatrixVarCov(1) = RMS_E * RMS_E * 3
								ArrPuntiGPS(i).MatrixVarCov(2) = RMS_E * RMS_N
								ArrPuntiGPS(i).MatrixVarCov(3) = RMS_E * ArrPuntiGPS(i).V_Prec
								ArrPuntiGPS(i).MatrixVarCov(4) = RMS_N * RMS_N * 3
								ArrPuntiGPS(i).MatrixVarCov(5) = RMS_N * ArrPuntiGPS(i).V_Prec
								ArrPuntiGPS(i).MatrixVarCov(6) = ArrPuntiGPS(i).V_Prec * ArrPuntiGPS(i).V_Prec * 3
								Exit For
							End If
						Next

					End While

				Else

					' No Point table rows exist, so each GPSCoordinate row must itself supply
					' NAME, GPSID, ID, CODE and the local and geographic columns used below.
					While objDSet.Read = True
						' Se oltre al caposaldo rilevato si vogliono importare anche punti non rilevati
						NumPunti += 1
						If NumPunti > NumRecord Then
							NumRecord += 500
							ReDim Preserve ArrPuntiGPS(NumRecord)
						End If

						' Numero punto da rilievo NAME
						ArrPuntiGPS(NumPunti).Nome = objDSet("NAME").ToString.Trim.ToUpper

						ArrPuntiGPS(NumPunti).PtoId1 = objDSet("GPSID").ToString.Trim
						ArrPuntiGPS(NumPunti).PtoId2 = objDSet("ID").ToString.Trim

						' Codice
						ArrPuntiGPS(NumPunti).Descr = objDSet("CODE").ToString.Trim
						ArrPuntiGPS(NumPunti).Descr = ArrPuntiGPS(NumPunti).Descr.Replace(vbCrLf, "_").Replace(vbLf, "_").Replace(vbCr, "_")

						' Coordinate locali
						ArrPuntiGPS(NumPunti).PosLoc.x = Val(objDSet("East").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).PosLoc.y = Val(objDSet("North").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).PosLoc.z = Val(objDSet("Height").ToString.Replace(",", "."))

						' Coordinate geografiche
						ArrPuntiGPS(NumPunti).Lat = Val(objDSet("Latitude").ToString.Replace(",", ".")) * Math.PI / 180#
						ArrPuntiGPS(NumPunti).Lon = Val(objDSet("Longitude").ToString.Replace(",", ".")) * Math.PI / 180#
						ArrPuntiGPS(NumPunti).H_Ell = Val(objDSet("Altitude").ToString.Replace(",", "."))

						' Altezze antenna
						ArrPuntiGPS(NumPunti).H_Ant = 0

						' Varianze-covarianze
						ArrPuntiGPS(NumPunti).MatrixVarCov = New Single(6) {}  ' 7 elementi

						' Same attitude rule as the enrichment branch, but applied to the record
						' that was just created.
						If RecordOK(objDSet, "Pitch") And RecordOK(objDSet, "Roll") And RecordOK(objDSet, "Rot") Then
							If Val(objDSet("Pitch").ToString.Replace(",", ".")) = 0 And Val(objDSet("Roll").ToString.Replace(",", ".")) = 0 And Val(objDSet("Rot").ToString.Replace(",", ".")) = 0 Then
								ArrPuntiGPS(NumPunti).Lat = Val(objDSet("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180#
								ArrPuntiGPS(NumPunti).Lon = Val(objDSet("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180#
								ArrPuntiGPS(NumPunti).H_Ell = Val(objDSet("WGS84Altitude").ToString.Replace(",", "."))
								ArrPuntiGPS(NumPunti).H_Ant = Val(objDSet("Antenna_AntennaHeight").ToString.Replace(",", "."))
							End If
						End If
						' From here on, this branch repeats the field handling of the enrichment
						' branch for the new record at NumPunti.
						ArrPuntiGPS(NumPunti).Qual = 7  ' Non rilevabile dal dato bisogna inserire un default pari a 7
						If ArrPuntiGPS(NumPunti).Descr = "" Then ArrPuntiGPS(NumPunti).Descr = "nn"
						ArrPuntiGPS(NumPunti).Code = ArrPuntiGPS(NumPunti).Descr.ToUpper
						ArrPuntiGPS(NumPunti).Pdop = Val(objDSet("PDOP").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).H_Prec = Val(objDSet("HRMS").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).V_Prec = Val(objDSet("VRMS").ToString.Replace(",", "."))
						ArrPuntiGPS(NumPunti).NSat = Val(objDSet("Satellite_Locked").ToString.Replace(",", "."))
						' Reference
						ArrPuntiGPS(NumPunti).Reference = objDSet("Base_ID").ToString.ToUpper.Trim
						' Data
						If RecordOK(objDSet, "LocalDate") Then
							ArrPuntiGPS(NumPunti).DataRil = objDSet("LocalDate").ToString.Trim
						Else
							ArrPuntiGPS(NumPunti).DataRil = Format(Datarilievo, "dd/MM/yyyy")
						End If
						' Ora
						If RecordOK(objDSet, "LocalTime") Then
							ArrPuntiGPS(NumPunti).OraRil = objDSet("LocalTime").ToString.Trim()
						Else
							ArrPuntiGPS(NumPunti).OraRil = Format(Datarilievo, "HH:mm:ss")
						End If
						' Datarilievo is updated here too, so a later row without a date inherits
						' this one.
						If IsDate(ArrPuntiGPS(NumPunti).DataRil) = True Then
							Datarilievo = Convert.ToDateTime(ArrPuntiGPS(NumPunti).DataRil)
							ArrPuntiGPS(NumPunti).DataRil = Format(Datarilievo, "dd/MM/yyyy")
						End If
						If IsDate(ArrPuntiGPS(NumPunti).OraRil) = True Then
							Datarilievo = Convert.ToDateTime(ArrPuntiGPS(NumPunti).OraRil)
							ArrPuntiGPS(NumPunti).OraRil = Format(Datarilievo, "HH:mm:ss")
						End If

						' Coordinate geocentriche base
						If ArrPuntiGPS(NumPunti).Reference <> "" Then
							Lat = Val(objDSet("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180#
							Long1 = Val(objDSet("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180#
							H = Val(objDSet("Base_Altitude").ToString.Replace(",", "."))
							' As in the other branch, any zero base value clears Reference so the
							' point is not used as a baseline.
							If Lat <> 0 And Long1 <> 0 And H <> 0 Then
								CalcoloGPS.GeograficheToGeocentriche(Lat, Long1, H, 3, PosGeoBase.x, PosGeoBase.y, PosGeoBase.z)
								ArrPuntiGPS(NumPunti).PosBase = PosGeoBase
							Else
								ArrPuntiGPS(NumPunti).PosBase.x = 0
								ArrPuntiGPS(NumPunti).PosBase.y = 0
								ArrPuntiGPS(NumPunti).PosBase.z = 0
								ArrPuntiGPS(NumPunti).Reference = ""
							End If
						End If

						' Tipo punto
						TipoPosizione = objDSet("Pos_State").ToString.Trim.ToUpper
						' Same fix-state mapping as the enrichment branch.
						Select Case TipoPosizione
							Case "FIXED", "FISSATO"
								ArrPuntiGPS(NumPunti).Qual = 4
							Case "FLOAT"
								ArrPuntiGPS(NumPunti).Qual = 5
							Case "DGNSS"
								ArrPuntiGPS(NumPunti).Qual = 2
							Case "SINGLE"
								ArrPuntiGPS(NumPunti).Qual = 1
							Case "PPP"
								ArrPuntiGPS(NumPunti).Qual = 0
							Case Else
								ArrPuntiGPS(NumPunti).Qual = 0
						End Select
						' Variazione covarianze
						RMS_N = Val(objDSet("NRMS").ToString.Replace(",", "."))
						RMS_E = Val(objDSet("ERMS").ToString.Replace(",", "."))
						' Same derived covariance as above; the Covariance table below can replace
						' it.
						ArrPuntiGPS(NumPunti).MatrixVarCov(1) = RMS_E * RMS_E * 3
						ArrPuntiGPS(NumPunti).MatrixVarCov(2) = RMS_E * RMS_N
						ArrPuntiGPS(NumPunti).MatrixVarCov(3) = RMS_E * ArrPuntiGPS(NumPunti).V_Prec
						ArrPuntiGPS(NumPunti).MatrixVarCov(4) = RMS_N * RMS_N * 3
						ArrPuntiGPS(NumPunti).MatrixVarCov(5) = RMS_N * ArrPuntiGPS(NumPunti).V_Prec
						ArrPuntiGPS(NumPunti).MatrixVarCov(6) = ArrPuntiGPS(NumPunti).V_Prec * ArrPuntiGPS(NumPunti).V_Prec * 3

					End While

				End If

				' Closes the GPSCoordinate reader before the Covariance query runs.
				objDSet.Close()

				' importazione misure corrette
				If TableOK(objConnection, "Covariance") = True Then

					' When the Covariance table exists, its values replace the derived terms for
					' every point whose GPSID matches the row ID; unmatched rows are skipped.
					SQLString = "select * from Covariance"
					objCmd.Dispose()
					objCmd = New SQLiteCommand(SQLString, objConnection)
					objDSet = objCmd.ExecuteReader

					While objDSet.Read = True

						PtoId1 = objDSet("ID").ToString.Trim
						For i = 1 To NumPunti
							If ArrPuntiGPS(i).PtoId1 = PtoId1 Then
								' Covarianze spostamento
								ArrPuntiGPS(i).MatrixVarCov(1) = Val(objDSet("Covxx").ToString.Trim.Replace(",", "."))
								ArrPuntiGPS(i).MatrixVarCov(2) = Val(objDSet("Covxy").ToString.Trim.Replace(",", "."))
								ArrPuntiGPS(i).MatrixVarCov(3) = Val(objDSet("Covxz").ToString.Trim.Replace(",", "."))
								ArrPuntiGPS(i).MatrixVarCov(4) = Val(objDSet("Covyy").ToString.Trim.Replace(",", "."))
								ArrPuntiGPS(i).MatrixVarCov(5) = Val(objDSet("Covyz").ToString.Trim.Replace(",", "."))
								ArrPuntiGPS(i).MatrixVarCov(6) = Val(objDSet("Covzz").ToString.Trim.Replace(",", "."))
								Exit For
							End If
						Next

					End While

					objDSet.Close()
				End If

			Catch ex As Exception
				' Any read error reports the message, releases the reader, connection and command,
				' and returns False before the book is filled.
				MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
				If objDSet IsNot Nothing Then objDSet.Close()
				objConnection.Close()
				If objCmd IsNot Nothing Then objCmd.Dispose()
				Importa_ESurveyDatabase_PD = False
				Exit Function
			End Try
			' All database work ends here; the rest uses only the in-memory array.
			objConnection.Close()
			objCmd.Dispose()
			objConnection.Dispose()

			' determinazione posizione reference da array punti GPS per obsato
			MemorizzaReferenceObsato(ArrPuntiGPS)

			' riempimento library GPS
			For NumGruppi = 1 To Libretto.LibGPS.GetUpperBound(0)
				NPuntiGPS = 0
				For i = 1 To ArrPuntiGPS.GetUpperBound(0)
					' A point joins a group only when its base name equals the group's station
					' name and all three base coordinates are nonzero.
					If ArrPuntiGPS(i).Reference <> "" And ArrPuntiGPS(i).Reference = Libretto.LibGPS(NumGruppi).NomeStaz And ArrPuntiGPS(i).PosBase.x <> 0 And ArrPuntiGPS(i).PosBase.y <> 0 And ArrPuntiGPS(i).PosBase.z <> 0 Then
						NPuntiGPS += 1
						' All parallel arrays of the group grow together by one, so index
						' NPuntiGPS refers to the same point in each of them.
						ReDim Preserve Libretto.LibGPS(NumGruppi).NomePtoRil(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).BaselinePtoRil(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).HAntenna(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).CodePtoRil(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).DescrPtoRil(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).Matrice(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).Pdop(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).Gdop(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).Hprec(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).Vprec(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).NSat(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).Qual(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).DataRil(NPuntiGPS)
						ReDim Preserve Libretto.LibGPS(NumGruppi).OraRil(NPuntiGPS)
						Libretto.LibGPS(NumGruppi).NomePtoRil(NPuntiGPS) = ArrPuntiGPS(i).Nome
						' Slots 1 to 6 are joined with commas; any decimal comma produced by
						' ToString is first changed to a dot so it cannot be read as a separator.
						Libretto.LibGPS(NumGruppi).Matrice(NPuntiGPS) = ArrPuntiGPS(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
						VerificaMatrice(Libretto.LibGPS(NumGruppi).Matrice(NPuntiGPS))
						Libretto.LibGPS(NumGruppi).Pdop(NPuntiGPS) = ArrPuntiGPS(i).Pdop
						Libretto.LibGPS(NumGruppi).Gdop(NPuntiGPS) = ArrPuntiGPS(i).Gdop
						Libretto.LibGPS(NumGruppi).DescrPtoRil(NPuntiGPS) = ArrPuntiGPS(i).Descr
						Libretto.LibGPS(NumGruppi).CodePtoRil(NPuntiGPS) = ArrPuntiGPS(i).Code
						Libretto.LibGPS(NumGruppi).Hprec(NPuntiGPS) = ArrPuntiGPS(i).H_Prec
						Libretto.LibGPS(NumGruppi).Vprec(NPuntiGPS) = ArrPuntiGPS(i).V_Prec
						Libretto.LibGPS(NumGruppi).NSat(NPuntiGPS) = ArrPuntiGPS(i).NSat
						Libretto.LibGPS(NumGruppi).Qual(NPuntiGPS) = ArrPuntiGPS(i).Qual
						Libretto.LibGPS(NumGruppi).HAntenna(NPuntiGPS) = ArrPuntiGPS(i).H_Ant
						Libretto.LibGPS(NumGruppi).DataRil(NPuntiGPS) = ArrPuntiGPS(i).DataRil
						Libretto.LibGPS(NumGruppi).OraRil(NPuntiGPS) = ArrPuntiGPS(i).OraRil
						' The point's own geocentric position is computed into PosGeoBase and
						' stored as a baseline, that is, its difference from the group's
						' Geocentriche.
						CalcoloGPS.GeograficheToGeocentriche(ArrPuntiGPS(i).Lat, ArrPuntiGPS(i).Lon, ArrPuntiGPS(i).H_Ell, 3, PosGeoBase.x, PosGeoBase.y, PosGeoBase.z)
						Libretto.LibGPS(NumGruppi).BaselinePtoRil(NPuntiGPS).x = PosGeoBase.x - Libretto.LibGPS(NumGruppi).Geocentriche.x
						Libretto.LibGPS(NumGruppi).BaselinePtoRil(NPuntiGPS).y = PosGeoBase.y - Libretto.LibGPS(NumGruppi).Geocentriche.y
						Libretto.LibGPS(NumGruppi).BaselinePtoRil(NPuntiGPS).z = PosGeoBase.z - Libretto.LibGPS(NumGruppi).Geocentriche.z
					End If
				Next
				' Runs once per group after its points are placed.
				ModificaDataOraInizioFine(NumGruppi)
			Next

			' riempimento library LatLong
			NumPuntiLatLong = 0
			For i = 1 To ArrPuntiGPS.GetUpperBound(0)
				' Points without a usable base go here, provided their latitude or longitude is
				' nonzero; a point with both at zero is skipped.
				If ArrPuntiGPS(i).Reference = "" And (ArrPuntiGPS(i).Lat <> 0 Or ArrPuntiGPS(i).Lon <> 0) Then
					NumPuntiLatLong += 1
					ReDim Preserve Libretto.LibLatLong(NumPuntiLatLong)
					Libretto.LibLatLong(NumPuntiLatLong).NomePtoRil = ArrPuntiGPS(i).Nome
					Libretto.LibLatLong(NumPuntiLatLong).LatPtoRil = ArrPuntiGPS(i).Lat
					Libretto.LibLatLong(NumPuntiLatLong).LongPtoRil = ArrPuntiGPS(i).Lon
					Libretto.LibLatLong(NumPuntiLatLong).HEllPtoRil = ArrPuntiGPS(i).H_Ell
					Libretto.LibLatLong(NumPuntiLatLong).HAnt = ArrPuntiGPS(i).H_Ant
					Libretto.LibLatLong(NumPuntiLatLong).DescrPtoRil = ArrPuntiGPS(i).Descr
					Libretto.LibLatLong(NumPuntiLatLong).CodePtoRil = ArrPuntiGPS(i).Code
					Libretto.LibLatLong(NumPuntiLatLong).PDop = ArrPuntiGPS(i).Pdop
					Libretto.LibLatLong(NumPuntiLatLong).GDop = ArrPuntiGPS(i).Gdop
					Libretto.LibLatLong(NumPuntiLatLong).HPrec = ArrPuntiGPS(i).H_Prec
					Libretto.LibLatLong(NumPuntiLatLong).VPrec = ArrPuntiGPS(i).V_Prec
					Libretto.LibLatLong(NumPuntiLatLong).NSat = ArrPuntiGPS(i).NSat
					' Same comma-joined matrix format as the GPS groups.
					Libretto.LibLatLong(NumPuntiLatLong).Matrice = ArrPuntiGPS(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & ArrPuntiGPS(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
					VerificaMatrice(Libretto.LibLatLong(NumPuntiLatLong).Matrice)
					Libretto.LibLatLong(NumPuntiLatLong).Qual = ArrPuntiGPS(i).Qual
					Libretto.LibLatLong(NumPuntiLatLong).DataRil = ArrPuntiGPS(i).DataRil
					Libretto.LibLatLong(NumPuntiLatLong).OraRil = ArrPuntiGPS(i).OraRil
				End If
			Next

			' riempimento library XYZ
			NumPuntiXYZ = 0
			' XYZ entries are produced only when OpAgg1 is checked; a point qualifies if any local
			' coordinate is nonzero.
			If OpAgg1.Checked = True Then
				For i = 1 To ArrPuntiGPS.GetUpperBound(0)
					If ArrPuntiGPS(i).PosLoc.x <> 0 Or ArrPuntiGPS(i).PosLoc.y <> 0 Or ArrPuntiGPS(i).PosLoc.z <> 0 Then
						NumPuntiXYZ += 1
						ReDim Preserve Libretto.LibXYZ(NumPuntiXYZ)
						Libretto.LibXYZ(NumPuntiXYZ).NomePtoRil = ArrPuntiGPS(i).Nome
						Libretto.LibXYZ(NumPuntiXYZ).PosPtoRil = ArrPuntiGPS(i).PosLoc
						Libretto.LibXYZ(NumPuntiXYZ).DescrPtoRil = ArrPuntiGPS(i).Descr
						Libretto.LibXYZ(NumPuntiXYZ).CodePtoRil = ArrPuntiGPS(i).Code
					End If
				Next
			End If

			' The title comes from NomeLib.
			Libretto.Titolo = DBName

			' messaggio file non valido
			If Libretto.LibGPS.GetUpperBound(0) = 0 And NumPuntiGPS = 0 And NumPuntiLatLong = 0 And NumPuntiLivell = 0 And NumPuntiXYZ = 0 Then
				MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Importa_ESurveyDatabase_PD = False
			Else
				' Removing duplicate GPS measures is optional and depends on OpAgg2; the two calls
				' after it always run on a successful import.
				If OpAgg2.Checked = True Then
					' eliminazione misure GPS doppie
					EliminaMisureGpsDoppie()
				End If

				' ok per assegnazione punti LAT LONG su base
				SistemaPuntiLatLongSuBase()

				' aggiunta VRS
				AggiungiVRS()

				Importa_ESurveyDatabase_PD = True
			End If
		Else
			' Reached when GetDatabaseParam rejects the file.
			Importa_ESurveyDatabase_PD = False
		End If

	End Function
#End If
#End Region

End Class
