' Stand-in for what the browser does with the map pages of 021_MappeInternet (googlemap.htm, bingmap.htm,
' googlemapdtm.htm, googlemap_draw.htm): their online map script cannot run here, so a page that holds an
' element with id "map" is drawn by this control as a plain map of its own view (Web Mercator, a lat/lon grid,
' the markers and shapes), and the page functions the forms call run natively on that view, each only when
' the page defines it:
'   moveToLL/zoomToLL(lat,lon,zoom), findAddress("lat, lon",zoom), placeMarker/placePushPin(lat,lon,name),
'   moveMarkerToLL(lat,lon), findElevationLL(lat,lon) -> 'altitude', updatePositionLabel(lat,lon) -> 'position',
'   addWMS/insertWMS/removeWMS (GetMap image of the view from the page's wmsUrl/wmsLayers),
'   ExportOverlays() -> 'listpolyline', 'listpolygon', 'listcircle', 'listrectangle' ("count|item|...|") and
'   'exportstatus' = "finish".
' The mouse: a click sets 'position' "lat;lon", 'pixel' "x;y", 'pixcenter' (from the centre) and 'altitude';
' dragging pans, the wheel zooms. On a page with 'listpolyline' a tool strip chooses what the mouse draws
' (line and polygon: clicks, finished by a double or right click; circle and rectangle: drag).
' Heights come from the function Elevation below (the same terrain as the map server stand-in's SRTM tiles).
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks

Namespace Microsoft.Web.WebView2.WinForms

    Partial Public Class WebView2

        Private Class Shape
            Public Kind As String
            Public Points As New List(Of PointD)
        End Class

        Private Structure PointD
            Public Lat, Lon As Double
            Public Sub New(lat As Double, lon As Double)
                Me.Lat = lat
                Me.Lon = lon
            End Sub
        End Structure

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private _map As Boolean
        Private _page As String = ""
        Private _lat, _lon As Double
        Private _mapZoom As Integer
        Private _click As PointD?
        Private _cross As PointD?
        Private ReadOnly _markers As New List(Of Tuple(Of PointD, String))
        Private ReadOnly _shapes As New List(Of Shape)
        Private _drawing As Shape
        Private _tool As String = ""
        Private _tools As ToolStrip
        Private _down As Point?
        Private _downCentre As PointF
        Private _dragging As Boolean
        Private _wms As Boolean
        Private _wmsImage As Image
        Private _wmsKey As String = ""

        ''' <summary>Terrain height in metres at lat/lon (degrees).</summary>
        Public Shared Function Elevation(lat As Double, lon As Double) As Double
            ' A fixed formula in latitude and longitude stands in for measured terrain, so heights
            ' always lie between 500 and 1500 m. Where a browser would take heights from an
            ' elevation service the page calls, this stub takes them from here.
            Return 1000 + 300 * Math.Sin(2 * Math.PI * lat) + 200 * Math.Cos(2 * Math.PI * lon)
        End Function

        Private Sub OpenMap(html As String)
            _page = html
            _map = Regex.IsMatch(html, "\bid\s*=\s*['""]map['""]", RegexOptions.IgnoreCase)
            _view.Visible = Not _map
            _markers.Clear() : _shapes.Clear() : _drawing = Nothing : _click = Nothing : _cross = Nothing
            _wms = False : _wmsImage = Nothing : _wmsKey = ""
            If _tools IsNot Nothing Then Controls.Remove(_tools) : _tools = Nothing
            If Not _map Then Return
            Dim v = Regex.Match(html, "startView\s*=\s*\{\s*lat:\s*([-\d.]+)\s*,\s*lng:\s*([-\d.]+)\s*,\s*zoom:\s*(\d+)")
            ' If the page has no startView, this stub falls back to fixed values: latitude 42.5,
            ' longitude 12.5 and zoom 6. In a browser, the page's own map script sets the start
            ' view and the control takes no part in it.
            _lat = If(v.Success, Double.Parse(v.Groups(1).Value, Inv), 42.5)
            _lon = If(v.Success, Double.Parse(v.Groups(2).Value, Inv), 12.5)
            _mapZoom = If(v.Success, Integer.Parse(v.Groups(3).Value), 6)
            _tool = ""
            If _elements.ContainsKey("listpolyline") Then
                ' The real WebView2 control adds no WinForms controls of its own. This stub docks
                ' a tool strip at the top of the control whenever the page holds a 'listpolyline'
                ' element.
                _tools = New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
                For Each t In {"", "polyline", "polygon", "circle", "rectangle"}
                    Dim b As New ToolStripButton(If(t = "", "pan", t)) With {.Tag = t, .Checked = (t = "")}
                    AddHandler b.Click, Sub(s, e)
                                            _tool = CStr(CType(s, ToolStripItem).Tag)
                                            _drawing = Nothing
                                            For Each o As ToolStripButton In _tools.Items
                                                o.Checked = (o Is s)
                                            Next
                                        End Sub
                    _tools.Items.Add(b)
                Next
                Controls.Add(_tools)
            End If
            ViewChanged()
        End Sub

#Region "View"
        Private Function WorldSize() As Double
            Return 256 * 2 ^ _mapZoom
        End Function

        Private Function WorldX(lon As Double) As Double
            Return (lon + 180) / 360 * WorldSize()
        End Function

        Private Function WorldY(lat As Double) As Double
            Dim s = Math.Sin(lat * Math.PI / 180)
            Return (0.5 - Math.Log((1 + s) / (1 - s)) / (4 * Math.PI)) * WorldSize()
        End Function

        Private Function ToPixel(p As PointD) As PointF
            Return New PointF(CSng(WorldX(p.Lon) - WorldX(_lon) + Width / 2), CSng(WorldY(p.Lat) - WorldY(_lat) + Height / 2))
        End Function

        Private Function ToLatLon(x As Double, y As Double) As PointD
            Dim wx = x - Width / 2 + WorldX(_lon), wy = y - Height / 2 + WorldY(_lat)
            Return New PointD(Math.Atan(Math.Sinh(Math.PI * (1 - 2 * wy / WorldSize()))) * 180 / Math.PI, wx / WorldSize() * 360 - 180)
        End Function

        Private Shared Function Num(v As Double) As String
            Return v.ToString("R", Inv)
        End Function

        Private Sub SetElement(id As String, value As String)
            If _elements.ContainsKey(id) Then _elements(id) = value
        End Sub

        ''' <summary>What the page's map does when its view changes: the bounds labels follow, the map is redrawn.</summary>
        Private Sub ViewChanged()
            Dim ne = ToLatLon(Width, 0), sw = ToLatLon(0, Height)
            SetElement("boundsne", Num(ne.Lat) & ";" & Num(ne.Lon))
            SetElement("boundssw", Num(sw.Lat) & ";" & Num(sw.Lon))
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            If _map Then ViewChanged()
        End Sub
