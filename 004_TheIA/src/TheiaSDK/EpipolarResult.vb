Namespace TheiaSDK
''' <summary>
''' Risultato epipolare dalla libreria Theia
''' </summary>
Public Class EpipolarResult
    Public Property IsValid As Boolean
    Public Property A As Single
    Public Property B As Single
    Public Property C As Single
    Public Property BaseImageName As String
    Public Property TargetImageName As String
    Public Property BasePixel As PixelCoordinate
    Public Property SamplePoints As New List(Of PixelCoordinate)
    Public Property BorderIntersections As New List(Of PixelCoordinate)
    Public Property ErrorMessage As String

    ''' <summary>
    ''' Calcola l'equazione della retta epipolare come stringa
    ''' </summary>
    Public Function GetEquationString() As String
        ' Each coefficient is shown with three decimals, using the current culture's decimal
        ' separator.
        Return $"{A:F3}x + {B:F3}y + {C:F3} = 0"
    End Function

    ''' <summary>
    ''' Distanza di un punto dalla retta epipolare
    ''' </summary>
    Public Function DistanceFromLine(point As PixelCoordinate) As Single
        ' Distance of a point from the line Ax + By + C = 0. For A=3, B=4, C=0 and the point
        ' (3,4): |9+16| / 5 = 5.
        Dim numerator As Single = Math.Abs(A * point.X + B * point.Y + C)
        Dim denominator As Single = CSng(Math.Sqrt(A * A + B * B))

        ' A and B both near zero describe no line, so 0 is returned instead of dividing by zero.
        If Math.Abs(denominator) < 0.0001 Then
            Return 0.0F
        End If

        Return numerator / denominator
    End Function

    Public Sub New()
        ' A result stays invalid until the computation fills it.
        IsValid = False
    End Sub
End Class
End Namespace
