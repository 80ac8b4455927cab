Imports System.Drawing.Imaging
Imports System.Reflection
Imports ImageFilters
Imports Xunit

''' <summary>The two forms, driven as a caller drives them.</summary>
Public Class FormTests
    Public Sub New()
        TestHost.Init()
    End Sub

    ''' <summary>
    ''' Toolbar items are not in Controls, so they are read through a non-public instance property
    ''' by reflection. A wrong name makes GetProperty return Nothing, and GetValue then throws.
    ''' </summary>
    Private Shared Function Item(f As Form, name As String) As ToolStripItem
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ToolStripItem)
    End Function

    <Fact>
    Public Sub FilterDialogAppliesUndoesAndConfirms()
        ' Two filters, undo of the second one, another filter, then "Conferma filtro".
        Dim src = Solid(8, 8, Color.FromArgb(255, 200, 40, 10))
        ' These locals are captured by the callback, filled while the dialog is open and checked
        ' only after ShowDialog returns.
        Dim undoText As String = Nothing, undone As Color
        Using f As New frmTest With {.BitmapPass = src}
            TestHost.OnNextForm(Sub(w)
                                    Item(w, "tsiInvert").PerformClick()
                                    Item(w, "tsiGrayScale").PerformClick()
                                    ' The undo item names the last filter applied, here GrayScale,
                                    ' so its text is read before it is clicked.
                                    undoText = Item(w, "tsiUndo").Text
                                    Item(w, "tsiUndo").PerformClick()
                                    Dim view = CType(w.GetType().GetProperty("bpImage", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w), Panel)
                                    ' Undoing GrayScale leaves the inverted image, each channel
                                    ' being 255 minus the source: (200, 40, 10) becomes (55, 215,
                                    ' 245).
                                    undone = CType(view.BackgroundImage, Bitmap).GetPixel(3, 3)
                                    Item(w, "tsiEmboss").PerformClick()
                                    Item(w, "BtnConfFilter").PerformClick()
                                End Sub)
            f.ShowDialog()
            Assert.Equal("&Annulla GrayScale", undoText)
            Assert.Equal(Color.FromArgb(255, 55, 215, 245), undone)
            Assert.Equal(3S, f.TypeFilter)
            ' Emboss of a flat image is flat mid-grey.
            Assert.Equal(Color.FromArgb(255, 128, 128, 128), f.BitmapPass.GetPixel(4, 4))
            Assert.Equal(New Size(8, 8), f.BitmapPass.Size)
        End Using
    End Sub

    <Fact>
    Public Sub FilterDialogClosedGivesNoFilter()
        Dim src = Solid(4, 4, Color.Red)
        Using f As New frmTest With {.BitmapPass = src}
            TestHost.OnNextForm(Sub(w)
                                    Item(w, "tsiInvert").PerformClick()
                                    ' Closing without confirming must leave TypeFilter at 0 and
                                    ' hand back the very bitmap that was passed in, untouched by
                                    ' the Invert done inside.
                                    Item(w, "BtnClose").PerformClick()
                                End Sub)
            f.ShowDialog()
            Assert.Equal(0S, f.TypeFilter)
            ' Chiudi after a filter: the caller's bitmap keeps its pixels.
            Assert.Same(src, f.BitmapPass)
            Assert.Equal(Color.Red.ToArgb(), src.GetPixel(1, 1).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DemoGridShowsEveryPictureFiltered()
        ' The embedded sample pictures (read with ResourceReader) plus one extra image.
        Dim shot As Bitmap = Nothing, client As Size
        Using f As New frmSimpleTest()
            TestHost.OnNextForm(Sub(w)
                                    ' The client size and a screenshot are taken while the form is
                                    ' still shown; Close then ends ShowDialog.
                                    client = w.ClientSize
                                    shot = New Bitmap(w.ClientSize.Width, w.ClientSize.Height)
                                    w.DrawToBitmap(shot, New Rectangle(Point.Empty, w.ClientSize))
                                    w.Close()
                                End Sub)
            ' The extra picture is passed beside the embedded ones; the checks below expect it to
            ' land in the last row.
            f.ShowDialog(Nothing, New Dictionary(Of String, Image) From {{"zz_red", Solid(64, 64, Color.Red)}})
        End Using
        ' The expected height is one caption strip, measured as the text height of a space in the
        ' default font, plus four picture rows of 64 pixels.
        Dim caption = TextRenderer.MeasureText(" ", SystemFonts.DefaultFont).Height
        Assert.Equal(caption + 4 * 64, client.Height)
        ' The extra image is the last row; its Invert cell (column 1) is cyan, GrayScale (column 4) grey.
        Dim rowTop = client.Height - 64, left = client.Width - 15 * 64
        ' Each sample is taken 10 pixels inside its cell, away from the borders: column 1 starts
        ' at left + 64 and column 4 at left + 256.
        Dim inv = shot.GetPixel(left + 64 + 10, rowTop + 10), gray = shot.GetPixel(left + 4 * 64 + 10, rowTop + 10)
        ' Inverting pure red (255, 0, 0) gives (0, 255, 255), which is cyan.
        Assert.Equal(Color.Cyan.ToArgb(), inv.ToArgb())
        Assert.True(gray.R = gray.G AndAlso gray.G = gray.B AndAlso gray.R > 0, gray.ToString())
    End Sub

    ''' <summary>
    ''' Shared so EngineTests can reuse it. Clear writes every pixel including alpha, so
    ''' Color.Transparent yields alpha 0 throughout.
    ''' </summary>
    Friend Shared Function Solid(w As Integer, h As Integer, c As Color) As Bitmap
        Dim b As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        Using g = Graphics.FromImage(b)
            g.Clear(c)
        End Using
        Return b
    End Function
End Class

''' <summary>The engine as other code calls it.</summary>
Public Class EngineTests
    Public Sub New()
        TestHost.Init()
    End Sub

    Private Shared Function Solid(w As Integer, h As Integer, c As Color) As Bitmap
        Return FormTests.Solid(w, h, c)
    End Function

    <Fact>
    Public Sub SameFilterObjectRaisesNamedStartAndFinish()
        Dim b = Solid(4, 4, Color.Red)
        ' Filters returns the same object on each access, so handlers attached here see the calls
        ' made below.
        Assert.Same(b.Filters, b.Filters)
        Dim names As New List(Of String)
        ' The test expects stack frame 2 to be the filter method that raised the event. The
        ' expected list shows each filter raising Started before its work and Finished after it.
        AddHandler b.Filters.FilterStarted, Sub(s, e) names.Add("+" & New StackTrace().GetFrame(2).GetMethod().Name)
        AddHandler b.Filters.FilterFinished, Sub(s, e) names.Add("-" & New StackTrace().GetFrame(2).GetMethod().Name)
        b.Filters.Invert()
        b.Filters.DropShadow(Color.Black, New Point(1, 1), 2)
        Assert.Equal({"+Invert", "-Invert", "+DropShadow", "-DropShadow"}, names)
    End Sub

    <Fact>
    Public Sub ColourFiltersWorkPerPixel()
        Dim c = Color.FromArgb(255, 10, 100, 250)
        Dim b = Solid(3, 3, c)
        b.Filters.Invert()
        ' Invert is 255 minus each colour channel with alpha kept: (10, 100, 250) becomes (245,
        ' 155, 5), and a second Invert restores the colour exactly.
        Assert.Equal(Color.FromArgb(255, 245, 155, 5), b.GetPixel(1, 1))
        b.Filters.Invert()
        Assert.Equal(c, b.GetPixel(1, 1))
        b.Filters.GrayScale()
        Dim p = b.GetPixel(2, 2)
        ' Only equal, non-zero channels are required here, not a particular grey formula.
        Assert.True(p.R = p.G AndAlso p.G = p.B AndAlso p.R > 0, p.ToString())
        b.Filters.Alpha(127)
        Assert.Equal(127, CInt(b.GetPixel(0, 0).A))
        b = Solid(2, 2, Color.FromArgb(100, 100, 100))
        ' A brightness of -1 takes (100, 100, 100) all the way down to black.
        b.Filters.Brightness(-1)
        Assert.Equal(Color.FromArgb(0, 0, 0).ToArgb(), b.GetPixel(0, 0).ToArgb())
        b = Solid(2, 2, Color.Red)
        ' A 180-degree hue shift with the other two arguments at 0 turns red into its complement,
        ' cyan.
        b.Filters.HSL(180, 0, 0)
        Assert.Equal(Color.Cyan.ToArgb(), b.GetPixel(1, 1).ToArgb())
        b = Solid(2, 1, Color.FromArgb(100, 100, 100))
        b.SetPixel(1, 0, Color.FromArgb(200, 200, 200))
        ' With a threshold of 128, the pixel at 100 falls below it and turns black, while the
        ' pixel at 200 turns white.
        b.Filters.TwoTone(128)
        Assert.Equal(Color.Black.ToArgb(), b.GetPixel(0, 0).ToArgb())
        Assert.Equal(Color.White.ToArgb(), b.GetPixel(1, 0).ToArgb())
    End Sub

    <Fact>
    Public Sub AlphaMaskAndDropShadowFollowTransparency()
        Dim b = Solid(10, 10, Color.Transparent)
        Using g = Graphics.FromImage(b)
            g.FillRectangle(Brushes.Red, 0, 0, 5, 5)
        End Using
        ' AlphaMask works on a clone, so b keeps its red square for the DropShadow check.
        Dim m = CType(b.Clone(), Bitmap)
        m.Filters.AlphaMask(Color.White, Color.Black)
        ' Opaque pixels take the second colour and transparent ones the first.
        Assert.Equal(Color.Black.ToArgb(), m.GetPixel(2, 2).ToArgb())
        Assert.Equal(Color.White.ToArgb(), m.GetPixel(8, 8).ToArgb())
        ' The shadow is offset by (3, 3) with a spread of 2. The square covers 0 to 4, so (2, 2)
        ' stays red on top, (6, 6) lies in the shadow only, and (9, 0) is outside both.
        b.Filters.DropShadow(Color.Blue, New Point(3, 3), 2)
        Assert.Equal(Color.Red.ToArgb(), b.GetPixel(2, 2).ToArgb())
        Dim s = b.GetPixel(6, 6)
        Assert.True(s.A > 100 AndAlso s.B > 240 AndAlso s.R = 0, s.ToString())
        Assert.Equal(0, CInt(b.GetPixel(9, 0).A))
    End Sub

    <Fact>
    Public Sub NeighbourhoodFiltersKeepFlatAreasAndSize()
        Dim b = Solid(12, 6, Color.Black)
        Using g = Graphics.FromImage(b)
            g.FillRectangle(Brushes.White, 6, 0, 6, 6)
        End Using
        ' With radius 2, x = 0 is far from the black/white edge at x = 6 and stays black, while
        ' the pixel on the edge takes a mixed value.
        b.Filters.GausianBlur(2)
        Assert.Equal(Color.Black.ToArgb(), b.GetPixel(0, 3).ToArgb())
        Dim edge = b.GetPixel(6, 3).R
        Assert.InRange(CInt(edge), 20, 235)
        ' Each filter runs on a fresh flat grey image and must keep its size and full opacity at
        ' the centre.
        For Each run As Action(Of Bitmap) In {Sub(x As Bitmap) x.Filters.OilPainting(2, False), Sub(x As Bitmap) x.Filters.EdgeDetection(),
                                              Sub(x As Bitmap) x.Filters.Static(4)}
            Dim f = Solid(9, 7, Color.FromArgb(90, 90, 90))
            run(f)
            Assert.Equal(New Size(9, 7), f.Size)
            Assert.Equal(255, CInt(f.GetPixel(4, 3).A))
        Next
        Dim e = Solid(5, 5, Color.Gray)
        e.Filters.EdgeDetection()
        ' A flat image has no edges, so EdgeDetection yields black.
        Assert.Equal(Color.Black.ToArgb(), e.GetPixel(2, 2).ToArgb())
    End Sub

    <Fact>
    Public Sub FontifyDrawsCharactersInTheImageColour()
        Dim b = Solid(40, 40, Color.Red)
        Using fnt As New Font(FontFamily.GenericMonospace, 10)
            b.Filters.Fontify(fnt, 255, True)
        End Using
        Dim px = From x In Enumerable.Range(0, 40) From y In Enumerable.Range(0, 40) Select b.GetPixel(x, y)
        ' Some pixels must be strongly red (characters drawn in the image colour) and some pure
        ' white, which is the background between them.
        Assert.Contains(px, Function(p) p.R - p.G > 80)
        Assert.Contains(px, Function(p) p.ToArgb() = Color.White.ToArgb())
    End Sub

    <Fact>
    Public Sub FormatsAndGeometry()
        Dim b As New Bitmap(6, 4, PixelFormat.Format24bppRgb)
        Dim orig = b
        ' A 24bpp bitmap is rejected. ConvertToSupportLockBits replaces the variable passed ByRef
        ' with a new bitmap instead of changing orig.
        Assert.False(ImageFilter.SupportsLockBits(b))
        ImageFilter.ConvertToSupportLockBits(b)
        Assert.NotSame(orig, b)
        Assert.True(ImageFilter.SupportsLockBits(b))
        ' A fractional width of 3.6 comes out as 4 pixels, and the clone is 32bpp ARGB whatever
        ' the source format.
        Dim c = CType(orig, Image).Clone(3.6F, 2)
        Assert.Equal(New Size(4, 2), c.Size)
        Assert.Equal(PixelFormat.Format32bppArgb, c.PixelFormat)
        ' Stretch fits the 200x100 source into the 100x100 box at scale 0.5, giving 100x50 centred
        ' vertically at y = 25.
        Dim r = DrawingFunctions.GetBestFitRect(New RectangleF(0, 0, 100, 100), New RectangleF(0, 0, 200, 100), DrawingFunctions.BestFitStyle.Stretch)
        Assert.Equal(New RectangleF(0, 25, 100, 50), r)
        Using bmp As New Bitmap(10, 10), g = Graphics.FromImage(bmp), gp = DrawingFunctions.GetStringPath("I", SystemFonts.DefaultFont, 5, 7, 1, g)
            Dim bounds = gp.GetBounds()
            ' The path is built at (5, 7), so its bounds must start at or beyond that origin and
            ' have some height.
            Assert.True(bounds.X >= 5 AndAlso bounds.Y >= 7 AndAlso bounds.Height > 3, bounds.ToString())
        End Using
    End Sub
End Class
