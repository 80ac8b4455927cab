' Import helpers that work on the form's shared Libretto arrays: BOM-based encoding detection,
' removal of duplicate control points and GPS measurements, lookup or creation of stations,
' azimuth and side-of-line tests, normalisation of a matrix string, and field splitting into the
' shared StrEstr array. The Libretto arrays are used from index 1, with slot 0 left aside; each
' removal blanks names first, then shifts the kept entries down and trims with ReDim Preserve.
' EliminaMisureGpsDoppie reads LibGPS, so LibGPS must be filled before it runs.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports Config
Imports MediaDevices
Imports XPadUtils

Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

#Region "Dichiarazione Variabili"


#End Region

#Region "Funzioni varie"
#End Region

    ''' <summary>
    ''' Reads the whole file to inspect only its leading bytes, and falls back to Encoding.Default
    ''' when no known preamble matches.
    ''' </summary>
    Private Function GetFileEncoding(filePath As String) As Encoding
        ' Leggi i bytes del file per vedere se contiene una BOM (Byte Order Mark)
        Dim bom As Byte() = File.ReadAllBytes(filePath)

        ' Verifica la BOM
        Dim encRilevato As Encoding = DetectEncodingFromBom(bom)

        ' Se non è stata rilevata una BOM, restituisce l'encoding predefinito
        If encRilevato Is Nothing Then
            Return Encoding.Default
        End If

        Return encRilevato
    End Function

    ''' <summary>
    ''' Walks Encoding.GetEncodings in its returned order and returns the first encoding whose
    ''' non-empty preamble is a prefix of data, or Nothing. Where one preamble begins another
    ''' (UTF-16 LE FF FE and UTF-32 LE FF FE 00 00), that enumeration order decides the result.
    ''' </summary>
    Private Function DetectEncodingFromBom(data As Byte()) As Encoding
        ' Controlla se il file ha una BOM per identificare l'encoding
        Dim encTrovato As System.Text.Encoding = Nothing

        ' Otteniamo tutti gli encoding supportati
        Dim encodingInfos As EncodingInfo() = Encoding.GetEncodings()

        ' Verifica delle BOM per gli encoding conosciuti
        For Each encInfoObj As EncodingInfo In encodingInfos
            Dim enc As Encoding = encInfoObj.GetEncoding()
            Dim preamble As Byte() = enc.GetPreamble()
            Dim isMatch As Boolean = True

            ' Confronta i primi bytes del file con la BOM dell'encoding
            If preamble.Length > 0 And preamble.Length <= data.Length Then
                For i As Integer = 0 To preamble.Length - 1
                    If preamble(i) <> data(i) Then
                        isMatch = False
                        Exit For
                    End If
                Next
            Else
                isMatch = False
            End If

            ' Se è una BOM riconosciuta, restituiamo l'encoding corrispondente
            If isMatch Then
                encTrovato = enc
                Exit For
            End If
        Next

        Return encTrovato
    End Function

    ''' <summary>
    ''' Keeps the first occurrence of each NomePto (case-sensitive) and drops later ones. Example:
    ''' names A,B,A,C at 1..4 become A,B,"",C, then A,B,C with upper bound 3. Entries that already
    ''' had an empty name are dropped too.
    ''' </summary>
    Private Sub EliminaInquadramentiDoppi()
        Dim num_punti_inquad, m, n As Short

        ' The outer loop stops one before the last index, because the inner loop always compares
        ' against higher indices.
        num_punti_inquad = Libretto.Inquadramenti.GetUpperBound(0) - 1
        For m = 1 To num_punti_inquad
            For n = m + 1 To Libretto.Inquadramenti.GetUpperBound(0)
                If Libretto.Inquadramenti(m).NomePto = Libretto.Inquadramenti(n).NomePto Then
                    Libretto.Inquadramenti(n).NomePto = ""

                End If
            Next
        Next
        ' Compaction: n is the next free slot, so kept entries move down in their original order.
        n = 0
        For m = 1 To Libretto.Inquadramenti.GetUpperBound(0)
            If Libretto.Inquadramenti(m).NomePto <> "" Then
                n = n + 1
                Libretto.Inquadramenti(n) = Libretto.Inquadramenti(m)
            End If
        Next
        ReDim Preserve Libretto.Inquadramenti(n)
    End Sub

    ''' <summary>
    ''' Converts the three named points (matched case-insensitively, last match wins) from
    ''' LibLatLong to UTM, each in its own zone. It then compares the azimuth pto1→ptoRil with
    ''' pto1→pto2. The result is 50 when ptoRil lies clockwise by more than 0 and at most π, and -50
    ''' otherwise. Example: Az1=0, Az2=π/2 gives dAz=π/2 and so 50; Az2=3π/2 gives -50.
    ''' </summary>
    Private Function AngCorrInterXpad(ByVal pto1 As String, ByVal pto2 As String, ByVal ptoRil As String, ByVal fGPS As CalcGPS) As Short
        Dim Coord1, Coord2, CoordRil As Co3D
        Dim i As Short, fuso As Short
        Dim dx, dy, Az1, Az2 As Double


        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)

            If Libretto.LibLatLong(i).NomePtoRil.ToUpper = pto1.ToUpper Then
                fuso = fGPS.DeterminaFuso(Libretto.LibLatLong(i).LongPtoRil)
                fGPS.GeograficheToUTM(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, Coord1.x, Coord1.y, 3, fuso)
            End If

            If Libretto.LibLatLong(i).NomePtoRil.ToUpper = pto2.ToUpper Then
                fuso = fGPS.DeterminaFuso(Libretto.LibLatLong(i).LongPtoRil)
                fGPS.GeograficheToUTM(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, Coord2.x, Coord2.y, 3, fuso)
            End If

            If Libretto.LibLatLong(i).NomePtoRil.ToUpper = ptoRil.ToUpper Then
                fuso = fGPS.DeterminaFuso(Libretto.LibLatLong(i).LongPtoRil)
                fGPS.GeograficheToUTM(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, CoordRil.x, CoordRil.y, 3, fuso)
            End If
        Next

        dx = Coord2.x - Coord1.x : dy = Coord2.y - Coord1.y
        Azimut(dx, dy, Az1)

        dx = CoordRil.x - Coord1.x : dy = CoordRil.y - Coord1.y
        Azimut(dx, dy, Az2)

        Dim dAz As Double = Az2 - Az1
        ' Brings the difference into [0, 2π) so that one comparison with π decides the side.
        If dAz < 0 Then dAz = dAz + 2 * Math.PI
        ' Collinear points in the same direction (dAz exactly 0) are treated like the
        ' counter-clockwise side.
        If dAz = 0 Then
            AngCorrInterXpad = -50
        Else
            If dAz > Math.PI Then
                AngCorrInterXpad = -50
            Else
                AngCorrInterXpad = 50
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns True on the first case-insensitive station match and sets the station index and its
    ''' last point index; on no match it returns False and leaves both ByRef values unchanged.
    ''' </summary>
    Private Function CercaStazioneGPS(ByVal NomeStaz As String, ByRef staz_attiva_gps As Short, ByRef num_punto_gps As Short) As Boolean
        Dim i, s As Short



        For i = 1 To Libretto.LibGPS.GetUpperBound(0)

            If Libretto.LibGPS(i).NomeStaz.ToUpper = NomeStaz.ToUpper Then

                staz_attiva_gps = i
                num_punto_gps = Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                CercaStazioneGPS = True
                Exit Function
            End If
        Next


        CercaStazioneGPS = False

    End Function

    ''' <summary>
    ''' Finds a station by name, case-insensitively, or appends one at staz_attiva + 1, so on entry
    ''' staz_attiva must hold the current last index or ReDim Preserve will cut or gap the array. A
    ''' new station gets height 0 and the description "Stz", unless LibXYZ has a point with exactly
    ''' the same name (case-sensitive here).
    ''' </summary>
    Private Sub CercaCreaStazioneCele(ByVal NomeStaz As String, ByRef staz_attiva As Short, ByRef num_punto As Short)
        Dim i, j As Integer

        For i = 1 To Libretto.LibStaz.GetUpperBound(0)
            With Libretto.LibStaz(i)
                If .NomeStaz.ToUpper = NomeStaz.ToUpper Then
                    staz_attiva = i
                    num_punto = .NomePtoRil.GetUpperBound(0)
                    Exit Sub
                End If
            End With
        Next
        staz_attiva = staz_attiva + 1
        num_punto = 0
        ReDim Preserve Libretto.LibStaz(staz_attiva)
        ' The point list is sized to slot 0 only, so num_punto = 0 means the station has no points
        ' yet.
        ReDim Preserve Libretto.LibStaz(staz_attiva).NomePtoRil(num_punto)

        Libretto.LibStaz(staz_attiva).NomeStaz = NomeStaz
        Libretto.LibStaz(staz_attiva).HStaz = 0
        Libretto.LibStaz(staz_attiva).DescrStaz = "Stz"
        If Libretto.LibXYZ.GetUpperBound(0) > 0 Then
            For j = 1 To Libretto.LibXYZ.GetUpperBound(0)
                If Libretto.LibXYZ(j).NomePtoRil = NomeStaz Then
                    Libretto.LibStaz(staz_attiva).DescrStaz = Libretto.LibXYZ(j).DescrPtoRil
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Gives the azimuth clockwise from +y toward +x in [0, 2π). Example: dx=1, dy=-1 gives
    ''' atan(-1) = -π/4, plus π gives 3π/4; dx=-1, dy=1 gives -π/4 + 2π = 7π/4.
    ''' </summary>
    Private Sub Azimut(ByVal dx As Double, ByVal dy As Double, ByRef az As Double)

        Dim alfa As Double

        ' dy = 0 is handled apart to avoid dividing by zero; coincident points give 0.
        If dy = 0 Then
            If dx > 0 Then az = Math.PI / 2
            If dx < 0 Then az = 3 * Math.PI / 2
            If dx = 0 Then az = 0
            Exit Sub
        End If

        alfa = Math.Atan(dx / dy)

        az = alfa
        ' Atan only covers (-π/2, π/2), so southward vectors are turned by π.
        If dy < 0 Then az = az + Math.PI
        If az < 0 Then
            az = az + 2 * Math.PI

        End If
    End Sub
    ''' <summary>
    ''' Normalises a comma-separated six-value string. Six values are each passed through
    ''' MyOutFormat with nine decimals. Seven values have the first six multiplied by the seventh
    ''' first, so "1,2,3,4,5,6,0.5" yields 0.5,1,1.5,2,2.5,3. Any other count resets the string to
    ''' six zeros.
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)
        Dim SepMatr() As String = {","}
        Dim TxtMatr() As String = Matrice.Split(SepMatr, StringSplitOptions.None)

        If Matrice = "0,0,0,0,0,0" Then Exit Sub
        Dim NumSep As Short
        Try
            NumSep = TxtMatr.GetUpperBound(0) + 1
        Catch ex As Exception
            NumSep = 0
            Matrice = "0,0,0,0,0,0"
            Exit Sub
        End Try


        If NumSep < 6 Or NumSep > 7 Then
            Matrice = "0,0,0,0,0,0"
            Exit Sub
        End If

        If NumSep = 7 Then
            ' Val accepts only a period as decimal mark, so a comma from a culture-formatted
            ' product is turned into a period before it is parsed again.
            TxtMatr(0) = Convert.ToString(Val(TxtMatr(0)) * Val(TxtMatr(6))).Replace(",", ".")
            TxtMatr(1) = Convert.ToString(Val(TxtMatr(1)) * Val(TxtMatr(6))).Replace(",", ".")
            TxtMatr(2) = Convert.ToString(Val(TxtMatr(2)) * Val(TxtMatr(6))).Replace(",", ".")
            TxtMatr(3) = Convert.ToString(Val(TxtMatr(3)) * Val(TxtMatr(6))).Replace(",", ".")
            TxtMatr(4) = Convert.ToString(Val(TxtMatr(4)) * Val(TxtMatr(6))).Replace(",", ".")
            TxtMatr(5) = Convert.ToString(Val(TxtMatr(5)) * Val(TxtMatr(6))).Replace(",", ".")
            Matrice = MyOutFormat(Val(TxtMatr(0)), "0.000000000", 0) + "," +
                MyOutFormat(Val(TxtMatr(1)), "0.000000000", 0) + "," +
                MyOutFormat(Val(TxtMatr(2)), "0.000000000", 0) + "," +
                MyOutFormat(Val(TxtMatr(3)), "0.000000000", 0) + "," +
                MyOutFormat(Val(TxtMatr(4)), "0.000000000", 0) + "," +
                MyOutFormat(Val(TxtMatr(5)), "0.000000000", 0)

            Exit Sub
        End If

        If NumSep = 6 Then
            Dim n As Short = 0
            Do
                TxtMatr(n) = TxtMatr(n).Replace(",", ".")
                n = n + 1
            Loop Until n > 5
            Matrice = MyOutFormat(Val(TxtMatr(0)), "0.000000000", 0) + "," +
               MyOutFormat(Val(TxtMatr(1)), "0.000000000", 0) + "," +
               MyOutFormat(Val(TxtMatr(2)), "0.000000000", 0) + "," +
               MyOutFormat(Val(TxtMatr(3)), "0.000000000", 0) + "," +
               MyOutFormat(Val(TxtMatr(4)), "0.000000000", 0) + "," +
               MyOutFormat(Val(TxtMatr(5)), "0.000000000", 0)
        End If

    End Sub

    ''' <summary>
    ''' Splits StriTot on cr into the shared StrEstr. When there are fewer than ne fields, it pads
    ''' with "" up to ne and returns ne; otherwise it returns the real count, which can exceed ne.
    ''' Example: "a;b" with ne=4 gives {"a","b","",""} and 4. Either way, indices 0..ne-1 can be
    ''' read safely.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short
        Dim StrSep() As String = {cr}
        StrEstr = StriTot.Split(StrSep, StringSplitOptions.None)
        Dim ng As Short
        Try
            ng = StrEstr.GetUpperBound(0) + 1
            If ne > ng Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For n As Short = 0 To ne - 1
                    If IsNothing(StrEstr(n)) Then StrEstr(n) = ""
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If
        Catch ex As Exception
            estrai = 0
        End Try


    End Function
    ''' <summary>
    ''' Drops LibLatLong points whose name already appears as a station or measured point in LibGPS,
    ''' then compacts and trims the array as above.
    ''' </summary>
    Private Sub EliminaMisureGpsDoppie()
        Dim m, n As Short

        For m = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If PuntoBaselinePresente(Libretto.LibLatLong(m).NomePtoRil) Then
                Libretto.LibLatLong(m).NomePtoRil = ""
            End If

        Next

        n = 0
        For m = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(m).NomePtoRil <> "" Then
                n = n + 1
                Libretto.LibLatLong(n) = Libretto.LibLatLong(m)
            End If
        Next

        ReDim Preserve Libretto.LibLatLong(n)
    End Sub

    ''' <summary>
    ''' Matches case-insensitively; a station with an empty name is skipped together with all of its
    ''' points.
    ''' </summary>
    Private Function PuntoBaselinePresente(ByVal NomeP As String) As Boolean
        Dim s, p As Short


        For s = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(s).NomeStaz <> "" Then
                If Libretto.LibGPS(s).NomeStaz.ToUpper = NomeP.ToUpper Then Return True

                For p = 1 To Libretto.LibGPS(s).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(s).NomePtoRil(p).ToUpper = NomeP.ToUpper Then Return True
                Next

            End If
        Next


        Return False
    End Function
End Class
