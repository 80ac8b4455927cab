' Wraps a 32-bit-per-pixel Bitmap so its pixels can be read and written as Integer ARGB values in
' a managed array, instead of through per-pixel GDI+ calls. LockBits locks the whole bitmap and
' copies its rows into Pixels. GetPixel, SetPixel and the square-fill methods then work on that
' copy, indexed by row times StridePix plus column. UnlockBits writes the array back and releases
' the lock, so pixel access belongs between these two calls. Dispose releases any lock still held
' and disposes the wrapped bitmap as well.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class FastPixelInt
    Implements IDisposable
    Private source As Bitmap = Nothing
    Private bitmapData As BitmapData = Nothing
    Private Pixels As Integer()
    Private StridePix As Integer
    Private _Height As Integer
    Private _Width As Integer

    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            _Height = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            _Width = value
        End Set
    End Property


    Public Sub New(source As Bitmap)
        Me.source = source
        Me.Width = source.Width
        Me.Height = source.Height

        ' Only the bit size is compared, so any 32-bit format passes, including ones without an
        ' alpha channel.
        If Image.GetPixelFormatSize(source.PixelFormat) <> 32 Then Throw New ArgumentException("FastPixelInt: only 32 bpp bitmaps are supported.")
    End Sub

    Public Sub LockBits()
        Dim rec As Rectangle = New Rectangle(0, 0, Width, Height)
        bitmapData = source.LockBits(rec, ImageLockMode.ReadWrite, source.PixelFormat)
        ' Stride is measured in bytes, so dividing by 4 gives the row length in whole pixels;
        ' indexes use this value rather than Width.
        StridePix = (bitmapData.Stride \ 4)
        ' The array holds Height full rows; for example, a 10x5 image with Stride 40 gives
        ' StridePix 10 and 50 elements.
        ReDim Pixels(0 To StridePix * Height - 1)
        Marshal.Copy(bitmapData.Scan0, Pixels, 0, Pixels.Length)
    End Sub

    Public Sub UnlockBits()
        ' The whole array is copied back before unlocking; without this step, edits made through
        ' the setters would not reach the bitmap.
        Marshal.Copy(Pixels, 0, bitmapData.Scan0, Pixels.Length)
        source.UnlockBits(bitmapData)
        bitmapData = Nothing
    End Sub

    Public Function GetPixel(ByVal x As Integer, ByVal y As Integer) As Color
        ' Reads from the array copy, so it sees the data loaded by the last LockBits plus any
        ' edits made since.
        Return Color.FromArgb(Pixels(y * StridePix + x))
    End Function

    Public Sub SetPixel(ByVal x As Integer, ByVal y As Integer, colorP As Color)
        ' Coordinates outside the image are ignored without raising an error.
        If x < 0 Or y < 0 Or x > Width - 1 Or y > Height - 1 Then Return
        Pixels(y * StridePix + x) = colorP.ToArgb()
    End Sub

    Public Sub SetPixelNuv(ByVal x As Integer, ByVal y As Integer, colorP As Color, size As Short)
        SetPixelNuv(x, y, colorP.ToArgb(), size)
    End Sub
    Public Sub SetPixelNuvTrasp(ByVal x As Integer, ByVal y As Integer, colorP As Color, size As Short)
        SetPixelNuvTrasp(x, y, colorP.ToArgb(), size)
    End Sub

    Public Sub SetPixelNuv(ByVal x As Integer, ByVal y As Integer, argb As Integer, size As Short)
        ' The whole size-by-size square must fit. For example, with Width 100 and size 4, x may go
        ' up to 96, and a square lying partly outside the image draws nothing.
        If x < 0 Or y < 0 Or x > Width - size Or y > Height - size Then Return

        For j As Integer = 0 To size - 1
            Dim baseIndex As Integer = (y + j) * StridePix + x
            For i As Integer = 0 To size - 1
                Pixels(baseIndex + i) = argb
            Next
        Next
    End Sub

    Public Sub SetPixelNuvTrasp(ByVal x As Integer, ByVal y As Integer, argb As Integer, size As Short)
        If x < 0 Or y < 0 Or x > Width - size Or y > Height - size Then Return

        ' Source
        Dim a0 As Integer = (argb >> 24) And &HFF
        Dim r0 As Integer = (argb >> 16) And &HFF
        Dim g0 As Integer = (argb >> 8) And &HFF
        Dim b0 As Integer = argb And &HFF

        ' The source colour times its alpha is the same for every covered pixel, so it is computed
        ' once, outside the loops.
        Dim r0a0 As Integer = r0 * a0
        Dim g0a0 As Integer = g0 * a0
        Dim b0a0 As Integer = b0 * a0

        For j As Integer = 0 To size - 1
            Dim baseIndex As Integer = (y + j) * StridePix + x

            For i As Integer = 0 To size - 1
                Dim color As Integer = Pixels(baseIndex + i)
                ' Destination channels are multiplied by the destination alpha, in the same way as
                ' the source products.
                Dim a1 As Integer = (color >> 24) And &HFF
                Dim r1 As Integer = ((color >> 16) And &HFF) * a1
                Dim g1 As Integer = ((color >> 8) And &HFF) * a1
                Dim b1 As Integer = (color And &HFF) * a1

                ' The source is drawn over the destination: a = a0 + a1*(255-a0)/255.
                Dim a As Integer = a0 + (a1 * (255 - a0)) \ 255
                ' d avoids division by zero when both alphas are 0; the result is then transparent
                ' black.
                Dim d As Integer = If(a > 0, a, 1)
                ' Each channel is weighted by its alpha, the destination also by 255-a0, then
                ' divided by the result alpha. For example, r1=200 with a1=255 and r0=100 with
                ' a0=128 gives (51000*127\255+12800)\255 = 149.
                Dim r As Integer = ((r1 * (255 - a0)) \ 255 + r0a0) \ d
                Dim g As Integer = ((g1 * (255 - a0)) \ 255 + g0a0) \ d
                Dim b As Integer = ((b1 * (255 - a0)) \ 255 + b0a0) \ d
                ' Integer rounding can push a channel slightly above 255, so the clamp below is needed.

                If r > 255 Then r = 255
                If g > 255 Then g = 255
                If b > 255 Then b = 255
                If a > 255 Then a = 255

                ' Channels are repacked in the same layout they were unpacked from.
                Pixels(baseIndex + i) = (a << 24) Or (r << 16) Or (g << 8) Or b
            Next
        Next
    End Sub


    ''' <summary>
    ''' Lets a second Dispose call do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' A still-held lock is released here without copying Pixels back to the bitmap.
            If (Not (bitmapData) Is Nothing) Then
                source.UnlockBits(bitmapData)
            End If
            ' The wrapped Bitmap is disposed as well, so the caller must not use it after this
            ' object is disposed.
            source.Dispose()
            bitmapData = Nothing
            Pixels = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