#End Region

#Region "Page functions"
        ''' <summary>
        ''' The real ExecuteScriptAsync runs any JavaScript. Here, only a script that is a single
        ''' call of a function declared in the page's text, and handled by the Select below, has any
        ''' effect. Any other script, and any call whose arguments fail to parse or are too few, is
        ''' silently ignored.
        ''' </summary>
        Private Sub RunPageFunction(script As String)
            If Not _map Then Return
            Dim m = Regex.Match(script, "^\s*([A-Za-z_]\w*)\s*\((.*)\)\s*;?\s*$", RegexOptions.Singleline)
            If Not m.Success OrElse Not Regex.IsMatch(_page, "function\s+" & m.Groups(1).Value & "\s*\(") Then Return
            Dim a As New List(Of String)
            For Each g As Match In Regex.Matches(m.Groups(2).Value, "'((?:\\.|[^'\\])*)'|""((?:\\.|[^""\\])*)""|([^,\s][^,]*)")
                Dim v = If(g.Groups(1).Success, g.Groups(1).Value, If(g.Groups(2).Success, g.Groups(2).Value, g.Groups(3).Value.Trim()))
                a.Add(Regex.Replace(v, "\\(.)", "$1"))
            Next
            Dim n = Function(i As Integer) Double.Parse(a(i).Trim(), Inv)
            Try
                Select Case m.Groups(1).Value
                    Case "moveToLL", "zoomToLL"
                        _lat = n(0) : _lon = n(1)
                        If a.Count > 2 Then _mapZoom = Math.Max(1, Math.Min(21, CInt(n(2))))
                        ViewChanged()
                    Case "findAddress"
                        ' Only coordinates are found here: no geocoding service can be reached.
                        Dim c = Regex.Match(a(0), "^\s*([-+]?\d+(?:\.\d+)?)\s*[,;\s]\s*([-+]?\d+(?:\.\d+)?)\s*$")
                        If c.Success Then
                            _lat = Double.Parse(c.Groups(1).Value, Inv) : _lon = Double.Parse(c.Groups(2).Value, Inv)
                            If a.Count > 1 Then _mapZoom = CInt(n(1))
                            ViewChanged()
                        End If
                    Case "placeMarker", "placePushPin"
                        _markers.Add(Tuple.Create(New PointD(n(0), n(1)), If(a.Count > 2, a(2), "")))
                    Case "moveMarkerToLL"
                        _cross = New PointD(n(0), n(1))
                    Case "findElevationLL"
                        SetElement("altitude", Num(Elevation(n(0), n(1))))
                    Case "updatePositionLabel"
                        SetElement("position", a(0) & ";" & a(1))
                    Case "addWMS", "insertWMS"
                        _wms = True
                    Case "removeWMS"
                        _wms = False : _wmsImage = Nothing : _wmsKey = ""
                    Case "ExportOverlays"
                        For Each k In {"polyline", "polygon", "circle", "rectangle"}
                            Dim items = _shapes.Where(Function(s) s.Kind = k).ToList()
                            SetElement("list" & k, items.Count & "|" & String.Concat(items.Select(Function(s) ShapeText(s) & "|")))
                        Next
                        SetElement("exportstatus", "finish")
                End Select
            Catch ex As FormatException
            Catch ex As ArgumentOutOfRangeException
            End Try
            Invalidate()
        End Sub

        ''' <summary>Vertices "lat,lon;lat,lon;..."; a circle is "lat,lon;radius in metres"; a rectangle its NE and SW corners.</summary>
        Private Shared Function ShapeText(s As Shape) As String
            Dim p = s.Points
            Select Case s.Kind
                Case "circle"
                    Return Num(p(0).Lat) & "," & Num(p(0).Lon) & ";" & Num(Distance(p(0), p(1)))
                Case "rectangle"
                    Return Num(Math.Max(p(0).Lat, p(1).Lat)) & "," & Num(Math.Max(p(0).Lon, p(1).Lon)) & ";" &
                           Num(Math.Min(p(0).Lat, p(1).Lat)) & "," & Num(Math.Min(p(0).Lon, p(1).Lon))
                Case Else
                    Return String.Join(";", p.Select(Function(q) Num(q.Lat) & "," & Num(q.Lon)))
            End Select
        End Function

        ''' <summary>Great-circle distance in metres (sphere of 6378137 m, as the map libraries use).</summary>
        Private Shared Function Distance(a As PointD, b As PointD) As Double
            Dim r = Math.PI / 180
            Dim h = Math.Sin((b.Lat - a.Lat) * r / 2) ^ 2 + Math.Cos(a.Lat * r) * Math.Cos(b.Lat * r) * Math.Sin((b.Lon - a.Lon) * r / 2) ^ 2
            Return 2 * 6378137 * Math.Asin(Math.Sqrt(h))
        End Function
