' Builds and paints a perspective view of a point cloud inside a form, by projecting points onto a
' PictureBox through double-buffered bitmaps. The constructor stores the view and colour settings,
' fills the colour-mode and pixel-size lists, and wires three cancellable background workers.
' DisegnaGrafica3D is the per-frame entry: it derives the view direction from AngOriz/AngVert,
' then draws the background, grid, cloud, bounding cube and observer marker into the buffer before
' copying BufferBitmap3D to the screen. InizializzaVista must have created the buffers, and
' FattoreGraficaVista3D must have set FinX3D/FinY3D/FattScreen3D, before drawing or coordinate
' conversion gives meaningful pixels.
Imports System.ComponentModel

Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Language code passed to the translator for message boxes; defaults to "ITA" when the setting
    ''' is absent.
    ''' </summary>
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' Each worker has cancellation enabled, and its DoWork handler is attached in the constructor.
    ''' </summary>
    Private ReadOnly WorkerNuv1 As New BackgroundWorker
    Private ReadOnly WorkerNuv2 As New BackgroundWorker
    Private ReadOnly WorkerNuv3 As New BackgroundWorker


    Private NewProiez As Boolean = True


    ''' <summary>
    ''' 262 entries (indices 0 to 261), filled by EditCloud.GetColorCad in the constructor.
    ''' </summary>
    Private ColorTable(261) As Color

    Private Orbita3D As Boolean = False
    Private PanDin As Boolean = False

    Private Modificato As Boolean = False
    Private ErrOverFlow As Boolean = False

    ''' <summary>
    ''' Adds a bit to the window class style; CreateParams is read when the window handle is
    ''' created, so the change applies from the first handle.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or 512
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Parameter values are copied into fields before InitializeComponent, then the view state is
    ''' reset: observer point at the origin, a 20 by 20 unit view window, both angles at 50, and
    ''' automatic graphic step.
    ''' </summary>
    Public Sub New(QualNuvP As Short, OutIntelli As Boolean, PassoPti As Short, TipoColor As Short,
                    PixSize As Short, PixProsp As Boolean, TraspXray As Short,
                    Orig3DX As Double, Orig3DY As Double, Orig3DZ As Double,
                    Toll As Double, FattZoom As Short, Sfondo As Color, ColorLayer As Color,
                    _NuvMultiProc As Boolean, VerPers As Short)
        QualNuv = QualNuvP
        NOutIntelli = OutIntelli
        NPassoPti = PassoPti
        NTipoColor = TipoColor
        NuvMultiProc = _NuvMultiProc
        NPixSize = PixSize
        NPixProsp = PixProsp
        NTraspXRay = TraspXray
        NColorLayer = ColorLayer
        OrigVista3DX = Orig3DX
        OrigVista3DY = Orig3DY
        OrigVista3DZ = Orig3DZ
        CoPtOss.x = 0
        CoPtOss.y = 0
        CoPtOss.z = 0
        MinX3D = -10
        MinY3D = -10
        MaxX3D = 10
        MaxY3D = 10
        ' Angles are in units where 200 is a half turn: 50 here is 45 degrees once
        ' DisegnaGrafica3D converts it with PI / 200.
        AngVert = 50
        AngOriz = 50
        ' With coordinates far smaller than this distance, the projection denominator stays near 2
        ' * DistPtoVis, so the view is close to orthographic.
        DistPtoVis = 900000000
        NFattZoom = FattZoom
        Teta = Toll
        ' Zero means DisegnaNuvolaFast picks the fast-mode step from the point count rather than
        ' from the last computed step.
        PassoGraf3D = 0
        OnLoading = True

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Ratio of the screen DPI to 96; for example 144 DPI gives 1.5.
        dpiScale = CreateGraphics().DpiX / 96.0F

        SuspendLayout()
        ' Item order defines the NTipoColor codes: index 12 is monochrome X-ray and 13 is RGB
        ' X-ray, the two modes drawn with transparency.
        ListColorNuv.Items.Clear()
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Colori reali"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Monocromatica"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Gradazione altimetrica"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Scala di grigi"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Immagine negativa"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Scala componente rossa (R)"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Scala componente verde (G)"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Scala componente blu (B)"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Scala componente media (R+G+B)/3"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Mappa delle tonalità"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Mappa della luminosità"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Mappa della saturazione"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Effetto X-ray monocromatico"))
        ListColorNuv.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Effetto X-ray con colori RGB"))

        ImpostaInterfaccia()   'Impostazione grafica
        TraduciInterfaccia()

        WorkerNuv1.WorkerSupportsCancellation = True
        AddHandler WorkerNuv1.DoWork, AddressOf WorkerNuv1_DoWork
        WorkerNuv2.WorkerSupportsCancellation = True
        AddHandler WorkerNuv2.DoWork, AddressOf WorkerNuv2_DoWork
        WorkerNuv3.WorkerSupportsCancellation = True
        AddHandler WorkerNuv3.DoWork, AddressOf WorkerNuv3_DoWork

        Dim Cload As New EditCloud
        Cload.GetColorCad(ColorTable)

        PicCAD3D.Visible = False
        LblNumP.Visible = False

        PicCAD3D.BackColor = Sfondo
        LblNumP.BackColor = Sfondo
        ' TipoColor must be 0 to 13, or setting SelectedIndex throws.
        ListColorNuv.SelectedIndex = NTipoColor

        ListPixSizeNuv.Items.Clear()
        For i As Integer = 1 To 10
            ListPixSizeNuv.Items.Add(i.ToString.Trim)
        Next
        ' The list holds sizes 1 to 10, so PixSize must be in that range for the index to be
        ' valid.
        ListPixSizeNuv.SelectedIndex = NPixSize - 1
        BarTraspSovr.Value = NTraspXRay

        ' The transparency bar is enabled just for the two X-ray modes, matching the transparent
        ' drawing branch in DisegnaNuvolaFast.
        If (NTipoColor = 12 Or NTipoColor = 13) Then
            BarTraspSovr.Enabled = True
        Else
            BarTraspSovr.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Fast is passed through to DisegnaNuvolaFast to choose the point step, and also enables the
    ''' observer marker.
    ''' </summary>
    Private Sub DisegnaGrafica3D(BufferGraphic As Graphics, Fast As Boolean)
        Dim s1, c1, s2, c2 As Double

        ' For AngOriz = 50: 50 * PI / 200 = PI / 4, so s1 = c1 ≈ 0.707.
        s1 = Math.Sin(AngOriz * Math.PI / 200)
        c1 = Math.Cos(AngOriz * Math.PI / 200)
        s2 = Math.Sin(AngVert * Math.PI / 200)
        c2 = Math.Cos(AngVert * Math.PI / 200)

        ' Viewpoint at distance DistPtoVis in the viewing direction; SortNuvola receives it to
        ' order and project the points.
        v_point.x = DistPtoVis * s1
        v_point.y = -DistPtoVis * c1
        v_point.z = DistPtoVis * c2

        BufferGraphic.Clip = New Region(New Rectangle(0, 0, FinX3D, FinY3D))
        BufferGraphic.Clear(PicCAD3D.BackColor)

        If BtnSfondoOnOff.Checked Then
            SfondoGradiente3D(BufferGraphic)
        End If
        ' With AngVert up to 100 the grid is drawn before the cloud and ends up beneath it; above
        ' 100 it is drawn afterwards, over the cloud.
        If (AngVert <= 100 And BtnGridOnOff.Checked) Then
            DisegnaGriglia(NMinX - OrigVista3DX - CoPtOss.x, NMaxX - OrigVista3DX - CoPtOss.x,
                           NMinY - OrigVista3DY - CoPtOss.y, NMaxY - OrigVista3DY - CoPtOss.y,
                           NMinZ - OrigVista3DZ - CoPtOss.z, NMaxZ - OrigVista3DZ - CoPtOss.z,
                           BufferGraphic, 0, s1, c1, s2, c2)
        End If
        DisegnaNuvolaFast(BufferGraphic, Fast)
        DisegnaCubo3D(BufferGraphic, s1, c1, s2, c2)
        If Fast Then
            DisegnaPuntoOsservatoVista3D(BufferGraphic, s1, c1, s2, c2)
        End If

        If (AngVert > 100 And BtnGridOnOff.Checked) Then
            DisegnaGriglia(NMinX - OrigVista3DX - CoPtOss.x, NMaxX - OrigVista3DX - CoPtOss.x,
                           NMinY - OrigVista3DY - CoPtOss.y, NMaxY - OrigVista3DY - CoPtOss.y,
                           NMinZ - OrigVista3DZ - CoPtOss.z, NMaxZ - OrigVista3DZ - CoPtOss.z,
                           BufferGraphic, 0, s1, c1, s2, c2)
        End If
        ' The screen shows this frame just when BufferGraphic draws into BufferBitmap3D.
        If BufferBitmap3D IsNot Nothing Then
            Using ScreenGraphic As Graphics = PicCAD3D.CreateGraphics
                ScreenGraphic.DrawImage(BufferBitmap3D, 0, 0)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Points are shifted by CoPtOss before projection, so projecting (0, 0, 0) gives the screen
    ''' position of the observer point.
    ''' </summary>
    Private Sub DisegnaPuntoOsservatoVista3D(BufferGraphic As Graphics, s1 As Double, c1 As Double, s2 As Double, c2 As Double)
        Dim xp, yp As Single
        xp = RealToScreenX3D(From3Dto2DX(0, 0, 0, s1, c1, s2, c2))
        yp = RealToScreenY3D(From3Dto2DY(0, 0, 0, s1, c1, s2, c2))

        ' A 20 pixel margin keeps the marker partly visible when its centre is just off the
        ' canvas.
        If (xp > -20 And xp < FinX3D + 20 And yp > -20 And yp < FinY3D + 20) Then
            Using Tub As New Pen(Color.Red)
                Tub.Width = 2
                BufferGraphic.DrawEllipse(Tub, xp - 10, yp - 5, 20, 10)
                Tub.Color = Color.Green
                BufferGraphic.DrawEllipse(Tub, xp - 4, yp - 4, 8, 8)
            End Using


        End If
    End Sub

    ''' <summary>
    ''' Returns False on any failure, for example when BufferBitmap3D has not been created yet.
    ''' </summary>
    Private Function RefreshScreen() As Boolean
        'Copia la vista aggiornata nel buffer temporaneo
        Try
            BufferGraphicTemp?.Dispose()
            BufferGraphicTemp = Graphics.FromImage(BufferBitmapTemp)
            SetGDIPerformance(BufferGraphicTemp, 1)
            BufferGraphicTemp.DrawImage(BufferBitmap3D, 0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mode 0 favours speed and mode 1 uses default quality with half-pixel offset; any other value
    ''' leaves the settings unchanged.
    ''' </summary>
    Private Sub SetGDIPerformance(ByRef BufferGraphic As Graphics, ByVal Qualita As Short)
        'Impostazioni delle performance grafiche
        ' utlizzando metodi GDI
        Select Case Qualita
            Case 0
                BufferGraphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixel
                BufferGraphic.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed
                BufferGraphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
                BufferGraphic.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighSpeed
            Case 1
                BufferGraphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
                BufferGraphic.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.Default
                BufferGraphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.Default
                BufferGraphic.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half
        End Select
    End Sub

    ''' <summary>
    ''' Disposes the previous buffers and recreates them at the current PictureBox size, so it has
    ''' to be called again after a resize.
    ''' </summary>
    Private Sub InizializzaVista(GdiQual As Short)
        'Creazione Buffer Grafico
        Try
            BufferGraphic3D?.Dispose()
            BufferBitmap3D?.Dispose()
            BufferBitmapTemp?.Dispose()
            Using ScreenGraphic As Graphics = PicCAD3D.CreateGraphics
                ' A zero-sized PictureBox makes the Bitmap constructor throw, which ends in the
                ' warning message below.
                BufferBitmap3D = New Bitmap(PicCAD3D.Size.Width, PicCAD3D.Size.Height, ScreenGraphic)
                BufferGraphic3D = Graphics.FromImage(BufferBitmap3D)
                SetGDIPerformance(BufferGraphic3D, GdiQual)
                BufferGraphic3D.Clear(PicCAD3D.BackColor)

                BufferBitmapTemp = New Bitmap(PicCAD3D.Size.Width, PicCAD3D.Size.Height, ScreenGraphic)
                If BufferBitmap3D IsNot Nothing Then
                    BufferGraphic3D.DrawImage(BufferBitmap3D, 0, 0)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nella grafica. Salvare il lavoro e riavviare il programma ",
                                                                 striLingua, "TabMsg") + ex.Message,
                        Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Projects and orders the points through SortNuvola, writes them into a locked 32-bit bitmap
    ''' through FastPixel, then draws that bitmap onto BufferGraphic.
    ''' </summary>
    Private Sub DisegnaNuvolaFast(BufferGraphic As Graphics, Fast As Boolean)
        Dim PassoEnt, PassoPunti As Short
        Dim j, PuntiOut As Integer
        Dim Pixsize1 As Integer
        Dim MN As Double
        Dim MinNumPtForzato As Integer = 300000

        'Bitmap per disegno 3D
        Dim TempBitmap As New Bitmap(FinX3D, FinY3D, Imaging.PixelFormat.Format32bppArgb)
        Dim FastPix As New FastPixel(TempBitmap, PicCAD3D.BackColor)

        Dim NuvolaOut() As NuvOutGraf

        If Fast Then
            'Determina passo greafico automatico
            If PassoGraf3D = 0 Then
                ' Automatic step: 1,000,000 points gives 4, while 100,000 gives 0.4, which rounds
                ' to 0.
                PassoPunti = NNump / 250000
            Else
                ' Scales the last computed step: with 10,000,000 points MN = 0.0008 * 100 + 8 =
                ' 8.08, so PassoGraf3D = 3 gives 24.
                MN = 0.0008 * (NNump / 1000000) ^ 2 + 8
                PassoPunti = PassoGraf3D * MN
            End If

        Else

            ' The full redraw saves its step in PassoGraf3D, so later fast redraws scale it; a
            ' fixed step resets it to 0 for the automatic rule.
            If NOutIntelli = True Then
                CalcolaPassoPuntiNuvola3D(0, True, PassoPunti)
                PassoGraf3D = PassoPunti
            Else
                PassoPunti = NPassoPti
                PassoGraf3D = 0
            End If

        End If

        ReDim NuvolaOut(0)
        ' Entries of NuvolaOut start at index 1; index 0 is not drawn, and the upper bound is the
        ' count of points to draw.
        SortNuvola(v_point, 0, PassoPunti, NuvolaOut)
        PuntiOut = NuvolaOut.GetUpperBound(0)
        If Fast Then
            ' More than 300,000 output points sends the next fast redraw back to the automatic
            ' step.
            If PuntiOut > MinNumPtForzato Then
                PassoGraf3D = 0
            End If
        End If
        Pixsize1 = NPixSize
        Try
            FastPix.LockBits()


            'Disegno punti
            If NTipoColor = 13 Or NTipoColor = 12 Then
                'Disegno con trasparenza
                For j = 1 To PuntiOut
                    If NPixProsp = True Then
                        ' Size grows with position in the sorted list: NPixSize = 2 at AngVert =
                        ' 100 gives 2 for the first point and 2 + CInt(5) = 7 for the last; at
                        ' AngVert 0 or 200 the sine is 0, so there is no growth.
                        Pixsize1 = NPixSize + CInt(NPixSize * 2.5 * (j / PuntiOut) * Math.Sin(AngVert * Math.PI / 200) * Math.Sin(AngVert * Math.PI / 200))
                    End If
                    FastPix.SetPixelNuvTrasp(CInt(NuvolaOut(j).Pos.X), CInt(NuvolaOut(j).Pos.Y), NuvolaOut(j).Colore, Pixsize1)
                Next
            Else
                'Disegno senza trasparenza
                For j = 1 To PuntiOut
                    If NPixProsp = True Then
                        Pixsize1 = NPixSize + CInt(NPixSize * 2.5 * (j / PuntiOut) * Math.Sin(AngVert * Math.PI / 200) * Math.Sin(AngVert * Math.PI / 200))
                    End If
                    FastPix.SetPixelNuv(CInt(NuvolaOut(j).Pos.X), CInt(NuvolaOut(j).Pos.Y), NuvolaOut(j).Colore, Pixsize1)
                Next
            End If


            ' The pixel data must be unlocked before the bitmap can be drawn with GDI+.
            FastPix.UnlockBits()
            BufferGraphic.DrawImage(TempBitmap, 0, 0, FinX3D, FinY3D)
            FastPix.Dispose()
            TempBitmap.Dispose()
        Catch ex As Exception
            ' On failure nothing is drawn for this frame; the bitmap is released and the method
            ' returns.
            TempBitmap.Dispose()
            Exit Sub
        End Try
        Erase NuvolaOut
    End Sub

    Private Function From3Dto2DX(ByVal cpX As Double, ByVal cpY As Double, ByVal cpZ As Double, ByVal s1 As Double, ByVal c1 As Double, ByVal s2 As Double, ByVal c2 As Double) As Double
        ' At AngOriz = 0, the point (10, 0, 0) gives about 10 * 9e8 / 1.8e9 = 5, so world units
        ' map to roughly half their size before screen scaling.
        Return DistPtoVis * (cpY * s1 + cpX * c1) / (cpY * c1 * s2 - cpX * s1 * s2 - cpZ * c2 + DistPtoVis * 2)
    End Function

    Private Function From3Dto2DY(ByVal cpX As Double, ByVal cpY As Double, ByVal cpZ As Double, ByVal s1 As Double, ByVal c1 As Double, ByVal s2 As Double, ByVal c2 As Double) As Double
        ' At AngVert = 0 the Y coordinate follows the plan (y c1 - x s1); at AngVert = 100 (s2 =
        ' 1, c2 = 0) it follows z, giving an elevation.
        Return DistPtoVis * (cpY * c1 * c2 - cpX * s1 * c2 + cpZ * s2) / (cpY * c1 * s2 - cpX * s1 * s2 - cpZ * c2 + DistPtoVis * 2)
    End Function

    Private Function RealToScreenX3D(ByVal CoordX As Double) As Single
        ' MinX3D maps to pixel 4: with MinX3D = -10 and FattScreen3D = 20, -10 gives -200 - (-204)
        ' = 4.
        Return CoordX * FattScreen3D - (MinX3D * FattScreen3D - 4)
    End Function

    Private Function RealToScreenY3D(ByVal CoordY As Double) As Single
        ' Y is flipped so values increase upwards; MinY3D lands 4 pixels above the bottom edge.
        Return FinY3D - (CoordY * FattScreen3D - (MinY3D * FattScreen3D - 4))
    End Function

    ''' <summary>
    ''' True when the segment cannot be seen: both ends beyond the same edge, or both outside
    ''' without crossing any canvas edge; a segment with an end inside returns False.
    ''' </summary>
    Private Function OutOfScreen3D(ByVal xpar As Single, ByVal Ypar As Single, ByVal Xfin As Single, ByVal Yfin As Single) As Boolean
        If (xpar < 0 And Xfin < 0) Or (Ypar < 0 And Yfin < 0) Or
           (xpar > FinX3D And Xfin > FinX3D) Or (Ypar > FinY3D And Yfin > FinY3D) Then
            'Entrambi i punti sono fuori dalla stessa parte dello schermo e quindi sono entrambi invisibili
            Return True
        ElseIf (xpar < 0 Or xpar > FinX3D Or Xfin < 0 Or Xfin > FinX3D Or
                Ypar < 0 Or Ypar > FinY3D Or Yfin < 0 Or Yfin > FinY3D) Then
            ' The four calls test the top, right, bottom and left edges of the canvas.
            If (Not ScreenIntersection(xpar, Ypar, Xfin, Yfin, 0, 0, FinX3D, 0) And
                Not ScreenIntersection(xpar, Ypar, Xfin, Yfin, FinX3D, 0, FinX3D, FinY3D) And
                Not ScreenIntersection(xpar, Ypar, Xfin, Yfin, FinX3D, FinY3D, 0, FinY3D) And
                Not ScreenIntersection(xpar, Ypar, Xfin, Yfin, 0, FinY3D, 0, 0)) Then
                'Entrambi i punti sono fuori dallo schermo ma la retta non lo attraversa
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Solves P1 + s(P2 - P1) = P3 + t(P4 - P3); t1 is the parameter on the second segment and t2
    ''' the one on the first.
    ''' </summary>
    Private Function ScreenIntersection(ByVal xp1 As Single, ByVal yp1 As Single, ByVal xp2 As Single, ByVal yp2 As Single,
                                      ByVal xp3 As Single, ByVal yp3 As Single, ByVal xp4 As Single, ByVal yp4 As Single) As Boolean
        Dim a1, a2, a3, a4 As Single
        Dim t1, t2 As Double
        a1 = xp2 - xp1
        a2 = yp2 - yp1
        a3 = xp4 - xp3
        a4 = yp4 - yp3
        ' A zero determinant covers both parallel and collinear segments, so overlapping collinear
        ' segments count as not crossing.
        If a3 * a2 - a4 * a1 = 0 Then Return False 'Rette parallele
        t1 = (a1 * (yp3 - yp1) + a2 * (xp1 - xp3)) / (a3 * a2 - a4 * a1)
        t2 = (a3 * (yp1 - yp3) + a4 * (xp3 - xp1)) / (a4 * a1 - a3 * a2)
        ' The bounds are inclusive, so touching at an endpoint or a corner counts as crossing.
        If t1 >= 0 And t1 <= 1 And t2 >= 0 And t2 <= 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Takes the smaller of the two pixel-per-unit ratios, keeping 10 pixels of margin, so the
    ''' whole view window fits: 810 by 410 pixels over 20 by 20 units gives min(40, 20) = 20.
    ''' </summary>
    Private Sub FattoreGraficaVista3D()
        FinX3D = PicCAD3D.Width
        FinY3D = PicCAD3D.Height
        If (FinX3D - 10) / (MaxX3D - MinX3D) >= (FinY3D - 10) / (MaxY3D - MinY3D) Then
            FattScreen3D = (FinY3D - 10) / (MaxY3D - MinY3D)
        Else
            FattScreen3D = (FinX3D - 10) / (MaxX3D - MinX3D)
        End If
    End Sub

    ''' <summary>
    ''' Inverse of RealToScreenX3D; pixel 4 returns MinX3D.
    ''' </summary>
    Private Function ScreenToRealX3D(ByVal CoordX As Single) As Double
        Return (CoordX + (MinX3D * FattScreen3D - 4)) / FattScreen3D
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenY3D, undoing the vertical flip.
    ''' </summary>
    Private Function ScreenToRealY3D(ByVal CoordY As Single) As Double
        Return (FinY3D + (MinY3D * FattScreen3D - 4) - CoordY) / FattScreen3D
    End Function

    ''' <summary>
    ''' Estimates how many points project onto the visible area, then chooses a step that keeps the
    ''' drawn count near LimitePuntiMax.
    ''' </summary>
    Private Sub CalcolaPassoPuntiNuvola3D(idxn As Short, NuvFast As Boolean, ByRef PassoEnt As Integer)
        Dim PtDentro, PassoPti, j, LimitePuntiMax, LimitePuntiNorm As Integer
        Dim PrimoPto, UltimoPto, PuntoVisuale As Co2D
        Dim PassoNormPnt As Short
        Dim s1, c1, s2, c2 As Double

        s1 = Math.Sin(AngOriz * Math.PI / 200)
        c1 = Math.Cos(AngOriz * Math.PI / 200)
        s2 = Math.Sin(AngVert * Math.PI / 200)
        c2 = Math.Cos(AngVert * Math.PI / 200)

        ' Visible area in projected units, inset 1 pixel from each canvas edge.
        PrimoPto.x = ScreenToRealX3D(1)
        PrimoPto.y = ScreenToRealY3D(FinY3D - 1)
        UltimoPto.x = ScreenToRealX3D(FinX3D - 1)
        UltimoPto.y = ScreenToRealY3D(1)

        ' QualNuv = 3 gives 500,000 and a sampling limit of 850,000; with 10,000,000 points the
        ' sampling step is CInt(11.76) + 1 = 13.
        LimitePuntiMax = QualNuv * 100000 + 200000
        LimitePuntiNorm = LimitePuntiMax * 1.7
        PassoNormPnt = CInt(NNump / LimitePuntiNorm) + 1

        PtDentro = 0
        For j = 1 To NNump Step PassoNormPnt
            PuntoVisuale.x = From3Dto2DX(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, s1, c1, s2, c2)
            PuntoVisuale.y = From3Dto2DY(Nxs(j) - CoPtOss.x, Nys(j) - CoPtOss.y, Nzs(j) - CoPtOss.z, s1, c1, s2, c2)
            If (PuntoVisuale.x > PrimoPto.x) And (PuntoVisuale.x < UltimoPto.x) And (PuntoVisuale.y > PrimoPto.y) And (PuntoVisuale.y < UltimoPto.y) Then
                PtDentro = PtDentro + 1
            End If
        Next j

        ' Scales the sample count back up to an estimate for the whole cloud; an estimate of
        ' 2,000,000 with a limit of 500,000 gives a step of CInt(4) + 1 = 5.
        PtDentro = PtDentro * PassoNormPnt

        If PtDentro > 0 Then
            PassoPti = CInt(PtDentro / LimitePuntiMax) + 1
            PassoEnt = PassoPti
        Else
            ' When no sampled point is visible, a coarse step of 256 is returned.
            PassoEnt = 256
            Exit Sub
        End If


    End Sub
End Class
