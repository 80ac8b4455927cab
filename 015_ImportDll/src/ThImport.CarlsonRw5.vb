' Reads an RW5 field-book text file line by line and loads its records into the shared Libretto
' structure: total-station setups with their observations, GPS bases with baseline points,
' lat/long GPS points and, when enabled, coordinate points. Each line is split on commas and
' dispatched on its first field. Many records only set running values (heights, angle mode,
' precisions, last description) that later records copy into the entries they create, so the order
' of records in the file decides the result. Backsight readings are held in a local setup until a
' free-station record turns them into the first measurements of a new station. After the whole
' file is read, the title is set and, if anything was imported, follow-up routines run on
' Libretto.
Imports System.IO
Imports System.IO.Ports
Imports ThOleFunction
Imports ThDataStorage
Imports ThYCDll
Imports System.Math
Imports CoordinateSystem
Imports Thermodynamic
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Parses the file at FileStrum into Libretto; NomeJob becomes the title unless a JB record
    ''' supplies one. Returns True when at least one record was stored. Returns False when nothing
    ''' was recognised, or when an exception stops the read; in that case a message box is shown and
    ''' Libretto keeps whatever was filled before the failure.
    ''' </summary>
    Private Function Importa_Carlson_RW5(FileStrum As String, NomeJob As String) As Boolean
        'Dichiarazioni azioni strumentali 
        Dim HAntPtoRil As Single
        ' Instrument height from the latest HI token of an LS record; copied into each station
        ' opened afterwards and refreshed on each SS/BD/BR measurement.
        Dim HStazStrum As Single
        ' Covariance terms of the current GPS point: G2 fills indices 1, 4 and 6, G3 fills 2, 3
        ' and 5, so reading 1 to 6 gives XX, XY, XZ, YY, YZ, ZZ; index 0 is not used.
        Dim EList(6) As Single
        ' PDOP and GDOP start at 3 and keep the last value read from a note line; G1 points take
        ' both, GPS records take PDop only.
        Dim PDop As Single
        Dim GDop As Single
        Dim Line As String
        ' Reused for two purposes: the joined covariance string in G3 and the station name to look
        ' up in SS/BD/BR.
        Dim LibMx As String
        ' Starts as the caller's job name and is replaced by the trimmed second field of each JB
        ' record, so the last JB wins.
        Dim NomeJob2 As String
        ' Each counter is the upper bound of its Libretto array and so the index of the last
        ' entry; NumGPSPto and NumMis restart at 0 for each new base or station.
        Dim NumStaz As Short
        Dim NumGPS As Short
        Dim NumGPSPto As Short
        Dim NumLL As Short
        Dim NumXYZ As Short
        Dim NumMis As Short
        Dim RifAz As Short
        Dim Data1 As Date
        ' Description of the last GPS record; following G1 baseline points take it as description
        ' and, in upper case, as code. It is "nn" until a GPS record appears.
        Dim CodePtoRil As String
        ' Set only when a note line contains at least one recognised quality token, so other notes
        ' leave the stored GPS values untouched.
        Dim Ps As Boolean
        Dim Hprec As Single
        Dim Vprec As Single
        ' Target height from the latest HR token; unlike HAntPtoRil it is not zeroed by OpAgg5,
        ' and it goes to every RS and SS/BD/BR observation.
        Dim HPrPtoRilMed As Single
        ' Field count returned by estrai for the current line; the fields themselves are read from
        ' StrEstr.
        Dim nUnita As Short
        Dim NSat As Short
        ' Solution quality code from the STATUS token; it carries over to later notes until
        ' another STATUS token changes it.
        Dim nLiv As Short
        Dim Lat As Double
        Dim Lon As Double
        Dim gHellips As Double
        Dim X As Double
        Dim Y As Double
        Dim Z As Double

        ' Holds RS readings until an SP record marked --FREESTN copies them into a new station;
        ' index 0 stays unused.
        Dim StazStrum As LibrettoTPS 'Libretto Strumento


        ' Return value: set True only when something was imported.
        Dim errore As Boolean


        ' Converts the latitude, longitude and ellipsoid height of each BP base into geocentric X,
        ' Y, Z.
        Dim CalcGps As New CalcGPS

        'Azzeramento variabili
        NumStaz = 0
        NumGPS = 0
        NumMis = 0
        NumLL = 0
        NumXYZ = 0

        ' Angle mode passed to AngleRW5 for every angle; stays 1 when no MO record with more than
        ' six fields is found.
        RifAz = 1
        Hprec = 0
        Vprec = 0

        ' Discards any previous import. Every array keeps slot 0 empty, and entries are appended
        ' from index 1 with ReDim Preserve.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' Number of buffered RS readings since the last free station; reset to 0 after they are
        ' copied.
        Dim NumOrientam As Short
        NumOrientam = 0
        ReDim StazStrum.NomePtoRil(NumOrientam)
        ReDim StazStrum.AzimPtoRil(NumOrientam)
        ReDim StazStrum.ZenPtoRil(NumOrientam)
        ReDim StazStrum.DistPtoRil(NumOrientam)
        ReDim StazStrum.HPrPtoRil(NumOrientam)

        NomeJob2 = NomeJob

        ' Stamped here and again after the loop, so a completed read ends with the finishing time.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        ' Opened with the encoding chosen by GetFileEncoding; it is closed either in the Catch
        ' block or after the loop.
        Dim streamr As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim i As Short
        'leggo f e creo la libreria delle stazioni

        HAntPtoRil = 0
        HPrPtoRilMed = 0
        HStazStrum = 0
        ' Defaults for any GPS point read before a note line supplies PDOP or GDOP.
        PDop = 3
        GDop = 3
        ' Placeholder description until a GPS record sets CodePtoRil.
        CodePtoRil = "nn"

        Try

            ' Single pass over the file; only the running values above carry information from
            ' earlier lines to later ones.
            Do Until streamr.EndOfStream
                Line = streamr.ReadLine
                nUnita = estrai(",", Line, 11)

                ' Only lines for which estrai reports more than one field are dispatched on
                ' StrEstr(0), the record type.
                If nUnita > 1 Then
                    Select Case StrEstr(0)
                        '"GPS" indica le basi o i vettori, dichiarando ogni punto rilevato [PN] e le coordinate del punto 1
                        Case "MO" 'dichiarazione dell'unita di misura per angoli e distanze, può essere metric (=1) che corrisponde ai gradi sesagesimali e ai metri, feet (=0) che corrisponde ad angoli in DMS (gradi minuti secondi) o dms, distanze in feet, per le coordinate ENH, degrees (=2) per angoli in gradi decimali, distanze in feet, coordinate LLH
                            ' Example: a seventh field "AU1" becomes "1", giving RifAz = 1.
                            ' Convert.ToInt16 throws on non-numeric text, which ends the import
                            ' through the Catch.
                            If nUnita > 6 Then RifAz = Convert.ToInt16(StrEstr(6).Replace("AU", "")) '= 1 metric; 0 feet; 2 degrees;
                        Case "JB" '"JB" nome del job o progetto 
                            NomeJob2 = StrEstr(1).Trim
                        Case "BP" '"BP" indica la stazione di lavoro,
                            ' A BP record without a name opens no base, so the G1 records after it
                            ' join the previous base, or are skipped if none exists yet.
                            If Not IsNothing(StrEstr(1)) _
                            AndAlso StrEstr(1) <> "" Then
                                NumGPS = NumGPS + 1
                                ' Resets the point counter so the G1 records after this line fill
                                ' the new base from index 1.
                                NumGPSPto = 0
                                ReDim Preserve Libretto.LibGPS(NumGPS)
                                ' Only NomePtoRil is sized here; the other per-point arrays of the
                                ' base are created by its first G1 record.
                                ReDim Preserve Libretto.LibGPS(NumGPS).NomePtoRil(NumGPSPto)

                                StrEstr(1) = Replace(StrEstr(1), "PN", "")
                                Libretto.LibGPS(NumGPS).NomeStaz = StrEstr(1)


                                StrEstr(5) = Replace(StrEstr(5), "AG", "")
                                ' Val reads the leading number after "AG" and gives 0 when there
                                ' is none; for example "AG1.800" gives 1.8.
                                Libretto.LibGPS(NumGPS).HBase = Val(StrEstr(5))

                                StrEstr(7) = Replace(StrEstr(7), "--", "")
                                ' An empty description or a bare "--" becomes the default "Base
                                ' GPS".
                                If Trim(StrEstr(7)) = "" Then StrEstr(7) = "Base GPS"

                                Libretto.LibGPS(NumGPS).DescrStaz = StrEstr(7)

                                'Calcolo delle coordinate
                                StrEstr(2) = Replace(StrEstr(2), "LA", "")
                                ' DegToRad_1 turns the LA and LN text into radians for the
                                ' geocentric conversion below.
                                Lat = DegToRad_1(StrEstr(2))
                                StrEstr(3) = Replace(StrEstr(3), "LN", "")
                                Lon = DegToRad_1(StrEstr(3))


                                ' With fewer than five fields, the ellipsoid height of the
                                ' previous BP record is reused, or 0 for the first.
                                If nUnita >= 5 Then
                                    StrEstr(4) = Replace(StrEstr(4), "EL", "")
                                    gHellips = Val(StrEstr(4))
                                End If
                                ' X, Y and Z are filled by the call and then copied into the base.
                                CalcGps.GeograficheToGeocentriche(Lat, Lon, gHellips, 3, X, Y, Z)
                                Libretto.LibGPS(NumGPS).Geocentriche.X = X
                                Libretto.LibGPS(NumGPS).Geocentriche.Y = Y
                                Libretto.LibGPS(NumGPS).Geocentriche.Z = Z

                                'Date
                                Libretto.LibGPS(NumGPS).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(NumGPS).DataFine = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(NumGPS).OraInizio = Format(Now, "HH:mm")
                                Libretto.LibGPS(NumGPS).OraFine = Format(Now, "HH:mm")

                            End If
                        Case "LS" 'utilizzato per registrare stazioni topografiche e punti visti 
                            ' Fields 1 to 4 may hold HR and HI in any order. Other tokens are
                            ' ignored, and a height that is absent keeps its earlier value.
                            For i = 1 To 4

                                If StrEstr(i).StartsWith("HR") Then
                                    HAntPtoRil = Val(Replace(StrEstr(i), "HR", ""))
                                    HPrPtoRilMed = Val(Replace(StrEstr(i), "HR", ""))


                                    ' With OpAgg5 checked the GPS antenna height is forced to 0,
                                    ' while HPrPtoRilMed still keeps the HR value for
                                    ' total-station observations.
                                    If Me.OpAgg5.Checked Then HAntPtoRil = 0
                                ElseIf StrEstr(i).StartsWith("HI") Then
                                    HStazStrum = Val(Replace(StrEstr(i), "HI", ""))
                                End If
                            Next
                        Case "GPS"
                            ' Each GPS record opens a new lat/long point; the prefix letters are
                            ' removed before the numbers are read.
                            StrEstr(1) = Replace(StrEstr(1), "PN", "")
                            StrEstr(2) = Replace(StrEstr(2), "LA", "")
                            StrEstr(3) = Replace(StrEstr(3), "LN", "")
                            StrEstr(4) = Replace(StrEstr(4), "EL", "")
                            StrEstr(5) = Replace(StrEstr(5), "--", "")
                            If Trim(StrEstr(5)) = "" Then StrEstr(5) = "nn"

                            NumLL = NumLL + 1
                            ReDim Preserve Libretto.LibLatLong(NumLL)
                            Libretto.LibLatLong(NumLL).NomePtoRil = StrEstr(1)

                            Libretto.LibLatLong(NumLL).LatPtoRil = DegToRad_1(StrEstr(2))
                            Libretto.LibLatLong(NumLL).LongPtoRil = DegToRad_1(StrEstr(3))
                            Libretto.LibLatLong(NumLL).HEllPtoRil = Val(StrEstr(4))
                            Libretto.LibLatLong(NumLL).HAnt = HAntPtoRil
                            Libretto.LibLatLong(NumLL).DescrPtoRil = StrEstr(5)
                            ' Description and code share the same text, the code in upper case.
                            Libretto.LibLatLong(NumLL).CodePtoRil = StrEstr(5).ToUpper
                            ' These are the values of the last note line read before this record;
                            ' a note line that follows the record overwrites them.
                            Libretto.LibLatLong(NumLL).PDop = PDop
                            Libretto.LibLatLong(NumLL).HPrec = Hprec
                            Libretto.LibLatLong(NumLL).VPrec = Vprec
                            Libretto.LibLatLong(NumLL).Matrice = "0,0,0,0,0,0"
                            ' Remembered so that later G1 baseline points get this description.
                            CodePtoRil = StrEstr(5)

                        Case "G0" 'Indica l'ora e il giorno a cui è stata acquisita l'osservazione gps
                            ' A G0 time stamp goes to the last baseline point and to the last
                            ' lat/long point, whichever exist. If the text is not a date, the
                            ' import time is used instead.
                            If IsDate(StrEstr(1).Trim) Then
                                Data1 = Convert.ToDateTime(StrEstr(1).Trim)
                                ' NumGPSPto > 0 ensures DataRil has already been sized by a G1
                                ' record of this base.
                                If NumGPS > 0 And NumGPSPto > 0 Then
                                    Libretto.LibGPS(NumGPS).DataRil(NumGPSPto) = Format(Data1, "dd/MM/yyyy")
                                    Libretto.LibGPS(NumGPS).OraRil(NumGPSPto) = Format(Data1, "HH:mm")
                                End If
                                If NumLL > 0 Then
                                    Libretto.LibLatLong(NumLL).DataRil = Format(Data1, "dd/MM/yyyy")
                                    Libretto.LibLatLong(NumLL).OraRil = Format(Data1, "HH:mm")
                                End If

                            Else
                                If NumGPS > 0 And NumGPSPto > 0 Then
                                    Libretto.LibGPS(NumGPS).DataRil(NumGPSPto) = Format(Now, "dd/MM/yyyy")
                                    Libretto.LibGPS(NumGPS).OraRil(NumGPSPto) = Format(Now, "HH:mm")
                                End If
                                If NumLL > 0 Then
                                    Libretto.LibLatLong(NumLL).DataRil = Format(Now, "dd/MM/yyyy")
                                    Libretto.LibLatLong(NumLL).OraRil = Format(Now, "HH:mm")
                                End If
                            End If
                        Case "G1" 'Indica dove sta la stazione GPS sul terreno ossia la coppia di punti collegati nella base
                            ' G1 records that appear before any named BP record are skipped.
                            If NumGPS > 0 Then
                                ' All per-point arrays of the base grow together, so one index
                                ' addresses every value of a point.
                                NumGPSPto += 1
                                ReDim Preserve Libretto.LibGPS(NumGPS).NomePtoRil(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).BaselinePtoRil(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).HAntenna(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).CodePtoRil(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).DescrPtoRil(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).Matrice(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).Pdop(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).Gdop(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).Hprec(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).Vprec(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).NSat(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).Qual(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).DataRil(NumGPSPto)
                                ReDim Preserve Libretto.LibGPS(NumGPS).OraRil(NumGPSPto)

                                StrEstr(2) = Replace(StrEstr(2), "PN", "")
                                Libretto.LibGPS(NumGPS).NomePtoRil(NumGPSPto) = StrEstr(2)

                                Libretto.LibGPS(NumGPS).HAntenna(NumGPSPto) = HAntPtoRil
                                ' The point has no description of its own. It takes CodePtoRil
                                ' from the last GPS record, or "nn" if none has appeared.
                                Libretto.LibGPS(NumGPS).DescrPtoRil(NumGPSPto) = CodePtoRil
                                Libretto.LibGPS(NumGPS).CodePtoRil(NumGPSPto) = CodePtoRil.ToUpper


                                StrEstr(3) = Replace(StrEstr(3), "DX", "")
                                StrEstr(4) = Replace(StrEstr(4), "DY", "")
                                StrEstr(5) = Replace(StrEstr(5), "DZ", "")


                                ' Baseline components DX, DY and DZ, read after their prefixes are
                                ' removed; a missing number gives 0.
                                Libretto.LibGPS(NumGPS).BaselinePtoRil(NumGPSPto).X = Val(StrEstr(3))
                                Libretto.LibGPS(NumGPS).BaselinePtoRil(NumGPSPto).Y = Val(StrEstr(4))
                                Libretto.LibGPS(NumGPS).BaselinePtoRil(NumGPSPto).Z = Val(StrEstr(5))


                                ' Current running precision values; a following note line replaces
                                ' them and also adds satellites and status.
                                Libretto.LibGPS(NumGPS).Pdop(NumGPSPto) = PDop
                                Libretto.LibGPS(NumGPS).Gdop(NumGPSPto) = GDop
                                Libretto.LibGPS(NumGPS).Hprec(NumGPSPto) = Hprec
                                Libretto.LibGPS(NumGPS).Vprec(NumGPSPto) = Vprec
                            End If
                        Case "G2" 'Matrice ECEF
                            StrEstr(1) = Replace(StrEstr(1), "VX", "")
                            StrEstr(2) = Replace(StrEstr(2), "VY", "")
                            StrEstr(3) = Replace(StrEstr(3), "VZ", "")

                            'quesiti variabili usati in G2 e G3
                            EList(1) = Val(StrEstr(1)) 'XX
                            ' Field order VX, VY, VZ maps to the diagonal slots 1, 4 and 6.
                            EList(4) = Val(StrEstr(2)) 'YY
                            EList(6) = Val(StrEstr(3)) 'ZZ

                            If NumGPS > 0 And NumGPSPto > 0 Then
                                ' G2 resets the stored matrix to six zeros. The full string is
                                ' written only by the G3 that follows, so a G2 without a G3 leaves
                                ' zeros.
                                Libretto.LibGPS(NumGPS).Matrice(NumGPSPto) = "0,0,0,0,0,0"
                            End If
                            If NumLL > 0 Then
                                Libretto.LibLatLong(NumLL).Matrice = "0,0,0,0,0,0"
                            End If

                        Case "G3" 'Matrice ECEF
                            StrEstr(1) = Replace(StrEstr(1), "XY", "")
                            StrEstr(2) = Replace(StrEstr(2), "XZ", "")
                            StrEstr(3) = Replace(StrEstr(3), "YZ", "")

                            'quesiti variabili usati in G2 e G3
                            EList(2) = Val(StrEstr(1)) 'XY
                            ' XY, XZ and YZ fill slots 2, 3 and 5, completing the order XX, XY,
                            ' XZ, YY, YZ, ZZ.
                            EList(3) = Val(StrEstr(2)) 'XZ
                            EList(5) = Val(StrEstr(3)) 'YZ


                            If NumGPS > 0 And NumGPSPto > 0 Then
                                ' Example: VX0.0001, VY0.0002, VZ0.0003 followed by XY0, XZ0, YZ0
                                ' give a string built from 0.0001, 0, 0, 0.0002, 0, 0.0003, each
                                ' formatted by MyOutFormat with the pattern "0.000000000".
                                LibMx = MyOutFormat(EList(1), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(2), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(3), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(4), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(5), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(6), "0.000000000", False)
                                Libretto.LibGPS(NumGPS).Matrice(NumGPSPto) = LibMx
                            End If
                            ' The same string also goes to the last lat/long point, so one G2/G3
                            ' pair can update both a baseline point and a lat/long point.
                            If NumLL > 0 Then
                                LibMx = MyOutFormat(EList(1), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(2), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(3), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(4), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(5), "0.000000000", False) & "," & _
                                             MyOutFormat(EList(6), "0.000000000", False)
                                Libretto.LibLatLong(NumLL).Matrice = LibMx
                            End If

                        Case "GS", "--GS"
                            ' GS points are stored as local coordinates only when OpAgg3 is
                            ' checked.
                            If OpAgg3.Checked Then
                                StrEstr(2) = Replace(StrEstr(2), "N", "")
                                StrEstr(2) = Replace(StrEstr(2), "E", "")
                                StrEstr(2) = Trim(StrEstr(2))

                                StrEstr(3) = Replace(StrEstr(3), "N", "")
                                StrEstr(3) = Replace(StrEstr(3), "E", "")
                                StrEstr(3) = Trim(StrEstr(3))

                                StrEstr(4) = Replace(StrEstr(4), "EL", "")
                                StrEstr(4) = Trim(StrEstr(4))

                                NumXYZ = NumXYZ + 1
                                ReDim Preserve Libretto.LibXYZ(NumXYZ)

                                ' Field 3 is stored as X, field 2 as Y and field 4, after "EL" is
                                ' removed, as Z; Val gives 0 where a number is missing.
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.X = Val(StrEstr(3))
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.Y = Val(StrEstr(2))
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.Z = Val(StrEstr(4))
                                StrEstr(1) = Replace(StrEstr(1), "PN", "")
                                Libretto.LibXYZ(NumXYZ).NomePtoRil = StrEstr(1)
                                ' A GS record takes its description from field 6, while SP uses
                                ' field 5.
                                Libretto.LibXYZ(NumXYZ).DescrPtoRil = StrEstr(6).Replace("--", "")
                                Libretto.LibXYZ(NumXYZ).CodePtoRil = StrEstr(6).ToUpper.Replace("--", "")
                            End If

                        Case "SP" 'Indica lo spot 
                            ' Same coordinate handling as GS, again only with OpAgg3 checked.
                            If OpAgg3.Checked Then
                                StrEstr(2) = Replace(StrEstr(2), "N", "")
                                StrEstr(2) = Replace(StrEstr(2), "E", "")
                                StrEstr(2) = Trim(StrEstr(2))

                                StrEstr(3) = Replace(StrEstr(3), "N", "")
                                StrEstr(3) = Replace(StrEstr(3), "E", "")
                                StrEstr(3) = Trim(StrEstr(3))

                                StrEstr(4) = Replace(StrEstr(4), "EL", "")
                                StrEstr(4) = Trim(StrEstr(4))

                                NumXYZ = NumXYZ + 1
                                ReDim Preserve Libretto.LibXYZ(NumXYZ)

                                Libretto.LibXYZ(NumXYZ).PosPtoRil.X = Val(StrEstr(3))
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.Y = Val(StrEstr(2))
                                Libretto.LibXYZ(NumXYZ).PosPtoRil.Z = Val(StrEstr(4))
                                StrEstr(1) = Replace(StrEstr(1), "PN", "")
                                Libretto.LibXYZ(NumXYZ).NomePtoRil = StrEstr(1)
                                Libretto.LibXYZ(NumXYZ).DescrPtoRil = StrEstr(5).Replace("--", "")
                                Libretto.LibXYZ(NumXYZ).CodePtoRil = StrEstr(5).ToUpper.Replace("--", "")
                            End If
                            ' Whatever the state of OpAgg3, an SP record described as "--FREESTN"
                            ' opens a new station and empties the RS buffer.
                            If StrEstr(5).ToUpper.Trim = "--FREESTN" Then
                                NumStaz = NumStaz + 1
                                NumMis = 0
                                ReDim Preserve Libretto.LibStaz(NumStaz)
                                ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(NumMis)

                                StrEstr(1) = Replace(StrEstr(1), "PN", "")
                                Libretto.LibStaz(NumStaz).NomeStaz = StrEstr(1)
                                ' The station height is the last HI value, and the name is field 1
                                ' without "PN".
                                Libretto.LibStaz(NumStaz).HStaz = HStazStrum

                                ' A bare "--" becomes "Nessuna"; otherwise the dashes are removed
                                ' from the description.
                                If StrEstr(5) = "--" Then
                                    StrEstr(5) = "Nessuna"
                                Else
                                    StrEstr(5) = StrEstr(5).Replace("--", "")
                                End If
                                Libretto.LibStaz(NumStaz).DescrStaz = StrEstr(5)

                                ' Each buffered RS reading becomes a measurement of the new
                                ' station, in file order, described as "Orientamento" with an
                                ' empty code; NumMis ends equal to NumOrientam.
                                If NumOrientam > 0 Then
                                    For i = 1 To NumOrientam
                                        NumMis = NumMis + 1
                                        ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(NumMis)
                                        ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(NumMis)
                                        ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(NumMis)
                                        ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(NumMis)
                                        ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(NumMis)
                                        ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(NumMis)
                                        ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(NumMis)

                                        Libretto.LibStaz(NumStaz).NomePtoRil(NumMis) = StazStrum.NomePtoRil(i)
                                        Libretto.LibStaz(NumStaz).AzimPtoRil(NumMis) = StazStrum.AzimPtoRil(i)
                                        Libretto.LibStaz(NumStaz).ZenPtoRil(NumMis) = StazStrum.ZenPtoRil(i)
                                        Libretto.LibStaz(NumStaz).HPrPtoRil(NumMis) = StazStrum.HPrPtoRil(i)
                                        Libretto.LibStaz(NumStaz).DistPtoRil(NumMis) = StazStrum.DistPtoRil(i)
                                        Libretto.LibStaz(NumStaz).DescrPtoRil(NumMis) = "Orientamento"
                                        Libretto.LibStaz(NumStaz).CodePtoRil(NumMis) = ""
                                    Next
                                End If


                                ' Later RS readings refill the buffer from index 1 for the next
                                ' free station; the arrays keep their size and are simply
                                ' overwritten.
                                NumOrientam = 0
                            End If
                        Case "RS" 'Indica le osservazioni(collimazioni)
                            ' RS readings are only buffered, because the station they belong to is
                            ' opened by a later --FREESTN SP record.
                            NumOrientam = NumOrientam + 1

                            ReDim Preserve StazStrum.NomePtoRil(NumOrientam)
                            ReDim Preserve StazStrum.AzimPtoRil(NumOrientam)
                            ReDim Preserve StazStrum.ZenPtoRil(NumOrientam)
                            ReDim Preserve StazStrum.DistPtoRil(NumOrientam)
                            ReDim Preserve StazStrum.HPrPtoRil(NumOrientam)

                            StazStrum.NomePtoRil(NumOrientam) = StrEstr(1).Replace("PN", "")
                            ' Target height taken from the latest HR token.
                            StazStrum.HPrPtoRil(NumOrientam) = HPrPtoRilMed
                            ' Only a CR horizontal reading is recognised; with any other prefix
                            ' the azimuth stays 0.
                            If StrEstr(2).StartsWith("CR") Then
                                StrEstr(2) = StrEstr(2).Replace("CR", "")
                                StazStrum.AzimPtoRil(NumOrientam) = AngleRW5(RifAz, StrEstr(2))
                            End If
                            ' Both ZE and VA prefixes go through AngleRW5 in the same way.
                            If StrEstr(3).StartsWith("ZE") Then
                                StrEstr(3) = StrEstr(3).Replace("ZE", "")
                                StazStrum.ZenPtoRil(NumOrientam) = AngleRW5(RifAz, StrEstr(3))
                            ElseIf StrEstr(3).StartsWith("VA") Then
                                StrEstr(3) = StrEstr(3).Replace("VA", "")
                                StazStrum.ZenPtoRil(NumOrientam) = AngleRW5(RifAz, StrEstr(3))
                            End If
                            ' A slope distance is stored directly; a horizontal distance is
                            ' converted using the zenith just read.
                            If StrEstr(4).StartsWith("SD") Then
                                StazStrum.DistPtoRil(NumOrientam) = Val(StrEstr(4).Replace("SD", ""))
                            ElseIf StrEstr(4).StartsWith("HD") Then
                                ' The π/200 factor treats the zenith as gon. Example: zenith 100
                                ' gives sin(π/2) = 1, so HD 50 stays 50; zenith 50 gives sin(π/4)
                                ' ≈ 0.7071, so the stored distance is ≈ 70.71.
                                StazStrum.DistPtoRil(NumOrientam) = Val(StrEstr(4).Replace("HD", "")) / Math.Sin((StazStrum.ZenPtoRil(NumOrientam) * Math.PI / 200))
                            End If
                        Case "OC" 'Indica le battute
                            ' OC opens a new station named by field 1 without "OP"; the SS, BD and
                            ' BR records that follow add its measurements.
                            NumStaz = NumStaz + 1
                            NumMis = 0
                            ReDim Preserve Libretto.LibStaz(NumStaz)
                            ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(NumMis)
                            StrEstr(1) = Replace(StrEstr(1), "OP", "")
                            Libretto.LibStaz(NumStaz).NomeStaz = StrEstr(1)
                            ' HStaz takes the current HI value, and a description of "--" becomes
                            ' "Nessuna".
                            Libretto.LibStaz(NumStaz).HStaz = HStazStrum
                            If StrEstr(5) = "--" Then
                                StrEstr(5) = "Nessuna"
                            Else
                                StrEstr(5) = StrEstr(5).Replace("--", "")
                            End If
                            Libretto.LibStaz(NumStaz).DescrStaz = StrEstr(5)
                        Case "SS", "BD", "BR" 'Indica la base di partenza 
                            ' Measurements that arrive before any OC record or free station are
                            ' dropped.
                            If NumStaz > 0 Then
                                LibMx = StrEstr(1).Replace("OP", "")

                                ' The measurement is appended only when CercaStazioneCele, given
                                ' the name without "OP" and the current counters, returns True.
                                If CercaStazioneCele(LibMx, NumStaz, NumMis) Then

                                    NumMis = NumMis + 1
                                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(NumMis)
                                    ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(NumMis)
                                    ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(NumMis)
                                    ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(NumMis)
                                    ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(NumMis)
                                    ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(NumMis)
                                    ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(NumMis)


                                    ' Refreshes the station height with the latest HI, so an LS
                                    ' record placed between measurements changes the height of the
                                    ' whole station.
                                    Libretto.LibStaz(NumStaz).HStaz = HStazStrum

                                    Libretto.LibStaz(NumStaz).NomePtoRil(NumMis) = StrEstr(2).Replace("FP", "")
                                    ' AR, AZ and AL horizontal readings are stored the same way;
                                    ' any other prefix leaves 0.
                                    If StrEstr(3).StartsWith("AR") Then
                                        StrEstr(3) = StrEstr(3).Replace("AR", "")
                                        Libretto.LibStaz(NumStaz).AzimPtoRil(NumMis) = AngleRW5(RifAz, StrEstr(3))
                                    ElseIf StrEstr(3).StartsWith("AZ") Then
                                        StrEstr(3) = StrEstr(3).Replace("AZ", "")
                                        Libretto.LibStaz(NumStaz).AzimPtoRil(NumMis) = AngleRW5(RifAz, StrEstr(3))
                                    ElseIf StrEstr(3).StartsWith("AL") Then
                                        StrEstr(3) = StrEstr(3).Replace("AL", "")
                                        Libretto.LibStaz(NumStaz).AzimPtoRil(NumMis) = AngleRW5(RifAz, StrEstr(3))
                                    End If

                                    If StrEstr(4).StartsWith("ZE") Then
                                        StrEstr(4) = StrEstr(4).Replace("ZE", "")
                                        Libretto.LibStaz(NumStaz).ZenPtoRil(NumMis) = AngleRW5(RifAz, StrEstr(4))
                                    ElseIf StrEstr(4).StartsWith("VA") Then
                                        StrEstr(4) = StrEstr(4).Replace("VA", "")
                                        Libretto.LibStaz(NumStaz).ZenPtoRil(NumMis) = AngleRW5(RifAz, StrEstr(4))
                                    End If

                                    If StrEstr(5).StartsWith("SD") Then
                                        Libretto.LibStaz(NumStaz).DistPtoRil(NumMis) = Val(StrEstr(5).Replace("SD", ""))
                                    ElseIf StrEstr(5).StartsWith("HD") Then
                                        ' Same horizontal-to-slope conversion as for RS, using the
                                        ' zenith read from field 4.
                                        Libretto.LibStaz(NumStaz).DistPtoRil(NumMis) = Val(StrEstr(5).Replace("HD", "")) / Math.Sin((Libretto.LibStaz(NumStaz).ZenPtoRil(NumMis) * Math.PI / 200))
                                    End If
                                    Libretto.LibStaz(NumStaz).HPrPtoRil(NumMis) = HPrPtoRilMed
                                    ' A bare "--" means no note and becomes "Nessuna"; otherwise
                                    ' the dashes are removed, and the text is also stored in upper
                                    ' case as the code.
                                    If StrEstr(6) = "--" Then
                                        StrEstr(6) = "Nessuna"
                                    Else
                                        StrEstr(6) = StrEstr(6).Replace("--", "")
                                    End If
                                    Libretto.LibStaz(NumStaz).DescrPtoRil(NumMis) = StrEstr(6)
                                    Libretto.LibStaz(NumStaz).CodePtoRil(NumMis) = StrEstr(6).ToUpper

                                End If
                            End If
                        Case Else
                            ' Any other type starting with "--" is a note line whose fields are
                            ' scanned for quality tokens such as "PDOP:2.1".
                            If StrEstr(0).StartsWith("--") Then
                                ' Reset per note, so only a note with at least one recognised
                                ' token updates the stored points.
                                Ps = False
                                StrEstr(0) = StrEstr(0).Replace("--", "")
                                'Leggi se la stazione GPS e' ok 
                                For i = 0 To nUnita - 1
                                    ' Fields are trimmed because each label is tested with
                                    ' StartsWith and must open the field.
                                    StrEstr(i) = StrEstr(i).Trim
                                    If StrEstr(i).StartsWith("HSDV") Then
                                        ' HSDV and HSIG both set Hprec, and VSDV and VSIG both set
                                        ' Vprec; within one line the later token wins.
                                        Hprec = Val(Replace(StrEstr(i), "HSDV:", ""))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("VSDV") Then
                                        Vprec = Val(Replace(StrEstr(i), "VSDV:", ""))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("PDOP") Then
                                        PDop = Val(Replace(StrEstr(i), "PDOP:", ""))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("GDOP") Then
                                        GDop = Val(Replace(StrEstr(i), "GDOP:", ""))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("HSIG") Then
                                        Hprec = Val(Replace(StrEstr(i), "HSIG:", ""))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("VSIG") Then
                                        Vprec = Val(Replace(StrEstr(i), "VSIG:", ""))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("SATS") Then
                                        ' Satellite count, truncated to Short.
                                        NSat = CShort(Val(Replace(StrEstr(i), "SATS:", "")))
                                        Ps = True
                                    End If
                                    If StrEstr(i).StartsWith("STATUS") Then
                                        ' FIXED maps to 4, FLOAT to 5, DGPS to 2, and anything
                                        ' else to 0.
                                        Select Case StrEstr(i).Replace("STATUS:", "")
                                            Case "FIXED"
                                                nLiv = 4
                                            Case "FLOAT"
                                                nLiv = 5
                                            Case "DGPS"
                                                nLiv = 2
                                            Case Else
                                                nLiv = 0
                                        End Select
                                        Ps = True
                                    End If
                                Next

                                ' The values are written into the last baseline point and the last
                                ' lat/long point, overwriting what those points got when created;
                                ' a quantity absent from this note keeps its previous running
                                ' value.
                                If NumGPS > 0 And NumGPSPto > 0 And Ps Then
                                    Libretto.LibGPS(NumGPS).Pdop(NumGPSPto) = PDop
                                    Libretto.LibGPS(NumGPS).Gdop(NumGPSPto) = GDop
                                    Libretto.LibGPS(NumGPS).Hprec(NumGPSPto) = Hprec
                                    Libretto.LibGPS(NumGPS).Vprec(NumGPSPto) = Vprec
                                    Libretto.LibGPS(NumGPS).NSat(NumGPSPto) = NSat
                                    Libretto.LibGPS(NumGPS).Qual(NumGPSPto) = nLiv
                                End If
                                If NumLL > 0 And Ps Then
                                    Libretto.LibLatLong(NumLL).PDop = PDop
                                    Libretto.LibLatLong(NumLL).GDop = GDop
                                    Libretto.LibLatLong(NumLL).HPrec = Hprec
                                    Libretto.LibLatLong(NumLL).VPrec = Vprec
                                    Libretto.LibLatLong(NumLL).NSat = NSat
                                    Libretto.LibLatLong(NumLL).Qual = nLiv
                                End If
                            End If

                    End Select
                End If
            Loop

        Catch ex As Exception
            ' On any exception the reader is closed, a translated message is shown and False is
            ' returned, so the follow-up routines below do not run.
            streamr.Close()
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Return False
        End Try

        ' Title from the last JB record, or the caller's job name when the file has none.
        Libretto.Titolo = NomeJob2
        Libretto.Annotazioni = "Importazione file RW5"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        'chiudo i canali dei files
        streamr.Close()
        ' The reader is released only on this normal path; the Catch path closes it itself.
        streamr.Dispose()

        ' NumMis counts only the last station's measurements; any station still counts through
        ' NumStaz. When all counters are 0, a translated warning is shown.
        If NumStaz = 0 And NumGPS = 0 And NumMis = 0 And NumLL = 0 And NumXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' Nothing was recognised, so the function returns False and the follow-up routines are
            ' skipped.
            errore = False
        Else
            'check per punti doppi
            If Me.OpAgg4.Checked Then EliminaMisureGpsDoppie()
            'si riporta tutto nella base
            SistemaPuntiLatLongSuBase()

            'Aggiungi VRS per GPS, se richiesto
            AggiungiVRS()

            ' Reached only after EliminaMisureGpsDoppie (when OpAgg4 is checked),
            ' SistemaPuntiLatLongSuBase and AggiungiVRS have run, in that order, on the filled
            ' Libretto.
            errore = True
        End If

        ' True after a successful import, False when the file held no usable record.
        Return errore

    End Function


End Class
