' Reads a Trimble dc field file one line at a time and fills the shared Libretto collections with
' total-station stations and their observations, GPS baselines, lat/long points, XYZ points and
' control points. The first two characters of each line pick the record type, and the fields are
' cut out with Mid at fixed 16-character columns. Some records carry values forward to later ones:
' the prism height and constant (77), the antenna heights (57, E2), the current GPS base (73), and
' idMsg, which decides whether the matrix and DOP records (59, 62, C6) go to the last GPS
' measurement or to the last lat/long point. After the loop the title is set and, if anything was
' imported, the post-processing routines run.
Imports System.IO
Imports CogoUtils.CalcoloCoordinate
Imports Utility
Imports Language.Lingue

Partial Public Class ThImport
    Inherits Form


    ''' <summary>
    ''' Returns True only when the whole file is read without an exception and at least one station,
    ''' GPS base, level, lat/long or XYZ entry was created. Otherwise it shows a message box and
    ''' returns False.
    ''' </summary>
    Private Function Importa_Trimble_dcv6(ByVal FileStrum As String) As Boolean
        Dim Colonne() As Single = New Single(6) {}
        Dim Riuscita As Boolean
        ' Counters for the Libretto arrays; each one is also the index of the last entry added.
        ' xGps is the current base index returned by idBaseGps, and xMis is the measurement index
        ' inside that base.
        Dim x, xMis, xGps, xLivell, xLatLong, xXYZ, xInq As Short
        ' y is the observation index inside the current station, reset by each E0 or 02 record;
        ' idx receives the match found by TrovaXYZ.
        Dim i, y, idx As Short
        Dim ris, zz As Long
        Dim R1, r2, r3 As Double
        Dim repGrb As Boolean = False
        ' Extra antenna height read from E2 records, added to hant for every later GPS point and
        ' measurement.
        Dim hant2 As Single = 0
        ' Set by the last 77 record and applied to every later D9 or 79 observation. Before any
        ' 77, both are 0, so no prism height or constant is added.
        Dim hPrisma, costPrisma As Single
        Dim Separaz As String = vbTab
        Dim CalcolaGeocentrico As New CalcGPS
        Dim riga As String
        Dim stri As String
        Dim campo, TitLav, strec, strt As String
        Dim txt As Single
        ' Overwritten by the 00 record and passed to TrasformaAngoloCent for every zenith and
        ' azimuth.
        Dim TipoCodice As Short = 2 ' 0 senza codici - 1 codici veloci - 2 codici numerici
        x = 0
        xGps = 0
        xLivell = 0
        xLatLong = 0
        xXYZ = 0
        xInq = 0
        ' Every array restarts with only slot 0, which stays unused; real entries start at index
        ' 1, so a counter of 0 means nothing of that kind was read.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Dim idMsg As Short = 0
        TitLav = "Trimble formato dc"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        ' GetFileEncoding chooses the encoding used to read the file.
        Dim objReader As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim hant As Single = 0


        Dim MsgIni As Boolean = False

        TipoCodice = 2


        Try
            Do While objReader.EndOfStream = False
                riga = objReader.ReadLine
                ' Lines of two characters or fewer are skipped, so Substring(0, 2) always has a
                ' record code to read.
                If riga.Length > 2 Then
                    Select Case riga.Substring(0, 2)
                        Case "00"
                            ' Character 41 of the 00 record gives the code format. A non-numeric
                            ' character makes CType throw, which ends the import through the Catch
                            ' block.
                            campo = Mid(riga, 41, 1)
                            TipoCodice = CType(campo, Integer)
                            ' Values above 2 are clamped to 2, the highest format the later angle
                            ' conversion is given.
                            If TipoCodice > 2 Then TipoCodice = 2

                        Case "69"

                            ' XYZ records are kept only when OpAgg2 is checked. The field at
                            ' column 21 goes to y and the field at column 37 goes to x.
                            If OpAgg2.Checked = True Then

                                xXYZ = xXYZ + 1
                                ReDim Preserve Libretto.LibXYZ(xXYZ)
                                Libretto.LibXYZ(xXYZ).PosPtoRil.x = Val(Trim(Mid(riga, 37, 16)))
                                Libretto.LibXYZ(xXYZ).PosPtoRil.y = Val(Trim(Mid(riga, 21, 16)))
                                Libretto.LibXYZ(xXYZ).PosPtoRil.z = Val(Trim(Mid(riga, 53, 16)))
                                Libretto.LibXYZ(xXYZ).NomePtoRil = Trim(Mid(riga, 5, 16))
                                Libretto.LibXYZ(xXYZ).DescrPtoRil = Trim(Mid(riga, 69, 16))
                                Libretto.LibXYZ(xXYZ).CodePtoRil = Trim(Mid(riga, 69, 16)).ToUpper

                            End If

                        ' Opens a new station; later D9 and 79 observations attach to it because y
                        ' restarts at 0.
                        Case "E0"
                            x = x + 1
                            y = 0
                            ReDim Preserve Libretto.LibStaz(x)
                            ' Only the name array is reset here. The other observation arrays of a
                            ' new station entry are created by the ReDim Preserve calls in the D9
                            ' and 79 branches.
                            ReDim Preserve Libretto.LibStaz(x).NomePtoRil(y)
                            campo = Trim(Mid(riga, 5, 16))
                            ' Val reads the number and Str drops leading zeros, so "007" becomes
                            ' "7". Names that are not wholly numeric, or "0", are kept as text in
                            ' upper case. Str pads positive numbers with a space, hence the Trim.
                            ris = Val(campo)
                            If ris = 0 OrElse Not IsNumeric(campo) Then
                                campo = UCase(campo)
                            Else
                                campo = Trim(Str(ris))
                            End If
                            Libretto.LibStaz(x).NomeStaz = campo
                            Libretto.LibStaz(x).DescrStaz = "Stazione"
                            campo = Mid(riga, 21, 16)

                            ' A blank instrument height field is stored as 0.
                            If Trim(campo) = "" Then campo = "0.00"
                            Libretto.LibStaz(x).HStaz = Val(campo)

                        ' Same as E0, except the description comes from column 85 (default
                        ' "Stazione") and the height from column 69.
                        Case "02"
                            x = x + 1
                            y = 0
                            ReDim Preserve Libretto.LibStaz(x)
                            ReDim Preserve Libretto.LibStaz(x).NomePtoRil(y)
                            campo = Trim(Mid(riga, 5, 16))
                            ris = Val(campo)
                            If ris = 0 OrElse Not IsNumeric(campo) Then
                                campo = UCase(campo)
                            Else
                                campo = Trim(Str(ris))
                            End If
                            Libretto.LibStaz(x).NomeStaz = campo
                            campo = Mid(riga, 85, 16).Trim
                            If campo = "" Then campo = "Stazione"
                            Libretto.LibStaz(x).DescrStaz = campo
                            campo = Mid(riga, 69, 16)

                            If Trim(campo) = "" Then campo = "0.00"
                            Libretto.LibStaz(x).HStaz = Val(campo)

                        Case "77"

                            campo = Trim(Mid(riga, 5, 16))
                            ' Prism height from column 5; the constant from column 21 is divided
                            ' by 1000, so a field of 30 becomes 0.03.
                            hPrisma = Val(campo)

                            campo = Trim(Mid(riga, 21, 16))
                            costPrisma = Val(campo)
                            costPrisma = costPrisma / 1000

                        Case "D9"

                            ' Observations that arrive before any station record are dropped,
                            ' because x is still 0.
                            If x > 0 Then
                                y = y + 1
                                ReDim Preserve Libretto.LibStaz(x).NomePtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).AzimPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).ZenPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).HPrPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).DistPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).DescrPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).CodePtoRil(y)
                                campo = Trim(Mid(riga, 21, 16))
                                ris = Val(campo)
                                If ris = 0 OrElse Not IsNumeric(campo) Then
                                    campo = UCase(campo)
                                Else
                                    campo = Trim(Str(ris))
                                End If
                                Libretto.LibStaz(x).NomePtoRil(y) = campo
                                campo = Mid(riga, 37, 16)
                                ' The prism constant is added to the slope distance, e.g. 125.400
                                ' + 0.03 = 125.430.
                                Libretto.LibStaz(x).DistPtoRil(y) = Val(campo) + costPrisma
                                campo = Mid(riga, 53, 16)
                                Libretto.LibStaz(x).ZenPtoRil(y) = Val(campo)
                                ' Called with the stored zenith and the format from the 00 record;
                                ' the azimuth below is handled the same way.
                                TrasformaAngoloCent(Libretto.LibStaz(x).ZenPtoRil(y), TipoCodice)
                                campo = Mid(riga, 69, 16)
                                Libretto.LibStaz(x).AzimPtoRil(y) = Val(campo)
                                TrasformaAngoloCent(Libretto.LibStaz(x).AzimPtoRil(y), TipoCodice)
                                campo = Mid(riga, 85, 16)
                                campo = Trim(campo)
                                ' A blank description becomes "nn", and the code is the upper-case
                                ' copy of the description.
                                If campo = "" Then campo = "nn"
                                Libretto.LibStaz(x).DescrPtoRil(y) = campo
                                Libretto.LibStaz(x).CodePtoRil(y) = campo.ToUpper
                                Libretto.LibStaz(x).HPrPtoRil(y) = hPrisma
                            End If

                        ' Parsed exactly like D9, with the same columns and the same prism values.
                        Case "79"

                            If x > 0 Then
                                y = y + 1
                                ReDim Preserve Libretto.LibStaz(x).NomePtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).AzimPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).ZenPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).HPrPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).DistPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).DescrPtoRil(y)
                                ReDim Preserve Libretto.LibStaz(x).CodePtoRil(y)
                                campo = Trim(Mid(riga, 21, 16))
                                ris = Val(campo)
                                If ris = 0 OrElse Not IsNumeric(campo) Then
                                    campo = UCase(campo)
                                Else
                                    campo = Trim(Str(ris))
                                End If
                                Libretto.LibStaz(x).NomePtoRil(y) = campo
                                campo = Mid(riga, 37, 16)
                                Libretto.LibStaz(x).DistPtoRil(y) = Val(campo) + costPrisma
                                campo = Mid(riga, 53, 16)
                                Libretto.LibStaz(x).ZenPtoRil(y) = Val(campo)
                                TrasformaAngoloCent(Libretto.LibStaz(x).ZenPtoRil(y), TipoCodice)
                                campo = Mid(riga, 69, 16)
                                Libretto.LibStaz(x).AzimPtoRil(y) = Val(campo)
                                TrasformaAngoloCent(Libretto.LibStaz(x).AzimPtoRil(y), TipoCodice)
                                campo = Mid(riga, 85, 16)
                                campo = Trim(campo)
                                If campo = "" Then campo = "nn"
                                Libretto.LibStaz(x).DescrPtoRil(y) = campo
                                Libretto.LibStaz(x).CodePtoRil(y) = campo.ToUpper
                                Libretto.LibStaz(x).HPrPtoRil(y) = hPrisma
                            End If


                        Case "95"
                            campo = Trim(Mid(riga, 5, 16))
                            ' A blank title field leaves TitLav unchanged, so the last non-blank
                            ' 95 record sets the title.
                            If campo = "" Then Continue Do
                            TitLav = campo

                        Case "66"

                            ' Lat/long point. The degrees read at columns 21 and 37 are converted
                            ' to radians below, e.g. 45 becomes about 0.7854.
                            xLatLong = xLatLong + 1
                            ReDim Preserve Libretto.LibLatLong(xLatLong)
                            Libretto.LibLatLong(xLatLong).NomePtoRil = Trim(Mid(riga, 5, 16))
                            Libretto.LibLatLong(xLatLong).LatPtoRil = Val(Mid(riga, 21, 16))
                            Libretto.LibLatLong(xLatLong).LongPtoRil = Val(Mid(riga, 37, 16))
                            Libretto.LibLatLong(xLatLong).HEllPtoRil = Val(Mid(riga, 53, 16))
                            ' The antenna height is the sum of the last 57 and E2 values at the
                            ' time this record is read.
                            Libretto.LibLatLong(xLatLong).HAnt = hant + hant2
                            Libretto.LibLatLong(xLatLong).DescrPtoRil = Trim(Mid(riga, 69, 16))
                            Libretto.LibLatLong(xLatLong).CodePtoRil = Trim(Mid(riga, 69, 16)).ToUpper
                            ' Defaults that a following 59, 62 or C6 record replaces while idMsg
                            ' stays 2.
                            Libretto.LibLatLong(xLatLong).PDop = 0
                            Libretto.LibLatLong(xLatLong).GDop = 0
                            Libretto.LibLatLong(xLatLong).HPrec = 0
                            Libretto.LibLatLong(xLatLong).VPrec = 0
                            Libretto.LibLatLong(xLatLong).Matrice = "0,0,0,0,0,0"
                            Libretto.LibLatLong(xLatLong).LatPtoRil = Libretto.LibLatLong(xLatLong).LatPtoRil * Math.PI / 180
                            Libretto.LibLatLong(xLatLong).LongPtoRil = Libretto.LibLatLong(xLatLong).LongPtoRil * Math.PI / 180

                            ' Precision values are read only when the line extends past column 87;
                            ' VPrec takes everything from column 103 to the end.
                            If riga.Length > 87 Then
                                Libretto.LibLatLong(xLatLong).HPrec = Val(Mid(riga, 87, 16))
                                Libretto.LibLatLong(xLatLong).VPrec = Val(Mid(riga, 103))
                            End If
                            ' Character 85 maps to a quality value: 1→0, 2→1, 3→5, 4→4, 8→2. Any
                            ' other character leaves Qual unchanged.
                            campo = Mid(riga, 85, 1)
                            Select Case campo
                                Case "1"
                                    Libretto.LibLatLong(xLatLong).Qual = 0
                                Case "2"
                                    Libretto.LibLatLong(xLatLong).Qual = 1
                                Case "3"
                                    Libretto.LibLatLong(xLatLong).Qual = 5
                                Case "4"
                                    Libretto.LibLatLong(xLatLong).Qual = 4
                                Case "8"
                                    Libretto.LibLatLong(xLatLong).Qual = 2
                            End Select

                            ' Sends the next 59, 62 and C6 records to this lat/long point until a
                            ' 67 record sets idMsg to 1.
                            idMsg = 2
                            If OpAgg1.Checked = True Then
                                ' With OpAgg1 checked, a point whose characters 3-4 are "IX" also
                                ' becomes a measurement of the current base, provided a 73 record
                                ' has selected one.
                                If (xGps > 0) And (riga.Substring(2, 2) = "IX") Then

                                    xMis = xMis + 1
                                    ReDim Preserve Libretto.LibGPS(xGps).NomePtoRil(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).BaselinePtoRil(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).HAntenna(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).CodePtoRil(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).DescrPtoRil(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).Matrice(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).Pdop(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).Gdop(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).Hprec(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).Vprec(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).NSat(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).Qual(xMis)

                                    ReDim Preserve Libretto.LibGPS(xGps).DataRil(xMis)
                                    ReDim Preserve Libretto.LibGPS(xGps).OraRil(xMis)
                                    campo = Trim(Mid(riga, 5, 16))
                                    Libretto.LibGPS(xGps).NomePtoRil(xMis) = Libretto.LibLatLong(xLatLong).NomePtoRil
                                    ' Converts the point's radian lat/long and ellipsoidal height
                                    ' to geocentric X, Y, Z in R1, r2, r3. The baseline is then
                                    ' that position minus the base's geocentric position.
                                    CalcolaGeocentrico.GeograficheToGeocentriche(Libretto.LibLatLong(xLatLong).LatPtoRil, Libretto.LibLatLong(xLatLong).LongPtoRil, Libretto.LibLatLong(xLatLong).HEllPtoRil, 3, R1, r2, r3)
                                    Libretto.LibGPS(xGps).BaselinePtoRil(xMis).x = R1 - Libretto.LibGPS(xGps).Geocentriche.x
                                    Libretto.LibGPS(xGps).BaselinePtoRil(xMis).y = r2 - Libretto.LibGPS(xGps).Geocentriche.y
                                    Libretto.LibGPS(xGps).BaselinePtoRil(xMis).z = r3 - Libretto.LibGPS(xGps).Geocentriche.z
                                    Libretto.LibGPS(xGps).HAntenna(xMis) = hant + hant2
                                    Libretto.LibGPS(xGps).DescrPtoRil(xMis) = Libretto.LibLatLong(xLatLong).DescrPtoRil
                                    Libretto.LibGPS(xGps).CodePtoRil(xMis) = Libretto.LibLatLong(xLatLong).CodePtoRil
                                    Libretto.LibGPS(xGps).Matrice(xMis) = "0,0,0,0,0,0"
                                    ' GPS measurements default to PDOP and GDOP 3, while lat/long
                                    ' points default to 0.
                                    Libretto.LibGPS(xGps).Pdop(xMis) = 3
                                    Libretto.LibGPS(xGps).Gdop(xMis) = 3
                                    Libretto.LibGPS(xGps).Hprec(xMis) = Libretto.LibLatLong(xLatLong).HPrec
                                    Libretto.LibGPS(xGps).Vprec(xMis) = Libretto.LibLatLong(xLatLong).VPrec
                                    campo = Mid(riga, 85, 1)
                                    Select Case campo
                                        Case "1"
                                            Libretto.LibGPS(xGps).Qual(xMis) = 0
                                        Case "2"
                                            Libretto.LibGPS(xGps).Qual(xMis) = 1
                                        Case "3"
                                            Libretto.LibGPS(xGps).Qual(xMis) = 5
                                        Case "4"
                                            Libretto.LibGPS(xGps).Qual(xMis) = 4
                                        Case "8"
                                            Libretto.LibGPS(xGps).Qual(xMis) = 2
                                    End Select
                                End If
                            End If


                        Case "73"

                            campo = Trim(Mid(riga, 5, 16))
                            ' Selects the base named in column 5 through idBaseGps, which also
                            ' receives xMis. Later 67 and IX records add measurements to this
                            ' base.
                            xGps = idBaseGps(campo, xMis)
                            ' The base height uses only hant; hant2 is not added here.
                            Libretto.LibGPS(xGps).HBase = hant


                            ' Fills the base's geocentric coordinates, which the IX branch
                            ' subtracts when it builds a baseline.
                            Call CercaGeocentricheBase(campo, CalcolaGeocentrico, Libretto.LibGPS(xGps).Geocentriche.x, Libretto.LibGPS(xGps).Geocentriche.y, Libretto.LibGPS(xGps).Geocentriche.z)

                            ' Start and end dates and times are set to the moment of import, not
                            ' to values from the file.
                            Libretto.LibGPS(xGps).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(xGps).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(xGps).OraInizio = Format(Now, "HH:mm")
                            Libretto.LibGPS(xGps).OraFine = Format(Now, "HH:mm")

                        Case "57"
                            campo = Trim(Mid(riga, 5))
                            ' Antenna height from column 5 to the end of the line; it applies to
                            ' every later GPS record until the next 57.
                            hant = Val(campo)
                            Continue Do

                        Case "67"
                            ' Baseline record. It is skipped unless a 73 record has selected a
                            ' base.
                            If xGps > 0 Then

                                xMis = xMis + 1
                                ReDim Preserve Libretto.LibGPS(xGps).NomePtoRil(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).BaselinePtoRil(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).HAntenna(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).CodePtoRil(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).DescrPtoRil(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).Matrice(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).Pdop(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).Gdop(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).Hprec(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).Vprec(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).NSat(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).Qual(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).DataRil(xMis)
                                ReDim Preserve Libretto.LibGPS(xGps).OraRil(xMis)
                                campo = Trim(Mid(riga, 5, 16))

                                Libretto.LibGPS(xGps).NomePtoRil(xMis) = campo
                                ' The baseline components are taken straight from columns 21, 37
                                ' and 53 and are not converted.
                                Libretto.LibGPS(xGps).BaselinePtoRil(xMis).x = Val(Mid(riga, 21, 16))

                                Libretto.LibGPS(xGps).BaselinePtoRil(xMis).y = Val(Mid(riga, 37, 16))
                                Libretto.LibGPS(xGps).BaselinePtoRil(xMis).z = Val(Mid(riga, 53, 16))
                                Libretto.LibGPS(xGps).HAntenna(xMis) = hant + hant2
                                Libretto.LibGPS(xGps).DescrPtoRil(xMis) = Trim(Mid(riga, 69, 16))
                                If Libretto.LibGPS(xGps).DescrPtoRil(xMis) = "" Then Libretto.LibGPS(xGps).DescrPtoRil(xMis) = "nn"
                                Libretto.LibGPS(xGps).CodePtoRil(xMis) = Trim(Mid(riga, 69, 16))

                                ' Unlike the other record types, the code is not upper-cased; a
                                ' blank code becomes "NN".
                                If Libretto.LibGPS(xGps).CodePtoRil(xMis) = "" Then Libretto.LibGPS(xGps).CodePtoRil(xMis) = "NN"
                                Libretto.LibGPS(xGps).Matrice(xMis) = "0,0,0,0,0,0"
                                Libretto.LibGPS(xGps).Pdop(xMis) = 3
                                Libretto.LibGPS(xGps).Gdop(xMis) = 3
                                If riga.Length > 87 Then
                                    Libretto.LibGPS(xGps).Hprec(xMis) = Val(Mid(riga, 87, 16))
                                    Libretto.LibGPS(xGps).Vprec(xMis) = Val(Mid(riga, 103))
                                End If
                                campo = Mid(riga, 85, 1)
                                Select Case campo
                                    Case "1"
                                        Libretto.LibGPS(xGps).Qual(xMis) = 0
                                    Case "2"
                                        Libretto.LibGPS(xGps).Qual(xMis) = 1
                                    Case "3"
                                        Libretto.LibGPS(xGps).Qual(xMis) = 5
                                    Case "4"
                                        Libretto.LibGPS(xGps).Qual(xMis) = 4
                                    Case "8"
                                        Libretto.LibGPS(xGps).Qual(xMis) = 2
                                End Select


                                ' Sends the next 59, 62 and C6 records to this measurement.
                                idMsg = 1
                            End If

                        Case "59"
                            ' And evaluates every operand, so all three conditions are checked.
                            ' When they fail, the record can still go to the last lat/long point
                            ' if idMsg is 2.
                            If xGps > 0 And xMis > 0 And idMsg = 1 Then


                                ' Joins the six fields at columns 23, 39, 55, 71, 87 and
                                ' 103-to-end into one comma-separated string and passes it to
                                ' VerificaMatrice. Characters 5-6 give the satellite count; a
                                ' non-numeric value makes Convert.ToInt16 throw and ends the
                                ' import.
                                Libretto.LibGPS(xGps).Matrice(xMis) = Trim(Mid(riga, 23, 16)) + "," + Trim(Mid(riga, 39, 16)) + "," + Trim(Mid(riga, 55, 16)) + "," + Trim(Mid(riga, 71, 16)) + "," + Trim(Mid(riga, 87, 16)) + "," + Trim(Mid(riga, 103))
                                VerificaMatrice(Libretto.LibGPS(xGps).Matrice(xMis))
                                Libretto.LibGPS(xGps).NSat(xMis) = Convert.ToInt16(riga.Substring(4, 2))


                            Else
                                If xLatLong > 0 And idMsg = 2 Then

                                    Libretto.LibLatLong(xLatLong).Matrice = Trim(Mid(riga, 23, 16)) + "," + Trim(Mid(riga, 39, 16)) + "," + Trim(Mid(riga, 55, 16)) + "," + Trim(Mid(riga, 71, 16)) + "," + Trim(Mid(riga, 87, 16)) + "," + Trim(Mid(riga, 103))
                                    VerificaMatrice(Libretto.LibLatLong(xLatLong).Matrice)
                                    Libretto.LibLatLong(xLatLong).NSat = Convert.ToInt16(riga.Substring(4, 2))
                                End If
                            End If

                        Case "62"

                            ' PDOP and GDOP go to the current measurement or point, using the same
                            ' routing by idMsg as the 59 record.
                            If xGps > 0 And xMis > 0 And idMsg = 1 Then
                                Libretto.LibGPS(xGps).Pdop(xMis) = Val((Trim(Mid(riga, 8, 16))))
                                Libretto.LibGPS(xGps).Gdop(xMis) = Val((Trim(Mid(riga, 24, 16))))
                            Else
                                If xLatLong > 0 And idMsg = 2 Then
                                    Libretto.LibLatLong(xLatLong).PDop = Val(riga.Substring(8, 16))
                                    Libretto.LibLatLong(xLatLong).GDop = Val(riga.Substring(24, 16))
                                End If
                            End If
                        ' Handled exactly like a 62 record.
                        Case "C6"
                            If xGps > 0 And xMis > 0 And idMsg = 1 Then

                                Libretto.LibGPS(xGps).Pdop(xMis) = Val(Trim(Mid(riga, 8, 16)))
                                Libretto.LibGPS(xGps).Gdop(xMis) = Val(Trim(Mid(riga, 24, 16)))

                            Else
                                If xLatLong > 0 And idMsg = 2 Then
                                    Libretto.LibLatLong(xLatLong).PDop = Val(riga.Substring(8, 16))
                                    Libretto.LibLatLong(xLatLong).GDop = Val(riga.Substring(24, 16))

                                End If
                            End If
                        Case "E2"
                            ' Everything from column 99 onward becomes hant2.
                            campo = Trim(Mid(riga, 99))
                            hant2 = Val(campo)

                        Case "B1"
                            ' For a B1 record with "CB" at characters 3-4, the point named at
                            ' characters 21-36 is looked up among the XYZ points read so far.
                            If riga.Substring(2, 2) = "CB" Then
                                campo = riga.Substring(20, 16).Trim.ToUpper
                                idx = -1
                                Call TrovaXYZ(Libretto.LibXYZ, campo, idx)
                                ' idx starts at -1, and slot 0 is never a real entry, so only a
                                ' value above 0 means a match. The new control point takes its
                                ' name from characters 5-20 and its position and description from
                                ' the matching XYZ point.
                                If idx > 0 Then
                                    xInq = xInq + 1
                                    ReDim Preserve Libretto.Inquadramenti(xInq)
                                    Libretto.Inquadramenti(xInq).NomePto = riga.Substring(4, 16).Trim.ToUpper
                                    Libretto.Inquadramenti(xInq).PosPto = Libretto.LibXYZ(idx).PosPtoRil
                                    Libretto.Inquadramenti(xInq).DescrPto = Libretto.LibXYZ(idx).DescrPtoRil
                                End If
                            End If


                    End Select
                End If

            Loop

        Catch exc As Exception
            ' Any exception in the loop shows the message, closes the reader and jumps to Uscita.
            ' This skips the title, the emptiness check and all post-processing.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & exc.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Riuscita = False
            objReader.Close()
            GoTo Uscita
        End Try
        Libretto.Titolo = TitLav
        Libretto.Annotazioni = "Importazione Trimble dc"

        ' Overwrites the time stamp set at the start with the time the import finished.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        objReader.Close()
        objReader.Dispose()
        ' Control points and station observations are not counted, so a file with only those
        ' records is reported as invalid.
        If x = 0 And xGps = 0 And xLivell = 0 And xLatLong = 0 And xXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Riuscita = False
        Else
            ' Duplicate GPS measurements are removed only when OpAgg3 is checked. After that,
            ' SistemaPuntiLatLongSuBase and AggiungiVRS are called on every successful import, in
            ' that order.
            If OpAgg3.Checked = True Then Call EliminaMisureGpsDoppie()
            Call SistemaPuntiLatLongSuBase()
            Call AggiungiVRS()
            Riuscita = True
        End If
Uscita:
        ' Riuscita is True only when the Else branch above ran.
        Return Riuscita
    End Function

End Class
