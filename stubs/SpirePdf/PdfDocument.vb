' Stand-in for Spire.Pdf's PdfDocument (a commercial library that is not served): loads a PDF file and renders
' one page to an image with PDFium through Docnet.Core.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Docnet.Core
Imports Docnet.Core.Models

''' <summary>A PDF file loaded from disk, whose pages are rendered on a white background.</summary>
Public Class PdfDocument
    Implements IDisposable
    Private path As String

    Public Sub LoadFromFile(filename As String)
        ' Opened once here so that a missing or broken file fails at load time.
        DocLib.Instance.GetDocReader(filename, New PageDimensions(1.0)).Dispose()
        path = filename
    End Sub

    ''' <summary>Page pageIndex (from 0) at dpiX by dpiY dots per inch; a PDF point is 1/72 inch.</summary>
    Public Function SaveAsImage(pageIndex As Integer, dpiX As Integer, dpiY As Integer) As Image
        Using doc = DocLib.Instance.GetDocReader(path, New PageDimensions(dpiX / 72.0)), page = doc.GetPageReader(pageIndex)
            Dim w = page.GetPageWidth(), h = page.GetPageHeight()
            ' Docnet scales both axes alike; the height follows dpiY.
            Dim hy = CInt(Math.Round(h * dpiY / CDbl(dpiX)))
            Dim raw = page.GetImage()
            Using bgra As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                Dim bits = bgra.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                For y = 0 To h - 1
                    Marshal.Copy(raw, y * w * 4, bits.Scan0 + y * bits.Stride, w * 4)
                Next
                bgra.UnlockBits(bits)
                ' PDFium leaves the page transparent where nothing is drawn.
                Dim img As New Bitmap(w, hy, PixelFormat.Format24bppRgb)
                img.SetResolution(dpiX, dpiY)
                Using g = Graphics.FromImage(img)
                    g.Clear(Color.White)
                    g.DrawImage(bgra, 0, 0, w, hy)
                End Using
                Return img
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        path = Nothing
    End Sub
End Class
