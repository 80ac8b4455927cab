' Builds a Windows Forms cursor from a bitmap by passing its color bitmap, a same-sized 1-bit mask
' and a hotspot to the Win32 CreateIconIndirect call.
Imports System.Runtime.InteropServices

Friend Class CursorHelper
    <StructLayout(LayoutKind.Sequential)>
    Private Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function CreateIconIndirect(ByRef iconInfo As ICONINFO) As IntPtr
    End Function

    <DllImport("gdi32.dll", SetLastError:=True)>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    Public Shared Function CreateCursorFromBitmap(bmp As Bitmap, hotSpot As Point) As Cursor
        Dim iconInfo As New ICONINFO()
        ' False makes the result a cursor, so the hotspot fields are used.
        iconInfo.fIcon = False
        iconInfo.xHotspot = hotSpot.X
        iconInfo.yHotspot = hotSpot.Y
        iconInfo.hbmMask = IntPtr.Zero
        iconInfo.hbmColor = IntPtr.Zero

        ' GetHbitmap creates a new GDI bitmap that the caller must delete.
        iconInfo.hbmColor = bmp.GetHbitmap(Color.Transparent)

        Using tempBmp As New Bitmap(bmp.Width, bmp.Height, Imaging.PixelFormat.Format1bppIndexed)
            iconInfo.hbmMask = tempBmp.GetHbitmap()

            Dim cursorHandle As IntPtr = CreateIconIndirect(iconInfo)

            ' CreateIconIndirect copies both bitmaps, so they are freed once the handle exists.
            DeleteObject(iconInfo.hbmColor)
            DeleteObject(iconInfo.hbmMask)

            Return New Cursor(cursorHandle)
        End Using
    End Function
End Class
