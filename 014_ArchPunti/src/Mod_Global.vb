''' <summary>
''' Types shared by the archive forms: a point read from an archive table for the map tab, and
''' a plane coordinate pair for the similarity fit.
''' </summary>
Public Module Mod_Global
    Public Structure PuntoArchivio
        Public Nome As String
        Public x As Double
        Public y As Double
        Public z As Double
        ''' <summary>Latitude and longitude in radians.</summary>
        Public Lat As Double
        Public Lon As Double
        Public Quota As Double
        Public Descr As String
        Public Sel As Boolean
    End Structure

    Public Structure CoordinatePair
        Public x As Double
        Public y As Double
    End Structure
End Module
