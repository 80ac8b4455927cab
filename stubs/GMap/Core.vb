' Stand-in for the GMap.NET core types (GMap.NET is not served here): geographic points and
' rectangles, the access mode and the Web-Mercator projection the control draws with. No network.

''' <summary>A geographic point in degrees.</summary>
Public Structure PointLatLng
    Public Property Lat As Double
    Public Property Lng As Double

    Public Sub New(lat As Double, lng As Double)
        Me.Lat = lat
        Me.Lng = lng
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{{Lat={0}, Lng={1}}}", Lat, Lng)
    End Function
End Structure

''' <summary>A geographic rectangle in degrees: Lat/Lng is the top-left corner.</summary>
Public Structure RectLatLng
    Public Property Lat As Double
    Public Property Lng As Double
    Public Property WidthLng As Double
    Public Property HeightLat As Double

    Public Sub New(lat As Double, lng As Double, widthLng As Double, heightLat As Double)
        Me.Lat = lat
        Me.Lng = lng
        Me.WidthLng = widthLng
        Me.HeightLat = heightLat
    End Sub

    Public Shared ReadOnly Property Empty As RectLatLng
        Get
            Return New RectLatLng()
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return WidthLng <= 0 OrElse HeightLat <= 0
        End Get
    End Property

    Public ReadOnly Property Top As Double
        Get
            Return Lat
        End Get
    End Property

    Public ReadOnly Property Left As Double
        Get
            Return Lng
        End Get
    End Property

    Public ReadOnly Property Bottom As Double
        Get
            Return Lat - HeightLat
        End Get
    End Property

    Public ReadOnly Property Right As Double
        Get
            Return Lng + WidthLng
        End Get
    End Property

    ''' <summary>The rectangle spanned by two corners given in any order.</summary>
    Public Shared Function FromCorners(a As PointLatLng, b As PointLatLng) As RectLatLng
        Return New RectLatLng(Math.Max(a.Lat, b.Lat), Math.Min(a.Lng, b.Lng), Math.Abs(a.Lng - b.Lng), Math.Abs(a.Lat - b.Lat))
    End Function
End Structure

''' <summary>Where tiles come from. This stand-in has no server: only the local cache is read.</summary>
Public Enum AccessMode
    ServerOnly
    ServerAndCache
    CacheOnly
End Enum

Public Enum MouseWheelZoomType
    MousePositionAndCenter
    MousePositionWithoutCenter
    ViewCenter
End Enum

''' <summary>Process-wide map settings.</summary>
Public Class GMaps
    Public Shared ReadOnly Instance As New GMaps()
    Public Property Mode As AccessMode = AccessMode.ServerAndCache

    Private Sub New()
    End Sub
End Class

Namespace Projections
    ''' <summary>Spherical (Web) Mercator with 256-pixel tiles: zoom z spans 256·2^z pixels.</summary>
    Public Module MercatorProjection
        Public Const TileSize As Integer = 256
        Public Const MaxLatitude As Double = 85.05112878

        Public Function MapSize(zoom As Double) As Double
            Return TileSize * Math.Pow(2, zoom)
        End Function

        ''' <summary>World pixel of a point at a zoom (x east, y south, origin at 180°W / 85°N).</summary>
        Public Sub FromLatLngToPixel(p As PointLatLng, zoom As Double, ByRef x As Double, ByRef y As Double)
            Dim lat As Double = Math.Min(Math.Max(p.Lat, -MaxLatitude), MaxLatitude)
            Dim s As Double = Math.Sin(lat * Math.PI / 180)
            Dim size As Double = MapSize(zoom)
            x = (p.Lng + 180) / 360 * size
            y = (0.5 - Math.Log((1 + s) / (1 - s)) / (4 * Math.PI)) * size
        End Sub

        Public Function FromPixelToLatLng(x As Double, y As Double, zoom As Double) As PointLatLng
            Dim size As Double = MapSize(zoom)
            Dim lng As Double = x / size * 360 - 180
            Dim lat As Double = 90 - 360 * Math.Atan(Math.Exp((y / size - 0.5) * 2 * Math.PI)) / Math.PI
            Return New PointLatLng(lat, lng)
        End Function
    End Module
End Namespace
