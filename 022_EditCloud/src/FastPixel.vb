Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Copies a bitmap's pixels into a byte array between LockBits and UnlockBits. Writes to the array
''' reach the bitmap only on UnlockBits.
''' </summary>
Public Class FastPixel
    Implements IDisposable
    Dim source As Bitmap = Nothing                            '# Oggetto Bitmap
    Dim bitmapData As BitmapData = Nothing                    '# Contiene le informazioni sui blocchi di pixel
    Dim ColorPix As Color                                   '0 Riferimento colore pixel
    Dim ByteSeq As Short                                    '0 = Coordinate cartesiane, 1= rotate , 2=coordinate reali
    Dim Pixels() As Byte                                    '0 Array di byte BGRA
    Dim Depth As Integer                                    '0 Profondità colore en bit
    Dim Stride As Integer
    Public Property Height As Integer
    Public Property Width As Integer

    '# Costruttore
    Public Sub New(source As Bitmap, ByVal TryColor As Color)
        Me.source = source
        Width = source.Width
        Height = source.Height
        Try
            ' Writes TryColor into the centre pixel of the caller's bitmap so that LockBits can
            ' detect the byte layout. Bitmap.SetPixel throws on indexed formats, which forces
            ' layout 2.
            source.SetPixel(Width / 2, Height / 2, TryColor)
        Catch ex As Exception
            ByteSeq = -1
        End Try
        ColorPix = source.GetPixel(Width / 2, Height / 2)
    End Sub    '#: Metodo inizializzazione contesto
    Public Sub LockBits()
        Try
            '# Otteniamo la profondità colori
            '# cast del primo array di byte al valore della profondità
            Depth = System.Drawing.Image.GetPixelFormatSize(source.PixelFormat)
            '#Allochiamo gli array di byte per la profondita'
            If Depth <> 8 AndAlso
                Depth <> 24 AndAlso
                Depth <> 32 Then
                Throw New ArgumentException(
                    "Only 8, 24 and 32 bpp images are supported.")
            End If
            Dim cRect As New Rectangle(0, 0, Width, Height)
            bitmapData = source.LockBits(
                cRect,
                ImageLockMode.ReadWrite,
                source.PixelFormat)
            Stride = bitmapData.Stride
            Dim Scan0 As IntPtr = bitmapData.Scan0
            ReDim Pixels(Stride * Height - 1)
            Marshal.Copy(Scan0, Pixels, 0, Pixels.Length)

            'Verifica la scansione dei Pixels
            If ByteSeq = -1 Then
                ByteSeq = 2
            Else
                ByteSeq = 0
                ' Each layout is tried by reading back the centre pixel. Layout 0 packs rows,
                ' layout 1 adds one byte per row, and layout 2, the stride layout, is taken
                ' without a check.
                If ColorPix <> GetPixel(Width / 2, Height / 2) Then
                    ByteSeq = 1
                    If ColorPix <> GetPixel(Width / 2, Height / 2) Then
                        ByteSeq = 2
                    End If
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub    '#: metodo mappatura in memoria
    Public Sub UnlockBits()
        Dim Scan0 As IntPtr = bitmapData.Scan0
        Try
            ' The copy back must come before unlocking, because Scan0 is not valid after
            ' UnlockBits.
            Marshal.Copy(Pixels, 0, Scan0, Pixels.Length)
            source.UnlockBits(bitmapData)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub    '#: metodo smappatura della memoria
    Public Function GetPixel(ByVal x As Integer, ByVal y As Integer) As Color
        Dim i As Integer
        Dim clr As Color = Color.Empty
        ' Ottieni i componenti di colore
        Dim cCount As Integer = Depth \ 8
        Select Case ByteSeq
            Case 0
                '# Posizionamento coordinate cartesiane
                i = (y * Width + x) * cCount
            Case 1
                '# Posizionamento coordinate rotate
                i = (y * Width + x) * cCount + y
            Case 2
                '# Posizionamento coordinate assolute
                i = y * Stride + x * cCount
        End Select

        ' Rejects an index whose last colour byte would lie past the buffer.
        If i > Pixels.Length - cCount Then
            Throw New IndexOutOfRangeException()
        End If

        Dim a, g, b As Byte
        Dim blu, gre As Byte
        Select Case Depth
            Case 24
                blu = Pixels(i)
                gre = Pixels(i + 1)
                clr = Color.FromArgb(Pixels(i + 2), gre, blu)
            Case 32
                a = Pixels(i)
                b = Pixels(i + 1)
                g = Pixels(i + 2)
                clr = Color.FromArgb(Pixels(i + 3), g, b, a)
            Case 8
                gre = Pixels(i)
                clr = Color.FromArgb(gre, gre, gre)
        End Select
        Return clr
    End Function

    Public Sub SetPixel(ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
        Dim i As Integer
        ' Get color components count
        Dim cCount As Integer = Depth \ 8
        Select Case ByteSeq
            Case 0
                '# Posizionamento coordinate cartesiane
                i = (y * Width + x) * cCount
            Case 1
                '# Posizionamento coordinate rotate
                i = (y * Width + x) * cCount + y
            Case 2
                '# Posizionamento coordinate assolute
                i = y * Stride + x * cCount
        End Select

        Select Case Depth
            Case 24
                '#Otteniamo i valori per la scrittura del pixel
                Pixels(i) = color.B
                Pixels(i + 1) = color.G
                Pixels(i + 2) = color.R
            Case 32
                '#Otteniamo i valori per la scrittura del pixel  
                Pixels(i) = color.B
                Pixels(i + 1) = color.G
                Pixels(i + 2) = color.R
                Pixels(i + 3) = color.A
            Case 8
                '# Get pixel value
                Pixels(i) = color.B
        End Select
    End Sub

    ''' <summary>
    ''' Paints a size-by-size block with its top-left corner at (x, y). A block that would not fit
    ''' inside the image is skipped whole: width 100 and size 5 accept x up to 95. Offsets assume 4
    ''' bytes per pixel and rows of Width*4 bytes.
    ''' </summary>
    Public Sub SetPixelNuv(ByVal x As Integer, ByVal y As Integer, ByVal colorP As Color, ByVal size As Short)
        If x < 0 Or y < 0 Or x > Width - size Or y > Height - size Then Exit Sub
        Dim first As Integer
        Dim second As Integer
        Dim i, j As Short
        first = (y * Width + x) * 4          '# prima area del pixel
        For j = 0 To size - 1
            For i = 0 To size - 1
                second = (j * Width + i) * 4                        '# seconda area del pixel
                Pixels(first + second) = colorP.B
                Pixels(first + second + 1) = colorP.G
                Pixels(first + second + 2) = colorP.R
                Pixels(first + second + 3) = colorP.A
            Next i
        Next j
    End Sub

    Public Sub SetPixelNuvTrasp(ByVal x As Integer, ByVal y As Integer, ByVal colorP As Color, ByVal size As Short)
        If x < 0 Or y < 0 Or x > Width - size Or y > Height - size Then Exit Sub
        Dim first As Integer = (y * Width + x) * 4          '# prima area del pixel
        Dim second As Integer
        Dim Astart As Integer = colorP.A
        For j As Short = 0 To size - 1
            For i As Short = 0 To size - 1
                second = (j * Width + i) * 4                        '# seconda area del pixel
                Dim Apart As Integer
                Apart = Pixels(first + second + 3) * (255 - Astart) \ 255
                ' The new colour is laid over the old one: the old alpha is weighted by 255 minus the
                ' new alpha, and each channel is divided by the resulting alpha. Old red 200 at alpha
                ' 128 under new red 100 at alpha 64 gives (200*95 + 100*64)/159, which rounds to 160.
                Dim t As Integer = CInt(Math.Min(255, Math.Max(0, (Pixels(first + second + 2) * Apart + colorP.R * Astart) / Math.Max(1, Apart + Astart))))
                Dim t1 As Integer = CInt(Math.Min(255, Math.Max(0, (Pixels(first + second + 1) * Apart + colorP.G * Astart) / Math.Max(1, Apart + Astart))))
                Dim t2 As Integer = CInt(Math.Min(255, Math.Max(0, (Pixels(first + second) * Apart + colorP.B * Astart) / Math.Max(1, Apart + Astart))))
                Pixels(first + second) = t2
                Pixels(first + second + 1) = t1
                Pixels(first + second + 2) = t
                ' The alphas combine without passing 255: 128 under 64 gives 95 + 64 = 159.
                Pixels(first + second + 3) = Math.Min(255, Apart + Astart)
            Next i
        Next j
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Disposing also disposes the bitmap passed to the constructor but does not unlock it,
            ' so UnlockBits must come first.
            source.Dispose()
            bitmapData = Nothing
            Pixels = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
