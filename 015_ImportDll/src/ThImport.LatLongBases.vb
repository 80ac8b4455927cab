Imports MediaDevices
Imports System.Data.SQLite

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts lat/long points into baselines of a geocentric base, then removes from LibLatLong
    ''' the points it used. It returns without changes when both LibGPS and LibLatLong are empty.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        Dim NBaseGeoc As Short = 0
        Dim PuntoBaseLL As Co3D
        Dim Pto As Short, NewPto As Short
        Dim NPuntiLL As Short = 0
        Dim NomeB As String
        Dim PtiUguali As Short
        If Libretto.LibGPS.GetUpperBound(0) <> 0 Or Libretto.LibLatLong.GetUpperBound(0) <> 0 Then
            Dim Calc As New CalcGPS
            ' Only lat/long points and no GPS session: the user chooses between keeping them as
            ' they are and turning one of them into the base.
            If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
                'Una sola Base e Punti LatLon
                'Esempio caso Sys1200 Zalvoro
                Dim FrmSelBase As New FrmSelBase
                Dim NBaseZalvoRo1 As Short = 0
                FrmSelBase.ListPuntiLL1.Items.Clear()
                For Pto = 1 To Libretto.LibLatLong.GetUpperBound(0)
                    ' Null or blank names are left out, so every list entry can be matched by name
                    ' in AggiungiBaseDaLatLong.
                    If Not IsNothing(Libretto.LibLatLong(Pto).NomePtoRil) AndAlso Libretto.LibLatLong(Pto).NomePtoRil.Trim <> "" Then
                        FrmSelBase.ListPuntiLL1.Items.Add(Libretto.LibLatLong(Pto).NomePtoRil)
                        NBaseZalvoRo1 = NBaseZalvoRo1 + 1
                    End If
                Next

                ' No named point to offer, so nothing can become a base and the data is left
                ' unchanged.
                If FrmSelBase.ListPuntiLL1.Items.Count = 0 Then Exit Sub
                ' Preselecting the first entry means ListPuntiLL1.Text already holds a name even
                ' if the user confirms without clicking.
                FrmSelBase.ListPuntiLL1.SelectedIndex = 0
                FrmSelBase.ShowDialog()
                ' The user chose to keep the points as lat/long, so LibGPS stays empty.
                If FrmSelBase.OpPuntiLatLon.Checked = True Then
                    FrmSelBase.Close()
                    FrmSelBase.Dispose()
                    Exit Sub
                Else
                    If FrmSelBase.OpSelBase.Checked = True Then
                        NomeB = FrmSelBase.ListPuntiLL1.Text.Trim
                        ' On success LibGPS(1) is the new base and every lat/long point with the
                        ' chosen name has been blanked, so the loop below skips them.
                        If AggiungiBaseDaLatLong(NomeB) Then
                            NBaseGeoc = 1
                            ' The new session holds only NomePtoRil(0), so rover points are
                            ' numbered from 1.
                            NewPto = 0
                            For Pto = 1 To Libretto.LibLatLong.GetUpperBound(0)
                                ' VB string comparison treats Nothing as "", so null names are
                                ' skipped here too.
                                If Libretto.LibLatLong(Pto).NomePtoRil <> "" Then
                                    ' Rover points keep their ellipsoidal height as read; the
                                    ' antenna height is copied separately into HAntenna.
                                    Calc.GeograficheToGeocentriche(Libretto.LibLatLong(Pto).LatPtoRil, Libretto.LibLatLong(Pto).LongPtoRil, Libretto.LibLatLong(Pto).HEllPtoRil, 3, PuntoBaseLL.x, PuntoBaseLL.y, PuntoBaseLL.z)
                                    NewPto = NewPto + 1
                                    ' Each of the fourteen parallel arrays is grown to the same
                                    ' bound so that index NewPto describes one point across all of
                                    ' them. For the session just created these arrays are still
                                    ' Nothing, and ReDim Preserve allocates them.
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).NomePtoRil(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).HAntenna(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).CodePtoRil(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).DescrPtoRil(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).Matrice(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).Pdop(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).Gdop(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).Hprec(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).Vprec(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).NSat(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).Qual(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).DataRil(NewPto)
                                    ReDim Preserve Libretto.LibGPS(NBaseGeoc).OraRil(NewPto)
                                    Libretto.LibGPS(NBaseGeoc).NomePtoRil(NewPto) = Libretto.LibLatLong(Pto).NomePtoRil
                                    ' The baseline is point minus base in geocentric terms: a base
                                    ' x of 4400000.0 and a point x of 4400120.5 give a baseline x
                                    ' of 120.5.
                                    Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).x = PuntoBaseLL.x - Libretto.LibGPS(NBaseGeoc).Geocentriche.x
                                    Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).y = PuntoBaseLL.y - Libretto.LibGPS(NBaseGeoc).Geocentriche.y
                                    Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).z = PuntoBaseLL.z - Libretto.LibGPS(NBaseGeoc).Geocentriche.z
                                    Libretto.LibGPS(NBaseGeoc).HAntenna(NewPto) = Libretto.LibLatLong(Pto).HAnt
                                    Libretto.LibGPS(NBaseGeoc).CodePtoRil(NewPto) = Libretto.LibLatLong(Pto).CodePtoRil
                                    Libretto.LibGPS(NBaseGeoc).DescrPtoRil(NewPto) = Libretto.LibLatLong(Pto).DescrPtoRil
                                    Libretto.LibGPS(NBaseGeoc).Matrice(NewPto) = Libretto.LibLatLong(Pto).Matrice
                                    Libretto.LibGPS(NBaseGeoc).Pdop(NewPto) = Libretto.LibLatLong(Pto).PDop
                                    Libretto.LibGPS(NBaseGeoc).Gdop(NewPto) = Libretto.LibLatLong(Pto).GDop
                                    Libretto.LibGPS(NBaseGeoc).Hprec(NewPto) = Libretto.LibLatLong(Pto).HPrec
                                    Libretto.LibGPS(NBaseGeoc).Vprec(NewPto) = Libretto.LibLatLong(Pto).VPrec
                                    Libretto.LibGPS(NBaseGeoc).NSat(NewPto) = Libretto.LibLatLong(Pto).NSat
                                    Libretto.LibGPS(NBaseGeoc).Qual(NewPto) = Libretto.LibLatLong(Pto).Qual
                                    Libretto.LibGPS(NBaseGeoc).DataRil(NewPto) = Libretto.LibLatLong(Pto).DataRil
                                    Libretto.LibGPS(NBaseGeoc).OraRil(NewPto) = Libretto.LibLatLong(Pto).OraRil
                                End If
                            Next Pto
                            ' Every named point has been moved into the session, so the lat/long
                            ' list is emptied.
                            ReDim Libretto.LibLatLong(0)
                        End If

                        ' Exits whether or not the base was created; if the name was not found,
                        ' nothing has been changed.
                        FrmSelBase.Close()
                        FrmSelBase.Dispose()
                        Exit Sub
                    End If
                    ' Neither option was chosen; control falls through to the general case, which
                    ' finds no session and so changes nothing.
                    FrmSelBase.Close()
                    FrmSelBase.Dispose()

                End If
            End If

            ' Finds the base (the first session with a station name and all three geocentric
            ' coordinates nonzero) and counts the named rover points across all such sessions.
            For Pto = 1 To Libretto.LibGPS.GetUpperBound(0)
                If Libretto.LibGPS(Pto).NomeStaz.ToUpper <> "" AndAlso (Libretto.LibGPS(Pto).Geocentriche.x <> 0 And _
                Libretto.LibGPS(Pto).Geocentriche.y <> 0 And Libretto.LibGPS(Pto).Geocentriche.z <> 0) Then
                    ' Only the first qualifying session becomes the target; later ones add only to
                    ' the count.
                    If NBaseGeoc = 0 Then NBaseGeoc = Pto

                    'Contiamo il numero dei punti rilevatibase e misure mobile
                    For PtiUguali = 1 To Libretto.LibGPS(Pto).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(Pto).NomePtoRil(PtiUguali) <> "" Then
                            NPuntiLL = NPuntiLL + 1
                        End If
                    Next
                End If
            Next
            ' Qualifying sessions exist but hold no named rover point, so the lat/long points
            ' become that base's rover points.
            If NPuntiLL = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And NBaseGeoc > 0 Then
                'nessun punto GPs Geocentrico ma punti latlong e baseGeoc
                For Pto = 1 To Libretto.LibLatLong.GetUpperBound(0)
                    If Libretto.LibLatLong(Pto).NomePtoRil <> "" Then
                        Calc.GeograficheToGeocentriche(Libretto.LibLatLong(Pto).LatPtoRil, Libretto.LibLatLong(Pto).LongPtoRil, Libretto.LibLatLong(Pto).HEllPtoRil, 3, PuntoBaseLL.x, PuntoBaseLL.y, PuntoBaseLL.z)
                        ' NewPto is still 0 on this path, so points are written from slot 1 and
                        ' each array is resized to exactly the number of converted points.
                        NewPto = NewPto + 1
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).NomePtoRil(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).HAntenna(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).CodePtoRil(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).DescrPtoRil(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).Matrice(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).Pdop(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).Gdop(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).Hprec(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).Vprec(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).NSat(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).Qual(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).DataRil(NewPto)
                        ReDim Preserve Libretto.LibGPS(NBaseGeoc).OraRil(NewPto)
                        Libretto.LibGPS(NBaseGeoc).NomePtoRil(NewPto) = Libretto.LibLatLong(Pto).NomePtoRil
                        Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).x = PuntoBaseLL.x - Libretto.LibGPS(NBaseGeoc).Geocentriche.x
                        Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).y = PuntoBaseLL.y - Libretto.LibGPS(NBaseGeoc).Geocentriche.y
                        Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).z = PuntoBaseLL.z - Libretto.LibGPS(NBaseGeoc).Geocentriche.z
                        Libretto.LibGPS(NBaseGeoc).HAntenna(NewPto) = Libretto.LibLatLong(Pto).HAnt
                        Libretto.LibGPS(NBaseGeoc).CodePtoRil(NewPto) = Libretto.LibLatLong(Pto).CodePtoRil
                        Libretto.LibGPS(NBaseGeoc).DescrPtoRil(NewPto) = Libretto.LibLatLong(Pto).DescrPtoRil
                        Libretto.LibGPS(NBaseGeoc).Matrice(NewPto) = Libretto.LibLatLong(Pto).Matrice
                        Libretto.LibGPS(NBaseGeoc).Pdop(NewPto) = Libretto.LibLatLong(Pto).PDop
                        Libretto.LibGPS(NBaseGeoc).Gdop(NewPto) = Libretto.LibLatLong(Pto).GDop
                        Libretto.LibGPS(NBaseGeoc).Hprec(NewPto) = Libretto.LibLatLong(Pto).HPrec
                        Libretto.LibGPS(NBaseGeoc).Vprec(NewPto) = Libretto.LibLatLong(Pto).VPrec
                        Libretto.LibGPS(NBaseGeoc).NSat(NewPto) = Libretto.LibLatLong(Pto).NSat
                        Libretto.LibGPS(NBaseGeoc).Qual(NewPto) = Libretto.LibLatLong(Pto).Qual
                        Libretto.LibGPS(NBaseGeoc).DataRil(NewPto) = Libretto.LibLatLong(Pto).DataRil
                        Libretto.LibGPS(NBaseGeoc).OraRil(NewPto) = Libretto.LibLatLong(Pto).OraRil
                    End If
                Next Pto
                ' All named lat/long points are now baselines, so the list is cleared.
                ReDim Libretto.LibLatLong(0)
            Else
                'caso di trasferimento di punti di più Sessioni su base unica
                'ad esempio dati in modello piraite con base geoc che contiene i punti di più sessioni
                'e punti LatLong

                If NPuntiLL > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And NBaseGeoc > 0 Then
                    ' Rover points already exist, so new ones are appended after the current last
                    ' slot of the base session.
                    NewPto = Libretto.LibGPS(NBaseGeoc).NomePtoRil.GetUpperBound(0)
                    For Pto = 1 To Libretto.LibLatLong.GetUpperBound(0)
                        ' Points that PuntoBaselinePresente reports as already present stay in
                        ' LibLatLong; only the others are converted and then blanked.
                        If Not PuntoBaselinePresente(Libretto.LibLatLong(Pto).NomePtoRil) Then
                            Calc.GeograficheToGeocentriche(Libretto.LibLatLong(Pto).LatPtoRil, Libretto.LibLatLong(Pto).LongPtoRil, Libretto.LibLatLong(Pto).HEllPtoRil, 3, PuntoBaseLL.x, PuntoBaseLL.y, PuntoBaseLL.z)
                            NewPto = NewPto + 1
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).NomePtoRil(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).HAntenna(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).CodePtoRil(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).DescrPtoRil(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).Matrice(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).Pdop(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).Gdop(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).Hprec(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).Vprec(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).NSat(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).Qual(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).DataRil(NewPto)
                            ReDim Preserve Libretto.LibGPS(NBaseGeoc).OraRil(NewPto)
                            Libretto.LibGPS(NBaseGeoc).NomePtoRil(NewPto) = Libretto.LibLatLong(Pto).NomePtoRil
                            Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).x = PuntoBaseLL.x - Libretto.LibGPS(NBaseGeoc).Geocentriche.x
                            Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).y = PuntoBaseLL.y - Libretto.LibGPS(NBaseGeoc).Geocentriche.y
                            Libretto.LibGPS(NBaseGeoc).BaselinePtoRil(NewPto).z = PuntoBaseLL.z - Libretto.LibGPS(NBaseGeoc).Geocentriche.z
                            Libretto.LibGPS(NBaseGeoc).HAntenna(NewPto) = Libretto.LibLatLong(Pto).HAnt
                            Libretto.LibGPS(NBaseGeoc).CodePtoRil(NewPto) = Libretto.LibLatLong(Pto).CodePtoRil
                            Libretto.LibGPS(NBaseGeoc).DescrPtoRil(NewPto) = Libretto.LibLatLong(Pto).DescrPtoRil
                            Libretto.LibGPS(NBaseGeoc).Matrice(NewPto) = Libretto.LibLatLong(Pto).Matrice
                            Libretto.LibGPS(NBaseGeoc).Pdop(NewPto) = Libretto.LibLatLong(Pto).PDop
                            Libretto.LibGPS(NBaseGeoc).Gdop(NewPto) = Libretto.LibLatLong(Pto).GDop
                            Libretto.LibGPS(NBaseGeoc).Hprec(NewPto) = Libretto.LibLatLong(Pto).HPrec
                            Libretto.LibGPS(NBaseGeoc).Vprec(NewPto) = Libretto.LibLatLong(Pto).VPrec
                            Libretto.LibGPS(NBaseGeoc).NSat(NewPto) = Libretto.LibLatLong(Pto).NSat
                            Libretto.LibGPS(NBaseGeoc).Qual(NewPto) = Libretto.LibLatLong(Pto).Qual
                            Libretto.LibGPS(NBaseGeoc).DataRil(NewPto) = Libretto.LibLatLong(Pto).DataRil
                            Libretto.LibGPS(NBaseGeoc).OraRil(NewPto) = Libretto.LibLatLong(Pto).OraRil
                            'azzera il punto di libretto LL usato
                            Libretto.LibLatLong(Pto).NomePtoRil = ""
                        End If

                    Next
                    'elimina nel libLL i punti usati
                    PtiUguali = 0
                    ' Compacts the list in place by shifting each surviving point down to the next
                    ' free slot. Example: of points 1 to 4, with 2 and 4 used, point 1 stays,
                    ' point 3 moves to slot 2, and the bound becomes 2.
                    For Pto = 1 To Libretto.LibLatLong.GetUpperBound(0)
                        If Libretto.LibLatLong(Pto).NomePtoRil <> "" Then
                            PtiUguali = PtiUguali + 1
                            Libretto.LibLatLong(PtiUguali) = Libretto.LibLatLong(Pto)
                        End If
                    Next
                    ' If every point was used, PtiUguali is 0 and the list becomes empty.
                    ReDim Preserve Libretto.LibLatLong(PtiUguali)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a single base session in LibGPS(1) from the first lat/long point named NomeB, and
    ''' returns False if there is none. The caller then fills that session's rover arrays.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(ByVal NomeB As String) As Boolean
        Dim Pto As Integer
        Dim PtoL As Integer = 0
        Dim PuntoBaseLL As Co3D

        ' Every point with that name is blanked, not just the first, so none of them is later
        ' turned into a baseline to itself.
        For Pto = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(Pto).NomePtoRil = NomeB Then
                ' Only the first match supplies the coordinates, date and time of the base.
                If PtoL = 0 Then PtoL = Pto
                ' Blanking does not clear the fields of PtoL, so its coordinates are still
                ' readable below.
                Libretto.LibLatLong(Pto).NomePtoRil = ""
            End If
        Next
        If PtoL = 0 Then Return False

        ' Replaces any existing sessions with exactly one, at index 1.
        ReDim Libretto.LibGPS(1)
        ' NomePtoRil starts with only slot 0, so the caller can number rover points from 1.
        ReDim Libretto.LibGPS(1).NomePtoRil(0)
        Libretto.LibGPS(1).NomeStaz = NomeB
        Libretto.LibGPS(1).Metodo = 0 'Base singola
        Libretto.LibGPS(1).HBase = 0
        Libretto.LibGPS(1).DescrStaz = "Reference"
        Dim Calc As New CalcGPS
        ' The antenna height is subtracted from the ellipsoidal height before the base is
        ' converted to geocentric coordinates.
        Calc.GeograficheToGeocentriche(Libretto.LibLatLong(PtoL).LatPtoRil, Libretto.LibLatLong(PtoL).LongPtoRil, Libretto.LibLatLong(PtoL).HEllPtoRil - Libretto.LibLatLong(PtoL).HAnt, 3, PuntoBaseLL.x, PuntoBaseLL.y, PuntoBaseLL.z)
        Libretto.LibGPS(1).Geocentriche = PuntoBaseLL
        ' A readable survey date becomes both start and end date; otherwise today's date is used,
        ' formatted day/month/year.
        If IsDate(Libretto.LibLatLong(PtoL).DataRil) Then
            Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(PtoL).DataRil
            Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(PtoL).DataRil
        Else
            Libretto.LibGPS(1).DataInizio = Format(Now(), "dd/MM/yyyy")
            Libretto.LibGPS(1).DataFine = Format(Now(), "dd/MM/yyyy")
        End If

        ' Time follows the same rule, falling back to the current hours and minutes.
        If IsDate(Libretto.LibLatLong(PtoL).OraRil) Then
            Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(PtoL).OraRil
            Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(PtoL).OraRil
        Else
            Libretto.LibGPS(1).OraInizio = Format(Now(), "HH:mm")
            Libretto.LibGPS(1).OraFine = Format(Now(), "HH:mm")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Treats the value as milliseconds since 1970-01-01 UTC and returns it in local time. For
    ''' example, 86400000 gives 2 January 1970 00:00 UTC before the local shift, and negative values
    ''' give dates before 1970.
    ''' </summary>
    Private Function JavaTimeStampToDateTime(ByVal javaTimeStamp As Double) As DateTime
        Dim dataOra As DateTime
        dataOra = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)

        ' Add the number of milliseconds in the Java timestamp to be converted.
        dataOra = dataOra.AddMilliseconds(javaTimeStamp).ToLocalTime

        Return dataOra
    End Function

    ''' <summary>
    ''' Blanks the first reading of each station when it repeats the second reading's target as a
    ''' zero-zenith, zero-distance entry described as "Orientamento".
    ''' </summary>
    Private Sub ToglieOrientamentiLeica()
        Dim Pto As Integer
        ' With no stations, the loop would have nothing to check.
        If Libretto.LibStaz.GetUpperBound(0) = 0 Then Exit Sub
        For Pto = 1 To Libretto.LibStaz.GetUpperBound(0)
            ' Needs readings 1 and 2 to exist; stations with fewer readings are skipped.
            If Libretto.LibStaz(Pto).NomePtoRil.GetUpperBound(0) > 1 Then
                If Libretto.LibStaz(Pto).NomePtoRil(1) = Libretto.LibStaz(Pto).NomePtoRil(2) And Libretto.LibStaz(Pto).ZenPtoRil(1) = 0 _
                    And Libretto.LibStaz(Pto).DistPtoRil(1) = 0 And Libretto.LibStaz(Pto).DescrPtoRil(1) = "Orientamento" Then
                    ' The reading is marked by an empty name rather than removed, so the indexes
                    ' of the other readings do not change.
                    Libretto.LibStaz(Pto).NomePtoRil(1) = ""
                End If
            End If
        Next
    End Sub


End Class
