Imports System.IO
Imports CogoUtils.CalcoloCoordinate
Imports Utility
Imports Language.Lingue

Partial Public Class ThImport
    Inherits Form


    ''' <summary>
    ''' Reads a field data file record by record into the job tables. Returns True only when
    ''' something usable was loaded.
    ''' </summary>
    Private Function Importa_Trimble_dcv6(ByVal FileStrum As String) As Boolean
        Dim Colonne() As Single = New Single(6) {}
        Dim Riuscita As Boolean
        Dim x, xMis, xGps, xLivell, xLatLong, xXYZ, xInq As Short
        Dim i, y, idx As Short
        Dim ris, zz As Long
        Dim R1, r2, r3 As Double
        Dim repGrb As Boolean = False
        Dim hant2 As Single = 0
        Dim hPrisma, costPrisma As Single
        Dim Separaz As String = vbTab
        Dim CalcolaGeocentrico As New CalcGPS
        Dim riga As String
        Dim stri As String
        Dim campo, TitLav, strec, strt As String
        Dim txt As Single
        Dim TipoCodice As Short = 2 ' 0 senza codici - 1 codici veloci - 2 codici numerici
        x = 0
        xGps = 0
        xLivell = 0
        xLatLong = 0
        xXYZ = 0
        xInq = 0
        ' Each table restarts with only element 0. Counters begin at 0 and are increased before
        ' use, so real entries run from index 1.
        ReDim LibStaz(0)
        ReDim LibGPS(0)
        ReDim LibAllin(0)
        ReDim LibLatLong(0)
        ReDim LibLivell(0)
        ReDim LibXYZ(0)
        ReDim Inquadramenti(0)
        Dim idMsg As Short = 0
        TitLav = "Trimble formato dc"
        DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        Dim objReader As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim hant As Single = 0


        Dim MsgIni As Boolean = False

        TipoCodice = 2


        Try
            Do While objReader.EndOfStream = False
                riga = objReader.ReadLine
                ' Every record type is the first two characters; lines of two characters or fewer
                ' are skipped.
                If riga.Length > 2 Then
                    Select Case riga.Substring(0, 2)
                        Case "00"
                            ' Column 41 of the header holds the code type as one digit. Values
                            ' above 2 are capped at 2, while a non-digit throws and ends the
                            ' import through the Catch.
                            campo = Mid(riga, 41, 1)
                            TipoCodice = CType(campo, Integer)
                            If TipoCodice > 2 Then TipoCodice = 2

                        Case "69"

                            If OpAgg2.Checked = True Then

                                xXYZ = xXYZ + 1
                                ReDim Preserve LibXYZ(xXYZ)
                                ' The field at column 37 goes to x and the field at column 21 to
                                ' y. The code uses the same 16-character field for both
                                ' description and code, the code being in upper case.
                                LibXYZ(xXYZ).PosPtoRil.x = Val(Trim(Mid(riga, 37, 16)))
                                LibXYZ(xXYZ).PosPtoRil.y = Val(Trim(Mid(riga, 21, 16)))
                                LibXYZ(xXYZ).PosPtoRil.z = Val(Trim(Mid(riga, 53, 16)))
                                LibXYZ(xXYZ).NomePtoRil = Trim(Mid(riga, 5, 16))
                                LibXYZ(xXYZ).DescrPtoRil = Trim(Mid(riga, 69, 16))
                                LibXYZ(xXYZ).CodePtoRil = Trim(Mid(riga, 69, 16)).ToUpper

                            End If

                        Case "E0"
                            x = x + 1
                            y = 0
                            ReDim Preserve LibStaz(x)
                            ReDim Preserve LibStaz(x).NomePtoRil(y)
                            campo = Trim(Mid(riga, 5, 16))
                            ' Val reads the leading number and Str drops leading zeros, so "007"
                            ' becomes "7" and "12A" becomes "12". Names with no leading number, or
                            ' "0", are kept as text in upper case. Str pads positive numbers with
                            ' a space, hence the Trim.
                            ris = Val(campo)
                            If ris = 0 Then
                                campo = UCase(campo)
                            Else
                                campo = Trim(Str(ris))
                            End If
                            LibStaz(x).NomeStaz = campo
                            LibStaz(x).DescrStaz = "Stazione"
                            campo = Mid(riga, 21, 16)

                            ' A blank height field counts as 0.
                            If Trim(campo) = "" Then campo = "0.00"
                            LibStaz(x).HStaz = Val(campo)

                        Case "02"
                            x = x + 1
                            y = 0
                            ReDim Preserve LibStaz(x)
                            ReDim Preserve LibStaz(x).NomePtoRil(y)
                            campo = Trim(Mid(riga, 5, 16))
                            ris = Val(campo)
                            If ris = 0 Then
                                campo = UCase(campo)
                            Else
                                campo = Trim(Str(ris))
                            End If
                            LibStaz(x).NomeStaz = campo
                            ' Unlike E0, this station record has its description at column 85 and
                            ' its height at column 69.
                            campo = Mid(riga, 85, 16).Trim
                            If campo = "" Then campo = "Stazione"
                            LibStaz(x).DescrStaz = campo
                            campo = Mid(riga, 69, 16)

                            If Trim(campo) = "" Then campo = "0.00"
                            LibStaz(x).HStaz = Val(campo)

                        Case "77"

                            campo = Trim(Mid(riga, 5, 16))
                            hPrisma = Val(campo)

                            campo = Trim(Mid(riga, 21, 16))
                            costPrisma = Val(campo)
                            ' The constant is divided by 1000. A file value of -30 becomes -0.030,
                            ' matching distances in metres. Height and constant stay in force
                            ' across stations until the next 77 record.
                            costPrisma = costPrisma / 1000

                        Case "D9"

                            ' An observation met before any station record is skipped. The seven
                            ' parallel arrays are grown together so that index y always refers to
                            ' the same observation.
                            If x > 0 Then
                                y = y + 1
                                ReDim Preserve LibStaz(x).NomePtoRil(y)
                                ReDim Preserve LibStaz(x).AzimPtoRil(y)
                                ReDim Preserve LibStaz(x).ZenPtoRil(y)
                                ReDim Preserve LibStaz(x).HPrPtoRil(y)
                                ReDim Preserve LibStaz(x).DistPtoRil(y)
                                ReDim Preserve LibStaz(x).DescrPtoRil(y)
                                ReDim Preserve LibStaz(x).CodePtoRil(y)
                                campo = Trim(Mid(riga, 21, 16))
                                ris = Val(campo)
                                If ris = 0 Then
                                    campo = UCase(campo)
                                Else
                                    campo = Trim(Str(ris))
                                End If
                                LibStaz(x).NomePtoRil(y) = campo
                                campo = Mid(riga, 37, 16)
                                ' The prism constant from the last 77 record is added to every
                                ' slope distance. For example, a reading of 100.000 with a
                                ' constant of -30 gives 99.970.
                                LibStaz(x).DistPtoRil(y) = Val(campo) + costPrisma
                                campo = Mid(riga, 53, 16)
                                LibStaz(x).ZenPtoRil(y) = Val(campo)
                                ' The angle is converted in place according to the code type from
                                ' the header record.
                                TrasformaAngoloCent(LibStaz(x).ZenPtoRil(y), TipoCodice)
                                campo = Mid(riga, 69, 16)
                                LibStaz(x).AzimPtoRil(y) = Val(campo)
                                TrasformaAngoloCent(LibStaz(x).AzimPtoRil(y), TipoCodice)
                                campo = Mid(riga, 85, 16)
                                campo = Trim(campo)
                                ' A blank description becomes "nn" and its code "NN", so no
                                ' observation is left without a code.
                                If campo = "" Then campo = "nn"
                                LibStaz(x).DescrPtoRil(y) = campo
                                LibStaz(x).CodePtoRil(y) = campo.ToUpper
                                LibStaz(x).HPrPtoRil(y) = hPrisma
                            End If

                        Case "79"

                            If x > 0 Then
                                y = y + 1
                                ReDim Preserve LibStaz(x).NomePtoRil(y)
                                ReDim Preserve LibStaz(x).AzimPtoRil(y)
                                ReDim Preserve LibStaz(x).ZenPtoRil(y)
                                ReDim Preserve LibStaz(x).HPrPtoRil(y)
                                ReDim Preserve LibStaz(x).DistPtoRil(y)
                                ReDim Preserve LibStaz(x).DescrPtoRil(y)
                                ReDim Preserve LibStaz(x).CodePtoRil(y)
                                campo = Trim(Mid(riga, 21, 16))
                                ris = Val(campo)
                                If ris = 0 Then
                                    campo = UCase(campo)
                                Else
                                    campo = Trim(Str(ris))
                                End If
                                LibStaz(x).NomePtoRil(y) = campo
                                campo = Mid(riga, 37, 16)
                                LibStaz(x).DistPtoRil(y) = Val(campo) + costPrisma
                                campo = Mid(riga, 53, 16)
                                LibStaz(x).ZenPtoRil(y) = Val(campo)
                                TrasformaAngoloCent(LibStaz(x).ZenPtoRil(y), TipoCodice)
                                campo = Mid(riga, 69, 16)
                                LibStaz(x).AzimPtoRil(y) = Val(campo)
                                TrasformaAngoloCent(LibStaz(x).AzimPtoRil(y), TipoCodice)
                                campo = Mid(riga, 85, 16)
                                campo = Trim(campo)
                                If campo = "" Then campo = "nn"
                                LibStaz(x).DescrPtoRil(y) = campo
                                LibStaz(x).CodePtoRil(y) = campo.ToUpper
                                LibStaz(x).HPrPtoRil(y) = hPrisma
                            End If


                        Case "95"
                            campo = Trim(Mid(riga, 5, 16))
                            ' A blank title keeps the default set at the start.
                            If campo = "" Then Continue Do
                            TitLav = campo

                        Case "66"

                            xLatLong = xLatLong + 1
                            ReDim Preserve LibLatLong(xLatLong)
                            LibLatLong(xLatLong).NomePtoRil = Trim(Mid(riga, 5, 16))
                            LibLatLong(xLatLong).LatPtoRil = Val(Mid(riga, 21, 16))
                            LibLatLong(xLatLong).LongPtoRil = Val(Mid(riga, 37, 16))
                            LibLatLong(xLatLong).HEllPtoRil = Val(Mid(riga, 53, 16))
                            LibLatLong(xLatLong).HAnt = hant + hant2
                            LibLatLong(xLatLong).DescrPtoRil = Trim(Mid(riga, 69, 16))
                            LibLatLong(xLatLong).CodePtoRil = Trim(Mid(riga, 69, 16)).ToUpper
                            LibLatLong(xLatLong).PDop = 0
                            LibLatLong(xLatLong).GDop = 0
                            LibLatLong(xLatLong).HPrec = 0
                            LibLatLong(xLatLong).VPrec = 0
                            LibLatLong(xLatLong).Matrice = "0,0,0,0,0,0"
                            ' The file gives latitude and longitude in decimal degrees; they are
                            ' stored in radians, for example 45 becomes 0.7854.
                            LibLatLong(xLatLong).LatPtoRil = LibLatLong(xLatLong).LatPtoRil * Math.PI / 180
                            LibLatLong(xLatLong).LongPtoRil = LibLatLong(xLatLong).LongPtoRil * Math.PI / 180

                            ' The horizontal and vertical precisions are read only when the line
                            ' is long enough to hold them, and otherwise stay 0.
                            If riga.Length > 87 Then
                                LibLatLong(xLatLong).HPrec = Val(Mid(riga, 87, 16))
                                LibLatLong(xLatLong).VPrec = Val(Mid(riga, 103))
                            End If
                            campo = Mid(riga, 85, 1)
                            ' Quality codes map 1→0, 2→1, 3→5, 4→4 and 8→2; any other code leaves
                            ' Qual unassigned. The same mapping is repeated for baselines.
                            Select Case campo
                                Case "1"
                                    LibLatLong(xLatLong).Qual = 0
                                Case "2"
                                    LibLatLong(xLatLong).Qual = 1
                                Case "3"
                                    LibLatLong(xLatLong).Qual = 5
                                Case "4"
                                    LibLatLong(xLatLong).Qual = 4
                                Case "8"
                                    LibLatLong(xLatLong).Qual = 2
                            End Select

                            ' Set before the baseline branch, so a 66IX point that also becomes a
                            ' baseline still routes the following 59/62/C6 records to the
                            ' geographic point, not the baseline.
                            idMsg = 2
                            If OpAgg1.Checked = True Then
                                ' With OpAgg1 checked, a 66IX point met after a base also becomes
                                ' a baseline. It is the point's geocentric position minus the
                                ' base's geocentric position, so its components depend on which
                                ' base record 73 came last.
                                If (xGps > 0) And (riga.Substring(2, 2) = "IX") Then

                                    xMis = xMis + 1
                                    ReDim Preserve LibGPS(xGps).NomePtoRil(xMis)
                                    ReDim Preserve LibGPS(xGps).BaselinePtoRil(xMis)
                                    ReDim Preserve LibGPS(xGps).HAntenna(xMis)
                                    ReDim Preserve LibGPS(xGps).CodePtoRil(xMis)
                                    ReDim Preserve LibGPS(xGps).DescrPtoRil(xMis)
                                    ReDim Preserve LibGPS(xGps).Matrice(xMis)
                                    ReDim Preserve LibGPS(xGps).Pdop(xMis)
                                    ReDim Preserve LibGPS(xGps).Gdop(xMis)
                                    ReDim Preserve LibGPS(xGps).Hprec(xMis)
                                    ReDim Preserve LibGPS(xGps).Vprec(xMis)
                                    ReDim Preserve LibGPS(xGps).NSat(xMis)
                                    ReDim Preserve LibGPS(xGps).Qual(xMis)

                                    ReDim Preserve LibGPS(xGps).DataRil(xMis)
                                    ReDim Preserve LibGPS(xGps).OraRil(xMis)
                                    campo = Trim(Mid(riga, 5, 16))
                                    LibGPS(xGps).NomePtoRil(xMis) = LibLatLong(xLatLong).NomePtoRil
                                    CalcolaGeocentrico.GeograficheToGeocentriche(LibLatLong(xLatLong).LatPtoRil, LibLatLong(xLatLong).LongPtoRil, LibLatLong(xLatLong).HEllPtoRil, 3, R1, r2, r3)
                                    LibGPS(xGps).BaselinePtoRil(xMis).x = R1 - LibGPS(xGps).Geocentriche.x
                                    LibGPS(xGps).BaselinePtoRil(xMis).y = r2 - LibGPS(xGps).Geocentriche.y
                                    LibGPS(xGps).BaselinePtoRil(xMis).z = r3 - LibGPS(xGps).Geocentriche.z
                                    LibGPS(xGps).HAntenna(xMis) = hant + hant2
                                    LibGPS(xGps).DescrPtoRil(xMis) = LibLatLong(xLatLong).DescrPtoRil
                                    LibGPS(xGps).CodePtoRil(xMis) = LibLatLong(xLatLong).CodePtoRil
                                    LibGPS(xGps).Matrice(xMis) = "0,0,0,0,0,0"
                                    LibGPS(xGps).Pdop(xMis) = 3
                                    LibGPS(xGps).Gdop(xMis) = 3
                                    LibGPS(xGps).Hprec(xMis) = LibLatLong(xLatLong).HPrec
                                    LibGPS(xGps).Vprec(xMis) = LibLatLong(xLatLong).VPrec
                                    campo = Mid(riga, 85, 1)
                                    Select Case campo
                                        Case "1"
                                            LibGPS(xGps).Qual(xMis) = 0
                                        Case "2"
                                            LibGPS(xGps).Qual(xMis) = 1
                                        Case "3"
                                            LibGPS(xGps).Qual(xMis) = 5
                                        Case "4"
                                            LibGPS(xGps).Qual(xMis) = 4
                                        Case "8"
                                            LibGPS(xGps).Qual(xMis) = 2
                                    End Select
                                End If
                            End If


                        Case "73"

                            campo = Trim(Mid(riga, 5, 16))
                            ' idBaseGps chooses the base's entry in LibGPS and receives xMis.
                            ' Every 67 record that follows is stored under this base until the
                            ' next 73 record.
                            xGps = idBaseGps(campo, xMis)
                            ' The base takes the antenna height from the latest 57 record, without
                            ' the E2 addition that rovers get.
                            LibGPS(xGps).HBase = hant


                            Call CercaGeocentricheBase(campo, CalcolaGeocentrico, LibGPS(xGps).Geocentriche.x, LibGPS(xGps).Geocentriche.y, LibGPS(xGps).Geocentriche.z)

                            ' Dates and times are the moment of import, not values read from the
                            ' file.
                            LibGPS(xGps).DataInizio = Format(Now, "dd/MM/yyyy")
                            LibGPS(xGps).DataFine = Format(Now, "dd/MM/yyyy")
                            LibGPS(xGps).OraInizio = Format(Now, "HH:mm")
                            LibGPS(xGps).OraFine = Format(Now, "HH:mm")

                        Case "57"
                            campo = Trim(Mid(riga, 5))
                            hant = Val(campo)
                            Continue Do

                        Case "67"
                            ' A baseline with no preceding base record is dropped. The components
                            ' are read directly from the record, unlike the 66IX case.
                            If xGps > 0 Then

                                xMis = xMis + 1
                                ReDim Preserve LibGPS(xGps).NomePtoRil(xMis)
                                ReDim Preserve LibGPS(xGps).BaselinePtoRil(xMis)
                                ReDim Preserve LibGPS(xGps).HAntenna(xMis)
                                ReDim Preserve LibGPS(xGps).CodePtoRil(xMis)
                                ReDim Preserve LibGPS(xGps).DescrPtoRil(xMis)
                                ReDim Preserve LibGPS(xGps).Matrice(xMis)
                                ReDim Preserve LibGPS(xGps).Pdop(xMis)
                                ReDim Preserve LibGPS(xGps).Gdop(xMis)
                                ReDim Preserve LibGPS(xGps).Hprec(xMis)
                                ReDim Preserve LibGPS(xGps).Vprec(xMis)
                                ReDim Preserve LibGPS(xGps).NSat(xMis)
                                ReDim Preserve LibGPS(xGps).Qual(xMis)
                                ReDim Preserve LibGPS(xGps).DataRil(xMis)
                                ReDim Preserve LibGPS(xGps).OraRil(xMis)
                                campo = Trim(Mid(riga, 5, 16))

                                LibGPS(xGps).NomePtoRil(xMis) = campo
                                LibGPS(xGps).BaselinePtoRil(xMis).x = Val(Mid(riga, 21, 16))

                                LibGPS(xGps).BaselinePtoRil(xMis).y = Val(Mid(riga, 37, 16))
                                LibGPS(xGps).BaselinePtoRil(xMis).z = Val(Mid(riga, 53, 16))
                                LibGPS(xGps).HAntenna(xMis) = hant + hant2
                                LibGPS(xGps).DescrPtoRil(xMis) = Trim(Mid(riga, 69, 16))
                                If LibGPS(xGps).DescrPtoRil(xMis) = "" Then LibGPS(xGps).DescrPtoRil(xMis) = "nn"
                                LibGPS(xGps).CodePtoRil(xMis) = Trim(Mid(riga, 69, 16))

                                If LibGPS(xGps).CodePtoRil(xMis) = "" Then LibGPS(xGps).CodePtoRil(xMis) = "NN"
                                LibGPS(xGps).Matrice(xMis) = "0,0,0,0,0,0"
                                LibGPS(xGps).Pdop(xMis) = 3
                                LibGPS(xGps).Gdop(xMis) = 3
                                If riga.Length > 87 Then
                                    LibGPS(xGps).Hprec(xMis) = Val(Mid(riga, 87, 16))
                                    LibGPS(xGps).Vprec(xMis) = Val(Mid(riga, 103))
                                End If
                                campo = Mid(riga, 85, 1)
                                Select Case campo
                                    Case "1"
                                        LibGPS(xGps).Qual(xMis) = 0
                                    Case "2"
                                        LibGPS(xGps).Qual(xMis) = 1
                                    Case "3"
                                        LibGPS(xGps).Qual(xMis) = 5
                                    Case "4"
                                        LibGPS(xGps).Qual(xMis) = 4
                                    Case "8"
                                        LibGPS(xGps).Qual(xMis) = 2
                                End Select


                                idMsg = 1
                            End If

                        Case "59"
                            ' Records 59, 62 and C6 carry no point name. They attach to the last
                            ' baseline when idMsg is 1, or to the last geographic point when it is
                            ' 2; while idMsg is still 0 they are ignored.
                            If xGps > 0 And xMis > 0 And idMsg = 1 Then


                                ' The six covariance values sit in 16-character fields from column
                                ' 23, with the last running to the end of the line. The satellite
                                ' count is the two characters at zero-based offset 4; a
                                ' non-numeric count throws, and the Catch ends the whole import
                                ' with False.
                                LibGPS(xGps).Matrice(xMis) = Trim(Mid(riga, 23, 16)) + "," + Trim(Mid(riga, 39, 16)) + "," + Trim(Mid(riga, 55, 16)) + "," + Trim(Mid(riga, 71, 16)) + "," + Trim(Mid(riga, 87, 16)) + "," + Trim(Mid(riga, 103))
                                VerificaMatrice(LibGPS(xGps).Matrice(xMis))
                                LibGPS(xGps).NSat(xMis) = Convert.ToInt16(riga.Substring(4, 2))


                            Else
                                If xLatLong > 0 And idMsg = 2 Then

                                    LibLatLong(xLatLong).Matrice = Trim(Mid(riga, 23, 16)) + "," + Trim(Mid(riga, 39, 16)) + "," + Trim(Mid(riga, 55, 16)) + "," + Trim(Mid(riga, 71, 16)) + "," + Trim(Mid(riga, 87, 16)) + "," + Trim(Mid(riga, 103))
                                    VerificaMatrice(LibLatLong(xLatLong).Matrice)
                                    LibLatLong(xLatLong).NSat = Convert.ToInt16(riga.Substring(4, 2))
                                End If
                            End If

                        Case "62"

                            If xGps > 0 And xMis > 0 And idMsg = 1 Then
                                LibGPS(xGps).Pdop(xMis) = Val((Trim(Mid(riga, 8, 16))))
                                LibGPS(xGps).Gdop(xMis) = Val((Trim(Mid(riga, 24, 16))))
                            Else
                                If xLatLong > 0 And idMsg = 2 Then
                                    LibLatLong(xLatLong).PDop = Val(riga.Substring(8, 16))
                                    LibLatLong(xLatLong).GDop = Val(riga.Substring(24, 16))
                                End If
                            End If
                        Case "C6"
                            If xGps > 0 And xMis > 0 And idMsg = 1 Then

                                LibGPS(xGps).Pdop(xMis) = Val(Trim(Mid(riga, 8, 16)))
                                LibGPS(xGps).Gdop(xMis) = Val(Trim(Mid(riga, 24, 16)))

                            Else
                                If xLatLong > 0 And idMsg = 2 Then
                                    LibLatLong(xLatLong).PDop = Val(riga.Substring(8, 16))
                                    LibLatLong(xLatLong).GDop = Val(riga.Substring(24, 16))

                                End If
                            End If
                        Case "E2"
                            campo = Trim(Mid(riga, 99))
                            ' The height from column 99 is added to the 57 height for every later
                            ' point and baseline, not for the base.
                            hant2 = Val(campo)

                        Case "B1"
                            If riga.Substring(2, 2) = "CB" Then
                                ' Substring is zero-based, so offset 20 is the same field as
                                ' Mid(riga, 21, 16): the coordinate name. Offset 4 is the control
                                ' point's own name.
                                campo = riga.Substring(20, 16).Trim.ToUpper
                                idx = -1
                                Call TrovaXYZ(LibXYZ, campo, idx)
                                ' A control point is kept only if its coordinate name was already
                                ' loaded by a 69 record. Those are read only when OpAgg2 is
                                ' checked, so the 69 record must precede this one.
                                If idx > 0 Then
                                    xInq = xInq + 1
                                    ReDim Preserve Inquadramenti(xInq)
                                    Inquadramenti(xInq).NomePto = riga.Substring(4, 16).Trim.ToUpper
                                    Inquadramenti(xInq).PosPto = LibXYZ(idx).PosPtoRil
                                    Inquadramenti(xInq).DescrPto = LibXYZ(idx).DescrPtoRil
                                End If
                            End If


                    End Select
                End If

            Loop

        Catch exc As Exception
            ' On any error the function returns False at once, so the title, notes and
            ' post-processing below are not applied.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & exc.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Riuscita = False
            GoTo Uscita
        End Try
        Titolo = TitLav
        Annotazioni = "Importazione Trimble dc"

        DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        objReader.Close()
        objReader.Dispose()
        ' The import counts as failed when no station, base, geographic point or coordinate was
        ' loaded; control points alone do not count.
        If x = 0 And xGps = 0 And xLivell = 0 And xLatLong = 0 And xXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Riuscita = False
        Else
            ' Duplicate GPS measurements are removed only when OpAgg3 is checked. This happens
            ' before the points are placed on bases and VRS entries are added.
            If OpAgg3.Checked = True Then Call EliminaMisureGpsDoppie()
            Call SistemaPuntiLatLongSuBase()
            Call AggiungiVRS()
            Riuscita = True
        End If
Uscita:
        Return Riuscita
    End Function

End Class
