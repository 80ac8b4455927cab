' Finds or creates a Trimble GPS base station in the shared Libretto.LibGPS array, and provides
' two SQLite existence checks. TrovaBaseTrimble first looks for an existing station by name, then
' for a known lat/long point with the same name, and finally appends an empty station. It returns
' the station's index and point upper bound to the caller through ByRef arguments. RecordOK
' reports whether a reader exposes a named field, and TableOK reports whether a table exists in an
' open connection.
Imports System.Data.SQLite
Imports ConfigLib
Imports Newtonsoft.Json
Imports EvreRia.Strumenti

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets staz_attiva_gps to the station's index in LibGPS and num_punto_gps to the upper bound
    ''' of its NomePtoRil array, which is 0 for a newly added station.
    ''' </summary>
    Private Sub TrovaBaseTrimble(ByRef staz_attiva_gps As Short, ByRef num_punto_gps As Integer, ByVal NomeBase As String,
                         ByVal NumNoti As Integer, ByVal fGPS As CalcGPS, ByVal H_Ant As Single, ByVal LastDate As String, ByVal LastTime As String)

        Dim k As Integer
        Dim w As Integer
        Dim NumStaz As Integer
        Dim Co3DGPS As Co3D

        ' The search runs from 1 to UBound, so index 0 of LibGPS is never matched.
        NumStaz = UBound(Libretto.LibGPS)

        For k = 1 To NumStaz
            If Libretto.LibGPS(k).NomeStaz = NomeBase Then
                'se è una stazione GPS
                'ricerco se aveva geocentriche registrate
                staz_attiva_gps = k
                num_punto_gps = UBound(Libretto.LibGPS(staz_attiva_gps).NomePtoRil)
                ' All-zero geocentric coordinates count as not yet recorded. Only in that case are
                ' HBase and the coordinates filled from the first LibLatLong entry with the same
                ' name. If no entry matches, the station is left as it was, and no new station is
                ' added.
                If Libretto.LibGPS(staz_attiva_gps).Geocentriche.x = 0 And Libretto.LibGPS(staz_attiva_gps).Geocentriche.y = 0 And Libretto.LibGPS(staz_attiva_gps).Geocentriche.z = 0 Then
                    For w = 1 To NumNoti
                        If Libretto.LibLatLong(w).NomePtoRil = NomeBase Then
                            Libretto.LibGPS(staz_attiva_gps).HBase = H_Ant
                            ' The converted X, Y and Z go into the fields of Co3DGPS, and the
                            ' whole structure is then copied into the station.
                            fGPS.GeograficheToGeocentriche(Libretto.LibLatLong(w).LatPtoRil, Libretto.LibLatLong(w).LongPtoRil, Libretto.LibLatLong(w).HEllPtoRil, 3, Co3DGPS.x, Co3DGPS.y, Co3DGPS.z)
                            Libretto.LibGPS(staz_attiva_gps).Geocentriche = Co3DGPS
                            Exit Sub
                        End If
                    Next
                Else
                    Exit Sub
                End If
                Exit Sub
            End If
        Next

        ' Reached only when no GPS station has this name.
        For w = 1 To NumNoti
            If Libretto.LibLatLong(w).NomePtoRil = NomeBase Then
                ' Appends after the last slot. For example, with UBound 4 the new base gets index
                ' 5, and ReDim Preserve keeps entries 0 to 4.
                staz_attiva_gps = UBound(Libretto.LibGPS) + 1
                num_punto_gps = 0
                ReDim Preserve Libretto.LibGPS(staz_attiva_gps)
                ReDim Preserve Libretto.LibGPS(staz_attiva_gps).NomePtoRil(num_punto_gps)
                Libretto.LibGPS(staz_attiva_gps).NomeStaz = NomeBase
                Libretto.LibGPS(staz_attiva_gps).HBase = H_Ant
                Libretto.LibGPS(staz_attiva_gps).DescrStaz = "Base GPS"
                'trovato il nome della base gps, importo le sue coordinate in lat.long
                fGPS.GeograficheToGeocentriche(Libretto.LibLatLong(w).LatPtoRil, Libretto.LibLatLong(w).LongPtoRil, Libretto.LibLatLong(w).HEllPtoRil, 3, Co3DGPS.x, Co3DGPS.y, Co3DGPS.z)
                Libretto.LibGPS(staz_attiva_gps).Geocentriche = Co3DGPS
                Libretto.LibGPS(staz_attiva_gps).DataInizio = LastDate
                ' The session starts at the LastDate and LastTime passed in and ends at the
                ' current moment.
                Libretto.LibGPS(staz_attiva_gps).DataFine = Format(Now, "dd-MM-yyyy")
                Libretto.LibGPS(staz_attiva_gps).OraInizio = LastTime
                Libretto.LibGPS(staz_attiva_gps).OraFine = Format(Now, "HH:mm")
                Exit Sub
            End If
        Next

        ' Used when the name is in neither list. The station gets zero coordinates, so a later
        ' call whose LibLatLong holds the name fills them through the all-zero branch.
        staz_attiva_gps = UBound(Libretto.LibGPS) + 1
        num_punto_gps = 0
        ReDim Preserve Libretto.LibGPS(staz_attiva_gps)
        ReDim Preserve Libretto.LibGPS(staz_attiva_gps).NomePtoRil(num_punto_gps)
        Libretto.LibGPS(staz_attiva_gps).NomeStaz = NomeBase
        Libretto.LibGPS(staz_attiva_gps).HBase = H_Ant
        Libretto.LibGPS(staz_attiva_gps).DescrStaz = "Base GPS"
        Co3DGPS.x = 0
        Co3DGPS.y = 0
        Co3DGPS.z = 0
        Libretto.LibGPS(staz_attiva_gps).Geocentriche = Co3DGPS
        Libretto.LibGPS(staz_attiva_gps).DataInizio = LastDate
        Libretto.LibGPS(staz_attiva_gps).DataFine = Format(Now, "dd-MM-yyyy")
        Libretto.LibGPS(staz_attiva_gps).OraInizio = LastTime
        Libretto.LibGPS(staz_attiva_gps).OraFine = Format(Now, "HH:mm")
        Exit Sub

    End Sub
    ''' <summary>
    ''' Any exception raised while reading the named field returns False, so this reports whether
    ''' that field can be read from the reader.
    ''' </summary>
    Private Function RecordOK(ByVal dr As SQLiteDataReader, ByVal StriRec As String) As Boolean
        Try
            Dim obj = dr(StriRec)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Queries sqlite_master with a bound parameter for an exact table name. The connection must
    ''' already be open, otherwise an ArgumentException is thrown before any query runs.
    ''' </summary>
    Private Function TableOK(openConnection As SQLiteConnection, ByVal tableName As String) As Boolean
        Dim sql As String = "SELECT name FROM sqlite_master WHERE type='table' AND name=@name;"

        Dim result As Boolean

        If Not openConnection.State = System.Data.ConnectionState.Open Then
            Throw New ArgumentException("Data.ConnectionState must be open")
        End If

        Using cmd = New SQLiteCommand(sql, openConnection)
            cmd.Parameters.AddWithValue("@name", tableName)
            Using reader As SQLiteDataReader = cmd.ExecuteReader()
                If reader.HasRows Then
                    result = True
                Else
                    result = False
                End If
            End Using
        End Using

        Return result

    End Function

End Class
