' Stand-in for the GMap.NET map providers (GMap.NET is not served here). A provider is only a name:
' the control reads its tiles from <tile folder>\<Name>\<zoom>\<x>\<y>.png when they are present.
' No tile server is contacted; the keys are kept but never sent anywhere.
Namespace MapProviders

    Public MustInherit Class GMapProvider
        Public ReadOnly Property Name As String

        Protected Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class GoogleMapProvider
        Inherits GMapProvider
        Public Shared ReadOnly Instance As New GoogleMapProvider("GoogleMap")
        Public Property ApiKey As String = ""
        Protected Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

    Public Class GoogleSatelliteMapProvider
        Inherits GoogleMapProvider
        Public Shared Shadows ReadOnly Instance As New GoogleSatelliteMapProvider()
        Private Sub New()
            MyBase.New("GoogleSatelliteMap")
        End Sub
    End Class

    Public Class GoogleHybridMapProvider
        Inherits GoogleMapProvider
        Public Shared Shadows ReadOnly Instance As New GoogleHybridMapProvider()
        Private Sub New()
            MyBase.New("GoogleHybridMap")
        End Sub
    End Class

    Public Class GoogleTerrainMapProvider
        Inherits GoogleMapProvider
        Public Shared Shadows ReadOnly Instance As New GoogleTerrainMapProvider()
        Private Sub New()
            MyBase.New("GoogleTerrainMap")
        End Sub
    End Class

    Public Class BingMapProvider
        Inherits GMapProvider
        Public Shared ReadOnly Instance As New BingMapProvider("BingMap")
        Public Property ClientKey As String = ""
        Protected Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

    Public Class BingSatelliteMapProvider
        Inherits BingMapProvider
        Public Shared Shadows ReadOnly Instance As New BingSatelliteMapProvider()
        Private Sub New()
            MyBase.New("BingSatelliteMap")
        End Sub
    End Class

    Public Class BingHybridMapProvider
        Inherits BingMapProvider
        Public Shared Shadows ReadOnly Instance As New BingHybridMapProvider()
        Private Sub New()
            MyBase.New("BingHybridMap")
        End Sub
    End Class

    ''' <summary>Providers with no settings of their own.</summary>
    Public Class PlainMapProvider
        Inherits GMapProvider
        Friend Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

    ''' <summary>
    ''' In GMap.NET, each of these named classes is itself a provider and its Instance has that
    ''' class's type. Here every Instance is a PlainMapProvider typed as GMapProvider, so it cannot
    ''' be cast to the named class.
    ''' </summary>
    Public NotInheritable Class OpenStreetMapProvider
        Public Shared ReadOnly Instance As GMapProvider = New PlainMapProvider("OpenStreetMap")
    End Class

    Public NotInheritable Class OpenCycleMapProvider
        Public Shared ReadOnly Instance As GMapProvider = New PlainMapProvider("OpenCycleMap")
    End Class

    Public NotInheritable Class OpenCycleLandscapeMapProvider
        Public Shared ReadOnly Instance As GMapProvider = New PlainMapProvider("OpenCycleLandscapeMap")
    End Class

    Public NotInheritable Class YandexMapProvider
        Public Shared ReadOnly Instance As GMapProvider = New PlainMapProvider("YandexMap")
    End Class

    Public NotInheritable Class YandexSatelliteMapProvider
        Public Shared ReadOnly Instance As GMapProvider = New PlainMapProvider("YandexSatelliteMap")
    End Class

    Public NotInheritable Class YandexHybridMapProvider
        Public Shared ReadOnly Instance As GMapProvider = New PlainMapProvider("YandexHybridMap")
    End Class

    ''' <summary>The same providers by name.</summary>
    Public NotInheritable Class GMapProviders
        Public Shared ReadOnly GoogleSatelliteMap As GMapProvider = GoogleSatelliteMapProvider.Instance
        Public Shared ReadOnly GoogleHybridMap As GMapProvider = GoogleHybridMapProvider.Instance
        Public Shared ReadOnly GoogleMap As GMapProvider = GoogleMapProvider.Instance
        Public Shared ReadOnly GoogleTerrainMap As GMapProvider = GoogleTerrainMapProvider.Instance
        Public Shared ReadOnly BingSatelliteMap As GMapProvider = BingSatelliteMapProvider.Instance
        Public Shared ReadOnly BingHybridMap As GMapProvider = BingHybridMapProvider.Instance
        Public Shared ReadOnly BingMap As GMapProvider = BingMapProvider.Instance
        Public Shared ReadOnly OpenStreetMap As GMapProvider = OpenStreetMapProvider.Instance
        Public Shared ReadOnly OpenCycleMap As GMapProvider = OpenCycleMapProvider.Instance
        Public Shared ReadOnly YandexSatelliteMap As GMapProvider = YandexSatelliteMapProvider.Instance
        Public Shared ReadOnly YandexHybridMap As GMapProvider = YandexHybridMapProvider.Instance
    End Class

End Namespace
