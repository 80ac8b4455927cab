' Two private importers of the ThImport form read a text export from a Nikon survey instrument and
' rebuild the shared Libretto record from it. Each one empties Libretto's lists, reads the file
' line by line and groups every observation under its station in LibStaz. At the end each sets the
' title, annotations and date, and returns True only if something was imported.
' Importa_Nikon_rawNivo handles comma-separated records identified by a leading code, and uses the
' fields that estrai leaves in StrEstr. Importa_Nikon_DTM700_diretto handles blocks that begin
' with an "@" marker line, where each value's meaning comes from its position inside the block.
Imports System.IO
Imports NorbeRix.FunzioniGrafiche
Imports Language.Lingue
Imports Newtonsoft.Json
Imports MediaDevices
Imports EvreRia

Partial Public Class ThImport
    Inherits Form

    ''' <summary>
    ''' Each line is dispatched on its first field: OC opens a station, LS sets heights, and OB or
    ''' SS adds a shot to the current station. Any exception shows a translated message and returns
    ''' False, with Libretto left partly filled.
    ''' </summary>
    Private Function Importa_Nikon_rawNivo(FileStrum As String) As Boolean

        Importa_Nikon_rawNivo = False

        'Tipo libretto
        '0
        '1       Codice
        '2       Altezza strumento
        '3       Azimut
        '4       Zenit
        '5       normali: NumPtoStaz
        '           OP: Distanza
        '6       normali: Commento
        '           OP: tipo bersaglio
        'SKIP,ZA0,HI1.580
        'SKIP,PZ-2,HR0.008
        'OC
        'OC,OP10001,HI1.590
        'OB,FP10001,AR0.000000,ZE63.47905278,SD6.200
        'OB,FP1,AR1.31060512,ZE90.00000000,SD1.200
        'OC,OP82008
        'OB,FP10002,AR0.000000,ZE100.2512909,SD1.198
        'OC,OP82009
        'OB,FP10003,AR0.000000,ZE84.19425733,SD1.198
        'LS,SKIP

        'SKIP,SN,ANCHOR EIA
        'OC,OP100,HI1.584
        'OB,FP11,AR236.079254,ZE106.0262065,SD.399  "ANTENNAZENIJUNKX330"
        'OB,FP12,AR210.709018,ZE104.9935529,SD44.714
        'OC,OP19
        'OB,FP13,AR102.758035,ZE107.0677215,SD.815
        'OB,FP14,AR120.645420,ZE101.7432249,SD.818
        'OB,FP15,AR131.641528,ZE97.48767759,SD2.441
        'OC,OP101
        'OB,FP16,AR315.592333,ZE92.20860563,SD19.424
        'OC,OP60,HI2.059
        'OB,FP17,AR251.406696,ZE91.24892007,SD.003,ARC2.2000m
        'OB,FP25,AR102.271881,ZE107.3902576,SD20.138,ARC1.86m
        'LS,SKIP
        'SKIP,0002,SEGMENTO


        Dim ElStrum As String
        Dim NumberLine As String
        Dim i As Short
        ' ProgrStaz is the index of the current station in LibStaz and ProgrSpari the index of the
        ' current shot within it. Both start at 0, so data begins at index 1.
        Dim ProgrStaz As Short = 0
        Dim ProgrSpari As Short = 0
        Dim ProgrSpariTot As Short = 0
        Dim ProgrAllin As Short = 0
        Dim ProgrPtiBase As Short = 0
        Dim Quanti As Short
        Dim ProgrLevel As Short = 0
        ' Holds the target height from the most recent LS line. It is copied onto every later
        ' shot, across station changes, until another LS line replaces it, and it is 0 before the
        ' first LS line.
        Dim HPrPtoRil As Single

        ' Shrinking every list to a single element discards the previous import, even the lists
        ' this format never fills.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)

        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ElStrum = "Nikon raw data format (Nivo)"

        Dim LineeF As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            While LineeF.EndOfStream = False
                'colonne
                '0       Codice
                '1       Codice
                '2       Altezza strumento
                '3       Azimut
                '4       Zenit
                '5       normali: NumPtoStaz
                '           OP: Distanza
                '6       normali: Commento
                '           OP: tipo bersaglio
                'SKIP,ZA0,HI1.580
                'SKIP,PZ-2,HR0.008
                'OC
                'OC,OP10001,HI1.590
                'OB,FP10001,AR0.000000,ZE63.47905278,SD6.200
                'OB,FP1,AR1.31060512,ZE90.00000000,SD1.200
                'OC,OP82008
                'OB,FP10002,AR0.000000,ZE100.2512909,SD1.198
                'OC,OP82009
                'OB,FP10003,AR0.000000,ZE84.19425733,SD1.198
                'LS,SKIP

                NumberLine = LineeF.ReadLine

                ' Every case below reads StrEstr by position, up to index 6, so it relies on
                ' estrai having split this line on commas.
                estrai(",", NumberLine, 7)

                ' Lines whose first field matches none of these codes, such as SKIP, fall through
                ' and are ignored.
                Select Case StrEstr(0)
                    Case "OC"       'apro stazione
                        ProgrStaz = ProgrStaz + 1

                        ProgrSpari = 0

                        'imposto lo spazio per altre colonne

                        ReDim Preserve Libretto.LibStaz(ProgrStaz)
                        ' Only NomePtoRil is started here. The other per-shot arrays of the new
                        ' station get their elements when its first shot arrives.
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari)

                        ' Replace removes every occurrence, so "OP100" becomes "100", and any "OP"
                        ' inside the name itself would go too.
                        StrEstr(1) = Replace(StrEstr(1), "OP", "")
                        StrEstr(1) = Replace(StrEstr(1), "op", "")
                        Libretto.LibStaz(ProgrStaz).NomeStaz = StrEstr(1)
                        ' The instrument height comes from the HI field of the OC line, and a
                        ' later LS line carrying a height replaces it.
                        StrEstr(2) = Replace(StrEstr(2), "HI", "")
                        StrEstr(2) = Replace(StrEstr(2), "hi", "")
                        ' Val reads the leading number and gives 0 when the field is empty, so
                        ' "OC,OP19" gives the station a height of 0.
                        Libretto.LibStaz(ProgrStaz).HStaz = CSng(Val(StrEstr(2)))
                        If StrEstr(5) = "" Then StrEstr(5) = "stazione"
                        Libretto.LibStaz(ProgrStaz).DescrStaz = StrEstr(5)

                    Case "LS"       'chiudo stazione
                        ' The ToUpper test accepts HI in either case, and ProgrStaz > 0 keeps a
                        ' height from being written before any station exists.
                        If ProgrStaz > 0 AndAlso StrEstr(1).ToUpper.StartsWith("HI") Then
                            StrEstr(1) = Replace(StrEstr(1), "HI", "")
                            StrEstr(1) = Replace(StrEstr(1), "hi", "")
                            Libretto.LibStaz(ProgrStaz).HStaz = CSng(Val(StrEstr(1)))
                        End If
                        ' Field 2 is read whether or not it holds HR. A line such as "LS,SKIP" has
                        ' no field 2, so Val("") sets HPrPtoRil back to 0 for the shots that
                        ' follow.
                        StrEstr(2) = Replace(StrEstr(2), "HR", "")
                        StrEstr(2) = Replace(StrEstr(2), "hr", "")
                        HPrPtoRil = CSng(Val(StrEstr(2)))
                    Case "SS", "OB"       'inserisco punto rilevato
                        'aggiungo uno alla contabilità di Spari
                        ProgrSpari = ProgrSpari + 1

                        'imposto lo spazio per altre colonne

                        ReDim Preserve Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari)
                        ' All seven shot arrays are grown to the same bound, so index ProgrSpari
                        ' is valid in each of them. A shot that arrives before any OC line is
                        ' stored under LibStaz(0).
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).AzimPtoRil(ProgrSpari)
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari)
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).HPrPtoRil(ProgrSpari)
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).DistPtoRil(ProgrSpari)
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).DescrPtoRil(ProgrSpari)
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).CodePtoRil(ProgrSpari)

                        ' An OB line has no station field: one is put in, so that fields 2 to 6
                        ' hold the name, AR, ZE, SD and description as on an SS line. Each tag is
                        ' removed wherever it appears, in either case.
                        If StrEstr(0) = "OB" Then estrai(",", "OB," & NumberLine, 7)
                        ' Example: "OB,FP11,AR236.079254,ZE106.0262065,SD.399" is split again as
                        ' "OB,OB,FP11,..." and gives name "11", azimuth 236.079254, zenith
                        ' 106.0262065 and distance 0.399, with no field 6.
                        StrEstr(2) = Replace(StrEstr(2), "FP", "")
                        StrEstr(2) = Replace(StrEstr(2), "fp", "")
                        Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari) = StrEstr(2)
                        StrEstr(3) = Replace(StrEstr(3), "AR", "")
                        StrEstr(3) = Replace(StrEstr(3), "ar", "")
                        ' The values are converted to Single, so the eight-decimal angles in the
                        ' file lose some digits here.
                        Libretto.LibStaz(ProgrStaz).AzimPtoRil(ProgrSpari) = CSng(Val(StrEstr(3)))
                        StrEstr(4) = Replace(StrEstr(4), "ZE", "")
                        StrEstr(4) = Replace(StrEstr(4), "ze", "")
                        Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari) = CSng(Val(StrEstr(4)))
                        StrEstr(5) = Replace(StrEstr(5), "SD", "")
                        StrEstr(5) = Replace(StrEstr(5), "sd", "")
                        Libretto.LibStaz(ProgrStaz).DistPtoRil(ProgrSpari) = CSng(Val(StrEstr(5)))
                        ' An empty description becomes "nn". In
                        ' "OB,FP17,AR251.406696,ZE91.24892007,SD.003,ARC2.2000m" the extra field
                        ' lands in field 6, so the description is "ARC2.2000m" and the code is
                        ' "ARC2.2000M".
                        If StrEstr(6) = "" Then StrEstr(6) = "nn"
                        StrEstr(6) = Replace(StrEstr(6), "--", "")
                        Libretto.LibStaz(ProgrStaz).DescrPtoRil(ProgrSpari) = StrEstr(6)
                        Libretto.LibStaz(ProgrStaz).CodePtoRil(ProgrSpari) = StrEstr(6).ToUpper
                        ' The shot takes whatever target height the last LS line left, not a value
                        ' from its own line.
                        Libretto.LibStaz(ProgrStaz).HPrPtoRil(ProgrSpari) = HPrPtoRil

                End Select
            End While

        Catch ex As Exception
            ' The reader is closed here because the code after the Try block is skipped on this
            ' path.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            LineeF.Close()
            Return False
        End Try
        Libretto.Titolo = ElStrum
        Libretto.Annotazioni = "Importazione file in formato Nikon raw serie Nivo"
        ' The timestamp is the import time, not a time read from the file.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        LineeF.Close()
        LineeF.Dispose()

        ' Of these counters, only ProgrStaz changes in this function, so a file with no OC line is
        ' rejected even if it holds shots.
        If ProgrStaz = 0 And ProgrSpariTot = 0 And ProgrPtiBase = 0 And ProgrLevel = 0 And ProgrAllin = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True

    End Function

    Private Function Importa_Nikon_DTM700_diretto(FileStrum As String) As Boolean

        Importa_Nikon_DTM700_diretto = False

        'Tipo libretto
        '0
        '1       Codice
        '2       Altezza strumento
        '3       Azimut
        '4       Zenit
        '5       normali: NumPtoStaz
        '           OP: Distanza
        '6       normali: Commento
        '           OP: tipo bersaglio
        'SKIP,ZA0,HI1.580
        'SKIP,PZ-2,HR0.008
        'OC
        'OC,OP10001,HI1.590
        'OB,FP10001,AR0.000000,ZE63.47905278,SD6.200
        'OB,FP1,AR1.31060512,ZE90.00000000,SD1.200
        'OC,OP82008
        'OB,FP10002,AR0.000000,ZE100.2512909,SD1.198
        'OC,OP82009
        'OB,FP10003,AR0.000000,ZE84.19425733,SD1.198
        'LS,SKIP

        'SKIP,SN,ANCHOR EIA
        'OC,OP100,HI1.584
        'OB,FP11,AR236.079254,ZE106.0262065,SD.399  "ANTENNAZENIJUNKX330"
        'OB,FP12,AR210.709018,ZE104.9935529,SD44.714
        'OC,OP19
        'OB,FP13,AR102.758035,ZE107.0677215,SD.815
        'OB,FP14,AR120.645420,ZE101.7432249,SD.818
        'OB,FP15,AR131.641528,ZE97.48767759,SD2.441
        'OC,OP101
        'OB,FP16,AR315.592333,ZE92.20860563,SD19.424
        'OC,OP60,HI2.059
        'OB,FP17,AR251.406696,ZE91.24892007,SD.003,ARC2.2000m
        'OB,FP25,AR102.271881,ZE107.3902576,SD20.138,ARC1.86m
        'LS,SKIP
        'SKIP,0002,SEGMENTO


        Dim Split As String()
        Dim ElStrum As String
        Dim NumberLine As String
        Dim i As Short
        Dim ProgrStaz As Short = 0
        Dim ProgrSpari As Short = 0
        Dim ProgrSpariTot As Short = 0
        Dim ProgrAllin As Short = 0
        Dim ProgrPtiBase As Short = 0
        Dim Quanti As Short
        Dim ProgrLevel As Short = 0
        ' The angle-unit flag is 0 for GONS (the default) and 1 for RADS. It is set by the @JN
        ' block and passed to AngleDTM700 for each azimuth.
        Dim TipoGradiPuntoPStaz As Short = 0
        Dim MisuraDist As Short = 0
        ' A single PuntoB is reused for every shot, so a field that the current @SS block does not
        ' reach keeps the value from the previous shot.
        Dim PuntoB As PuntoTopo
        Dim XSE As Single
        Dim YSE As Single

        PuntoB.nome = ""

        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)

        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' This default title stays only if no @JN block supplies a job name.
        ElStrum = "Nikon DTM serie 700"

        Dim LineeF As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            While LineeF.EndOfStream = False
                'colonne
                '0       Codice
                '1       Codice
                '2       Altezza strumento
                '3       Azimut
                '4       Zenit
                '5       normali: NumPtoStaz
                '           OP: Distanza
                '6       normali: Commento
                '           OP: tipo bersaglio
                'SKIP,ZA0,HI1.580
                'SKIP,PZ-2,HR0.008
                'OC
                'OC,OP10001,HI1.590
                'OB,FP10001,AR0.000000,ZE63.47905278,SD6.200
                'OB,FP1,AR1.31060512,ZE90.00000000,SD1.200
                'OC,OP82008
                'OB,FP10002,AR0.000000,ZE100.2512909,SD1.198
                'OC,OP82009
                'OB,FP10003,AR0.000000,ZE84.19425733,SD1.198
                'LS,SKIP

                NumberLine = LineeF.ReadLine.Trim

' A block loop that meets an "@" line jumps back here, so that line is dispatched without another
' ReadLine and no marker is skipped.
Analizza:
                ' Only a line that is exactly "@JN", "@ST" or "@SS" after trimming does anything.
                ' Every other line read by the outer loop is ignored.
                Select Case NumberLine
                    Case "@JN"
                        i = 0
                        ' i counts the lines after the marker, so i = 1 is the first line of the
                        ' block. The loop stops after 101 lines even if no new marker appears.
                        Do
                            i = i + 1
                            NumberLine = LineeF.ReadLine.Trim

                            If NumberLine.StartsWith("@") Then
                                GoTo Analizza
                            End If

                            If i = 1 Then
                                'nome file
                                ElStrum = NumberLine

                            ElseIf i = 6 Then
                                'tipo angoli
                                If NumberLine = "GONS" Then
                                    TipoGradiPuntoPStaz = 0
                                ElseIf NumberLine = "RADS" Then
                                    TipoGradiPuntoPStaz = 1
                                End If
                            End If
                        Loop Until i > 100

                    Case "@ST"       'apro stazione
                        i = 0
                        ProgrStaz = ProgrStaz + 1

                        ProgrSpari = 0

                        'imposto lo spazio per altre colonne

                        ReDim Preserve Libretto.LibStaz(ProgrStaz)
                        ReDim Preserve Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari)

                        Libretto.LibStaz(ProgrStaz).DescrStaz = "stazione"

                        Libretto.LibStaz(ProgrStaz).NomeStaz = "ERRORE"

                        Do
                            i = i + 1
                            NumberLine = LineeF.ReadLine.Trim

                            If NumberLine.StartsWith("@") Then
                                GoTo Analizza
                            End If
                            If i = 2 Then
                                ' Every "P" is removed, not only a prefix, so "P100" becomes "100"
                                ' and a letter P inside the name is lost too.
                                Libretto.LibStaz(ProgrStaz).NomeStaz = NumberLine.Replace("P", "").ToUpper

                            ElseIf i = 6 Then
                                ' The value is divided by 1000, so a line reading 1580 gives a
                                ' height of 1.58.
                                Libretto.LibStaz(ProgrStaz).HStaz = Val(NumberLine) / 1000

                            ElseIf i = 13 Then
                                Libretto.LibStaz(ProgrStaz).DescrStaz = NumberLine
                            End If
                        Loop Until i > 100

                    Case "@SS"       'inserisco punto rilevato
                        i = 0
                        ' Without an open station the block is not read here. Its lines then reach
                        ' the outer loop one by one and are ignored, because none of them is a
                        ' marker.
                        If ProgrStaz > 0 Then
                            'aggiungo uno alla contabilità di Spari
                            ProgrSpari = ProgrSpari + 1

                            'imposto lo spazio per altre colonne

                            ReDim Preserve Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari)
                            ReDim Preserve Libretto.LibStaz(ProgrStaz).AzimPtoRil(ProgrSpari)
                            ReDim Preserve Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari)
                            ReDim Preserve Libretto.LibStaz(ProgrStaz).HPrPtoRil(ProgrSpari)
                            ReDim Preserve Libretto.LibStaz(ProgrStaz).DistPtoRil(ProgrSpari)
                            ReDim Preserve Libretto.LibStaz(ProgrStaz).DescrPtoRil(ProgrSpari)
                            ReDim Preserve Libretto.LibStaz(ProgrStaz).CodePtoRil(ProgrSpari)
                            ' These placeholders stay for any position the block does not reach
                            ' before its END or the next marker.
                            Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari) = "ERRORE"
                            Libretto.LibStaz(ProgrStaz).DescrPtoRil(ProgrSpari) = "nn"
                            Libretto.LibStaz(ProgrStaz).CodePtoRil(ProgrSpari) = "NN"

                            Do
                                i = i + 1
                                NumberLine = LineeF.ReadLine.Trim

                                If NumberLine.StartsWith("@") Then
                                    GoTo Analizza
                                End If

                                If i = 2 Then
                                    ' Every "D" is removed from the name, both for the shot and
                                    ' for the copy kept in PuntoB.
                                    Libretto.LibStaz(ProgrStaz).NomePtoRil(ProgrSpari) = NumberLine.Replace("D", "").ToUpper
                                    PuntoB.nome = NumberLine.Replace("D", "").ToUpper

                                ElseIf i = 5 Then
                                    PuntoB.Pos.x = Val(NumberLine)
                                ElseIf i = 6 Then
                                    PuntoB.Pos.y = Val(NumberLine)
                                ElseIf i = 7 Then
                                    PuntoB.Pos.z = Val(NumberLine)
                                ElseIf i = 8 Then
                                    Libretto.LibStaz(ProgrStaz).HPrPtoRil(ProgrSpari) = Val(NumberLine) / 1000
                                ElseIf i = 10 Then
                                    ' AngleDTM700 converts the azimuth text using the unit flag
                                    ' read from the @JN block.
                                    Libretto.LibStaz(ProgrStaz).AzimPtoRil(ProgrSpari) = AngleDTM700(TipoGradiPuntoPStaz, NumberLine)
                                ElseIf i = 11 Then
                                    XSE = Val(NumberLine)
                                ElseIf i = 12 Then
                                    YSE = Val(NumberLine)
                                ElseIf i = 13 Then
                                    Libretto.LibStaz(ProgrStaz).DistPtoRil(ProgrSpari) = Math.Sqrt(XSE * XSE + YSE * YSE)
                                    ' When XSE is 0 the division is skipped and the zenith is set
                                    ' to 100.
                                    If XSE = 0 Then
                                        Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari) = 100
                                    Else
                                        Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari) = Math.Atan(YSE / XSE) * 200 / System.Math.PI
                                        ' Atan returns a value between −100 and 100 here, and a
                                        ' negative one is moved up by 200. For example, XSE −3 and
                                        ' YSE 4 give −59.03, which becomes 140.97.
                                        If Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari) < 0 Then
                                            Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari) = 200 + Libretto.LibStaz(ProgrStaz).ZenPtoRil(ProgrSpari)
                                        End If
                                    End If
                                ElseIf i = 22 Then
                                    'descrizione
                                    Libretto.LibStaz(ProgrStaz).DescrPtoRil(ProgrSpari) = NumberLine
                                    Libretto.LibStaz(ProgrStaz).CodePtoRil(ProgrSpari) = NumberLine.ToUpper
                                    PuntoB.Descriz = NumberLine

                                    If OpAgg1.Checked Then
                                        ProgrAllin = ProgrAllin + 1
                                        ReDim Preserve Libretto.LibXYZ(ProgrAllin)

                                        Libretto.LibXYZ(ProgrAllin).NomePtoRil = PuntoB.nome
                                        Libretto.LibXYZ(ProgrAllin).PosPtoRil = PuntoB.Pos
                                        Libretto.LibXYZ(ProgrAllin).DescrPtoRil = PuntoB.Descriz
                                        Libretto.LibXYZ(ProgrAllin).CodePtoRil = PuntoB.Descriz.ToUpper
                                    End If
                                End If
                                ' END is checked after the position tests, so an END line at a
                                ' used position is stored first. Exit Select then ends the block,
                                ' and the outer loop reads the next line.
                                If NumberLine = "END" Then
                                    Exit Select
                                End If
                            Loop Until i > 100
                        End If
                End Select
            End While
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            LineeF.Close()
            Return False
        End Try

        Libretto.Titolo = ElStrum
        Libretto.Annotazioni = "Importazione file in formato Nikon DTM serie 700"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        LineeF.Close()
        LineeF.Dispose()

        ' A file passes if it opened at least one station, or if at least one point was added to
        ' LibXYZ.
        If ProgrStaz = 0 And ProgrSpariTot = 0 And ProgrPtiBase = 0 And ProgrLevel = 0 And ProgrAllin = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True

    End Function

End Class
