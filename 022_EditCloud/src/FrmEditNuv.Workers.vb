' Projects the active points of a 3D point cloud onto the 3D view. Each point gets a colour from
' the current colour mode and a negative distance from the viewpoint, and the points are then
' sorted so the farthest come first for drawing. SortNuvola can do the work alone over all points.
' When NuvMultiProc is set, it handles the first quarter of the indices itself while three
' BackgroundWorkers take the rest, each filling its own NuvOutBG/DistPtoBG pair and reporting
' completion only through its EndBG flag. SortNuvola polls those flags, appends the worker arrays
' after its own points and sorts the whole range. Every array keeps slot 0 empty and stores points
' from index 1, and ErrOverFlow, set on an out-of-memory failure, makes later passes with step 1
' take every other point.
Imports ExtFunc
Imports System.ComponentModel
Imports System.Threading
Imports EditCloud.PubblicaFunzioni
Imports EditCloud.clsPara

Partial Public Class FrmEditNuv
    Inherits Form

#Region "Variabili"

    ':::::::::::::::::::::::::::::::::::::
    ': Variabili                         :
    ':::::::::::::::::::::::::::::::::::::




    'Globali X 3D

    ':::::::
    'ERRORI

#End Region


#Region "Worker"
    ''' <summary>
    ''' Starts worker 1 on a fresh run. The finish flag is cleared and both result arrays are cut
    ''' back to the single unused slot 0 before RunWorkerAsync, so SortNuvola's wait loop blocks
    ''' until this run sets EndBG1 again. If the worker is still busy, it only requests cancellation
    ''' and starts nothing, leaving EndBG1 and the arrays as they were.
    ''' </summary>
    Private Sub StartWorkerNuv1(data As DatiNuv)
        If Not WorkerNuv1.IsBusy Then
            EndBG1 = False
            ReDim NuvOutBG1(0)
            ReDim DistPtoBG1(0)
            WorkerNuv1.RunWorkerAsync(data)
        Else
            WorkerNuv1.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as StartWorkerNuv1, for worker 2 with EndBG2, NuvOutBG2 and DistPtoBG2.
    ''' </summary>
    Private Sub StartWorkerNuv2(data As DatiNuv)
        If Not WorkerNuv2.IsBusy Then
            EndBG2 = False
            ReDim NuvOutBG2(0)
            ReDim DistPtoBG2(0)
            WorkerNuv2.RunWorkerAsync(data)
        Else
            WorkerNuv2.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence for worker 3. SortNuvola appends NuvOutBG3 and DistPtoBG3 as the last block.
    ''' </summary>
    Private Sub StartWorkerNuv3(data As DatiNuv)
        If Not WorkerNuv3.IsBusy Then
            EndBG3 = False
            ReDim NuvOutBG3(0)
            ReDim DistPtoBG3(0)
            WorkerNuv3.RunWorkerAsync(data)
        Else
            WorkerNuv3.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Background pass over the block of point indices from CInt(NNump * 0.25) + 1 to CInt(NNump *
    ''' 0.5). It produces the same per-point position, colour and distance as SortNuvola's own loop,
    ''' but into NuvOutBG1 and DistPtoBG1, and it writes no other arrays.
    ''' </summary>
    Private Sub WorkerNuv1_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim DataIn As DatiNuv, ColoreL As Color, ColIdx As Short
        Dim CosA As Double, SinA As Double, CosV As Double, SinV As Double
        Dim N As Integer, nTot As Integer, nTOld As Integer
        Dim Pt0 As Co2D, Pt1 As Co2D, Pt2 As Co2D
        Dim PiInTmp As Integer, PfInTmp As Integer
        Dim PixSizeTmp As Short, PassoEnt As Integer
        Dim Colors As Color()
        Try
            ' Angles are in gons: multiplying by PI / 200 makes 400 units a full turn, so AngOriz
            ' = 100 gives PI / 2, sine 1 and cosine 0.
            SinA = Math.Sin(AngOriz * Math.PI / 200)
            CosA = Math.Cos(AngOriz * Math.PI / 200)
            SinV = Math.Sin(AngVert * Math.PI / 200)
            CosV = Math.Cos(AngVert * Math.PI / 200)

            'calcola anche i punti esterni per non creare buchi
            Pt0.x = ScreenToRealX3D(3)
            ' The window filter below accepts only points strictly between Pt0 and Pt1, so Pt0
            ' must be the low corner on both axes. That is why the bottom screen row FinY3D - 4
            ' feeds Pt0.y and the top row 3 feeds Pt1.y.
            Pt0.y = ScreenToRealY3D(FinY3D - 4)
            Pt1.x = ScreenToRealX3D(FinX3D - 4)
            Pt1.y = ScreenToRealY3D(3)


            ' Modes without a colour table keep this one-slot array. It is indexed only in modes 2
            ' and 5 to 11, which replace it below.
            ReDim Colors(0)

            ' Chooses the colour source once, before the loop. Mode 1 uses the layer colour with
            ' the alpha of point 1, and mode 12 uses the layer colour with the X-ray alpha
            ' NTraspXRay. Mode 2 uses a 1280-entry height table, and modes 5 to 11 use a 256-entry
            ' table indexed by a value from 0 to 255.
            If NTipoColor = 1 Then
                'Un colore solamente
                ColoreL = Color.FromArgb(NcolorOrig(1).A, NColorLayer.R, NColorLayer.G, NColorLayer.B)
            ElseIf NTipoColor = 2 Then
                'Stesso colore per tutta la nuvola
                Colors = TabellaColori(1280, 255)
            ElseIf NTipoColor = 5 Or NTipoColor = 6 Or NTipoColor = 7 Or NTipoColor = 8 _
                Or NTipoColor = 9 Or NTipoColor = 10 Or NTipoColor = 11 Then
                'Colore basato su un componente
                Colors = TabellaColori(256, 255)
            ElseIf NTipoColor = 12 Then
                'Vista a raggi x
                ColoreL = Color.FromArgb(NTraspXRay, NColorLayer.R, NColorLayer.G, NColorLayer.B)
            End If

            DataIn = e.Argument
            PixSizeTmp = DataIn.PixSize
            ' DatiNuv carries only the pixel size and the index step, and all other input is read
            ' from state outside this method. A step of 1 takes every point and 2 every other one.
            ' After an out-of-memory failure, ErrOverFlow raises a step of 1 to 2 just below.
            PassoEnt = DataIn.PassoEnt

            'Controlla se la nuvola è troppo grande (possibile overflow)
            If ErrOverFlow And PassoEnt = 1 Then PassoEnt = 2

            ' Capacity starts at one million points and grows by the same amount. Slot 0 is never
            ' filled, so points occupy 1..nTot and Length - 1 equals the point count once the
            ' arrays are trimmed.
            nTOld = 1000000
            ReDim DistPtoBG1(nTOld)
            ReDim NuvOutBG1(nTOld)
            ' CInt rounds halves to even. With NNump = 10, 0.25 gives 2 and 0.5 gives 5, so this
            ' worker takes 3..5 while the main loop takes 1..2. Worker 2 takes 6..8, because 7.5
            ' rounds to 8, and the blocks meet with no gap or overlap.
            PiInTmp = CInt(NNump * 0.25) + 1
            PfInTmp = CInt(NNump * 0.5)
            ' The step counts from each block's own start. With PassoEnt = 2 and the split above,
            ' the main loop takes 1, this worker 3 and 5, and worker 2 takes 6 and 8.
            For N = PiInTmp To PfInTmp Step PassoEnt

                'Solo punti attivi
                If PFlag(N) = 0 Or PFlag(N) = 1 Then

                    'Ruota
                    Pt2.x = From3Dto2DX(Nxs(N) - CoPtOss.x, Nys(N) - CoPtOss.y, Nzs(N) - CoPtOss.z, SinA, CosA, SinV, CosV)
                    ' Both screen axes use coordinates taken relative to CoPtOss and rotated by
                    ' the sines and cosines computed once before the loop.
                    Pt2.y = From3Dto2DY(Nxs(N) - CoPtOss.x, Nys(N) - CoPtOss.y, Nzs(N) - CoPtOss.z, SinA, CosA, SinV, CosV)

                    'Filtra punti fuori finestra
                    If Pt2.x > Pt0.x And Pt2.x < Pt1.x And Pt2.y > Pt0.y And Pt2.y < Pt1.y Then

                        ''Proietti
                        Dim PixX3D As Single = CSng(RealToScreenX3D(Pt2.x) - PixSizeTmp / 2)
                        ' Subtracting half the pixel size moves the projected centre to the corner
                        ' of the drawn square. With PixSize 4, the square starts 2 pixels before
                        ' the point on both axes.
                        Dim PixY3D As Single = CSng(RealToScreenY3D(Pt2.y) - PixSizeTmp / 2)

                        'distanza dall'osservatore
                        Dim difX As Double = v_point.x - Nxs(N)
                        ' The distance is measured from v_point, which here resolves to a member
                        ' outside this method, not from CoPtOss used for the rotation.
                        Dim difY As Double = v_point.y - Nys(N)
                        Dim difZ As Double = v_point.z - Nzs(N)
                        '**********************************************
                        'Aggiunge punto

                        nTot = nTot + 1

                        ' nTot is raised before this check, so the arrays grow exactly when the
                        ' next point would pass the last slot. ReDim Preserve carries the stored
                        ' points into the larger arrays.
                        If nTot > nTOld Then
                            'Alloca memoria
                            'Riesce a lavorare al max su nuvole di 20/25 milioni
                            'Il caso peggiore è vista dall'alto
                            nTOld = nTOld + 1000000
                            Try
                                ReDim Preserve DistPtoBG1(nTOld)
                                ReDim Preserve NuvOutBG1(nTOld)
                            Catch ex As System.OutOfMemoryException
                                ' On failure the warning is shown and both arrays drop back to
                                ' slot 0 only, so SortNuvola counts no points from this worker.
                                ' EndBG1 is set so the wait loop can end, and ErrOverFlow makes a
                                ' later pass with step 1 use step 2.
                                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nuvola con troppi punti. Vista 3D impossibile! (provare a ridurre il livello di zoom)", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                ReDim DistPtoBG1(0)
                                ReDim NuvOutBG1(0)
                                EndBG1 = True
                                ErrOverFlow = True
                                Exit Sub
                            End Try

                        End If

                        'Assegna distanza
                        DistPtoBG1(nTot) = -Math.Sqrt((difX * difX) + (difY * difY) + (difZ * difZ))

                        ' The distance stored above is negated so that SortNuvola's ascending sort
                        ' puts the farthest point first. Only flag-0 points get a colour from the
                        ' mode; flag-1 points skip this Select.
                        If PFlag(N) = 0 Then
                            Select Case NTipoColor
                                Case 1
                                    'Un solo colore
                                    NuvOutBG1(nTot).Colore = ColoreL
                                Case 2
                                    'stesso colore nuvola
                                    ColIdx = CShort((NMaxZ - (Nzs(N) + OrigVista3DZ)) * 1279 / (NMaxZ - NMinZ))
                                    ' NMinZ/NMaxZ are absolute, so the point's z is taken with the
                                    ' view origin added.
                                    ' Height maps top to bottom: z = NMaxZ gives ColIdx 0 and
                                    ' Colors(1279), z = NMinZ gives 1279 and Colors(0). The index
                                    ' stays in 0..1279 only if z lies within NMinZ..NMaxZ and
                                    ' NMaxZ differs from NMinZ.
                                    NuvOutBG1(nTot).Colore = Colors(1279 - ColIdx)
                                Case 3
                                    'Grigi
                                    ColIdx = CShort((CInt(NcolorOrig(N).R) + NcolorOrig(N).G + NcolorOrig(N).B) / 3)
                                    NuvOutBG1(nTot).Colore = Color.FromArgb(255, ColIdx, ColIdx, ColIdx)
                                Case 4
                                    'Negativo foto
                                    With NcolorOrig(N)
                                        ' Each channel is inverted, so R 30 becomes 225, and alpha
                                        ' is forced to 255.
                                        NuvOutBG1(nTot).Colore = Color.FromArgb(255, 255 - .R, 255 - .G, 255 - .B)
                                    End With
                                ' Modes 5 to 7 index the 256-entry table directly with one channel
                                ' byte, so the index cannot leave 0..255.
                                Case 5
                                    'ROSSO
                                    NuvOutBG1(nTot).Colore = Colors(NcolorOrig(N).R)
                                Case 6
                                    'GIALLO
                                    NuvOutBG1(nTot).Colore = Colors(NcolorOrig(N).G)
                                Case 7
                                    'BLU
                                    NuvOutBG1(nTot).Colore = Colors(NcolorOrig(N).B)
                                Case 8
                                    'INTENSITA
                                    ColIdx = CShort((CInt(NcolorOrig(N).R) + NcolorOrig(N).G + NcolorOrig(N).B) / 3)
                                    NuvOutBG1(nTot).Colore = Colors(ColIdx)
                                Case 9
                                    'TINTA
                                    ColIdx = NcolorOrig(N).GetHue * 255 / 360
                                    NuvOutBG1(nTot).Colore = Colors(ColIdx)
                                Case 10
                                    'Luminosita
                                    ColIdx = NcolorOrig(N).GetBrightness * 255
                                    NuvOutBG1(nTot).Colore = Colors(ColIdx)
                                Case 11
                                    'saturazione
                                    ColIdx = NcolorOrig(N).GetSaturation * 255
                                    NuvOutBG1(nTot).Colore = Colors(ColIdx)
                                Case 12
                                    'Vista a raggi x
                                    NuvOutBG1(nTot).Colore = ColoreL
                                Case 13
                                    'Mappa con vista XY
                                    NuvOutBG1(nTot).Colore = Color.FromArgb(NTraspXRay, NcolorOrig(N).R, NcolorOrig(N).G, NcolorOrig(N).B)
                                Case Else
                                    ' Originale
                                    NuvOutBG1(nTot).Colore = NcolorOrig(N)
                            End Select
                        End If


                        ' Flag-1 points are painted magenta whatever the colour mode.
                        If PFlag(N) = 1 Then NuvOutBG1(nTot).Colore = Color.Magenta
                        'Coordinate schermo
                        NuvOutBG1(nTot).Pos.X = PixX3D
                        ' Both screen coordinates are written for every point that passed the
                        ' window filter, whatever its flag.
                        NuvOutBG1(nTot).Pos.Y = PixY3D

                    End If
                End If

            Next

            ' Trims both arrays to 0..nTot so SortNuvola can read Length - 1 as this worker's
            ' point count.
            ReDim Preserve NuvOutBG1(nTot)
            ReDim Preserve DistPtoBG1(nTot)
            EndBG1 = True
        Catch ex As Exception
            ' After any other exception, the same trim keeps the points gathered up to nTot.
            ReDim Preserve NuvOutBG1(nTot)
            ReDim Preserve DistPtoBG1(nTot)
            EndBG1 = True
        Finally
            ' Runs on every return, including the Exit Sub after an out-of-memory failure, so the
            ' flag SortNuvola waits on is set in each case.
            EndBG1 = True
        End Try
    End Sub

    ''' <summary>
    ''' Same pass as WorkerNuv1_DoWork over the block from CInt(NNump * 0.5) + 1 to CInt(NNump *
    ''' 0.75). It writes NuvOutBG2, DistPtoBG2 and EndBG2.
    ''' </summary>
    Private Sub WorkerNuv2_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim DataIn As DatiNuv, ColoreL As Color, ColIdx As Short
        Dim CosA As Double, SinA As Double, CosV As Double, SinV As Double
        Dim N As Integer, nTot As Integer, nTOld As Integer
        Dim Pt0 As Co2D, Pt1 As Co2D, Pt2 As Co2D
        Dim PiInTmp As Integer, PfInTmp As Integer
        Dim PixSizeTmp As Short, PassoEnt As Integer
        Dim Colors As Color()
        Try
            SinA = Math.Sin(AngOriz * Math.PI / 200)
            CosA = Math.Cos(AngOriz * Math.PI / 200)
            SinV = Math.Sin(AngVert * Math.PI / 200)
            CosV = Math.Cos(AngVert * Math.PI / 200)

            'calcola anche i punti esterni per non creare buchi
            Pt0.x = ScreenToRealX3D(3)
            Pt0.y = ScreenToRealY3D(FinY3D - 4)
            Pt1.x = ScreenToRealX3D(FinX3D - 4)
            Pt1.y = ScreenToRealY3D(3)

            ReDim Colors(0)
            If NTipoColor = 1 Then
                'Un colore solamente
                ColoreL = Color.FromArgb(NcolorOrig(1).A, NColorLayer.R, NColorLayer.G, NColorLayer.B)
            ElseIf NTipoColor = 2 Then
                'Stesso colore per tutta la nuvola
                Colors = TabellaColori(1280, 255)
            ElseIf NTipoColor = 5 Or NTipoColor = 6 Or NTipoColor = 7 Or NTipoColor = 8 _
                Or NTipoColor = 9 Or NTipoColor = 10 Or NTipoColor = 11 Then
                'Colore basato su un componente
                Colors = TabellaColori(256, 255)
            ElseIf NTipoColor = 12 Then
                'Vista a raggi x
                ColoreL = Color.FromArgb(NTraspXRay, NColorLayer.R, NColorLayer.G, NColorLayer.B)
            End If

            DataIn = e.Argument
            PixSizeTmp = DataIn.PixSize
            PassoEnt = DataIn.PassoEnt

            'Controlla se la nuvola è troppo grande (possibile overflow)
            If ErrOverFlow And PassoEnt = 1 Then PassoEnt = 2

            nTOld = 1000000
            ReDim DistPtoBG2(nTOld)
            ReDim NuvOutBG2(nTOld)
            ' With NNump = 100 this block is 51..75, so it starts right after worker 1's last
            ' index, 50.
            PiInTmp = CInt(NNump * 0.5) + 1
            PfInTmp = CInt(NNump * 0.75)
            For N = PiInTmp To PfInTmp Step PassoEnt

                'Solo punti attivi
                If PFlag(N) = 0 Or PFlag(N) = 1 Then

                    'Ruota
                    Pt2.x = From3Dto2DX(Nxs(N) - CoPtOss.x, Nys(N) - CoPtOss.y, Nzs(N) - CoPtOss.z, SinA, CosA, SinV, CosV)
                    Pt2.y = From3Dto2DY(Nxs(N) - CoPtOss.x, Nys(N) - CoPtOss.y, Nzs(N) - CoPtOss.z, SinA, CosA, SinV, CosV)

                    'Filtra punti fuori finestra
                    If Pt2.x > Pt0.x And Pt2.x < Pt1.x And Pt2.y > Pt0.y And Pt2.y < Pt1.y Then

                        ''Proietti
                        Dim PixX3D As Single = CSng(RealToScreenX3D(Pt2.x) - PixSizeTmp / 2)
                        Dim PixY3D As Single = CSng(RealToScreenY3D(Pt2.y) - PixSizeTmp / 2)


                        'distanza dall'osservatore
                        Dim difX As Double = v_point.x - Nxs(N)
                        Dim difY As Double = v_point.y - Nys(N)
                        Dim difZ As Double = v_point.z - Nzs(N)
                        '**********************************************
                        'Aggiunge punto

                        nTot = nTot + 1

                        If nTot > nTOld Then
                            'Alloca memoria
                            'Riesce a lavorare al max su nuvole di 20/25 milioni
                            'Il caso peggiore è vista dall'alto
                            nTOld = nTOld + 1000000
                            Try
                                ReDim Preserve DistPtoBG2(nTOld)
                                ReDim Preserve NuvOutBG2(nTOld)
                            Catch ex As System.OutOfMemoryException
                                ' Same recovery as in worker 1. Both arrays drop to slot 0 so this
                                ' worker adds no points, EndBG2 ends the wait, and ErrOverFlow
                                ' raises a later step of 1 to 2.
                                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nuvola con troppi punti. Vista 3D impossibile! (provare a ridurre il livello di zoom)", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                ReDim DistPtoBG2(0)
                                ReDim NuvOutBG2(0)
                                EndBG2 = True
                                ErrOverFlow = True
                                Exit Sub
                            End Try

                        End If

                        'Assegna distanza
                        DistPtoBG2(nTot) = -Math.Sqrt((difX * difX) + (difY * difY) + (difZ * difZ))


                        If PFlag(N) = 0 Then
                            Select Case NTipoColor
                                Case 1
                                    'Un solo colore
                                    NuvOutBG2(nTot).Colore = ColoreL
                                Case 2
                                    'stesso colore nuvola
                                    ColIdx = CShort((NMaxZ - (Nzs(N) + OrigVista3DZ)) * 1279 / (NMaxZ - NMinZ))
                                    ' Worked example of the height mapping: with NMinZ 0, NMaxZ 10
                                    ' and an absolute z of 2.5, ColIdx = 7.5 * 1279 / 10 = 959.25.
                                    ' Stored as 959, this picks Colors(320).
                                    NuvOutBG2(nTot).Colore = Colors(1279 - ColIdx)
                                Case 3
                                    'Grigi
                                    ColIdx = CShort((CInt(NcolorOrig(N).R) + NcolorOrig(N).G + NcolorOrig(N).B) / 3)
                                    NuvOutBG2(nTot).Colore = Color.FromArgb(255, ColIdx, ColIdx, ColIdx)
                                Case 4
                                    'Negativo foto
                                    With NcolorOrig(N)
                                        NuvOutBG2(nTot).Colore = Color.FromArgb(255, 255 - .R, 255 - .G, 255 - .B)
                                    End With
                                Case 5
                                    'ROSSO
                                    NuvOutBG2(nTot).Colore = Colors(NcolorOrig(N).R)
                                Case 6
                                    'GIALLO
                                    NuvOutBG2(nTot).Colore = Colors(NcolorOrig(N).G)
                                Case 7
                                    'BLU
                                    NuvOutBG2(nTot).Colore = Colors(NcolorOrig(N).B)
                                Case 8
                                    'INTENSITA
                                    ColIdx = CShort((CInt(NcolorOrig(N).R) + NcolorOrig(N).G + NcolorOrig(N).B) / 3)
                                    NuvOutBG2(nTot).Colore = Colors(ColIdx)
                                Case 9
                                    'TINTA
                                    ColIdx = NcolorOrig(N).GetHue * 255 / 360
                                    NuvOutBG2(nTot).Colore = Colors(ColIdx)
                                Case 10
                                    'Luminosita
                                    ColIdx = NcolorOrig(N).GetBrightness * 255
                                    NuvOutBG2(nTot).Colore = Colors(ColIdx)
                                Case 11
                                    'saturazione
                                    ColIdx = NcolorOrig(N).GetSaturation * 255
                                    NuvOutBG2(nTot).Colore = Colors(ColIdx)
                                Case 12
                                    'Vista a raggi x
                                    NuvOutBG2(nTot).Colore = ColoreL
                                Case 13
                                    'Mappa con vista XY
                                    NuvOutBG2(nTot).Colore = Color.FromArgb(NTraspXRay, NcolorOrig(N).R, NcolorOrig(N).G, NcolorOrig(N).B)
                                Case Else
                                    ' Originale
                                    NuvOutBG2(nTot).Colore = NcolorOrig(N)
                            End Select
                        End If
                        ' Flag-1 points are magenta whatever the colour mode, as in worker 1.
                        If PFlag(N) = 1 Then NuvOutBG2(nTot).Colore = Color.Magenta

                        'Coordinate schermo
                        NuvOutBG2(nTot).Pos.X = PixX3D
                        NuvOutBG2(nTot).Pos.Y = PixY3D
                    End If
                End If

            Next

            ' Trims to 0..nTot so Length - 1 is this worker's point count.
            ReDim Preserve NuvOutBG2(nTot)
            ReDim Preserve DistPtoBG2(nTot)
            EndBG2 = True
        Catch ex As Exception
            ReDim Preserve NuvOutBG2(nTot)
            ReDim Preserve DistPtoBG2(nTot)
            EndBG2 = True
        Finally
            ' Sets the flag on every return, including after an out-of-memory failure.
            EndBG2 = True
        End Try

    End Sub



#End Region

#Region "Sort Nuvola"

    ''' <summary>
    ''' Fills the caller's NuvOut with screen position and colour for each active point inside the
    ''' view. It sorts them far to near, using the parallel array Nord of negated distances as sort
    ''' keys. With NuvMultiProc it processes the first quarter itself while the three workers run,
    ''' then appends their results. PassoEnt is passed by value, so the ErrOverFlow adjustment stays
    ''' local. NuvOut is ByRef, so the caller's variable receives the new array.
    ''' </summary>
    Private Sub SortNuvola(v_point As Co3D, idxN As Short, PassoEnt As Short, ByRef NuvOut() As NuvOutGraf)

        ':::::::::::::::::::::::::::::::::::::
        ': Sort Nuvola                           :
        ':::::::::::::::::::::::::::::::::::::
        Dim ColoreL As Color
        Dim N As Integer
        Dim ColIdx As Short
        Dim PixX3D As Single
        Dim PixY3D As Single
        Dim nTot As Integer, Nord() As Double
        Dim difX As Double, difY As Double, difZ As Double
        Dim CosA As Double, SinA As Double, CosV As Double, SinV As Double
        Dim Pt0 As Co2D, Pt1 As Co2D, Pt2 As Co2D
        Dim PiInTmp As Integer, PfInTmp As Integer, PixSizeTmp As Short
        Dim Colors() As Color

        ' Angles in gons, converted to radians as in the workers.
        SinA = Math.Sin(AngOriz * Math.PI / 200)
        CosA = Math.Cos(AngOriz * Math.PI / 200)
        SinV = Math.Sin(AngVert * Math.PI / 200)
        CosV = Math.Cos(AngVert * Math.PI / 200)

        'calcola anche i punti esterni per non creare buchi
        Pt0.x = ScreenToRealX3D(3)
        Pt0.y = ScreenToRealY3D(FinY3D - 4)
        Pt1.x = ScreenToRealX3D(FinX3D - 4)
        Pt1.y = ScreenToRealY3D(3)

        ReDim Colors(0)
        If NTipoColor = 1 Then
            'Un colore solamente
            ColoreL = Color.FromArgb(NcolorOrig(1).A, NColorLayer.R, NColorLayer.G, NColorLayer.B)
        ElseIf NTipoColor = 2 Then
            'Stesso colore per tutta la nuvola
            Colors = TabellaColori(1280, 255)
        ElseIf NTipoColor = 5 Or NTipoColor = 6 Or NTipoColor = 7 Or NTipoColor = 8 _
            Or NTipoColor = 9 Or NTipoColor = 10 Or NTipoColor = 11 Then
            'Colore basato su un componente
            Colors = TabellaColori(256, 255)
        ElseIf NTipoColor = 12 Then
            'Vista a raggi x
            ColoreL = Color.FromArgb(NTraspXRay, NColorLayer.R, NColorLayer.G, NColorLayer.B)
        End If

        'Controlla se la nuvola è troppo grande (possibile overflow)
        If ErrOverFlow And PassoEnt = 1 Then PassoEnt = 2

        ' Same capacity scheme as the workers: one million slots to start, grown by one million,
        ' slot 0 left empty.
        Dim nTOld As Integer = 1000000
        ReDim Nord(nTOld)
        ReDim NuvOut(nTOld)
        ' The workers are started after the step adjustment, so data.PassoEnt carries the possibly
        ' raised step and all blocks sample alike. data.PixSize is NPixSize, the same offset this
        ' loop uses. Each worker builds its own colour table from the shared mode.
        If NuvMultiProc Then
            PiInTmp = 1
            PfInTmp = CInt(NNump * 0.25)
            Dim data As New DatiNuv
            data.PixSize = NPixSize
            data.PassoEnt = PassoEnt
            StartWorkerNuv1(data)
            StartWorkerNuv2(data)
            StartWorkerNuv3(data)
        Else
            ' Without workers, this loop alone covers every index from 1 to NNump.
            PiInTmp = 1
            PfInTmp = NNump
        End If

        ' In parallel mode this loop runs on the calling thread at the same time as the three
        ' workers.
        For N = PiInTmp To PfInTmp Step PassoEnt

            'Solo punti attivi
            If PFlag(N) = 0 Or PFlag(N) = 1 Then

                'Ruota
                Pt2.x = From3Dto2DX(Nxs(N) - CoPtOss.x, Nys(N) - CoPtOss.y, Nzs(N) - CoPtOss.z, SinA, CosA, SinV, CosV)
                Pt2.y = From3Dto2DY(Nxs(N) - CoPtOss.x, Nys(N) - CoPtOss.y, Nzs(N) - CoPtOss.z, SinA, CosA, SinV, CosV)

                'Filtra punti fuori finestra
                If Pt2.x > Pt0.x And Pt2.x < Pt1.x And Pt2.y > Pt0.y And Pt2.y < Pt1.y Then

                    'Proietti
                    PixX3D = CSng(RealToScreenX3D(Pt2.x) - NPixSize / 2)
                    PixY3D = CSng(RealToScreenY3D(Pt2.y) - NPixSize / 2)

                    'distanza dall'osservatore
                    difX = v_point.x - Nxs(N)
                    difY = v_point.y - Nys(N)
                    ' Here v_point is this method's parameter, while the workers read v_point from
                    ' outside their own methods.
                    difZ = v_point.z - Nzs(N)

                    'Aggiunge punto
                    nTot = nTot + 1

                    ' Growth works as in the workers: nTot is raised first, so new space is added
                    ' exactly when the next point would overflow.
                    If nTot > nTOld Then
                        'Alloca memoria
                        'Riesce a lavorare al max su nuvole di 20/25 milioni
                        'Il caso peggiore è vista dall'alto
                        nTOld = nTOld + 1000000
                        Try
                            ReDim Preserve Nord(nTOld)
                            ReDim Preserve NuvOut(nTOld)

                        Catch ex As System.OutOfMemoryException

                            ' On failure here, both arrays drop to slot 0 and ErrOverFlow is set.
                            ' The method then returns at once, with no wait on the workers and no
                            ' merge or sort.
                            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nuvola con troppi punti. Vista 3D impossibile! (provare a ridurre il livello di zoom)", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            ReDim Nord(0)
                            ReDim NuvOut(0)
                            ErrOverFlow = True
                            Exit Sub
                        End Try
                    End If

                    'Aggiunge punto alla lista
                    Nord(nTot) = -Math.Sqrt((difX * difX) + (difY * difY) + (difZ * difZ))

                    ' Colour selection matches the workers case by case, including the index
                    ' ranges of each mode.
                    If PFlag(N) = 0 Then
                        Select Case NTipoColor
                            Case 1
                                'Un solo colore
                                NuvOut(nTot).Colore = ColoreL
                            Case 2
                                'stesso colore nuvola
                                ColIdx = CShort((NMaxZ - (Nzs(N) + OrigVista3DZ)) * 1279 / (NMaxZ - NMinZ))
                                NuvOut(nTot).Colore = Colors(1279 - ColIdx)
                            Case 3
                                'Grigi
                                ColIdx = CShort((CInt(NcolorOrig(N).R) + NcolorOrig(N).G + NcolorOrig(N).B) / 3)
                                NuvOut(nTot).Colore = Color.FromArgb(255, ColIdx, ColIdx, ColIdx)
                            Case 4
                                'Negativo foto
                                With NcolorOrig(N)
                                    NuvOut(nTot).Colore = Color.FromArgb(255, 255 - .R, 255 - .G, 255 - .B)
                                End With
                            Case 5
                                'ROSSO
                                NuvOut(nTot).Colore = Colors(NcolorOrig(N).R)
                            Case 6
                                'GIALLO
                                NuvOut(nTot).Colore = Colors(NcolorOrig(N).G)
                            Case 7
                                'BLU
                                NuvOut(nTot).Colore = Colors(NcolorOrig(N).B)
                            Case 8
                                'INTENSITA
                                ColIdx = CShort((CInt(NcolorOrig(N).R) + NcolorOrig(N).G + NcolorOrig(N).B) / 3)
                                NuvOut(nTot).Colore = Colors(ColIdx)
                            Case 9
                                'TINTA
                                ColIdx = NcolorOrig(N).GetHue * 255 / 360
                                NuvOut(nTot).Colore = Colors(ColIdx)
                            Case 10
                                'Luminosita
                                ColIdx = NcolorOrig(N).GetBrightness * 255
                                NuvOut(nTot).Colore = Colors(ColIdx)
                            Case 11
                                'saturazione
                                ColIdx = NcolorOrig(N).GetSaturation * 255
                                NuvOut(nTot).Colore = Colors(ColIdx)
                            Case 12
                                'Vista a raggi x
                                NuvOut(nTot).Colore = ColoreL
                            Case 13
                                'Mappa con vista XY
                                NuvOut(nTot).Colore = Color.FromArgb(NTraspXRay, NcolorOrig(N).R, NcolorOrig(N).G, NcolorOrig(N).B)
                            Case Else
                                ' Originale
                                NuvOut(nTot).Colore = NcolorOrig(N)
                        End Select
                    End If

                    If PFlag(N) = 1 Then NuvOut(nTot).Colore = Color.Magenta

                    'Coordinate schermo
                    NuvOut(nTot).Pos.X = PixX3D
                    NuvOut(nTot).Pos.Y = PixY3D

                End If
            End If
        Next

        ' Busy-waits on the calling thread, checking every 5 ms until all three EndBG flags are
        ' set. The StartWorker methods clear the flags before each run, and each worker sets its
        ' flag when it finishes.
        If NuvMultiProc Then
            While True
                If EndBG1 And EndBG2 And EndBG3 Then Exit While
                Thread.Sleep(5)
            End While

            ' Worker arrays end trimmed to 0..count, so Length - 1 is each worker's point count.
            ' An array left at slot 0 only gives 0.
            Dim L1 As Integer = NuvOutBG1.Length - 1
            Dim L2 As Integer = NuvOutBG2.Length - 1
            Dim L3 As Integer = NuvOutBG3.Length - 1
            ' If no block produced any point, the method returns before resizing or sorting.
            If nTot + L1 + L2 + L3 = 0 Then
                Exit Sub
            End If

            ' Resizes both arrays so the three worker blocks fit after the main loop's points.
            ReDim Preserve NuvOut(nTot + L1 + L2 + L3)
            ReDim Preserve Nord(nTot + L1 + L2 + L3)

            ' Blocks are copied in worker order, starting from index 1 of each source. With nTot
            ' 5, L1 3, L2 2 and L3 4, worker 1 fills slots 6..8, worker 2 slots 9..10 and worker 3
            ' slots 11..14. Nord gets the same offsets, so each key stays aligned with its point.
            Array.Copy(NuvOutBG1, 1, NuvOut, nTot + 1, L1)
            Array.Copy(DistPtoBG1, 1, Nord, nTot + 1, L1)
            Array.Copy(NuvOutBG2, 1, NuvOut, nTot + L1 + 1, L2)
            Array.Copy(DistPtoBG2, 1, Nord, nTot + L1 + 1, L2)
            Array.Copy(NuvOutBG3, 1, NuvOut, nTot + L1 + L2 + 1, L3)
            Array.Copy(DistPtoBG3, 1, Nord, nTot + L1 + L2 + 1, L3)

        Else
            ' Single-thread path: if no point was accepted, it returns before sorting.
            If nTot = 0 Then
                Exit Sub
            End If
            ' After either path, GetUpperBound equals the point count, which the sort below uses
            ' as its length starting at index 1, so slot 0 stays out. The sort orders Nord
            ' ascending and moves each NuvOut entry with its key. Distances 2, 5 and 3 become keys
            ' -2, -5 and -3, which sort to -5, -3, -2, so the point at distance 5 is drawn first.
            ' Erase then drops the key array.
            ReDim Preserve NuvOut(nTot)
            ReDim Preserve Nord(nTot)
        End If

        'Sortaggio
        Array.Sort(Nord, NuvOut, 1, NuvOut.GetUpperBound(0))

        'Libera memoria
        Erase Nord

    End Sub

#End Region

End Class
