' Moves survey points given as latitude, longitude and ellipsoidal height into Libretto's GPS
' station list as baselines, which are geocentric offsets from one station, and marks one point as
' VRS. SistemaPuntiLatLongSuBase chooses the path. With no stations, it asks through FrmSelBase
' whether to keep the points or make one of them the base, which AggiungiBaseDaLatLong builds as
' station 1. Each moved point grows the station's fourteen parallel per-point arrays by one slot
' in step, and the lat/long list is then emptied or compacted. AggiungiVRS calls
' VerificaPresenzaVRS first, so it adds the "[VRS]" tag only when no named point already carries
' it.
Imports MediaDevices
Imports System.Math
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Newtonsoft

Partial Public Class FrmLandStar
    Inherits Form

    'TIPI DI DATI
    ''' <summary>
    ''' Turns lat/long points into baselines from one station. All lists are 1-based, and an upper
    ''' bound of 0 means empty. The user picks a base among the lat/long points only when no station
    ''' exists; otherwise the first valid station takes them.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        Dim J As Int16
        Dim w As Int16
        ' h is the running upper bound of the target station's per-point arrays; being Int16, it
        ' overflows past 32767 points.
        Dim h As Int16
        ' K counts the named points that valid stations already hold, and its value picks which of
        ' the two later branches runs.
        Dim K As Int16 = 0
        Dim CalcGPS As New CalcGPS
        Dim PtoGeocentrici As Co3D
        ' NBase stays 0 until a base is chosen, and a 0 here blocks both later branches.
        Dim NBase As Int16
        '*************************************************
        'se non sono presenti né stazioni GPS né punti lat long esco senza fare nulla
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0 Then Exit Sub
        'se sono presenti solo punti lat long chiedo se esportarli
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
            Dim FrmSelBase As New FrmSelBase
            Dim NP_LL As Int16 = 0
            FrmSelBase.ListPuntiLL1.Items.Clear()
            For J = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' Only names with visible text are offered; a name of spaces only is left out of
                ' the list but still counts as named in the loops below, which test for the empty
                ' string alone.
                If Libretto.LibLatLong(J).NomePtoRil.Trim <> "" Then
                    FrmSelBase.ListPuntiLL1.Items.Add(Libretto.LibLatLong(J).NomePtoRil)
                    NP_LL += 1
                End If
            Next J
            FrmSelBase.ListPuntiLL1.SelectedIndex = 0
            ' The dialog is modal, so the option buttons are read only after the user closes it.
            FrmSelBase.ShowDialog()
            ' Keeping the points as lat/long leaves both lists untouched.
            If FrmSelBase.OpPuntiLatLon.Checked = True Then
                FrmSelBase.Close()
                FrmSelBase.Dispose()
                Exit Sub
            End If
            If FrmSelBase.OpSelBase.Checked = True Then
                Dim Nbase_ As String
                ' The list holds the names exactly as stored, so the chosen text can match
                ' NomePtoRil in AggiungiBaseDaLatLong.
                Nbase_ = FrmSelBase.ListPuntiLL1.Text
                'aggiungo la prima base con baselineptoril=presi dalla latlong
                If AggiungiBaseDaLatLong(Nbase_) = True Then
                    NBase = 1
                    ' Station 1 was just created with no points, so filling starts at index 1.
                    h = 0
                    For J = 1 To Libretto.LibLatLong.GetUpperBound(0)
                        If Libretto.LibLatLong(J).NomePtoRil <> "" Then
                            ' PtoGeocentrici is read right after this call, so the code relies on
                            ' the call to fill its last three arguments; the point keeps its full
                            ' ellipsoidal height here, and its antenna height goes into HAntenna
                            ' instead.
                            CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(J).LatPtoRil, Libretto.LibLatLong(J).LongPtoRil,
                                                              Libretto.LibLatLong(J).HEllPtoRil, 3, PtoGeocentrici.x, PtoGeocentrici.y, PtoGeocentrici.z)
                            h += 1
                            ' All fourteen per-point arrays grow to the same upper bound h, so
                            ' index h describes one point in each of them; leaving one out would
                            ' make that array shorter and break later reads at index h.
                            ReDim Preserve Libretto.LibGPS(NBase).NomePtoRil(h)
                            ReDim Preserve Libretto.LibGPS(NBase).BaselinePtoRil(h)
                            ReDim Preserve Libretto.LibGPS(NBase).HAntenna(h)
                            ReDim Preserve Libretto.LibGPS(NBase).CodePtoRil(h)
                            ReDim Preserve Libretto.LibGPS(NBase).DescrPtoRil(h)
                            ReDim Preserve Libretto.LibGPS(NBase).Matrice(h)
                            ReDim Preserve Libretto.LibGPS(NBase).Pdop(h)
                            ReDim Preserve Libretto.LibGPS(NBase).Gdop(h)
                            ReDim Preserve Libretto.LibGPS(NBase).Hprec(h)
                            ReDim Preserve Libretto.LibGPS(NBase).Vprec(h)
                            ReDim Preserve Libretto.LibGPS(NBase).NSat(h)
                            ReDim Preserve Libretto.LibGPS(NBase).Qual(h)
                            ReDim Preserve Libretto.LibGPS(NBase).DataRil(h)
                            ReDim Preserve Libretto.LibGPS(NBase).OraRil(h)
                            Libretto.LibGPS(NBase).NomePtoRil(h) = Libretto.LibLatLong(J).NomePtoRil
                            ' The baseline is the point's geocentric position minus the station's,
                            ' axis by axis: a station at X 4500000.000 and a point at X
                            ' 4500120.500 give x = 120.500.
                            Libretto.LibGPS(NBase).BaselinePtoRil(h).x = PtoGeocentrici.x - Libretto.LibGPS(NBase).Geocentriche.x
                            Libretto.LibGPS(NBase).BaselinePtoRil(h).y = PtoGeocentrici.y - Libretto.LibGPS(NBase).Geocentriche.y
                            Libretto.LibGPS(NBase).BaselinePtoRil(h).z = PtoGeocentrici.z - Libretto.LibGPS(NBase).Geocentriche.z
                            Libretto.LibGPS(NBase).HAntenna(h) = Libretto.LibLatLong(J).HAnt
                            Libretto.LibGPS(NBase).CodePtoRil(h) = Libretto.LibLatLong(J).CodePtoRil
                            Libretto.LibGPS(NBase).DescrPtoRil(h) = Libretto.LibLatLong(J).DescrPtoRil
                            Libretto.LibGPS(NBase).Matrice(h) = Libretto.LibLatLong(J).Matrice
                            Libretto.LibGPS(NBase).Pdop(h) = Libretto.LibLatLong(J).PDop
                            Libretto.LibGPS(NBase).Gdop(h) = Libretto.LibLatLong(J).GDop
                            Libretto.LibGPS(NBase).Hprec(h) = Libretto.LibLatLong(J).HPrec
                            Libretto.LibGPS(NBase).Vprec(h) = Libretto.LibLatLong(J).VPrec
                            Libretto.LibGPS(NBase).NSat(h) = Libretto.LibLatLong(J).NSat
                            Libretto.LibGPS(NBase).Qual(h) = Libretto.LibLatLong(J).Qual
                            Libretto.LibGPS(NBase).DataRil(h) = Libretto.LibLatLong(J).DataRil
                            Libretto.LibGPS(NBase).OraRil(h) = Libretto.LibLatLong(J).OraRil
                        End If
                    Next J
                    ' Every point now lives on station 1, so the lat/long list is reset to empty.
                    ReDim Libretto.LibLatLong(0)
                End If
                ' If AggiungiBaseDaLatLong returned False, the lat/long points are kept as they
                ' were, and the method ends here either way.
                FrmSelBase.Close()
                FrmSelBase.Dispose()
                Exit Sub
            End If
            ' With neither option checked, the dialog is disposed and flow falls through; with no
            ' stations, the scan below leaves NBase at 0, so no later branch runs.
            FrmSelBase.Dispose()
        End If
        'se non sono presenti punti lat long importo le coordinate della prima stazione GPS
        For J = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' A station counts as valid only when it has a name and none of its three geocentric
            ' components is zero.
            If Libretto.LibGPS(J).NomeStaz.ToUpper() <> "" AndAlso (Libretto.LibGPS(J).Geocentriche.x <> 0 And Libretto.LibGPS(J).Geocentriche.y <> 0 And
                Libretto.LibGPS(J).Geocentriche.z <> 0) Then
                ' The first valid station becomes the target, while later valid ones still add to
                ' K.
                If NBase = 0 Then NBase = J
                ' Blank slots in the name array are not counted.
                For w = 1 To Libretto.LibGPS(J).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(J).NomePtoRil(w) <> "" Then
                        K += 1
                    End If
                Next w
            End If
        Next J
        'se non sono presenti punti rilevati diretti ma solo punti al lat long li rilevo tutti
        If K = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And NBase > 0 Then
            ' This branch starts h at 0. The target station holds no named point, so its arrays
            ' are overwritten from index 1 and resized to exactly the lat/long points taken.
            For J = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(J).NomePtoRil <> "" Then
                    CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(J).LatPtoRil, Libretto.LibLatLong(J).LongPtoRil, Libretto.LibLatLong(J).HEllPtoRil,
                                                      3, PtoGeocentrici.x, PtoGeocentrici.y, PtoGeocentrici.z)
                    h += 1
                    ReDim Preserve Libretto.LibGPS(NBase).NomePtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).BaselinePtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).HAntenna(h)
                    ReDim Preserve Libretto.LibGPS(NBase).CodePtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).DescrPtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Matrice(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Pdop(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Gdop(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Hprec(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Vprec(h)
                    ReDim Preserve Libretto.LibGPS(NBase).NSat(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Qual(h)
                    ReDim Preserve Libretto.LibGPS(NBase).DataRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).OraRil(h)
                    Libretto.LibGPS(NBase).NomePtoRil(h) = Libretto.LibLatLong(J).NomePtoRil
                    Libretto.LibGPS(NBase).BaselinePtoRil(h).x = PtoGeocentrici.x - Libretto.LibGPS(NBase).Geocentriche.x
                    Libretto.LibGPS(NBase).BaselinePtoRil(h).y = PtoGeocentrici.y - Libretto.LibGPS(NBase).Geocentriche.y
                    Libretto.LibGPS(NBase).BaselinePtoRil(h).z = PtoGeocentrici.z - Libretto.LibGPS(NBase).Geocentriche.z
                    Libretto.LibGPS(NBase).HAntenna(h) = Libretto.LibLatLong(J).HAnt
                    Libretto.LibGPS(NBase).CodePtoRil(h) = Libretto.LibLatLong(J).CodePtoRil
                    Libretto.LibGPS(NBase).DescrPtoRil(h) = Libretto.LibLatLong(J).DescrPtoRil
                    Libretto.LibGPS(NBase).Matrice(h) = Libretto.LibLatLong(J).Matrice
                    Libretto.LibGPS(NBase).Pdop(h) = Libretto.LibLatLong(J).PDop
                    Libretto.LibGPS(NBase).Gdop(h) = Libretto.LibLatLong(J).GDop
                    Libretto.LibGPS(NBase).Hprec(h) = Libretto.LibLatLong(J).HPrec
                    Libretto.LibGPS(NBase).Vprec(h) = Libretto.LibLatLong(J).VPrec
                    Libretto.LibGPS(NBase).NSat(h) = Libretto.LibLatLong(J).NSat
                    Libretto.LibGPS(NBase).Qual(h) = Libretto.LibLatLong(J).Qual
                    Libretto.LibGPS(NBase).DataRil(h) = Libretto.LibLatLong(J).DataRil
                    Libretto.LibGPS(NBase).OraRil(h) = Libretto.LibLatLong(J).OraRil
                End If
            Next J
            ' All points are now baselines, so the lat/long list is emptied and the method stops
            ' before the merge branch.
            ReDim Libretto.LibLatLong(0)
            Exit Sub
        End If
        '*************************************************
        'se sono presenti sia baseline che latlong associo le baseline alla stazione indicata all'indice NBase
        If K > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And NBase > 0 Then
            'aggiunta del 25_09_2020
            h = Libretto.LibGPS(NBase).NomePtoRil.GetUpperBound(0)
            ' Appending starts after the station's current last slot, so existing baselines keep
            ' their indices.
            For J = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' Points that PuntoBaselinePresente reports are left in the lat/long list; the
                ' others are appended to the station and then blanked.
                If Not PuntoBaselinePresente(Libretto.LibLatLong(J).NomePtoRil) Then
                    CalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(J).LatPtoRil, Libretto.LibLatLong(J).LongPtoRil, Libretto.LibLatLong(J).HEllPtoRil,
                                                      3, PtoGeocentrici.x, PtoGeocentrici.y, PtoGeocentrici.z)
                    h += 1
                    ReDim Preserve Libretto.LibGPS(NBase).NomePtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).BaselinePtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).HAntenna(h)
                    ReDim Preserve Libretto.LibGPS(NBase).CodePtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).DescrPtoRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Matrice(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Pdop(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Gdop(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Hprec(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Vprec(h)
                    ReDim Preserve Libretto.LibGPS(NBase).NSat(h)
                    ReDim Preserve Libretto.LibGPS(NBase).Qual(h)
                    ReDim Preserve Libretto.LibGPS(NBase).DataRil(h)
                    ReDim Preserve Libretto.LibGPS(NBase).OraRil(h)
                    Libretto.LibGPS(NBase).NomePtoRil(h) = Libretto.LibLatLong(J).NomePtoRil
                    Libretto.LibGPS(NBase).BaselinePtoRil(h).x = PtoGeocentrici.x - Libretto.LibGPS(NBase).Geocentriche.x
                    Libretto.LibGPS(NBase).BaselinePtoRil(h).y = PtoGeocentrici.y - Libretto.LibGPS(NBase).Geocentriche.y
                    Libretto.LibGPS(NBase).BaselinePtoRil(h).z = PtoGeocentrici.z - Libretto.LibGPS(NBase).Geocentriche.z
                    Libretto.LibGPS(NBase).HAntenna(h) = Libretto.LibLatLong(J).HAnt
                    Libretto.LibGPS(NBase).CodePtoRil(h) = Libretto.LibLatLong(J).CodePtoRil
                    Libretto.LibGPS(NBase).DescrPtoRil(h) = Libretto.LibLatLong(J).DescrPtoRil
                    Libretto.LibGPS(NBase).Matrice(h) = Libretto.LibLatLong(J).Matrice
                    Libretto.LibGPS(NBase).Pdop(h) = Libretto.LibLatLong(J).PDop
                    Libretto.LibGPS(NBase).Gdop(h) = Libretto.LibLatLong(J).GDop
                    Libretto.LibGPS(NBase).Hprec(h) = Libretto.LibLatLong(J).HPrec
                    Libretto.LibGPS(NBase).Vprec(h) = Libretto.LibLatLong(J).VPrec
                    Libretto.LibGPS(NBase).NSat(h) = Libretto.LibLatLong(J).NSat
                    Libretto.LibGPS(NBase).Qual(h) = Libretto.LibLatLong(J).Qual
                    Libretto.LibGPS(NBase).DataRil(h) = Libretto.LibLatLong(J).DataRil
                    Libretto.LibGPS(NBase).OraRil(h) = Libretto.LibLatLong(J).OraRil
                    ' Blanking the name marks the point as moved for the compaction loop below.
                    Libretto.LibLatLong(J).NomePtoRil = ""
                End If
            Next J
            'optional del 25_09_2020
            w = 0
            ' Each still-named point is copied down to the next free index from 1, keeping its
            ' order. With A, B and C where only B was already present, B ends at index 1 and the
            ' upper bound becomes 1.
            For J = 1 To Libretto.LibLatLong.GetUpperBound(0)   'libero memoria eliminando i punti lat long ricavati dal latlong
                If Libretto.LibLatLong(J).NomePtoRil <> "" Then
                    w += 1
                    Libretto.LibLatLong(w) = Libretto.LibLatLong(J)
                End If
            Next J
            ' If every point moved, w is 0 and the list becomes empty.
            ReDim Preserve Libretto.LibLatLong(w)
        End If
    End Sub
    ''' <summary>
    ''' Builds station 1 from the lat/long point named NomeB and returns True, or returns False with
    ''' nothing changed when no point has that name.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(ByVal NomeB As String) As Boolean
        Dim J As Int32
        Dim NBaseLL As Int32
        Dim PtoGeocentrici As Co3D
        ' Every point with that name is blanked, duplicates included, but only the first one
        ' supplies the coordinates.
        For J = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(J).NomePtoRil = NomeB Then
                If NBaseLL = 0 Then NBaseLL = J
                Libretto.LibLatLong(J).NomePtoRil = ""
            End If
        Next J
        If NBaseLL = 0 Then Return False
        ' ReDim without Preserve replaces the whole station list with one fresh station; the
        ' caller gets here only when that list was empty.
        ReDim Libretto.LibGPS(1)
        Libretto.LibGPS(1).NomeStaz = NomeB
        Libretto.LibGPS(1).Base_RTK = False
        Libretto.LibGPS(1).HBase = 0
        Libretto.LibGPS(1).DescrStaz = "Reference"
        Dim ConvCoord As New CalcGPS
        ' The station's height is the ellipsoidal height minus the antenna height, so 250.000 with
        ' a 2.000 antenna gives 248.000. Blanking the name earlier leaves the other fields read
        ' here unchanged.
        ConvCoord.GeograficheToGeocentriche(Libretto.LibLatLong(NBaseLL).LatPtoRil, Libretto.LibLatLong(NBaseLL).LongPtoRil,
                                            Libretto.LibLatLong(NBaseLL).HEllPtoRil - Libretto.LibLatLong(NBaseLL).HAnt,
                                            3, PtoGeocentrici.x, PtoGeocentrici.y, PtoGeocentrici.z)
        Libretto.LibGPS(1).Geocentriche = PtoGeocentrici
        ' The start and end dates both take the point's date when IsDate accepts it, otherwise
        ' today's date formatted as dd/MM/yyyy.
        If IsDate(Libretto.LibLatLong(NBaseLL).DataRil) Then
            Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(NBaseLL).DataRil
            Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(NBaseLL).DataRil
        Else
            Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
            Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
        End If
        ' The time follows the same rule and falls back to the current time formatted as HH:mm.
        If IsDate(Libretto.LibLatLong(NBaseLL).OraRil) Then
            Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(NBaseLL).OraRil
            Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(NBaseLL).OraRil
        Else
            Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
            Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
        End If
        Return True
    End Function
    ''' <summary>
    ''' Tags one point's description with [VRS], unless some named point already has the tag.
    ''' </summary>
    Private Sub AggiungiVRS()
        Dim h As Int16
        Dim k As Int16
        If VerificaPresenzaVRS() Then Exit Sub
        'cerco la prima stazione GPS valida e assegno la proprietà VRS al primo punto rilevato nella sessione
        For h = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Unlike the base scan above, a station needs only a name here; its coordinates are
            ' not checked.
            If Libretto.LibGPS(h).NomeStaz.ToUpper() <> "" Then
                For k = 1 To Libretto.LibGPS(h).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(h).NomePtoRil(k) <> "" Then
                        Libretto.LibGPS(h).DescrPtoRil(k) = Libretto.LibGPS(h).DescrPtoRil(k) & "[VRS]"
                        ' Leaving after the first tag means at most one point is changed.
                        Exit Sub
                    End If
                Next k
            End If
        Next h
        'se non ci sono punti rilevati con GPS assegno al primo punto lat long la proprietà VRS
        For h = 1 To Libretto.LibLatLong.GetUpperBound(0)
            ' Reached only when no named station has a named point.
            If Libretto.LibLatLong(h).NomePtoRil <> "" Then
                ' The & operator treats a Nothing description as empty, so the result is just
                ' [VRS].
                Libretto.LibLatLong(h).DescrPtoRil = Libretto.LibLatLong(h).DescrPtoRil & "[VRS]"
                Exit Sub
            End If
        Next h
    End Sub
    ''' <summary>
    ''' Searches the same points AggiungiVRS may tag, stations first and then the lat/long list, and
    ''' returns True at the first hit.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        Dim h As Int16
        Dim k As Int16
        'verifica se VRS è già presente
        For h = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(h).NomeStaz.ToUpper() <> "" Then
                For k = 1 To Libretto.LibGPS(h).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(h).NomePtoRil(k) <> "" Then
                        ' Upper-casing the description makes the match case-insensitive, so [vrs]
                        ' also counts; points with a blank name are skipped.
                        If Libretto.LibGPS(h).DescrPtoRil(k).ToUpper.IndexOf("[VRS]") >= 0 Then
                            Return True
                        End If
                    End If
                Next k
            End If
        Next h
        For h = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(h).NomePtoRil <> "" Then
                If Libretto.LibLatLong(h).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then
                    Return True
                End If
            End If
        Next h
        ' No named point carries the tag.
        Return False
    End Function
End Class
