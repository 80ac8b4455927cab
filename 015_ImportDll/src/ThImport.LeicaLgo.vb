' Reads a line-oriented text export and fills the shared Libretto structure with total-station
' stations, GPS bases with their baselines, lat/long points, XYZ points and alignments. Each
' section starts with a bracketed header line, such as [TPS] or [GPS], followed by a fixed number
' of lines, so every branch must consume exactly the lines its section has. Pipe-separated data
' lines are passed to estrai and TogliSpazi, and their fields are then read from the shared
' StrEstr array. Option check boxes on the form decide whether antenna heights are zeroed, whether
' XYZ points are kept and whether duplicate GPS measurements are removed. After the whole file is
' read, EliminaMisureGpsDoppie (when OpAgg1 is checked), SistemaPuntiLatLongSuBase and AggiungiVRS
' run in that order.
Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when at least one record of any kind was imported. Returns False when the file
    ''' yields nothing or when any exception occurs while reading. In both False cases the user has
    ''' already been shown a message box.
    ''' </summary>
    Private Function Importa_LeicaLGO_Drasanex(ByVal FileStrum As String) As Boolean

        ' j, k and n are the current point indices inside a station, a GPS base and an alignment.
        ' Each starts at 0 and is incremented before use, so point data lives from index 1.
        Dim j, k, n As Short
        ' Each counter is the upper bound of its Libretto array, because index 0 is left empty.
        ' They are Short, so passing 32767 records raises an overflow, which the Catch below
        ' reports as an import error.
        Dim NMP, NMGps, NMPLL, Nmallin, NMPtXYZ, NRLE As Short
        NMP = 0
        NMGps = 0
        Nmallin = 0
        NMPtXYZ = 0
        NMPLL = 0
        NRLE = 0
        Dim LineaDecod As Short
        ' These hold the name of the last station and the last GPS base opened. Consecutive blocks
        ' with the same name add points to that entry instead of creating a new one.
        Dim CodStz As String = ""
        Dim CodStzGps As String = ""

        ' Every Libretto array is cut back to a single empty slot 0, so data from a previous
        ' import is discarded before reading.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        ' This title is only a default. A non-empty title line in a [JOB] section replaces it.
        Libretto.Titolo = "Leica LGO by " & ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex")


        Dim LineaLetta As String
        ' The encoding comes from GetFileEncoding. The reader is closed on both the error path and
        ' the normal path below.
        Dim loggy As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try


            ' A line that matches no header falls through the Select Case and is ignored, so
            ' unknown lines are skipped one at a time.
            Do While Not loggy.EndOfStream

                ' Trim lets headers match even when surrounded by spaces. Once the file ends,
                ' ReadLine returns Nothing and Trim throws, so a section cut short ends in the
                ' Catch.
                LineaLetta = loggy.ReadLine.Trim

                Select Case LineaLetta
                    ' A [JOB] section has a title line and an operator/date line.
                    Case "[JOB]"
                        LineaLetta = loggy.ReadLine.Trim
                        If LineaLetta <> "" Then Libretto.Titolo = LineaLetta
                        LineaLetta = loggy.ReadLine.Trim '- operatore e data
                        ' Only the part after the last backslash is kept; for example,
                        ' C:\dati\rilievo.txt gives rilievo.txt. With no backslash, LastIndexOf
                        ' returns -1 and Substring(0) keeps the whole path.
                        Libretto.Annotazioni = "Lettura file generato da LGO - Operatore e data: " & LineaLetta & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
                    Case "[TPS]"
                        LineaLetta = loggy.ReadLine.Trim
                        ' Only the previous block is compared. A station name that reappears after
                        ' another station therefore opens a second, separate LibStaz entry.
                        If LineaLetta <> CodStz Or CodStz = "" Then
                            CodStz = LineaLetta
                            NMP = NMP + 1
                            ' NomePtoRil(0) is created empty so the array exists. The first
                            ' observation goes to index 1 below.
                            j = 0
                            ReDim Preserve Libretto.LibStaz(NMP)
                            ReDim Preserve Libretto.LibStaz(NMP).NomePtoRil(j)

                            Libretto.LibStaz(NMP).NomeStaz = LineaLetta
                            ' Layout of a new [TPS] block: station name, instrument height,
                            ' description, then one pipe-separated observation line.
                            LineaLetta = loggy.ReadLine.Trim
                            Libretto.LibStaz(NMP).HStaz = Val(LineaLetta)
                            LineaLetta = loggy.ReadLine.Trim
                            ' An empty description becomes "Nessuna".
                            If LineaLetta = "" Then LineaLetta = "Nessuna"
                            Libretto.LibStaz(NMP).DescrStaz = LineaLetta

                            LineaLetta = loggy.ReadLine.Trim

                            ' The call is made with 7 fields: point name, three numeric readings,
                            ' target height, description and code.
                            LineaDecod = estrai("|", LineaLetta, 7)
                            TogliSpazi(LineaDecod)
                            ' Hyphens are stripped from description and code before the checks
                            ' below. For example, a code P-12 becomes P12.
                            StrEstr(5) = Replace(StrEstr(5), "-", "")
                            StrEstr(6) = Replace(StrEstr(6), "-", "")
                            ' If the description is the blank comma pattern and there is no code,
                            ' both get placeholders. If only a code exists, the description
                            ' becomes its lowercase form. If only a description exists, its commas
                            ' are removed and it is lowercased, and the code is its uppercase
                            ' form; for example, Muro, gives muro and MURO.
                            If StrEstr(5) = ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = "nn"
                                StrEstr(6) = "NN"
                            ElseIf StrEstr(5) = ",  ,  ,  " And StrEstr(6) <> "" Then
                                StrEstr(5) = LCase(StrEstr(6))
                            ElseIf StrEstr(5) <> ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = LCase(Replace(StrEstr(5), ",", ""))
                                StrEstr(6) = UCase(StrEstr(5))
                            End If
                            ' All seven per-point arrays are resized to the same bound j, so that
                            ' index j refers to one observation across them.
                            j = j + 1
                            ReDim Preserve Libretto.LibStaz(NMP).NomePtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).AzimPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).ZenPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).HPrPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).DistPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).DescrPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).CodePtoRil(j)
                            Libretto.LibStaz(NMP).NomePtoRil(j) = StrEstr(0)
                            Libretto.LibStaz(NMP).AzimPtoRil(j) = Val(StrEstr(1))
                            Libretto.LibStaz(NMP).ZenPtoRil(j) = Val(StrEstr(2))
                            Libretto.LibStaz(NMP).DistPtoRil(j) = Val(StrEstr(3))
                            Libretto.LibStaz(NMP).HPrPtoRil(j) = Val(StrEstr(4))
                            Libretto.LibStaz(NMP).DescrPtoRil(j) = StrEstr(5)
                            Libretto.LibStaz(NMP).CodePtoRil(j) = StrEstr(6)

                        Else
                            ' A repeated station block still contains height and description
                            ' lines. These are read and dropped, so the height and description
                            ' stored from the first block stay, and the third line read is the
                            ' observation.
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim

                            LineaDecod = estrai("|", LineaLetta, 7)
                            TogliSpazi(LineaDecod)
                            StrEstr(5) = Replace(StrEstr(5), "-", "")
                            StrEstr(6) = Replace(StrEstr(6), "-", "")
                            If StrEstr(5) = ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = "nn"
                                StrEstr(6) = "NN"
                            ElseIf StrEstr(5) = ",  ,  ,  " And StrEstr(6) <> "" Then
                                StrEstr(5) = LCase(StrEstr(6))
                            ElseIf StrEstr(5) <> ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = LCase(Replace(StrEstr(5), ",", ""))
                                StrEstr(6) = UCase(StrEstr(5))
                            End If

                            j = j + 1
                            ReDim Preserve Libretto.LibStaz(NMP).NomePtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).AzimPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).ZenPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).HPrPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).DistPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).DescrPtoRil(j)
                            ReDim Preserve Libretto.LibStaz(NMP).CodePtoRil(j)
                            Libretto.LibStaz(NMP).NomePtoRil(j) = StrEstr(0)
                            Libretto.LibStaz(NMP).AzimPtoRil(j) = Val(StrEstr(1))
                            Libretto.LibStaz(NMP).ZenPtoRil(j) = Val(StrEstr(2))
                            Libretto.LibStaz(NMP).DistPtoRil(j) = Val(StrEstr(3))
                            Libretto.LibStaz(NMP).HPrPtoRil(j) = Val(StrEstr(4))
                            Libretto.LibStaz(NMP).DescrPtoRil(j) = StrEstr(5)
                            Libretto.LibStaz(NMP).CodePtoRil(j) = StrEstr(6)

                        End If

                    Case "[GPS]"

                        LineaLetta = loggy.ReadLine.Trim
                        ' Same grouping rule as for stations: a new LibGPS entry is opened only
                        ' when the base name differs from the previous [GPS] block.
                        If LineaLetta <> CodStzGps Or CodStzGps = "" Then
                            CodStzGps = LineaLetta
                            NMGps = NMGps + 1
                            k = 0
                            ReDim Preserve Libretto.LibGPS(NMGps)
                            ReDim Preserve Libretto.LibGPS(NMGps).NomePtoRil(k)

                            Libretto.LibGPS(NMGps).NomeStaz = LineaLetta
                            LineaLetta = loggy.ReadLine.Trim
                            ' The next three lines are the X, Y and Z geocentric coordinates of
                            ' the base, read with Val.
                            Libretto.LibGPS(NMGps).Geocentriche.x = Val(LineaLetta)

                            LineaLetta = loggy.ReadLine.Trim
                            Libretto.LibGPS(NMGps).Geocentriche.y = Val(LineaLetta)
                            LineaLetta = loggy.ReadLine.Trim
                            Libretto.LibGPS(NMGps).Geocentriche.z = Val(LineaLetta)

                            LineaLetta = loggy.ReadLine.Trim
                            Libretto.LibGPS(NMGps).HBase = Val(LineaLetta)

                            LineaLetta = loggy.ReadLine.Trim
                            If LineaLetta = "" Then LineaLetta = "Nessuna"
                            Libretto.LibGPS(NMGps).DescrStaz = LineaLetta

                            ' Dates are first set to today. DataInizio and DataFine are
                            ' overwritten from the file a few lines below, while OraInizio and
                            ' OraFine keep the time of import.
                            Libretto.LibGPS(NMGps).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(NMGps).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(NMGps).OraInizio = Format(Now, "HH:mm")
                            Libretto.LibGPS(NMGps).OraFine = Format(Now, "HH:mm")

                            ' Of these six lines only the last is kept, as DataInizio. Of the next
                            ' two only the second is kept, as DataFine.
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            Libretto.LibGPS(NMGps).DataInizio = LineaLetta
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            Libretto.LibGPS(NMGps).DataFine = LineaLetta

                            ' After the base name, a new GPS block has 13 more lines before this
                            ' one (3 coordinates, height, description, 8 date lines). This 14th
                            ' line holds the baseline with 12 fields.
                            LineaLetta = loggy.ReadLine.Trim
                            LineaDecod = estrai("|", LineaLetta, 12)
                            TogliSpazi(LineaDecod)
                            StrEstr(5) = Replace(StrEstr(5), "-", "")
                            StrEstr(6) = Replace(StrEstr(6), "-", "")
                            If StrEstr(5) = ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = "nn"
                                StrEstr(6) = "NN"
                            ElseIf StrEstr(5) = ",  ,  ,  " And StrEstr(6) <> "" Then
                                StrEstr(5) = LCase(StrEstr(6))
                            ElseIf StrEstr(5) <> ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = LCase(Replace(StrEstr(5), ",", ""))
                                StrEstr(6) = UCase(StrEstr(5))
                            End If

                            k = k + 1
                            ReDim Preserve Libretto.LibGPS(NMGps).NomePtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).BaselinePtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).HAntenna(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).CodePtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).DescrPtoRil(k)
                            ' Qual, DataRil and OraRil are resized with the other arrays so that
                            ' all of them share bound k, even though this method assigns no value
                            ' to them.
                            ReDim Preserve Libretto.LibGPS(NMGps).Matrice(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Pdop(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Gdop(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Hprec(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Vprec(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).NSat(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Qual(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).DataRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).OraRil(k)
                            Libretto.LibGPS(NMGps).NomePtoRil(k) = StrEstr(0)
                            Libretto.LibGPS(NMGps).BaselinePtoRil(k).x = Val(StrEstr(1))
                            Libretto.LibGPS(NMGps).BaselinePtoRil(k).y = Val(StrEstr(2))
                            Libretto.LibGPS(NMGps).BaselinePtoRil(k).z = Val(StrEstr(3))
                            ' When OpAgg3 is checked, every antenna height is stored as 0 instead
                            ' of the file value.
                            If OpAgg3.Checked = True Then
                                Libretto.LibGPS(NMGps).HAntenna(k) = 0
                            Else
                                Libretto.LibGPS(NMGps).HAntenna(k) = Val(StrEstr(4))
                            End If
                            ' A description that is still empty gets "Nessuna", and an empty code
                            ' then becomes its uppercase form. For example, empty description and
                            ' code pass the block above unchanged (LCase of "" is "") and end up
                            ' as Nessuna and NESSUNA.
                            If StrEstr(5) = "" Then StrEstr(5) = "Nessuna"
                            Libretto.LibGPS(NMGps).DescrPtoRil(k) = StrEstr(5)
                            If StrEstr(6) = "" Then StrEstr(6) = StrEstr(5).ToUpper
                            Libretto.LibGPS(NMGps).CodePtoRil(k) = StrEstr(6)

                            ' The matrix field goes through VerificaMatrice before it is stored.
                            VerificaMatrice(StrEstr(7))
                            Libretto.LibGPS(NMGps).Matrice(k) = StrEstr(7)
                            Libretto.LibGPS(NMGps).Pdop(k) = Val(StrEstr(8))
                            ' Gdop is not taken from the file and is always 0 for baselines.
                            Libretto.LibGPS(NMGps).Gdop(k) = 0
                            Libretto.LibGPS(NMGps).Hprec(k) = Val(StrEstr(9))
                            Libretto.LibGPS(NMGps).Vprec(k) = Val(StrEstr(10))
                            Libretto.LibGPS(NMGps).NSat(k) = Val(StrEstr(11))


                        Else
                            ' For a base already open, all 14 lines after the name are read. Only
                            ' the last one, the baseline line, is decoded, so the base data from
                            ' the first block is kept.
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaLetta = loggy.ReadLine.Trim
                            LineaDecod = estrai("|", LineaLetta, 12)
                            TogliSpazi(LineaDecod)
                            StrEstr(5) = Replace(StrEstr(5), "-", "")
                            StrEstr(6) = Replace(StrEstr(6), "-", "")
                            If StrEstr(5) = ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = "nn"
                                StrEstr(6) = "NN"
                            ElseIf StrEstr(5) = ",  ,  ,  " And StrEstr(6) <> "" Then
                                StrEstr(5) = LCase(StrEstr(6))
                            ElseIf StrEstr(5) <> ",  ,  ,  " And StrEstr(6) = "" Then
                                StrEstr(5) = LCase(Replace(StrEstr(5), ",", ""))
                                StrEstr(6) = UCase(StrEstr(5))
                            End If

                            k = k + 1
                            ReDim Preserve Libretto.LibGPS(NMGps).NomePtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).BaselinePtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).HAntenna(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).CodePtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).DescrPtoRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Matrice(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Pdop(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Gdop(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Hprec(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Vprec(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).NSat(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).Qual(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).DataRil(k)
                            ReDim Preserve Libretto.LibGPS(NMGps).OraRil(k)
                            Libretto.LibGPS(NMGps).NomePtoRil(k) = StrEstr(0)
                            Libretto.LibGPS(NMGps).BaselinePtoRil(k).x = Val(StrEstr(1))
                            Libretto.LibGPS(NMGps).BaselinePtoRil(k).y = Val(StrEstr(2))
                            Libretto.LibGPS(NMGps).BaselinePtoRil(k).z = Val(StrEstr(3))
                            If OpAgg3.Checked = True Then
                                Libretto.LibGPS(NMGps).HAntenna(k) = 0
                            Else
                                Libretto.LibGPS(NMGps).HAntenna(k) = Val(StrEstr(4))
                            End If
                            If StrEstr(5) = "" Then StrEstr(5) = "Nessuna"
                            Libretto.LibGPS(NMGps).DescrPtoRil(k) = StrEstr(5)
                            If StrEstr(6) = "" Then StrEstr(6) = StrEstr(5).ToUpper
                            Libretto.LibGPS(NMGps).CodePtoRil(k) = StrEstr(6)

                            VerificaMatrice(StrEstr(7))
                            Libretto.LibGPS(NMGps).Matrice(k) = StrEstr(7)
                            Libretto.LibGPS(NMGps).Pdop(k) = Val(StrEstr(8))
                            Libretto.LibGPS(NMGps).Gdop(k) = 0
                            Libretto.LibGPS(NMGps).Hprec(k) = Val(StrEstr(9))
                            Libretto.LibGPS(NMGps).Vprec(k) = Val(StrEstr(10))
                            Libretto.LibGPS(NMGps).NSat(k) = Val(StrEstr(11))

                        End If
                    Case "[PASSLL]"

                        ' A [PASSLL] section is a single pipe-separated line with 13 fields.
                        LineaLetta = loggy.ReadLine.Trim

                        LineaDecod = estrai("|", LineaLetta, 13)
                        TogliSpazi(LineaDecod)
                        NRLE = NRLE + 1
                        ReDim Preserve Libretto.LibLatLong(NRLE)
                        Libretto.LibLatLong(NRLE).NomePtoRil = StrEstr(0)
                        ' Multiplying by PI/200 converts gon to radians. For example, 100 gon
                        ' gives PI/2, about 1.5708.
                        Libretto.LibLatLong(NRLE).LatPtoRil = Val(StrEstr(1)) * Math.PI / 200.0#
                        Libretto.LibLatLong(NRLE).LongPtoRil = Val(StrEstr(2)) * Math.PI / 200.0#
                        Libretto.LibLatLong(NRLE).HEllPtoRil = Val(StrEstr(3))
                        If OpAgg3.Checked = True Then
                            Libretto.LibLatLong(NRLE).HAnt = 0
                        Else
                            Libretto.LibLatLong(NRLE).HAnt = Val(StrEstr(4))
                        End If

                        ' An antenna height, PDop or GDop of exactly 99999 is stored as 0.
                        If Libretto.LibLatLong(NRLE).HAnt = 99999.0# Then Libretto.LibLatLong(NRLE).HAnt = 0
                        Libretto.LibLatLong(NRLE).DescrPtoRil = StrEstr(5)
                        Libretto.LibLatLong(NRLE).CodePtoRil = StrEstr(6)
                        Libretto.LibLatLong(NRLE).PDop = Val(StrEstr(7))
                        If Libretto.LibLatLong(NRLE).PDop = 99999.0# Then Libretto.LibLatLong(NRLE).PDop = 0
                        Libretto.LibLatLong(NRLE).GDop = Val(StrEstr(8))
                        If Libretto.LibLatLong(NRLE).GDop = 99999.0# Then Libretto.LibLatLong(NRLE).GDop = 0
                        Libretto.LibLatLong(NRLE).HPrec = Val(StrEstr(9))
                        Libretto.LibLatLong(NRLE).VPrec = Val(StrEstr(10))
                        ' An empty matrix field is replaced by six zeros, and VerificaMatrice is
                        ' skipped for it.
                        If StrEstr(11).Trim <> "" Then
                            VerificaMatrice(StrEstr(11))
                            Libretto.LibLatLong(NRLE).Matrice = StrEstr(11)
                        Else
                            Libretto.LibLatLong(NRLE).Matrice = "0,0,0,0,0,0"
                        End If

                        Libretto.LibLatLong(NRLE).NSat = Val(StrEstr(12))

                    Case "[PTXYZ]"
                        ' The data line is read before the option test, so with OpAgg2 unchecked
                        ' it is still consumed rather than left to be taken as a header.
                        LineaLetta = loggy.ReadLine.Trim
                        If OpAgg2.Checked = True Then
                            LineaDecod = estrai("|", LineaLetta, 5)
                            TogliSpazi(LineaDecod)

                            NMPtXYZ = NMPtXYZ + 1
                            ReDim Preserve Libretto.LibXYZ(NMPtXYZ)
                            Libretto.LibXYZ(NMPtXYZ).NomePtoRil = StrEstr(0)
                            Libretto.LibXYZ(NMPtXYZ).PosPtoRil.x = Val(StrEstr(1))
                            Libretto.LibXYZ(NMPtXYZ).PosPtoRil.y = Val(StrEstr(2))
                            Libretto.LibXYZ(NMPtXYZ).PosPtoRil.z = Val(StrEstr(3))
                            Libretto.LibXYZ(NMPtXYZ).DescrPtoRil = StrEstr(4)

                        End If

                    Case "[INT]"
                        ' An [INT] section always holds two alignments. Each has a header line, a
                        ' description line and one point line, 6 lines in all.
                        LineaLetta = loggy.ReadLine.Trim
                        LineaDecod = estrai("|", LineaLetta, 5)
                        TogliSpazi(LineaDecod)

                        Nmallin = Nmallin + 1
                        ReDim Preserve Libretto.LibAllin(Nmallin)
                        ' Field 0 of the header line is not used. Fields 1 to 3 are the start
                        ' point, end point and angle correction.
                        Libretto.LibAllin(Nmallin).PtoStart = StrEstr(1)
                        Libretto.LibAllin(Nmallin).PtoEnd = StrEstr(2)
                        Libretto.LibAllin(Nmallin).AngCorr = Val(StrEstr(3))
                        LineaLetta = loggy.ReadLine.Trim
                        Libretto.LibAllin(Nmallin).DescrAllin = LineaLetta
                        LineaLetta = loggy.ReadLine.Trim

                        LineaDecod = estrai("|", LineaLetta, 5)
                        TogliSpazi(LineaDecod)
                        ' Each alignment gets exactly one point, at index 1. The point fields are
                        ' name, distance, perpendicular offset, description and code.
                        n = 1
                        ReDim Preserve Libretto.LibAllin(Nmallin).NomePtoRil(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).Distanza(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).Squadro(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).DescrPtoRil(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).CodePtoRil(n)
                        Libretto.LibAllin(Nmallin).NomePtoRil(n) = StrEstr(0)
                        Libretto.LibAllin(Nmallin).Distanza(n) = Val(StrEstr(1))
                        Libretto.LibAllin(Nmallin).Squadro(n) = Val(StrEstr(2))
                        Libretto.LibAllin(Nmallin).DescrPtoRil(n) = StrEstr(3)
                        Libretto.LibAllin(Nmallin).CodePtoRil(n) = StrEstr(4)


                        ' The second alignment repeats the same three-line layout, so each [INT]
                        ' section increases Nmallin by 2.
                        LineaLetta = loggy.ReadLine.Trim
                        LineaDecod = estrai("|", LineaLetta, 5)
                        TogliSpazi(LineaDecod)
                        Nmallin = Nmallin + 1
                        ReDim Preserve Libretto.LibAllin(Nmallin)
                        Libretto.LibAllin(Nmallin).PtoStart = StrEstr(1)
                        Libretto.LibAllin(Nmallin).PtoEnd = StrEstr(2)
                        Libretto.LibAllin(Nmallin).AngCorr = Val(StrEstr(3))

                        LineaLetta = loggy.ReadLine.Trim
                        Libretto.LibAllin(Nmallin).DescrAllin = LineaLetta
                        LineaLetta = loggy.ReadLine.Trim

                        LineaDecod = estrai("|", LineaLetta, 5)
                        TogliSpazi(LineaDecod)
                        n = 1
                        ReDim Preserve Libretto.LibAllin(Nmallin).NomePtoRil(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).Distanza(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).Squadro(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).DescrPtoRil(n)
                        ReDim Preserve Libretto.LibAllin(Nmallin).CodePtoRil(n)
                        Libretto.LibAllin(Nmallin).NomePtoRil(n) = StrEstr(0)
                        Libretto.LibAllin(Nmallin).Distanza(n) = Val(StrEstr(1))
                        Libretto.LibAllin(Nmallin).Squadro(n) = Val(StrEstr(2))
                        Libretto.LibAllin(Nmallin).DescrPtoRil(n) = StrEstr(3)
                        Libretto.LibAllin(Nmallin).CodePtoRil(n) = StrEstr(4)

                End Select
            Loop
        Catch ex As Exception
            ' Any exception, including a truncated section or a Short overflow, is reported with
            ' its message. The function then returns False, leaving Libretto with whatever was
            ' read so far.
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_LeicaLGO_Drasanex = False
            loggy.Close()
            Exit Function
        End Try

        loggy.Close()
        loggy.Dispose()
        ' A file with none of the known sections, or whose sections produced no records, is
        ' rejected with a warning.
        If NMP = 0 And NMGps = 0 And Nmallin = 0 And NRLE = 0 And NMPtXYZ = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_LeicaLGO_Drasanex = False
        Else
            ' Duplicate GPS removal is optional and runs before the two steps that always run, so
            ' those steps see the reduced set.
            If OpAgg1.Checked = True Then EliminaMisureGpsDoppie()
            SistemaPuntiLatLongSuBase()
            AggiungiVRS()
            Importa_LeicaLGO_Drasanex = True
        End If
        Exit Function


    End Function

End Class
