' Stand-in for Google Earth's COM automation library (EARTHLib.ApplicationGE), a host program that cannot run
' here. It holds one view of the terrain: its centre, its range (the ground width shown, in metres) and the
' render window's aspect, read from EARTHLib.view beside this DLL when that file exists (lines Name=value:
' Latitude, Longitude, Range, Aspect), else 45 N 9 E, 1500 m, 0.75. Screen coordinates -1..1 (y = +1 at the
' top) map linearly onto the view; the terrain height is a smooth function of position.
Imports System.Globalization
Imports System.IO

Namespace EARTHLib

    Public Class PointOnTerrainGE
        Public Property Latitude As Double
        Public Property Longitude As Double
        Public Property Altitude As Double
    End Class

    Public Class ApplicationGE
        Private Const MetriGrado As Double = 111320.0
        Private CenterLatitude As Double = 45.0
        Private CenterLongitude As Double = 9.0
        Private Range As Double = 1500.0
        Private Aspect As Double = 0.75

        ''' <summary>The KML last handed to LoadKmlData (also written to EARTHLib.kml in the temp folder).</summary>
        Public Shared Property LastKml As String

        Public Sub New()
            Dim file = Path.Combine(Path.GetDirectoryName(GetType(ApplicationGE).Assembly.Location), "EARTHLib.view")
            If Not IO.File.Exists(file) Then Return
            For Each riga In IO.File.ReadAllLines(file)
                Dim p = riga.Split("="c)
                If p.Length <> 2 Then Continue For
                Dim v = Double.Parse(p(1).Trim, CultureInfo.InvariantCulture)
                Select Case p(0).Trim.ToLowerInvariant
                    Case "latitude" : CenterLatitude = v
                    Case "longitude" : CenterLongitude = v
                    Case "range" : Range = v
                    Case "aspect" : Aspect = v
                End Select
            Next
        End Sub

        Public ReadOnly Property IsInitialized As Integer
            Get
                Return 1
            End Get
        End Property

        Public Function GetRenderHwnd() As Integer
            Return 1
        End Function

        Public Function GetPointOnTerrainFromScreenCoords(ByVal x As Double, ByVal y As Double) As PointOnTerrainGE
            Dim lat = CenterLatitude + y * Range * Aspect / 2 / MetriGrado
            Dim lon = CenterLongitude + x * Range / 2 / (MetriGrado * Math.Cos(CenterLatitude * Math.PI / 180))
            Return New PointOnTerrainGE With {.Latitude = lat, .Longitude = lon, .Altitude = Quota(lat, lon)}
        End Function

        ''' <summary>Terrain height in metres above sea level: a gentle slope with rolling hills.</summary>
        Public Shared Function Quota(ByVal lat As Double, ByVal lon As Double) As Double
            Return 120 + 800 * (lat - 45) + 30 * Math.Sin(lon * 300) * Math.Cos(lat * 250)
        End Function

        Public Sub LoadKmlData(ByRef kmlData As String)
            LastKml = kmlData
            IO.File.WriteAllText(Path.Combine(Path.GetTempPath(), "EARTHLib.kml"), kmlData)
        End Sub
    End Class

End Namespace
