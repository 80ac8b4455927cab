' Stand-in for the MapWinGIS ActiveX library (its COM types), which cannot run here: shapefiles read with
' NetTopologySuite.IO.Esri.Shapefile, rasters read and written with System.Drawing and their world files.
' Only the members that gis_exe calls.
Imports System.Globalization
Imports System.IO
Imports NetTopologySuite.Geometries

Namespace MapWinGIS

    Public Enum tkCursorMode
        cmZoomIn = 0
        cmZoomOut = 1
        cmPan = 2
        cmMeasure = 5
        cmNone = 6
    End Enum

    Public Enum tkTileProvider
        OpenStreetMap = 0
        BingSatellite = 2
        GoogleSatellite = 5
        ProviderNone = -1
    End Enum

    ''' <summary>The shape types, with the codes of the Esri shapefile format.</summary>
    Public Enum ShpfileType
        SHP_NULLSHAPE = 0
        SHP_POINT = 1
        SHP_POLYLINE = 3
        SHP_POLYGON = 5
        SHP_MULTIPOINT = 8
        SHP_POINTZ = 11
        SHP_POLYLINEZ = 13
        SHP_POLYGONZ = 15
        SHP_MULTIPOINTZ = 18
        SHP_POINTM = 21
        SHP_POLYLINEM = 23
        SHP_POLYGONM = 25
        SHP_MULTIPOINTM = 28
    End Enum

    Public Enum ImageType
        USE_FILE_EXTENSION = -1
    End Enum

    Public Class Point
        Public Property x As Double
        Public Property y As Double
        Public Property Z As Double
    End Class

    ''' <summary>One record: its points in file order, parts given by the index of each part's last point.</summary>
    Public Class Shape
        Private ReadOnly Punti As New List(Of MapWinGIS.Point)
        Private ReadOnly FiniParti As New List(Of Integer)

        Public Property ShapeType As ShpfileType

        Friend Sub New(ByVal tipo As ShpfileType, ByVal geom As Geometry)
            ShapeType = tipo
            If geom Is Nothing Then Return
            For n = 0 To geom.NumGeometries - 1
                Dim g = geom.GetGeometryN(n)
                If TypeOf g Is Polygon Then
                    Dim pol = CType(g, Polygon)
                    AggiungiParte(pol.ExteriorRing.Coordinates)
                    For Each anello In pol.InteriorRings
                        AggiungiParte(anello.Coordinates)
                    Next
                Else
                    AggiungiParte(g.Coordinates)
                End If
            Next
        End Sub

        Private Sub AggiungiParte(ByVal coords As Coordinate())
            If coords.Length = 0 Then Return
            For Each c In coords
                Punti.Add(New MapWinGIS.Point With {.x = c.X, .y = c.Y, .Z = If(Double.IsNaN(c.Z), 0, c.Z)})
            Next
            FiniParti.Add(Punti.Count - 1)
        End Sub

        Public ReadOnly Property numPoints As Integer
            Get
                Return Punti.Count
            End Get
        End Property

        Public ReadOnly Property NumParts As Integer
            Get
                Return FiniParti.Count
            End Get
        End Property

        ''' <summary>Index of the last point of the part, or -1 for a part that does not exist.</summary>
        Public Function EndOfPart(ByVal part As Integer) As Integer
            If part < 0 OrElse part >= FiniParti.Count Then Return -1
            Return FiniParti(part)
        End Function

        Public ReadOnly Property Point(ByVal index As Integer) As MapWinGIS.Point
            Get
                Return Punti(index)
            End Get
        End Property

        Friend ReadOnly Property Punto As List(Of MapWinGIS.Point)
            Get
                Return Punti
            End Get
        End Property

        ''' <summary>Centre of the bounding box.</summary>
        Public ReadOnly Property Center As MapWinGIS.Point
            Get
                If Punti.Count = 0 Then Return New MapWinGIS.Point
                Return New MapWinGIS.Point With {.x = (Punti.Min(Function(p) p.x) + Punti.Max(Function(p) p.x)) / 2,
                                                 .y = (Punti.Min(Function(p) p.y) + Punti.Max(Function(p) p.y)) / 2}
            End Get
        End Property
    End Class

    Public Class Shapefile
        Private ReadOnly Forme As New List(Of Shape)
        Friend Property Filename As String
        Friend Property Extents As RectangleD

        Public Property FastMode As Boolean

        Public Function Open(ByVal path As String) As Boolean
            Forme.Clear()
            Filename = Nothing
            Try
                Dim tipo = CType(CInt(NetTopologySuite.IO.Esri.Shapefile.GetShapeType(path)), ShpfileType)
                For Each g In NetTopologySuite.IO.Esri.Shapefile.ReadAllGeometries(path)
                    Forme.Add(New Shape(tipo, g))
                Next
            Catch ex As Exception
                Forme.Clear()
                Return False
            End Try
            Filename = path
            Extents = RectangleD.Da(Forme.SelectMany(Function(s) s.Punto))
            Return True
        End Function

        Public ReadOnly Property NumShapes As Integer
            Get
                Return Forme.Count
            End Get
        End Property

        Public ReadOnly Property Shape(ByVal index As Integer) As MapWinGIS.Shape
            Get
                Return Forme(index)
            End Get
        End Property
    End Class

    ''' <summary>A raster placed by its world file (without one, one unit a pixel, lower-left corner at 0,0).</summary>
    Public Class Image
        Friend Property Bitmap As Bitmap
        Friend Property Filename As String
        ''' <summary>Upper-left corner of the upper-left pixel.</summary>
        Friend Property OriginX As Double
        Friend Property OriginY As Double

        Public Property dX As Double
        Public Property dY As Double

        Public ReadOnly Property Width As Integer
            Get
                Return If(Bitmap Is Nothing, 0, Bitmap.Width)
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return If(Bitmap Is Nothing, 0, Bitmap.Height)
            End Get
        End Property

        Friend ReadOnly Property Extents As RectangleD
            Get
                Return New RectangleD(OriginX, OriginY - Height * dY, OriginX + Width * dX, OriginY)
            End Get
        End Property

        Private Shared ReadOnly Formati As New Dictionary(Of String, Imaging.ImageFormat) From {
            {".bmp", Imaging.ImageFormat.Bmp}, {".jpg", Imaging.ImageFormat.Jpeg}, {".jpeg", Imaging.ImageFormat.Jpeg},
            {".png", Imaging.ImageFormat.Png}, {".gif", Imaging.ImageFormat.Gif}, {".tif", Imaging.ImageFormat.Tiff},
            {".tiff", Imaging.ImageFormat.Tiff}}

        ''' <summary>World file name: first and last letter of the extension and "w" (foto.jpg -> foto.jgw).</summary>
        Private Shared Function WorldFile(ByVal path As String) As String
            Dim ext = IO.Path.GetExtension(path)
            Return IO.Path.ChangeExtension(path, ext.Substring(0, 2) & ext.Substring(ext.Length - 1) & "w")
        End Function

        Public Function Open(ByVal path As String, Optional ByVal type As ImageType = ImageType.USE_FILE_EXTENSION,
                             Optional ByVal inRam As Boolean = False, Optional ByVal callback As Object = Nothing) As Boolean
            Close()
            If Not Formati.ContainsKey(IO.Path.GetExtension(path).ToLowerInvariant) OrElse Not File.Exists(path) Then Return False
            Try
                Using fs = File.OpenRead(path), img = System.Drawing.Image.FromStream(fs)
                    Bitmap = New Bitmap(img)
                End Using
            Catch ex As Exception
                Return False
            End Try
            Filename = path
            dX = 1 : dY = 1 : OriginX = 0 : OriginY = Height
            Dim wf = WorldFile(path)
            If Not File.Exists(wf) Then wf = IO.Path.ChangeExtension(path, ".wld")
            If File.Exists(wf) Then
                ' Lines: pixel width, two rotations, minus pixel height, centre of the upper-left pixel.
                Dim v = File.ReadAllLines(wf).Where(Function(r) r.Trim <> "").Select(Function(r) Double.Parse(r.Trim, CultureInfo.InvariantCulture)).ToArray
                dX = v(0) : dY = -v(3)
                OriginX = v(4) - dX / 2 : OriginY = v(5) + dY / 2
            End If
            Return True
        End Function

        Public Function Save(ByVal path As String, Optional ByVal writeWorldFile As Boolean = False, Optional ByVal type As ImageType = ImageType.USE_FILE_EXTENSION,
                             Optional ByVal callback As Object = Nothing) As Boolean
            Dim ext = IO.Path.GetExtension(path).ToLowerInvariant
            If Bitmap Is Nothing OrElse Not Formati.ContainsKey(ext) Then Return False
            Try
                Bitmap.Save(path, Formati(ext))
                If writeWorldFile Then
                    File.WriteAllLines(WorldFile(path), {dX, 0.0, 0.0, -dY, OriginX + dX / 2, OriginY - dY / 2}.Select(Function(n) n.ToString("R", CultureInfo.InvariantCulture)))
                End If
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public Sub Close()
            If Bitmap IsNot Nothing Then Bitmap.Dispose()
            Bitmap = Nothing
            Filename = Nothing
        End Sub
    End Class

    ''' <summary>An extent in map units.</summary>
    Friend Structure RectangleD
        Public MinX, MinY, MaxX, MaxY As Double

        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            MinX = x1 : MinY = y1 : MaxX = x2 : MaxY = y2
        End Sub

        Friend Shared Function Da(ByVal punti As IEnumerable(Of MapWinGIS.Point)) As RectangleD
            If Not punti.Any Then Return New RectangleD(0, 0, 0, 0)
            Return New RectangleD(punti.Min(Function(p) p.x), punti.Min(Function(p) p.y), punti.Max(Function(p) p.x), punti.Max(Function(p) p.y))
        End Function

        Friend Function Unione(ByVal r As RectangleD) As RectangleD
            Return New RectangleD(Math.Min(MinX, r.MinX), Math.Min(MinY, r.MinY), Math.Max(MaxX, r.MaxX), Math.Max(MaxY, r.MaxY))
        End Function
    End Structure

End Namespace
