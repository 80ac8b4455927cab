Imports System.ComponentModel

''' <summary>
''' Keeps the drop-down menus open while a persistent item is clicked: the item holds from mouse down
''' to mouse up, and meanwhile every drop-down above it refuses to close for the click.
''' </summary>
Friend Module PersistentClick
    Private Holding As ToolStripItem

    Sub Hold(item As ToolStripItem)
        Holding = item
        Dim it As ToolStripItem = item
        Do While TypeOf it?.Owner Is ToolStripDropDown
            Dim dd = DirectCast(it.Owner, ToolStripDropDown)
            RemoveHandler dd.Closing, AddressOf KeepOpen
            AddHandler dd.Closing, AddressOf KeepOpen
            it = dd.OwnerItem
        Loop
    End Sub

    Sub Release()
        Holding = Nothing
    End Sub

    Private Sub KeepOpen(sender As Object, e As ToolStripDropDownClosingEventArgs)
        ' Mono closes for ItemClicked in the click and again for CloseCalled in the item's OnMouseUp.
        If Holding IsNot Nothing AndAlso (e.CloseReason = ToolStripDropDownCloseReason.ItemClicked OrElse
                                          e.CloseReason = ToolStripDropDownCloseReason.CloseCalled) Then e.Cancel = True
    End Sub
End Module

