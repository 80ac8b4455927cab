' Repaints toolstrip items and drop-down menus with gradient fills and one-pixel outlines, and
' scales every offset by the screen DPI. Each override computes dpiScale as Graphics.DpiX / 96 and
' builds an item-local fill rectangle with GetItemRect and an outline rectangle with
' GetItemBorderRect. It then picks ColorTable colors from the item's Selected, Pressed, Checked or
' Enabled state, fills with one of three gradient helpers, and draws the outline last so it sits
' on top. Drop-down strips get a Region with corners rounded to different sizes plus their own
' border, while other strips fall back to the base renderer.
Imports System.Drawing.Drawing2D

Public Class MyToolStripProfRenderer
    Inherits ToolStripProfessionalRenderer

    ''' <summary>
    ''' Keeps the base renderer's default colors; the overload below passes a caller's table, which
    ''' every ColorTable lookup in this class then reads.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(pct As ProfessionalColorTable)
        MyBase.New(pct)
    End Sub

    'helper function to scale a value by a factor and return as Integer
    Private Function ScaleValue(value As Integer, dpiScale As Single) As Integer
        ' CInt rounds half to even, so at 144 DPI (scale 1.5) a 5 becomes 8 but a 3 becomes 4.
        Return CInt(value * dpiScale)
    End Function

    Protected Overrides Sub OnRenderItemCheck(ByVal e As ToolStripItemImageRenderEventArgs)

        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F

        Dim mi As ToolStripMenuItem = e.Item
        Dim itemHeight As Integer = mi.Bounds.Height
        ' The fill is anchored near the top-left of the item; its height shrinks with the item,
        ' minus 6 scaled pixels in total.
        Dim bounds As New Rectangle(
            ScaleValue(5, dpiScale),
            ScaleValue(3, dpiScale),
            ScaleValue(16, dpiScale),
            itemHeight - ScaleValue(2 + 4, dpiScale)
        )
        ' The outline starts one pixel left and above the fill and is one pixel larger. At 96 DPI
        ' with a 22 px item, the fill spans x 5..20 and y 3..18, and the outline lines fall on x 4
        ' and 21 and on y 2 and 19, just outside it.
        Dim borderRect As New Rectangle(
            ScaleValue(4, dpiScale),
            ScaleValue(2, dpiScale),
            ScaleValue(17, dpiScale),
            itemHeight - ScaleValue(2 + 3, dpiScale)
        )

        ' Centers the image on the fill height using the image's own unscaled size, then adds a
        ' scaled 4. With a 16 px fill and a 16 px image, y is 0 + 4 = 4.
        Dim imageRect As New Point(
            ScaleValue(5, dpiScale),
            (bounds.Height - e.Image.Height) \ 2 + ScaleValue(4, dpiScale)
        )

        Dim b As SolidBrush
        If mi.Selected AndAlso mi.Enabled Then
            b = New SolidBrush(ColorTable.CheckSelectedBackground)
        Else
            b = New SolidBrush(ColorTable.CheckBackground)
        End If
        e.Graphics.FillRectangle(b, bounds)
        b.Dispose()

        If mi.Enabled Then
            e.Graphics.DrawImage(e.Image, imageRect)
        Else
            ControlPaint.DrawImageDisabled(e.Graphics, e.Image, imageRect.X, imageRect.Y, Color.Transparent)
        End If

        ' Drawn after the fill and the image so neither covers the outline.
        DrawRoundBorder(e.Graphics, borderRect, ColorTable.CheckPressedBackground)
    End Sub

    ''' <summary>
    ''' Paints only enabled items in the selected or pressed states handled below; every other item
    ''' gets nothing here, and the base method is not called.
    ''' </summary>
    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F

        Dim mi As ToolStripMenuItem = e.Item
        Dim rect As Rectangle = GetItemRect(mi.Bounds, dpiScale)
        Dim borderRect As Rectangle = GetItemBorderRect(rect, dpiScale)

        If mi.Enabled Then
            If Not mi.IsOnDropDown Then
                ' Selected is tested before Pressed, so an item that is both gets the selected
                ' look.
                If mi.Selected Then
                    FillBlendGradientRectangle(e.Graphics, rect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
                    DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
                    Return
                ElseIf mi.Pressed Then
                    ' Pressed top-level items lose one scaled pixel of height, leaving the bottom
                    ' edge open toward the drop-down.
                    rect.Height -= ScaleValue(1, dpiScale)
                    borderRect.Height -= ScaleValue(1, dpiScale)

                    FillGradientRectangle(e.Graphics, rect, ColorTable.MenuItemPressedGradientBegin, ColorTable.MenuItemPressedGradientEnd)
                    DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)
                    Return
                End If
            Else
                If mi.Selected Then
                    ' On drop-downs the highlight is inset 2 px from the left and ends 1 px sooner
                    ' on the right.
                    rect.X += ScaleValue(2, dpiScale)
                    rect.Width -= ScaleValue(3, dpiScale)
                    borderRect.X += ScaleValue(2, dpiScale)
                    borderRect.Width -= ScaleValue(3, dpiScale)

                    FillBlendGradientRectangle(e.Graphics, rect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
                    DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
                    Return
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As ToolStripRenderEventArgs)
        ' Only drop-down strips are reshaped; other strips keep the base background.
        If e.ToolStrip.IsDropDown Then

            Dim dpiScale As Single = e.Graphics.DpiX / 96.0F

            'define corner radii
            Dim cTopLeft As Integer = ScaleValue(4, dpiScale)
            Dim cBottomLeft As Integer = ScaleValue(6, dpiScale)
            Dim cRight As Integer = ScaleValue(10, dpiScale)

            e.ToolStrip.BackColor = ColorTable.ToolStripDropDownBackground

            'extract bounds
            Dim w As Integer = e.AffectedBounds.X
            ' Despite their names, w and h hold the left and top edges, and width and height hold
            ' the right and bottom edges of AffectedBounds.
            Dim h As Integer = e.AffectedBounds.Y
            Dim width As Integer = e.AffectedBounds.Right
            Dim height As Integer = e.AffectedBounds.Bottom

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

            'round especific corners
            Dim gp As New GraphicsPath
            gp.StartFigure()
            ' The scaled corner values are passed as the arc's bounding-box size, so each corner
            ' curve is that many pixels across. The bottom-right corner gets the largest curve.
            gp.AddArc(width - cRight, height - cRight, cRight, cRight, 0, 90)    'bottom right
            gp.AddArc(w, height - cBottomLeft, cBottomLeft, cBottomLeft, 90, 90) 'bottom left
            gp.AddArc(w, h, cTopLeft, cTopLeft, 180, 90)    'top left
            gp.AddArc(width - cTopLeft, h, cTopLeft, cTopLeft, 270, 90)    'top right
            gp.CloseFigure()

            'set new region
            e.ToolStrip.Region = New Region(gp)

            e.Graphics.SmoothingMode = SmoothingMode.Default
            gp.Dispose()
        Else
            MyBase.OnRenderToolStripBackground(e)
        End If
    End Sub

    Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
        Dim tsb As ToolStripButton = e.Item
        Dim rect As Rectangle = GetItemRect(tsb.Bounds, dpiScale)
        Dim borderRect As Rectangle = GetItemBorderRect(rect, dpiScale)

        ' Checked wins over Pressed and Selected. A checked button that is also hovered swaps in
        ' the pressed End/Begin pair for a stronger look.
        If tsb.Checked Then
            Dim rCol1 As Color
            Dim rCol2 As Color
            Dim rCol3 As Color
            If tsb.Selected Then
                rCol1 = ColorTable.ButtonPressedGradientEnd
                rCol2 = ColorTable.ButtonPressedGradientBegin
                rCol3 = ColorTable.ButtonPressedGradientMiddle
            Else
                rCol1 = ColorTable.ButtonPressedGradientMiddle
                rCol2 = ColorTable.ButtonPressedGradientEnd
                rCol3 = ColorTable.ButtonPressedGradientMiddle
            End If
            FillSigmaBellGradientRectangle(e.Graphics, rect, rCol1, rCol2)
            DrawRoundBorder(e.Graphics, borderRect, rCol3)
        ElseIf tsb.Pressed Then
            FillSigmaBellGradientRectangle(e.Graphics, rect, ColorTable.ButtonPressedGradientEnd, ColorTable.ButtonPressedGradientBegin)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
        ElseIf tsb.Selected Then
            FillBlendGradientRectangle(e.Graphics, rect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
        End If
    End Sub

    Protected Overrides Sub OnRenderDropDownButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F

        Dim tsddb As ToolStripDropDownButton = e.Item
        Dim rect As Rectangle = GetItemRect(tsddb.Bounds, dpiScale)
        Dim borderRect As Rectangle = GetItemBorderRect(rect, dpiScale)
        If tsddb.Pressed Then
            rect.Height -= ScaleValue(1, dpiScale)
            borderRect.Height -= ScaleValue(1, dpiScale)

            FillGradientRectangle(e.Graphics, rect, ColorTable.MenuStripGradientBegin, ColorTable.MenuStripGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)
        ElseIf tsddb.Selected Then
            FillBlendGradientRectangle(e.Graphics, rect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
        End If

        ' At 96 DPI, a button 100 pixels wide gets an 8 by 8 arrow starting at x = 88.
        Dim arrowWidth As Integer = ScaleValue(8, dpiScale)
        Dim arrowHeight As Integer = ScaleValue(8, dpiScale)
        Dim scaledArrowRightMargin As Integer = ScaleValue(4, dpiScale)

        Dim arrowX As Integer = tsddb.Bounds.Width - arrowWidth - scaledArrowRightMargin
        ' Centers vertically: a 22 px button with an 8 px arrow gives y = 7.
        Dim arrowY As Integer = (tsddb.Bounds.Height - arrowHeight) \ 2
        Dim arrowRect As New Rectangle(arrowX, arrowY, arrowWidth, arrowHeight)

        Dim ce As New ToolStripArrowRenderEventArgs(e.Graphics, tsddb, arrowRect, Color.Black, ArrowDirection.Down)

        Me.DrawArrow(ce)
    End Sub

    Protected Overrides Sub OnRenderSplitButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F

        Dim tsi As ToolStripSplitButton = e.Item
        Dim rect As Rectangle = GetItemRect(tsi.Bounds, dpiScale)
        Dim borderRect As Rectangle = GetItemBorderRect(rect, dpiScale)
        ' The splitter x is in item-local coordinates, matching the rectangles from GetItemRect.
        Dim splitterX As Integer = tsi.ButtonBounds.Right

        ' Pressed here means the drop-down half is open. That state fills the whole item and skips
        ' the splitter line.
        If tsi.Pressed Then
            rect.Height -= ScaleValue(1, dpiScale)
            borderRect.Height -= ScaleValue(1, dpiScale)

            FillGradientRectangle(e.Graphics, rect, ColorTable.MenuItemPressedGradientBegin, ColorTable.MenuItemPressedGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)
        Else
            If tsi.Selected Then
                FillBlendGradientRectangle(e.Graphics, rect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
                DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
                Using splitterPen As New Pen(ColorTable.ButtonPressedGradientMiddle)
                    e.Graphics.DrawLine(splitterPen, splitterX, borderRect.Y, splitterX, borderRect.Bottom)
                End Using
            End If
            ' When only the button half is pressed, the bell fill stops at the splitter, while the
            ' outline still encloses the whole item.
            If tsi.ButtonPressed Then
                Dim bounds As Rectangle = Rectangle.FromLTRB(rect.Left, rect.Top, splitterX, rect.Bottom)

                FillSigmaBellGradientRectangle(e.Graphics, bounds, ColorTable.ButtonPressedGradientEnd, ColorTable.ButtonPressedGradientBegin)
                DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
            End If
        End If

        ' The arrow is drawn on every path, inside the drop-down half's own bounds.
        Dim ce As New ToolStripArrowRenderEventArgs(e.Graphics, tsi, tsi.DropDownButtonBounds, Color.Black, ArrowDirection.Down)

        Me.DrawArrow(ce)
    End Sub

    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As ToolStripRenderEventArgs)
        If e.ToolStrip.IsDropDown Then

            Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
            ' Width and height are cut by one scaled pixel because DrawRectangle covers Width + 1
            ' pixels, which keeps the right and bottom lines inside the strip. For 150x200, the
            ' lines fall on x 0 and 149.
            Dim borderRect As Rectangle = New Rectangle(e.AffectedBounds.X, e.AffectedBounds.Y, e.AffectedBounds.Width - ScaleValue(1, dpiScale), e.AffectedBounds.Height - ScaleValue(1, dpiScale))
            Me.DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)
        Else
            MyBase.OnRenderToolStripBorder(e)
        End If
    End Sub

    Private Function GetItemRect(itemBounds As Rectangle, dpiScale As Single) As Rectangle
        ' Ignores the item's location and returns a rectangle inset one scaled pixel on each side
        ' in item-local coordinates. A 100x22 item at 96 DPI gives (1, 1, 98, 20).
        Dim itemRect As Rectangle = New Rectangle(New Point(ScaleValue(1, dpiScale), ScaleValue(1, dpiScale)), New Size(itemBounds.Width() - ScaleValue(2, dpiScale), itemBounds.Height() - ScaleValue(2, dpiScale)))
        Return itemRect
    End Function

    Private Function GetItemBorderRect(itemRect As Rectangle, dpiScale As Single) As Rectangle
        ' One pixel bigger than the fill and anchored at 0,0. Since the outline adds a pixel, (0,
        ' 0, 99, 21) traces the outermost ring of a 100x22 item and leaves the fill just inside
        ' it.
        Dim borderRect As New Rectangle(0, 0, itemRect.Width + ScaleValue(1, dpiScale), itemRect.Height + ScaleValue(1, dpiScale))
        Return borderRect
    End Function

    ''' <summary>
    ''' Draws a square-cornered 1-pixel outline covering itemRect.Width + 1 by Height + 1 pixels.
    ''' Callers size their rectangles one pixel short to account for this.
    ''' </summary>
    Private Sub DrawRoundBorder(g As Graphics, itemRect As Rectangle, col As Color)
        Dim pen As New Pen(col, 1.0F)
        g.DrawRectangle(pen, itemRect)

        pen.Dispose()

        ' Leaves the Graphics in default smoothing for whatever draws next.
        g.SmoothingMode = SmoothingMode.Default
    End Sub

    Private Sub FillGradientRectangle(g As Graphics, rect As Rectangle, rCol1 As Color, rCol2 As Color)
        ' A plain top-to-bottom blend from rCol1 to rCol2.
        Dim lgb As LinearGradientBrush = New LinearGradientBrush(rect, rCol1, rCol2, LinearGradientMode.Vertical)
        g.FillRectangle(lgb, rect)

        lgb.Dispose()
    End Sub

    Private Sub FillSigmaBellGradientRectangle(g As Graphics, rect As Rectangle, rCol1 As Color, rCol2 As Color)
        Dim lgb As LinearGradientBrush = New LinearGradientBrush(rect, rCol1, rCol2, LinearGradientMode.Vertical)
        Dim blendFact As Single = 0.7F
        ' Centers the bell on the middle of the rectangle, so rCol2 is strongest at the vertical
        ' center and the fill moves toward rCol1 at the top and bottom edges. The 0.7 sets how
        ' quickly it falls off.
        lgb.SetSigmaBellShape(0.5F, blendFact)

        g.FillRectangle(lgb, rect)

        lgb.Dispose()
    End Sub

    Private Sub FillBlendGradientRectangle(g As Graphics, rect As Rectangle, rCol1 As Color, rCol2 As Color, rCol3 As Color)
        ' The two Empty colors are placeholders; InterpolationColors below replaces them.
        Dim lgb As LinearGradientBrush = New LinearGradientBrush(rect, Color.Empty, Color.Empty, LinearGradientMode.Vertical)

        Dim cb As ColorBlend = New ColorBlend(4)
        cb.Colors = New Color() {rCol1, rCol2, rCol3, rCol2}
        ' The repeated 0.5 position makes a hard edge at the midline. In a 20 px rect, rows 0..9
        ' run rCol1 to rCol2, then row 10 jumps to rCol3 and runs back to rCol2 at the bottom.
        cb.Positions = New Single() {0.0F, 0.5F, 0.5F, 1.0F}

        lgb.InterpolationColors = cb

        g.FillRectangle(lgb, rect)

        lgb.Dispose()
    End Sub
End Class
