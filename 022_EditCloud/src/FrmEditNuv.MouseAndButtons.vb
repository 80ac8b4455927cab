' Handles mouse, wheel, keyboard, resize and toolbar events for the 3D view of a point-set editing
' form, where the points are held in Nxs/Nys/Nzs. MouseDown picks a mode from the checked tool and
' stores anchors: PZoom and saved angles or bounds for orbit and pan, P1Click for rectangle and
' circle, and PoliSel/Nps for lasso vertices. MouseMove uses those anchors to change
' AngOriz/AngVert or MinX3D..MaxY3D, or to draw a translucent preview. MouseUp clears the flags
' and runs the matching selection routine. All views share the bounds, FattScreen3D and the
' buffers that Shown creates, so Shown must finish before any redraw can work.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Orbit cursor built once from the resource on first hover and then reused, so hovering does
    ''' not build a new cursor on every mouse move.
    ''' </summary>
    Private CursoreOrbita As System.Windows.Forms.Cursor

#Region " EntitÓ 3D RenderSingle e procedure zoom pan orbit "

    ''' <summary>
    ''' Order matters: hover cursor first, then the wheel-anchor reset, then orbit, then pan (both
    ''' exit early), and only when neither drag is active, the selection and zoom-window preview.
    ''' </summary>
    Private Sub PicCAD3D_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD3D.MouseMove

        Dim x2DD, y2DD As Double

        If Orbita3D = False And PanDin = False Then
            ' The top-right 100x100 pixel corner of the view is an orbit hotspot; MouseDown uses
            ' the same test to start orbiting without the Orbit tool.
            If e.X > FinX3D - 100 And e.Y < 100 Then
                If CursoreOrbita Is Nothing Then CursoreOrbita = New System.Windows.Forms.Cursor(New IO.MemoryStream(My.Resources.orbita))
                PicCAD3D.Cursor = CursoreOrbita
            Else
                PicCAD3D.Cursor = Cursors.Cross
            End If

        End If

        ' MouseStop is set by the wheel handler together with the anchor WZCenterX/Y. Once the
        ' cursor is more than 20 pixels from that anchor on either axis, the flag is cleared so
        ' the next wheel tick takes a new anchor.
        If MouseStop = True AndAlso (Math.Abs(RealToScreenX3D(WZCenterX) - e.X) > 20 Or Math.Abs(RealToScreenY3D(WZCenterY) - e.Y) > 20) Then
            MouseStop = False
            DisegnaGrafica3D(BufferGraphic3D, False)
        End If

        ' While orbiting, the cursor wraps at the view edges. PZoom is shifted by the view size so
        ' that PZoom - e.X stays continuous: with FinX3D 800 and PZoom.X 400, reaching x 800 gives
        ' PZoom.X -400 and the cursor jumps to x 1, so the offset goes from -400 to -401.
        If Orbita3D Then
            If e.X >= FinX3D Then
                PZoom.X = PZoom.X - FinX3D
                Cursor.Position = PicCAD3D.PointToScreen(New Point(1, e.Y))
                Exit Sub
            End If

            If e.X <= 0 Then
                PZoom.X = FinX3D + PZoom.X
                Cursor.Position = PicCAD3D.PointToScreen(New Point(FinX3D - 1, e.Y))
                Exit Sub
            End If

            If e.Y >= FinY3D Then
                PZoom.Y = PZoom.Y - FinY3D
                Cursor.Position = PicCAD3D.PointToScreen(New Point(e.X, 1))
                Exit Sub
            End If

            If e.Y <= 0 Then
                PZoom.Y = FinY3D + PZoom.Y
                Cursor.Position = PicCAD3D.PointToScreen(New Point(e.X, FinY3D - 1))
                Exit Sub
            End If

            ' The new angle is the saved angle plus 0.8 units per pixel dragged, so a 100 pixel
            ' drag to the left adds 80. Units are such that 200 equals pi (see the Sin/Cos below),
            ' so AngVert is kept between 0 and a half turn and AngOriz within plus or minus a full
            ' turn.
            AngOriz = AngOrizMem + Convert.ToInt16((PZoom.X - e.X) * 0.8)
            AngVert = AngVertMem + Convert.ToInt16((PZoom.Y - e.Y) * 0.8)

            If AngVert <= 0 Then AngVert = 0
            If AngVert >= 200 Then AngVert = 200
            If AngOriz <= -400 Then AngOriz = -400
            If AngOriz >= 400 Then AngOriz = 400
            ' NewProiez is raised whenever the viewing angles change, here and when a new
            ' observation point is set.
            NewProiez = True
            DisegnaGrafica3D(BufferGraphic3D, True)
            Exit Sub
        End If

        If PanDin Then
            ' Pan shifts the bounds saved at MouseDown by the pixel offset divided by FattScreen3D
            ' (pixels per world unit). With FattScreen3D 2, a 40 pixel drag to the right lowers
            ' MinX3D and MaxX3D by 20. Y uses the opposite sign because screen Y grows downward.
            MinX3D = minX_din - (e.X - PZoom.X) / FattScreen3D
            MaxX3D = maxX_din - (e.X - PZoom.X) / FattScreen3D
            MinY3D = minY_din + (e.Y - PZoom.Y) / FattScreen3D
            MaxY3D = maxY_din + (e.Y - PZoom.Y) / FattScreen3D
            DisegnaGrafica3D(BufferGraphic3D, True)
            Exit Sub
        End If

        ' The preview is drawn only when RefreshScreen returns True. Shapes go into
        ' BufferGraphicTemp and are copied to the control at the end.
        If RefreshScreen() = True Then

            Dim sinaz As Double = Math.Sin(AngOriz * Math.PI / 200)
            Dim cosaz As Double = Math.Cos(AngOriz * Math.PI / 200)
            Dim sinteta As Double = Math.Sin(AngVert * Math.PI / 200)
            Dim costeta As Double = Math.Cos(AngVert * Math.PI / 200)
            Dim myPen00 As New Pen(Color.Gray)
            Dim myBrushRed As New SolidBrush(Color.FromArgb(255, 250, 0, 0))

            Select Case VarCmd

                Case "zoomfin"

                    ' In the second step of the zoom window, PZoom holds the first corner in world
                    ' coordinates (set by ZoomFinestra), not pixels, so it is converted back to
                    ' the screen. Min and Abs let the rectangle be dragged in any direction.
                    If VarCmdS = 2 Then
                        myBrushRed.Color = Color.FromArgb(64, 0, 255, 255)
                        BufferGraphicTemp.FillRectangle(myBrushRed,
                        Min(RealToScreenX3D(PZoom.X), e.X), Min(RealToScreenY3D(PZoom.Y), e.Y), Abs(e.X - RealToScreenX3D(PZoom.X)), Abs(e.Y - RealToScreenY3D(PZoom.Y)))
                        BufferGraphicTemp.DrawRectangle(myPen00,
                        Min(RealToScreenX3D(PZoom.X), e.X), Min(RealToScreenY3D(PZoom.Y), e.Y), Abs(e.X - RealToScreenX3D(PZoom.X)), Abs(e.Y - RealToScreenY3D(PZoom.Y)))
                    End If

                Case ""

                    ' Rubber-band rectangle from the world point P1Click to the cursor, filled
                    ' with 25% opaque red (alpha 64) and outlined in gray.
                    If BtnSelRett.Checked Then
                        If SelFin Then
                            myBrushRed.Color = Color.FromArgb(64, 255, 0, 0)
                            BufferGraphicTemp.FillRectangle(myBrushRed, Min(RealToScreenX3D(P1Click.x), e.X),
                                                            Min(RealToScreenY3D(P1Click.y), e.Y),
                                                            Abs(e.X - RealToScreenX3D(P1Click.x)),
                                                            Abs(e.Y - RealToScreenY3D(P1Click.y)))
                            BufferGraphicTemp.DrawRectangle(myPen00, Min(RealToScreenX3D(P1Click.x), e.X),
                                                            Min(RealToScreenY3D(P1Click.y), e.Y),
                                                            Abs(e.X - RealToScreenX3D(P1Click.x)),
                                                            Abs(e.Y - RealToScreenY3D(P1Click.y)))
                        End If
                    ElseIf BtnSelCerch.Checked Then
                        If SelCircle Then
                            Dim Ray1 As Single

                            ' The radius is the pixel distance from the centre to the cursor, and
                            ' the ellipse box is centred on the click. Centre (100,100) and cursor
                            ' (103,104) give radius 5 and box (95,95,10,10).
                            Ray1 = CType(Sqrt(Pow(RealToScreenX3D(P1Click.x) - e.X, 2.0#) + Pow(RealToScreenY3D(P1Click.y) - e.Y, 2.0#)), Single)
                            myBrushRed.Color = Color.FromArgb(64, 255, 0, 0)
                            BufferGraphicTemp.FillEllipse(myBrushRed, RealToScreenX3D(P1Click.x) - Ray1, RealToScreenY3D(P1Click.y) - Ray1, Ray1 * 2, Ray1 * 2)
                            BufferGraphicTemp.DrawEllipse(myPen00, RealToScreenX3D(P1Click.x) - Ray1, RealToScreenY3D(P1Click.y) - Ray1, Ray1 * 2, Ray1 * 2)
                        End If
                    ElseIf BtnSelLib.Checked Then
                        ' PoliSel is 1-based (index 0 is unused). With one vertex only a line to
                        ' the cursor is drawn. With more, oPoints holds Nps+1 points: Nps=3 fills
                        ' oPoints(0..2) from PoliSel(1..3), and oPoints(3) is the cursor, which
                        ' closes the preview polygon.
                        If Nps = 1 Then
                            BufferGraphicTemp.DrawLine(myPen00,
                            RealToScreenX3D(PoliSel(1).x), RealToScreenY3D(PoliSel(1).y), e.X, e.Y)
                        ElseIf Nps > 1 Then
                            myBrushRed.Color = Color.FromArgb(64, 255, 0, 0)
                            Dim oPoints(Nps) As Point
                            For i As Short = 0 To (Nps - 1)
                                oPoints(i).X = RealToScreenX3D(PoliSel(i + 1).x)
                                oPoints(i).Y = RealToScreenY3D(PoliSel(i + 1).y)
                            Next
                            oPoints(Nps).X = e.X
                            oPoints(Nps).Y = e.Y

                            BufferGraphicTemp.FillPolygon(myBrushRed, oPoints)
                            BufferGraphicTemp.DrawPolygon(myPen00, oPoints)
                        End If
                    End If
            End Select
            ' Pen and brush are created on every move, so they are released here to avoid leaking
            ' GDI handles.
            myPen00.Dispose()
            myBrushRed.Dispose()

            If Not BufferBitmapTemp Is Nothing Then
                Using g As Graphics = PicCAD3D.CreateGraphics
                    g.DrawImage(BufferBitmapTemp, 0, 0)
                End Using
            End If

            ' Focus keeps keyboard input on the view, so PreviewKeyDown can receive Escape.
            PicCAD3D.Focus()
        End If

    End Sub

    Private Sub PicCAD3D_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD3D.MouseDown

        Dim veridico As Boolean
        If e.Button.ToString = "Left" Then

            ' VB's And binds tighter than Or, so this means: Orbit tool checked, or the click is
            ' inside the top-right hotspot. The current angles are saved so MouseMove adds the
            ' drag offset to them.
            If BtnOrbit.Checked Or e.X > FinX3D - 100 And e.Y < 100 Then

                PZoom.X = e.X
                PZoom.Y = e.Y
                AngVertMem = AngVert
                AngOrizMem = AngOriz
                Orbita3D = True
                PicCAD3D.Cursor = New System.Windows.Forms.Cursor(New IO.MemoryStream(My.Resources.orbita))

            ElseIf BtnPAN.Checked Then

                ' Pan keeps the bounds as they were at press time; MouseMove always works from
                ' these copies, not from the bounds it keeps changing.
                PanDin = True
                PZoom.X = e.X
                PZoom.Y = e.Y
                minX_din = MinX3D
                minY_din = MinY3D
                maxX_din = MaxX3D
                maxY_din = MaxY3D
                PicCAD3D.Cursor = Cursors.Hand

            ElseIf BtnSelRett.Checked Or BtnSelLib.Checked Or BtnSelCerch.Checked Then

                ' A pending command in VarCmd takes the click first. These branches are only
                ' reached while a selection tool is checked, which BtnSelLib being set at Shown
                ' ensures by default.
                Select Case VarCmd

                    Case "zoomfin" ' definisce i 2 punti di un rettangolo che sarÓ lo zoom

                        ZoomFinestra(e)

                    Case "ptoss" ' definisce il punto di osservazione della vista 3D

                        ImpostaOrigineVista3D(e)

                    Case ""
                        If BtnSelRett.Checked Then
                            ' Starts a drag shape. MouseMove draws it from P1Click and MouseUp
                            ' completes it.
                            SelFin = True
                            P1Click.x = ScreenToRealX3D(e.X)
                            P1Click.y = ScreenToRealY3D(e.Y)
                        ElseIf BtnSelCerch.Checked Then
                            SelCircle = True
                            P1Click.x = ScreenToRealX3D(e.X)
                            P1Click.y = ScreenToRealY3D(e.Y)
                        ElseIf BtnSelLib.Checked Then
                            ' Each left click adds a lasso vertex. ReDim Preserve grows the array
                            ' to Nps+1 slots, so index Nps is valid and index 0 stays unused.
                            Nps += 1S
                            ReDim Preserve PoliSel(Nps)
                            PoliSel(Nps).x = ScreenToRealX3D(e.X)
                            PoliSel(Nps).y = ScreenToRealY3D(e.Y)
                        End If
                End Select
            End If
        End If

        ' The middle button pans whatever tool is checked, using the same state as the PAN tool.
        If e.Button.ToString = "Middle" Then

            PanDin = True
            PZoom.X = e.X
            PZoom.Y = e.Y
            minX_din = MinX3D
            minY_din = MinY3D
            maxX_din = MaxX3D
            maxY_din = MaxY3D
            PicCAD3D.Cursor = Cursors.Hand

        End If

        ' With at least two lasso vertices, a right click opens the menu to undo the last vertex
        ' or confirm the polygon.
        If e.Button.ToString = "Right" AndAlso BtnSelLib.Checked AndAlso Nps > 1 Then
            PopUpSelezione.Enabled = True
            PopUpSelezione.Show(Cursor.Position.X, Cursor.Position.Y)
        End If

    End Sub

    ''' <summary>
    ''' Ending an orbit or pan redraws with False, while drag redraws inside MouseMove pass True.
    ''' </summary>
    Private Sub PicCAD3D_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD3D.MouseUp

        If Orbita3D Then
            PicCAD3D.Cursor = Cursors.Cross
            Orbita3D = False
            DisegnaGrafica3D(BufferGraphic3D, False)
        ElseIf PanDin Then
            PicCAD3D.Cursor = Cursors.Cross
            PanDin = False
            DisegnaGrafica3D(BufferGraphic3D, False)
        Else

            If SelFin Then
                SelFin = False
                P2Click.x = ScreenToRealX3D(e.X)
                P2Click.y = ScreenToRealY3D(e.Y)
                ' A rectangle narrower than Teta world units on either axis counts as a click, and
                ' nothing is selected.
                If Math.Abs(P1Click.x - P2Click.x) < Teta Or Math.Abs(P1Click.y - P2Click.y) < Teta Then
                    SelFin = False
                    Exit Sub
                End If
                Dim Appo As Double
                Dim guardando As Boolean
                ' Corners are sorted so P1Click is the minimum and P2Click the maximum. guardando
                ' records whether the drag went from right to left and is passed to the selection
                ' routine.
                If P1Click.x > P2Click.x Then
                    guardando = True
                    Appo = P1Click.x
                    P1Click.x = P2Click.x
                    P2Click.x = Appo
                Else
                    guardando = False
                End If
                If P1Click.y > P2Click.y Then
                    Appo = P1Click.y
                    P1Click.y = P2Click.y
                    P2Click.y = Appo
                End If
                'QUI bisogna selezionare i punti nella selezione box
                SelezionePuntiNuvola(guardando)

            ElseIf SelCircle Then
                SelCircle = False
                P2Click.x = ScreenToRealX3D(e.X)
                P2Click.y = ScreenToRealY3D(e.Y)
                ' The same per-axis Teta threshold as for the rectangle is applied between the
                ' centre and the release point.
                If Math.Abs(P1Click.x - P2Click.x) < Teta Or Math.Abs(P1Click.y - P2Click.y) < Teta Then
                    SelCircle = False
                    Exit Sub
                End If
                'QUI bisogna selezionare i punti nella selezione sfera
                SelezionaPuntiConCirconferenza()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wheel zoom that keeps the anchor world point under the cursor. The anchor is captured on the
    ''' first tick and kept while MouseStop is True, so a series of ticks zooms about one point
    ''' until the mouse moves away.
    ''' </summary>
    Private Sub PicCAD3D_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD3D.MouseWheel
        Dim PuntoLavoro As Co2D

        If Not MouseStop Then
            WZCenterX = ScreenToRealX3D(e.X)
            WZCenterY = ScreenToRealY3D(e.Y)
            MouseStop = True
        End If

        If e.Delta > 0 Then
            ' Each bound moves by NFattZoom pixels converted to world units, so every step is a
            ' fixed screen amount. With NFattZoom 20 and FattScreen3D 4, each side moves 5 units.
            MaxY3D = MaxY3D - (NFattZoom / FattScreen3D)
            MaxX3D = MaxX3D - (NFattZoom / FattScreen3D)
            MinY3D = MinY3D + (NFattZoom / FattScreen3D)
            MinX3D = MinX3D + (NFattZoom / FattScreen3D)
            ' If zooming in would collapse an axis (min reaching max), the step is undone for that
            ' axis only.
            If MinY3D >= MaxY3D Then
                MinY3D = MinY3D - (NFattZoom / FattScreen3D)
                MaxY3D = MaxY3D + (NFattZoom / FattScreen3D)
            End If
            If MinX3D >= MaxX3D Then
                MinX3D = MinX3D - (NFattZoom / FattScreen3D)
                MaxX3D = MaxX3D + (NFattZoom / FattScreen3D)
            End If
        End If

        If e.Delta < 0 Then
            MaxY3D = MaxY3D + (NFattZoom / FattScreen3D)
            MaxX3D = MaxX3D + (NFattZoom / FattScreen3D)
            MinY3D = MinY3D - (NFattZoom / FattScreen3D)
            MinX3D = MinX3D - (NFattZoom / FattScreen3D)
        End If

        ' The scale is recomputed before mapping the cursor, so PuntoLavoro uses the new zoom.
        Call FattoreGraficaVista3D()

        PuntoLavoro.x = ScreenToRealX3D(e.X)
        PuntoLavoro.y = ScreenToRealY3D(e.Y)

        ' All bounds are shifted by the difference between the world point now under the cursor
        ' and WZCenter, which brings the anchor back under the cursor: with WZCenterX 10 and
        ' PuntoLavoro.x 12, both X bounds drop by 2.
        MaxX3D = MaxX3D - (PuntoLavoro.x - WZCenterX)
        MinX3D = MinX3D - (PuntoLavoro.x - WZCenterX)
        MaxY3D = MaxY3D - (PuntoLavoro.y - WZCenterY)
        MinY3D = MinY3D - (PuntoLavoro.y - WZCenterY)

        DisegnaGrafica3D(BufferGraphic3D, True)

    End Sub

    Private Sub PicCAD3D_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles PicCAD3D.PreviewKeyDown
        ' Escape cancels any pending command and clears the lasso. PoliSel goes back to a single
        ' unused slot, and the current selection is dropped.
        If e.KeyCode = Keys.Escape Then
            VarCmd = ""
            VarCmdS = 0
            Nps = 0
            ReDim PoliSel(0)
            AnnullaSelezione()
        End If
    End Sub

    Private Sub FrmEditNuv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SistemaInterfaccia()
        NcolorOrig(0) = Color.Magenta
    End Sub

    ''' <summary>
    ''' Runs its body only while OnLoading is True. Sizes come from the control, and a zero-size
    ''' view returns before anything is allocated, with OnLoading still True.
    ''' </summary>
    Private Sub FrmEditNuv_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If OnLoading Then
            FinX3D = PicCAD3D.Width
            FinY3D = PicCAD3D.Height
            If FinX3D <= 0 Or FinY3D <= 0 Then
                Exit Sub
            End If
            ' PFlag gets NNump+1 entries, one per point with index 0 to spare, matching the
            ' 1-based point indices used elsewhere.
            ReDim PFlag(NNump)
            TrovaMaxMin()

            ' Picks the smaller of the two pixels-per-unit ratios, after a 10 pixel margin, so the
            ' whole extent fits. A 810x510 view and a 100x50 extent give 8 against 10, so 8 is
            ' used.
            If (FinX3D - 10) / (MaxX3D - MinX3D) >= (FinY3D - 10) / (MaxY3D - MinY3D) Then
                FattScreen3D = (FinY3D - 10) / (MaxY3D - MinY3D)
            Else
                FattScreen3D = (FinX3D - 10) / (MaxX3D - MinX3D)
            End If
            Try
                ' Both bitmaps match the view size: BufferBitmap3D receives the full drawing
                ' through BufferGraphic3D, and BufferBitmapTemp is the preview layer that
                ' MouseMove copies to the screen. The buffers are created only here.
                BufferBitmap3D = New Bitmap(PicCAD3D.Size.Width, PicCAD3D.Size.Height, PicCAD3D.CreateGraphics)
                BufferBitmapTemp = New Bitmap(PicCAD3D.Size.Width, PicCAD3D.Size.Height, PicCAD3D.CreateGraphics)
                BufferGraphic3D = Graphics.FromImage(BufferBitmap3D)

                SetGDIPerformance(BufferGraphic3D, 0)

            Catch exc As Exception
                Cursor.Current = Cursors.Default
                MessageBox.Show(exc.Message & "Errore imprevisto nella grafica 3D. Salvare il lavoro e riavviare il programma", "Attenzione", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End Try

            ' After the first draw the controls are shown, DoEvents lets pending paints run, and
            ' the buffer is then copied directly so the image is not painted over. Clearing
            ' OnLoading last enables the option handlers below.
            DisegnaGrafica3D(BufferGraphic3D, False)
            LblNumP.Text = NNump.ToString.Trim
            BtnSelLib.Checked = True
            Cursor.Current = Cursors.Default
            PicCAD3D.Visible = True
            LblNumP.Visible = True
            ResumeLayout()
            System.Windows.Forms.Application.DoEvents()
            If Not BufferBitmap3D Is Nothing Then
                PicCAD3D.CreateGraphics.DrawImage(BufferBitmap3D, 0, 0)
            End If
            OnLoading = False
        End If
    End Sub

    Private Sub FrmEditNuv_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Setting Width or Height raises Resize again, so the handler exits and leaves the layout
        ' to that nested call. The minimum size is 800x500 scaled by dpiScale.
        If Me.Width < 800 * dpiScale Then
            Me.Width = 800 * dpiScale
            Exit Sub
        End If
        If Me.Height < 500 * dpiScale Then
            Me.Height = 500 * dpiScale
            Exit Sub
        End If

        ' bordo only grows, to half the difference between outer and client width.
        If bordo < ((Me.Width - Me.ClientSize.Width) / 2) Then
            bordo = (Me.Width - Me.ClientSize.Width) / 2
        End If

        ' The view fills the client area below TabMenu, less the border. The progress bar and
        ' labels sit on top of its corners.
        PicCAD3D.Top = TabMenu.Top + TabMenu.Height
        PicCAD3D.Left = bordo

        PicCAD3D.Width = ClientSize.Width - bordo * 2
        PicCAD3D.Height = ClientSize.Height - TabMenu.Height - TabMenu.Top - bordo

        ProgBar.Top = PicCAD3D.Top + 3 * dpiScale
        ProgBar.Left = PicCAD3D.Left + 3 * dpiScale
        ProgBar.Width = PicCAD3D.Width - 6 * dpiScale

        LblNumP.Top = PicCAD3D.Top + 15 * dpiScale
        LblNumP.Left = PicCAD3D.Left + 6 * dpiScale
        LblCmd.Left = PicCAD3D.Left + 3 * dpiScale
        LblCmd.Top = CInt(PicCAD3D.Top + PicCAD3D.Height - LblCmd.Height - 3 * dpiScale)
        ' FinX3D/FinY3D follow the new size, so the hotspot, the edge wrapping and the view
        ' centring use the current size.
        FinX3D = CType(PicCAD3D.Width, Int16)
        FinY3D = CType(PicCAD3D.Height, Int16)
    End Sub

    Private Sub AnnullaUltimoPuntoSelezionatoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnnullaUltimoPuntoSelezionatoToolStripMenuItem.Click
        ' Always keeps at least one lasso vertex.
        If Nps > 1 Then
            Nps -= 1
            ReDim Preserve PoliSel(Nps)
        End If
    End Sub

    Private Sub ConfermaSelezioneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfermaSelezioneToolStripMenuItem.Click
        ' A polygon needs at least three vertices. After the selection the lasso is emptied.
        If Nps > 2 Then
            SelezioneConPoligono()
            Nps = 0
            ReDim Preserve PoliSel(Nps)
        End If
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        Call AnnullaComando()
    End Sub

    Private Sub BtnConferma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConferma.Click
        ConfermaNuvolaModificata()
    End Sub

    ''' <summary>
    ''' Orbit, PAN and the three selection tools are kept mutually exclusive by hand. The selection
    ''' tools also reset the lasso.
    ''' </summary>
    Private Sub BtnOrbit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOrbit.Click
        BtnPAN.Checked = False
        BtnOrbit.Checked = True
        BtnSelRett.Checked = False
        BtnSelLib.Checked = False
        BtnSelCerch.Checked = False
    End Sub

    Private Sub BtnPAN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPAN.Click
        BtnPAN.Checked = True
        BtnOrbit.Checked = False
        BtnSelRett.Checked = False
        BtnSelLib.Checked = False
        BtnSelCerch.Checked = False
    End Sub

    Private Sub BtnZoomLImiti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomLImiti.Click
        ZoomLimiti()
    End Sub

    Private Sub BtnZoomFin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomFin.Click
        ' Step 1 of the zoom window. The clicks reach ZoomFinestra only while a selection tool is
        ' checked.
        VarCmd = "zoomfin"
        VarCmdS = 1
        UpdateCmdLabel(TradGlob.Traduci("Primo vertice ...", striLingua, "TabMsg"))
    End Sub

    Private Sub BtnOrigVista3D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOrigVista3D.Click
        VarCmd = "ptoss"
        VarCmdS = 1
        UpdateCmdLabel(TradGlob.Traduci("Seleziona il punto di osservazione della grafica 3D...", striLingua, "TabMsg"))
    End Sub

    Private Sub AltoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AltoToolStripMenuItem.Click
        ' The preset view menu items pass indices 0 to 9 to PuntiVista3D.
        PuntiVista3D(0)
    End Sub

    Private Sub BassoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BassoToolStripMenuItem.Click
        PuntiVista3D(1)
    End Sub

    Private Sub DestraToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestraToolStripMenuItem.Click
        PuntiVista3D(2)
    End Sub

    Private Sub SinistraToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SinistraToolStripMenuItem.Click
        PuntiVista3D(3)
    End Sub

    Private Sub FronteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FronteToolStripMenuItem.Click
        PuntiVista3D(4)
    End Sub

    Private Sub RetroToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RetroToolStripMenuItem.Click
        PuntiVista3D(5)
    End Sub

    Private Sub AssonometricaSOToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssonometricaSOToolStripMenuItem.Click
        PuntiVista3D(6)
    End Sub

    Private Sub AssonometricaSEToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssonometricaSEToolStripMenuItem.Click
        PuntiVista3D(7)
    End Sub

    Private Sub AssonometricaNEToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssonometricaNEToolStripMenuItem.Click
        PuntiVista3D(8)
    End Sub

    Private Sub AssonometricaNOToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssonometricaNOToolStripMenuItem.Click
        PuntiVista3D(9)
    End Sub

    Private Sub BtnGridOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGridOnOff.Click
        ' The display options redraw only after loading is done, because the buffers do not exist
        ' before then.
        If Not OnLoading Then DisegnaGrafica3D(BufferGraphic3D, False)
    End Sub

    Private Sub BtnSfondoOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSfondoOnOff.Click
        If Not OnLoading Then DisegnaGrafica3D(BufferGraphic3D, False)
    End Sub

    Private Sub ListColorNuv_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListColorNuv.SelectedIndexChanged
        If Not OnLoading Then
            NTipoColor = ListColorNuv.SelectedIndex
            ' Only the colour modes at indices 12 and 13 use the transparency bar.
            If NTipoColor = 12 Or NTipoColor = 13 Then
                BarTraspSovr.Enabled = True
            Else
                BarTraspSovr.Enabled = False
            End If

            DisegnaGrafica3D(BufferGraphic3D, False)
        End If
    End Sub

    Private Sub ListPixSizeNuv_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListPixSizeNuv.SelectedIndexChanged
        If Not OnLoading Then
            ' NPixSize is 1-based, while the list index is 0-based: the first entry gives 1.
            NPixSize = ListPixSizeNuv.SelectedIndex + 1
            DisegnaGrafica3D(BufferGraphic3D, False)
        End If
    End Sub

    Private Sub BarTraspSovr_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BarTraspSovr.ValueChanged
        If Not OnLoading Then
            ' The bar value is inverted: a bar value of 55 gives NTraspXRay 200.
            NTraspXRay = 255 - BarTraspSovr.Value
            DisegnaGrafica3D(BufferGraphic3D, False)
        End If
    End Sub

    ''' <summary>
    ''' Two-click zoom window. Click 1 stores the world corner in PZoom (as Single) and moves to
    ''' step 2. Click 2 checks the size, sorts the corners into the bounds, ends the command and
    ''' rescales.
    ''' </summary>
    Private Sub ZoomFinestra(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Punto3DD As Co2D
        Punto3DD.x = ScreenToRealX3D(e.X)
        Punto3DD.y = ScreenToRealY3D(e.Y)

        Select Case VarCmdS

            Case 1
                PZoom.X = CType(Punto3DD.x, Single)
                PZoom.Y = CType(Punto3DD.y, Single)
                VarCmdS = 2
                UpdateCmdLabel("Secondo vertice ...")
            Case 2
                ' A window under Teta on either axis only redraws. VarCmdS stays 2, so the next
                ' click retries the second corner.
                If (Abs(Punto3DD.x - PZoom.X) < Teta) Or (Abs(Punto3DD.y - PZoom.Y) < Teta) Then
                    DisegnaGrafica3D(BufferGraphic3D, False)
                    Exit Sub
                End If
                If (Punto3DD.x < PZoom.X) Then
                    MinX3D = Punto3DD.x
                    MaxX3D = PZoom.X
                Else
                    MaxX3D = Punto3DD.x
                    MinX3D = PZoom.X
                End If
                If (Punto3DD.y < PZoom.Y) Then
                    MinY3D = Punto3DD.y
                    MaxY3D = PZoom.Y
                Else
                    MaxY3D = Punto3DD.y
                    MinY3D = PZoom.Y
                End If
                VarCmd = ""
                VarCmdS = 0
                UpdateCmdLabel("Selezione ...")
                LblCmd.Visible = False
                FattoreGraficaVista3D()
                DisegnaGrafica3D(BufferGraphic3D, False)
        End Select

    End Sub

    ''' <summary>
    ''' Sets the 3D observation point to the point nearest the click, as returned by
    ''' IndicePuntoNuvolaSelezionato. A result of 0 or less means no point, so a message is shown
    ''' and the command stays active.
    ''' </summary>
    Private Sub ImpostaOrigineVista3D(ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim Punto3DD As Co2D
        Punto3DD.x = ScreenToRealX3D(e.X)
        Punto3DD.y = ScreenToRealY3D(e.Y)

        Select Case VarCmdS

            Case 1
                Cursor.Current = Cursors.WaitCursor
                Dim IndiceNearestP As Integer = IndicePuntoNuvolaSelezionato(e.X, e.Y)
                If IndiceNearestP > 0 Then
                    CoPtOss.x = Nxs(IndiceNearestP)
                    CoPtOss.y = Nys(IndiceNearestP)
                    CoPtOss.z = Nzs(IndiceNearestP)
                    ' The bounds are centred on zero at the current scale: with FinX3D 800 and
                    ' FattScreen3D 4, X runs from -100 to 100.
                    MinX3D = (-(FinX3D / 2)) / FattScreen3D
                    MaxX3D = ((FinX3D / 2)) / FattScreen3D
                    MinY3D = (-(FinY3D / 2)) / FattScreen3D
                    MaxY3D = ((FinY3D / 2)) / FattScreen3D
                    VarCmd = ""
                    VarCmdS = 0
                    UpdateCmdLabel("Selezione ...")
                    LblCmd.Visible = False
                    NewProiez = True
                    FattoreGraficaVista3D()
                    DisegnaGrafica3D(BufferGraphic3D, False)
                Else
                    MessageBox.Show(TradGlob.Traduci("Selezionare un punto della nuvola", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Cursor.Current = Cursors.Default

        End Select

    End Sub

    ''' <summary>
    ''' Resets the bounds to the data extent and the observation point to the origin, then rescales
    ''' and redraws.
    ''' </summary>
    Private Sub ZoomLimiti()

        Cursor.Current = Cursors.WaitCursor

        TrovaMaxMin()
        CoPtOss.x = 0
        CoPtOss.y = 0
        CoPtOss.z = 0
        FattoreGraficaVista3D()
        DisegnaGrafica3D(BufferGraphic3D, False)
        Cursor.Current = Cursors.Default
    End Sub

#Region "funzioni di selezione"

    Private Sub BtnSelRett_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelRett.Click
        BtnPAN.Checked = False
        BtnOrbit.Checked = False
        BtnSelRett.Checked = True
        BtnSelCerch.Checked = False
        BtnSelLib.Checked = False
        ' Switching selection tool discards any lasso that was in progress.
        Nps = 0
        ReDim PoliSel(0)
    End Sub

    Private Sub BtnSelCerch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelCerch.Click
        BtnPAN.Checked = False
        BtnOrbit.Checked = False
        BtnSelRett.Checked = False
        BtnSelCerch.Checked = True
        BtnSelLib.Checked = False
        Nps = 0
        ReDim PoliSel(0)
    End Sub

    Private Sub BtnSelLib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelLib.Click
        BtnPAN.Checked = False
        BtnOrbit.Checked = False
        BtnSelRett.Checked = False
        BtnSelCerch.Checked = False
        BtnSelLib.Checked = True
        Nps = 0
        ReDim PoliSel(0)
    End Sub

    Private Sub BtnselPerc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnselPerc.Click
        SelezionaPercentuale()
    End Sub

    Private Sub BtnInvertiSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInvertiSel.Click
        InvertiSelezione()
    End Sub

    Private Sub BtnAnnullaSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnullaSel.Click

        AnnullaSelezione()

    End Sub

    Private Sub BtnRipristinaNuv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRipristinaNuv.Click
        'Esegue una rinfresco delle coordinate dell'array che contiene la nuvola
        'nel caso in cui si torni a lavorare sulla nuvola senza aver validato le modifiche

        RipristinaNuvola()

    End Sub

    Private Sub BtnCancSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancSel.Click

        CancellaSelezione()

    End Sub

    Private Sub BtnSalvaLAS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalvaLAS.Click
        Dim NomeFile As String
        Dim DialogoSalva As New SaveFileDialog
        DialogoSalva.FileName = ""
        DialogoSalva.Filter = "File laser scanner (las)|*.las"
        ' The file is written only when the dialog returns OK. The dialog is disposed in both
        ' cases.
        If DialogoSalva.ShowDialog() = DialogResult.OK Then
            NomeFile = DialogoSalva.FileName
            SalvaSuFileLAS(NomeFile)
        End If
        DialogoSalva.Dispose()

    End Sub

#End Region

#End Region

End Class