''' <summary>
''' Base of the owner-drawn drop-down items: each keeps the height of its DefaultSize (Mono's menu
''' layout gives every item 22 pixels) and asks the menu for its preferred width only.
''' </summary>
Public MustInherit Class OwnerDrawnItem
    Inherits ToolStripItem

    ''' <summary>True = clicking the item leaves the drop-down open.</summary>
    Public Property Persistent As Boolean

    Protected Overridable ReadOnly Property PreferredWidth As Integer
        Get
            Return DefaultSize.Width
        End Get
    End Property

    Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
        Return New Size(PreferredWidth, DefaultSize.Height)
    End Function

    Protected Overrides Sub SetBounds(bounds As Rectangle)
        MyBase.SetBounds(New Rectangle(bounds.X, bounds.Y, bounds.Width, DefaultSize.Height))
    End Sub

    ''' <summary>The mouse position in the item's own coordinates.</summary>
    Protected Function MouseInItem() As Point
        Dim p = If(Owner Is Nothing, Control.MousePosition, Owner.PointToClient(Control.MousePosition))
        Return New Point(p.X - Bounds.X, p.Y - Bounds.Y)
    End Function

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If Persistent Then PersistentClick.Hold(Me)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        PersistentClick.Release()
    End Sub
End Class

''' <summary>A non-clickable section header of a filter menu: Text in ForeColor on BackColor.</summary>
Public Class MenuTextSeperator
    Inherits OwnerDrawnItem

    Public Sub New()
        ' A click on a header leaves the menu open.
        Persistent = True
    End Sub

    Protected Overrides ReadOnly Property DefaultSize As Size
        Get
            Return New Size(100, 18)
        End Get
    End Property

    ' Measured when the text is set: Mono may lay the menu out again from a finalizer, when the
    ' font can no longer be measured.
    Private TextWidth As Integer

    Protected Overrides ReadOnly Property PreferredWidth As Integer
        Get
            Return TextWidth
        End Get
    End Property

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        TextWidth = TextRenderer.MeasureText(Text, Font).Width + 8
        MyBase.OnTextChanged(e)
    End Sub

    Public Overrides ReadOnly Property CanSelect As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim r As New Rectangle(0, 0, Width, Height)
        Using br As New SolidBrush(BackColor)
            e.Graphics.FillRectangle(br, r)
        End Using
        Using f As New Font(Font, FontStyle.Bold)
            TextRenderer.DrawText(e.Graphics, Text, f, New Rectangle(4, 0, Width - 4, Height), ForeColor,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        End Using
    End Sub
End Class

''' <summary>A slider between Minimum and Maximum that shows its Value; dragging it keeps the menu open.</summary>
Public Class tsiSlider
    Inherits OwnerDrawnItem

    Public Event ValueChanged(sender As Object, e As EventArgs)

    Private mValue As Integer
    Private mMinimum As Integer
    Private mMaximum As Integer = 100

    Public Sub New()
        Persistent = True
    End Sub

    <DefaultValue(0)>
    Public Property Minimum As Integer
        Get
            Return mMinimum
        End Get
        Set(value As Integer)
            mMinimum = value
            Invalidate()
        End Set
    End Property

    <DefaultValue(100)>
    Public Property Maximum As Integer
        Get
            Return mMaximum
        End Get
        Set(value As Integer)
            mMaximum = value
            Invalidate()
        End Set
    End Property

    ''' <summary>Setting a new value raises ValueChanged.</summary>
    <DefaultValue(0)>
    Public Property Value As Integer
        Get
            Return mValue
        End Get
        Set(value As Integer)
            If value = mValue Then Return
            mValue = value
            Invalidate()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultSize As Size
        Get
            Return New Size(200, 24)
        End Get
    End Property

    ' Track from TrackLeft to Width - TrackRight; the value is printed to its right.
    Private Const TrackLeft As Integer = 10
    Private Const TrackRight As Integer = 44

    Private Function ThumbX() As Integer
        Dim span = Math.Max(1, Maximum - Minimum)
        Return TrackLeft + CInt((Value - Minimum) * (Width - TrackLeft - TrackRight) / span)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g = e.Graphics
        Dim y = Height \ 2
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.FillRectangle(SystemBrushes.ControlDark, TrackLeft, y - 2, Width - TrackLeft - TrackRight, 4)
        Dim tx = ThumbX()
        g.FillEllipse(SystemBrushes.Highlight, tx - 6, y - 6, 12, 12)
        g.DrawEllipse(SystemPens.ControlDarkDark, tx - 6, y - 6, 12, 12)
        TextRenderer.DrawText(g, Value.ToString(), Font, New Rectangle(Width - TrackRight + 4, 0, TrackRight - 4, Height), ForeColor,
                              TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
    End Sub

    Private Sub SlideTo(x As Integer)
        Dim span = Math.Max(1, Width - TrackLeft - TrackRight)
        Dim v = Minimum + CInt((x - TrackLeft) * (Maximum - Minimum) / span)
        Value = Math.Max(Minimum, Math.Min(Maximum, v))
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button = MouseButtons.Left Then SlideTo(MouseInItem().X)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If e.Button = MouseButtons.Left Then SlideTo(MouseInItem().X)
    End Sub
End Class

''' <summary>A preview that paints its Image centred and fitted.</summary>
Public Class tsiImage
    Inherits OwnerDrawnItem

    Protected Overrides ReadOnly Property DefaultSize As Size
        Get
            Return New Size(200, 150)
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Image Is Nothing Then Return
        Dim r = DrawingFunctions.GetBestFitRect(New RectangleF(2, 2, Width - 4, Height - 4), New RectangleF(PointF.Empty, Image.Size), DrawingFunctions.BestFitStyle.Stretch)
        ' Fitted images are never enlarged, so a small preview stays sharp.
        If r.Width > Image.Width Then r = New RectangleF((Width - Image.Width) / 2.0F, (Height - Image.Height) / 2.0F, Image.Width, Image.Height)
        e.Graphics.DrawImage(Image, r)
    End Sub
End Class

''' <summary>A menu item whose click toggles its check (CheckOnClick) without closing the menu.</summary>
Public Class PersistentToolStripMenuItem
    Inherits ToolStripMenuItem

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        PersistentClick.Hold(Me)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        PersistentClick.Release()
    End Sub
End Class

''' <summary>A palette of colour swatches; clicking one selects it and raises ColorChanged.</summary>
Public Class tsiColorPicker
    Inherits OwnerDrawnItem

    Public Event ColorChanged(sender As Object, e As EventArgs)

    Private Shared ReadOnly DefaultColors As Color() = {
        Color.Transparent, Color.Black, Color.DimGray, Color.Gray, Color.Silver, Color.White, Color.Maroon, Color.Red,
        Color.Orange, Color.Yellow, Color.Lime, Color.Green, Color.Cyan, Color.Blue, Color.Navy, Color.Magenta}
    Private Const Columns As Integer = 8
    Private Const Swatch As Integer = 20

    Private mColors As List(Of Color) = DefaultColors.ToList()

    ''' <summary>The palette; Nothing sets the built-in one.</summary>
    Public Property Colors As List(Of Color)
        Get
            Return mColors
        End Get
        Set(value As List(Of Color))
            mColors = If(value, DefaultColors.ToList())
            Invalidate()
        End Set
    End Property

    Private mSelectedColor As Color = Color.Black
    Public Property SelectedColor As Color
        Get
            Return mSelectedColor
        End Get
        Set(value As Color)
            mSelectedColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultSize As Size
        Get
            Return New Size(Columns * Swatch + 8, 2 * Swatch + 6)
        End Get
    End Property

    Private Function SwatchRect(i As Integer) As Rectangle
        Dim w = Math.Max(8, (Width - 8) \ Columns)
        Return New Rectangle(4 + (i Mod Columns) * w, 3 + (i \ Columns) * Swatch, w - 2, Swatch - 2)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        For i = 0 To mColors.Count - 1
            Dim r = SwatchRect(i)
            If r.Bottom > Height Then Exit For
            ' A transparent swatch shows a white square with a red diagonal.
            e.Graphics.FillRectangle(Brushes.White, r)
            If mColors(i).A = 0 Then e.Graphics.DrawLine(Pens.Red, r.Left, r.Bottom, r.Right, r.Top)
            Using br As New SolidBrush(mColors(i))
                e.Graphics.FillRectangle(br, r)
            End Using
            e.Graphics.DrawRectangle(If(mColors(i).ToArgb() = mSelectedColor.ToArgb(), New Pen(SystemColors.Highlight, 3), SystemPens.ControlDark), r)
        Next
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        Dim p = MouseInItem()
        For i = 0 To mColors.Count - 1
            If SwatchRect(i).Contains(p) Then
                SelectedColor = mColors(i)
                RaiseEvent ColorChanged(Me, EventArgs.Empty)
                Exit For
            End If
        Next
        MyBase.OnMouseUp(e)
    End Sub
End Class

''' <summary>A double-buffered panel, for the image view.</summary>
Public Class BufferedPanel
    Inherits Panel

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub
End Class
