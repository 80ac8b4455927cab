' Reads a comma-separated raw survey file line by line and fills the shared Libretto structure
' with GPS bases and baselines, lat/long points, grid XYZ points and total-station setups with
' their shots. Each line's first field selects the record type. Some records only set state, such
' as antenna and instrument heights, the angle mode, the job date or the last epoch's position and
' precision. Later records copy that state into Libretto, so the order of records in the file
' decides which heights, dates and precisions each point gets. On success the import runs
' duplicate removal (if chosen), lat/long adjustment and VRS handling.
Imports NorbeRix.NorbeRix
Imports Language.Lingue

Partial Public Class ThImport
    Inherits Form

    ''' <summary>
    ''' Returns True when at least one station, baseline, lat/long point or XYZ point was stored.
    ''' Returns False when the file yields nothing or when any exception occurs while reading; in
    ''' that case Libretto keeps whatever was filled before the error.
    ''' </summary>
    Private Function Importa_FieldGeniusContr_raw(ByVal FileStrum As String, ByVal NomeStrum As String) As Boolean

        ' Scratch value for the raw angle read from an AR/AZ/AL/ZE/VA field before AngleRW5
        ' converts it.
        Dim Asta As Single
        ' Target height from the last LS record; every later total-station shot stores it as its
        ' prism height.
        Dim AltaStaz As Single
        ' y0 holds the last AH antenna height and is copied to a base's HBase. z0 holds the last
        ' LS instrument height and is copied to the next OC station.
        Dim y0 As Single, z0 As Single
        ' Slots 1 to 6 hold the six covariance terms in the order XX, XY, XZ, YY, YZ, ZZ; slot 0
        ' is not used.
        Dim Par(6) As Single
        Dim i As Short
        Dim MatStr As String = ""
        Dim Ambiente As String
        Dim NumStaz As Short, NumPar As Short, NumRil As Short, NumTlb As Short, NumXYZ As Short, NumLatLong As Short
        Dim npag As Short
        ' 0 until a point is stored, 1 after a BL baseline, 2 after a GS/SP lat/long point; it
        ' decides where a following G2/G3/CV matrix is written.
        Dim TipoPuntoInRilievo As Short
        ' Angle mode passed to every AngleRW5 call; it stays 1 unless an MO record gives another
        ' value.
        Dim tipomatrice As Short
        Dim AltaAntenna As Single, Pdop As Single
        Dim Qualita As Short
        Dim DH As Single, DV As Single, RE As Single, RN As Single, RV As Single
        Dim DataJob As Date
        Dim DataTempo As Date
        Dim latBase As Double, lngBase As Double, helBase As Double
        Dim GeoX As Double, GeoY As Double, GeoZ As Double
        ' Position of the last EP epoch in radians (height unchanged); both lat and lng must be
        ' nonzero for the next GS/SP record to create a lat/long point.
        Dim lat As Double, lng As Double, hel As Double
        Dim MioGeo As New CalcGPS

        NumTlb = 0
        NumStaz = 0
        NumRil = 0
        NumLatLong = 0
        NumXYZ = 0
        tipomatrice = 1
        TipoPuntoInRilievo = 0
        ' Every list is reset to one element so that index 0 stays unused and each counter,
        ' incremented before use, starts filling at index 1.
        ReDim Libretto.LibStaz(0), Libretto.LibGPS(0), Libretto.LibAllin(0), Libretto.LibLatLong(0), Libretto.LibLivell(0), Libretto.LibXYZ(0), Libretto.Inquadramenti(0)
        ' This is a provisional timestamp; on success it is replaced by the job date.
        Libretto.DataOra = Format(Now(), "dd/MM/yyyy HH:mm")


        ' The epoch time defaults to the import time until an EP record carries a parseable TM
        ' field.
        DataTempo = Now
        Ambiente = NomeStrum

        ' The encoding comes from GetFileEncoding. The reader is closed in the Catch and after the
        ' loop, so both exit paths release the file.
        Dim cSr As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        AltaAntenna = 0
        ' Default PDOP used until a --GNSS PDOPMax value or an EP record overrides it.
        Pdop = 3
        Try
            Do While Not cSr.EndOfStream
                Dim Stringa As String = cSr.ReadLine
                ' estrai's return value is used as the number of fields in StrEstr, which every
                ' branch below reads. Lines with one field or none are skipped.
                Dim numstr As Short = estrai(",", Stringa, 0)
                If numstr > 1 Then
                    Select Case StrEstr(0)
                        Case "MO"
                            ' Field 6 with the AU prefix removed must be an integer, otherwise
                            ' Convert.ToInt16 throws and the whole import fails through the Catch.
                            If numstr > 6 Then tipomatrice = Convert.ToInt16(StrEstr(6).Replace("AU", ""))
                        Case "JB"
                            ' The job name becomes Libretto.Titolo at the end. The date with DT
                            ' removed becomes the date of every stored point, and the current time
                            ' is used when it does not parse.
                            Ambiente = StrEstr(1).Trim
                            StrEstr(2) = Replace(StrEstr(2), "DT", "")
                            If IsDate(StrEstr(2)) Then
                                DataJob = Convert.ToDateTime(StrEstr(2))
                            Else
                                DataJob = Now
                            End If
                        ' A BP record opens a new GPS base. NumPar is reset so this base's
                        ' baselines restart at index 1, and NomePtoRil is given a single unused
                        ' slot 0.
                        Case "BP"
                            NumStaz += 1
                            NumPar = 0
                            ReDim Preserve Libretto.LibGPS(NumStaz)
                            ReDim Preserve Libretto.LibGPS(NumStaz).NomePtoRil(NumPar)

                            StrEstr(1) = Replace(StrEstr(1), "PN", "")
                            Libretto.LibGPS(NumStaz).NomeStaz = StrEstr(1)
                            Libretto.LibGPS(NumStaz).DescrStaz = "Base GPS"
                            ' The start date and time come from the job date. The end date and
                            ' time come from the moment of import, not from the file.
                            Libretto.LibGPS(NumStaz).DataInizio = Format(DataJob, "dd/MM/yyyy")
                            Libretto.LibGPS(NumStaz).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(NumStaz).OraInizio = Format(DataJob, "HH:mm")
                            Libretto.LibGPS(NumStaz).OraFine = Format(Now, "HH:mm")
                            StrEstr(2) = Replace(StrEstr(2), "LA", "")
                            ' Latitude and longitude are read in degrees and converted to radians.
                            ' For example, LA45 becomes 45 × π / 180 ≈ 0.785398.
                            latBase = Val(StrEstr(2)) * Math.PI / 180
                            StrEstr(3) = Replace(StrEstr(3), "LN", "")
                            lngBase = Val(StrEstr(3)) * Math.PI / 180
                            StrEstr(4) = Replace(StrEstr(4), "HT", "")
                            helBase = Val(StrEstr(4))
                            MioGeo.GeograficheToGeocentriche(latBase, lngBase, helBase, 3, GeoX, GeoY, GeoZ)

                            Libretto.LibGPS(NumStaz).Geocentriche.x = GeoX
                            Libretto.LibGPS(NumStaz).Geocentriche.y = GeoY
                            Libretto.LibGPS(NumStaz).Geocentriche.z = GeoZ

                            ' HBase takes the antenna height of the most recent AH record. An AH
                            ' that appears after this BP does not change this base.
                            Libretto.LibGPS(NumStaz).HBase = y0

                        Case "AH"
                            ' MatStr is reused here only as scratch for the antenna height taken
                            ' from field 4. The next G3 or CV record rebuilds it as a matrix
                            ' string.
                            MatStr = Replace(StrEstr(4), "RA", "")
                            AltaAntenna = Val(MatStr)
                            y0 = Val(MatStr)
                        Case "LS"
                            ' HR is the target height, which goes to AltaStaz for later shots. HI
                            ' is the instrument height, which goes to z0 for the next OC setup. An
                            ' LS record must therefore come before the OC and shots it applies to.
                            StrEstr(2) = Replace(StrEstr(2), "HR", "")
                            StrEstr(1) = Replace(StrEstr(1), "HI", "")
                            AltaAntenna = Val(StrEstr(2))
                            AltaStaz = AltaAntenna
                            z0 = Val(StrEstr(1))
                        Case "BL"
                            ' Baselines found before any BP record are ignored. Each accepted BL
                            ' grows all of the base's parallel arrays together so they share the
                            ' index NumPar.
                            If NumStaz > 0 Then
                                NumPar += 1
                                ReDim Preserve Libretto.LibGPS(NumStaz).NomePtoRil(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).HAntenna(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).CodePtoRil(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).DescrPtoRil(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).Matrice(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).Pdop(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).Gdop(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).Hprec(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).Vprec(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).NSat(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).Qual(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).DataRil(NumPar)
                                ReDim Preserve Libretto.LibGPS(NumStaz).OraRil(NumPar)
                                StrEstr(2) = Replace(StrEstr(2), "PN", "")
                                Libretto.LibGPS(NumStaz).NomePtoRil(NumPar) = StrEstr(2)
                                ' When OpAgg4 is checked the antenna height is stored as 0;
                                ' otherwise the height from the last AH or LS record is used.
                                If OpAgg4.Checked = True Then
                                    Libretto.LibGPS(NumStaz).HAntenna(NumPar) = 0
                                Else
                                    Libretto.LibGPS(NumStaz).HAntenna(NumPar) = AltaAntenna
                                End If
                                Libretto.LibGPS(NumStaz).DescrPtoRil(NumPar) = StrEstr(6)

                                StrEstr(3) = Replace(StrEstr(3), "DX", "")
                                StrEstr(4) = Replace(StrEstr(4), "DY", "")
                                StrEstr(5) = Replace(StrEstr(5), "DZ", "")

                                ' DX, DY and DZ go straight into the baseline vector from the base
                                ' to the point.
                                Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPar).x = Val(StrEstr(3))
                                Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPar).y = Val(StrEstr(4))
                                Libretto.LibGPS(NumStaz).BaselinePtoRil(NumPar).z = Val(StrEstr(5))

                                Libretto.LibGPS(NumStaz).Pdop(NumPar) = Pdop
                                Libretto.LibGPS(NumStaz).Gdop(NumPar) = 0
                                ' The zero matrix is a placeholder; a G3 or CV record that follows
                                ' will overwrite it for this baseline.
                                Libretto.LibGPS(NumStaz).Matrice(NumPar) = "0,0,0,0,0,0"

                                StrEstr(9) = Replace(StrEstr(9), "HP", "")
                                StrEstr(10) = Replace(StrEstr(10), "VP", "")
                                Libretto.LibGPS(NumStaz).Hprec(NumPar) = Val(StrEstr(9))
                                Libretto.LibGPS(NumStaz).Vprec(NumPar) = Val(StrEstr(10))
                                ' The GM field is mapped to the numeric quality code in the same
                                ' way as the EP branch does, and unknown values give 0. For
                                ' example, GM4 is stored as 4 and GM6 as 2.
                                Select Case StrEstr(7)
                                    Case "GM1"
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 0
                                    Case "GM2"
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 1
                                    Case "GM3"
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 5
                                    Case "GM4"
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 4
                                    Case "GM5"
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 6
                                    Case "GM6"
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 2
                                    Case Else
                                        Libretto.LibGPS(NumStaz).Qual(NumPar) = 0
                                End Select

                                Libretto.LibGPS(NumStaz).DataRil(NumPar) = Format(DataJob, "dd/MM/yyyy")
                                ' The time comes from the last EP TM field, or from the import
                                ' time if none was parsed. The date always comes from the job.
                                Libretto.LibGPS(NumStaz).OraRil(NumPar) = Format(DataTempo, "HH:mm")
                                TipoPuntoInRilievo = 1
                            End If
                        ' G2 carries only the three variances, which fill slots 1, 4 and 6 of Par.
                        ' The full six-term string is built when the G3 record supplies the
                        ' covariances.
                        Case "G2"
                            StrEstr(1) = Replace(StrEstr(1), "VX", "")
                            StrEstr(2) = Replace(StrEstr(2), "VY", "")
                            StrEstr(3) = Replace(StrEstr(3), "VZ", "")
                            Par(1) = Val(StrEstr(1))
                            Par(4) = Val(StrEstr(2))
                            Par(6) = Val(StrEstr(3))
                            If TipoPuntoInRilievo = 1 Then
                                If NumStaz > 0 Or NumPar > 0 Then
                                    Libretto.LibGPS(NumStaz).Matrice(NumPar) = MatStr
                                End If
                            ElseIf TipoPuntoInRilievo = 2 Then
                                Libretto.LibLatLong(NumLatLong).Matrice = MatStr
                            End If
                        Case "G3"
                            StrEstr(1) = Replace(StrEstr(1), "XY", "")
                            StrEstr(2) = Replace(StrEstr(2), "XZ", "")
                            StrEstr(3) = Replace(StrEstr(3), "YZ", "")
                            Par(2) = Val(StrEstr(1))
                            Par(3) = Val(StrEstr(2))
                            Par(5) = Val(StrEstr(3))
                            ' The string is ordered XX, XY, XZ, YY, YZ, ZZ because Par(2), Par(3)
                            ' and Par(5) hold the covariances read here. The first two terms are
                            ' written with nine decimals and the rest with eight.
                            MatStr = MyOutFormat(Par(1), "0.000000000", 0) & "," & MyOutFormat(Par(2), "0.000000000", 0) & "," _
                            & MyOutFormat(Par(3), "0.00000000", 0) & "," & MyOutFormat(Par(4), "0.00000000", 0) & "," _
                            & MyOutFormat(Par(5), "0.00000000", 0) & "," & MyOutFormat(Par(6), "0.00000000", 0)
                            ' The matrix goes to the most recent baseline (type 1) or the most
                            ' recent lat/long point (type 2). Before any point exists it is only
                            ' kept in MatStr.
                            If TipoPuntoInRilievo = 1 Then
                                If (NumStaz > 0 Or NumPar > 0) Then
                                    Libretto.LibGPS(NumStaz).Matrice(NumPar) = MatStr
                                End If
                            ElseIf TipoPuntoInRilievo = 2 Then
                                Libretto.LibLatLong(NumLatLong).Matrice = MatStr
                            End If
                        ' CV gives all six terms at once, already in XX, XY, XZ, YY, YZ, ZZ order,
                        ' so Par is filled directly and formatted with nine decimals throughout.
                        Case "CV"
                            StrEstr(4) = Replace(StrEstr(4), "XX", "")
                            StrEstr(5) = Replace(StrEstr(5), "XY", "")
                            StrEstr(6) = Replace(StrEstr(6), "XZ", "")
                            StrEstr(7) = Replace(StrEstr(7), "YY", "")
                            StrEstr(8) = Replace(StrEstr(8), "YZ", "")
                            StrEstr(9) = Replace(StrEstr(9), "ZZ", "")
                            Par(1) = Val(StrEstr(4))
                            Par(2) = Val(StrEstr(5))
                            Par(3) = Val(StrEstr(6))
                            Par(4) = Val(StrEstr(7))
                            Par(5) = Val(StrEstr(8))
                            Par(6) = Val(StrEstr(9))
                            MatStr = MyOutFormat(Par(1), "0.000000000", 0) & "," & MyOutFormat(Par(2), "0.000000000", 0) & "," _
                            & MyOutFormat(Par(3), "0.000000000", 0) & "," & MyOutFormat(Par(4), "0.000000000", 0) & "," _
                            & MyOutFormat(Par(5), "0.000000000", 0) & "," & MyOutFormat(Par(6), "0.000000000", 0)
                            If TipoPuntoInRilievo = 1 Then
                                If (NumStaz > 0 Or NumPar > 0) Then
                                    ' Only CV matrices go through VerificaMatrice before being
                                    ' stored; G2 and G3 matrices do not.
                                    VerificaMatrice(MatStr)
                                    Libretto.LibGPS(NumStaz).Matrice(NumPar) = MatStr
                                End If
                            ElseIf TipoPuntoInRilievo = 2 Then
                                VerificaMatrice(MatStr)
                                Libretto.LibLatLong(NumLatLong).Matrice = MatStr
                            End If
                        Case "GS", "SP"
                            ' The N and E letters are stripped from both coordinate fields, and EL
                            ' from the height. Field 3 becomes x and field 2 becomes y of the XYZ
                            ' point.
                            StrEstr(2) = Replace(StrEstr(2), "N", "")
                            StrEstr(2) = Replace(StrEstr(2), "E", "")
                            StrEstr(2) = Trim(StrEstr(2))
                            StrEstr(3) = Replace(StrEstr(3), "N", "")
                            StrEstr(3) = Replace(StrEstr(3), "E", "")
                            StrEstr(3) = Trim(StrEstr(3))
                            StrEstr(4) = Replace(StrEstr(4), "EL", "")
                            StrEstr(4) = Trim(StrEstr(4))
                            StrEstr(5) = Replace(StrEstr(5), "--", "")

                            ' Grid points are stored only when OpAgg2 is checked. The description
                            ' is kept as written and the code is its upper-case form.
                            If OpAgg2.Checked = True Then
                                NumXYZ += 1
                                ReDim Preserve Libretto.LibXYZ(NumXYZ)

                                Libretto.LibXYZ(NumXYZ).PosPtoRil.x = Val(StrEstr(3))
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.y = Val(StrEstr(2))
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.z = Val(StrEstr(4))
                                StrEstr(1) = Replace(StrEstr(1), "PN", "")
                                Libretto.LibXYZ(NumXYZ).NomePtoRil = StrEstr(1)
                                Libretto.LibXYZ(NumXYZ).DescrPtoRil = StrEstr(5)
                                Libretto.LibXYZ(NumXYZ).CodePtoRil = StrEstr(5).ToUpper
                            End If

                            ' A lat/long point is created only if an EP record set a nonzero lat
                            ' and lng since the last GS/SP. They are reset to 0 below, so each
                            ' epoch produces at most one point.
                            If (lat <> 0 And lng <> 0) Then
                                NumLatLong += 1
                                ReDim Preserve Libretto.LibLatLong(NumLatLong)
                                StrEstr(1) = Replace(StrEstr(1), "PN", "")
                                Libretto.LibLatLong(NumLatLong).NomePtoRil = StrEstr(1)
                                Libretto.LibLatLong(NumLatLong).LatPtoRil = lat
                                Libretto.LibLatLong(NumLatLong).LongPtoRil = lng
                                Libretto.LibLatLong(NumLatLong).HEllPtoRil = hel
                                If OpAgg4.Checked = True Then
                                    Libretto.LibLatLong(NumLatLong).HAnt = 0
                                Else
                                    Libretto.LibLatLong(NumLatLong).HAnt = AltaAntenna
                                End If
                                Libretto.LibLatLong(NumLatLong).DescrPtoRil = StrEstr(5)
                                Libretto.LibLatLong(NumLatLong).CodePtoRil = StrEstr(5).ToUpper
                                Libretto.LibLatLong(NumLatLong).PDop = Pdop
                                Libretto.LibLatLong(NumLatLong).GDop = 0
                                ' The horizontal precision combines the north and east values from
                                ' the last EP. For example, RN 0.003 and RE 0.004 give √(0.000009
                                ' + 0.000016) = 0.005.
                                Libretto.LibLatLong(NumLatLong).HPrec = Math.Sqrt(RN * RN + RE * RE)
                                Libretto.LibLatLong(NumLatLong).VPrec = RV
                                Libretto.LibLatLong(NumLatLong).Matrice = "0,0,0,0,0,0"
                                Libretto.LibLatLong(NumLatLong).Qual = Qualita
                                Libretto.LibLatLong(NumLatLong).DataRil = Format(DataJob, "dd/MM/yyyy")
                                Libretto.LibLatLong(NumLatLong).OraRil = Format(DataTempo, "HH:mm")
                                lat = 0
                                lng = 0
                                ' From here on G2/G3/CV matrices attach to this lat/long point
                                ' instead of the last baseline.
                                TipoPuntoInRilievo = 2
                            End If
                        Case "EP"
                            ' Fields are identified by their first two letters, in any order and
                            ' in any case. A field shorter than two characters makes Substring
                            ' throw, and the Catch then ends the import.
                            For i = 0 To numstr - 1
                                Dim StrEP As String = StrEstr(i).Substring(0, 2).ToUpper
                                Select Case StrEP
                                    Case "LA"
                                        StrEstr(i) = Replace(StrEstr(i), "LA", "")
                                        lat = Val(StrEstr(i)) * Math.PI / 180
                                    Case "LN"
                                        StrEstr(i) = Replace(StrEstr(i), "LN", "")
                                        lng = Val(StrEstr(i)) * Math.PI / 180
                                    Case "HT"
                                        StrEstr(i) = Replace(StrEstr(i), "HT", "")
                                        hel = Val(StrEstr(i))
                                    Case "RN"
                                        StrEstr(i) = Replace(StrEstr(i), "RN", "")
                                        RN = Val(StrEstr(i))
                                    Case "RE"
                                        StrEstr(i) = Replace(StrEstr(i), "RE", "")
                                        RE = Val(StrEstr(i))
                                    ' RV and RH both set the vertical precision RV; whichever
                                    ' appears last in the record wins.
                                    Case "RV", "RH"
                                        StrEstr(i) = Replace(Replace(StrEstr(i), "RV", ""), "RH", "")
                                        RV = Val(StrEstr(i))
                                    Case "DH"
                                        StrEstr(i) = Replace(StrEstr(i), "DH", "")
                                        DH = Val(StrEstr(i))
                                    Case "DV"
                                        StrEstr(i) = Replace(StrEstr(i), "DV", "")
                                        DV = Val(StrEstr(i))
                                    Case "GM"
                                        Select Case StrEstr(i)
                                            Case "GM1"
                                                Qualita = 0
                                            Case "GM2"
                                                Qualita = 1
                                            Case "GM3"
                                                Qualita = 5
                                            Case "GM4"
                                                Qualita = 4
                                            Case "GM5"
                                                Qualita = 6
                                            Case "GM6"
                                                Qualita = 2
                                            Case Else
                                                Qualita = 0
                                        End Select
                                    ' The TM value must parse as a date, otherwise the epoch time
                                    ' falls back to the current moment.
                                    Case "TM"
                                        StrEstr(i) = Replace(StrEstr(i), "TM", "")
                                        If IsDate(StrEstr(i)) Then
                                            DataTempo = Convert.ToDateTime(StrEstr(i))
                                        Else
                                            DataTempo = Now
                                        End If
                                End Select
                            Next
                            ' After each EP, Pdop becomes the combined DH/DV value and replaces
                            ' any PDOPMax setting. For example, DH 0.012 and DV 0.020 give
                            ' √(0.000144 + 0.0004) ≈ 0.0233. DH and DV keep their old values when
                            ' the record omits them.
                            Pdop = Math.Sqrt(DH * DH + DV * DV)
                        ' An OC record opens a new total-station setup. npag restarts at 0 so its
                        ' shots fill from index 1, and the height is the instrument height of the
                        ' last LS record.
                        Case "OC"
                            NumTlb += 1
                            npag = 0
                            ReDim Preserve Libretto.LibStaz(NumTlb), Libretto.LibStaz(NumTlb).NomePtoRil(npag)
                            Libretto.LibStaz(NumTlb).NomeStaz = Replace(StrEstr(1), "OP", "")
                            Libretto.LibStaz(NumTlb).HStaz = z0
                            ' A bare -- description is stored as Nessuna; otherwise any -- marks
                            ' are removed.
                            If StrEstr(5) = "--" Then
                                StrEstr(5) = "Nessuna"
                            Else
                                StrEstr(5) = Replace(StrEstr(5), "--", "")
                            End If
                            Libretto.LibStaz(NumTlb).DescrStaz = StrEstr(5)

                        ' Side shots and traverse shots are taken only after an OC. A row is
                        ' stored only when CercaStazioneCele returns True for the occupied point
                        ' name in field 1.
                        Case "SS", "TR"
                            If NumTlb > 0 Then

                                MatStr = Replace(StrEstr(1), "OP", "")
                                If CercaStazioneCele(MatStr, NumTlb, npag) Then
                                    npag += 1
                                    ReDim Preserve Libretto.LibStaz(NumTlb).NomePtoRil(npag), Libretto.LibStaz(NumTlb).AzimPtoRil(npag), Libretto.LibStaz(NumTlb).ZenPtoRil(npag)
                                    ReDim Preserve Libretto.LibStaz(NumTlb).HPrPtoRil(npag), Libretto.LibStaz(NumTlb).DistPtoRil(npag)
                                    ReDim Preserve Libretto.LibStaz(NumTlb).DescrPtoRil(npag)
                                    ReDim Preserve Libretto.LibStaz(NumTlb).CodePtoRil(npag)

                                    Libretto.LibStaz(NumTlb).NomePtoRil(npag) = Replace(StrEstr(2), "FP", "")
                                    ' Angles are stored in a 400-unit full circle, as the 400 and
                                    ' 200 complements and the π/200 factor show. For an AL angle,
                                    ' if AngleRW5 gives 50.0000 the stored azimuth is 350.0000.
                                    If StrEstr(3).StartsWith("AR") = True Then
                                        Asta = Val(StrEstr(3).Replace("AR", ""))
                                        Libretto.LibStaz(NumTlb).AzimPtoRil(npag) = AngleRW5(tipomatrice, Asta)
                                    ElseIf StrEstr(3).StartsWith("AZ") = True Then
                                        Asta = Val(StrEstr(3).Replace("AZ", ""))
                                        Libretto.LibStaz(NumTlb).AzimPtoRil(npag) = AngleRW5(tipomatrice, Asta)
                                    ElseIf StrEstr(3).StartsWith("AL") = True Then
                                        Asta = Val(StrEstr(3).Replace("AL", ""))
                                        Libretto.LibStaz(NumTlb).AzimPtoRil(npag) = 400 - AngleRW5(tipomatrice, Asta)
                                    End If
                                    If StrEstr(4).StartsWith("ZE") Then
                                        Asta = Val(StrEstr(4).Replace("ZE", ""))
                                        Libretto.LibStaz(NumTlb).ZenPtoRil(npag) = AngleRW5(tipomatrice, Asta)
                                    ElseIf StrEstr(4).StartsWith("VA") Then
                                        Asta = Val(StrEstr(4).Replace("VA", ""))
                                        ' For a VA angle the zenith is 200 minus the converted
                                        ' value. For example, a converted 5.0000 is stored as
                                        ' 195.0000.
                                        Libretto.LibStaz(NumTlb).ZenPtoRil(npag) = 200 - AngleRW5(tipomatrice, Asta)
                                    End If
                                    If StrEstr(5).StartsWith("SD") Then
                                        Libretto.LibStaz(NumTlb).DistPtoRil(npag) = Val(StrEstr(5).Replace("SD", ""))
                                    ElseIf StrEstr(5).StartsWith("HD") Then
                                        ' A horizontal distance is turned into a slope distance by
                                        ' dividing by the sine of the zenith. For example, HD100
                                        ' at zenith 95 gives 100 / sin(85.5°) ≈ 100 / 0.99692 ≈
                                        ' 100.31. The zenith must therefore be set from field 4
                                        ' before this step.
                                        Libretto.LibStaz(NumTlb).DistPtoRil(npag) = Val(StrEstr(5).Replace("HD", "")) / (Math.Sin(Libretto.LibStaz(NumTlb).ZenPtoRil(npag) * Math.PI / 200))
                                    End If
                                    Libretto.LibStaz(NumTlb).HPrPtoRil(npag) = AltaStaz
                                    If StrEstr(6) = "--" Then
                                        StrEstr(6) = "Nessuna"
                                    Else
                                        StrEstr(6) = Replace(StrEstr(6), "--", "")
                                    End If
                                    Libretto.LibStaz(NumTlb).DescrPtoRil(npag) = StrEstr(6)
                                    Libretto.LibStaz(NumTlb).CodePtoRil(npag) = UCase(StrEstr(6))
                                End If
                            End If
                        ' Backsight records are stored like shots but labelled Orientamento with
                        ' code OR. A BP0 backsight is skipped and adds no row.
                        Case "BR"
                            If NumTlb > 0 Then
                                MatStr = Replace(StrEstr(1), "OP", "")
                                If CercaStazioneCele(MatStr, NumTlb, npag) Then
                                    If StrEstr(2).Trim <> "BP0" Then
                                        npag += 1
                                        ReDim Preserve Libretto.LibStaz(NumTlb).NomePtoRil(npag), Libretto.LibStaz(NumTlb).AzimPtoRil(npag), Libretto.LibStaz(NumTlb).ZenPtoRil(npag)
                                        ReDim Preserve Libretto.LibStaz(NumTlb).HPrPtoRil(npag), Libretto.LibStaz(NumTlb).DistPtoRil(npag)
                                        ReDim Preserve Libretto.LibStaz(NumTlb).DescrPtoRil(npag)
                                        ReDim Preserve Libretto.LibStaz(NumTlb).CodePtoRil(npag)

                                        Libretto.LibStaz(NumTlb).NomePtoRil(npag) = Replace(StrEstr(2), "BP", "")
                                        If StrEstr(3).StartsWith("AR") = True Then
                                            Asta = Val(StrEstr(3).Replace("AR", ""))
                                            Libretto.LibStaz(NumTlb).AzimPtoRil(npag) = AngleRW5(tipomatrice, Asta)
                                        ElseIf StrEstr(3).StartsWith("AZ") = True Then
                                            Asta = Val(StrEstr(3).Replace("AZ", ""))
                                            Libretto.LibStaz(NumTlb).AzimPtoRil(npag) = AngleRW5(tipomatrice, Asta)
                                        ElseIf StrEstr(3).StartsWith("AL") = True Then
                                            Asta = Val(StrEstr(3).Replace("AL", ""))
                                            Libretto.LibStaz(NumTlb).AzimPtoRil(npag) = 400 - AngleRW5(tipomatrice, Asta)
                                        End If
                                        If StrEstr(4).StartsWith("ZE") Then
                                            Asta = Val(StrEstr(4).Replace("ZE", ""))
                                            Libretto.LibStaz(NumTlb).ZenPtoRil(npag) = AngleRW5(tipomatrice, Asta)
                                        ElseIf StrEstr(4).StartsWith("VA") Then
                                            Asta = Val(StrEstr(4).Replace("VA", ""))
                                            Libretto.LibStaz(NumTlb).ZenPtoRil(npag) = 200 - AngleRW5(tipomatrice, Asta)
                                        End If
                                        If StrEstr(5).StartsWith("SD") Then
                                            Libretto.LibStaz(NumTlb).DistPtoRil(npag) = Val(StrEstr(5).Replace("SD", ""))
                                        ElseIf StrEstr(5).StartsWith("HD") Then
                                            Libretto.LibStaz(NumTlb).DistPtoRil(npag) = Val(StrEstr(5).Replace("HD", "")) / (Math.Sin(Libretto.LibStaz(NumTlb).ZenPtoRil(npag) * Math.PI / 200))
                                        End If
                                        Libretto.LibStaz(NumTlb).HPrPtoRil(npag) = AltaStaz
                                        Libretto.LibStaz(NumTlb).DescrPtoRil(npag) = "Orientamento"
                                        Libretto.LibStaz(NumTlb).CodePtoRil(npag) = "OR"
                                    End If
                                End If
                            End If
                        Case Else
                            ' Lines starting with --GNSS are scanned for PDOPMax=. Its value
                            ' becomes the current PDOP and also overwrites the PDOP of the last
                            ' baseline of the current base, if one exists.
                            If StrEstr(0).StartsWith("--GNSS") Then
                                For i = 0 To numstr - 1
                                    If InStr(StrEstr(i), "PDOPMax=") <> 0 Then
                                        StrEstr(i) = Replace(StrEstr(i), "PDOPMax=", "")
                                        Pdop = Val(StrEstr(i))
                                        If NumStaz > 0 And NumPar > 0 Then
                                            Libretto.LibGPS(NumStaz).Pdop(NumPar) = Pdop
                                        End If
                                    End If
                                Next

                            End If

                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any exception inside the loop ends the import here. The reader is closed, but the
            ' partly filled Libretto is not cleared.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            cSr.Close()
            Return False
        End Try
        Libretto.Titolo = Ambiente
        Libretto.Annotazioni = "FieldGenius Controller formato raw"
        ' The provisional timestamp set at the start is replaced by the job date. If no JB record
        ' was read, DataJob keeps its default Date value.
        Libretto.DataOra = Format(DataJob, "dd/MM/yyyy")
        cSr.Close()
        cSr.Dispose()
        MioGeo = Nothing

        ' The import is rejected only when every counter is still 0, meaning no record type stored
        ' anything.
        If NumTlb = 0 And NumStaz = 0 And NumRil = 0 And NumLatLong = 0 And NumXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' Duplicate GPS measures are removed only when OpAgg3 is checked. The two calls after
            ' it run on every successful import, after Libretto is complete.
            If OpAgg3.Checked = True Then
                EliminaMisureGpsDoppie()
            End If
            SistemaPuntiLatLongSuBase()
            AggiungiVRS()
            Return True
        End If

    End Function


End Class