#End Region

#Region "Mouse"
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If Not _map OrElse e.Button <> MouseButtons.Left Then Return
            Focus()
            _down = e.Location : _dragging = False
            _downCentre = New PointF(CSng(WorldX(_lon)), CSng(WorldY(_lat)))
            If _tool = "circle" OrElse _tool = "rectangle" Then
                _drawing = New Shape With {.Kind = _tool}
                _drawing.Points.Add(ToLatLon(e.X, e.Y)) : _drawing.Points.Add(ToLatLon(e.X, e.Y))
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not _map OrElse Not _down.HasValue Then Return
            If _tool = "" Then
                Dim dx = e.X - _down.Value.X, dy = e.Y - _down.Value.Y
                If Math.Abs(dx) + Math.Abs(dy) > 3 Then _dragging = True
                If _dragging Then
                    Dim wx = _downCentre.X - dx, wy = _downCentre.Y - dy
                    _lon = wx / WorldSize() * 360 - 180
                    _lat = Math.Atan(Math.Sinh(Math.PI * (1 - 2 * wy / WorldSize()))) * 180 / Math.PI
                    ViewChanged()
                End If
            ElseIf _drawing IsNot Nothing AndAlso (_tool = "circle" OrElse _tool = "rectangle") Then
                _drawing.Points(1) = ToLatLon(e.X, e.Y)
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If Not _map Then Return
            Dim p = ToLatLon(e.X, e.Y)
            If e.Button = MouseButtons.Right Then
                FinishDrawing()
            ElseIf e.Button = MouseButtons.Left AndAlso _down.HasValue Then
                Select Case _tool
                    Case ""
                        If Not _dragging Then
                            _click = p
                            SetElement("position", Num(p.Lat) & ";" & Num(p.Lon))
                            SetElement("pixel", e.X & ";" & e.Y)
                            SetElement("pixcenter", (e.X - Width \ 2) & ";" & (e.Y - Height \ 2))
                            SetElement("altitude", Num(Elevation(p.Lat, p.Lon)))
                        End If
                    Case "circle", "rectangle"
                        If _drawing IsNot Nothing Then
                            _drawing.Points(1) = p
                            If e.Location <> _down.Value Then _shapes.Add(_drawing)
                            _drawing = Nothing
                        End If
                    Case Else
                        If _drawing Is Nothing Then _drawing = New Shape With {.Kind = _tool}
                        _drawing.Points.Add(p)
                End Select
            End If
            _down = Nothing
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            If _map Then FinishDrawing()
        End Sub

        Private Sub FinishDrawing()
            If _drawing Is Nothing OrElse (_drawing.Kind <> "polyline" AndAlso _drawing.Kind <> "polygon") Then Return
            Dim p = _drawing.Points
            ' The double click's second press added the same vertex again.
            If p.Count > 1 AndAlso p(p.Count - 1).Equals(p(p.Count - 2)) Then p.RemoveAt(p.Count - 1)
            If p.Count >= If(_drawing.Kind = "polygon", 3, 2) Then _shapes.Add(_drawing)
            _drawing = Nothing
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            ' The wheel goes to the focused control: the map takes it while the mouse is over it, as a browser page does.
            If _map Then Focus()
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If Not _map Then Return
            ' A browser leaves wheel handling to the page's script. Here, each wheel event moves
            ' the zoom by exactly one level, whatever the size of Delta, and keeps it between 1
            ' and 21.
            _mapZoom = Math.Max(1, Math.Min(21, _mapZoom + Math.Sign(e.Delta)))
            ViewChanged()
        End Sub
