' Reads a point export file line by line and loads its records into the shared Libretto book,
' which is cleared first. Only lines between the opening and closing point markers are parsed.
' Each line is split on "|" into the shared StrEstr array by estrai, and a type code in field 0
' picks the handling. Type 1 starts a new base station with geocentric coordinates. Type 2 adds a
' rover observation stored as a baseline from the latest base, or becomes a standalone
' latitude/longitude point if no base has appeared yet. After the read, SistemaPuntiLatLongSuBase
' and AggiungiVRS are called in that order before success is reported.
Imports System.IO
Imports System.IO.Ports
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Drawing.Imaging
Imports MediaDevices
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when at least one base or standalone point was imported. Returns False on an
    ''' exception or when nothing usable was found, and in both failure cases a message box is
    ''' shown.
    ''' </summary>
    Private Function Importa_PFCAD_GPSKit(ByVal FileStrum As String) As Boolean

        ' Record counters are incremented before use, so index 0 of every Libretto array stays
        ' empty and the filled entries run from 1 to the counter. GNS counts observations under
        ' the current base and restarts at 0 with each new base.
        Dim MNPR As Short
        Dim ANPR As Short
        Dim LNPR As Short
        Dim GNPR As Short, GNS As Short
        Dim BNPR As Short

        Dim Occorrenze As Short
        Dim LineaStr As String
        Dim i As Short

        Dim Lat As Double
        Dim Lon As Double
        Dim Hel As Double
        Dim X6 As Double
        Dim Y6 As Double
        Dim Z6 As Double

        ' Base and rover lines both use this to turn geographic coordinates in radians plus
        ' ellipsoidal height into geocentric X, Y, Z.
        Dim CalcGPS As New CalcGPS()

        MNPR = 0
        GNPR = 0
        ANPR = 0
        LNPR = 0
        BNPR = 0

        ' Drops any previously loaded book, so the import starts from a single unused slot in each
        ' array.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Dim NomeLibretto As String
        NomeLibretto = "PFCad GPS Kit"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        ' The encoding comes from GetFileEncoding, so the "§" separator and accented text can be
        ' matched when the lines are split.
        Dim reader As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Dim SezPoint As Boolean

        'Legge linea per linea il file
        SezPoint = False
        ' Any exception while parsing aborts the whole import, and the partly filled Libretto is
        ' left as it is.
        Try
            Do While reader.EndOfStream = False
                LineaStr = reader.ReadLine()
                ' The markers are compared exactly, so a marker with extra spaces or different
                ' case does not toggle the section flag and is parsed like any other line.
                If LineaStr = "[#<POINT]" Then
                    SezPoint = True
                    Continue Do
                End If
                If LineaStr = "[#POINT>]" Then
                    SezPoint = False
                    Continue Do
                End If
                ' Removing "Â" cleans the stray lead character that a UTF-8 "§" leaves when it is
                ' decoded with a single-byte code page.
                Occorrenze = estrai("|", LineaStr, 0)
                For i = 0 To Occorrenze - 1
                    StrEstr(i) = StrEstr(i).Replace("Â", "")
                Next i


                ' Lines with a single field, or lines outside the point section, are skipped.
                If Occorrenze > 1 And SezPoint Then
                    Select Case StrEstr(0)
                        ' Base station line: field 1 is the name, field 4 the ellipsoidal height,
                        ' field 5 the base height and field 6 the description.
                        Case "1"
                            GNPR = GNPR + 1
                            GNS = 0
                            ReDim Preserve Libretto.LibGPS(GNPR)
                            ReDim Preserve Libretto.LibGPS(GNPR).NomePtoRil(GNS)
                            Libretto.LibGPS(GNPR).NomeStaz = StrEstr(1)
                            Libretto.LibGPS(GNPR).HBase = Val(StrEstr(5))
                            ' An empty description becomes "Nessuna"; rover and standalone points
                            ' get the same default.
                            If StrEstr(6) = "" Then StrEstr(6) = "Nessuna"
                            Libretto.LibGPS(GNPR).DescrStaz = StrEstr(6)
                            ' Height and description must be taken now, because the split on "§"
                            ' below overwrites StrEstr.
                            Hel = Val(StrEstr(4))

                            Occorrenze = estrai("§", LineaStr, 0)
                            For i = 0 To Occorrenze - 1
                                StrEstr(i) = StrEstr(i).Replace("Â", "")
                            Next i
                            ' Here latitude and longitude are taken by position, from pieces 1 and
                            ' 2 of the "§" split, unlike rover lines, which search for the tags.
                            ' Val reads the leading number with a period as decimal separator, so
                            ' "Lat:45.5" gives 45.5 degrees, about 0.7941 radians.
                            Lat = Val(Replace(StrEstr(1), "Lat:", "")) * Math.PI / 180
                            Lon = Val(Replace(StrEstr(2), "Lon:", "")) * Math.PI / 180

                            ' This geocentric position is the reference from which every following
                            ' rover baseline is measured.
                            CalcGPS.GeograficheToGeocentriche(Lat, Lon, Hel, 3, X6, Y6, Z6)

                            Libretto.LibGPS(GNPR).Geocentriche.x = X6
                            Libretto.LibGPS(GNPR).Geocentriche.y = Y6
                            Libretto.LibGPS(GNPR).Geocentriche.z = Z6

                            ' No observation times are read from the line, so start and end are
                            ' both stamped with the import moment.
                            Libretto.LibGPS(GNPR).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(GNPR).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(GNPR).OraInizio = Format(Now, "HH:mm")
                            Libretto.LibGPS(GNPR).OraFine = Format(Now, "HH:mm")

                        Case "2"

                            ' A rover line belongs to the most recent base; without one it becomes
                            ' a standalone point in the Else branch.
                            If GNPR > 0 Then
                                GNS = GNS + 1
                                ' All per-observation arrays are grown together so that index GNS
                                ' stays aligned across them.
                                ReDim Preserve Libretto.LibGPS(GNPR).NomePtoRil(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).BaselinePtoRil(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).HAntenna(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).CodePtoRil(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).DescrPtoRil(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).Matrice(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).Pdop(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).Gdop(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).Hprec(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).Vprec(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).NSat(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).Qual(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).DataRil(GNS)
                                ReDim Preserve Libretto.LibGPS(GNPR).OraRil(GNS)
                                Libretto.LibGPS(GNPR).NomePtoRil(GNS) = StrEstr(1)
                                Hel = Val(StrEstr(4))
                                If StrEstr(6) = "" Then StrEstr(6) = "Nessuna"
                                Libretto.LibGPS(GNPR).DescrPtoRil(GNS) = StrEstr(6)
                                ' The code is the upper-cased description, not a separate field.
                                Libretto.LibGPS(GNPR).CodePtoRil(GNS) = UCase(StrEstr(6))

                                Libretto.LibGPS(GNPR).HAntenna(GNS) = Val(StrEstr(5))
                                ' Default covariance, kept when the line has no MATRIXCOV tag.
                                Libretto.LibGPS(GNPR).Matrice(GNS) = "0,0,0,0,0,0"
                                Occorrenze = estrai("§", LineaStr, 20)
                                For i = 0 To Occorrenze - 1
                                    StrEstr(i) = StrEstr(i).Replace("Â", "")
                                Next i
                                For i = 0 To Occorrenze - 1
                                    ' Tags are searched in every "§" piece, so their order does
                                    ' not matter. A missing Lat or Lon tag leaves the value from
                                    ' the previous line in place.
                                    If StrEstr(i).IndexOf("Lat:") >= 0 Then Lat = Val(Replace(StrEstr(i), "Lat:", "")) * Math.PI / 180
                                    If StrEstr(i).IndexOf("Lon:") >= 0 Then Lon = Val(Replace(StrEstr(i), "Lon:", "")) * Math.PI / 180
                                    If StrEstr(i).IndexOf("MATRIXCOV:") >= 0 Then
                                        Libretto.LibGPS(GNPR).Matrice(GNS) = Replace(StrEstr(i), "MATRIXCOV:", "")
                                        ' The covariance text is cut at the first "|" and only
                                        ' then passed to VerificaMatrice; a value without "|" is
                                        ' kept whole and not checked.
                                        If Libretto.LibGPS(GNPR).Matrice(GNS).IndexOf("|") >= 0 Then
                                            Libretto.LibGPS(GNPR).Matrice(GNS) = Libretto.LibGPS(GNPR).Matrice(GNS).Substring(0, Libretto.LibGPS(GNPR).Matrice(GNS).IndexOf("|"))
                                            VerificaMatrice(Libretto.LibGPS(GNPR).Matrice(GNS))
                                        End If
                                    End If
                                    If StrEstr(i).IndexOf("PDOP:") >= 0 Then Libretto.LibGPS(GNPR).Pdop(GNS) = Val(Replace(StrEstr(i), "PDOP:", ""))
                                    If StrEstr(i).IndexOf("GDOP:") >= 0 Then Libretto.LibGPS(GNPR).Gdop(GNS) = Val(Replace(StrEstr(i), "GDOP:", ""))
                                    If StrEstr(i).IndexOf("RNAV:") >= 0 Then Libretto.LibGPS(GNPR).Hprec(GNS) = Val(Replace(StrEstr(i), "RNAV:", ""))
                                    If StrEstr(i).IndexOf("RALT:") >= 0 Then Libretto.LibGPS(GNPR).Vprec(GNS) = Val(Replace(StrEstr(i), "RALT:", ""))
                                    If StrEstr(i).IndexOf("NSAT:") >= 0 Then Libretto.LibGPS(GNPR).NSat(GNS) = Val(Replace(StrEstr(i), "NSAT:", ""))
                                Next i
                                ' Hel holds field 4 of this line, read before the "§" split
                                ' replaced StrEstr.
                                CalcGPS.GeograficheToGeocentriche(Lat, Lon, Hel, 3, X6, Y6, Z6)

                                ' The baseline is rover minus base on each axis: a rover X of
                                ' 4,400,010 under a base X of 4,400,000 gives 10.
                                Libretto.LibGPS(GNPR).BaselinePtoRil(GNS).x = X6 - Libretto.LibGPS(GNPR).Geocentriche.x
                                Libretto.LibGPS(GNPR).BaselinePtoRil(GNS).y = Y6 - Libretto.LibGPS(GNPR).Geocentriche.y
                                Libretto.LibGPS(GNPR).BaselinePtoRil(GNS).z = Z6 - Libretto.LibGPS(GNPR).Geocentriche.z

                            Else
                                ' Standalone points keep latitude and longitude in radians instead
                                ' of a baseline.
                                LNPR = LNPR + 1

                                ReDim Preserve Libretto.LibLatLong(LNPR)
                                Libretto.LibLatLong(LNPR).NomePtoRil = StrEstr(1)
                                Libretto.LibLatLong(LNPR).HEllPtoRil = Val(StrEstr(4))
                                If StrEstr(6) = "" Then StrEstr(6) = "Nessuna"
                                Libretto.LibLatLong(LNPR).DescrPtoRil = StrEstr(6)
                                Libretto.LibLatLong(LNPR).CodePtoRil = UCase(StrEstr(6))
                                Libretto.LibLatLong(LNPR).HAnt = Val(StrEstr(5))
                                Libretto.LibLatLong(LNPR).Matrice = "0,0,0,0,0,0"
                                Occorrenze = estrai("§", LineaStr, 20)
                                For i = 0 To Occorrenze - 1
                                    StrEstr(i) = StrEstr(i).Replace("Â", "")
                                Next i
                                For i = 0 To Occorrenze - 1
                                    If StrEstr(i).IndexOf("Lat:") >= 0 Then Lat = Val(Replace(StrEstr(i), "Lat:", "")) * Math.PI / 180
                                    If StrEstr(i).IndexOf("Lon:") >= 0 Then Lon = Val(Replace(StrEstr(i), "Lon:", "")) * Math.PI / 180
                                    If StrEstr(i).IndexOf("MATRIXCOV:") >= 0 Then
                                        Libretto.LibLatLong(LNPR).Matrice = Replace(StrEstr(i), "MATRIXCOV:", "")
                                        If Libretto.LibLatLong(LNPR).Matrice.IndexOf("|") >= 0 Then
                                            Libretto.LibLatLong(LNPR).Matrice = Libretto.LibLatLong(LNPR).Matrice.Substring(0, Libretto.LibLatLong(LNPR).Matrice.IndexOf("|"))
                                            VerificaMatrice(Libretto.LibLatLong(LNPR).Matrice)
                                        End If
                                    End If
                                    If StrEstr(i).IndexOf("PDOP:") >= 0 Then Libretto.LibLatLong(LNPR).PDop = Val(Replace(StrEstr(i), "PDOP:", ""))
                                    If StrEstr(i).IndexOf("GDOP:") >= 0 Then Libretto.LibLatLong(LNPR).GDop = Val(Replace(StrEstr(i), "GDOP:", ""))
                                    If StrEstr(i).IndexOf("RNAV:") >= 0 Then Libretto.LibLatLong(LNPR).HPrec = Val(Replace(StrEstr(i), "RNAV:", ""))
                                    If StrEstr(i).IndexOf("RALT:") >= 0 Then Libretto.LibLatLong(LNPR).VPrec = Val(Replace(StrEstr(i), "RALT:", ""))
                                    If StrEstr(i).IndexOf("NSAT:") >= 0 Then Libretto.LibLatLong(LNPR).NSat = Val(Replace(StrEstr(i), "NSAT:", ""))
                                Next i
                                Libretto.LibLatLong(LNPR).LatPtoRil = Lat
                                Libretto.LibLatLong(LNPR).LongPtoRil = Lon
                            End If
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' The reader is closed before leaving, so the file is not held open after the error.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_PFCAD_GPSKit = False
            reader.Close()
            Exit Function
        End Try

        ' Title, notes and timestamp are set only after a read without exceptions.
        Libretto.Titolo = NomeLibretto
        Libretto.Annotazioni = "Importazione file in formato PFCad GPS Kit"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        reader.Close()
        reader.Dispose()

        ' When neither a base nor a standalone point was collected, the import is reported as
        ' invalid and the post-processing below is not run.
        If MNPR = 0 And GNPR = 0 And ANPR = 0 And LNPR = 0 And BNPR = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_PFCAD_GPSKit = False
            Exit Function
        End If

        ' These steps run only after a successful read and after the reader has been released.
        SistemaPuntiLatLongSuBase()

        AggiungiVRS()

        Importa_PFCAD_GPSKit = True

    End Function

End Class
