Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class MenuTabControl
    Inherits TabControl

    ''' <summary>
    ''' -1 means no tab is under the mouse. It is checked before InvalidateTab is called.
    ''' </summary>
    Private hoveredIndex As Integer = -1

    ' Proprietà per i colori
    Private _backColor As Color = Color.FromArgb(24, 25, 28) ' Colore di sfondo
    Private _selectedBackColor As Color = Color.FromArgb(67, 151, 29) ' Colore della tab selezionata
    Private _unselectedBackColor As Color = Color.FromArgb(24, 25, 28) ' Colore delle tab non selezionate
    Private _borderColor As Color = Color.FromArgb(34, 35, 38) ' Colore del bordo
    Private _hoverBorderColor As Color = Color.FromArgb(49, 111, 21) ' Colore del bordo quando hover
    Private _selectedFontColor As Color = Color.White ' Colore della tab selezionata
    Private _unselectedFontColor As Color = Color.White ' Colore delle tab non selezionate

    Public Sub New()
        MyBase.New()
        ' OwnerDrawFixed is what makes the base class call OnDrawItem. Without it, the tabs are
        ' drawn in the default style.
        DrawMode = TabDrawMode.OwnerDrawFixed ' Necessario per personalizzare completamente il disegno delle tab
        ' Fixed mode gives every tab the same width, so the text is centred in equal-sized
        ' rectangles whatever its length.
        SizeMode = TabSizeMode.Fixed ' Imposta la modalità di ridimensionamento su fixed

        ' Aggiungi i gestori degli eventi MouseMove e MouseLeave
        AddHandler MouseMove, AddressOf TabControl_MouseMove
        AddHandler MouseLeave, AddressOf TabControl_MouseLeave
    End Sub

    Public Property TabBackColor() As Color
        Get
            Return _backColor
        End Get
        Set(ByVal value As Color)
            ' Each colour setter calls Invalidate so that the change shows at once, even at design
            ' time.
            _backColor = value
            Invalidate()
        End Set
    End Property
    ' Proprietà per il colore della tab selezionata
    Public Property SelectedTabBackColor() As Color
        Get
            Return _selectedBackColor
        End Get
        Set(ByVal value As Color)
            _selectedBackColor = value
            Invalidate() ' Ridisegna il controllo
        End Set
    End Property

    ' Proprietà per il colore delle tab non selezionate
    Public Property UnselectedTabBackColor() As Color
        Get
            Return _unselectedBackColor
        End Get
        Set(ByVal value As Color)
            _unselectedBackColor = value
            Invalidate() ' Ridisegna il controllo
        End Set
    End Property

    ' Proprietà per il colore del bordo delle tab
    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
            Invalidate() ' Ridisegna il controllo
        End Set
    End Property
    Public Property HoverBorderColor() As Color
        Get
            Return _hoverBorderColor
        End Get
        Set(ByVal value As Color)
            _hoverBorderColor = value
            Invalidate() ' Ridisegna il controllo
        End Set
    End Property
    Public Property SelectedFontColor() As Color
        Get
            Return _selectedFontColor
        End Get
        Set(ByVal value As Color)
            _selectedFontColor = value
            Invalidate() ' Ridisegna il controllo
        End Set
    End Property
    Public Property UnselectedFontColor() As Color
        Get
            Return _unselectedFontColor
        End Get
        Set(ByVal value As Color)
            _unselectedFontColor = value
            Invalidate() ' Ridisegna il controllo
        End Set
    End Property
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Dipingere lo sfondo del TabControl
        Using sb As New SolidBrush(_backColor)
            e.Graphics.FillRectangle(sb, ClientRectangle)
        End Using
    End Sub
    ''' <summary>
    ''' Every call fills the whole client area and redraws every tab, not just the one in e.Index.
    ''' Invalidating a single tab rectangle therefore still repaints them all, clipped to that
    ''' rectangle.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
        Dim g As Graphics = e.Graphics
        Dim tabRect As Rectangle = ClientRectangle
        Dim tabTextRectF As RectangleF

        ' StringFormat per centrare il testo nella tab
        Dim sf As New StringFormat()
        sf.LineAlignment = StringAlignment.Center
        sf.Alignment = StringAlignment.Center

        ' Creazione dei pennelli per i diversi stati delle tab
        ' Prima, riempie l'intera area con il colore di sfondo
        Dim backBrush As New SolidBrush(_backColor)
        g.FillRectangle(backBrush, tabRect)
        Dim selectedBackBrush As New SolidBrush(_selectedBackColor)
        Dim unselectedBackBrush As New SolidBrush(_unselectedBackColor)
        Dim borderPen As New Pen(_borderColor)
        Dim hoverBorderPen As New Pen(_hoverBorderColor)
        ' Iterazione attraverso le tab per disegnarle
        For i As Integer = 0 To TabPages.Count - 1
            tabRect = GetTabRect(i)
            tabTextRectF = tabRect

            ' Variabili per colorare il testo
            Dim fontBrush As SolidBrush
            Dim fontHoverBrush As SolidBrush

            ' Disegno del fondo e del testo della tab
            If SelectedIndex = i Then
                g.FillRectangle(selectedBackBrush, tabRect)
                fontBrush = New SolidBrush(_selectedFontColor)
                fontHoverBrush = New SolidBrush(_hoverBorderColor)
            Else
                g.FillRectangle(unselectedBackBrush, tabRect)
                fontBrush = New SolidBrush(_unselectedFontColor)
                fontHoverBrush = New SolidBrush(_hoverBorderColor)
            End If

            ' A hovered tab gets both its border and its text in the hover colour, whether or not
            ' it is selected.
            If i = hoveredIndex Then
                g.DrawRectangle(hoverBorderPen, tabRect.X, tabRect.Y, tabRect.Width, tabRect.Height)
                g.DrawString(TabPages(i).Text, e.Font, fontHoverBrush, tabTextRectF, sf)
            Else
                g.DrawRectangle(borderPen, tabRect.X, tabRect.Y, tabRect.Width, tabRect.Height)
                g.DrawString(TabPages(i).Text, e.Font, fontBrush, tabTextRectF, sf)
            End If

            ' Rilascia le risorse grafiche
            fontBrush.Dispose()
            fontHoverBrush.Dispose()
        Next

        ' Rilascia le risorse grafiche
        backBrush.Dispose()
        selectedBackBrush.Dispose()
        unselectedBackBrush.Dispose()
        borderPen.Dispose()
        hoverBorderPen.Dispose()
        sf.Dispose()


    End Sub

    Private Sub TabControl_MouseMove(sender As Object, e As MouseEventArgs)
        ' Ottieni l'indice della tab sotto il cursore
        For i As Integer = 0 To TabCount - 1
            If GetTabRect(i).Contains(e.Location) Then
                If hoveredIndex <> i Then
                    Dim oldIndex As Integer = hoveredIndex
                    hoveredIndex = i

                    ' If the hovered tab is more than one position away from the selected one, the
                    ' whole control is repainted. Otherwise only the old and new hovered tabs are
                    ' repainted.
                    If Math.Abs(i - SelectedIndex) > 1 Then
                        Invalidate()
                        Return
                    End If

                    If oldIndex <> -1 Then InvalidateTab(oldIndex)
                    InvalidateTab(hoveredIndex)
                End If
                Return
            End If
        Next

        ' Se non sopra nessuna tab, resetta l'indice e invalida
        If hoveredIndex <> -1 Then
            Dim oldIndex As Integer = hoveredIndex
            hoveredIndex = -1
            InvalidateTab(oldIndex)
        End If
    End Sub

    Private Sub TabControl_MouseLeave(sender As Object, e As EventArgs)
        ' Resetta l'indice se il mouse esce dal controllo
        If hoveredIndex <> -1 Then
            hoveredIndex = -1
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' tabIndex must lie between 0 and TabCount - 1, because GetTabRect throws
    ''' ArgumentOutOfRangeException otherwise.
    ''' </summary>
    Private Sub InvalidateTab(tabIndex As Integer)
        Dim rect As Rectangle = GetTabRect(tabIndex)
        Me.Invalidate(rect)
    End Sub


End Class
