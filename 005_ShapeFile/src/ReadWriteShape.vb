' Converts between DotSpatial shapefiles and a line-oriented text exchange file, in both
' directions. ImportaFileShape opens a shapefile and writes its EPSG code and field names. It then
' dispatches each feature by geometry type to the Process* routines, which write a header record,
' coordinate lines and, through WriteAttributes, the attributes. The FileShape* readers parse an
' exchange file into parallel lists of coordinates and attribute dictionaries, and the matching
' CreaFileShape* routine turns them into a new feature set and saves it. Both directions hold one
' value per line, so every count written ahead of a block must match the lines that follow.
Option Strict On
Imports System.IO
Imports NetTopologySuite.Geometries
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports System.Windows.Forms
Imports System.Text.RegularExpressions 'für die Regex
Imports System.Data

''' <summary>
''' Declares no fields, so no state carries over from one call to the next.
''' </summary>
Public Class ReadWriteShape

    ''' <summary>
    ''' Appends the EPSG code line, the field count, the field names and one record per geometry
    ''' part to FileScambio. It returns True on success, or False after showing the error. epsgCode
    ''' is ByRef so the caller also receives the code found, or -1 when there is no projection or no
    ''' EPSG token in it.
    ''' </summary>
    Public Function ImportaFileShape(shapefilePath As String, FileScambio As String, ByRef epsgCode As Integer) As Boolean

        Try
            ' Shows the wait cursor while reading; it is set back to the default just before
            ' returning True.
            Cursor.Current = Cursors.WaitCursor

            ' Append mode (True) adds to any existing content of FileScambio instead of replacing
            ' it, and Encoding.Default uses the system's ANSI code page for names and values.
            Using StreamW As New System.IO.StreamWriter(FileScambio, True, System.Text.Encoding.Default)

                ' Apri il file shapefile utilizzando DotSpatial
                Dim inputFeatureSet As IFeatureSet = FeatureSet.Open(shapefilePath)
                ' The inner Try/Finally closes and disposes the feature set even when writing
                ' fails; the exception still reaches the outer Catch, which shows it and returns
                ' False.
                Try

                ' Leggi il codice EPSG dal file PRJ
                Dim projection As ProjectionInfo = inputFeatureSet.Projection
                If projection IsNot Nothing Then
                    ' GetEPSGCode also returns -1 when no EPSG number is found, so both branches
                    ' use -1 as the marker for an unknown projection.
                    epsgCode = GetEPSGCode(projection)
                Else
                    epsgCode = -1
                End If
                ' First line of the exchange file: the EPSG code as plain integer text, e.g. 1234
                ' or -1.
                StreamW.WriteLine(epsgCode.ToString.Trim())

                ' Int16 caps the field count: CShort throws OverflowException above 32767 columns,
                ' which ends up in the outer Catch.
                Dim TotCampi As Int16
                Dim attributeNames As List(Of String)

                ' Without an attribute table the header still has a count line of 0 and no names,
                ' so the header layout stays the same either way.
                If inputFeatureSet.DataTable IsNot Nothing Then
                    attributeNames = GetAttributeNames(inputFeatureSet)
                    TotCampi = CShort(attributeNames.Count)
                    StreamW.WriteLine(TotCampi)
                    For Each attributeName In attributeNames
                        StreamW.WriteLine(attributeName)
                    Next
                Else
                    TotCampi = 0
                    StreamW.WriteLine(TotCampi)
                    attributeNames = Nothing
                End If

                ' Itera attraverso le feature e processa ciascuna geometria
                For Each feature In inputFeatureSet.Features

                    Dim geometry As NetTopologySuite.Geometries.Geometry = feature.Geometry

                    ' Dispatches on NetTopologySuite's type name. Any other type, such as a
                    ' GeometryCollection, matches no Case and writes nothing, so that feature does
                    ' not appear in the exchange file. ChrW(1) is passed to every writer as the
                    ' separator between tokens on one line.
                    Select Case geometry.GeometryType
                        Case "LineString"
                            ' Each Process* call receives the feature's DataRow so the attributes
                            ' follow the geometry; the Multi* variants repeat the same row for
                            ' every part.
                            ProcessLineString(StreamW, DirectCast(geometry, LineString), ChrW(1), feature.DataRow)
                        Case "MultiLineString"
                            ProcessMultiLineString(StreamW, DirectCast(geometry, MultiLineString), ChrW(1), feature.DataRow)
                        Case "Polygon"
                            ProcessPolygon(StreamW, DirectCast(geometry, Polygon), ChrW(1), feature.DataRow)
                        Case "MultiPolygon"
                            ProcessMultiPolygon(StreamW, DirectCast(geometry, MultiPolygon), ChrW(1), feature.DataRow)
                        Case "Point"
                            ProcessPoint(StreamW, DirectCast(geometry, Point), ChrW(1), feature.DataRow)
                        Case "MultiPoint"
                            ProcessMultiPoint(StreamW, DirectCast(geometry, MultiPoint), ChrW(1), feature.DataRow)
                    End Select
                Next

                Finally
                ' Chiudi il file shapefile e rilascia le risorse
                inputFeatureSet.Close()
                inputFeatureSet.Dispose()
                End Try

            End Using

            Cursor.Current = Cursors.Default
            Return True

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one polyline record: the header 'ec&lt;sep&gt;pa&lt;sep&gt;N' with N the vertex
    ''' count, then 3·N coordinate lines, then the attribute block. A 4-vertex line therefore
    ''' produces 1 + 12 lines before its attributes.
    ''' </summary>
    Private Sub ProcessLineString(ByRef StreamW As StreamWriter, ByVal line As LineString, ByVal cs As String, ByVal attributes As DataRow)
        ' Crea la riga descrittiva ec|pa|
        Dim row As String
        ' The count tells a reader exactly how many X/Y/Z triples follow the header.
        row = "ec" + cs + "pa" + cs + line.Coordinates.Count.ToString.Trim()
        StreamW.WriteLine(row)

        ' Scrivi le coordinate della LineString
        For Each lineCoordinate In line.Coordinates
            ' Each vertex produces exactly three lines whether or not it has Z, which keeps the
            ' block at 3·N lines; a missing Z (NaN) is written as 0.00.
            If Not Double.IsNaN(lineCoordinate.Z) Then
                ' ToString uses the current culture, so under a comma-decimal culture 12.5 prints
                ' as '12,5'. Replacing the comma gives '12.5', which Val in the readers parses
                ' regardless of culture.
                StreamW.WriteLine(lineCoordinate.X.ToString.Replace(",", "."))
                StreamW.WriteLine(lineCoordinate.Y.ToString.Replace(",", "."))
                StreamW.WriteLine(lineCoordinate.Z.ToString.Replace(",", "."))
            Else
                StreamW.WriteLine(lineCoordinate.X.ToString.Replace(",", "."))
                StreamW.WriteLine(lineCoordinate.Y.ToString.Replace(",", "."))
                StreamW.WriteLine("0.00")
            End If
        Next

        ' Scrivi gli attributi
        WriteAttributes(StreamW, attributes, cs)
    End Sub

    ''' <summary>
    ''' Each member line becomes its own 'pa' record with the feature's attributes repeated. A
    ''' MultiLineString of 3 parts therefore yields 3 records with identical attribute blocks.
    ''' </summary>
    Private Sub ProcessMultiLineString(ByRef StreamW As StreamWriter, ByVal multiLine As MultiLineString, ByVal cs As String, ByVal attributes As DataRow)
        For Each singleLine As LineString In multiLine.Geometries
            ProcessLineString(StreamW, singleLine, cs, attributes)
        Next
    End Sub


    ''' <summary>
    ''' Writes the exterior ring as a 'pc' record followed by the attributes, then each interior
    ''' ring as a further 'pc' record with coordinates only. A polygon with one hole yields: header,
    ''' shell coordinates, attributes, header, hole coordinates.
    ''' </summary>
    Private Sub ProcessPolygon(ByRef StreamW As StreamWriter, ByVal poly As Polygon, ByVal cs As String, attributes As DataRow)
        ' Crea la riga descrittiva ec|pc|
        Dim row As String
        ' NetTopologySuite stores rings closed, so the count includes the vertex that repeats the
        ' first; a triangle reports 4.
        row = "ec" + cs + "pc" + cs + poly.ExteriorRing.Coordinates.Count.ToString.Trim()
        StreamW.WriteLine(row)

        ' Scrivi le coordinate dell'anello esterno del Polygon
        For Each lineCoordinate In poly.ExteriorRing.Coordinates
            If Not Double.IsNaN(lineCoordinate.Z) Then
                StreamW.WriteLine(lineCoordinate.X.ToString.Replace(",", "."))
                StreamW.WriteLine(lineCoordinate.Y.ToString.Replace(",", "."))
                StreamW.WriteLine(lineCoordinate.Z.ToString.Replace(",", "."))
            Else
                StreamW.WriteLine(lineCoordinate.X.ToString.Replace(",", "."))
                StreamW.WriteLine(lineCoordinate.Y.ToString.Replace(",", "."))
                StreamW.WriteLine("0.00")
            End If
        Next

        ' Scrivi gli attributi
        WriteAttributes(StreamW, attributes, cs)

        ' Crea la riga descrittiva ec|pc| per ogni anello interno
        For Each ring As LineString In poly.InteriorRings
            ' Interior rings reuse the 'pc' tag and carry no attribute block, so the header alone
            ' does not tell a hole apart from an exterior ring.
            row = "ec" + cs + "pc" + cs + ring.Coordinates.Count.ToString.Trim()
            StreamW.WriteLine(row)

            ' Scrivi le coordinate dell'anello interno
            For Each lineCoordinate In ring.Coordinates
                If Not Double.IsNaN(lineCoordinate.Z) Then
                    StreamW.WriteLine(lineCoordinate.X.ToString.Replace(",", "."))
                    StreamW.WriteLine(lineCoordinate.Y.ToString.Replace(",", "."))
                    StreamW.WriteLine(lineCoordinate.Z.ToString.Replace(",", "."))
                Else
                    StreamW.WriteLine(lineCoordinate.X.ToString.Replace(",", "."))
                    StreamW.WriteLine(lineCoordinate.Y.ToString.Replace(",", "."))
                    StreamW.WriteLine("0.00")
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Each member polygon goes through ProcessPolygon with the same DataRow, so every part repeats
    ''' the feature's attributes.
    ''' </summary>
    Private Sub ProcessMultiPolygon(ByRef StreamW As StreamWriter, ByVal multiPoly As MultiPolygon, ByVal cs As String, ByVal attributes As DataRow)
        For Each poly As Polygon In multiPoly.Geometries
            ProcessPolygon(StreamW, poly, cs, attributes)
        Next
    End Sub

    ''' <summary>
    ''' A point record declares the fixed count 1, then one X/Y/Z triple, then the attribute block.
    ''' </summary>
    Private Sub ProcessPoint(ByRef StreamW As StreamWriter, ByVal pt As Point, ByVal cs As String, ByVal attributes As DataRow)
        ' Crea la riga descrittiva ec|pt|
        Dim row As String
        row = "ec" + cs + "pt" + cs + "1"
        StreamW.WriteLine(row)

        ' A 2D point reports NaN for Z and gets 0.00 as its third line, keeping the triple intact.
        If Not Double.IsNaN(pt.Z) Then
            StreamW.WriteLine(pt.X.ToString.Replace(",", "."))
            StreamW.WriteLine(pt.Y.ToString.Replace(",", "."))
            StreamW.WriteLine(pt.Z.ToString.Replace(",", "."))
        Else
            StreamW.WriteLine(pt.X.ToString.Replace(",", "."))
            StreamW.WriteLine(pt.Y.ToString.Replace(",", "."))
            StreamW.WriteLine("0.00")
        End If

        ' Scrivi gli attributi
        WriteAttributes(StreamW, attributes, cs)
    End Sub

    ''' <summary>
    ''' MultiPoint parts become separate 'pt' records, each carrying the feature's attributes again.
    ''' </summary>
    Private Sub ProcessMultiPoint(ByRef StreamW As StreamWriter, ByVal multiPt As MultiPoint, ByVal cs As String, ByVal attributes As DataRow)
        For Each pt As Point In multiPt.Geometries
            ProcessPoint(StreamW, pt, cs, attributes)
        Next
    End Sub

    ''' <summary>
    ''' Attribute block: a count line, then one 'name&lt;sep&gt;value' line per column of the row's
    ''' table. A Nothing row writes a count of 0, so the count line is still present.
    ''' </summary>
    Private Sub WriteAttributes(ByRef StreamW As StreamWriter, ByVal attributes As DataRow, ByVal cs As String)
        ' Aggiungi gli attributi alle linee
        If attributes Is Nothing Then
            StreamW.WriteLine("0")
            Return
        End If
        ' Counts the table's columns, not the non-empty values, so a DBNull cell still produces a
        ' line with an empty value after the separator.
        StreamW.WriteLine(attributes.Table.Columns.Count.ToString.Trim())
        For Each column As DataColumn In attributes.Table.Columns
            ' The comma-to-dot replacement applies to every value, text included, so 'a,b' is
            ' written as 'a.b'.
            StreamW.WriteLine(column.ColumnName + cs + attributes(column).ToString.Trim.Replace(",", "."))
        Next
    End Sub

    Public Sub FileShapePunti(FileScambio As String, FileShape As String, File3D As Boolean)

        Dim levelTot As Integer
        Dim Buffer As String
        Dim totCampi As Integer
        Dim X, Y, Z As Double
        Dim NameCmp As String
        Dim StrVal As String
        Dim Typ As Int16

        Dim Points As New List(Of Coordinate) ' Lista delle coordinate dei punti
        Dim AttributesList As New List(Of Dictionary(Of String, Object)) 'Lista degli attributi

        Try
            Using StreamR As New System.IO.StreamReader(FileScambio, System.Text.Encoding.Default)

                'legge il livello
                Buffer = StreamR.ReadLine()
                ' 'none' maps to 0; the value is passed to CreaFileShapePunti as its epsgCode,
                ' where 0 assigns no projection.
                If Buffer = "none" Then
                    levelTot = 0
                Else
                    ' Convert.ToInt32 throws FormatException on other non-numeric text. The Catch
                    ' below reports it, and because the CreaFileShapePunti call sits in the same
                    ' Try, no shapefile is written.
                    levelTot = Convert.ToInt32(Buffer)
                End If

                'legge il numero di elementi da leggere
                Buffer = StreamR.ReadLine()
                Dim totElements As Int32 = Convert.ToInt32(Buffer)

                'legge il numero di campi
                Buffer = StreamR.ReadLine()
                totCampi = Convert.ToInt32(Buffer)

                ' For i = 1 To 0 runs no iterations, so a count of 0 produces an empty point set.
                For i = 1 To totElements
                    'legge le coordinate
                    Buffer = StreamR.ReadLine()
                    ' Val reads the leading numeric part with '.' as the decimal point regardless
                    ' of culture and returns 0 when there is no number: '12.5' gives 12.5, 'abc'
                    ' gives 0.
                    X = Val(Buffer)
                    Buffer = StreamR.ReadLine()
                    Y = Val(Buffer)
                    Buffer = StreamR.ReadLine()
                    Z = Val(Buffer)

                    ' Z is read even for 2D output so the reader stays on the triple boundary;
                    ' with File3D False it is discarded.
                    If File3D = True Then
                        Dim coord As Coordinate = New CoordinateZ(X, Y, Z)
                        Points.Add(coord)
                    Else
                        Dim coord As Coordinate = New Coordinate(X, Y)
                        Points.Add(coord)
                    End If

                    'crea la lista degli attributi
                    Dim Attributes As New Dictionary(Of String, Object)

                    ' Each field takes three lines: the name, the value text, then a type code
                    ' that selects the conversion.
                    For c = 1 To totCampi
                        'legge il nome
                        Buffer = StreamR.ReadLine()
                        NameCmp = Buffer
                        'legge il contenuto
                        Buffer = StreamR.ReadLine()
                        StrVal = Buffer
                        'legge il tipo
                        Buffer = StreamR.ReadLine()
                        Typ = Convert.ToInt16(Buffer)
                        ' Codes: 1 Boolean (Convert.ToBoolean accepts 'True'/'False'), 2 Date via
                        ' CDate in the current culture, 3 Double via Val, 4 Int32, 5 the string as
                        ' read. The .NET type chosen here later decides the shapefile column type.
                        Select Case Typ
                            Case 1
                                Attributes(NameCmp) = Convert.ToBoolean(StrVal)
                            Case 2
                                Attributes(NameCmp) = CDate(StrVal)
                            Case 3
                                Attributes(NameCmp) = Val(StrVal)
                            Case 4
                                Attributes(NameCmp) = Convert.ToInt32(StrVal)
                            Case 5 'stringa
                                Attributes(NameCmp) = StrVal
                            ' An unknown code stores nothing for that field, but its three lines
                            ' were already consumed, so parsing stays in step.
                            Case Else

                        End Select
                    Next
                    ' Added even when empty, so AttributesList keeps one entry per point.
                    AttributesList.Add(Attributes) ' Aggiungi gli attributi alla lista degli attributi
                Next
            End Using

            ' Crea il file shapefile di output
            CreaFileShapePunti(Points, FileShape, AttributesList, levelTot)

        Catch ex As Exception
            ' A parse failure stops reading at the bad line and skips the shapefile creation,
            ' which is inside the same Try.
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same header as FileShapePunti, but each element starts with a vertex-count line, then that
    ''' many X/Y/Z triples, then the field triplets. An element with NCord = 3 and two fields
    ''' therefore spans 1 + 9 + 6 = 16 lines.
    ''' </summary>
    Public Sub FileShapePolilinee(FileScambio As String, FileShape As String, File3D As Boolean)

        Dim levelTot As Integer
        Dim Buffer As String
        Dim totCampi As Integer
        Dim X, Y, Z As Double
        Dim NameCmp As String
        Dim StrVal As String
        Dim Typ As Int16

        Dim polylines As New List(Of List(Of Coordinate)) ' Lista delle polilinee
        Dim AttributesList As New List(Of Dictionary(Of String, Object)) 'Lista degli attributi

        Try
            Using StreamR As New System.IO.StreamReader(FileScambio, System.Text.Encoding.Default)

                'legge il livello
                Buffer = StreamR.ReadLine()
                If Buffer = "none" Then
                    levelTot = 0
                Else
                    levelTot = Convert.ToInt32(Buffer)
                End If

                'legge il numero di elementi da leggere
                Buffer = StreamR.ReadLine()
                Dim totElements As Int32 = Convert.ToInt32(Buffer)

                'legge il numero di campi
                Buffer = StreamR.ReadLine()
                totCampi = Convert.ToInt32(Buffer)

                For i = 1 To totElements
                    ' A new list and dictionary for each element keep every polyline's vertices
                    ' and attributes separate.
                    Dim points As New List(Of Coordinate) ' Lista delle coordinate della polilinea
                    Dim Attributes As New Dictionary(Of String, Object)

                    Buffer = StreamR.ReadLine()
                    Dim NCord As Int32 = Convert.ToInt32(Buffer)
                    For n = 1 To NCord
                        'legge le coordinate
                        Buffer = StreamR.ReadLine()
                        X = Val(Buffer)
                        Buffer = StreamR.ReadLine()
                        Y = Val(Buffer)
                        Buffer = StreamR.ReadLine()
                        Z = Val(Buffer)

                        If File3D = True Then
                            Dim coord As Coordinate = New CoordinateZ(X, Y, Z)
                            points.Add(coord)
                        Else
                            Dim coord As Coordinate = New Coordinate(X, Y)
                            points.Add(coord)
                        End If
                    Next
                    ' The vertex list is added before the attributes are read, so polylines(i) and
                    ' AttributesList(i) describe the same element.
                    polylines.Add(points)
                    '*** crea la lista degli attributi
                    For c = 1 To totCampi
                        'legge il nome
                        Buffer = StreamR.ReadLine()
                        NameCmp = Buffer
                        'legge il contenuto
                        Buffer = StreamR.ReadLine()
                        StrVal = Buffer
                        'legge il tipo
                        Buffer = StreamR.ReadLine()
                        Typ = Convert.ToInt16(Buffer)
                        Select Case Typ
                            Case 1
                                Attributes(NameCmp) = Convert.ToBoolean(StrVal)
                            Case 2
                                Attributes(NameCmp) = CDate(StrVal)
                            Case 3
                                Attributes(NameCmp) = Val(StrVal)
                            Case 4
                                Attributes(NameCmp) = Convert.ToInt32(StrVal)
                            Case 5 'stringa
                                Attributes(NameCmp) = StrVal
                            Case Else

                        End Select
                    Next
                    AttributesList.Add(Attributes) ' Aggiungi gli attributi alla lista degli attributi

                Next
            End Using

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Crea il file shapefile di output
        CreaFileShapePolilinee(polylines, FileShape, AttributesList, levelTot)
    End Sub

    ''' <summary>
    ''' Reads polygon elements in the same layout as FileShapePolilinee; each element's vertex list
    ''' becomes a single outer ring, so it must end with a repeat of its first vertex for
    ''' CreaFileShapePoligoni to build it.
    ''' </summary>
    Public Sub FileShapePoligoni(FileScambio As String, FileShape As String, File3D As Boolean)

        Dim levelTot As Integer
        Dim Buffer As String
        Dim totCampi As Integer
        Dim X, Y, Z As Double
        Dim NameCmp As String
        Dim StrVal As String
        Dim Typ As Int16

        ' Each inner list holds one ring; the layout has no notation for holes, so every element
        ' becomes a polygon without interior rings.
        Dim polygons As New List(Of List(Of Coordinate)) ' Lista dei poligoni
        Dim AttributesList As New List(Of Dictionary(Of String, Object)) 'Lista degli attributi

        Try
            Using StreamR As New System.IO.StreamReader(FileScambio, System.Text.Encoding.Default)

                'legge il livello
                Buffer = StreamR.ReadLine()
                If Buffer = "none" Then
                    levelTot = 0
                Else
                    levelTot = Convert.ToInt32(Buffer)
                End If

                'legge il numero di elementi da leggere
                Buffer = StreamR.ReadLine()
                Dim totElements As Int32 = Convert.ToInt32(Buffer)

                'legge il numero di campi
                Buffer = StreamR.ReadLine()
                totCampi = Convert.ToInt32(Buffer)

                For i = 1 To totElements
                    Dim points As New List(Of Coordinate) ' Lista delle coordinate del poligono
                    Dim Attributes As New Dictionary(Of String, Object)

                    Buffer = StreamR.ReadLine()
                    Dim NCord As Int32 = Convert.ToInt32(Buffer)
                    For n = 1 To NCord
                        'legge le coordinate
                        Buffer = StreamR.ReadLine()
                        X = Val(Buffer)
                        Buffer = StreamR.ReadLine()
                        Y = Val(Buffer)
                        Buffer = StreamR.ReadLine()
                        Z = Val(Buffer)

                        If File3D = True Then
                            Dim coord As Coordinate = New CoordinateZ(X, Y, Z)
                            points.Add(coord)
                        Else
                            Dim coord As Coordinate = New Coordinate(X, Y)
                            points.Add(coord)
                        End If

                    Next
                    polygons.Add(points)

                    '*** crea la lista degli attributi
                    For c = 1 To totCampi
                        'legge il nome
                        Buffer = StreamR.ReadLine()
                        NameCmp = Buffer
                        'legge il contenuto
                        Buffer = StreamR.ReadLine()
                        StrVal = Buffer
                        'legge il tipo
                        Buffer = StreamR.ReadLine()
                        Typ = Convert.ToInt16(Buffer)
                        Select Case Typ
                            Case 1
                                Attributes(NameCmp) = Convert.ToBoolean(StrVal)
                            Case 2
                                Attributes(NameCmp) = CDate(StrVal)
                            Case 3
                                Attributes(NameCmp) = Val(StrVal)
                            Case 4
                                Attributes(NameCmp) = Convert.ToInt32(StrVal)
                            Case 5 'stringa
                                Attributes(NameCmp) = StrVal
                            Case Else

                        End Select
                    Next
                    AttributesList.Add(Attributes) ' Aggiungi gli attributi alla lista degli attributi

                Next
            End Using

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' Crea il file shapefile di output
        CreaFileShapePoligoni(polygons, FileShape, AttributesList, levelTot)
    End Sub

    ''' <summary>
    ''' Parses the same layout as FileShapePoligoni and hands the rings to CreaFileShapeFacce3D;
    ''' with File3D True the Z values are kept as CoordinateZ.
    ''' </summary>
    Public Sub FileShapeFacce3D(FileScambio As String, FileShape As String, File3D As Boolean)

        Dim levelTot As Integer
        Dim Buffer As String
        Dim totCampi As Integer
        Dim X, Y, Z As Double
        Dim NameCmp As String
        Dim StrVal As String
        Dim Typ As Int16

        Dim polygons As New List(Of List(Of Coordinate)) ' Lista dei poligoni
        Dim AttributesList As New List(Of Dictionary(Of String, Object)) 'Lista degli attributi

        Try
            Using StreamR As New System.IO.StreamReader(FileScambio, System.Text.Encoding.Default)

                'legge il livello
                Buffer = StreamR.ReadLine()
                If Buffer = "none" Then
                    levelTot = 0
                Else
                    levelTot = Convert.ToInt32(Buffer)
                End If

                'legge il numero di elementi da leggere
                Buffer = StreamR.ReadLine()
                Dim totElements As Int32 = Convert.ToInt32(Buffer)

                'legge il numero di campi
                Buffer = StreamR.ReadLine()
                totCampi = Convert.ToInt32(Buffer)

                For i = 1 To totElements
                    Dim points As New List(Of Coordinate) ' Lista delle coordinate della faccia
                    Dim Attributes As New Dictionary(Of String, Object)

                    Buffer = StreamR.ReadLine()
                    Dim NCord As Int32 = Convert.ToInt32(Buffer)
                    For n = 1 To NCord
                        'legge le coordinate
                        Buffer = StreamR.ReadLine()
                        X = Val(Buffer)
                        Buffer = StreamR.ReadLine()
                        Y = Val(Buffer)
                        Buffer = StreamR.ReadLine()
                        Z = Val(Buffer)

                        If File3D = True Then
                            Dim coord As Coordinate = New CoordinateZ(X, Y, Z)
                            points.Add(coord)
                        Else
                            Dim coord As Coordinate = New Coordinate(X, Y)
                            points.Add(coord)
                        End If

                    Next
                    polygons.Add(points)
                    '*** crea la lista degli attributi
                    For c = 1 To totCampi
                        'legge il nome
                        Buffer = StreamR.ReadLine()
                        NameCmp = Buffer
                        'legge il contenuto
                        Buffer = StreamR.ReadLine()
                        StrVal = Buffer
                        'legge il tipo
                        Buffer = StreamR.ReadLine()
                        Typ = Convert.ToInt16(Buffer)
                        Select Case Typ
                            Case 1
                                Attributes(NameCmp) = Convert.ToBoolean(StrVal)
                            Case 2
                                Attributes(NameCmp) = CDate(StrVal)
                            Case 3
                                Attributes(NameCmp) = Val(StrVal)
                            Case 4
                                Attributes(NameCmp) = Convert.ToInt32(StrVal)
                            Case 5 'stringa
                                Attributes(NameCmp) = StrVal
                            Case Else

                        End Select
                    Next
                    AttributesList.Add(Attributes) ' Aggiungi gli attributi alla lista degli attributi

                Next
            End Using

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' Crea il file shapefile di output
        CreaFileShapeFacce3D(polygons, FileShape, AttributesList, levelTot)
    End Sub

    ''' <summary>
    ''' Builds a point feature set from points(i) and attributesList(i), adds attribute columns on
    ''' first use and assigns a projection when epsgCode is positive. It then saves to outputPath,
    ''' overwriting any existing file, and closes the set. A shorter attributesList raises
    ''' ArgumentOutOfRangeException, which the Catch reports.
    ''' </summary>
    Private Sub CreaFileShapePunti(points As List(Of Coordinate), outputPath As String, attributesList As List(Of Dictionary(Of String, Object)),
                                   epsgCode As Integer)

        Try
            ' Crea un nuovo file shapefile per i punti
            Dim newFeatureSet As New FeatureSet(FeatureType.Point)

            ' Itera attraverso le coordinate per creare le nuove geometrie e aggiungere gli attributi
            For i As Integer = 0 To points.Count - 1

                ' Each Coordinate becomes its own Point; a CoordinateZ keeps its Z in the
                ' geometry.
                Dim Pt As NetTopologySuite.Geometries.Point = New Point(points(i))
                ' AddFeature returns the new feature, whose DataRow receives the attribute values
                ' below.
                Dim newFeature As DotSpatial.Data.IFeature = newFeatureSet.AddFeature(Pt)

                'scrive gli attributi
                Dim attributes As Dictionary(Of String, Object) = attributesList(i)


                ' Aggiungi gli attributi alla nuova geometria
                For Each attribute In attributes
                    ' Columns are created on first use: the first feature carrying a key sets that
                    ' column's type from its value's runtime type. For example, a type-3 field
                    ' becomes Double because Val returns Double.
                    If Not newFeatureSet.DataTable.Columns.Contains(attribute.Key) Then
                        Dim tipo As Type = attribute.Value.GetType()
                        newFeatureSet.DataTable.Columns.Add(attribute.Key, tipo)
                    End If
                    ' Features added before a column existed are left with DBNull in that column.
                    newFeature.DataRow(attribute.Key) = attribute.Value
                Next
            Next

            ' Zero or a negative value such as -1 skips the projection. Any other value is passed
            ' to FromEpsgCode.
            If epsgCode > 0 Then
                ' Assegna il codice EPSG al nuovo file shapefile
                newFeatureSet.Projection = ProjectionInfo.FromEpsgCode(epsgCode)
            End If
            ' Salva il nuovo file shapefile sul disco
            newFeatureSet.SaveAs(outputPath, True)


            ' Chiudi il file shapefile e rilascia le risorse
            newFeatureSet.Close()
            newFeatureSet.Dispose()

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Turns each vertex list into a LineString feature, paired by index with its attribute
    ''' dictionary, then saves the line shapefile the same way as CreaFileShapePunti.
    ''' </summary>
    Private Sub CreaFileShapePolilinee(polylines As List(Of List(Of Coordinate)), outputPath As String, attributesList As List(Of Dictionary(Of String, Object)),
                                       epsgCode As Integer)
        Try
            ' Crea un nuovo file shapefile per le linee
            Dim LinesFeatureSet As New DotSpatial.Data.FeatureSet(DotSpatial.Data.FeatureType.Line)

            For i As Integer = 0 To polylines.Count - 1 ' Itera attraverso le linee e le coordinate per creare le nuove linee e aggiungere gli attributi

                Dim points As List(Of Coordinate) = polylines(i)
                ' NetTopologySuite rejects a LineString with exactly one vertex. Such an element
                ' throws here, and the Catch ends the whole export before SaveAs.
                Dim line As NetTopologySuite.Geometries.LineString = New NetTopologySuite.Geometries.LineString(points.ToArray)

                'scrive le linee
                Dim featureIndex = LinesFeatureSet.AddFeature(line)
                ' featureIndex holds the IFeature returned by AddFeature, not a number; assigning
                ' it to newFeature gives it that declared type.
                Dim newFeature As DotSpatial.Data.IFeature = featureIndex

                'scrive gli attributi
                Dim attributes As Dictionary(Of String, Object) = attributesList(i)


                ' Aggiungi gli attributi alla nuova geometria
                For Each attribute In attributes
                    If Not LinesFeatureSet.DataTable.Columns.Contains(attribute.Key) Then
                        Dim tipo As Type = attribute.Value.GetType()
                        LinesFeatureSet.DataTable.Columns.Add(attribute.Key, tipo)
                    End If
                    newFeature.DataRow(attribute.Key) = attribute.Value
                Next
            Next

            ' Only a positive code is applied, so 0 from a 'none' first line, or -1, leaves the
            ' projection unset.
            If epsgCode > 0 Then
                ' Assegna il codice EPSG al nuovo file shapefile
                LinesFeatureSet.Projection = ProjectionInfo.FromEpsgCode(epsgCode)
            End If
            ' Salva i nuovi file shapefile sul disco
            LinesFeatureSet.SaveAs(outputPath, True)

            ' Chiudi i file shapefile e rilascia le risorse
            LinesFeatureSet.Close()

            LinesFeatureSet.Dispose()

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one polygon per vertex list, using a single LinearRing as the shell, and saves them
    ''' all as a polygon shapefile.
    ''' </summary>
    Private Sub CreaFileShapePoligoni(ByVal polygons As List(Of List(Of Coordinate)), outputPath As String, attributesList As List(Of Dictionary(Of String, Object)),
                                        epsgCode As Integer)

        Try
            ' Crea un nuovo file shapefile per i poligoni
            Dim PolyFeatureSet As New DotSpatial.Data.FeatureSet(DotSpatial.Data.FeatureType.Polygon)

            For i As Integer = 0 To polygons.Count - 1 ' Itera attraverso le linee e le coordinate per creare i nuovi poligoni e aggiungere gli attributi

                Dim points As List(Of Coordinate) = polygons(i)
                ' LinearRing requires a closed sequence, with the last coordinate equal to the
                ' first; an open one throws, and the Catch ends the export with nothing saved.
                Dim ringLinear As LinearRing = New LinearRing(points.ToArray)
                ' Only the shell is passed, so the polygon has no interior rings.
                Dim poly As Polygon = New Polygon(ringLinear)

                'scrive i poligoni
                Dim featureIndex = PolyFeatureSet.AddFeature(poly)
                Dim newFeature As DotSpatial.Data.IFeature = featureIndex

                'scrive gli attributi
                Dim attributes As Dictionary(Of String, Object) = attributesList(i)

                ' Aggiungi gli attributi alla nuova geometria
                For Each attribute In attributes
                    If Not PolyFeatureSet.DataTable.Columns.Contains(attribute.Key) Then
                        Dim tipo As Type = attribute.Value.GetType()
                        PolyFeatureSet.DataTable.Columns.Add(attribute.Key, tipo)
                    End If
                    newFeature.DataRow(attribute.Key) = attribute.Value
                Next
            Next

            If epsgCode > 0 Then
                ' Assegna il codice EPSG al nuovo file shapefile
                PolyFeatureSet.Projection = ProjectionInfo.FromEpsgCode(epsgCode)
            End If
            ' Salva i nuovi file shapefile sul disco
            PolyFeatureSet.SaveAs(outputPath, True)

            ' Chiudi il file shapefile e rilascia le risorse
            PolyFeatureSet.Close()
            PolyFeatureSet.Dispose()

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Same construction as CreaFileShapePoligoni; any CoordinateZ values from FileShapeFacce3D go
    ''' into the polygons with their Z.
    ''' </summary>
    Private Sub CreaFileShapeFacce3D(ByVal polygons As List(Of List(Of Coordinate)), outputPath As String, attributesList As List(Of Dictionary(Of String, Object)),
                                       epsgCode As Integer)
        Try
            ' Crea un nuovo file shapefile per i poligoni
            Dim PolyFeatureSet As New DotSpatial.Data.FeatureSet(DotSpatial.Data.FeatureType.Polygon)

            For i As Integer = 0 To polygons.Count - 1 ' Itera attraverso le linee e le coordinate per creare i nuovi poligoni e aggiungere gli attributi

                Dim points As List(Of Coordinate) = polygons(i)
                ' A face given as 3 distinct vertices must arrive with the first repeated as a
                ' fourth to form a closed ring here.
                Dim ringLinear As LinearRing = New LinearRing(points.ToArray)
                Dim poly As Polygon = New Polygon(ringLinear)

                'scrive i poligoni
                Dim featureIndex = PolyFeatureSet.AddFeature(poly)
                Dim newFeature As DotSpatial.Data.IFeature = featureIndex

                'scrive gli attributi
                Dim attributes As Dictionary(Of String, Object) = attributesList(i)

                ' Aggiungi gli attributi alla nuova geometria
                For Each attribute In attributes
                    If Not PolyFeatureSet.DataTable.Columns.Contains(attribute.Key) Then
                        Dim tipo As Type = attribute.Value.GetType()
                        PolyFeatureSet.DataTable.Columns.Add(attribute.Key, tipo)
                    End If
                    newFeature.DataRow(attribute.Key) = attribute.Value
                Next
            Next

            If epsgCode > 0 Then
                ' Assegna il codice EPSG al nuovo file shapefile
                PolyFeatureSet.Projection = ProjectionInfo.FromEpsgCode(epsgCode)
            End If
            ' Salva i nuovi file shapefile sul disco
            PolyFeatureSet.SaveAs(outputPath, True)

            ' Chiudi il file shapefile e rilascia le risorse
            PolyFeatureSet.Close()
            PolyFeatureSet.Dispose()

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Searches the projection's Proj4 text for 'EPSG:' followed by digits and returns that number;
    ''' text containing 'EPSG:1234' yields 1234.
    ''' </summary>
    Public Function GetEPSGCode(ByVal projection As ProjectionInfo) As Integer
        Dim match As Match = Regex.Match(projection.ToProj4String(), "EPSG:(\d+)")
        If match.Success Then
            ' Integer.Parse throws OverflowException for a digit run beyond Int32's range; nothing
            ' catches it here, but ImportaFileShape's Catch does.
            Return Integer.Parse(match.Groups(1).Value)
        End If
        ' -1 signals that no EPSG token was found, the same marker ImportaFileShape uses for a
        ' missing projection.
        Return -1
    End Function

    ''' <summary>
    ''' Returns the attribute table's column names in table order, or an empty list when the feature
    ''' set has no table.
    ''' </summary>
    Public Function GetAttributeNames(ByVal shapeSet As IFeatureSet) As List(Of String)
        Dim attributeNames As New List(Of String)()
        If shapeSet.DataTable IsNot Nothing Then
            For Each column As DataColumn In shapeSet.DataTable.Columns
                attributeNames.Add(column.ColumnName)
            Next
        End If
        Return attributeNames
    End Function
End Class
