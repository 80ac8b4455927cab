Imports System.Text
''' <summary>
''' Converts coordinates for datums 1 to 4 and interpolates geoid undulation. Each instance loads
''' and keeps its own copies of the EGM2008 and ISG grids in fields.
''' </summary>
Public Class CalcGPS
    'Modelli ellissoide originali
    Private Const OrigSistGB As Double = 0.217334216222507 'origine delle longitudini del sistema Gauss-Boaga [rad]
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Semiassi dei modelli
    'WGS84 e aree geodetiche d'Italia
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Const SaWgs84 As Double = 6378137 'semiasse a [m]
    Private Const SbWgs84 As Double = 6356752.314 'semiasse b [m]
    Private Const E2Wgs84 As Double = 0.00669437999015 'eccentricità prima quadro 
    Private Const FlattWgs84 As Double = 0.00335281066475 'schiacciamento
    Private Const E2sWgs84 As Double = 0.006739496819936181  'seconda eccentricità quadro
    Private Const PnWgs84 As Double = 0.0016792204056686158 'Terza eccentricità quadro
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Internazionale 1924 e IGM
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Const SaInt As Double = 6378388# 'semiasse a [m]
    Private Const SbInt As Double = 6356911.946 'semiasse b [m]
    Private Const E2Int As Double = 0.00672267006219
    Private Const FlattInt As Double = 0.003367003387
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Bessel e GB
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Const SaBess As Double = 6377397.155 'semiasse a [m]
    Private Const SbBess As Double = 6356078.963 'semiasse b [m]
    Private Const PnBess As Double = 0.0016741847868128228 'Terza eccentricità quadro
    Private Const E2sBess As Double = 0.0067192187415815365  'seconda eccentricità quadro
    Private Const FlattBess As Double = 0.003342773182174806
    Private Const E2Bess As Double = 0.0066743721749751531
    'variabili locali per la gestione dei valori di correzione della griglia per l'ellissoide EGM2008
    Private GridEGM2008(,) As Single
    Private OrigLatEGM2008 As Double
    Private OrigLongEGM2008 As Double
    'variabili locali per la gestione dei valori di correzione della griglia per il geoide del Iistituto Geografico Militare Italiano
    Private GridGeoid(,) As Single
    Private OrigLatGeoid As Double
    Private OrigLonGeoid As Double
    Private PassoLatGeoid As Double
    Private PassoLonGeoid As Double
    'Raggio della sfera dell'ambiente circostante
    Private Const RSferaLoc As Double = 6367444
    Private ThpResDir As Object
    Private striLingua As String
    Public Sub New(ResDir As String)
        'imposto i valori di default della gestione della libreria
        striLingua = ConfigLib.ConfigManager.GetSetting("Language", "ITA")
        'imposto le variabili locali con i percorsi alle risorse ed alle cartelle di lavoro temporanee
        ThpResDir = ResDir
    End Sub
    ''' <summary>
    ''' Without a resource folder, for the conversions, which need no grid.
    ''' </summary>
    Public Sub New()
        Me.New("")
    End Sub
    ''' <summary>
    ''' Latitude and longitude are in radians and the results are in metres. Datum 1 uses fixed
    ''' central meridians for zones 32 and 33, with false eastings of 1500000 and 2520000. Datums 2
    ''' to 4 use the standard zone meridian and a false easting of 500000.
    ''' </summary>
    Public Sub GeograficheToUTM(ByVal LatRad As Double, ByVal LongRad As Double, ByRef CoEst As Double, ByRef CoNord As Double, ByVal Datum As Short, ByVal fuso As Short)
        Dim Lon0Utm, EccQuadro, Car_A, ROrtogDiGauss, NOrtogDiGauss, A, Radq_t, Psi_2 As Double
        Dim Offset As Integer
        Select Case Datum
            Case 1
                If fuso = 32 Then
                    Lon0Utm = -0.0602545835430175 'meridiano centrale del fuso riferito a Monte Mario [rad]
                    Offset = 1500000
                ElseIf fuso = 33 Then
                    Lon0Utm = 0.0444651715766421 'meridiano centrale del fuso riferito a Monte Mario [rad]
                    Offset = 2520000
                End If
                EccQuadro = E2Int
                Car_A = SaInt
                'IMPORTANTE
                LongRad = LongRad - OrigSistGB  'longitudine riferita all'origine Gauss-Boaga
            Case 2
                ' Central meridian of the zone in degrees. Zone 32 gives 31*6 - 180 + 3 = 9, and
                ' zone 33 gives 15.
                Lon0Utm = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'Conversione in radianti
                EccQuadro = E2Int
                Car_A = SaInt
                Offset = 500000
            Case 3
                Lon0Utm = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'Conversione in radianti
                EccQuadro = E2Wgs84
                Car_A = SaWgs84
                Offset = 500000
            Case 4
                Lon0Utm = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'Conversione in radianti
                EccQuadro = E2Bess
                Car_A = SaBess
                Offset = 500000
        End Select
        ' Second eccentricity squared, e'^2 = e^2 / (1 - e^2).
        A = EccQuadro / (1 - EccQuadro)
        'raggio di curvatura del primo verticale
        Radq_t = (Car_A / Math.Sqrt(1 - EccQuadro * Math.Sin(LatRad) * Math.Sin(LatRad)))
        Psi_2 = Math.Tan(LatRad) * Math.Tan(LatRad)
        Dim ni_2 As Double = A * Math.Cos(LatRad) * Math.Cos(LatRad)
        ' Longitude difference from the central meridian, scaled by cos(lat). The easting and
        ' northing series below are powers of this value.
        Dim Lam As Double = Math.Cos(LatRad) * (LongRad - Lon0Utm)
        'arco di meridiano
        Dim S As Double = Car_A * ((1 - EccQuadro / 4 - 3 * EccQuadro * EccQuadro / 64 - 5 * EccQuadro * EccQuadro * EccQuadro / 256) * LatRad - (3 * EccQuadro / 8 + 3 * EccQuadro * EccQuadro / 32 + 45 * EccQuadro * EccQuadro * EccQuadro / 1024) * Math.Sin(2 * LatRad) + (15 * EccQuadro * EccQuadro / 256 + 45 * EccQuadro * EccQuadro * EccQuadro / 1024) * Math.Sin(4 * LatRad) - (35 * EccQuadro * EccQuadro * EccQuadro / 3072) * Math.Sin(6 * LatRad))
        'EST###########################################
        ROrtogDiGauss = 0.9996 * Radq_t * (Lam + (1 - Psi_2 + ni_2) * Lam * Lam * Lam / 6 + (5 - 18 * Psi_2 + Psi_2 * Psi_2 + 72 * ni_2 - 58 * A) * Lam * Lam * Lam * Lam * Lam / 120) + Offset
        'NORD########################################
        NOrtogDiGauss = 0.9996 * (S + Radq_t * Math.Tan(LatRad) * (Lam * Lam / 2 + (5 - Psi_2 + 9 * ni_2 + 4 * ni_2 * ni_2) * Lam * Lam * Lam * Lam / 24 + (61 - 58 * Psi_2 + Psi_2 * Psi_2 + 600 * ni_2 - 330 * A) * Lam * Lam * Lam * Lam * Lam * Lam / 720))
        CoEst = ROrtogDiGauss 'Coordinata X UTM 
        CoNord = NOrtogDiGauss 'Coordinata Y UTM
    End Sub
    ''' <summary>
    ''' Inverse of GeograficheToUTM, returning latitude and longitude in radians. X(3) holds the
    ''' false easting and X(15) the central meridian. The ellipsoid constants are set per datum
    ''' right here, not taken from the class constants, except for datum 4.
    ''' </summary>
    Public Sub UTMToGeografiche(ByVal CoEst As Double, ByVal CoNord As Double, ByRef Latitudine As Double, ByRef Longitudine As Double, ByVal Datum As Short, ByVal fuso As Short)
        Dim EccQuadro, CarA As Double
        ' Only indexes 1 to 15 of X and 9 to 16 of T are used.
        Dim X(15) As Double 'Vettore con spazio pari a 15,quindi 16 componenti(da 0 a 15).
        Dim T(16) As Double
        X(1) = CoNord '              Nord, m
        X(2) = CoEst '               Est, m
        Select Case Datum
            Case 1
                If fuso = 32 Then
                    X(3) = 1500000
                    X(15) = -0.0602545835430175 'meridiano centrale del fuso riferito a Monte Mario [rad]
                ElseIf fuso = 33 Then
                    X(3) = 2520000
                    X(15) = 0.0444651715766421 'meridiano centrale del fuso riferito a Monte Mario [rad]
                End If
                EccQuadro = 0.006768170237622268
                CarA = 6399936.60823692
            Case 2
                X(15) = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'Conversione in radianti
                X(3) = 500000
                EccQuadro = 0.006768170237622268
                CarA = 6399936.60823692
            Case 3
                X(15) = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'Conversione in radianti
                X(3) = 500000
                EccQuadro = 0.006739496742285235
                CarA = 6399593.626005325
            Case 4
                X(15) = ((fuso - 1) * 6 - 180 + 3) * Math.PI / 180 'Conversione in radianti
                X(3) = 500000
                EccQuadro = E2sBess
                CarA = 6398786.847891161
        End Select
        ' Easting measured from the false easting.
        X(4) = X(2) - X(3)
        ' X(5) serves as a first latitude in radians derived from northing. The terms that follow
        ' evaluate the meridian arc at that latitude.
        X(5) = X(1) / 6363651.2449104
        X(6) = (0.9996 * CarA) / (Math.Sqrt(1 + EccQuadro * Math.Pow(Math.Cos(X(5)), 2)))
        X(7) = X(4) / X(6)
        T(9) = (Math.Sin(2 * X(5))) 'Aux antecedent accent
        T(10) = T(9) * Math.Pow(Math.Cos(X(5)), 2)
        T(11) = X(5) + T(9) / 2
        T(12) = (3 * T(11) + T(10)) / 4
        T(13) = ((5 * T(12)) + T(10) * Math.Pow(Math.Cos(X(5)), 2)) / 3
        T(14) = 3 / 4 * EccQuadro
        T(15) = 5 / 3 * Math.Pow(T(14), 2)
        T(16) = 35 / 27 * Math.Pow(T(14), 3)
        X(9) = (0.9996 * CarA * (X(5) - T(14) * T(11) + T(15) * T(12) - T(16) * T(13)))
        ' Northing that the arc at X(5) leaves unexplained, scaled to the same unit as X(7).
        X(8) = (X(1) - X(9)) / X(6)
        'Valutazione bigeodetiche
        X(10) = EccQuadro * Math.Pow(X(7), 2) * Math.Pow(Math.Cos(X(5)), 2) / 2
        X(11) = X(7) * (1 - X(10) / 3)
        X(12) = X(8) * (1 - X(10)) + X(5)
        X(13) = Math.Atan(Math.Sinh(X(11)) / Math.Cos(X(12)))
        X(14) = Math.Atan(Math.Cos(X(13)) * Math.Tan(X(12)))
        'Latitudine
        Latitudine = X(5) + (1 + EccQuadro * Math.Pow((Math.Cos(X(5))), 2) - 1.5 * EccQuadro * (Math.Sin(X(5))) * (Math.Cos(X(5))) * (X(14) - X(5))) * (X(14) - X(5))
        'Longitudine
        Longitudine = X(13) + X(15)
        ' Datum 1 longitudes come out relative to the Gauss-Boaga origin, so adding OrigSistGB
        ' restores the reference used by the forward method's input.
        If Datum = 1 Then
            'Conversione della longitudine riferita a Greenwich
            Longitudine += OrigSistGB
        End If
        X = Nothing
        T = Nothing
    End Sub
    ''' <summary>
    ''' Gets the zone from a longitude in radians. For example, 12 degrees gives Int(192/6) + 1 =
    ''' 33. Int floors, so -180 degrees gives 1, while +180 degrees gives 61 and returns 0.
    ''' </summary>
    Public Function DeterminaFuso(ByVal LongRad As Double) As Short
        'Estraggo il fuso UTM dalla longitudine angolo
        Dim ind As Short = Int(((LongRad * 180 / Math.PI) + 180) / 6) + 1
        If ind < 1 Or ind > 60 Then ind = 0
        Return ind
    End Function
    Public Function CaricaGrigliaEGM2008(ForceLoad As Boolean) As Boolean
        ' A loaded grid is recognised by a nonzero origin. With ForceLoad True the file is always
        ' read again.
        If ForceLoad = False AndAlso OrigLatEGM2008 <> 0.0 And OrigLongEGM2008 <> 0.0 Then
            Return True
        End If
        ' File layout: row count, column count, origin latitude, origin longitude, then one value
        ' per line, row by row.
        Dim PathFileGriglia As String = ThpResDir & "\Grids\grid_it.e08"
        Dim i, j As Short
        If Not IO.File.Exists(PathFileGriglia) Then
            MessageBox.Show("Non trovo la griglia del modello EGM2008, ripetere l'installazione del programma o dell'aggiornamento", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Using sr As New IO.StreamReader(PathFileGriglia, System.Text.Encoding.Default)
            i = Convert.ToInt16(sr.ReadLine)
            j = Convert.ToInt16(sr.ReadLine)
            ' ReDim(i, j) gives bounds 0..i and 0..j. Values fill only 1..i and 1..j, so row 0 and
            ' column 0 stay zero.
            ReDim GridEGM2008(i, j)
            ' Val always reads '.' as the decimal separator whatever the culture, and returns 0
            ' for text that is not numeric.
            OrigLatEGM2008 = Val(sr.ReadLine)
            OrigLongEGM2008 = Val(sr.ReadLine)
            ' Only the value loop is inside Try. Errors in the header lines, such as
            ' Convert.ToInt16 on bad text, reach the caller.
            Try
                For i = 1 To GridEGM2008.GetUpperBound(0)
                    For j = 1 To GridEGM2008.GetUpperBound(1)
                        GridEGM2008(i, j) = Val(sr.ReadLine)
                    Next
                Next
            Catch ex As Exception
                MessageBox.Show("La griglia del modello EGM2008 è corrotta o modificata, ripetere l'installazione del programma o dell'aggiornamento", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                sr.Dispose()
                Return False
            End Try
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Bilinear interpolation on the EGM2008 grid, with a fixed step of 0.0005817764173314432 rad
    ''' in both directions. CaricaGrigliaEGM2008 must have succeeded first. Outside the grid, the
    ''' result is 0 and OutGrid is True.
    ''' </summary>
    Public Function OndulazioneEGM2008(LatRad As Double, LongRad As Double, ByRef OutGrid As Boolean) As Single
        Dim i, j As Short
        Dim ind1, ind2 As Short
        ind1 = -1
        ind2 = -1
        'individuo gli indici corrispondenti alle coordinate che sono passate nella griglia della ondulazione
        For i = 1 To GridEGM2008.GetUpperBound(0) - 1
            If LatRad >= OrigLatEGM2008 + (i - 1) * 0.0005817764173314432 And LatRad < OrigLatEGM2008 + i * 0.0005817764173314432 Then
                ind1 = i
                Exit For
            End If
        Next
        For i = 1 To GridEGM2008.GetUpperBound(1) - 1
            If LongRad >= OrigLongEGM2008 + (i - 1) * 0.0005817764173314432 And LongRad < OrigLongEGM2008 + i * 0.0005817764173314432 Then
                ind2 = i
                Exit For
            End If
        Next
        If ind1 = -1 Or ind2 = -1 Then
            OndulazioneEGM2008 = 0.0
            OutGrid = True
            Exit Function
        End If
        'disegno il rettangolo contenente la coordinata nella griglia
        'prima calcolo i lati del rettangolo
        Dim DerY, DerX, CoefInc As Double
        ' The first index follows latitude and the second follows longitude. Together with
        ' CoefInc, these slopes make the result equal each of the four corner values exactly.
        DerY = (GridEGM2008(ind1, ind2 + 1) - GridEGM2008(ind1, ind2)) / 0.0005817764173314432
        DerX = (GridEGM2008(ind1 + 1, ind2) - GridEGM2008(ind1, ind2)) / 0.0005817764173314432
        CoefInc = (GridEGM2008(ind1 + 1, ind2 + 1) - GridEGM2008(ind1 + 1, ind2) - GridEGM2008(ind1, ind2 + 1) + GridEGM2008(ind1, ind2)) / (0.0005817764173314432 * 0.0005817764173314432)
        Dim TL As Double = GridEGM2008(ind1, ind2)
        ' At the lower-left corner both offsets are zero, so the result is TL.
        OndulazioneEGM2008 = DerY * (LongRad - (OrigLongEGM2008 + (ind2 - 1) * 0.0005817764173314432)) + DerX * (LatRad - (OrigLatEGM2008 + (ind1 - 1) * 0.0005817764173314432)) + CoefInc * (LongRad - (OrigLongEGM2008 + (ind2 - 1) * 0.0005817764173314432)) * (LatRad - (OrigLatEGM2008 + (ind1 - 1) * 0.0005817764173314432)) + TL
        OutGrid = False
    End Function
    ''' <summary>
    ''' Gaussian mean radius sqrt(N*M) at a latitude in radians. Datums 1 and 2 share the
    ''' International ellipsoid. Any other datum returns the fixed RSferaLoc.
    ''' </summary>
    Public Function RaggioSferaLoc(ByVal Lat As Double, ByVal Datum As Short) As Double
        Dim seno_f, nf, ro As Double
        seno_f = Math.Sin(Lat)
        Select Case Datum
            Case 1, 2
                AssiCurvatura(seno_f, SaInt, E2Int, nf, ro, 1.0F)
                Return Math.Sqrt(nf * ro)
            Case 3
                AssiCurvatura(seno_f, SaWgs84, E2Wgs84, nf, ro, 1.0F)
                Return Math.Sqrt(nf * ro)
            Case 4
                AssiCurvatura(seno_f, SaBess, E2Bess, nf, ro, 1.0F)
                Return Math.Sqrt(nf * ro)
            Case Else
                Return RSferaLoc
        End Select
    End Function
    ''' <summary>
    ''' Only the file name is passed in. The folder is always under
    ''' CommonApplicationData\DrasanexN\Grids\Geoids.
    ''' </summary>
    Public Function CaricaGeoideISG(FileGridGeoid As String, ForceLoad As Boolean) As Boolean
        If ForceLoad = False AndAlso OrigLatGeoid <> 0.0 And OrigLonGeoid <> 0.0 Then
            Return True
        End If
        FileGridGeoid = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Grids\Geoids\" & FileGridGeoid
        If Not IO.File.Exists(FileGridGeoid) Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Non trovo la griglia del geoide ", striLingua, "TabMsg") & FileGridGeoid, _
                            Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim geoidLatMin As Double = 0.0
        Dim geoidLatMax As Double = 0.0
        Dim geoidLonMin As Double = 0.0
        Dim geoidLonMax As Double = 0.0
        Dim geoidDeltaLat As Double = 0.0
        Dim geoidDeltaLon As Double = 0.0
        Dim geoidNRows As Integer = 0
        Dim geoidNCols As Integer = 0
        Dim geoidNoData As Double = 0.0
        Try
            Using reader As New IO.StreamReader(FileGridGeoid)
                ' Leggi l'intestazione (header) per ottenere i parametri della griglia
                Dim lineaHead As String = reader.ReadLine()
                ' Salta le righe fino all'inizio dell'intestazione (begin_of_head)
                While Not lineaHead Is Nothing AndAlso Not lineaHead.ToLower.Contains("begin_of_head")
                    lineaHead = reader.ReadLine()
                End While
                ' Leggi l'intestazione
                lineaHead = reader.ReadLine()
                ' Legge i parametri dell'intestazione fino a end_of_head
                While Not lineaHead Is Nothing AndAlso Not lineaHead.ToLower.Contains("end_of_head")
                    ' The key is the first 10 characters, trimmed and lowercased, so "lat min   =
                    ' 36.0" gives "lat min". A ':' is checked before '=', so a line containing
                    ' both is skipped as descriptive.
                    If lineaHead.Length >= 10 Then
                        Dim campo As String = lineaHead.Substring(0, 10).Trim.ToLower
                        If lineaHead.Contains(":") Then
                            'campi descrittivi del modello, non utilizzati
                            Dim valueModel As String = lineaHead.Split(":"c)(1).Trim()
                        ElseIf lineaHead.Contains("=") Then
                            Dim valueModel As String = lineaHead.Split("="c)(1).Trim()
                            Select Case campo
                                Case "lat min"
                                    ' Values are parsed with the invariant culture, and angles are
                                    ' converted from degrees to radians.
                                    geoidLatMin = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture) * Math.PI / 180 'Conversione in radianti
                                Case "lat max"
                                    geoidLatMax = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture) * Math.PI / 180 'Conversione in radianti
                                Case "lon min"
                                    geoidLonMin = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture) * Math.PI / 180 'Conversione in radianti
                                Case "lon max"
                                    geoidLonMax = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture) * Math.PI / 180 'Conversione in radianti
                                Case "delta lat"
                                    geoidDeltaLat = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture) * Math.PI / 180 'Conversione in radianti
                                Case "delta lon"
                                    geoidDeltaLon = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture) * Math.PI / 180 'Conversione in radianti
                                Case "nrows"
                                    geoidNRows = Integer.Parse(valueModel)
                                Case "ncols"
                                    geoidNCols = Integer.Parse(valueModel)
                                Case "nodata"
                                    geoidNoData = Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture)
                                Case "isg forma"
                                    ' The value is parsed only so that a non-numeric entry throws
                                    ' and the file is rejected.
                                    Double.Parse(valueModel, Globalization.CultureInfo.InvariantCulture)
                            End Select
                        End If
                    End If
                    ' Leggi la prossima riga nell'intestazione
                    lineaHead = reader.ReadLine()
                End While
                ' The origin is set half a step inside the minimum, treating values as cell
                ' centres. For example, with delta lat = 1/60 degree the first node sits 1/120
                ' degree above lat min.
                OrigLatGeoid = geoidLatMin + geoidDeltaLat * 0.5
                OrigLonGeoid = geoidLonMin + geoidDeltaLon * 0.5
                PassoLatGeoid = geoidDeltaLat
                PassoLonGeoid = geoidDeltaLon

                Dim TempGridGeoid(geoidNRows - 1, geoidNCols - 1) As Single
                For x As Integer = 0 To geoidNRows - 1
                    ' Leggi la riga dei dati del Geoide
                    Dim line As String = reader.ReadLine()
                    ' Salta le righe vuote
                    While line IsNot Nothing AndAlso line.Trim() = ""
                        line = reader.ReadLine()
                    End While
                    ' If the file has fewer rows than nrows, the remaining rows stay 0. Short rows
                    ' leave their missing columns at 0 too.
                    If line Is Nothing Then
                        ' Fine del file
                        Exit For
                    End If
                    Dim dataRow() As String = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    For y As Integer = 0 To geoidNCols - 1
                        ' Converti e memorizza il valore nella matrice
                        If y < dataRow.Length Then
                            Dim value As Single = Single.Parse(dataRow(y), Globalization.CultureInfo.InvariantCulture)
                            ' Nodata cells are stored as 0 and take part in interpolation as 0.
                            If value = geoidNoData Then
                                ' Sostituisci il valore "no data" con 0.0
                                TempGridGeoid(x, y) = 0.0
                            Else
                                TempGridGeoid(x, y) = value
                            End If
                        End If
                    Next
                Next
                ' Rows are reversed into a 1-based grid: row 1 gets the last row read. This makes
                ' the first index grow from OrigLatGeoid as OndulazioneGeoideGenerico expects.
                ReDim GridGeoid(geoidNRows, geoidNCols)
                For x As Integer = 1 To geoidNRows
                    Dim z As Integer = geoidNRows - x
                    For y As Integer = 1 To geoidNCols
                        GridGeoid(x, y) = TempGridGeoid(z, y - 1)
                    Next
                Next
            End Using
            Return True
        Catch ex As Exception
            OrigLatGeoid = 0.0
            OrigLonGeoid = 0.0
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("La griglia del geoide risulta non conforme alle specifiche. Impossibile procedere con il caricamento", striLingua, "TabMsg"),
                            Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same interpolation as OndulazioneEGM2008, but with steps and origin read from the ISG
    ''' header. CaricaGeoideISG must have succeeded first.
    ''' </summary>
    Public Function OndulazioneGeoideGenerico(LatRad As Double, LongRad As Double, ByRef OutGrid As Boolean) As Single
        Dim i, j As Short
        Dim ind1, ind2 As Short
        ind1 = -1
        ind2 = -1
        'individuo gli indici corrispondenti alle coordinate passate con quelli della griglia a disposizione
        For i = 1 To GridGeoid.GetUpperBound(0) - 1
            If LatRad >= OrigLatGeoid + (i - 1) * PassoLatGeoid And LatRad < OrigLatGeoid + i * PassoLatGeoid Then
                ind1 = i
                Exit For
            End If
        Next
        For i = 1 To GridGeoid.GetUpperBound(1) - 1
            If LongRad >= OrigLonGeoid + (i - 1) * PassoLonGeoid And LongRad < OrigLonGeoid + i * PassoLonGeoid Then
                ind2 = i
                Exit For
            End If
        Next
        If ind1 = -1 Or ind2 = -1 Then
            OndulazioneGeoideGenerico = 0.0
            OutGrid = True
            Exit Function
        End If
        'disegno il rettangolo contenente la coordinata nella griglia
        'prima calcolo i lati del rettangolo
        Dim DerY, DerX, CoefInc As Double
        DerY = (GridGeoid(ind1, ind2 + 1) - GridGeoid(ind1, ind2)) / PassoLonGeoid
        DerX = (GridGeoid(ind1 + 1, ind2) - GridGeoid(ind1, ind2)) / PassoLatGeoid
        CoefInc = (GridGeoid(ind1 + 1, ind2 + 1) - GridGeoid(ind1 + 1, ind2) - GridGeoid(ind1, ind2 + 1) + GridGeoid(ind1, ind2)) / (PassoLatGeoid * PassoLonGeoid)
        Dim TL As Double = GridGeoid(ind1, ind2)
        OndulazioneGeoideGenerico = DerY * (LongRad - (OrigLonGeoid + (ind2 - 1) * PassoLonGeoid)) + DerX * (LatRad - (OrigLatGeoid + (ind1 - 1) * PassoLatGeoid)) + CoefInc * (LongRad - (OrigLonGeoid + (ind2 - 1) * PassoLonGeoid)) * (LatRad - (OrigLatGeoid + (ind1 - 1) * PassoLatGeoid)) + TL
        OutGrid = False
    End Function
    ''' <summary>
    ''' Prime-vertical radius N; it equals a at the equator. Datums other than 1 to 4 give 0.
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
    Public Sub GeocentricheToGeografiche(ByVal CoX As Double, ByVal CoY As Double, ByVal CoZ As Double, ByVal Datum As Int16, ByRef Latit As Double, ByRef Longit As Double, ByRef h_ell As Double)
        Dim p01 As Double = Math.Sqrt(CoX * CoX + CoY * CoY)
        ' On the polar axis the longitude is undefined and p01 / cos would fail, so every output
        ' is set to 0.
        If p01 = 0 Then
            Latit = 0
            Longit = 0
            h_ell = 0
            Return
        End If
        Dim a, b As Double
        Select Case Datum
            Case 1, 2
                a = SaInt : b = SbInt
            Case 3
                a = SaWgs84 : b = SbWgs84
            Case 4
                a = SaBess : b = SbBess
        End Select
        ' rho is the reduced latitude; the latitude then comes in one closed-form step, without
        ' iteration.
        Dim rho As Double = Math.Atan((CoZ * a) / (p01 * b))
        Dim e2p As Double = (a ^ 2 - b ^ 2) / (b ^ 2)
        Dim rRiduz1 As Double = (a ^ 2 - b ^ 2) / (a ^ 2)
        Latit = Math.Atan((CoZ + e2p * b * (Math.Sin(rho) ^ 3)) / (p01 - rRiduz1 * a * (Math.Cos(rho) ^ 3)))
        ' The half-angle form returns the longitude over the full circle without quadrant tests.
        Longit = 2 * Math.Atan(CoY / (CoX + p01))
        h_ell = p01 / Math.Cos(Latit) - GranNormale(Latit, Datum)
    End Sub
    Public Sub GeograficheToGeocentriche(ByVal LatRad As Double, ByVal LongRad As Double, ByVal h_ell As Double, ByVal Datum As Int16, ByRef CoX As Double, ByRef CoY As Double, ByRef CoZ As Double)
        Dim nFi As Double = GranNormale(LatRad, Datum) 'raggio della grande normale
        CoX = (nFi + h_ell) * Math.Cos(LatRad) * Math.Cos(LongRad)
        CoY = (nFi + h_ell) * Math.Cos(LatRad) * Math.Sin(LongRad)
        ' Z uses N(1-e²) rather than N, because the normal meets the polar axis away from the centre.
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
    ''' Sexagesimal text such as 45°30'15.5" (also with ’ ′ marks, "," decimals, a leading "-") to
    ''' radians. Text without degree, minute and second fields gives 0.
    ''' </summary>
    Public Function DegToRad(ByVal StriAng As String) As Double
        ' The sign is taken only from a leading "-", so "-0°30'" still comes out negative.
        Dim flg_Segno As Boolean = StriAng.StartsWith("-")
        ' Degree and minute marks become "|" separators, so "45°30'15""" becomes "45|30|15".
        StriAng = StriAng.Replace("°", "|").Replace("'", "|").Replace("""", "").Replace("-", "").Replace(",", ".").Replace("’", "|").Replace("′", "|").Trim()
        If StriAng.StartsWith("|") Then StriAng = "0" & StriAng
        ' Exactly three parts are needed: "45°30'" still works because the trailing "|" gives an
        ' empty third part that Val reads as 0; "45°" gives two parts and returns 0.
        Dim StrEstr() As String = StriAng.Split({"|"}, StringSplitOptions.None)
        ' The degrees go into an Int16, so a degree field above 32700 would overflow.
        If Val(StrEstr(0).Trim()) > 32700 Then Return 0
        If StrEstr.Length = 3 Then
            Dim GG As Int16 = CInt(StrEstr(0).Trim())
            Dim rad As Double = (GG + Val(StrEstr(1).Trim()) / 60 + Val(StrEstr(2).Trim()) / 3600) * Math.PI / 180
            If flg_Segno Then rad *= -1
            Return rad
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Radians to sexagesimal text that DegToRad reads back: a leading "-" when negative, whole
    ''' degrees, minutes and seconds with Prec decimals, e.g. 45°30'15.50" for Prec 2.
    ''' </summary>
    Public Function RadToDeg(ByVal AngRad As Double, ByVal Prec As Short) As String
        Dim Segno As String = If(AngRad < 0, "-", "")
        Dim Sec As Double = Math.Round(Math.Abs(AngRad) * 180 / Math.PI * 3600, Prec)
        Dim GG As Long = CLng(Math.Floor(Sec / 3600))
        Sec -= GG * 3600
        Dim MM As Long = CLng(Math.Floor(Sec / 60))
        Sec = Math.Round(Sec - MM * 60, Prec)
        Return Segno & GG & "°" & MM & "'" & Sec.ToString("F" & Prec, Globalization.CultureInfo.InvariantCulture) & """"
    End Function
    'Funzione che calcola gli assi di curvatura del mondo rappresentato
    Private Sub AssiCurvatura(ByVal sn As Double,
                            ByVal semi_asse As Double,
                            ByVal param As Double,
                            ByRef nf As Double,
                            ByRef ro As Double,
                            ByVal cm As Single)
        Dim w As Double = Math.Sqrt(1.0 - param * Math.Pow(sn, 2))
        nf = semi_asse * cm / w   ' raggio di curvatura verticale
        ro = semi_asse * cm * (1.0 - param) / Math.Pow(w, 3) ' raggio di curvatura meridiana
    End Sub
End Class
