' Stand-in for the GMap.NET WinForms map control (GMap.NET is not served here). It keeps a
' Web-Mercator view (Position at the centre, fractional Zoom), draws tiles read from a local folder
' when present - <tile folder>\<provider name>\<zoom>\<x>\<y>.png, the folder being the GMAP_TILES
' environment variable or MapTiles beside the program - and otherwise an empty grid in
' EmptyTileColor, then the overlays' polygons, routes and markers. Drag with DragButton pans, the
' wheel zooms, ALT + left drag selects an area. It never contacts a tile server.
Imports System.ComponentModel
Imports System.IO
Imports GMap.NET.MapProviders
Imports GMap.NET.Projections
Imports GMap.NET.WindowsForms.ToolTips

Namespace WindowsForms

    Public Enum HelperLineOptions
        DontShow
        ShowAlways
        ShowOnModifierKey
    End Enum

    Public Enum ScaleModes
        [Integer]
        Fractional
    End Enum

    Public Delegate Sub MarkerClick(item As GMapMarker, e As MouseEventArgs)
    Public Delegate Sub MapZoomChanged()

    Public Class GMapControl
        Inherits UserControl

        Public Event OnMarkerClick As MarkerClick
        Public Event OnMapZoomChanged As MapZoomChanged

        ' Designer settings kept for the forms; the stand-in draws without them.
        Public Property Bearing As Single
        Public Property GrayScaleMode As Boolean
        Public Property NegativeMode As Boolean
        Public Property HelperLineOption As HelperLineOptions
        Public Property LevelsKeepInMemory As Integer
        Public Property RetryLoadTile As Integer
        Public Property MouseWheelZoomType As MouseWheelZoomType

        Public Property CanDragMap As Boolean = True
        Public Property DragButton As MouseButtons = MouseButtons.Right
        Public Property MarkersEnabled As Boolean = True
        Public Property PolygonsEnabled As Boolean = True
        Public Property RoutesEnabled As Boolean = True
        Public Property MouseWheelZoomEnabled As Boolean = True
        Public Property ShowTileGridLines As Boolean
        Public Property ScaleMode As ScaleModes = ScaleModes.Integer
        Public Property MinZoom As Integer = 2
        Public Property MaxZoom As Integer = 17

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property Overlays As OverlayCollection

        Private _emptyTileColor As Color = Color.Navy
        Private _selectedAreaFill As Color = Color.FromArgb(33, 65, 105, 225)
        Private _provider As GMapProvider = OpenStreetMapProvider.Instance
        Private _position As New PointLatLng(0, 0)
        Private _zoom As Double
        Private _selectedArea As RectLatLng
        Private ReadOnly tiles As New Dictionary(Of String, Image)
        Private dragFrom As Point?
        Private dragCentre As PointLatLng
        Private selectFrom As Point?
        Private selectTo As Point
        Private hovered As GMapMarker

        Public Sub New()
            Overlays = New OverlayCollection(Me)
            DoubleBuffered = True
            BackColor = _emptyTileColor
        End Sub

        Public Property EmptyTileColor As Color
            Get
                Return _emptyTileColor
            End Get
            Set(value As Color)
                _emptyTileColor = value
                BackColor = value
            End Set
        End Property

        Public Property SelectedAreaFillColor As Color
            Get
                Return _selectedAreaFill
            End Get
            Set(value As Color)
                _selectedAreaFill = value
                Invalidate()
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property MapProvider As GMapProvider
            Get
                Return _provider
            End Get
            Set(value As GMapProvider)
                _provider = value
                ClearTiles()
                Invalidate()
            End Set
        End Property

        ''' <summary>The point at the centre of the control.</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Position As PointLatLng
            Get
                Return _position
            End Get
            Set(value As PointLatLng)
                _position = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The zoom level, kept within MinZoom..MaxZoom and whole in Integer scale mode; OnMapZoomChanged is raised once the control has its window, not while a form's designer code sets it up.</summary>
        Public Property Zoom As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                If ScaleMode = ScaleModes.Integer Then value = Math.Round(value)
                If MinZoom <= MaxZoom Then value = Math.Min(Math.Max(value, MinZoom), MaxZoom)
                If value = _zoom Then Return
                _zoom = value
                Invalidate()
                If IsHandleCreated Then RaiseEvent OnMapZoomChanged()
            End Set
        End Property

        ''' <summary>The area last selected with ALT + left drag (Empty when none).</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property SelectedArea As RectLatLng
            Get
                Return _selectedArea
            End Get
            Set(value As RectLatLng)
                _selectedArea = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The geographic point under a pixel of the control.</summary>
        Public Function FromLocalToLatLng(x As Integer, y As Integer) As PointLatLng
            Dim cx, cy As Double
            MercatorProjection.FromLatLngToPixel(_position, _zoom, cx, cy)
            Return MercatorProjection.FromPixelToLatLng(cx - ClientSize.Width / 2.0 + x, cy - ClientSize.Height / 2.0 + y, _zoom)
        End Function

        Private Function ToLocal(p As PointLatLng) As Point
            Dim cx, cy, px, py As Double
            MercatorProjection.FromLatLngToPixel(_position, _zoom, cx, cy)
            MercatorProjection.FromLatLngToPixel(p, _zoom, px, py)
            Return New Point(CInt(Math.Round(px - cx + ClientSize.Width / 2.0)), CInt(Math.Round(py - cy + ClientSize.Height / 2.0)))
        End Function

        ''' <summary>The current view as an image, as drawn on screen.</summary>
        Public Function ToImage() As Image
            Dim bmp As New Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height))
            Using g = Graphics.FromImage(bmp)
                DrawMap(g)
            End Using
            Return bmp
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            DrawMap(e.Graphics)
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawMap(g As Graphics)
            g.Clear(_emptyTileColor)
            DrawTiles(g)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For Each o In Overlays
                If PolygonsEnabled Then
                    For Each poly In o.Polygons
                        Dim pts = poly.Points.Select(Function(p) ToLocal(p)).ToArray()
                        If pts.Length < 2 Then Continue For
                        If poly.Fill IsNot Nothing Then g.FillPolygon(poly.Fill, pts)
                        g.DrawPolygon(poly.Stroke, pts)
                    Next
                End If
                If RoutesEnabled Then
                    For Each r In o.Routes
                        Dim pts = r.Points.Select(Function(p) ToLocal(p)).ToArray()
                        If pts.Length >= 2 Then g.DrawLines(r.Stroke, pts)
                    Next
                End If
                If MarkersEnabled Then
                    For Each m In o.Markers
                        m.OnRender(g, ToLocal(m.Position))
                    Next
                End If
            Next
            If Not _selectedArea.IsEmpty Then
                Dim a = ToLocal(New PointLatLng(_selectedArea.Top, _selectedArea.Left))
                Dim b = ToLocal(New PointLatLng(_selectedArea.Bottom, _selectedArea.Right))
                DrawSelection(g, Rectangle.FromLTRB(a.X, a.Y, b.X, b.Y))
            End If
            If selectFrom.HasValue Then
                Dim s = selectFrom.Value
                DrawSelection(g, Rectangle.FromLTRB(Math.Min(s.X, selectTo.X), Math.Min(s.Y, selectTo.Y), Math.Max(s.X, selectTo.X), Math.Max(s.Y, selectTo.Y)))
            End If
            If hovered IsNot Nothing Then GMapToolTip.Draw(g, hovered.ToolTipText, ToLocal(hovered.Position), Font)
        End Sub

        Private Sub DrawSelection(g As Graphics, r As Rectangle)
            Using b As New SolidBrush(_selectedAreaFill), p As New Pen(Color.FromArgb(255, _selectedAreaFill), 2)
                g.FillRectangle(b, r)
                g.DrawRectangle(p, r)
            End Using
        End Sub

        ''' <summary>Tiles of the whole zoom level under the view, scaled for a fractional zoom.</summary>
        Private Sub DrawTiles(g As Graphics)
            Dim level As Integer = CInt(Math.Floor(_zoom))
            Dim scale As Double = Math.Pow(2, _zoom - level)
            Dim tile As Double = MercatorProjection.TileSize * scale
            Dim n As Integer = 1 << Math.Max(0, Math.Min(level, 30))
            Dim cx, cy As Double
            MercatorProjection.FromLatLngToPixel(_position, _zoom, cx, cy)
            Dim left As Double = cx - ClientSize.Width / 2.0
            Dim top As Double = cy - ClientSize.Height / 2.0
            Dim gridPen As New Pen(ControlPaint.Light(_emptyTileColor), 1)
            For ty As Integer = CInt(Math.Floor(top / tile)) To CInt(Math.Floor((top + ClientSize.Height) / tile))
                If ty < 0 OrElse ty >= n Then Continue For
                For tx As Integer = CInt(Math.Floor(left / tile)) To CInt(Math.Floor((left + ClientSize.Width) / tile))
                    Dim r As New RectangleF(CSng(tx * tile - left), CSng(ty * tile - top), CSng(tile), CSng(tile))
                    Dim img = GetTile(level, ((tx Mod n) + n) Mod n, ty)
                    If img IsNot Nothing Then g.DrawImage(img, r)
                    If img Is Nothing OrElse ShowTileGridLines Then g.DrawRectangle(gridPen, r.X, r.Y, r.Width, r.Height)
                Next
            Next
            gridPen.Dispose()
        End Sub

        Private Function GetTile(z As Integer, x As Integer, y As Integer) As Image
            ' In ServerOnly mode this stub finds no tiles and draws only the empty grid, whereas
            ' GMap.NET in that mode downloads tiles from the provider's server. In the other two
            ' modes, only the local tile folder is read here.
            If GMaps.Instance.Mode = AccessMode.ServerOnly OrElse _provider Is Nothing Then Return Nothing
            Dim key = String.Format("{0}/{1}/{2}", z, x, y)
            Dim img As Image = Nothing
            If tiles.TryGetValue(key, img) Then Return img
            Dim file = Path.Combine(TileFolder(), _provider.Name, z.ToString(), x.ToString(), y & ".png")
            If IO.File.Exists(file) Then
                Try
                    Using s As New MemoryStream(IO.File.ReadAllBytes(file))
                        img = New Bitmap(s)
                    End Using
                Catch ex As Exception
                    img = Nothing
                End Try
            End If
            tiles(key) = img
            Return img
        End Function

        Private Shared Function TileFolder() As String
            Dim dir = Environment.GetEnvironmentVariable("GMAP_TILES")
            If String.IsNullOrEmpty(dir) Then dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MapTiles")
            Return dir
        End Function

        Private Sub ClearTiles()
            For Each img In tiles.Values
                If img IsNot Nothing Then img.Dispose()
            Next
            tiles.Clear()
        End Sub

        Private Function MarkerAt(pt As Point) As GMapMarker
            If Not MarkersEnabled Then Return Nothing
            For i = Overlays.Count - 1 To 0 Step -1
                Dim ms = Overlays(i).Markers
                For j = ms.Count - 1 To 0 Step -1
                    If ms(j).HitTest(ToLocal(ms(j).Position), pt) Then Return ms(j)
                Next
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            If e.Button = MouseButtons.Left AndAlso (ModifierKeys And Keys.Alt) = Keys.Alt Then
                selectFrom = e.Location
                selectTo = e.Location
            ElseIf e.Button = DragButton AndAlso CanDragMap Then
                dragFrom = e.Location
                dragCentre = _position
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If selectFrom.HasValue Then
                selectTo = e.Location
                Invalidate()
            ElseIf dragFrom.HasValue Then
                Dim cx, cy As Double
                MercatorProjection.FromLatLngToPixel(dragCentre, _zoom, cx, cy)
                Position = MercatorProjection.FromPixelToLatLng(cx - (e.X - dragFrom.Value.X), cy - (e.Y - dragFrom.Value.Y), _zoom)
            Else
                Dim m = MarkerAt(e.Location)
                If m IsNot hovered Then
                    hovered = m
                    Invalidate()
                End If
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If selectFrom.HasValue Then
                Dim s = selectFrom.Value
                selectFrom = Nothing
                SelectedArea = RectLatLng.FromCorners(FromLocalToLatLng(s.X, s.Y), FromLocalToLatLng(e.X, e.Y))
            ElseIf dragFrom.HasValue Then
                Dim moved = Math.Abs(e.X - dragFrom.Value.X) + Math.Abs(e.Y - dragFrom.Value.Y) > 2
                dragFrom = Nothing
                If Not moved Then ClickMarker(e)
            Else
                ClickMarker(e)
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Private Sub ClickMarker(e As MouseEventArgs)
            Dim m = MarkerAt(e.Location)
            If m IsNot Nothing Then RaiseEvent OnMarkerClick(m, e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If Not MouseWheelZoomEnabled Then Return
            ' Both mouse-position modes here move the view centre to the point under the cursor
            ' before zooming. GMap.NET does that only for MousePositionAndCenter; with
            ' MousePositionWithoutCenter it keeps the point under the cursor in place instead of
            ' centring it.
            If MouseWheelZoomType <> MouseWheelZoomType.ViewCenter Then Position = FromLocalToLatLng(e.X, e.Y)
            Zoom = _zoom + Math.Sign(e.Delta)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then ClearTiles()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
