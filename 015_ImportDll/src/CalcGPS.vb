' Converts coordinates between geocentric X/Y/Z, ellipsoidal latitude/longitude/height and a
' transverse Mercator grid, and parses sexagesimal angle strings into radians. Integer Datum codes
' choose the ellipsoid in every method: 1 and 2 use the Int constants, 3 uses WGS84 and 4 uses
' Bessel. Any other code leaves the ellipsoid values at zero. DeterminaFuso picks the zone number
' that GeograficheToUTM expects as its fuso argument. DegToRad relies on Estrai filling the shared
' StrEstr array before it reads the pieces.
Imports MediaDevices

Public Class CalcGPS

    ''' <summary>
    ''' Latitude/longitude pair stored as Single, used as the element type of the planimetric grids
    ''' below.
    ''' </summary>
    Private Structure CorLatLong
        Public dLat As Single
        Public dLong As Single
    End Structure

    ''' <summary>
    ''' Used only by datum 1 in GeograficheToUTM, where it is subtracted from the longitude before
    ''' projecting.
    ''' </summary>
    Private Const OrigSistGB As Double = 0.217334216222507
    ''' <summary>
    ''' Semi-axes are in metres. E2 is the first eccentricity squared, E2s the second, and Flatt the
    ''' flattening of each ellipsoid.
    ''' </summary>
    Private Const SaWgs84 As Double = 6378137 'm
    Private Const SbWgs84 As Double = 6356752.314245 'm
    Private Const E2Wgs84 As Double = 0.006694379990197414
    Private Const FlattWgs84 As Double = 0.003352810664747481
    Private Const E2sWgs84 As Double = 0.0067394967423332905
    Private Const PnWgs84 As Double = 0.0016792203863978234
    Private Const SaInt As Double = 6378388 'm
    Private Const SbInt As Double = 6356911.946 'm
    Private Const E2Int As Double = 0.00672267006219
    Private Const FlattInt As Double = 0.003367003387
    Private Const SaBess As Double = 6377397.155 'm
    Private Const SbBess As Double = 6356078.963 'm
    Private Const PnBess As Double = 0.0016741697
    Private Const E2sBess As Double = 0.0067192187415815365
    Private Const FlattBess As Double = 0.003342773182174806
    Private Const E2Bess As Double = 0.006674372174975153
    Private Const RSferaLoc As Double = 6367444 'm

    Private GridVertoAlt(,) As Single
    Private OrigLatVerto, OrigLongVerto As Double
    Private GridVertoPlaniED50(,) As CorLatLong
    Private GridVertoPlaniETRF89(,) As CorLatLong
    Private OrigLatVertoETRF89, OrigLongVertoETRF89 As Double
    Private GridVertoPlaniETRF2000(,) As CorLatLong
    Private OrigLatVertoETRF2000, OrigLongVertoETRF2000 As Double
    Private EllETRF89_2000(,) As Single
    Private GridEGM96(,) As Single
    Private OrigLatEGM96, OrigLongEGM96 As Double
    Private GridEGM2008(,) As Single
    Private OrigLatEGM2008, OrigLongEGM2008 As Double

    ''' <summary>
    ''' Shared scratch array: Estrai overwrites it on every call and DegToRad reads it right
    ''' afterwards, so the two calls must stay paired.
    ''' </summary>
    Private StrEstr() As String

    ''' <summary>
    ''' Radius of curvature in the prime vertical, N = a / sqrt(1 - e²·sin²φ), with fi in radians.
    ''' An unknown Datum returns the default 0.
    ''' </summary>
    Private Function GranNormale(ByVal fi As Double, ByVal Datum As Int16) As Double

        Select Case Datum

            Case 1, 2
                GranNormale = SaInt / Math.Sqrt(1 - E2Int * (Math.Sin(fi)) ^ 2)

            Case 3
                GranNormale = SaWgs84 / Math.Sqrt(1 - E2Wgs84 * (Math.Sin(fi)) ^ 2)

            Case 4
                GranNormale = SaBess / Math.Sqrt(1 - E2Bess * (Math.Sin(fi)) ^ 2)

        End Select

    End Function

    ''' <summary>
    ''' Meridian radius of curvature, a(1 - e²) / (1 - e²·sin²φ)^1.5. It is always smaller than
    ''' GranNormale at the same latitude except at the poles, where the two are equal.
    ''' </summary>
    Private Function RaggioMinimo(ByVal fi As Double, ByVal Datum As Int16) As Double

        Select Case Datum

            Case 1, 2
                RaggioMinimo = (SaInt * (1 - E2Int)) / (1 - E2Int * (Math.Sin(fi)) ^ 2) ^ 1.5

            Case 3
                RaggioMinimo = (SaWgs84 * (1 - E2Wgs84)) / (1 - E2Wgs84 * (Math.Sin(fi)) ^ 2) ^ 1.5

            Case 4
                RaggioMinimo = (SaBess * (1 - E2Bess)) / (1 - E2Bess * (Math.Sin(fi)) ^ 2) ^ 1.5

        End Select

    End Function

    ''' <summary>
    ''' Inverse hyperbolic tangent via logarithms. Valore must lie strictly between -1 and 1; ±1
    ''' yields an infinity.
    ''' </summary>
    Private Function HAtn(ByVal Valore As Double) As Double

        HAtn = 0.5 * Math.Log((1 + Valore) / (1 - Valore))

    End Function

    ''' <summary>
    ''' Returns how many pieces StriTot splits into and leaves the pieces in StrEstr.
    ''' </summary>
    Private Function Estrai(ByVal cr As String, ByVal StriTot As String) As Int16

        ' StringSplitOptions.None keeps empty pieces, so "12|" gives 2 pieces and an empty string
        ' gives 1.
        StrEstr = StriTot.Split({cr}, StringSplitOptions.None)

        Try
            Estrai = StrEstr.GetUpperBound(0) + 1 'ho aggiunto 1 perchè Estr parte da 0 e rappresenta il numero dei valori. E' possibile uscire senza un valore --> funzioni di smistamento --> provoca eccezione!
        Catch Exc As Exception
            Estrai = 0
        End Try

    End Function

    ''' <summary>
    ''' Zone index from a longitude in radians: 6° bands numbered from 1 at -180°.
    ''' </summary>
    Public Function DeterminaFuso(ByVal LongRad As Double) As Int16

        ' Example: 9° gives (9 + 180) / 6 = 31.5, Int floors this to 31, and +1 yields zone 32.
        DeterminaFuso = Int((LongRad * 180 / Math.PI + 180) / 6) + 1

        ' Longitudes below -180° or at +180° and beyond fall outside 1–60 and are reported as 0.
        If DeterminaFuso < 1 Or DeterminaFuso > 60 Then DeterminaFuso = 0

    End Function


    ''' <summary>
    ''' Geocentric to ellipsoidal coordinates in one step, with no iteration. It uses the parametric
    ''' angle rho and the second eccentricity e2p to correct the latitude directly. Latitude and
    ''' longitude are returned in radians.
    ''' </summary>
    Public Sub GeocentricheToGeografiche(ByVal CoX As Double, ByVal CoY As Double, ByVal CoZ As Double, ByVal Datum As Int16, ByRef Latit As Double, ByRef Longit As Double, ByRef h_ell As Double)

        Dim p01 As Double, rRiduz1 As Double, rRiduz2 As Double, e2p As Double, rho As Double

        p01 = Math.Sqrt(CoX * CoX + CoY * CoY)

        ' A point on the Z axis has no defined longitude, so all three outputs are set to zero.
        If p01 = 0 Then

            Latit = 0
            Longit = 0
            h_ell = 0
            Return

        End If

        Select Case Datum

            Case 1, 2
                rho = Math.Atan((CoZ * SaInt) / (p01 * SbInt))
                e2p = ((SaInt ^ 2 - SbInt ^ 2) / (SbInt ^ 2))
                rRiduz1 = ((SaInt ^ 2 - SbInt ^ 2) / (SaInt ^ 2))
                rRiduz2 = FlattInt

                Latit = Math.Atan((CoZ + e2p * SbInt * (Math.Sin(rho) ^ 3)) / (p01 - rRiduz1 * SaInt * (Math.Cos(rho) ^ 3)))

            Case 3
                rho = Math.Atan((CoZ * SaWgs84) / (p01 * SbWgs84))
                e2p = ((SaWgs84 ^ 2 - SbWgs84 ^ 2) / (SbWgs84 ^ 2))
                rRiduz1 = ((SaWgs84 ^ 2 - SbWgs84 ^ 2) / (SaWgs84 ^ 2))
                rRiduz2 = FlattWgs84

                Latit = Math.Atan((CoZ + e2p * SbWgs84 * (Math.Sin(rho) ^ 3)) / (p01 - rRiduz1 * SaWgs84 * (Math.Cos(rho) ^ 3)))

            Case 4
                rho = Math.Atan((CoZ * SaBess) / (p01 * SbBess))
                e2p = ((SaBess ^ 2 - SbBess ^ 2) / (SbBess ^ 2))
                rRiduz1 = ((SaBess ^ 2 - SbBess ^ 2) / (SaBess ^ 2))
                rRiduz2 = FlattBess

                Latit = Math.Atan((CoZ + e2p * SbBess * (Math.Sin(rho) ^ 3)) / (p01 - rRiduz1 * SaBess * (Math.Cos(rho) ^ 3)))

        End Select


        ' Half-angle form of atan2(Y, X). It yields longitude over the full circle without
        ' separate quadrant tests.
        Longit = 2 * Math.Atan(CoY / (CoX + p01))


        ' Height above the ellipsoid is the distance along the normal beyond the prime-vertical
        ' radius N.
        h_ell = p01 / Math.Cos(Latit) - GranNormale(Latit, Datum)

    End Sub

    ''' <summary>
    ''' Inverse of GeocentricheToGeografiche for the same Datum code; the angles are in radians and
    ''' the height is in metres.
    ''' </summary>
    Public Sub GeograficheToGeocentriche(ByVal LatRad As Double, ByVal LongRad As Double, ByVal h_ell As Double, ByVal Datum As Int16, ByRef CoX As Double, ByRef CoY As Double, ByRef CoZ As Double)

        Dim nFi As Double

        nFi = GranNormale(LatRad, Datum) 'raggio della grande normale

        CoX = (nFi + h_ell) * Math.Cos(LatRad) * Math.Cos(LongRad)
        CoY = (nFi + h_ell) * Math.Cos(LatRad) * Math.Sin(LongRad)

        ' Z uses N(1 - e²) instead of N because the normal meets the polar axis below the centre.
        Select Case Datum

            Case 1, 2
                CoZ = (nFi * (1 - E2Int) + h_ell) * Math.Sin(LatRad)

            Case 3
                CoZ = (nFi * (1 - E2Wgs84) + h_ell) * Math.Sin(LatRad)

            Case 4
                CoZ = (nFi * (1 - E2Bess) + h_ell) * Math.Sin(LatRad)

        End Select

    End Sub

    ''' <summary>
    ''' Transverse Mercator series with scale 0.9996 about the zone's central meridian. Easting gets
    ''' the false easting Xn; northing gets no false northing. Outputs are in metres.
    ''' </summary>
    Public Sub GeograficheToUTM(ByVal LatRad As Double, ByVal LongRad As Double, ByRef CoEst As Double, ByRef CoNord As Double, ByVal Datum As Int16, ByVal fuso As Int16)

        Dim e2 As Double, en2 As Double, a As Double
        Dim Cost As Double, t As Double, q As Double
        Dim Se As Double, fi0 As Double, d7 As Double

        Dim Xn As Integer

        Select Case Datum

            ' Datum 1 sets its central meridian and false easting only for zones 32 and 33; any
            ' other zone leaves fi0 and Xn at 0.
            Case 1
                If fuso = 32 Then
                    fi0 = -0.0602545835430175
                    Xn = 1500000
                ElseIf fuso = 33 Then
                    fi0 = 0.0444651715766421
                    Xn = 2520000
                End If
                e2 = E2Int
                a = SaInt
                LongRad -= OrigSistGB

            Case 2
                ' Central meridian of the zone in radians. Example: zone 32 gives (31·6 - 180 + 3)
                ' = 9°.
                fi0 = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'perchè è un sistema adatticizzato che utilizza gli stesi fusi d'altronde il datum di red. è individuato da un ellissoide e non da una gradicola
                e2 = E2Int
                a = SaInt
                Xn = 500000

            Case 3
                fi0 = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'meridiano centrale  
                e2 = E2Wgs84
                a = SaWgs84
                Xn = 500000

            Case 4
                fi0 = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180
                e2 = E2Bess
                a = SaBess
                Xn = 500000

        End Select

        ' en2 is the second eccentricity squared, and q is the prime-vertical radius at this
        ' latitude.
        en2 = e2 / (1 - e2)

        q = a / Math.Sqrt(1 - e2 * Math.Sin(LatRad) * Math.Sin(LatRad))

        t = Math.Tan(LatRad) * Math.Tan(LatRad)

        Cost = en2 * Math.Cos(LatRad) * Math.Cos(LatRad)

        ' Se is the longitude offset from the central meridian scaled by cos φ. The series below
        ' are powers of this value, so accuracy drops as the offset grows.
        Se = (Math.Cos(LatRad)) * (LongRad - fi0) 'per il resto facciamo riferimento agli originali dell'IGM

        ' d7 is the meridian arc length from the equator to LatRad, as a series in e², e⁴ and e⁶.
        d7 = a * ((1 - (e2 / 4) - ((3 * e2 * e2) / 64) - ((5 * e2 * e2 * e2) / 256)) * LatRad - ((3 * e2 / 8) + (3 * e2 * e2 / 32) + (45 * e2 * e2 * e2 / 1024)) * Math.Sin(2 * LatRad) + ((15 * e2 * e2 / 256) + (45 * e2 * e2 * e2 / 1024)) * Math.Sin(4 * LatRad) - ((35 * e2 * e2 * e2 / 3072) * Math.Sin(6 * LatRad)))

        CoEst = 0.9996 * q * (Se + ((1 - t + Cost) * Se * Se * Se / 6) + ((5 - 18 * t + t * t + 72 * Cost - 58 * en2) * Se * Se * Se * Se * Se / 120)) + Xn 'falso Est

        CoNord = 0.9996 * (d7 + q * Math.Tan(LatRad) * (Se * Se / 2 + (5 - t + 9 * Cost + 4 * Cost * Cost) * Se * Se * Se * Se / 24 + (61 - 58 * t + t * t + 600 * Cost - 330 * en2) * Se * Se * Se * Se * Se * Se / 720)) 'falso Nord

    End Sub

    ''' <summary>
    ''' Parses a degrees-minutes-seconds string into signed radians. It returns 0 whenever the
    ''' string does not split into exactly three parts.
    ''' </summary>
    Public Function DegToRad(ByVal StriAng As String) As Double

        Dim NumVal As Int16
        Dim flg_Segno As Boolean
        Dim GG As Int16
        Dim MM As Double
        Dim SS As Double

        ' The sign is taken only from a leading "-". Every "-" is stripped afterwards, so the
        ' parts are parsed as positive values.
        flg_Segno = StriAng.StartsWith("-") 'Il prog. gestisce solo gradi positivi che funzionano così
        ' Degree and minute marks become "|" separators and the seconds mark is dropped. The comma
        ' becomes a dot because Val only accepts "." as the decimal point. Example: 12°30'36"
        ' becomes "12|30|36".
        StriAng = StriAng.Replace("°", "|").Replace("'", "|").Replace("""", "").Replace("-", "").Replace(",", ".").Replace("’", "|").Replace("′", "|").Trim()  ' += sostituzione del simbolo con sep. pipe-> più facile per il codice sotto

        If StriAng.StartsWith("|") Then StriAng = "0" & StriAng 'radianteria + divisa in quanto .NET, e non solo, riconosce angoli della forma  ".05°" come 0,05°, ossia senza la parte intera (che è considerata universalmente implicita e pari a 0)

        NumVal = Estrai("|", StriAng)

        ' GG is Int16, so degree values above 32700 are refused before CInt, which could otherwise
        ' overflow the assignment.
        If Val(StrEstr(0).Trim()) > 32700 Then 'Sembrerebbe che il programma provi a convertire in Double anche se questo verrebbe convetito divenendo  maggiore di 90 (siamo in gradi e NumVal>90)
            Return 0
        End If

        ' Example: "12|30|36" gives 12 + 30/60 + 36/3600 = 12.51°, about 0.21834 rad. A string
        ' such as "12°" splits into only 2 parts and falls through to return 0.
        If NumVal = 3 Then
            GG = CInt(StrEstr(0).Trim())
            MM = Val(StrEstr(1).Trim())
            SS = Val(StrEstr(2).Trim())

            'rapporto tra l'angolo e la sua dimens. sessag.
            MM /= 60
            SS /= 3600

            'conversioni in gradi sessadecimali
            Dim rad = (GG + MM + SS) * Math.PI / 180


            If flg_Segno = True Then
                rad *= -1
            End If

            Return rad

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Returns both the prime-vertical radius nf and the meridian radius ro, each multiplied by the
    ''' factor cm. An unknown Datum leaves a and E2 at 0, so both results are 0.
    ''' </summary>
    Public Sub AssiCurvatura(ByVal Datum As Int16, ByVal Lat As Double, ByRef nf As Double, ByRef ro As Double, ByVal cm As Single)

        Dim E2 As Double, a As Double
        Dim Td As Double

        Select Case Datum

            Case 1
                E2 = E2Int
                a = SaInt

            Case 2
                E2 = E2Int
                a = SaInt

            Case 3
                E2 = E2Wgs84
                a = SaWgs84

            Case 4
                E2 = E2Bess
                a = SaBess

        End Select

        ' Td is sqrt(1 - e²·sin²φ). ro uses its cube, which matches the 1.5 power in RaggioMinimo.
        Td = Math.Sqrt(1 - E2 * (Math.Sin(Lat)) ^ 2)

        'raggio della grande normale
        nf = a * cm / Td

        'raggio minimo di curvatura
        ro = a * cm * (1 - E2) / Td ^ 3

    End Sub

End Class
