' Stand-in for the GMap.NET overlays, markers, polygons and routes (GMap.NET is not served here).
' An overlay belongs to one GMapControl, which draws its polygons, routes and markers in that order.
Imports System.Collections.ObjectModel
Imports System.Drawing.Drawing2D

Namespace WindowsForms

    ''' <summary>A list that repaints its control whenever it changes.</summary>
    Public Class MapItemCollection(Of T)
        Inherits Collection(Of T)
        Private ReadOnly owner As GMapOverlay

        Friend Sub New(owner As GMapOverlay)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            owner.Repaint()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            owner.Repaint()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            owner.Repaint()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            owner.Repaint()
        End Sub
    End Class

    Public Class GMapOverlay
        Public Property Id As String
        Public ReadOnly Property Markers As MapItemCollection(Of GMapMarker)
        Public ReadOnly Property Polygons As MapItemCollection(Of GMapPolygon)
        Public ReadOnly Property Routes As MapItemCollection(Of GMapRoute)
        Friend Control As GMapControl

        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(id As String)
            Me.Id = id
            Markers = New MapItemCollection(Of GMapMarker)(Me)
            Polygons = New MapItemCollection(Of GMapPolygon)(Me)
            Routes = New MapItemCollection(Of GMapRoute)(Me)
        End Sub

        Public Sub Clear()
            Markers.Clear()
            Polygons.Clear()
            Routes.Clear()
        End Sub

        Friend Sub Repaint()
            If Control IsNot Nothing Then Control.Invalidate()
        End Sub
    End Class

    ''' <summary>The overlays of a control; adding one attaches it to the control.</summary>
    Public Class OverlayCollection
        Inherits Collection(Of GMapOverlay)
        Private ReadOnly owner As GMapControl

        Friend Sub New(owner As GMapControl)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GMapOverlay)
            MyBase.InsertItem(index, item)
            item.Control = owner
            owner.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Control = Nothing
            MyBase.RemoveItem(index)
            owner.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each o In Me
                o.Control = Nothing
            Next
            MyBase.ClearItems()
            owner.Invalidate()
        End Sub
    End Class

    ''' <summary>A point on the map drawn by a subclass around its local position.</summary>
    Public MustInherit Class GMapMarker
        Public Property Position As PointLatLng
        Public Property Tag As Object
        Public Property ToolTipText As String = ""
        ''' <summary>Hit box, relative to the local position of Position.</summary>
        Protected Property Bounds As New Rectangle(-8, -8, 16, 16)

        Protected Sub New(p As PointLatLng)
            Position = p
        End Sub

        Friend Function HitTest(local As Point, pt As Point) As Boolean
            Dim r = Bounds
            r.Offset(local)
            Return r.Contains(pt)
        End Function

        Public MustOverride Sub OnRender(g As Graphics, local As Point)
    End Class

    Public Class GMapPolygon
        Public Property Name As String
        Public ReadOnly Property Points As List(Of PointLatLng)
        Public Property Stroke As New Pen(Color.FromArgb(155, Color.MidnightBlue), 5)
        Public Property Fill As Brush = New SolidBrush(Color.FromArgb(155, Color.AliceBlue))

        Public Sub New(points As List(Of PointLatLng), name As String)
            Me.Points = New List(Of PointLatLng)(points)
            Me.Name = name
        End Sub
    End Class

    Public Class GMapRoute
        Public Property Name As String
        Public ReadOnly Property Points As List(Of PointLatLng)
        Public Property Stroke As New Pen(Color.FromArgb(144, Color.MidnightBlue), 5)

        Public Sub New(points As IEnumerable(Of PointLatLng), name As String)
            Me.Points = New List(Of PointLatLng)(points)
            Me.Name = name
        End Sub
    End Class

End Namespace

Namespace WindowsForms.Markers

    ''' <summary>Colour and shape of a GMarkerGoogle, from its name; other values draw a red pin.</summary>
    Public Enum GMarkerGoogleType
        none = 0
        blue_dot
        blue_pushpin
        green_small
        orange_small
        red_small
    End Enum

    ''' <summary>A pin whose colour comes from its type's name.</summary>
    Public Class GMarkerGoogle
        Inherits GMapMarker
        Public ReadOnly Property Type As GMarkerGoogleType

        Public Sub New(p As PointLatLng, type As GMarkerGoogleType)
            MyBase.New(p)
            Me.Type = type
            If IsSmall Then Bounds = New Rectangle(-6, -16, 12, 16) Else Bounds = New Rectangle(-9, -28, 18, 28)
        End Sub

        Private ReadOnly Property IsSmall As Boolean
            Get
                Dim n = Type.ToString()
                Return n.EndsWith("_small") OrElse n.EndsWith("_dot")
            End Get
        End Property

        Private Function PinColor() As Color
            Dim n = Type.ToString()
            Dim c = Color.FromName(If(n.Contains("_"), n.Substring(0, n.IndexOf("_"c)), n))
            Return If(c.IsKnownColor, c, Color.Red)
        End Function

        ''' <summary>
        ''' GMap.NET draws each GMarkerGoogle type from a bundled bitmap image. This stub draws a
        ''' filled circle instead, with a stem for types not ending in _dot, coloured by the part of
        ''' the type name before the underscore.
        ''' </summary>
        Public Overrides Sub OnRender(g As Graphics, local As Point)
            Dim r = Bounds
            r.Offset(local)
            Using b As New SolidBrush(PinColor()), p As New Pen(Color.Black, 1)
                Dim head As New Rectangle(r.X, r.Y, r.Width, r.Width)
                If Type.ToString().EndsWith("_dot") Then
                    head = New Rectangle(local.X - 5, local.Y - 5, 10, 10)
                Else
                    g.DrawLine(p, local.X, head.Bottom, local.X, local.Y)
                End If
                g.FillEllipse(b, head)
                g.DrawEllipse(p, head)
            End Using
        End Sub
    End Class

    ''' <summary>A plain cross centred on the position.</summary>
    Public Class GMarkerCross
        Inherits GMapMarker
        Private ReadOnly Pen As New Pen(Color.Red, 1)

        Public Sub New(p As PointLatLng)
            MyBase.New(p)
            Bounds = New Rectangle(-5, -5, 10, 10)
        End Sub

        Public Overrides Sub OnRender(g As Graphics, local As Point)
            g.DrawLine(Pen, local.X - 5, local.Y, local.X + 5, local.Y)
            g.DrawLine(Pen, local.X, local.Y - 5, local.X, local.Y + 5)
        End Sub
    End Class

End Namespace

Namespace WindowsForms.ToolTips

    ''' <summary>Draws a marker's ToolTipText in a box beside it.</summary>
    Public Class GMapToolTip
        Public Shared Sub Draw(g As Graphics, text As String, local As Point, font As Font)
            If String.IsNullOrEmpty(text) Then Return
            Dim sz = g.MeasureString(text, font)
            Dim r As New RectangleF(local.X + 12, local.Y - 12, sz.Width + 8, sz.Height + 6)
            g.FillRectangle(Brushes.WhiteSmoke, r)
            g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
            g.DrawString(text, font, Brushes.Black, r.X + 4, r.Y + 3)
        End Sub
    End Class

End Namespace
