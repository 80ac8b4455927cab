' Writes the points held in ListOut to three export formats: LandXML, RW5 text records, and a job
' XML file with a coordinate system section. Each exporter reads every list item as a
' comma-separated row, calls estrai with the comma separator and a count of 8, and then reads the
' fields from StrEstr. By how they are written, the fields are: 0 name, 1 east, 2 north, 3
' elevation, 4 code, 5 latitude, 6 longitude and 7 ellipsoid height. A row whose latitude field
' reads as non-zero under Val also gets its geographic values written, and each row raises the
' shared counter nrf. The job XML exporter also reads the transformation settings held in Libretto
' to choose the projection, datum and adjustment blocks it writes.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports NorbeRix
Imports MediaDevices

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form
#Region " Windows Form Generated Code "

#End Region

#Region "Dichiarazioni Strutture"

#End Region

#Region "Scrittura file strumentali e original"

    ''' <summary>
    ''' Builds the LandXML document in a single forward pass of an XmlTextWriter over FileStrum,
    ''' writing UTF-8. Returns True on every path that finishes, and any write error propagates to
    ''' the caller. nrf is not reset here, so each row adds one to whatever value it already holds.
    ''' </summary>
    Private Function Esporta_LeicaHEXML(ByVal FileStrum As String) As Boolean
        'Esporta i punti nel formato XML Leica (correlati di quota)
        'Compatibile Leica GNSS
        '••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••
        Dim xmlw As New XmlTextWriter(FileStrum, System.Text.Encoding.UTF8)
        With xmlw
            'scrittura dell'intestazione
            .WriteStartDocument(True) 'apre l'intestazione
            ' Setting Indented with a width of 2 only changes the layout of the file. Element
            ' order and content are unaffected.
            .Formatting = Formatting.Indented
            .Indentation = 2
            ' The root element stays open until the end of the method. Units, CoordinateSystem,
            ' Application and CgPoints are all written as its children.
            .WriteStartElement("LandXML")
            .WriteAttributeString("xmlns", "http://www.landxml.org/schema/LandXML-1.2")
            .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
            .WriteAttributeString("xsi:schemaLocation", "http://www.landxml.org/schema/LandXML-1.2 http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2.xsd")
            .WriteAttributeString("version", "1.2")
            ' Metric is nested inside Units, which is why two WriteEndElement calls follow the
            ' unit attributes.
            .WriteStartElement("Units")
            .WriteStartElement("Metric")
            .WriteAttributeString("linearUnit", "meter")
            .WriteAttributeString("areaUnit", "squareMeter")
            .WriteAttributeString("volumeUnit", "cubicMeter")
            .WriteAttributeString("angularUnit", "decimal dd.mm.ss")
            .WriteAttributeString("latLongAngularUnit", "decimal degrees")
            .WriteAttributeString("temperatureUnit", "celsius")
            .WriteAttributeString("pressureUnit", "milliBars")
            .WriteEndElement()
            .WriteEndElement()
            ' Fixed local horizontal and vertical datums are written with the WGS 1984 ellipsoid
            ' name. No value here depends on the points.
            .WriteStartElement("CoordinateSystem")
            .WriteAttributeString("name", "Drasanex")
            .WriteAttributeString("horizontalDatum", "Local")
            .WriteAttributeString("verticalDatum", "Local")
            .WriteAttributeString("ellipsoidName", "WGS 1984")
            .WriteAttributeString("ogcWktCode", "WGS84")
            .WriteAttributeString("projectedCoordinateSystemName", "Drasanex")
            .WriteAttributeString("fileLocation", "")
            .WriteEndElement()
            .WriteStartElement("Application")
            .WriteStartElement("Author")
            .WriteAttributeString("company", "Drasanex")
            .WriteAttributeString("companyURL", "www.drasanex.example")
            .WriteEndElement()
            .WriteEndElement()
            ' CgPoints stays open through the whole loop, and each row adds one CgPoint child to
            ' it.
            .WriteStartElement("CgPoints")

            'scrittura punti
            '•••••••••••••••
            'scrive tutti i punti in una unica riga
            Dim j As Integer
            Dim StrApp As String
            ' The loop counts from 1 while the list index is j - 1, so every item is visited once.
            ' An empty list writes an empty CgPoints.
            For j = 1 To ListOut.Items.Count
                StrApp = ListOut.Items(j - 1).ToString
                ' After this call StrEstr holds the fields of the current row, and the lines below
                ' read indices 0 to 7.
                Call estrai(",", StrApp, 8)
                ' A non-zero latitude selects the branch that can carry geographic attributes. Val
                ' gives 0 for an empty or non-numeric field, so such rows take the grid-only
                ' branch below.
                If Val(StrEstr(5)) <> 0 Then
                    .WriteStartElement("CgPoint")
                    .WriteAttributeString("name", StrEstr(0))
                    .WriteAttributeString("oID", StrEstr(0))
                    .WriteAttributeString("code", StrEstr(4))
                    .WriteAttributeString("desc", StrEstr(4))
                    .WriteAttributeString("role", "measured")

                    ' Geographic attributes are added only when OpAgg3 is checked. Otherwise this
                    ' branch writes the same attributes as the Else branch.
                    If OpAgg3.Checked Then
                        Dim varLat#
                        varLat = Val(StrEstr(5))
                        ' The field holds radians and is written in decimal degrees. For example,
                        ' 0.785398163397448 × 180 / π gives 45.000000000000000.
                        varLat = varLat * 180 / Math.PI
                        .WriteAttributeString("latitude", MyOutFormat(varLat, "0.000000000000000", 0))
                        varLat = Val(StrEstr(6))
                        varLat = varLat * 180 / Math.PI
                        .WriteAttributeString("longitude", MyOutFormat(varLat, "0.000000000000000", 0))
                        ' The ellipsoid height is copied as the raw field text, with no numeric
                        ' formatting.
                        .WriteAttributeString("ellipsoidHeight", StrEstr(7))
                    End If

                    ' The timestamp is rebuilt from Now for each point, so points in the same file
                    ' can differ by seconds. It has the form yyyy-MM-ddTHH:mm:ss.
                    .WriteAttributeString("timeStamp", VB.Format(Now, "yyyy-MM-dd") + "T" + VB.Format(Now, "HH:mm:ss"))
                    ' The element text lists north, then east, then elevation, separated by single
                    ' spaces. It must follow every WriteAttributeString call, because the writer
                    ' does not accept attributes once element content has started.
                    .WriteString(StrEstr(2) + " " + StrEstr(1) + " " + StrEstr(3))
                    .WriteEndElement()
                Else
                    ' This is the grid-only form, used when the latitude reads as 0. It has no
                    ' latitude, longitude or ellipsoidHeight attributes, whatever OpAgg3 says.
                    .WriteStartElement("CgPoint")
                    .WriteAttributeString("name", StrEstr(0))
                    .WriteAttributeString("oID", StrEstr(0))
                    .WriteAttributeString("code", StrEstr(4))
                    .WriteAttributeString("desc", StrEstr(4))
                    .WriteAttributeString("role", "measured")
                    .WriteAttributeString("timeStamp", VB.Format(Now, "yyyy-MM-dd") + "T" + VB.Format(Now, "HH:mm:ss"))
                    .WriteString(StrEstr(2) + " " + StrEstr(1) + " " + StrEstr(3))
                    .WriteEndElement()
                End If
                ' nrf is raised for every list row, whichever branch wrote it.
                nrf = nrf + 1
            Next j

            'chiudura del file
            '•••••••••••••••••
            .WriteEndElement()
            ' The WriteEndElement call above closes CgPoints, and this one closes the LandXML
            ' root. WriteEndDocument then ends the document.
            .WriteEndElement()
            .WriteEndDocument()
            ' Close flushes the writer and releases the file. There is no Using block, so this
            ' explicit call is what frees FileStrum for other programs.
            .Close()
            .Dispose()
        End With
        ' The method has no path that returns False.
        Return True
    End Function

    ''' <summary>
    ''' Writes RW5 text records, one per line: a job header, a mode line and a comment line,
    ''' followed by one or two point records per row, depending on OpAgg1 and OpAgg2. The Using
    ''' block closes the file even if a write throws.
    ''' </summary>
    Private Function Esporta_CarlsonRW5(ByVal FileStrum As String) As Boolean
        ' The shared counter nrf is reset here, so after the loop it equals the number of list
        ' rows.
        nrf = 0
        'Esporta i punti nel formato RW5 utilizzato dai sistemi Carlson
        '••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••
        Using sw As New IO.StreamWriter(FileStrum, False, System.Text.Encoding.Default) 'apre il file in scrittura
            'scrittura dell'intestazione
            Dim NomeJob As String = TxtNomeJob.Text.Trim.Replace(",", "_").Replace(" ", "_")
            ' Commas and spaces in the job name become underscores, so the name cannot split the
            ' comma-separated header. A blank name falls back to a fixed default.
            If NomeJob = "" Then NomeJob = "Drasanex"
            ' The JB header carries the job name and the current date and time. For example:
            ' JB,NMsite_1,DT03-14-2024,TM09-05-00.
            sw.WriteLine("JB,NM" & NomeJob & ",DT" & VB.Format(Now, "MM-dd-yyyy") & ",TM" & VB.Format(Now, "HH-mm-ss"))
            ' The mode line is fixed text and does not depend on the form's settings.
            sw.WriteLine("MO,AD0,UN1,SF1.00000000,EC0,EO0.0")
            ' A line starting with two dashes is the comment record that follows the header.
            sw.WriteLine("--Drasanex")

            'scrittura punti
            '•••••••••••••••
            Dim i As Integer
            Dim StrApp As String
            Dim VarLat, VarLon As Double
            ' Rows are read with the same field layout as the LandXML export: 0 name, 1 east, 2
            ' north, 3 elevation, 4 code, 5 and 6 latitude and longitude, 7 ellipsoid height.
            For i = 1 To ListOut.Items.Count
                StrApp = ListOut.Items(i - 1).ToString
                Call estrai(",", StrApp, 8)
                ' Val reads an empty or non-numeric latitude field as 0, so such a row is written
                ' as a grid-only record. Val always takes a dot as the decimal separator, as in
                ' the lines below.
                If Val(StrEstr(5)) <> 0 Then
                    ' The raw latitude and longitude values are passed to RadToDeg_1 with 3 as its
                    ' second argument. The returned text goes into the LA and LN fields.
                    VarLat = Val(StrEstr(5))
                    VarLon = Val(StrEstr(6))
                    ' The two record types are independent: with both OpAgg1 and OpAgg2 checked,
                    ' one row writes a GPS record and then an SP record. With neither checked, the
                    ' row writes nothing.
                    If OpAgg1.Checked Then
                        sw.WriteLine("GPS,PN" + StrEstr(0) + ",LA" + RadToDeg_1(VarLat, 3) + ",LN" + RadToDeg_1(VarLon, 3) + ",EL" + StrEstr(7) + ",--" + StrEstr(4).Replace(",", "_"))
                    End If
                    ' An SP record writes north before east. Commas in the code are replaced with
                    ' underscores so that the text after the two dashes stays a single field.
                    If OpAgg2.Checked Then
                        sw.WriteLine("SP,PN" + StrEstr(0) + ",N " + StrEstr(2) + ",E " + StrEstr(1) + ",EL" + StrEstr(3) + ",--" + StrEstr(4).Replace(",", "_"))
                    End If
                Else
                    ' A row without latitude can only produce an SP record. If OpAgg2 is
                    ' unchecked, the row is skipped, but it is still counted below.
                    If OpAgg2.Checked Then sw.WriteLine("SP,PN" + StrEstr(0) + ",N " + StrEstr(2) + ",E " + StrEstr(1) + ",EL" + StrEstr(3) + ",--" + StrEstr(4).Replace(",", "_"))
                End If
                ' nrf counts rows read, not lines written, so it can be larger than the number of
                ' point records in the file.
                nrf = nrf + 1
            Next i
        End Using 'chiude il file
        ' The file is already closed by End Using when True is returned.
        Return True
    End Function

    ''' <summary>
    ''' Writes a job XML file in three parts: a FieldBook with unit settings, a Reductions section
    ''' with one Point per list row, and an Environment section. The Environment holds display
    ''' settings and a CoordinateSystem chosen by Libretto.TipoTrasfGPS and Libretto.TipoAltiGPS.
    ''' The mean of the grid coordinates, gathered while the points are written, feeds the height
    ''' values of the coordinate system. That is why the points must be written before the
    ''' CoordinateSystem section.
    ''' </summary>
    Private Function Esporta_TrimbleXML(ByVal FileStrum As String) As Boolean
        'Esporta i punti nel formato Trimble GNSS
        '••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••
        Dim xmlw As New XmlTextWriter(FileStrum, System.Text.Encoding.UTF8)
        Dim j As Integer
        Dim txt As String
        Dim ilength As String
        Dim Param As Double
        Dim ContaPunt As Integer
        Dim BaseATimes As Co3D
        ' HoCordTrasf is set only by the Select cases that write a real projection. It decides
        ' whether the user is told afterwards to check the coordinate system on the controller.
        Dim HoCordTrasf As Boolean = False
        'definizione del nome del lavoro
        Dim NomeJob As String = TxtNomeJob.Text.Trim.Replace(",", "_").Replace(" ", "_")
        ' Commas and spaces become underscores, as in the RW5 export. An empty name is replaced by
        ' the fixed default before it goes into the jobName attribute.
        If NomeJob = "" Then NomeJob = "Drasanex"
        With xmlw
            'scrittura dell'intestazione
            .WriteStartDocument(True) 'apre l'intestazione
            .Formatting = Formatting.Indented
            .Indentation = 2
            ' JOBFile is the root element. FieldBook, Reductions and Environment are written as
            ' its children, one after another.
            .WriteStartElement("JOBFile")
            .WriteAttributeString("jobName", NomeJob)
            .WriteAttributeString("version", "5.70")
            .WriteAttributeString("product", "Drasanex")
            .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
            .WriteAttributeString("xsi:schemaLocation", "http://www.trimble.com/schema/JobXML/5_7 http://www.trimble.com/schema/JobXML/5_7/JobXMLSchema-5.71.xsd")
            ' The FieldBook holds only the UnitsRecord. It is closed before any point is written.
            .WriteStartElement("FieldBook")
            .WriteStartElement("UnitsRecord")
            .WriteAttributeString("ID", "00000002")
            .WriteAttributeString("TimeStamp", VB.Format(Now, "yyyy-MM-dd") + "T" + VB.Format(Now, "HH:mm:ss"))
            .WriteStartElement("DistanceUnits")
            .WriteString("Metres")
            .WriteEndElement()
            .WriteStartElement("HeightUnits")
            .WriteString("Metres")
            .WriteEndElement()
            .WriteStartElement("AngleUnits")
            .WriteString("DMSDegrees")
            .WriteEndElement()
            .WriteStartElement("LatitudeLongitudeUnits")
            .WriteString("DMSDegrees")
            .WriteEndElement()
            .WriteStartElement("CoordinateOrder")
            .WriteString("East-North-Elevation")
            .WriteEndElement()

            .WriteEndElement() 'UnitsRecord
            .WriteEndElement() 'FieldBook

            'scrittura punti
            '•••••••••••••••

            'scrittura nella sezione campo
            .WriteStartElement("Reductions")
            ' The counter starts at 9 and is raised before each use, so the first Point ID is 10.
            ' Each ID is zero-padded to 8 characters.
            ContaPunt = 9 '8 posizioni su un carattere
            ' The loop visits every item once through the index j - 1. An empty list leaves the
            ' Reductions element with no points.
            For j = 1 To ListOut.Items.Count
                txt = ListOut.Items(j - 1).ToString
                Call estrai(",", txt, 8)

                ' IDs are given in list order and go up by one for every row, whichever branch
                ' writes the row.
                ContaPunt = ContaPunt + 1
                ' Both branches write the same Point, ID and Grid content. Only the
                ' non-zero-latitude branch can add the WGS84 block.
                If Val(StrEstr(5)) <> 0 Then
                    .WriteStartElement("Point")
                    ' The padding length is 8 minus the number of digits. For example, ContaPunt
                    ' 123 has 3 digits, so five zeros are added, giving 00000123.
                    ilength = New String("0"c, 8 - ContaPunt.ToString.Trim.Length) + ContaPunt.ToString.Trim
                    .WriteElementString("ID", ilength)
                    ilength = ""
                    .WriteElementString("Name", StrEstr(0))
                    .WriteElementString("Code", StrEstr(4))
                    .WriteElementString("SurveyMethod", "KeyedIn")
                    .WriteElementString("Classification", "Normal")

                    .WriteStartElement("Grid")
                    .WriteElementString("East", StrEstr(1))
                    .WriteElementString("North", StrEstr(2))
                    .WriteElementString("Elevation", StrEstr(3))
                    ' Each row's east, north and elevation values are added to BaseATimes as
                    ' running sums. After the loop they are divided by the row count to give the
                    ' mean point.
                    BaseATimes.x = BaseATimes.x + Val(StrEstr(1))
                    BaseATimes.y = BaseATimes.y + Val(StrEstr(2))
                    BaseATimes.z = BaseATimes.z + Val(StrEstr(3))
                    .WriteEndElement()

                    ' The WGS84 block is written only when OpAgg4 is checked and the latitude is
                    ' non-zero.
                    If OpAgg4.Checked Then
                        .WriteStartElement("WGS84")
                        Param = Val(StrEstr(5))
                        ' Radians are converted to decimal degrees, as in the LandXML export. For
                        ' example, 0.5 radians gives about 28.647889756541160.
                        Param = Param * 180 / Math.PI
                        .WriteElementString("Latitude", MyOutFormat(Param, "0.000000000000000", 0))
                        Param = Val(StrEstr(6))
                        Param = Param * 180 / Math.PI
                        .WriteElementString("Longitude", MyOutFormat(Param, "0.000000000000000", 0))
                        .WriteElementString("Height", StrEstr(7))
                        .WriteEndElement() 'WGS84
                    End If

                    .WriteEndElement() 'Point
                Else
                    ' This branch is used for rows whose latitude field reads as 0. It writes the
                    ' grid data and adds to the running sums, but writes no geographic block.
                    .WriteStartElement("Point")
                    ilength = New String("0"c, 8 - ContaPunt.ToString.Trim.Length) + ContaPunt.ToString.Trim
                    .WriteElementString("ID", ilength)
                    ilength = ""
                    .WriteElementString("Name", StrEstr(0))
                    .WriteElementString("Code", StrEstr(4))
                    .WriteElementString("SurveyMethod", "KeyedIn")
                    .WriteElementString("Classification", "Normal")

                    .WriteStartElement("Grid")
                    .WriteElementString("East", StrEstr(1))
                    .WriteElementString("North", StrEstr(2))
                    .WriteElementString("Elevation", StrEstr(3))
                    BaseATimes.x = BaseATimes.x + Val(StrEstr(1))
                    BaseATimes.y = BaseATimes.y + Val(StrEstr(2))
                    BaseATimes.z = BaseATimes.z + Val(StrEstr(3))
                    .WriteEndElement()

                    .WriteEndElement() 'Point
                End If
                nrf = nrf + 1
            Next j
            'trova il punto medio
            BaseATimes.x = BaseATimes.x / ListOut.Items.Count
            BaseATimes.y = BaseATimes.y / ListOut.Items.Count
            BaseATimes.z = BaseATimes.z / ListOut.Items.Count
            ' Reductions is closed here. Environment then opens as the next child of JOBFile.
            .WriteEndElement() 'Reductions

            'scrittura degli elementi di ambiente
            '••••••••••••••••••••••••••••••••••••
            .WriteStartElement("Environment")
            ' The display settings are fixed values, written in the same way for every job.
            .WriteStartElement("DisplaySettings")
            .WriteElementString("DistanceUnits", "Metres")
            .WriteElementString("HeightUnits", "Metres")
            .WriteElementString("AngleUnits", "DMSDegrees")
            .WriteElementString("AzimuthFormat", "Azimuth")
            .WriteElementString("LatitudeLongitudeUnits", "DMSDegrees")
            .WriteElementString("CoordinateOrder", "East-North-Elevation")
            .WriteElementString("TemperatureUnits", "Celsius")
            .WriteElementString("PressureUnits", "MilliBar")
            .WriteElementString("GradeUnits", "Percentage")
            .WriteElementString("AreaUnits", "SquareMetres")
            .WriteElementString("VolumeUnits", "CubicMetres")
            .WriteElementString("StationingFormat", "1+000.0")
            .WriteElementString("StationIndexIncrement", "1")
            .WriteEndElement() 'display settings

            'scrittura delle trasformazioni da riportare nel sistema
            .WriteStartElement("CoordinateSystem")
            ' Libretto.TipoTrasfGPS selects which projection, datum and adjustment elements make
            ' up the CoordinateSystem. Cases 1, 2, 3, 10 and 13 also set HoCordTrasf.
            Select Case Libretto.TipoTrasfGPS
                Case 1 'nazionale
                    'scrittura della sezione di trasformazione
                    HoCordTrasf = True
                    ' Case 1 leaves the system, zone and datum names empty. It writes a plane
                    ' projection centred on Libretto.Param1 and Param2, with no datum.
                    .WriteElementString("SystemName", "")
                    .WriteElementString("ZoneName", "")
                    .WriteElementString("DatumName", "")
                    .WriteStartElement("Ellipsoid")
                    .WriteElementString("EarthRadius", "6378137")
                    .WriteElementString("Flattening", "0.00335281067183")
                    .WriteEndElement() 'ellisoide
                    .WriteStartElement("Projection")
                    .WriteElementString("Type", "Plane")
                    .WriteElementString("ShiftGridFileName", "") 'ShiftGridFileName
                    ' Param1 and Param2 are treated as radians and written as degrees with 12
                    ' decimals.
                    .WriteElementString("CentralLatitude", MyOutFormat(Libretto.Param1 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("CentralLongitude", MyOutFormat(Libretto.Param2 * 180 / Math.PI, "0.000000000000", 0))
                    ' The mean elevation of the exported points becomes the origin height. The
                    ' same value is written to ProjectLocationHeight and to the combined scale
                    ' factor location.
                    .WriteElementString("OriginHeight", MyOutFormat(BaseATimes.z, "0.000000000000", 0)) 'Origin Height è l'ondulazione quota qsl GPS media
                    .WriteElementString("FalseNorthing", "0")
                    .WriteElementString("FalseEasting", "0")
                    .WriteElementString("OriginElevation", "0")
                    .WriteElementString("Scale", "1")
                    .WriteElementString("Rotation", "0")
                    .WriteElementString("SouthAzimuth", "false")
                    .WriteElementString("GridOrientation", "IncreasingNorthEast")
                    .WriteElementString("ApplySeaLevelCorrection", "true")
                    .WriteEndElement() 'Projection
                    .WriteStartElement("LocalSite")
                    .WriteElementString("Type", "Grid")
                    .WriteElementString("ProjectLocationLatitude", "")
                    .WriteElementString("ProjectLocationLongitude", "")
                    .WriteElementString("ProjectLocationHeight", MyOutFormat(BaseATimes.z, "0.000000000000", 0))
                    .WriteEndElement() 'LocalSite
                    .WriteStartElement("Datum")
                    .WriteElementString("Type", "NoDatum")
                    .WriteEndElement() 'Datum
                    ' A plane adjustment is written only when FattScala is greater than zero. A
                    ' zero or negative factor writes NoAdjustment instead. The same test is
                    ' repeated in cases 2, 3, 10 and 13.
                    If Libretto.FattScala > 0 Then
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "PlaneAdjustment")
                        .WriteElementString("OriginNorth", "0")
                        .WriteElementString("OriginEast", "0")
                        ' Traslazione.y is written as the north translation and Traslazione.x as
                        ' the east translation. Rotazione is converted from radians to degrees.
                        .WriteElementString("TranslationNorth", MyOutFormat(Libretto.Traslazione.y, "0.000000000000", 0))
                        .WriteElementString("TranslationEast", MyOutFormat(Libretto.Traslazione.x, "0.000000000000", 0))
                        .WriteElementString("Rotation", MyOutFormat(Libretto.Rotazione * 180 / Math.PI, "0.000000000000", 0))
                        .WriteElementString("ScaleFactor", MyOutFormat(Libretto.FattScala, "0.000000000000", 0))
                        .WriteEndElement() 'Horizontal Adjustment
                    Else
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "NoAdjustment")
                        .WriteEndElement() 'Horizontal Adjustment
                    End If
                    ' The combined scale factor is fixed at 1, located at the projection centre
                    ' and the mean height.
                    .WriteStartElement("CombinedScaleFactor")
                    .WriteStartElement("Location")
                    .WriteElementString("Latitude", MyOutFormat(Libretto.Param1 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("Longitude", MyOutFormat(Libretto.Param2 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("Height", MyOutFormat(BaseATimes.z, "0.000000000000", 0))
                    .WriteEndElement() 'location
                    .WriteElementString("Scale", "1")
                    .WriteEndElement() 'CombinedScaleFactor
                ' Case 2 writes a northern-hemisphere UTM zone numbered by Libretto.FusoUTM.
                Case 2 'utm
                    'scrittura della sezione di trasformazione
                    HoCordTrasf = True
                    .WriteElementString("SystemName", "World wide/UTM")
                    .WriteElementString("ZoneName", Libretto.FusoUTM.ToString.Trim + " North")
                    .WriteElementString("DatumName", "WGS 1984")
                    .WriteStartElement("Ellipsoid")
                    .WriteElementString("EarthRadius", "6378137")
                    .WriteElementString("Flattening", "0.00335281067183")
                    .WriteEndElement() 'ellisoide
                    .WriteStartElement("Projection")
                    .WriteElementString("Type", "UniversalTransverseMercator")
                    .WriteElementString("ShiftGridFileName", "") 'ShiftGridFileName
                    .WriteElementString("CentralLatitude", "0")
                    ' The central meridian is FusoUTM × 6 − 183. For example, zone 32 gives 32 × 6
                    ' − 183 = 9, and zone 33 gives 15.
                    .WriteElementString("CentralLongitude", (Libretto.FusoUTM * 6 - 183).ToString.Trim)
                    .WriteElementString("FalseNorthing", "0")
                    .WriteElementString("FalseEasting", "500000")
                    .WriteElementString("Scale", "0.9996")
                    .WriteElementString("SouthAzimuth", "false")
                    .WriteElementString("GridOrientation", "IncreasingNorthEast")
                    .WriteElementString("ApplySeaLevelCorrection", "true")
                    .WriteEndElement() 'Projection
                    .WriteStartElement("LocalSite")
                    .WriteElementString("Type", "Grid")
                    .WriteElementString("ProjectLocationLatitude", "")
                    .WriteElementString("ProjectLocationLongitude", "")
                    .WriteElementString("ProjectLocationHeight", MyOutFormat(BaseATimes.z, "0.000000000000", 0))
                    .WriteEndElement() 'LocalSite
                    .WriteStartElement("Datum")
                    ' The seven-parameter datum is written with every rotation and translation at
                    ' 0 and a scale of 1.
                    .WriteElementString("Type", "SevenParameter")
                    .WriteElementString("Direction", "WGS84ToLocal")
                    .WriteElementString("EarthRadius", "6378137")
                    .WriteElementString("Flattening", "0.00335281067183")
                    .WriteElementString("RotationX", "0")
                    .WriteElementString("RotationY", "0")
                    .WriteElementString("RotationZ", "0")
                    .WriteElementString("TranslationX", "0") 'GridToEllAterZ
                    .WriteElementString("TranslationY", "0") 'GridToEllAterZ
                    .WriteElementString("TranslationZ", "0") 'GridToEllAterZ
                    .WriteElementString("Scale", "1")
                    .WriteEndElement() 'Datum
                    If Libretto.FattScala > 0 Then
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "PlaneAdjustment")
                        .WriteElementString("OriginNorth", "0")
                        .WriteElementString("OriginEast", "0")
                        .WriteElementString("TranslationNorth", MyOutFormat(Libretto.Traslazione.y, "0.000000000000", 0))
                        .WriteElementString("TranslationEast", MyOutFormat(Libretto.Traslazione.x, "0.000000000000", 0))
                        .WriteElementString("Rotation", MyOutFormat(Libretto.Rotazione * 180 / Math.PI, "0.000000000000", 0))
                        .WriteElementString("ScaleFactor", MyOutFormat(Libretto.FattScala, "0.000000000000", 0))
                        .WriteEndElement() 'Horizontal Adjustment
                    Else
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "NoAdjustment")
                        .WriteEndElement() 'Horizontal Adjustment
                    End If
                    ' In the UTM case the combined scale factor location has empty coordinates,
                    ' height 0 and an empty Scale value.
                    .WriteStartElement("CombinedScaleFactor")
                    .WriteStartElement("Location")
                    .WriteElementString("Latitude", "")
                    .WriteElementString("Longitude", "")
                    .WriteElementString("Height", "0")
                    .WriteEndElement() 'location
                    .WriteElementString("Scale", "")
                    .WriteEndElement() 'CombinedScaleFactor
                ' Cases 3 and 10 write the Rome 1940 system with one of two Gauss-Boaga zones.
                ' FusoUTM 33 or 34 selects the east zone. Any other value, including 32, selects
                ' the west zone.
                Case 3, 10
                    'scrittura della sezione di trasformazione
                    HoCordTrasf = True
                    .WriteElementString("SystemName", "Italy/Rome 1940")
                    ' The same FusoUTM test is used again below to choose the matching projection
                    ' parameters. The zone name and the projection therefore always agree.
                    If Libretto.FusoUTM = 33 Or Libretto.FusoUTM = 34 Then
                        .WriteElementString("ZoneName", "Gauss Boaga Est ItalGeo 90")
                    Else
                        .WriteElementString("ZoneName", "Gauss Boaga Ovest ItalGeo 90")
                    End If
                    .WriteElementString("DatumName", "Rome 1940")
                    .WriteStartElement("Ellipsoid")
                    .WriteElementString("EarthRadius", "6378388")
                    .WriteElementString("Flattening", "0.003367003367")
                    .WriteEndElement() 'ellisoide OK
                    ' The east branch writes central longitude 15 and false easting 2520000. The
                    ' west branch writes 9 and 1500000. Both use scale 0.9996.
                    If Libretto.FusoUTM = 33 Or Libretto.FusoUTM = 34 Then
                        .WriteStartElement("Projection")
                        .WriteElementString("Type", "TransverseMercator")
                        .WriteElementString("ShiftGridFileName", "") 'ShiftGridFileName
                        .WriteElementString("CentralLatitude", "0")
                        .WriteElementString("CentralLongitude", "15")
                        .WriteElementString("FalseNorthing", "0")
                        .WriteElementString("FalseEasting", "2520000")
                        .WriteElementString("Scale", "0.9996")
                        .WriteElementString("SouthAzimuth", "false")
                        .WriteElementString("GridOrientation", "IncreasingNorthEast")
                        .WriteElementString("ApplySeaLevelCorrection", "true")
                        .WriteEndElement() 'Projection OK
                    Else
                        .WriteStartElement("Projection")
                        .WriteElementString("Type", "TransverseMercator")
                        .WriteElementString("ShiftGridFileName", "") 'ShiftGridFileName
                        .WriteElementString("CentralLatitude", "0")
                        .WriteElementString("CentralLongitude", "9")
                        .WriteElementString("FalseNorthing", "0")
                        .WriteElementString("FalseEasting", "1500000")
                        .WriteElementString("Scale", "0.9996")
                        .WriteElementString("SouthAzimuth", "false")
                        .WriteElementString("GridOrientation", "IncreasingNorthEast")
                        .WriteElementString("ApplySeaLevelCorrection", "true")
                        .WriteEndElement() 'Projection
                    End If
                    .WriteStartElement("LocalSite")
                    .WriteElementString("Type", "Grid")
                    .WriteElementString("ProjectLocationLatitude", "")
                    .WriteElementString("ProjectLocationLongitude", "")
                    .WriteElementString("ProjectLocationHeight", MyOutFormat(BaseATimes.z, "0.000000000000", 0))
                    .WriteEndElement() 'LocalSite
                    ' The datum is written as a fixed three-parameter shift from WGS84 to the
                    ' local system.
                    .WriteStartElement("Datum")
                    .WriteElementString("Type", "ThreeParameter")
                    .WriteElementString("Direction", "WGS84ToLocal")
                    .WriteElementString("EarthRadius", "6378137")
                    .WriteElementString("Flattening", "0.00335281067183")
                    .WriteElementString("TranslationX", "225")
                    .WriteElementString("TranslationY", "65")
                    .WriteElementString("TranslationZ", "-9")
                    .WriteEndElement() 'Datum OK
                    If Libretto.FattScala > 0 Then
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "PlaneAdjustment")
                        .WriteElementString("OriginNorth", "0")
                        .WriteElementString("OriginEast", "0")
                        .WriteElementString("TranslationNorth", MyOutFormat(Libretto.Traslazione.y, "0.000000000000", 0))
                        .WriteElementString("TranslationEast", MyOutFormat(Libretto.Traslazione.x, "0.000000000000", 0))
                        .WriteElementString("Rotation", MyOutFormat(Libretto.Rotazione * 180 / Math.PI, "0.000000000000", 0))
                        .WriteElementString("ScaleFactor", MyOutFormat(Libretto.FattScala, "0.000000000000", 0))
                        .WriteEndElement() 'Horizontal Adjustment
                    Else
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "NoAdjustment")
                        .WriteEndElement() 'Horizontal Adjustment
                    End If
                    .WriteStartElement("CombinedScaleFactor")
                    .WriteStartElement("Location")
                    .WriteElementString("Latitude", "")
                    .WriteElementString("Longitude", "")
                    .WriteElementString("Height", "0")
                    .WriteEndElement() 'location
                    .WriteElementString("Scale", "1")
                    .WriteEndElement() 'CombinedScaleFactor
                ' Case 13 writes a transverse Mercator projection. Its centre comes from Param1
                ' and Param2, converted from radians to degrees, and its origin height and scale
                ' come from Param3 and Param4.
                Case 13 'nazionale utilizzata su file esportato da Jobxml provenienti da Obsato ITR98
                    'scrittura della sezione di trasformazione
                    HoCordTrasf = True
                    .WriteElementString("SystemName", "")
                    .WriteElementString("ZoneName", "")
                    .WriteElementString("DatumName", "")
                    .WriteStartElement("Ellipsoid")
                    .WriteElementString("EarthRadius", "6378137")
                    .WriteElementString("Flattening", "0.00335281067183")
                    .WriteEndElement() 'ellisoide
                    .WriteStartElement("Projection")
                    .WriteElementString("Type", "TransverseMercator")
                    .WriteElementString("ShiftGridFileName", "") 'ShiftGridFileName
                    ' Unlike case 1, the origin height here is Libretto.Param3, not the mean
                    ' elevation of the points. Only ProjectLocationHeight still uses the mean.
                    .WriteElementString("CentralLatitude", MyOutFormat(Libretto.Param1 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("CentralLongitude", MyOutFormat(Libretto.Param2 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("OriginHeight", MyOutFormat(Libretto.Param3, "0.000000000000", 0)) 'Origin Height è l'ondulazione quota qsl GPS media
                    .WriteElementString("FalseNorthing", "0")
                    .WriteElementString("FalseEasting", "0")
                    ' The projection scale is taken from Libretto.Param4, while the combined scale
                    ' factor below stays fixed at 1.
                    .WriteElementString("Scale", MyOutFormat(Libretto.Param4, "0.000000000000", 0))
                    .WriteElementString("SouthAzimuth", "false")
                    .WriteElementString("GridOrientation", "IncreasingNorthEast")
                    .WriteElementString("ApplySeaLevelCorrection", "true")
                    .WriteEndElement() 'Projection
                    .WriteStartElement("LocalSite")
                    .WriteElementString("Type", "Grid")
                    .WriteElementString("ProjectLocationLatitude", "")
                    .WriteElementString("ProjectLocationLongitude", "")
                    .WriteElementString("ProjectLocationHeight", MyOutFormat(BaseATimes.z, "0.000000000000", 0))
                    .WriteEndElement() 'LocalSite
                    .WriteStartElement("Datum")
                    .WriteElementString("Type", "NoDatum")
                    .WriteEndElement() 'Datum
                    If Libretto.FattScala > 0 Then
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "PlaneAdjustment")
                        .WriteElementString("OriginNorth", "0")
                        .WriteElementString("OriginEast", "0")
                        .WriteElementString("TranslationNorth", MyOutFormat(Libretto.Traslazione.y, "0.000000000000", 0))
                        .WriteElementString("TranslationEast", MyOutFormat(Libretto.Traslazione.x, "0.000000000000", 0))
                        .WriteElementString("Rotation", MyOutFormat(Libretto.Rotazione * 180 / Math.PI, "0.000000000000", 0))
                        .WriteElementString("ScaleFactor", MyOutFormat(Libretto.FattScala, "0.000000000000", 0))
                        .WriteEndElement() 'Horizontal Adjustment
                    Else
                        .WriteStartElement("HorizontalAdjustment")
                        .WriteElementString("Type", "NoAdjustment")
                        .WriteEndElement() 'Horizontal Adjustment
                    End If
                    .WriteStartElement("CombinedScaleFactor")
                    .WriteStartElement("Location")
                    .WriteElementString("Latitude", MyOutFormat(Libretto.Param1 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("Longitude", MyOutFormat(Libretto.Param2 * 180 / Math.PI, "0.000000000000", 0))
                    .WriteElementString("Height", MyOutFormat(Libretto.Param3, "0.000000000000", 0))
                    .WriteEndElement() 'location
                    .WriteElementString("Scale", "1")
                    .WriteEndElement() 'CombinedScaleFactor
                ' Any other TipoTrasfGPS value writes no projection, no datum and no adjustment.
                ' LocalSite and CombinedScaleFactor are omitted, and HoCordTrasf stays False, so
                ' no message is shown.
                Case Else
                    'sistema senza proiezione ne trasformazioni
                    .WriteElementString("SystemName", "")
                    .WriteElementString("ZoneName", "")
                    .WriteElementString("DatumName", "")
                    .WriteStartElement("Ellipsoid")
                    .WriteElementString("EarthRadius", "6378137")
                    .WriteElementString("Flattening", "0.00335281067183")
                    .WriteEndElement() 'ellisoide
                    .WriteStartElement("Projection")
                    .WriteElementString("Type", "NoProjection")
                    .WriteEndElement() 'Projection
                    .WriteStartElement("Datum")
                    .WriteElementString("Type", "NoDatum")
                    .WriteEndElement() 'Datum
                    .WriteStartElement("HorizontalAdjustment")
                    .WriteElementString("Type", "NoAdjustment")
                    .WriteEndElement() 'Horizontal Adjustment
            End Select
            'definizione delle trasformazioni altimetriche da riportare nel sistema
            '••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••••
            Select Case Libretto.TipoAltiGPS
                ' The vertical adjustment is written after the Select on TipoTrasfGPS, inside the
                ' same CoordinateSystem element, whatever projection was chosen.
                Case 0
                    .WriteStartElement("VerticalAdjustment")
                    .WriteElementString("Type", "NoAdjustment")
                    .WriteEndElement() 'VerticalAdjustment
                ' An inclined plane with both slopes at 0 reduces to a constant height shift.
                Case 1 'rettifica altimetrica con ondulazione media
                    .WriteStartElement("VerticalAdjustment")
                    .WriteElementString("Type", "InclinedPlane")
                    .WriteElementString("OriginNorth", "0")
                    .WriteElementString("OriginEast", "0")
                    .WriteElementString("SlopeNorthPerUnit", "0")
                    .WriteElementString("SlopeEastPerUnit", "0")
                    ' The constant is the mean undulation with its sign reversed. For example,
                    ' OndulMedia 47.3 is written as -47.300000000000.
                    .WriteElementString("ConstantAdjustment", MyOutFormat(-Libretto.OndulMedia, "0.000000000000", 0))
                    .WriteEndElement() 'VerticalAdjustment
                ' Any TipoAltiGPS value other than 0 or 1 gives the same NoAdjustment block as
                ' case 0.
                Case Else
                    .WriteStartElement("VerticalAdjustment")
                    .WriteElementString("Type", "NoAdjustment")
                    .WriteEndElement() 'VerticalAdjustment
            End Select
            'chiusura del file
            '•••••••••••••••••
            .WriteEndElement() 'CoordinateSystem

            ' The call above closes CoordinateSystem, this one closes Environment, and the next
            ' closes the JOBFile root.
            .WriteEndElement() 'Environment
            .WriteEndElement() 'fine file

            ' The document is ended and the file closed before any message is shown.
            .WriteEndDocument()
            .Close()
            .Dispose()
        End With
        ' The reminder about the exported reference system appears only when one of the projection
        ' cases ran. Its title and text are translated through Traduci using striLingua and the
        ' TabMsg table.
        If HoCordTrasf Then MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nel file è stato inserito anche il sistema di riferimento ricavato dal libretto. Verificare nel controller la correttezza dello stesso e, se necessario, apportare le dovute modifiche", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Creazione sistema riferimento", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' True is returned whether or not a coordinate system was written.
        Return True
    End Function

#End Region

End Class
