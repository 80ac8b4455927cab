' Stand-in for the MapWinGIS ActiveX map control (AxMapWinGIS.AxMap): a managed control that draws its shapefile
' and image layers and navigates (zoom in/out on a click, pan by dragging, zoom to all layers, measure by clicks).
' Tiles (TileProvider) are not fetched: no network here. Only the members that gis_exe calls.
Imports System.ComponentModel
Imports MapWinGIS

Namespace AxMapWinGIS

    Public Class _DMapEvents_MouseMoveEvent
        Public button As Short
        Public shift As Short
        Public x As Integer
        Public y As Integer

        Public Sub New(ByVal button As Short, ByVal shift As Short, ByVal x As Integer, ByVal y As Integer)
            Me.button = button : Me.shift = shift : Me.x = x : Me.y = y
        End Sub
    End Class

    Public Class AxMap
        Inherits UserControl
        Implements ISupportInitialize

        Private Class Strato
            Public Oggetto As Object
            Public Visibile As Boolean
            Public Colore As Color
        End Class

        Private Shared ReadOnly Tavolozza As Color() = {Color.Blue, Color.Red, Color.Green, Color.Magenta, Color.DarkOrange, Color.Teal, Color.Brown, Color.Purple}
        Private ReadOnly Strati As New SortedDictionary(Of Integer, Strato)
        Private ProssimoHandle As Integer
        ' The view: map point at the control's centre and map units a pixel.
        Private CentroX, CentroY As Double
        Private Scala As Double = 1
        Private Trascina As System.Drawing.Point?
        Private ReadOnly Misura As New List(Of Tuple(Of Double, Double))

        Public Event MouseMoveEvent(ByVal sender As Object, ByVal e As _DMapEvents_MouseMoveEvent)

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState As AxHost.State
        Public Property SendMouseMove As Boolean
        Public Property CursorMode As tkCursorMode = tkCursorMode.cmZoomIn
        Public Property TileProvider As tkTileProvider = tkTileProvider.OpenStreetMap

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Adds an opened Shapefile or Image; the first layer of an empty map sets the view.</summary>
        Public Function AddLayer(ByVal obj As Object, ByVal visible As Boolean) As Integer
            Dim aperto = (TypeOf obj Is Shapefile AndAlso CType(obj, Shapefile).Filename IsNot Nothing) OrElse
                         (TypeOf obj Is MapWinGIS.Image AndAlso CType(obj, MapWinGIS.Image).Bitmap IsNot Nothing)
            If Not aperto Then Return -1
            Dim vuota = Strati.Count = 0
            Strati(ProssimoHandle) = New Strato With {.Oggetto = obj, .Visibile = visible, .Colore = Tavolozza(ProssimoHandle Mod Tavolozza.Length)}
            ProssimoHandle += 1
            If vuota Then ZoomToMaxExtents() Else Invalidate()
            Return ProssimoHandle - 1
        End Function

        Public Sub RemoveLayer(ByVal handle As Integer)
            Strati.Remove(handle)
            Invalidate()
        End Sub

        Public Sub RemoveAllLayers()
            Strati.Clear()
            Misura.Clear()
            Invalidate()
        End Sub

        Public ReadOnly Property Shapefile(ByVal handle As Integer) As MapWinGIS.Shapefile
            Get
                Return If(Strati.ContainsKey(handle), TryCast(Strati(handle).Oggetto, MapWinGIS.Shapefile), Nothing)
            End Get
        End Property

        Public ReadOnly Property LayerName(ByVal handle As Integer) As String
            Get
                Dim o = Strati(handle).Oggetto
                Return IO.Path.GetFileName(If(TypeOf o Is Shapefile, CType(o, Shapefile).Filename, CType(o, MapWinGIS.Image).Filename))
            End Get
        End Property

        Public Property LayerVisible(ByVal handle As Integer) As Boolean
            Get
                Return Strati.ContainsKey(handle) AndAlso Strati(handle).Visibile
            End Get
            Set(ByVal value As Boolean)
                If Strati.ContainsKey(handle) Then Strati(handle).Visibile = value
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property ShapeLayerLineColor(ByVal handle As Integer) As Color
            Get
                Return Strati(handle).Colore
            End Get
        End Property

        Public Sub PixelToProj(ByVal x As Double, ByVal y As Double, ByRef projX As Double, ByRef projY As Double)
            projX = CentroX + (x - Width / 2) * Scala
            projY = CentroY + (Height / 2 - y) * Scala
        End Sub

        Private Function ProjToPixel(ByVal x As Double, ByVal y As Double) As PointF
            Return New PointF(CSng(Width / 2 + (x - CentroX) / Scala), CSng(Height / 2 - (y - CentroY) / Scala))
        End Function

        ''' <summary>Fits every layer in the view.</summary>
        Public Sub ZoomToMaxExtents()
            If Strati.Count = 0 Then Return
            Dim tutto = Strati.Values.Select(Function(s) If(TypeOf s.Oggetto Is Shapefile, CType(s.Oggetto, Shapefile).Extents, CType(s.Oggetto, MapWinGIS.Image).Extents)).
                Aggregate(Function(a, b) a.Unione(b))
            CentroX = (tutto.MinX + tutto.MaxX) / 2
            CentroY = (tutto.MinY + tutto.MaxY) / 2
            Scala = 1.05 * Math.Max((tutto.MaxX - tutto.MinX) / Math.Max(Width, 1), (tutto.MaxY - tutto.MinY) / Math.Max(Height, 1))
            If Scala <= 0 Then Scala = 1
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim px, py As Double
            PixelToProj(e.X, e.Y, px, py)
            Select Case CursorMode
                Case tkCursorMode.cmZoomIn, tkCursorMode.cmZoomOut
                    ' The clicked point becomes the centre, at twice (or half) the detail.
                    CentroX = px : CentroY = py
                    Scala = If(CursorMode = tkCursorMode.cmZoomIn, Scala / 2, Scala * 2)
                    Invalidate()
                Case tkCursorMode.cmPan
                    Trascina = e.Location
                Case tkCursorMode.cmMeasure
                    If e.Button = MouseButtons.Right Then Misura.Clear() Else Misura.Add(Tuple.Create(px, py))
                    Invalidate()
            End Select
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Trascina.HasValue Then
                CentroX -= (e.X - Trascina.Value.X) * Scala
                CentroY += (e.Y - Trascina.Value.Y) * Scala
                Trascina = e.Location
                Invalidate()
            End If
            If SendMouseMove Then
                RaiseEvent MouseMoveEvent(Me, New _DMapEvents_MouseMoveEvent(CShort(If(e.Button = MouseButtons.Left, 1, If(e.Button = MouseButtons.Right, 2, 0))), CShort(ModifierKeys >> 16), e.X, e.Y))
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Trascina = Nothing
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            MyBase.OnMouseEnter(e)
            Cursor = If(CursorMode = tkCursorMode.cmPan, Cursors.Hand, If(CursorMode = tkCursorMode.cmNone, Cursors.Default, Cursors.Cross))
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            For Each s In Strati.Values.Where(Function(x) x.Visibile)
                If TypeOf s.Oggetto Is MapWinGIS.Image Then
                    Dim img = CType(s.Oggetto, MapWinGIS.Image), r = img.Extents
                    Dim a = ProjToPixel(r.MinX, r.MaxY), b = ProjToPixel(r.MaxX, r.MinY)
                    g.DrawImage(img.Bitmap, New RectangleF(a.X, a.Y, b.X - a.X, b.Y - a.Y))
                Else
                    DisegnaShapefile(g, CType(s.Oggetto, Shapefile), s.Colore)
                End If
            Next
            If Misura.Count > 0 Then
                Dim pix = Misura.Select(Function(p) ProjToPixel(p.Item1, p.Item2)).ToArray
                Dim lung As Double = 0
                For i = 1 To Misura.Count - 1
                    lung += Math.Sqrt((Misura(i).Item1 - Misura(i - 1).Item1) ^ 2 + (Misura(i).Item2 - Misura(i - 1).Item2) ^ 2)
                Next
                If pix.Length > 1 Then g.DrawLines(Pens.Black, pix)
                g.DrawString(lung.ToString("0.000"), Font, Brushes.Black, 4, 4)
            End If
        End Sub

        Private Sub DisegnaShapefile(ByVal g As Graphics, ByVal sf As Shapefile, ByVal colore As Color)
            Using penna As New Pen(colore), pennello As New SolidBrush(colore)
                For n = 0 To sf.NumShapes - 1
                    Dim sh = sf.Shape(n), inizio = 0
                    For parte = 0 To sh.NumParts - 1
                        Dim fine = sh.EndOfPart(parte)
                        Dim pix = Enumerable.Range(inizio, fine - inizio + 1).Select(Function(k) ProjToPixel(sh.Point(k).x, sh.Point(k).y)).ToArray
                        If pix.Length > 1 Then
                            g.DrawLines(penna, pix)
                        Else
                            g.FillRectangle(pennello, pix(0).X - 2, pix(0).Y - 2, 5, 5)
                        End If
                        inizio = fine + 1
                    Next
                Next
            End Using
        End Sub
    End Class

End Namespace
