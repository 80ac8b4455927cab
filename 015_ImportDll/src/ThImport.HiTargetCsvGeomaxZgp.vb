' Two importers on the ThImport form read instrument export files into the shared Libretto
' structure. Each one first shrinks Libretto's survey arrays to a single unused slot 0. It then
' reads the file line by line, splits every line with estrai into the shared StrEstr array, and
' appends 1-based records to Libretto. The HiTarghet CSV path buffers every line as a PuntoGPS in
' a local array and then copies it to LibLatLong, and to LibXYZ when OpAgg1 is checked. The ZGP
' path dispatches on a record tag to fill LibGPS, LibLatLong, LibAllin and LibLivell directly.
' Both show a message and return False on a read exception or when no counted records were
' produced.
Imports Language.Lingue.ModGlobalTranslate
Imports Microsoft.VisualBasic.FileIO

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region " Codice specifico per Libretto "



#End Region


    ''' <summary>
    ''' Returns True when at least one point reached LibLatLong or LibXYZ. It returns False, with a
    ''' message box, on an exception while reading or when nothing was imported.
    ''' </summary>
    Private Function Importa_HiTarghetCSV(ByVal FileStrum As String) As Boolean
#Region "Importazione dati formato CSV esportato da HiTarghet"
        Dim NomeStazione As String
        Dim Puntideg As Integer
        Dim Ptop As PuntoGPS()
        Dim Ncriv As Integer
        Dim numtps As Short = 0
        Dim numgps As Short = 0
        Dim numallin As Short = 0
        Dim numlatlong As Short = 0
        Dim numxyz As Short = 0
        Dim LeggiFile As System.IO.StreamReader
        Dim Riga1 As String
        Dim CalcoloGps As New CalcGPS

        ' Every Libretto array restarts with only index 0, which the loops below leave empty, so
        ' the first record of each kind lands at index 1.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        NomeStazione = "HI Targhet"

        ' GetFileEncoding inspects the file so the reader decodes it with the right encoding
        ' before any line is split.
        LeggiFile = New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        ' The buffer grows in steps of 500. Reading the 501st line raises Puntideg to 1000 and
        ' keeps the first 500 points.
        Puntideg = 500
        ReDim Ptop(Puntideg)
        Ncriv = 0
        ' Only the reading loop is guarded; the copy into Libretto below runs outside the Try.
        Try
            Do Until LeggiFile.EndOfStream

                ' Every line read takes a slot, whatever its content, so Ncriv ends equal to the
                ' number of lines in the file.
                Ncriv = Ncriv + 1
                'Se i punti da leggere sono più grandi dell'array rilegge fino a che c'è spazio
                If Ncriv > Puntideg Then
                    'quando è pieno incrementa la dimensione dell'array
                    Puntideg = Puntideg + 500
                    ReDim Preserve Ptop(Puntideg)
                End If
                Riga1 = LeggiFile.ReadLine

                ' Splits the line on commas into StrEstr; the field numbers used below are
                ' positions in that split line.
                estrai(",", Riga1, 0)

                ' Reference is always empty here, so the filter in the copy loop below admits
                ' every parsed point.
                Ptop(Ncriv).Reference = ""
                Ptop(Ncriv).Nome = StrEstr(1)
                ' Field 2 goes to y and field 3 to x, so the order of the first two local
                ' coordinates is swapped relative to the columns.
                Ptop(Ncriv).PosLoc.y = Val(StrEstr(2))
                Ptop(Ncriv).PosLoc.x = Val(StrEstr(3))
                Ptop(Ncriv).PosLoc.z = Val(StrEstr(4))
                ' Fields 5 and 6 pass through DegToRad_HiTarghet before being stored as Lat and
                ' Lon.
                Ptop(Ncriv).Lat = DegToRad_HiTarghet(StrEstr(5))
                Ptop(Ncriv).Lon = DegToRad_HiTarghet(StrEstr(6))
                Ptop(Ncriv).H_Ell = CSng(Val(StrEstr(7)))
                Ptop(Ncriv).H_Ant = CSng(Val(StrEstr(8)))
                Ptop(Ncriv).V_Prec = CSng(Val(StrEstr(11)))
                ' Combines the two horizontal components in quadrature. For example, 0.003 and
                ' 0.004 give sqrt(0.000009 + 0.000016) = 0.005.
                Ptop(Ncriv).H_Prec = CSng(Math.Sqrt((Val(StrEstr(9)) ^ 2) + (Val(StrEstr(10)) ^ 2)))
                Ptop(Ncriv).Pdop = CSng(Val(StrEstr(22)))
                Ptop(Ncriv).NSat = CShort(Val(StrEstr(21)))
                Ptop(Ncriv).Descr = StrEstr(18)
                ' The file carries no covariance, so six zero terms are stored at indices 1 to 6;
                ' index 0 is unused.
                ReDim Ptop(Ncriv).MatrixVarCov(6)
                Ptop(Ncriv).MatrixVarCov(1) = 0.0#
                Ptop(Ncriv).MatrixVarCov(2) = 0.0#
                Ptop(Ncriv).MatrixVarCov(3) = 0.0#
                Ptop(Ncriv).MatrixVarCov(4) = 0.0#
                Ptop(Ncriv).MatrixVarCov(5) = 0.0#
                Ptop(Ncriv).MatrixVarCov(6) = 0.0#

            Loop
        Catch err As Exception
            ' On failure the reader is closed and False is returned, leaving Libretto with the
            ' arrays already reset.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & err.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            LeggiFile.Close()
            Return False
        End Try
        Libretto.Titolo = NomeStazione
        Libretto.Annotazioni = "Importazione Hi Targhet "
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        LeggiFile.Close()
        LeggiFile.Dispose()

        ' Drops the unused tail of the 500-step buffer so GetUpperBound below equals the number of
        ' lines read.
        ReDim Preserve Ptop(Ncriv)

        ' Visual Basic names are case-insensitive, so NumLatLong is the local numlatlong that the
        ' final validity test reads.
        NumLatLong = 0
        For i As Integer = 1 To Ptop.GetUpperBound(0)
            If Ptop(i).Reference = "" Then
                NumLatLong += 1
                ReDim Preserve Libretto.LibLatLong(NumLatLong)
                Libretto.LibLatLong(NumLatLong).NomePtoRil = Ptop(i).Nome
                Libretto.LibLatLong(NumLatLong).LatPtoRil = Ptop(i).Lat
                Libretto.LibLatLong(NumLatLong).LongPtoRil = Ptop(i).Lon
                Libretto.LibLatLong(NumLatLong).HEllPtoRil = Ptop(i).H_Ell
                Libretto.LibLatLong(NumLatLong).HAnt = Ptop(i).H_Ant
                Libretto.LibLatLong(NumLatLong).DescrPtoRil = Ptop(i).Descr
                ' Code and Gdop are never set from the CSV, so they carry the PuntoGPS defaults.
                Libretto.LibLatLong(NumLatLong).CodePtoRil = Ptop(i).Code
                Libretto.LibLatLong(NumLatLong).PDop = Ptop(i).Pdop
                Libretto.LibLatLong(NumLatLong).GDop = Ptop(i).Gdop
                Libretto.LibLatLong(NumLatLong).HPrec = Ptop(i).H_Prec
                Libretto.LibLatLong(NumLatLong).VPrec = Ptop(i).V_Prec
                Libretto.LibLatLong(NumLatLong).NSat = Ptop(i).NSat
                ' Each term's decimal comma is turned into a dot so commas only separate terms;
                ' with all-zero terms the result is "0,0,0,0,0,0".
                Libretto.LibLatLong(NumLatLong).Matrice = Ptop(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") + "," +
                    Ptop(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") + "," +
                    Ptop(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") + "," +
                    Ptop(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") + "," +
                    Ptop(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") + "," +
                    Ptop(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
            End If
        Next
        'Se indicato importa anche le coordinate geocentriche-----------------------------------------------------------
        If OpAgg1.Checked = True Then
            ' Geocentric export is optional and driven by the OpAgg1 check box on this form.
            numxyz = 0
            For i As Integer = 1 To Ptop.GetUpperBound(0)
                ' Points whose three local coordinates are all zero are skipped. Val returns 0 for
                ' blank or non-numeric fields, so points with empty coordinate columns never reach
                ' LibXYZ.
                If Ptop(i).PosLoc.x <> 0.0# Or Ptop(i).PosLoc.y <> 0.0# Or Ptop(i).PosLoc.z <> 0.0# Then
                    numxyz = numxyz + 1
                    ReDim Preserve Libretto.LibXYZ(numxyz)
                    Libretto.LibXYZ(numxyz).NomePtoRil = Ptop(i).Nome
                    Libretto.LibXYZ(numxyz).PosPtoRil = Ptop(i).PosLoc
                    Libretto.LibXYZ(numxyz).DescrPtoRil = Ptop(i).Descr
                    Libretto.LibXYZ(numxyz).CodePtoRil = Ptop(i).Code

                End If
            Next
        End If
#End Region
        ' numtps, numgps and numallin stay 0 in this importer, so success depends only on
        ' numlatlong or numxyz, and any file with at least one line passes.
        If numtps = 0 And numgps = 0 And numallin = 0 And numlatlong = 0 And numxyz = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Reads a pipe-separated ZGP file whose first field tags each record: JB sets the title and
    ''' notes, BS adds a rover to a GPS base session, LL adds a lat/long point, and PI adds
    ''' intersection alignments and optional levelling readings. Returns True and runs the lat/long
    ''' and VRS post-processing when any GPS, lat/long or alignment record was produced.
    ''' </summary>
    Private Function Importa_Geoamx_ZGP(ByVal FileStrum As String) As Boolean
#Region "Importazione dati da file formato ZGP"
        Dim NomeStazione As String
        Dim HlockStazione As String
        Dim NumBaseGps As Short
        Dim LeggiFile As System.IO.StreamReader
        Dim Riga1 As String
        Dim numtps As Short = 0
        Dim NPDGPS As Short
        Dim numgps As Short = 0
        Dim numallin As Short = 0
        Dim numlatlong As Short = 0
        Dim numlivell As Short = 0
        Dim numxyz As Short = 0
        Dim NumAllinPiu1 As Short
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim CalcoloGps As New CalcGPS
        ' Computed once, so every session from this file shares the same date.
        Dim FasiDataTps As String = Format(Now, "dd/MM/yyyy")

        numtps = 0
        numgps = 0
        numallin = 0
        numlatlong = 0
        numlivell = 0
        numxyz = 0
        ' Resets Libretto as the CSV importer does, so a new import never mixes with a previous
        ' one.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        NomeStazione = "Geomax ZGP GPS"

        LeggiFile = New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try
            Do Until LeggiFile.EndOfStream
                Riga1 = LeggiFile.ReadLine
                ' Only lines for which estrai returns more than 1 are parsed. Tags other than the
                ' four handled below are ignored.
                If estrai("|", Riga1, 16) > 1 Then
                    Select Case StrEstr(0)
                        Case "JB"
                            NomeStazione = StrEstr(1).Trim
                            ' Dashes are removed and the three fields are joined with commas. For
                            ' example, "A-1", "B", "C" give "A1,B,C".
                            HlockStazione = StrEstr(2).Trim.Replace("-", "") + "," + StrEstr(3).Trim.Replace("-", "") + "," + StrEstr(4).Trim.Replace("-", "")
                            Libretto.Titolo = NomeStazione
                            Libretto.Annotazioni = HlockStazione
                        Case "BS"
#Region "Sessione GPS"
                            'se il punto di stazione è assente lo integra
                            numgps = idBaseGps(StrEstr(1), NumBaseGps)
                            ' idBaseGps yields the session index for the base named in field 1.
                            ' NumBaseGps as it stands after that call is the rover count already
                            ' in that session.
                            NPDGPS = numgps

                            ReDim Preserve Libretto.LibGPS(NPDGPS).NomePtoRil(NumBaseGps)


                            ' Base height and coordinates are rewritten on every BS line of the
                            ' same session, so the last line for that base wins.
                            Libretto.LibGPS(NPDGPS).HBase = Val(StrEstr(5))
                            Libretto.LibGPS(NPDGPS).DescrStaz = "Base GPS"
                            Libretto.LibGPS(NPDGPS).Geocentriche.x = Val(StrEstr(2))
                            Libretto.LibGPS(NPDGPS).Geocentriche.y = Val(StrEstr(3))
                            Libretto.LibGPS(NPDGPS).Geocentriche.z = Val(StrEstr(4))


                            Libretto.LibGPS(NPDGPS).DataInizio = FasiDataTps
                            Libretto.LibGPS(NPDGPS).DataFine = FasiDataTps
                            ' Start and end times come from the clock at import time, not from the
                            ' file.
                            Libretto.LibGPS(NPDGPS).OraInizio = Format(Now, "HH:mm")
                            Libretto.LibGPS(NPDGPS).OraFine = Format(Now, "HH:mm")

                            ' Each BS line appends exactly one rover; all per-rover arrays are
                            ' grown to this new index so they stay parallel.
                            NumBaseGps += 1

                            ReDim Preserve Libretto.LibGPS(NPDGPS).NomePtoRil(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).BaselinePtoRil(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).HAntenna(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).CodePtoRil(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).DescrPtoRil(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).Matrice(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).Pdop(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).Gdop(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).Hprec(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).Vprec(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).NSat(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).Qual(NumBaseGps)
                            ' NSat, Qual, DataRil and OraRil are sized here but not filled from
                            ' the file.
                            ReDim Preserve Libretto.LibGPS(NPDGPS).DataRil(NumBaseGps)
                            ReDim Preserve Libretto.LibGPS(NPDGPS).OraRil(NumBaseGps)
                            Libretto.LibGPS(NPDGPS).NomePtoRil(NumBaseGps) = StrEstr(6).Trim.ToUpper
                            ' Dashes are stripped from the description, and an empty result
                            ' becomes "Nessuna". For example, "--" gives "Nessuna".
                            If StrEstr(16).Trim.Replace("-", "") = "" Then
                                StrEstr(16) = "Nessuna"
                            Else
                                StrEstr(16) = StrEstr(16).Trim.Replace("-", "")
                            End If
                            Libretto.LibGPS(NPDGPS).DescrPtoRil(NumBaseGps) = StrEstr(16)
                            Libretto.LibGPS(NPDGPS).CodePtoRil(NumBaseGps) = StrEstr(16).ToUpper
                            ' Fields 7 to 9 hold the base-to-rover baseline components.
                            Libretto.LibGPS(NPDGPS).BaselinePtoRil(NumBaseGps).x = Val(StrEstr(7))
                            Libretto.LibGPS(NPDGPS).BaselinePtoRil(NumBaseGps).y = Val(StrEstr(8))
                            Libretto.LibGPS(NPDGPS).BaselinePtoRil(NumBaseGps).z = Val(StrEstr(9))
                            Libretto.LibGPS(NPDGPS).HAntenna(NumBaseGps) = Val(StrEstr(10))
                            Libretto.LibGPS(NPDGPS).Matrice(NumBaseGps) = StrEstr(11)
                            Libretto.LibGPS(NPDGPS).Pdop(NumBaseGps) = Val(StrEstr(12))
                            Libretto.LibGPS(NPDGPS).Gdop(NumBaseGps) = Val(StrEstr(13))
                            Libretto.LibGPS(NPDGPS).Hprec(NumBaseGps) = Val(StrEstr(14))
                            Libretto.LibGPS(NPDGPS).Vprec(NumBaseGps) = Val(StrEstr(15))
#End Region
                        Case "LL"
                            'Sessione Latlong -----------------------------------------------------------------------------
                            If OpAgg1.Checked = True Then
                                numlatlong += 1
                                ReDim Preserve Libretto.LibLatLong(numlatlong)
                                Libretto.LibLatLong(numlatlong).DescrPtoRil = ""
                                Libretto.LibLatLong(numlatlong).CodePtoRil = ""
                                Libretto.LibLatLong(numlatlong).NomePtoRil = ""
                                Libretto.LibLatLong(numlatlong).Matrice = "0,0,0,0,0,0"
                                Libretto.LibLatLong(numlatlong).NomePtoRil = StrEstr(1).Trim.ToUpper
                                x = Val(StrEstr(2))
                                y = Val(StrEstr(3))
                                z = Val(StrEstr(4))
                                ' Fields 2 to 4 are geocentric. GeocentricheToGeografiche is
                                ' called with 3 and the latitude, longitude and ellipsoidal height
                                ' fields of the new record.
                                CalcoloGps.GeocentricheToGeografiche(x, y, z, 3, Libretto.LibLatLong(numlatlong).LatPtoRil, Libretto.LibLatLong(numlatlong).LongPtoRil, Libretto.LibLatLong(numlatlong).HEllPtoRil)
                                Libretto.LibLatLong(numlatlong).HAnt = Val(StrEstr(5))
                                Libretto.LibLatLong(numlatlong).Matrice = StrEstr(6)
                                Libretto.LibLatLong(numlatlong).PDop = Val(StrEstr(7))
                                Libretto.LibLatLong(numlatlong).GDop = Val(StrEstr(8))
                                Libretto.LibLatLong(numlatlong).HPrec = Val(StrEstr(9))
                                Libretto.LibLatLong(numlatlong).VPrec = Val(StrEstr(10))
                                If StrEstr(11).Trim.Replace("-", "") = "" Then
                                    StrEstr(11) = "Nessuna"
                                Else
                                    StrEstr(11) = StrEstr(11).Trim.Replace("-", "")
                                End If
                                Libretto.LibLatLong(numlatlong).DescrPtoRil = StrEstr(11)
                                Libretto.LibLatLong(numlatlong).CodePtoRil = StrEstr(11).ToUpper
                            End If

                        Case "PI"
#Region " Sessione ALLINEAMENTO (Dati Topografici) TIPO ""D"" Intersection"
                            ' Each PI line produces two alignments that both observe the point in
                            ' field 1. The first runs from field 2 to field 5 at distance field 3;
                            ' the second runs from field 5 to field 1 at distance field 6.
                            numallin += 1

                            'import dati
                            ReDim Preserve Libretto.LibAllin(numallin)
                            Libretto.LibAllin(numallin).PtoStart = StrEstr(2)
                            Libretto.LibAllin(numallin).PtoEnd = StrEstr(5)
                            ' The two alignments differ in AngCorr: 50 on the first, 0 on the
                            ' second.
                            Libretto.LibAllin(numallin).AngCorr = 50
                            Libretto.LibAllin(numallin).DescrAllin = "*S* Intersezione"
                            NumAllinPiu1 = 1
                            ReDim Preserve Libretto.LibAllin(numallin).NomePtoRil(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).Distanza(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).Squadro(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).DescrPtoRil(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).CodePtoRil(NumAllinPiu1)
                            Libretto.LibAllin(numallin).NomePtoRil(NumAllinPiu1) = StrEstr(1)
                            Libretto.LibAllin(numallin).Distanza(NumAllinPiu1) = Val(StrEstr(3))
                            Libretto.LibAllin(numallin).Squadro(NumAllinPiu1) = 0
                            Libretto.LibAllin(numallin).DescrPtoRil(NumAllinPiu1) = "Int"
                            Libretto.LibAllin(numallin).CodePtoRil(NumAllinPiu1) = "INT"

                            'secondo punto
                            numallin += 1
                            ReDim Preserve Libretto.LibAllin(numallin)
                            Libretto.LibAllin(numallin).PtoStart = StrEstr(5)
                            Libretto.LibAllin(numallin).PtoEnd = StrEstr(1)
                            Libretto.LibAllin(numallin).AngCorr = 0
                            Libretto.LibAllin(numallin).DescrAllin = "*S* Intersezione"
                            NumAllinPiu1 = 1
                            ReDim Preserve Libretto.LibAllin(numallin).NomePtoRil(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).Distanza(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).Squadro(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).DescrPtoRil(NumAllinPiu1)
                            ReDim Preserve Libretto.LibAllin(numallin).CodePtoRil(NumAllinPiu1)
                            Libretto.LibAllin(numallin).NomePtoRil(NumAllinPiu1) = StrEstr(1)
                            Libretto.LibAllin(numallin).Distanza(NumAllinPiu1) = Val(StrEstr(6))
                            Libretto.LibAllin(numallin).Squadro(NumAllinPiu1) = 0
                            Libretto.LibAllin(numallin).DescrPtoRil(NumAllinPiu1) = "Int"
                            Libretto.LibAllin(numallin).CodePtoRil(NumAllinPiu1) = "INT"

                            ' An optional levelling reading from the station in field 5 to the
                            ' point in field 1 is stored negated. For example, "1.250" becomes
                            ' -1.25.
                            If Trim(StrEstr(7)) <> "" Then
                                numlivell += 1
                                ReDim Preserve Libretto.LibLivell(numlivell)
                                Libretto.LibLivell(numlivell).NomePtoStaz = StrEstr(5)
                                Libretto.LibLivell(numlivell).HLivello = 0
                                Libretto.LibLivell(numlivell).NomePtoOss = StrEstr(1)
                                Libretto.LibLivell(numlivell).Lettura = -Val(StrEstr(7))

                            End If
                            ' A second optional reading, taken from the station in field 8, is
                            ' handled the same way.
                            If Trim(StrEstr(10)) <> "" Then
                                numlivell += 1
                                ReDim Preserve Libretto.LibLivell(numlivell)
                                Libretto.LibLivell(numlivell).NomePtoStaz = StrEstr(8)
                                Libretto.LibLivell(numlivell).HLivello = 0
                                Libretto.LibLivell(numlivell).NomePtoOss = StrEstr(1)
                                Libretto.LibLivell(numlivell).Lettura = -Val(StrEstr(10))
                            End If
#End Region

                    End Select

                End If

            Loop
        Catch err As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & err.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            LeggiFile.Close()
            Return False
        End Try
        ' TipoTrasfGPS is reset only after the whole file has been read without an exception.
        Libretto.TipoTrasfGPS = 0
        LeggiFile.Close()
        LeggiFile.Dispose()
#End Region
        ' numlivell is not tested and numtps and numxyz stay 0, so a file with only levelling data
        ' counts as invalid.
        If numtps = 0 And numgps = 0 And numallin = 0 And numlatlong = 0 And numxyz = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' Post-processing runs only after a valid import, so it works on the freshly filled
        ' Libretto.
        SistemaPuntiLatLongSuBase()
        AggiungiVRS()
        Return True

    End Function

End Class
