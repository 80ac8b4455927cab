' Moves surveyed points stored as geographic records in Libretto.LibLatLong into the GPS book
' Libretto.LibGPS, where each point becomes a geocentric baseline vector from a base station.
' SistemaPuntiLatLongSuBase picks the base in one of two ways: the user chooses a lat/long point,
' which AggiungiBaseDaLatLong turns into a new single station, or the first existing station with
' nonzero geocentric coordinates is used. Points that are moved are removed from LibLatLong, so
' the same point is not kept in both books. AggiungiVRS adds a "[VRS]" tag to one point
' description, but only when VerificaPresenzaVRS finds no such tag in either book. Both books are
' used from index 1, and an upper bound of 0 means the book is empty.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports MediaDevices
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SQLite
Imports ThDataBaseManagerSQLite


Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives every lat/long point a base. With no GPS stations, the user picks a base from the
    ''' lat/long names and all other points go under it. Otherwise the points are added to the first
    ''' valid station, either from slot 1 when no station holds named points, or after the existing
    ''' points while skipping names that PuntoBaselinePresente reports. Each added point gets the
    ''' same fourteen parallel arrays filled at one shared index z.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        Dim I As Int16
        Dim j As Short
        Dim z As Short
        Dim ContPunti As Int16
        Dim Geocentriche As Co3D
        Dim BaseCorr As Int16

        BaseCorr = 0

        ContPunti = 0

        'Verifico presenza di basi
        If (Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0) Then Exit Sub

        ' Built before the branches because all three transfer loops below use the same converter.
        Dim ObjCalcGPS As New CalcGPS
        ' Reached only when there are lat/long points and no GPS stations, so a base has to come
        ' from the lat/long points themselves.
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
            'Chiedo quale punto è stato utilizzato come Base
            Dim frmSelBase As New FrmSelBase

            ' The dialog list holds only named points, so blank records can never be chosen as the
            ' base.
            Dim ContPuntiLL As Int16 = 0
            frmSelBase.ListPuntiLL1.Items.Clear()
            For I = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(I).NomePtoRil.Trim() <> "" Then
                    frmSelBase.ListPuntiLL1.Items.Add(Libretto.LibLatLong(I).NomePtoRil)
                    ContPuntiLL += 1
                End If
            Next
            'Imposto il primo nome come SELEZIONATO
            frmSelBase.ListPuntiLL1.SelectedIndex = 0


            ' Modal dialog, so the option buttons and the list selection are read only after the
            ' user closes it.
            frmSelBase.ShowDialog()
            ' Choosing to keep the points as plain lat/long leaves both books unchanged.
            If frmSelBase.OpPuntiLatLon.Checked = True Then
                'Hanno selezionato punti GPS senza Base
                frmSelBase.Close()
                frmSelBase.Dispose()
                Exit Sub
            ElseIf frmSelBase.OpSelBase.Checked = True Then
                'Hanno selezionato un punto come BASE
                Dim NomePtoBase As String = frmSelBase.ListPuntiLL1.Text
                '4)Copio Punto di STAZIONE
                If AggiungiBaseDaLatLong(NomePtoBase) = True Then
                    ' AggiungiBaseDaLatLong has just rebuilt LibGPS with a single station at index
                    ' 1, so that station is the base.
                    BaseCorr = 1


                    ' The new station has no points yet, so filling starts at index 1.
                    z = 0


                    ' Records whose name is empty are skipped. This includes every record that
                    ' shared the base name, because AggiungiBaseDaLatLong blanked them all.
                    For I = 1 To Libretto.LibLatLong.GetUpperBound(0)
                        If Libretto.LibLatLong(I).NomePtoRil = "" Then
                            '5d)Punto è stato riletto come BASE
                            Continue For
                        Else
                            '5.1)Converto le coord geo in geocentriche
                            ObjCalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(I).LatPtoRil, Libretto.LibLatLong(I).LongPtoRil, Libretto.LibLatLong(I).HEllPtoRil, 3, Geocentriche.x, Geocentriche.y, Geocentriche.z)
                            ' z is the slot for this point, and every parallel array below is
                            ' grown to it so all of them keep the same upper bound.
                            z += 1
                            'Devo aumentare di 1 al posto di stazione per inserire eventuali punti rilevati in GPS
                            'Ripristino quota Ellissoidica per punti dipendenti da precisioni differenti 
                            ReDim Preserve Libretto.LibGPS(BaseCorr).NomePtoRil(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).BaselinePtoRil(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).HAntenna(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).CodePtoRil(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).DescrPtoRil(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).Matrice(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).Pdop(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).Gdop(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).Hprec(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).Vprec(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).NSat(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).Qual(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).DataRil(z)
                            ReDim Preserve Libretto.LibGPS(BaseCorr).OraRil(z)
                            Libretto.LibGPS(BaseCorr).NomePtoRil(z) = Libretto.LibLatLong(I).NomePtoRil
                            ' The baseline is the point's geocentric position minus the base's
                            ' geocentric position. For example, a point X of 4500010.0 and a base
                            ' X of 4500000.0 give a baseline x of 10.0. The point is converted
                            ' with its ellipsoid height as stored, and its antenna height is
                            ' copied separately into HAntenna.
                            Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).x = Geocentriche.x - Libretto.LibGPS(BaseCorr).Geocentriche.x
                            Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).y = Geocentriche.y - Libretto.LibGPS(BaseCorr).Geocentriche.y
                            Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).z = Geocentriche.z - Libretto.LibGPS(BaseCorr).Geocentriche.z
                            Libretto.LibGPS(BaseCorr).HAntenna(z) = Libretto.LibLatLong(I).HAnt
                            Libretto.LibGPS(BaseCorr).CodePtoRil(z) = Libretto.LibLatLong(I).CodePtoRil
                            Libretto.LibGPS(BaseCorr).DescrPtoRil(z) = Libretto.LibLatLong(I).DescrPtoRil
                            Libretto.LibGPS(BaseCorr).Matrice(z) = Libretto.LibLatLong(I).Matrice
                            Libretto.LibGPS(BaseCorr).Pdop(z) = Libretto.LibLatLong(I).PDop
                            Libretto.LibGPS(BaseCorr).Gdop(z) = Libretto.LibLatLong(I).GDop
                            Libretto.LibGPS(BaseCorr).Hprec(z) = Libretto.LibLatLong(I).HPrec
                            Libretto.LibGPS(BaseCorr).Vprec(z) = Libretto.LibLatLong(I).VPrec
                            Libretto.LibGPS(BaseCorr).NSat(z) = Libretto.LibLatLong(I).NSat
                            Libretto.LibGPS(BaseCorr).Qual(z) = Libretto.LibLatLong(I).Qual
                            Libretto.LibGPS(BaseCorr).DataRil(z) = Libretto.LibLatLong(I).DataRil
                            Libretto.LibGPS(BaseCorr).OraRil(z) = Libretto.LibLatLong(I).OraRil
                        End If
                    Next
                    'Svuoto LatLong
                    ReDim Libretto.LibLatLong(0)
                End If

                ' Runs when a base was chosen, whether or not AggiungiBaseDaLatLong found it. The
                ' Exit Sub keeps the station search below from running on the station just built.
                frmSelBase.Close()
                frmSelBase.Dispose()
                Exit Sub
            End If
        End If


        ' The base is the first station that has a name and all three geocentric components
        ' nonzero. ContPunti counts named points across every such station, not only the base.
        For I = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(I).NomeStaz.ToUpper <> "" AndAlso Libretto.LibGPS(I).Geocentriche.x <> 0 And Libretto.LibGPS(I).Geocentriche.y <> 0 And Libretto.LibGPS(I).Geocentriche.z <> 0 Then
                'Verifico se utilizzato come Base
                If BaseCorr = 0 Then BaseCorr = I
                For j = 1 To Libretto.LibGPS(I).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(I).NomePtoRil(j) <> "" Then ContPunti += 1
                Next
            End If
        Next
        ' No qualifying station holds any named point, so z is still 0 here and the points are
        ' written from slot 1 of the base station.
        If ContPunti = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And BaseCorr > 0 Then
            For I = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' Blank-named records are skipped, the same as in the user-chosen base branch.
                If Libretto.LibLatLong(I).NomePtoRil = "" Then
                    '5.1d)Punto è stato riletto come BASE
                    Continue For
                Else
                    '5.1)Converto le coord geo in geocentriche
                    ObjCalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(I).LatPtoRil, Libretto.LibLatLong(I).LongPtoRil, Libretto.LibLatLong(I).HEllPtoRil, 3, Geocentriche.x, Geocentriche.y, Geocentriche.z)
                    ' Each added point takes the next slot, and all parallel arrays are grown
                    ' together so their indexes stay aligned.
                    z += 1
                    'Devo aumentare di 1 al posto di stazione per inserire eventuali punti rilevati in GPS
                    'Ripristino quota Ellissoidica per punti dipendenti da precisioni differenti 
                    ReDim Preserve Libretto.LibGPS(BaseCorr).NomePtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).BaselinePtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).HAntenna(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).CodePtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).DescrPtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Matrice(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Pdop(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Gdop(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Hprec(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Vprec(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).NSat(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Qual(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).DataRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).OraRil(z)
                    ' Same baseline rule as above: point geocentric position minus base geocentric
                    ' position, component by component.
                    Libretto.LibGPS(BaseCorr).NomePtoRil(z) = Libretto.LibLatLong(I).NomePtoRil
                    Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).x = Geocentriche.x - Libretto.LibGPS(BaseCorr).Geocentriche.x
                    Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).y = Geocentriche.y - Libretto.LibGPS(BaseCorr).Geocentriche.y
                    Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).z = Geocentriche.z - Libretto.LibGPS(BaseCorr).Geocentriche.z
                    Libretto.LibGPS(BaseCorr).HAntenna(z) = Libretto.LibLatLong(I).HAnt
                    Libretto.LibGPS(BaseCorr).CodePtoRil(z) = Libretto.LibLatLong(I).CodePtoRil
                    Libretto.LibGPS(BaseCorr).DescrPtoRil(z) = Libretto.LibLatLong(I).DescrPtoRil
                    Libretto.LibGPS(BaseCorr).Matrice(z) = Libretto.LibLatLong(I).Matrice
                    Libretto.LibGPS(BaseCorr).Pdop(z) = Libretto.LibLatLong(I).PDop
                    Libretto.LibGPS(BaseCorr).Gdop(z) = Libretto.LibLatLong(I).GDop
                    Libretto.LibGPS(BaseCorr).Hprec(z) = Libretto.LibLatLong(I).HPrec
                    Libretto.LibGPS(BaseCorr).Vprec(z) = Libretto.LibLatLong(I).VPrec
                    Libretto.LibGPS(BaseCorr).NSat(z) = Libretto.LibLatLong(I).NSat
                    Libretto.LibGPS(BaseCorr).Qual(z) = Libretto.LibLatLong(I).Qual
                    Libretto.LibGPS(BaseCorr).DataRil(z) = Libretto.LibLatLong(I).DataRil
                    Libretto.LibGPS(BaseCorr).OraRil(z) = Libretto.LibLatLong(I).OraRil
                End If
            Next
            'Svuoto LatLong
            ReDim Libretto.LibLatLong(0)
        ElseIf ContPunti > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And BaseCorr > 0 Then
            'Ridimensiono array sul punto base
            z = Libretto.LibGPS(BaseCorr).NomePtoRil.GetUpperBound(0)
            For I = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' Points for which PuntoBaselinePresente returns True are not added. They stay in
                ' LibLatLong, and their names are kept through the compaction below.
                If PuntoBaselinePresente(Libretto.LibLatLong(I).NomePtoRil) = True Then
                Else
                    '5.1)Converto le coord geo in geocentriche
                    ObjCalcGPS.GeograficheToGeocentriche(Libretto.LibLatLong(I).LatPtoRil, Libretto.LibLatLong(I).LongPtoRil, Libretto.LibLatLong(I).HEllPtoRil, 3, Geocentriche.x, Geocentriche.y, Geocentriche.z)
                    ' The next free slot is shared by all fourteen parallel arrays of the base
                    ' station.
                    z += 1
                    'Devo aumentare di 1 al posto di stazione per inserire eventuali punti rilevati in GPS
                    'Ripristino quota Ellissoidica per punti dipendenti da precisioni differenti 
                    ReDim Preserve Libretto.LibGPS(BaseCorr).NomePtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).BaselinePtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).HAntenna(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).CodePtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).DescrPtoRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Matrice(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Pdop(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Gdop(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Hprec(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Vprec(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).NSat(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).Qual(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).DataRil(z)
                    ReDim Preserve Libretto.LibGPS(BaseCorr).OraRil(z)

                    ' Copies the point's name and attributes into slot z. The baseline is computed
                    ' the same way as in the other two branches.
                    Libretto.LibGPS(BaseCorr).NomePtoRil(z) = Libretto.LibLatLong(I).NomePtoRil
                    Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).x = Geocentriche.x - Libretto.LibGPS(BaseCorr).Geocentriche.x
                    Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).y = Geocentriche.y - Libretto.LibGPS(BaseCorr).Geocentriche.y
                    Libretto.LibGPS(BaseCorr).BaselinePtoRil(z).z = Geocentriche.z - Libretto.LibGPS(BaseCorr).Geocentriche.z
                    Libretto.LibGPS(BaseCorr).HAntenna(z) = Libretto.LibLatLong(I).HAnt
                    Libretto.LibGPS(BaseCorr).CodePtoRil(z) = Libretto.LibLatLong(I).CodePtoRil
                    Libretto.LibGPS(BaseCorr).DescrPtoRil(z) = Libretto.LibLatLong(I).DescrPtoRil
                    Libretto.LibGPS(BaseCorr).Matrice(z) = Libretto.LibLatLong(I).Matrice
                    Libretto.LibGPS(BaseCorr).Pdop(z) = Libretto.LibLatLong(I).PDop
                    Libretto.LibGPS(BaseCorr).Gdop(z) = Libretto.LibLatLong(I).GDop
                    Libretto.LibGPS(BaseCorr).Hprec(z) = Libretto.LibLatLong(I).HPrec
                    Libretto.LibGPS(BaseCorr).Vprec(z) = Libretto.LibLatLong(I).VPrec
                    Libretto.LibGPS(BaseCorr).NSat(z) = Libretto.LibLatLong(I).NSat
                    Libretto.LibGPS(BaseCorr).Qual(z) = Libretto.LibLatLong(I).Qual
                    Libretto.LibGPS(BaseCorr).DataRil(z) = Libretto.LibLatLong(I).DataRil
                    Libretto.LibGPS(BaseCorr).OraRil(z) = Libretto.LibLatLong(I).OraRil

                    'Elimino nome punto
                    Libretto.LibLatLong(I).NomePtoRil = ""
                End If
            Next
            'Rimuovo puntoutilizzato
            j = 0
            ' Compacts LibLatLong in place, keeping only the named records in their original
            ' order. For example, names A, "", C become A at 1 and C at 2, and the array is
            ' resized to 2.
            For I = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(I).NomePtoRil <> "" Then
                    j += 1
                    Libretto.LibLatLong(j) = Libretto.LibLatLong(I)
                End If
            Next
            ' When every point was moved, j is 0, so only index 0 is left and LibLatLong counts as
            ' empty.
            ReDim Preserve Libretto.LibLatLong(j)
        End If
    End Sub

    ''' <summary>
    ''' Returns False and leaves LibGPS untouched when no lat/long record carries the name NomeB.
    ''' Otherwise it replaces LibGPS with one reference station built from the first matching record
    ''' and returns True. Every record with that name is blanked, so the transfer loops that skip
    ''' empty names do not also add the base as a point.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(ByVal NomeB As String) As Boolean
        Dim Geocentriche As Co3D
        Dim Punto As Int32
        Dim PuntoBaseAggiunto As Int32 = 0

        'Aggiungiamo baseGPS utilizzata per le misure da GPS
        For Punto = 1 To Libretto.LibLatLong.GetUpperBound(0)
            ' The comparison is exact, so NomeB must match the stored name including case and
            ' spaces. The list of names shown in the dialog comes from these stored names.
            If Libretto.LibLatLong(Punto).NomePtoRil = NomeB Then
                ' With duplicate names, the first record supplies the coordinates, but all
                ' duplicates are blanked.
                If PuntoBaseAggiunto = 0 Then PuntoBaseAggiunto = Punto
                Libretto.LibLatLong(Punto).NomePtoRil = ""
            End If
        Next

        ' No match means LibGPS is left as it was.
        If PuntoBaseAggiunto = 0 Then
            Return False
        Else
            '3.1)Aggiungo Punto BASE GPS
            ReDim Libretto.LibGPS(1)
            ' The ReDim without Preserve just above throws away any earlier stations, so index 1
            ' is the only station left.
            Libretto.LibGPS(1).NomeStaz = NomeB
            Libretto.LibGPS(1).Base_RTK = False
            Libretto.LibGPS(1).HBase = 0F
            Libretto.LibGPS(1).DescrStaz = "Reference"

            '4)Copio Punto di STAZIONE
            Dim ObjCalcGps As New CalcGPS
            '4.1)Converto le coord geo in geocentriche
            ObjCalcGps.GeograficheToGeocentriche(Libretto.LibLatLong(PuntoBaseAggiunto).LatPtoRil, Libretto.LibLatLong(PuntoBaseAggiunto).LongPtoRil, (Libretto.LibLatLong(PuntoBaseAggiunto).HEllPtoRil - Libretto.LibLatLong(PuntoBaseAggiunto).HAnt), 3, Geocentriche.x, Geocentriche.y, Geocentriche.z)
            ' The base's geocentric position is computed from the ellipsoid height minus the
            ' antenna height. This differs from the added points, whose ellipsoid height is used
            ' as stored.
            Libretto.LibGPS(1).Geocentriche = Geocentriche
            ' If the recorded date is not a valid date, today's date formatted as dd/MM/yyyy is
            ' used. The start and end dates are always set to the same value.
            If IsDate(Libretto.LibLatLong(PuntoBaseAggiunto).DataRil) Then
                Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(PuntoBaseAggiunto).DataRil
                Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(PuntoBaseAggiunto).DataRil
            Else
                Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
                Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
            End If
            ' The time follows the same rule: the recorded time if IsDate accepts it, otherwise
            ' the current time as HH:mm. Start and end get the same value.
            If IsDate(Libretto.LibLatLong(PuntoBaseAggiunto).OraRil) Then
                Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(PuntoBaseAggiunto).OraRil
                Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(PuntoBaseAggiunto).OraRil
            Else
                Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
                Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Adds at most one "[VRS]" tag, and only when none exists. The GPS book is tried first; the
    ''' lat/long book is tried only if no station holds a named point.
    ''' </summary>
    Private Sub AggiungiVRS()
        'Rieseguo verifica presenza VRS
        If VerificaPresenzaVRS() = True Then

        Else
            'Aggiungo aggettivo "[VRS]" sul primo punto
            Dim z As Short
            Dim j As Short
            ' Only stations whose name is not blank after trimming are considered. The first named
            ' point found gets the tag, and the method then exits.
            For z = 1 To Libretto.LibGPS.GetUpperBound(0)
                If Libretto.LibGPS(z).NomeStaz.Trim <> "" Then
                    ' Points with empty names are skipped, so the tag never goes on a blank or
                    ' blanked record.
                    For j = 1 To Libretto.LibGPS(z).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(z).NomePtoRil(j) <> "" Then
                            ' The tag is appended without a separator, so "Pole" becomes
                            ' "Pole[VRS]".
                            Libretto.LibGPS(z).DescrPtoRil(j) = Libretto.LibGPS(z).DescrPtoRil(j) & "[VRS]"
                            Exit Sub
                        End If
                    Next
                End If
            Next
            'Aggiungo alla vecchia tonalità
            For z = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' The same first-named-point rule applies to the lat/long records.
                If Libretto.LibLatLong(z).NomePtoRil <> "" Then
                    Libretto.LibLatLong(z).DescrPtoRil = Libretto.LibLatLong(z).DescrPtoRil & "[VRS]"
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any named point in either book has "[VRS]" in its description.
    ''' Because the description is upper-cased first, "[vrs]" also counts.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        'Verifico la presenza di VRS
        Dim z As Short
        Dim j As Short
        For z = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Unlike AggiungiVRS, the name is not trimmed here, so a station named only with
            ' spaces is still searched.
            If Libretto.LibGPS(z).NomeStaz.ToUpper <> "" Then
                For j = 1 To Libretto.LibGPS(z).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(z).NomePtoRil(j) <> "" Then
                        If Libretto.LibGPS(z).DescrPtoRil(j).ToUpper.IndexOf("[VRS]") >= 0 Then
                            Return True
                        End If
                    End If
                Next
            End If
        Next
        ' Lat/long records are checked only after no tagged point is found in the GPS book.
        For z = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(z).NomePtoRil <> "" Then
                If Libretto.LibLatLong(z).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then
                    Return True
                End If
            End If
        Next
        ' Also reached when both books are empty, in which case AggiungiVRS tries to add a tag but
        ' finds no point to put it on.
        Return False
    End Function

End Class
