' Shows a test grid for the image filter extensions. Each image in the executing assembly's
' embedded resources, followed by any extra images the caller supplies, gets one row: its caption,
' the original image, and then fourteen filtered copies, each with the time its filter took. The
' ShowDialog overload sizes the client area to fit that grid and stores the extra images in a
' field. The Paint handler reads the same resources again and draws the rows, so the form has to
' be opened through this overload for the size and the extra rows to match.
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Resources

Public Class frmSimpleTest
    ''' <summary>
    ''' Set by ShowDialog and read on every Paint. When it is Nothing, only resource images are
    ''' drawn.
    ''' </summary>
    Private ExtraImages As Generic.Dictionary(Of String, Image)

    ''' <summary>
    ''' Side, in pixels, of every grid cell. It is both the column width and the row height.
    ''' </summary>
    Private Const IconSize As Integer = 64

    ''' <summary>
    ''' Shadows the base ShowDialog so the client size can be computed before the form is shown
    ''' modally.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal owner As IWin32Window,
                                    Optional ByVal ExtraImages As Generic.Dictionary(Of String, Image) = Nothing)
        ' The compiled resource file is named after the assembly, for example
        ' MyApp.Resources.resources.
        Dim ResoruceName As String = String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".Resources.resources")
        Dim strm As IO.Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(ResoruceName)
        Dim rdr As New ResourceReader(strm)
        ' The query is lazy, so it enumerates the reader both when computing MaxWidth and again
        ' for Count. The reader therefore stays open until the rdr.Close call below.
        Dim ResourcesImages = From xItem As DictionaryEntry In rdr
                              Order By xItem.Key Ascending
                              Where TypeOf xItem.Value Is Image
        ' Width of the widest caption, measured with underscores shown as spaces. Max throws if
        ' the assembly holds no image resources.
        Dim MaxWidth As Integer = (From xItem In ResourcesImages
                                   Select TextRenderer.MeasureText(xItem.Key.ToString.Replace("_", " "), SystemFonts.DefaultFont).Width).Max()
        ' The height of a single space gives the height of one text line, which is used for the
        ' column-header row.
        Dim CaptionHeigth = TextRenderer.MeasureText(" ", SystemFonts.DefaultFont).Height
        ' One header row plus one IconSize row per image. For example, with 13 px text and 5
        ' images: 13 + 5 * 64 = 333.
        Dim NeedClientHeight As Integer = CaptionHeigth + ResourcesImages.Count * IconSize
        Me.ExtraImages = ExtraImages
        If ExtraImages IsNot Nothing Then
            NeedClientHeight += (ExtraImages.Count * IconSize)
        End If
        ' The caption column plus fifteen icon columns (the original and fourteen filters). With
        ' MaxWidth = 100 that gives 100 + 960 = 1060.
        Dim NeedClientWidth As Integer = MaxWidth + 15 * IconSize
        ClientSize = New Size(NeedClientWidth, NeedClientHeight)
        rdr.Close()
        MyBase.ShowDialog(owner)
    End Sub

    Private Sub frmSimpleTest_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' The resources are read again here because the list built by ShowDialog is not kept.
        Dim ResoruceName As String = String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".Resources.resources")
        Dim strm As IO.Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(ResoruceName)
        Dim ResourcesImages = New ResourceReader(strm)
        Dim CaptionHeigth = TextRenderer.MeasureText(" ", SystemFonts.DefaultFont).Height
        ' ToList materialises the entries before the reader is closed on the next line; a lazy
        ' query would fail after Close.
        Dim ImageList = (From xItem As DictionaryEntry In ResourcesImages
                         Order By xItem.Key
                         Where TypeOf xItem.Value Is Image
                         Order By xItem.Key).ToList()
        ResourcesImages.Close()
        Dim MaxWidth As Integer = (From xItem In ImageList
                                   Select TextRenderer.MeasureText(xItem.Key.ToString.Replace("_", " "), SystemFonts.DefaultFont).Width).Max()
        ' Disegna lo sfondo per rendere visibili le immagini con canale alpha
        e.Graphics.Clear(Color.FromKnownColor(KnownColor.Window))
        ' Builds a 16x16 tile with two translucent 8x8 squares on opposite corners, then tiles it
        ' over the whole client area as a checkerboard.
        Using bmp As New Bitmap(16, 16),
        gfxbmp As Graphics = Graphics.FromImage(bmp),
        hbrbmp As New SolidBrush(Color.FromArgb(31, Color.Black))
            gfxbmp.FillRectangle(hbrbmp, New Rectangle(0, 0, 8, 8))
            gfxbmp.FillRectangle(hbrbmp, New Rectangle(8, 8, 8, 8))
            Using txtr As New TextureBrush(bmp)
                e.Graphics.FillRectangle(txtr, ClientRectangle)
            End Using
        End Using
        ' The header order must match the column order used for the filters below, because each
        ' name's index picks its column.
        For Each mode As String In {"Normal", "Invert", "GausianBlur",
                                    "Alpha", "ScalaDiGrigi",
                                    "AlphaMask", "Luminosità",
                                    "HSL", "Static", "DropShadow",
                                    "Emboss", "OilPainting",
                                    "TwoTone", "Fontify",
                                    "EdgeDetection"}
            ' A header goes in the column at MaxWidth + index * IconSize. For example, "HSL" at
            ' index 7 starts at MaxWidth + 448.
            TextRenderer.DrawText(e.Graphics, mode, SystemFonts.DefaultFont,
                                  New Rectangle(MaxWidth + Array.IndexOf({"Normal", "Invert", "GausianBlur",
                                                                          "Alpha", "ScalaDiGrigi",
                                                                          "AlphaMask", "Luminosità",
                                                                          "HSL", "Static", "DropShadow",
                                                                          "Emboss",
                                                    "OilPainting",
                                                    "TwoTone", "Fontify",
                                                    "EdgeDetection"}, mode) * IconSize, 0,
                                                IconSize, CaptionHeigth),
                                  Color.FromKnownColor(KnownColor.ControlText),
                                  TextFormatFlags.EndEllipsis Or TextFormatFlags.HorizontalCenter)
        Next
        If ExtraImages IsNot Nothing Then
            ' Extra images are added after the sorted resource images, in the dictionary's own
            ' order.
            ImageList.AddRange((From xItem In ExtraImages
                                Select New DictionaryEntry(xItem.Key, xItem.Value)))
        End If
        For Each row As DictionaryEntry In ImageList
            ' Holds one elapsed time per filter, in the same order as the columns. Each Double is
            ' rounded to whole milliseconds when it is added.
            Dim times As New List(Of Integer)
            Dim Img As Image = TryCast(row.Value, Image)
            ' An entry whose value is not an Image draws nothing, records no times, and does not
            ' advance the row.
            If Img IsNot Nothing Then
                Using br As New SolidBrush(Color.FromKnownColor(KnownColor.ControlText))
                    ' The caption is centred vertically in the row. With 13 px text, (64 - 13) / 2
                    ' = 25.5, which the implicit conversion rounds to 26.
                    Dim CaptionSize As Size = TextRenderer.MeasureText(row.Key.ToString.Replace("_", " "), SystemFonts.DefaultFont)
                    TextRenderer.DrawText(e.Graphics, row.Key.ToString.Replace("_", " "), SystemFonts.DefaultFont,
                     New Rectangle(0, CaptionHeigth + (IconSize - CaptionSize.Height) / 2, MaxWidth, CaptionSize.Height),
                     Color.FromKnownColor(KnownColor.ControlText), TextFormatFlags.EndEllipsis)
                End Using
                ' The first icon column holds the unfiltered image. From here on, CaptionHeigth
                ' serves as the top of the current row.
                e.Graphics.DrawImage(Img, New Rectangle(MaxWidth, CaptionHeigth, IconSize, IconSize))
                ' Each filter works on its own bitmap from Img.Clone, disposed after drawing, so
                ' one filter's result never feeds into the next.
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    ' The timing brackets only the filter call, not the clone or the drawing.
                    Dim start = Now
                    iImg.Filters.Invert()
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.GausianBlur(4)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, MaxWidth + 2 * IconSize, CaptionHeigth)
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.Alpha(127)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 3 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.GrayScale()
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 4 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.AlphaMask(Color.Black, Color.Transparent)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 5 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.Brightness(-0.5)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 6 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.HSL(-90, 1, 0)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 7 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.Static(4)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 8 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.DropShadow(Color.FromArgb(127, Color.Black), New Point(4, 4), 4)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 9 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.Emboss()
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 10 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.OilPainting(4, False)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 11 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.TwoTone(128)
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 12 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    ' The font is created and disposed inside the timed span, so its cost counts
                    ' toward the Fontify time.
                    Using fnt As New Font("Small Fonts", 4, FontStyle.Regular)
                        iImg.Filters.Fontify(fnt, 16, False)
                    End Using
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 13 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                Using iImg As Bitmap = Img.Clone(IconSize, IconSize)
                    Dim start = Now
                    iImg.Filters.EdgeDetection()
                    times.Add((Now - start).TotalMilliseconds)
                    e.Graphics.DrawImage(iImg, New Rectangle(MaxWidth + 14 * IconSize, CaptionHeigth, IconSize, IconSize))
                End Using
                ' Moves down one row. The timing labels below rely on this, because they use the
                ' new value as the bottom edge of the row just drawn.
                CaptionHeigth += IconSize
            End If
            ' Time i belongs to filter column i + 1, because column 0 is the original image.
            For i As Integer = 0 To times.Count - 1
                ' Turns the time text into a path so it can be given a blurred outline for
                ' contrast over any image.
                Using gp As GraphicsPath = DrawingFunctions.GetStringPath(times(i) & "ms", SystemFonts.DefaultFont, 0, 0, 1, e.Graphics)
                    Dim s As SizeF = gp.GetBounds().Size
                    ' The bitmap is padded by 8 px on every side to leave room for the widened
                    ' outline and the blur.
                    Using txtImage As New Bitmap(CInt(s.Width + 2.0F * 8), CInt(s.Height + 2.0F * 8))
                        Using gr As Graphics = Graphics.FromImage(txtImage)
                            gr.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                            Using gpimg As New Drawing2D.GraphicsPath()
                                gpimg.AddPath(gp, False)
                                ' Shifts the path so its bounding box starts at (8, 8) inside the
                                ' padded bitmap.
                                gr.TranslateTransform(8 - gp.GetBounds().X, 8 - gp.GetBounds().Y)
                                ' The copy is taken before Widen, so the shadow path keeps the
                                ' plain glyph outline for the black text.
                                Using gpshadow As GraphicsPath = CType(gpimg.Clone(), GraphicsPath)
                                    Using p As New Pen(Color.Black, 4)
                                        gpimg.Widen(p)
                                    End Using
                                    ' White is filled and blurred first, then the black text is
                                    ' drawn over it. This order leaves the text sharp on a soft
                                    ' halo.
                                    gr.FillPath(Brushes.White, gpimg)
                                    txtImage.Filters.GausianBlur(4)
                                    gr.FillPath(Brushes.Black, gpshadow)
                                End Using
                            End Using
                        End Using
                        ' Centres the label horizontally in its column and aligns its bottom with
                        ' the row's bottom. For example, a 40 px wide label in column 2 lands at
                        ' MaxWidth + 128 + 12.
                        e.Graphics.DrawImage(txtImage, CInt(MaxWidth + (i + 1) * IconSize + (IconSize - txtImage.Width) / 2), CaptionHeigth - txtImage.Height)
                    End Using
                End Using
            Next
        Next
    End Sub
End Class
