' Stand-in for DotSpatial.Projections (not served): only the members 005_ShapeFile's ReadWriteShape calls.
' A projection is its WKT text (the content of a .prj); FromEpsgCode builds the WKT of the codes the suite
' uses (geographic WGS 84 and ETRS89, and their UTM zones), any other code gives a projection with no WKT.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Projections

    Public Class ProjectionInfo

        Friend ReadOnly Property Wkt As String

        Friend Sub New(wkt As String)
            Me.Wkt = If(wkt, "").Trim()
        End Sub

        Public Shared Function FromEpsgCode(code As Integer) As ProjectionInfo
            Dim wkt As String = ""
            If code = 4326 OrElse code = 4258 Then
                wkt = Geographic(code)
            ElseIf code >= 32601 AndAlso code <= 32660 Then
                wkt = Utm("WGS 84", 4326, code - 32600, code)
            ElseIf code >= 25828 AndAlso code <= 25838 Then
                wkt = Utm("ETRS89", 4258, code - 25800, code)
            End If
            Return New ProjectionInfo(wkt)
        End Function

        ''' <summary>"+init=EPSG:n" when the outer CRS of the WKT carries an EPSG authority, else empty.</summary>
        Public Function ToProj4String() As String
            For Each m As Match In Regex.Matches(Wkt, "AUTHORITY\[\s*""EPSG""\s*,\s*""?(\d+)""?\s*\]", RegexOptions.IgnoreCase)
                Dim before = Wkt.Substring(0, m.Index)
                Dim depth = before.Count(Function(c) c = "["c OrElse c = "("c) - before.Count(Function(c) c = "]"c OrElse c = ")"c)
                If depth = 1 Then Return "+init=EPSG:" & m.Groups(1).Value
            Next
            Return ""
        End Function

        Private Shared Function Authority(code As Integer) As String
            Return "AUTHORITY[""EPSG"",""" & code.ToString(CultureInfo.InvariantCulture) & """]"
        End Function

        Private Shared Function Geographic(code As Integer) As String
            Dim datum = If(code = 4326,
                "DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563," & Authority(7030) & "]," & Authority(6326) & "]",
                "DATUM[""European_Terrestrial_Reference_System_1989"",SPHEROID[""GRS 1980"",6378137,298.257222101," & Authority(7019) & "],TOWGS84[0,0,0,0,0,0,0]," & Authority(6258) & "]")
            Return "GEOGCS[""" & If(code = 4326, "WGS 84", "ETRS89") & """," & datum & ",PRIMEM[""Greenwich"",0," & Authority(8901) & "]," &
                "UNIT[""degree"",0.0174532925199433," & Authority(9122) & "]," & Authority(code) & "]"
        End Function

        Private Shared Function Utm(datumName As String, geographicCode As Integer, zone As Integer, code As Integer) As String
            Return String.Format(CultureInfo.InvariantCulture,
                "PROJCS[""{0} / UTM zone {1}N"",{2},PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0]," &
                "PARAMETER[""central_meridian"",{3}],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000]," &
                "PARAMETER[""false_northing"",0],UNIT[""metre"",1,{4}],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],{5}]",
                datumName, zone, Geographic(geographicCode), zone * 6 - 183, Authority(9001), Authority(code))
        End Function
    End Class

End Namespace
