' Draws a TabControl by hand, with configurable flat colours and a hover outline. The constructor
' switches to owner drawing with fixed-size tabs and hooks the mouse events. MouseMove and
' MouseLeave keep hoveredIndex, the tab under the pointer or -1 for none, and invalidate what
' changed. OnDrawItem then paints each tab from the colour fields and hoveredIndex, and every
' colour setter invalidates so a change shows at once.
Imports System.Drawing
Imports System.Windows.Forms

Public Class MenuTabControl
    Inherits TabControl

    Private hoveredIndex As Integer = -1
    Private _backColor As Color = Color.FromArgb(24, 25, 28)
    Private _selectedBackColor As Color = Color.FromArgb(67, 151, 29)
    Private _unselectedBackColor As Color = Color.FromArgb(24, 25, 28)
    Private _borderColor As Color = Color.FromArgb(34, 35, 38)
    Private _hoverBorderColor As Color = Color.FromArgb(49, 111, 21)
    Private _selectedFontColor As Color = Color.White
    Private _unselectedFontColor As Color = Color.White


    ''' <summary>
    ''' OwnerDrawFixed makes the framework call OnDrawItem for the tab headers instead of drawing
    ''' them itself.
    ''' </summary>
    Public Sub New()
        DrawMode = TabDrawMode.OwnerDrawFixed
        SizeMode = TabSizeMode.Fixed
        AddHandler Me.MouseMove, AddressOf TabControl_MouseMove
        AddHandler Me.MouseLeave, AddressOf TabControl_MouseLeave
    End Sub


    Public Property TabBackColor() As Color
        Get
            Return _backColor
        End Get
        Set(ByVal value As Color)
            _backColor = value
            Invalidate()
        End Set
    End Property

    Public Property SelectedTabBackColor() As Color
        Get
            Return _selectedBackColor
        End Get
        Set(ByVal value As Color)
            _selectedBackColor = value
            Invalidate()
        End Set
    End Property

    Public Property UnselectedTabBackColor() As Color
        Get
            Return _unselectedBackColor
        End Get
        Set(ByVal value As Color)
            _unselectedBackColor = value
            Invalidate()
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
            Invalidate()
        End Set
    End Property

    Public Property HoverBorderColor() As Color
        Get
            Return _hoverBorderColor
        End Get
        Set(ByVal value As Color)
            _hoverBorderColor = value
            Invalidate()
        End Set
    End Property

    Public Property SelectedFontColor() As Color
        Get
            Return _selectedFontColor
        End Get
        Set(ByVal value As Color)
            _selectedFontColor = value
            Invalidate()
        End Set
    End Property

    Public Property UnselectedFontColor() As Color
        Get
            Return _unselectedFontColor
        End Get
        Set(ByVal value As Color)
            _unselectedFontColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' After base painting, the entire client area is filled with TabBackColor.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Using b As New SolidBrush(_backColor)
            e.Graphics.FillRectangle(b, ClientRectangle)
        End Using
    End Sub

    ''' <summary>
    ''' Each call repaints the whole header strip, background first and then every tab, rather than
    ''' only the tab at e.Index. The selection decides each tab's fill colour, and the hover decides
    ''' its outline and text colour.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim g As Graphics = e.Graphics
        Dim tabBounds As Rectangle = ClientRectangle
        Dim stringF As New StringFormat()
        stringF.LineAlignment = StringAlignment.Center
        stringF.Alignment = StringAlignment.Center
        Dim backBrush As New SolidBrush(_backColor)
        g.FillRectangle(backBrush, tabBounds)
        ' loop through each tab as we have to draw the tabs manually
        Dim selectedBrush As New SolidBrush(_selectedBackColor)
        Dim unselectedBrush As New SolidBrush(_unselectedBackColor)
        Dim borderPen As New Pen(_borderColor)
        Dim hoverPen As New Pen(_hoverBorderColor)
        For i As Integer = 0 To TabPages.Count - 1
            Dim currTab As Rectangle = GetTabRect(i)
            ' The same rectangle as a RectangleF serves as the layout box in which the
            ' StringFormat centres the text both ways.
            Dim currTabF As RectangleF = GetTabRect(i)
            Dim fontBrush As SolidBrush
            Dim borderFontBrush As SolidBrush
            If SelectedIndex = i Then
                g.FillRectangle(selectedBrush, currTab)
                fontBrush = New SolidBrush(_selectedFontColor)
                borderFontBrush = New SolidBrush(_hoverBorderColor)
            Else
                g.FillRectangle(unselectedBrush, currTab)
                fontBrush = New SolidBrush(_unselectedFontColor)
                borderFontBrush = New SolidBrush(_hoverBorderColor)
            End If

            ' A hovered tab gets the hover pen outline and text in HoverBorderColor, since both
            ' branches above set that brush alike. Other tabs get the normal border and their
            ' selected or unselected font colour.
            If i = hoveredIndex Then
                g.DrawRectangle(hoverPen, currTab.X, currTab.Y, currTab.Width, currTab.Height)
                g.DrawString(TabPages(i).Text, e.Font, borderFontBrush, currTabF, stringF)
            Else
                g.DrawRectangle(borderPen, currTab.X, currTab.Y, currTab.Width, currTab.Height)
                g.DrawString(TabPages(i).Text, e.Font, fontBrush, currTabF, stringF)
            End If

            ' Per-tab brushes are disposed on each pass; the shared brushes and pens are disposed
            ' after the loop.
            fontBrush.Dispose()
            borderFontBrush.Dispose()
        Next
        backBrush.Dispose()
        selectedBrush.Dispose()
        unselectedBrush.Dispose()
        borderPen.Dispose()
        hoverPen.Dispose()
        stringF.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the tab under the pointer and repaints only when hoveredIndex actually changes.
    ''' </summary>
    Private Sub TabControl_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        For i As Integer = 0 To TabPages.Count - 1
            If GetTabRect(i).Contains(e.Location) Then
                If hoveredIndex = i Then Exit Sub
                Dim prevHoverIndex As Integer = hoveredIndex
                hoveredIndex = i
                ' If the new hovered tab is more than one position from the selected tab, the
                ' whole control is invalidated; otherwise only the old and new tab rectangles are.
                ' With tab 0 selected, hovering tab 3 repaints everything, while hovering tab 1
                ' repaints two tabs.
                If Math.Abs(i - SelectedIndex) > 1 Then
                    Invalidate()
                    Exit Sub
                End If
                If prevHoverIndex <> -1 Then
                    InvalidateTab(prevHoverIndex)
                End If
                InvalidateTab(hoveredIndex)
                Exit Sub
            End If
        Next

        ' User has moved away from a tab, so reset
        If hoveredIndex <> -1 Then
            ' No tab contains the pointer, so only the previously hovered tab is redrawn without
            ' its outline.
            Dim prevHoverIndex As Integer = hoveredIndex
            hoveredIndex = -1
            InvalidateTab(prevHoverIndex)
        End If
    End Sub

    ''' <summary>
    ''' Leaving the control clears the hover and repaints everything.
    ''' </summary>
    Private Sub TabControl_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        If hoveredIndex <> -1 Then
            hoveredIndex = -1
            Invalidate()
        End If
    End Sub

    Private Sub InvalidateTab(ByVal tabIndex As Integer)
        Dim rect As Rectangle = GetTabRect(tabIndex)
        Invalidate(rect)
    End Sub

End Class