#End Region

#Region "Drawing"
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Not _map Then
                MyBase.OnPaint(e)
                Return
            End If
            Dim g = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.Clear(Color.FromArgb(236, 234, 226))
            If _wms Then DrawWms(g)
            ' Grid: the smallest 1-2-5 step at least 90 px apart.
            Dim ppd = WorldSize() / 360, stp = 10.0
            For Each e10 In Enumerable.Range(-7, 8)
                Dim found = False
                For Each f In {1, 2, 5}
                    If f * 10.0 ^ e10 * ppd >= 90 Then stp = f * 10.0 ^ e10 : found = True : Exit For
                Next
                If found Then Exit For
            Next
            Dim dec = Math.Max(0, CInt(Math.Ceiling(-Math.Log10(stp))))
            Dim ne = ToLatLon(Width, 0), sw = ToLatLon(0, Height)
            Using pen As New Pen(Color.FromArgb(170, 170, 160)), br As New SolidBrush(Color.DimGray)
                For lon = Math.Floor(sw.Lon / stp) * stp To ne.Lon Step stp
                    Dim x = ToPixel(New PointD(_lat, lon)).X
                    g.DrawLine(pen, x, 0, x, Height)
                    g.DrawString(lon.ToString("F" & dec, Inv), Font, br, x + 2, Height - 16)
                Next
                For lat = Math.Floor(sw.Lat / stp) * stp To ne.Lat Step stp
                    Dim y = ToPixel(New PointD(lat, _lon)).Y
                    g.DrawLine(pen, 0, y, Width, y)
                    g.DrawString(lat.ToString("F" & dec, Inv), Font, br, 2, y - 14)
                Next
            End Using
            Using pen As New Pen(Color.RoyalBlue, 2), fill As New SolidBrush(Color.FromArgb(50, Color.RoyalBlue))
                For Each s In _shapes.Concat(If(_drawing Is Nothing, New Shape() {}, {_drawing}))
                    Dim pts = s.Points.Select(Function(q) ToPixel(q)).ToArray()
                    Select Case s.Kind
                        Case "polyline"
                            If pts.Length > 1 Then g.DrawLines(pen, pts)
                        Case "polygon"
                            If pts.Length > 2 Then
                                g.FillPolygon(fill, pts) : g.DrawPolygon(pen, pts)
                            ElseIf pts.Length = 2 Then
                                g.DrawLines(pen, pts)
                            End If
                        Case "circle"
                            Dim r = CSng(Math.Sqrt((pts(1).X - pts(0).X) ^ 2 + (pts(1).Y - pts(0).Y) ^ 2))
                            g.FillEllipse(fill, pts(0).X - r, pts(0).Y - r, 2 * r, 2 * r) : g.DrawEllipse(pen, pts(0).X - r, pts(0).Y - r, 2 * r, 2 * r)
                        Case "rectangle"
                            Dim rc = RectangleF.FromLTRB(Math.Min(pts(0).X, pts(1).X), Math.Min(pts(0).Y, pts(1).Y), Math.Max(pts(0).X, pts(1).X), Math.Max(pts(0).Y, pts(1).Y))
                            g.FillRectangle(fill, rc) : g.DrawRectangle(pen, rc.X, rc.Y, rc.Width, rc.Height)
                    End Select
                Next
            End Using
            For Each mk In _markers
                Dim q = ToPixel(mk.Item1)
                g.FillEllipse(Brushes.Red, q.X - 5, q.Y - 5, 10, 10)
                g.DrawString(mk.Item2, Font, Brushes.DarkRed, q.X + 6, q.Y - 16)
            Next
            If _click.HasValue Then
                Dim q = ToPixel(_click.Value)
                g.DrawEllipse(Pens.OrangeRed, q.X - 7, q.Y - 7, 14, 14)
            End If
            If _cross.HasValue Then
                Dim q = ToPixel(_cross.Value)
                g.DrawLine(Pens.Black, q.X - 10, q.Y, q.X + 10, q.Y) : g.DrawLine(Pens.Black, q.X, q.Y - 10, q.X, q.Y + 10)
            End If
            Dim status = "zoom " & _mapZoom & "  " & _lat.ToString("F6", Inv) & ", " & _lon.ToString("F6", Inv)
            Dim sz = g.MeasureString(status, Font)
            g.FillRectangle(Brushes.White, Width - sz.Width - 4, 0, sz.Width + 4, sz.Height)
            g.DrawString(status, Font, Brushes.Black, Width - sz.Width - 2, 0)
        End Sub

        ''' <summary>The page's WMS layer for the view (GetMap, EPSG:4326), fetched once per view in the background.</summary>
        Private Sub DrawWms(g As Graphics)
            Dim url = Regex.Match(_page, "wmsUrl\s*=\s*['""]([^'""]+)['""]").Groups(1).Value
            Dim layers = Regex.Match(_page, "wmsLayers\s*=\s*['""]([^'""]+)['""]").Groups(1).Value
            If url = "" OrElse Width < 1 OrElse Height < 1 Then Return
            Dim ne = ToLatLon(Width, 0), sw = ToLatLon(0, Height)
            Dim key = url & "?SERVICE=WMS&VERSION=1.3.0&REQUEST=GetMap&LAYERS=" & layers & "&STYLES=&CRS=EPSG:4326&BBOX=" &
                      Num(sw.Lat) & "," & Num(sw.Lon) & "," & Num(ne.Lat) & "," & Num(ne.Lon) & "&WIDTH=" & Width & "&HEIGHT=" & Height & "&FORMAT=image/png&TRANSPARENT=TRUE"
            If key <> _wmsKey Then
                _wmsKey = key : _wmsImage = Nothing
                Task.Run(Sub()
                             Try
                                 Using wc As New Net.WebClient()
                                     Dim img = Image.FromStream(New IO.MemoryStream(wc.DownloadData(key)))
                                     If IsHandleCreated Then BeginInvoke(Sub()
                                                                             If _wmsKey = key Then _wmsImage = img : Invalidate()
                                                                         End Sub)
                                 End Using
                             Catch ex As Exception
                             End Try
                         End Sub)
            End If
            If _wmsImage IsNot Nothing Then g.DrawImage(_wmsImage, 0, 0, Width, Height)
        End Sub
#End Region

    End Class

End Namespace
