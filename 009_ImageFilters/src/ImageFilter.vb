Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

''' <summary>
''' Entry points of the filter engine on images: bmp.Filters.X(...) and img.Clone(w, h).
''' </summary>
Public Module ImageFilterExtensions
    ' One ImageFilter per Bitmap, so handlers attached once (CustomImageFile.bitmap) see every
    ' later .Filters call; the entry goes with the bitmap.
    Private ReadOnly FilterTable As New ConditionalWeakTable(Of Bitmap, ImageFilter)

    <Extension>
    Public Function Filters(b As Bitmap) As ImageFilter
        Return FilterTable.GetValue(b, Function(x) New ImageFilter(x))
    End Function

    ''' <summary>A new 32bppArgb bitmap of the given size with img drawn scaled into it.</summary>
    <Extension>
    Public Function Clone(img As Image, width As Integer, height As Integer) As Bitmap
        Dim b As New Bitmap(Math.Max(1, width), Math.Max(1, height), PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(b)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.DrawImage(img, New Rectangle(0, 0, b.Width, b.Height))
        End Using
        Return b
    End Function
End Module

''' <summary>
''' The filters, working in place on the pixels of one Bitmap (same size, same object). Each public
''' filter raises FilterStarted and FilterFinished through one helper level, so that a handler finds
''' the filter's name in frame 2 of its stack trace.
''' </summary>
Public Class ImageFilter
    Public Event FilterStarted As EventHandler
    Public Event FilterFinished As EventHandler

    Private ReadOnly Target As Bitmap
    Private Shared ReadOnly Rnd As New Random()

    Friend Sub New(b As Bitmap)
        Target = b
    End Sub

#Region "Filters"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Invert()
        OnStarted()
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            px(i) = px(i) Xor &HFFFFFF
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub GrayScale()
        OnStarted()
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            Dim v = Luma(px(i))
            px(i) = Argb(A(px(i)), v, v, v)
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Emboss()
        OnStarted()
        ' Relief lit from the top left, on a mid-grey ground.
        WritePixels(Convolve(ReadPixels(), {-1, -1, 0, -1, 0, 1, 0, 1, 1}, 128))
        OnFinished()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub EdgeDetection()
        OnStarted()
        ' Laplacian: flat areas go black, edges light up.
        WritePixels(Convolve(ReadPixels(), {-1, -1, -1, -1, 8, -1, -1, -1, -1}, 0))
        OnFinished()
    End Sub

    ''' <summary>
    ''' A mask of the image's opacity: transparent pixels take alphaColor, opaque ones solidColor,
    ''' partly transparent ones a blend of the two.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub AlphaMask(alphaColor As Color, solidColor As Color)
        OnStarted()
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            Dim t = A(px(i)) / 255.0
            px(i) = Argb(Mix(alphaColor.A, solidColor.A, t), Mix(alphaColor.R, solidColor.R, t),
                         Mix(alphaColor.G, solidColor.G, t), Mix(alphaColor.B, solidColor.B, t))
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub GausianBlur(amount As Integer)
        OnStarted()
        WritePixels(Blur(ReadPixels(), Target.Width, Target.Height, amount))
        OnFinished()
    End Sub

    ''' <summary>Scales the opacity of every pixel to alpha/255.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Alpha(alpha As Byte)
        OnStarted()
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            px(i) = (px(i) And &HFFFFFF) Or (A(px(i)) * alpha \ 255) << 24
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    ''' <summary>amount from -1 (black) to 1 (white), added to every channel.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Brightness(amount As Double)
        OnStarted()
        Dim d = CInt(amount * 255)
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            px(i) = Argb(A(px(i)), Clamp(R(px(i)) + d), Clamp(G(px(i)) + d), Clamp(B(px(i)) + d))
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    ''' <summary>Grey noise, up to amount * 16 levels either way.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub [Static](amount As Integer)
        OnStarted()
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            Dim d = Rnd.Next(-amount * 16, amount * 16 + 1)
            px(i) = Argb(A(px(i)), Clamp(R(px(i)) + d), Clamp(G(px(i)) + d), Clamp(B(px(i)) + d))
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    ''' <summary>
    ''' Puts under the image its silhouette in the shadow colour, moved by offset and blurred.
    ''' The shadow shows where the image is transparent.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub DropShadow(shadow As Color, offset As Point, blur As Integer)
        OnStarted()
        Dim w = Target.Width, h = Target.Height
        Using sh As New Bitmap(w, h, PixelFormat.Format32bppArgb)
            Dim src = ReadPixels()
            Dim dst(src.Length - 1) As Integer
            Dim rgb = shadow.ToArgb() And &HFFFFFF
            For y = Math.Max(0, offset.Y) To Math.Min(h, h + offset.Y) - 1
                For x = Math.Max(0, offset.X) To Math.Min(w, w + offset.X) - 1
                    dst(y * w + x) = rgb Or (A(src((y - offset.Y) * w + x - offset.X)) * shadow.A \ 255) << 24
                Next
            Next
            Copy(sh, dst, True)
            sh.Filters.GausianBlur(blur)
            Using g As Graphics = Graphics.FromImage(sh)
                g.DrawImageUnscaled(Target, 0, 0)
            End Using
            WritePixels(Copy(sh, Nothing, False))
        End Using
        OnFinished()
    End Sub

    ''' <summary>hue in degrees; saturation and luminance from -1 to 1 (0 leaves them).</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub HSL(hue As Double, saturation As Double, luminance As Double)
        OnStarted()
        Dim px = ReadPixels()
        For i = 0 To px.Length - 1
            Dim c = Color.FromArgb(px(i))
            Dim hh = (c.GetHue() + hue) Mod 360, ss As Double = c.GetSaturation(), ll As Double = c.GetBrightness()
            If hh < 0 Then hh += 360
            ss = Stretch(ss, saturation)
            ll = Stretch(ll, luminance)
            px(i) = FromHsl(c.A, hh, ss, ll)
        Next
        WritePixels(px)
        OnFinished()
    End Sub

    ''' <summary>
    ''' Each pixel takes the mean colour of the most common intensity level within brush pixels.
    ''' The flag is kept for callers, which always pass False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub OilPainting(brush As Integer, flag As Boolean)
        OnStarted()
        Const Levels As Integer = 20
        Dim w = Target.Width, h = Target.Height
        Dim src = ReadPixels()
        Dim dst(src.Length - 1) As Integer
        Dim count(Levels - 1) As Integer, sa(Levels - 1) As Integer, sr(Levels - 1) As Integer, sg(Levels - 1) As Integer, sb(Levels - 1) As Integer
        For y = 0 To h - 1
            For x = 0 To w - 1
                Array.Clear(count, 0, Levels) : Array.Clear(sa, 0, Levels) : Array.Clear(sr, 0, Levels)
                Array.Clear(sg, 0, Levels) : Array.Clear(sb, 0, Levels)
                Dim best = 0
                For yy = Math.Max(0, y - brush) To Math.Min(h - 1, y + brush)
                    For xx = Math.Max(0, x - brush) To Math.Min(w - 1, x + brush)
                        Dim p = src(yy * w + xx)
                        Dim l = Luma(p) * (Levels - 1) \ 255
                        count(l) += 1 : sa(l) += A(p) : sr(l) += R(p) : sg(l) += G(p) : sb(l) += B(p)
                        If count(l) > count(best) Then best = l
                    Next
                Next
                Dim n = count(best)
                dst(y * w + x) = Argb(sa(best) \ n, sr(best) \ n, sg(best) \ n, sb(best) \ n)
            Next
        Next
        WritePixels(dst)
        OnFinished()
    End Sub

    ''' <summary>White where the grey level reaches threshold, black below it.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub TwoTone(threshold As Integer)
        OnStarted()
        WritePixels(ToTwoTone(ReadPixels(), threshold))
        OnFinished()
    End Sub

    ''' <summary>
    ''' Redraws the image as characters of the font, one per character cell: darker cells get denser
    ''' characters. colorCount sets the levels per channel; colorize draws each character in its
    ''' cell's colour, otherwise in black.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub Fontify(font As Font, colorCount As Integer, colorize As Boolean)
        OnStarted()
        Const Ramp As String = "@#%*+=-:. "
        Dim w = Target.Width, h = Target.Height
        Dim px = ReadPixels()
        Dim levels = Math.Max(2, colorCount)
        Using gr As Graphics = Graphics.FromImage(Target)
            Dim cell As SizeF = gr.MeasureString("#", font, PointF.Empty, StringFormat.GenericTypographic)
            Dim cw = Math.Max(1, CInt(Math.Ceiling(cell.Width))), ch = Math.Max(1, CInt(Math.Ceiling(cell.Height)))
            gr.Clear(Color.Transparent)
            gr.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            For cy = 0 To h - 1 Step ch
                For cx = 0 To w - 1 Step cw
                    Dim n = 0, sa = 0, sr = 0, sg = 0, sb = 0
                    For y = cy To Math.Min(h, cy + ch) - 1
                        For x = cx To Math.Min(w, cx + cw) - 1
                            Dim p = px(y * w + x)
                            n += 1 : sa += A(p) : sr += R(p) : sg += G(p) : sb += B(p)
                        Next
                    Next
                    If sa \ n < 128 Then Continue For
                    Dim c = Color.FromArgb(Quantize(sr \ n, levels), Quantize(sg \ n, levels), Quantize(sb \ n, levels))
                    Dim k = Luma(c.ToArgb()) * (Ramp.Length - 1) \ 255
                    ' Each visible cell gets a white ground; transparent cells stay transparent.
                    gr.FillRectangle(Brushes.White, cx, cy, cw, ch)
                    Using br As New SolidBrush(If(colorize, c, Color.Black))
                        gr.DrawString(Ramp(k), font, br, cx, cy, StringFormat.GenericTypographic)
                    End Using
                Next
            Next
        End Using
        OnFinished()
    End Sub
#End Region

#Region "Formats"
    ''' <summary>True when the bitmap is in the 32bppArgb layout the filters read and write.</summary>
    Public Shared Function SupportsLockBits(b As Bitmap) As Boolean
        Return b.PixelFormat = PixelFormat.Format32bppArgb
    End Function

    ''' <summary>Replaces b with a 32bppArgb copy of it.</summary>
    Public Shared Sub ConvertToSupportLockBits(ByRef b As Bitmap)
        Dim c As New Bitmap(b.Width, b.Height, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(c)
            g.DrawImageUnscaled(b, 0, 0)
        End Using
        b = c
    End Sub

    ''' <summary>Replaces b with a black and white copy of it.</summary>
    Public Shared Sub ConvertTo2bitBitmap(ByRef b As Bitmap)
        ConvertToSupportLockBits(b)
        Copy(b, ToTwoTone(Copy(b, Nothing, False), 128), True)
    End Sub
#End Region

#Region "Helpers"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub OnStarted()
        RaiseEvent FilterStarted(Me, EventArgs.Empty)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub OnFinished()
        RaiseEvent FilterFinished(Me, EventArgs.Empty)
    End Sub

    Private Function ReadPixels() As Integer()
        Return Copy(Target, Nothing, False)
    End Function

    Private Sub WritePixels(px As Integer())
        Copy(Target, px, True)
    End Sub

    ''' <summary>Reads the bitmap's ARGB pixels, or writes px into it.</summary>
    Private Shared Function Copy(b As Bitmap, px As Integer(), write As Boolean) As Integer()
        Dim rect As New Rectangle(0, 0, b.Width, b.Height)
        Dim data = b.LockBits(rect, If(write, ImageLockMode.WriteOnly, ImageLockMode.ReadOnly), PixelFormat.Format32bppArgb)
        Try
            If px Is Nothing Then ReDim px(b.Width * b.Height - 1)
            For y = 0 To b.Height - 1
                Dim row = IntPtr.Add(data.Scan0, y * data.Stride)
                If write Then
                    Marshal.Copy(px, y * b.Width, row, b.Width)
                Else
                    Marshal.Copy(row, px, y * b.Width, b.Width)
                End If
            Next
        Finally
            b.UnlockBits(data)
        End Try
        Return px
    End Function

    Private Shared Function ToTwoTone(px As Integer(), level As Integer) As Integer()
        For i = 0 To px.Length - 1
            px(i) = (px(i) And &HFF000000) Or If(Luma(px(i)) >= level, &HFFFFFF, 0)
        Next
        Return px
    End Function

    ''' <summary>3x3 convolution of the colour channels; alpha is kept, edges are repeated.</summary>
    Private Function Convolve(src As Integer(), k As Integer(), offset As Integer) As Integer()
        Dim w = Target.Width, h = Target.Height
        Dim dst(src.Length - 1) As Integer
        For y = 0 To h - 1
            For x = 0 To w - 1
                Dim sr = offset, sg = offset, sb = offset
                For j = -1 To 1
                    For i = -1 To 1
                        Dim p = src(Math.Min(h - 1, Math.Max(0, y + j)) * w + Math.Min(w - 1, Math.Max(0, x + i)))
                        Dim f = k((j + 1) * 3 + i + 1)
                        sr += R(p) * f : sg += G(p) * f : sb += B(p) * f
                    Next
                Next
                dst(y * w + x) = Argb(A(src(y * w + x)), Clamp(sr), Clamp(sg), Clamp(sb))
            Next
        Next
        Return dst
    End Function

    ''' <summary>
    ''' Separable Gaussian blur of radius amount (sigma amount / 2), on premultiplied colours so
    ''' that transparent pixels lend no colour.
    ''' </summary>
    Private Shared Function Blur(src As Integer(), w As Integer, h As Integer, amount As Integer) As Integer()
        Dim radius = Math.Max(1, amount)
        Dim sigma = radius / 2.0
        Dim k(2 * radius) As Double
        For i = -radius To radius
            k(i + radius) = Math.Exp(-(i * i) / (2 * sigma * sigma))
        Next
        Dim total = k.Sum()
        Dim ch(3)() As Double
        For c = 0 To 3
            ch(c) = New Double(src.Length - 1) {}
        Next
        For i = 0 To src.Length - 1
            Dim al = A(src(i))
            ch(0)(i) = al : ch(1)(i) = R(src(i)) * al : ch(2)(i) = G(src(i)) * al : ch(3)(i) = B(src(i)) * al
        Next
        For pass = 0 To 1
            For c = 0 To 3
                Dim s = ch(c)
                Dim d(src.Length - 1) As Double
                For y = 0 To h - 1
                    For x = 0 To w - 1
                        Dim acc = 0.0
                        For i = -radius To radius
                            Dim xx = If(pass = 0, Math.Min(w - 1, Math.Max(0, x + i)), x)
                            Dim yy = If(pass = 1, Math.Min(h - 1, Math.Max(0, y + i)), y)
                            acc += s(yy * w + xx) * k(i + radius)
                        Next
                        d(y * w + x) = acc / total
                    Next
                Next
                ch(c) = d
            Next
        Next
        Dim dst(src.Length - 1) As Integer
        For i = 0 To src.Length - 1
            Dim al = ch(0)(i)
            If al >= 0.5 Then dst(i) = Argb(Clamp(al), Clamp(ch(1)(i) / al), Clamp(ch(2)(i) / al), Clamp(ch(3)(i) / al))
        Next
        Return dst
    End Function

    Private Shared Function A(p As Integer) As Integer
        Return (p >> 24) And &HFF
    End Function
    Private Shared Function R(p As Integer) As Integer
        Return (p >> 16) And &HFF
    End Function
    Private Shared Function G(p As Integer) As Integer
        Return (p >> 8) And &HFF
    End Function
    Private Shared Function B(p As Integer) As Integer
        Return p And &HFF
    End Function
    Private Shared Function Argb(aa As Integer, rr As Integer, gg As Integer, bb As Integer) As Integer
        Return (aa << 24) Or (rr << 16) Or (gg << 8) Or bb
    End Function
    Private Shared Function Luma(p As Integer) As Integer
        Return (R(p) * 299 + G(p) * 587 + B(p) * 114) \ 1000
    End Function
    Private Shared Function Clamp(v As Double) As Integer
        Return CInt(Math.Max(0, Math.Min(255, v)))
    End Function
    Private Shared Function Mix(x As Integer, y As Integer, t As Double) As Integer
        Return CInt(x + (y - x) * t)
    End Function
    Private Shared Function Quantize(v As Integer, levels As Integer) As Integer
        Return CInt(Math.Round(v * (levels - 1) / 255.0) * 255 / (levels - 1))
    End Function
    ''' <summary>Moves v (0..1) toward 1 for positive amounts, toward 0 for negative ones.</summary>
    Private Shared Function Stretch(v As Double, amount As Double) As Double
        Return If(amount >= 0, v + (1 - v) * amount, v + v * amount)
    End Function

    Private Shared Function FromHsl(aa As Integer, h As Double, s As Double, l As Double) As Integer
        Dim q = If(l < 0.5, l * (1 + s), l + s - l * s), p = 2 * l - q
        Dim hk = h / 360
        Return Argb(aa, Clamp(HueToRgb(p, q, hk + 1 / 3) * 255), Clamp(HueToRgb(p, q, hk) * 255), Clamp(HueToRgb(p, q, hk - 1 / 3) * 255))
    End Function
    Private Shared Function HueToRgb(p As Double, q As Double, t As Double) As Double
        If t < 0 Then t += 1
        If t > 1 Then t -= 1
        If t < 1 / 6 Then Return p + (q - p) * 6 * t
        If t < 1 / 2 Then Return q
        If t < 2 / 3 Then Return p + (q - p) * (2 / 3 - t) * 6
        Return p
    End Function
#End Region
End Class
