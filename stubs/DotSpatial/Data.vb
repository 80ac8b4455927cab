' Stand-in for DotSpatial.Data (the DotSpatial libraries are not served): only the members that
' 005_ShapeFile's ReadWriteShape calls. Shapefiles are read and written with NetTopologySuite.IO.Esri.Shapefile;
' the attributes live in a DataTable with one row per feature, as the callers expect.
Imports System.IO
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers
Imports DotSpatial.Projections

Namespace Data

    ''' <summary>
    ''' Open reads a shapefile through NetTopologySuite, turning its dbf fields into typed DataTable
    ''' columns and each shape into a Feature whose new row AddFeature adds to that table. SaveAs
    ''' writes the set back, switching to the Z/M shape type when any vertex has a Z value, deriving
    ''' dbf fields from the columns, and writing a .prj or deleting a stale one. FeatureType here
    ''' has only Point, Line and Polygon, whereas DotSpatial's also has Unspecified and MultiPoint,
    ''' so a multipoint file opens as Point.
    ''' </summary>
    Public Enum FeatureType
        Point
        Line
        Polygon
    End Enum

    Public Interface IFeature
        ReadOnly Property Geometry As Geometry
        ReadOnly Property DataRow As DataRow
    End Interface

    Public Interface IFeatureSet
        Inherits IDisposable
        Property Projection As ProjectionInfo
        ReadOnly Property DataTable As DataTable
        ReadOnly Property Features As IList(Of IFeature)
        Sub Close()
    End Interface

    Public Class Feature
        Implements IFeature

        Public Sub New(geometry As Geometry, row As DataRow)
            Me.Geometry = geometry
            Me.DataRow = row
        End Sub

        Public ReadOnly Property Geometry As Geometry Implements IFeature.Geometry
        Public ReadOnly Property DataRow As DataRow Implements IFeature.DataRow
    End Class

    Public Class FeatureSet
        Implements IFeatureSet

        Private ReadOnly _type As FeatureType

        Public Sub New(type As FeatureType)
            _type = type
        End Sub

        Public Property Projection As ProjectionInfo Implements IFeatureSet.Projection
        Public ReadOnly Property DataTable As New DataTable() Implements IFeatureSet.DataTable
        Public ReadOnly Property Features As IList(Of IFeature) = New List(Of IFeature) Implements IFeatureSet.Features

        ''' <summary>Reads the whole shapefile: geometries, the dbf fields as typed columns, and the .prj.</summary>
        Public Shared Function Open(path As String) As IFeatureSet
            Using reader = Shapefile.OpenRead(path)
                Dim type As FeatureType = If(reader.ShapeType.IsPolygon(), FeatureType.Polygon,
                                             If(reader.ShapeType.IsPolyLine(), FeatureType.Line, FeatureType.Point))
                Dim fs As New FeatureSet(type)
                If Not String.IsNullOrWhiteSpace(reader.Projection) Then fs.Projection = New ProjectionInfo(reader.Projection)
                For Each field As DbfField In reader.Fields
                    fs.DataTable.Columns.Add(field.Name, ColumnType(field))
                Next
                While reader.Read()
                    Dim feature = fs.AddFeature(reader.Geometry)
                    For Each field As DbfField In reader.Fields
                        feature.DataRow(field.Name) = If(field.Value, DBNull.Value)
                    Next
                End While
                Return fs
            End Using
        End Function

        Private Shared Function ColumnType(field As DbfField) As Type
            Select Case field.FieldType
                Case Dbf.DbfType.Character : Return GetType(String)
                Case Dbf.DbfType.Date : Return GetType(Date)
                Case Dbf.DbfType.Logical : Return GetType(Boolean)
            End Select
            If TypeOf field Is DbfNumericInt32Field Then Return GetType(Integer)
            If TypeOf field Is DbfNumericInt64Field Then Return GetType(Long)
            If TypeOf field Is DbfNumericDecimalField Then Return GetType(Decimal)
            Return GetType(Double)
        End Function

        ''' <summary>Adds the geometry with a new, empty attribute row.</summary>
        Public Function AddFeature(geometry As Geometry) As IFeature
            Dim row = DataTable.NewRow()
            DataTable.Rows.Add(row)
            Dim feature As New Feature(geometry, row)
            Features.Add(feature)
            Return feature
        End Function

        ''' <summary>Writes .shp/.shx/.dbf (and .prj when the projection has WKT); Z shapes when any vertex has Z.</summary>
        Public Sub SaveAs(path As String, overwrite As Boolean)
            If Not overwrite AndAlso File.Exists(path) Then Throw New IOException("File already exists: " & path)
            Dim hasZ = Features.Any(Function(f) f.Geometry.Coordinates.Any(Function(c) Not Double.IsNaN(c.Z)))
            Dim shape As ShapeType
            Select Case _type
                Case FeatureType.Point : shape = If(hasZ, ShapeType.PointZM, ShapeType.Point)
                Case FeatureType.Line : shape = If(hasZ, ShapeType.PolyLineZM, ShapeType.PolyLine)
                Case Else : shape = If(hasZ, ShapeType.PolygonZM, ShapeType.Polygon)
            End Select
            Dim fields = DataTable.Columns.Cast(Of DataColumn)().Select(Function(c) FieldFor(c)).ToArray()
            Dim options As New ShapefileWriterOptions(shape, fields) With {.Encoding = System.Text.Encoding.Default}
            Using writer = Shapefile.OpenWrite(path, options)
                For Each feature In Features
                    writer.Geometry = feature.Geometry
                    For i = 0 To fields.Length - 1
                        Dim value = feature.DataRow(i)
                        fields(i).Value = If(value Is DBNull.Value, Nothing, value)
                    Next
                    writer.Write()
                Next
            End Using
            ' The .prj is plain ASCII WKT, written only when the projection has one.
            Dim prj = IO.Path.ChangeExtension(path, ".prj")
            If Projection IsNot Nothing AndAlso Projection.Wkt <> "" Then
                File.WriteAllText(prj, Projection.Wkt, System.Text.Encoding.ASCII)
            ElseIf File.Exists(prj) Then
                File.Delete(prj)
            End If
        End Sub

        Private Function FieldFor(column As DataColumn) As DbfField
            Dim t = column.DataType
            If t Is GetType(String) Then
                Dim longest = DataTable.Rows.Cast(Of DataRow)().Select(Function(r) If(TryCast(r(column), String), "").Length).DefaultIfEmpty(0).Max()
                Return New DbfCharacterField(column.ColumnName, Math.Min(254, Math.Max(1, longest)))
            End If
            If t Is GetType(Double) OrElse t Is GetType(Single) Then Return New DbfFloatField(column.ColumnName)
            If t Is GetType(Integer) OrElse t Is GetType(Short) OrElse t Is GetType(Byte) Then Return New DbfNumericInt32Field(column.ColumnName)
            Return DbfField.Create(column.ColumnName, t)
        End Function

        Public Sub Close() Implements IFeatureSet.Close
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

End Namespace
