' Builds the screen-space point list for the last quarter of the cloud in the 3D view.
' WorkerNuv3_DoWork projects each selected point with the current view angles and keeps only those
' inside the drawing area. For each kept point it stores a screen position, a colour and a negated
' distance from v_point. It fills NuvOutBG3 and DistPtoBG3 and always ends by setting EndBG3.
' TabellaColori supplies the palettes used for the indexed colour modes. TrovaMaxMin computes the
' projected bounding box of the cloud from every other point.
Imports System.Threading.Thread
Imports EvreRia
Imports System.ComponentModel
Imports System.IO.File
Imports System.Math
Imports System.Drawing
Imports Language
Imports Microsoft.VisualBasic

Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Meant as a BackgroundWorker handler, taking a DatiNuv in e.Argument. Results go to index
    ''' 1..k of the shared arrays, and index 0 is never written. If ErrOverFlow was set by an
    ''' earlier out-of-memory failure and the step is 1, the step becomes 2, so the retry visits
    ''' half as many points.
    ''' </summary>
    Private Sub WorkerNuv3_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim n As Integer
        Dim Acolor As Color
        Dim k As Integer
        Dim Colore As Short
        Dim ColScr As Single
        Dim RigScr As Single
        Dim dx, dy, dz As Double
        Dim p3D, p3Dmin, p3Dmax As Co2D
        Dim delta As Integer
        Dim Pix As Short
        Dim C_VisOriz As Double
        Dim S_VisOriz As Double
        Dim C_VisVert As Double
        Dim S_VisVert As Double
        Dim k1 As Integer
        Dim Ecolor() As Color

        ' Angles are in gradians (400 per turn), hence PI / 200. Sines and cosines are computed
        ' once and passed to every projection call.
        S_VisOriz = Sin(AngOriz * PI / 200)
        C_VisOriz = Cos(AngOriz * PI / 200)
        S_VisVert = Sin(AngVert * PI / 200)
        C_VisVert = Cos(AngVert * PI / 200)

        Try

            ' Visible window in world units, inset 3 to 4 pixels from the screen edges. Screen Y
            ' grows downward, so the bottom row gives the minimum Y.
            p3Dmin.x = ScreenToRealX3D(3)
            p3Dmin.y = ScreenToRealY3D(FinY3D - 4)
            p3Dmax.x = ScreenToRealX3D(FinX3D - 4)
            p3Dmax.y = ScreenToRealY3D(3)

            ReDim Ecolor(0)
            ' Palette setup per colour mode: mode 2 uses the 1280-step height ramp, modes 5 to 11
            ' use the 256-entry ramp, and modes 1 and 12 use one fixed colour. Mode 1 takes its
            ' alpha from the first point's original colour.
            If NTipoColor = 1 Then
                Acolor = Color.FromArgb(NcolorOrig(1).A, NColorLayer.R, NColorLayer.G, NColorLayer.B)
            ElseIf NTipoColor = 2 Then
                Ecolor = TabellaColori(1280, 255)
            ElseIf NTipoColor = 5 Or NTipoColor = 6 Or NTipoColor = 7 Or NTipoColor = 8 Or NTipoColor = 9 Or NTipoColor = 10 Or NTipoColor = 11 Then
                Ecolor = TabellaColori(256, 255)
            ElseIf NTipoColor = 12 Then
                Acolor = Color.FromArgb(NTraspXRay, NColorLayer.R, NColorLayer.G, NColorLayer.B)
            End If

            Dim Adatinuv As DatiNuv = CType(e.Argument, DatiNuv)
            Pix = Adatinuv.PixSize
            delta = Adatinuv.PassoEnt
            If ErrOverFlow = True And delta = 1 Then delta = 2
            ' Initial capacity of 1,000,000. It grows by another million whenever k passes it.
            k1 = 1000000 '1 milione
            ReDim DistPtoBG3(k1)
            ReDim NuvOutBG3(k1)
            ' Starts just after 75% of NNump. Example: NNump = 1000 gives n = 751..1000, stepping
            ' by delta.
            For n = CInt(NNump * 0.75) + 1 To NNump Step delta
                ' Only flags 0 (normal) and 1 (drawn magenta) are drawn. Other flags are skipped.
                If PFlag(n) = 0 Or PFlag(n) = 1 Then
                    p3D.x = From3Dto2DX(Nxs(n) - CoPtOss.x, Nys(n) - CoPtOss.y, Nzs(n) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert)
                    p3D.y = From3Dto2DY(Nxs(n) - CoPtOss.x, Nys(n) - CoPtOss.y, Nzs(n) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert)
                    ' Strict comparisons, so points exactly on the window edge are dropped.
                    If p3D.x > p3Dmin.x And p3D.x < p3Dmax.x And p3D.y > p3Dmin.y And p3D.y < p3Dmax.y Then
                        ' Subtracting half the pixel size makes the stored position the top-left
                        ' corner of a square centred on the point.
                        ColScr = RealToScreenX3D(p3D.x) - Pix / 2
                        RigScr = RealToScreenY3D(p3D.y) - Pix / 2
                        dx = v_point.x - Nxs(n)
                        dy = v_point.y - Nys(n)
                        dz = v_point.z - Nzs(n)
                        k = k + 1
                        If k > k1 Then
                            k1 = k1 + 1000000
                            Try
                                ReDim Preserve DistPtoBG3(k1)
                                ReDim Preserve NuvOutBG3(k1)
                            Catch ex As System.OutOfMemoryException
                                MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Nuvola con troppi punti. Vista 3D impossibile! (provare a ridurre il livello di zoom)", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                ReDim DistPtoBG3(0)
                                ReDim NuvOutBG3(0)
                                EndBG3 = True
                                ErrOverFlow = True
                                Exit Sub
                            End Try
                        End If
                        ' Stored negated, so a farther point gets a smaller value.
                        DistPtoBG3(k) = -Sqrt(dx * dx + dy * dy + dz * dz)
                        If PFlag(n) = 0 Then
                            Select Case NTipoColor
                                Case Is = 1
                                    NuvOutBG3(k).Colore = Acolor
                                Case Is = 2
                                    ' Maps height onto 0..1279, with 0 at NMaxZ. Example: Nzs(n) +
                                    ' OrigVista3DZ = NMaxZ gives Colore 0, so the index is 1279
                                    ' (red). At NMinZ, Colore is 1279 and the index is 0
                                    ' (magenta). Division by zero occurs if NMaxZ = NMinZ.
                                    Colore = Convert.ToInt16((NMaxZ - (Nzs(n) + OrigVista3DZ)) * 1279 / (NMaxZ - NMinZ))
                                    NuvOutBG3(k).Colore = Ecolor(1279 - Colore)
                                Case Is = 3
                                    ' Widening R to Integer keeps the sum of three bytes from
                                    ' overflowing Byte. The mean is rounded back to 0..255.
                                    Colore = CShort((CInt(NcolorOrig(n).R) + NcolorOrig(n).G + NcolorOrig(n).B) / 3)
                                    NuvOutBG3(k).Colore = Color.FromArgb(255, Colore, Colore, Colore)
                                Case Is = 4
                                    NuvOutBG3(k).Colore = Color.FromArgb(255, 255 - NcolorOrig(n).R, 255 - NcolorOrig(n).G, 255 - NcolorOrig(n).B)
                                Case Is = 5
                                    NuvOutBG3(k).Colore = Ecolor(NcolorOrig(n).R)
                                Case Is = 6
                                    NuvOutBG3(k).Colore = Ecolor(NcolorOrig(n).G)
                                Case Is = 7
                                    NuvOutBG3(k).Colore = Ecolor(NcolorOrig(n).B)
                                Case Is = 8
                                    Colore = CShort((CInt(NcolorOrig(n).R) + NcolorOrig(n).G + NcolorOrig(n).B) / 3)
                                    NuvOutBG3(k).Colore = Ecolor(Colore)
                                Case Is = 9
                                    ' GetHue is 0..360 degrees, scaled to a 0..255 palette index.
                                    ' Example: 180 gives 127.5, which CShort rounds to 128.
                                    Colore = CShort(NcolorOrig(n).GetHue() * 255 / 360)
                                    NuvOutBG3(k).Colore = Ecolor(Colore)
                                Case Is = 10
                                    ' GetBrightness and GetSaturation return 0..1, so multiplying
                                    ' by 255 yields an index into the 256-entry palette.
                                    Colore = CShort(NcolorOrig(n).GetBrightness() * 255)
                                    NuvOutBG3(k).Colore = Ecolor(Colore)
                                Case Is = 11
                                    Colore = CShort(NcolorOrig(n).GetSaturation() * 255)
                                    NuvOutBG3(k).Colore = Ecolor(Colore)
                                Case Is = 12
                                    NuvOutBG3(k).Colore = Acolor
                                Case Is = 13
                                    NuvOutBG3(k).Colore = Color.FromArgb(NTraspXRay, NcolorOrig(n).R, NcolorOrig(n).G, NcolorOrig(n).B)
                                Case Else
                                    NuvOutBG3(k).Colore = NcolorOrig(n)
                            End Select
                        End If
                        ' Flag 1 skips the Select above and always overrides to magenta.
                        If PFlag(n) = 1 Then NuvOutBG3(k).Colore = Color.Magenta
                        NuvOutBG3(k).Pos.X = ColScr
                        NuvOutBG3(k).Pos.Y = RigScr
                    End If
                End If
            Next
            ' Trims both arrays to k + 1 entries, so their upper bound equals the point count.
            ReDim Preserve NuvOutBG3(k)
            ReDim Preserve DistPtoBG3(k)

            EndBG3 = True
        Catch ex As Exception
            ReDim Preserve NuvOutBG3(k)
            ReDim Preserve DistPtoBG3(k)
            EndBG3 = True
        Finally
            EndBG3 = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns NCol colours, all with alpha Trasp. Only 2, 16, 256 and 1280 are filled. Any other
    ''' size returns an array of default Color values.
    ''' </summary>
    Private Function TabellaColori(ByVal NCol As Short, ByVal Trasp As Short) As Color()
        Dim n As Integer
        Dim rosso As Integer
        Dim verde As Integer
        Dim blu As Integer
        Dim x As Integer
        Dim y As Integer
        Dim Ecolor(0 To NCol - 1) As Color

        Select Case NCol
            Case Is = 2
                Ecolor(0) = Color.White : Ecolor(1) = Color.Gray
            Case Is = 16
                ' 16 and 256 entries use the same curve: red rises as a square root, blue falls as
                ' its complement, and green peaks at the middle. Example for 256: n = 0 gives
                ' (0,0,255) blue, n = 128 gives green 255, and n = 255 gives (255,0,0) red.
                For n = 0 To 15
                    rosso = CInt(255 * (Sqrt(n) / Sqrt(15)))
                    If n < 8 Then verde = CInt(255 * (Sqrt(n) / Sqrt(7))) Else verde = CInt(255 * (Sqrt(15 - n) / Sqrt(7)))
                    blu = CInt(255 * (1 - Sqrt(n) / Sqrt(15)))
                    Ecolor(n) = Color.FromArgb(Trasp, rosso, verde, blu)
                Next
            Case Is = 256
                For n = 0 To 255
                    rosso = CInt(255 * (Sqrt(n) / Sqrt(255)))
                    If n < 128 Then verde = CInt(255 * (Sqrt(n) / Sqrt(127))) Else verde = CInt(255 * (Sqrt(255 - n) / Sqrt(127)))
                    blu = CInt(255 * (1 - Sqrt(n) / Sqrt(255)))
                    Ecolor(n) = Color.FromArgb(Trasp, rosso, verde, blu)
                Next
            ' Five blocks of 256 steps: magenta to blue, blue to cyan, cyan to green, green to
            ' yellow, yellow to red. Example: index 256 (x = 1, y = 0) is (0,0,255).
            Case Is = 1280
                n = 0
                For x = 0 To 4
                    For y = 0 To 255
                        ' Switch returns the value paired with the first true condition as Object,
                        ' so CInt converts it back.
                        rosso = CInt(Switch(x = 0, 255 - y, x = 1, 0, x = 2, 0, x = 3, y, x = 4, 255))
                        verde = CInt(Switch(x = 0, 0, x = 1, y, x = 2, 255, x = 3, 255, x = 4, 255 - y))
                        blu = CInt(Switch(x = 0, 255, x = 1, 255, x = 2, 255 - y, x = 3, 0, x = 4, 0))
                        Ecolor(n) = Color.FromArgb(Trasp, rosso, verde, blu)
                        n += 1
                    Next
                Next
        End Select
        Return Ecolor

    End Function

    ''' <summary>
    ''' Writes MinX3D, MaxX3D, MinY3D and MaxY3D from the projected coordinates of odd-indexed
    ''' points with flag 0 or 1.
    ''' </summary>
    Private Sub TrovaMaxMin()
        Dim j As Integer
        Dim S_VisOriz As Double
        Dim C_VisOriz As Double
        Dim S_VisVert As Double
        Dim C_VisVert As Double

        S_VisOriz = Sin(AngOriz * PI / 200)
        C_VisOriz = Cos(AngOriz * PI / 200)
        S_VisVert = Sin(AngVert * PI / 200)
        C_VisVert = Cos(AngVert * PI / 200)
        ' Sentinels beyond any real coordinate. If no point qualifies, Min stays above Max.
        MinX3D = 9.0E+40
        MinY3D = 9.0E+40
        MaxX3D = -9.0E+40
        MaxY3D = -9.0E+40

        ' Step 2 samples only odd indices 1, 3, 5 and so on. An extreme point at an even index is
        ' not counted.
        For j = 1 To NNump Step 2
            If PFlag(j) = 0 Or PFlag(j) = 1 Then
                If From3Dto2DX(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert) < MinX3D Then MinX3D = From3Dto2DX(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert)
                If From3Dto2DX(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert) > MaxX3D Then MaxX3D = From3Dto2DX(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert)
                If From3Dto2DY(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert) < MinY3D Then MinY3D = From3Dto2DY(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert)
                If From3Dto2DY(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert) > MaxY3D Then MaxY3D = From3Dto2DY(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, S_VisOriz, C_VisOriz, S_VisVert, C_VisVert)
            End If
        Next

    End Sub

End Class
