Imports System.Drawing.Imaging

''' <summary>
''' Managed half of the webcam stand-in (stubs/WebCamCapture). The native driver stand-in
''' (avicap32.c) calls Copy through Mono's embedding API when the capture window gets
''' WM_CAP_EDIT_COPY: the frame goes on the clipboard as a Bitmap, as a capture driver puts it there.
''' </summary>
Public NotInheritable Class Frame
    Private Sub New()
    End Sub

    ''' <summary>Puts a frame of 32-bit pixels (0xAARRGGBB, rows top-down) on the clipboard.</summary>
    Public Shared Sub Copy(width As Integer, height As Integer, pixels As IntPtr)
        Using view As New Bitmap(width, height, width * 4, PixelFormat.Format32bppRgb, pixels)
            Clipboard.SetDataObject(New DataObject(New Bitmap(view)), True)
        End Using
    End Sub
End Class
