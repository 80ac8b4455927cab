''' <summary>
''' Paints tool strip and menu items with the colours of its ColorTable, using gradient fills and
''' one-pixel rectangle borders instead of the base renderer's look. Each override derives a scale
''' from Graphics.DpiX over 96 and sends every pixel offset through ScaleValue, so insets grow with
''' DPI. Item overrides build a fill rectangle with GetItemRect and a border rectangle from it with
''' GetItemBorderRect, pick a fill helper by item state, then draw the border over the fill with
''' DrawRoundBorder. Drop-down strips get their BackColor and a clipping Region set while their
''' background is painted; other strips use the base renderer for background and border.
''' </summary>
Public Class MyToolStripProfRenderer

    Inherits ToolStripProfessionalRenderer
    Sub New()
        MyBase.New
    End Sub
    Sub New(pct As ProfessionalColorTable)
        MyBase.New(pct)
    End Sub

    ''' <summary>
    ''' CInt rounds to nearest, ties to even, so at 1.25 scale 5 gives 6, 2 gives 2 (2.5 rounds
    ''' down) and 6 gives 8 (7.5 rounds up).
    ''' </summary>
    Private Function ScaleValue(value As Integer, dpiScale As Single) As Integer
        Return CInt(value * dpiScale)
    End Function

    'DpiX 100% is 96, 125% is 120, 150% is 144, 3xx is 288
    Protected Overrides Sub OnRenderItemCheck(e As ToolStripItemImageRenderEventArgs)
        ' At 125% DpiX is 120, so the scale is 120 / 96 = 1.25.
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
        Dim menuItem = CType(e.Item, ToolStripMenuItem)
        Dim itemHeight As Integer = menuItem.Bounds.Height


        ' At 1.25 scale the background is at (6, 4), 20 wide and itemHeight - 8 tall, and the
        ' border is at (5, 2), 21 wide and itemHeight - 6 tall. The border sits about one scaled
        ' pixel outside the fill. The image's X matches the fill's left edge, and its Y centres it
        ' on the fill's height plus 4 scaled pixels.
        Dim checkRectBack As New Rectangle(ScaleValue(5, dpiScale), ScaleValue(3, dpiScale), ScaleValue(16, dpiScale), itemHeight - ScaleValue(2 + 4, dpiScale))
        Dim checkRectBorder As New Rectangle(ScaleValue(4, dpiScale), ScaleValue(2, dpiScale), ScaleValue(17, dpiScale), itemHeight - ScaleValue(2 + 3, dpiScale))

        'Draw image rect with background
        Dim imgLoc As New Point(ScaleValue(5, dpiScale), (checkRectBack.Height - e.Image.Height) \ 2 + ScaleValue(4, dpiScale))

        Dim backBrush As SolidBrush

        ' A disabled item keeps the plain check background even while hovered.
        If menuItem.Selected AndAlso menuItem.Enabled Then
            backBrush = New SolidBrush(ColorTable.CheckSelectedBackground)
        Else
            backBrush = New SolidBrush(ColorTable.CheckBackground)
        End If

        e.Graphics.FillRectangle(backBrush, checkRectBack)
        backBrush.Dispose()

        ' Disabled items show a greyed copy of the check image instead of the image itself.
        If menuItem.Enabled Then
            e.Graphics.DrawImage(e.Image, imgLoc)
        Else
            ControlPaint.DrawImageDisabled(e.Graphics, e.Image, imgLoc.X, imgLoc.Y, Color.Transparent)
        End If

        ' Drawn after the fill and image, so the border is not covered by them.
        DrawRoundBorder(e.Graphics, checkRectBorder, ColorTable.CheckPressedBackground)

    End Sub

    ''' <summary>
    ''' Nothing is painted for disabled items, for unselected drop-down items, or for bar items that
    ''' are neither selected nor pressed. Selected is tested before Pressed, so a bar item that is
    ''' both gets the selected look.
    ''' </summary>
    Protected Overrides Sub OnRenderMenuItemBackground(e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
        Dim menuItem = CType(e.Item, ToolStripMenuItem)
        Dim itemRect As Rectangle = GetItemRect(menuItem.Bounds, dpiScale)
        Dim borderRect As Rectangle = GetItemBorderRect(itemRect, dpiScale)

        If menuItem.Enabled Then

            If menuItem.IsOnDropDown Then
                'On dropDown we are rendering
                If menuItem.Selected Then

                    ' Drop-down highlights are moved right and narrowed. At 100% the fill goes
                    ' from x = 1, width W - 2 to x = 3, width W - 5, and the border changes the
                    ' same way.
                    itemRect.X += ScaleValue(2, dpiScale)
                    itemRect.Width -= ScaleValue(3, dpiScale)

                    borderRect.X += ScaleValue(2, dpiScale)
                    borderRect.Width -= ScaleValue(3, dpiScale)

                    FillBlendGradientRectangle(e.Graphics, itemRect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
                    DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
                End If
            Else
                'Menu bar draw
                If menuItem.Selected Then
                    FillBlendGradientRectangle(e.Graphics, itemRect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
                    DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
                ElseIf menuItem.Pressed Then

                    ' Both rectangles lose one scaled pixel of height, so the pressed border ends
                    ' one pixel higher than the selected one.
                    itemRect.Height -= ScaleValue(1, dpiScale)
                    borderRect.Height -= ScaleValue(1, dpiScale)

                    FillGradientRectangle(e.Graphics, itemRect, ColorTable.MenuItemPressedGradientBegin, ColorTable.MenuItemPressedGradientEnd)
                    DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For drop-downs, BackColor and Region are set on the control on every paint and the base
    ''' background is not drawn. The region's corners use arc boxes of 10 (bottom-right), 6
    ''' (bottom-left) and 4 (top) scaled pixels.
    ''' </summary>
    Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
        'This is to fix border issue at touching menu item after scaling by dpi
        If e.ToolStrip.IsDropDown Then
            Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
            Dim borderSize As Integer = ScaleValue(4, dpiScale)
            Dim cornerRadius1 As Integer = ScaleValue(6, dpiScale)
            Dim cornerRadius2 As Integer = ScaleValue(10, dpiScale)

            e.ToolStrip.BackColor = ColorTable.ToolStripDropDownBackground

            'Use path to setup a region to fix boarder issue on drop down menu
            Dim left As Integer = e.AffectedBounds.X
            Dim top As Integer = e.AffectedBounds.Y
            Dim right As Integer = e.AffectedBounds.Right
            Dim bottom As Integer = e.AffectedBounds.Bottom

            ' Anti-aliasing is only on while the path is built and is put back to Default
            ' afterwards.
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim gp As New Drawing2D.GraphicsPath()
            gp.StartFigure()
            ' The arcs run clockwise from the bottom-right corner, and CloseFigure joins the
            ' top-right arc back to the first arc.
            gp.AddArc(right - cornerRadius2, bottom - cornerRadius2, cornerRadius2, cornerRadius2, 0, 90)
            gp.AddArc(left, bottom - cornerRadius1, cornerRadius1, cornerRadius1, 90, 90)
            gp.AddArc(left, top, borderSize, borderSize, 180, 90)
            gp.AddArc(right - borderSize, top, borderSize, borderSize, 270, 90)
            gp.CloseFigure()

            e.ToolStrip.Region = New Region(gp)

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
            gp.Dispose()
        Else
            MyBase.OnRenderToolStripBackground(e)
        End If
    End Sub

    ''' <summary>
    ''' Checked is tested before Pressed and Selected, so a checked button always shows the pressed
    ''' colours. A button that is none of the three gets no background.
    ''' </summary>
    Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
        Dim tsBtn = CType(e.Item, ToolStripButton)
        Dim bordRect As Rectangle
        Dim itemRect As Rectangle = GetItemRect(tsBtn.Bounds, dpiScale)
        bordRect = GetItemBorderRect(itemRect, dpiScale)

        If tsBtn.Checked Then
            Dim colGradBegin, colGradEnd, colBorder As Color

            ' When hovered, a checked button runs its gradient from ButtonPressedGradientEnd to
            ' ButtonPressedGradientBegin. Otherwise it runs from ButtonPressedGradientMiddle to
            ' ButtonPressedGradientEnd.
            If tsBtn.Selected Then
                colGradBegin = ColorTable.ButtonPressedGradientEnd
                colGradEnd = ColorTable.ButtonPressedGradientBegin
                colBorder = ColorTable.ButtonPressedGradientMiddle
            Else
                colGradBegin = ColorTable.ButtonPressedGradientMiddle
                colGradEnd = ColorTable.ButtonPressedGradientEnd
                colBorder = ColorTable.ButtonPressedGradientMiddle
            End If

            FillSigmaBellGradientRectangle(e.Graphics, itemRect, colGradBegin, colGradEnd)
            DrawRoundBorder(e.Graphics, bordRect, colBorder)

        ElseIf tsBtn.Pressed Then
            FillSigmaBellGradientRectangle(e.Graphics, itemRect, ColorTable.ButtonPressedGradientEnd, ColorTable.ButtonPressedGradientBegin)
            DrawRoundBorder(e.Graphics, bordRect, ColorTable.ButtonPressedGradientMiddle)

        ElseIf tsBtn.Selected Then
            FillBlendGradientRectangle(e.Graphics, itemRect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
            DrawRoundBorder(e.Graphics, bordRect, ColorTable.ButtonPressedGradientMiddle)
        End If
    End Sub

    Protected Overrides Sub OnRenderDropDownButtonBackground(e As ToolStripItemRenderEventArgs)

        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
        Dim dropDownBtn = CType(e.Item, ToolStripDropDownButton)
        Dim itemRect As Rectangle = GetItemRect(dropDownBtn.Bounds, dpiScale)
        Dim borderRect As Rectangle = GetItemBorderRect(itemRect, dpiScale)
        ' The pressed state uses the menu strip gradient. Pressed wins over Selected.
        If dropDownBtn.Pressed Then
            itemRect.Height -= ScaleValue(1, dpiScale)
            borderRect.Height -= ScaleValue(1, dpiScale)

            FillGradientRectangle(e.Graphics, itemRect, ColorTable.MenuStripGradientBegin, ColorTable.MenuStripGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)

        ElseIf dropDownBtn.Selected Then
            FillBlendGradientRectangle(e.Graphics, itemRect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
        End If

        'Draw Arrow
        Dim arrowWidth As Integer = ScaleValue(8, dpiScale)
        Dim arrowHeight As Integer = ScaleValue(8, dpiScale)
        ' The arrow is drawn in every state. It is 4 scaled pixels from the right edge and centred
        ' vertically. For a 40 × 22 button at 100% it sits at (28, 7), 8 × 8.
        Dim arrowX As Integer = dropDownBtn.Bounds.Width - arrowWidth - ScaleValue(4, dpiScale)
        Dim arrowY As Integer = (dropDownBtn.Bounds.Height - arrowHeight) \ 2
        Dim arrowRect As New Rectangle(arrowX, arrowY, arrowWidth, arrowHeight)
        Dim arrowE As New ToolStripArrowRenderEventArgs(e.Graphics, dropDownBtn, arrowRect, Color.Black, System.Windows.Forms.ArrowDirection.Down)
        DrawArrow(arrowE)
    End Sub

    Protected Overrides Sub OnRenderSplitButtonBackground(e As ToolStripItemRenderEventArgs)
        Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
        Dim splitBtn = CType(e.Item, ToolStripSplitButton)
        Dim itemRect As Rectangle = GetItemRect(splitBtn.Bounds, dpiScale)
        Dim arrowE As ToolStripArrowRenderEventArgs
        Dim borderRect As Rectangle = GetItemBorderRect(itemRect, dpiScale)

        ' Draw the button INCLUDING the dropdown part:
        Dim splitLeft As Integer = splitBtn.ButtonBounds.Right
        ' Pressed covers the whole item. When not pressed, the hover highlight with a divider at
        ' splitLeft can be followed by a fill over the button part only.
        If splitBtn.Pressed Then
            itemRect.Height -= ScaleValue(1, dpiScale)
            borderRect.Height -= ScaleValue(1, dpiScale)
            FillGradientRectangle(e.Graphics, itemRect, ColorTable.MenuItemPressedGradientBegin, ColorTable.MenuItemPressedGradientEnd)
            DrawRoundBorder(e.Graphics, borderRect, ColorTable.MenuBorder)
        Else
            If splitBtn.Selected Then
                FillBlendGradientRectangle(e.Graphics, itemRect, ColorTable.ButtonSelectedGradientBegin, ColorTable.ButtonSelectedGradientMiddle, ColorTable.ButtonSelectedGradientEnd)
                DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
                Using splitterPen As New Pen(ColorTable.ButtonPressedGradientMiddle)
                    e.Graphics.DrawLine(splitterPen, splitLeft, borderRect.Y, splitLeft, borderRect.Bottom)
                End Using
            End If

            If splitBtn.ButtonPressed Then

                ' The fill spans from the item's left edge to the divider, so the drop-down part
                ' keeps whatever was drawn before.
                Dim splitRect As Rectangle = Rectangle.FromLTRB(itemRect.Left, itemRect.Top, splitLeft, itemRect.Bottom)
                FillSigmaBellGradientRectangle(e.Graphics, splitRect, ColorTable.ButtonPressedGradientEnd, ColorTable.ButtonPressedGradientBegin)
                DrawRoundBorder(e.Graphics, borderRect, ColorTable.ButtonPressedGradientMiddle)
            End If
        End If

        ' The arrow is always drawn inside DropDownButtonBounds, whatever the state.
        arrowE = New ToolStripArrowRenderEventArgs(e.Graphics, splitBtn, splitBtn.DropDownButtonBounds, Color.Black, System.Windows.Forms.ArrowDirection.Down)
        DrawArrow(arrowE)
    End Sub

    Protected Overrides Sub OnRenderToolStripBorder(e As ToolStripRenderEventArgs)
        If e.ToolStrip.IsDropDown Then
            Dim dpiScale As Single = e.Graphics.DpiX / 96.0F
            ' DrawRectangle covers width + 1 pixels. Shrinking by one scaled pixel keeps the
            ' border inside AffectedBounds.
            Dim rect As New Rectangle(e.AffectedBounds.X, e.AffectedBounds.Y, e.AffectedBounds.Width - ScaleValue(1, dpiScale), e.AffectedBounds.Height - ScaleValue(1, dpiScale))
            DrawRoundBorder(e.Graphics, rect, ColorTable.MenuBorder)
        Else
            MyBase.OnRenderToolStripBorder(e)
        End If
    End Sub

    ''' <summary>
    ''' Only the size of itemBounds is used. The result is inset one scaled pixel from the origin,
    ''' so a 100 × 22 item at 100% gives (1, 1, 98, 20).
    ''' </summary>
    Private Function GetItemRect(itemBounds As Rectangle, dpiScale As Single) As Rectangle
        Return New Rectangle(New Point(ScaleValue(1, dpiScale), ScaleValue(1, dpiScale)), New Size(itemBounds.Width - ScaleValue(2, dpiScale), itemBounds.Height - ScaleValue(2, dpiScale)))
    End Function

    Private Function GetItemBorderRect(itemRect As Rectangle, dpiScale As Single) As Rectangle
        ' From (1, 1, 98, 20) this gives (0, 0, 99, 21). With DrawRectangle's extra pixel, that
        ' covers the full 100 × 22 item.
        Return New Rectangle(0, 0, itemRect.Width + ScaleValue(1, dpiScale), itemRect.Height + ScaleValue(1, dpiScale))
    End Function

    ''' <summary>
    ''' Draws a plain one-pixel rectangle. It also leaves the caller's Graphics with SmoothingMode
    ''' set to Default.
    ''' </summary>
    Private Sub DrawRoundBorder(g As Graphics, itemRect As Rectangle, col As Color)
        Dim p As New Pen(col, 1)

        g.DrawRectangle(p, itemRect)
        p.Dispose()
        g.SmoothingMode = Drawing2D.SmoothingMode.Default
    End Sub

    ''' <summary>
    ''' Vertical gradient from rCol1 at the top to rCol2 at the bottom.
    ''' </summary>
    Private Sub FillGradientRectangle(g As Graphics, rect As Rectangle, rCol1 As Color, rCol2 As Color)
        Dim br As New Drawing2D.LinearGradientBrush(rect, rCol1, rCol2, Drawing2D.LinearGradientMode.Vertical)
        g.FillRectangle(br, rect)
        br.Dispose()
    End Sub

    Private Sub FillSigmaBellGradientRectangle(g As Graphics, rect As Rectangle, rCol1 As Color, rCol2 As Color)
        Dim br As New Drawing2D.LinearGradientBrush(rect, rCol1, rCol2, Drawing2D.LinearGradientMode.Vertical)
        ' Focus 0.5 puts the peak of rCol2 at mid-height at 70% strength, with rCol1 at both the
        ' top and the bottom.
        br.SetSigmaBellShape(0.5F, 0.7F)
        g.FillRectangle(br, rect)
        br.Dispose()
    End Sub

    Private Sub FillBlendGradientRectangle(g As Graphics, rect As Rectangle, rCol1 As Color, rCol2 As Color, rCol3 As Color)
        ' The Empty colours are placeholders only; InterpolationColors below replaces them.
        Dim br As New Drawing2D.LinearGradientBrush(rect, Color.Empty, Color.Empty, Drawing2D.LinearGradientMode.Vertical)
        Dim cb = New Drawing2D.ColorBlend(4)
        ' Blends rCol1 at the top to rCol2 at mid-height, switches sharply to rCol3 at the same
        ' position, then blends back to rCol2 at the bottom. The four colours and four positions
        ' must match the blend's count, starting at 0 and ending at 1.
        cb.Colors = New Color() {rCol1, rCol2, rCol3, rCol2}
        cb.Positions = New Single() {0.0F, 0.5F, 0.5F, 1.0F}
        br.InterpolationColors = cb
        g.FillRectangle(br, rect)
        br.Dispose()
    End Sub
End Class
