Imports System.Drawing.Drawing2D

''' <summary>Geometry and text helpers for the filter forms.</summary>
Public Module DrawingFunctions
    Public Enum BestFitStyle
        ''' <summary>The content is scaled up or down to fill the container, keeping its proportions.</summary>
        Stretch
    End Enum

    ''' <summary>content scaled to fit inside container with its aspect ratio kept, centred.</summary>
    Public Function GetBestFitRect(container As RectangleF, content As RectangleF, style As BestFitStyle) As RectangleF
        If content.Width <= 0 OrElse content.Height <= 0 Then Return New RectangleF(container.Location, SizeF.Empty)
        Dim k As Single = Math.Min(container.Width / content.Width, container.Height / content.Height)
        Dim s As New SizeF(content.Width * k, content.Height * k)
        Return New RectangleF(container.X + (container.Width - s.Width) / 2, container.Y + (container.Height - s.Height) / 2, s.Width, s.Height)
    End Function

    ''' <summary>
    ''' The outline of text at x,y, with the font's size turned into pixels at g's resolution and
    ''' multiplied by k.
    ''' </summary>
    Public Function GetStringPath(text As String, font As Font, x As Single, y As Single, k As Single, g As Graphics) As GraphicsPath
        Dim gp As New GraphicsPath()
        gp.AddString(text, font.FontFamily, CInt(font.Style), font.SizeInPoints * g.DpiY / 72.0F * k, New PointF(x, y), StringFormat.GenericTypographic)
        Return gp
    End Function
End Module
