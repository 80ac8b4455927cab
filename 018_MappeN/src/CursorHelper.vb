Friend Class CursorHelper
    ''' <summary>
    ''' Builds a cursor at the given hot spot through CreateIconIndirect. The mask is a blank 1bpp
    ''' bitmap the same size as bmp. Both bitmap handles are deleted once the icon exists, because
    ''' CreateIconIndirect copies them.
    ''' </summary>
    Public Shared Function CreateCursorFromBitmap(bmp As Bitmap, hotSpot As Point) As Cursor
        Dim iconInfo As New ICONINFO()
        ' False makes the result a cursor, so the hot spot values are used.
        iconInfo.fIcon = False
        iconInfo.xHotspot = hotSpot.X
        iconInfo.yHotspot = hotSpot.Y
        iconInfo.hbmMask = IntPtr.Zero
        iconInfo.hbmColor = IntPtr.Zero
        ' Ottieni l'handle dell'immagine bitmap del cursore e convertilo in un'icona
        iconInfo.hbmColor = bmp.GetHbitmap(Color.Transparent)
        ' Crea una bitmap maschera per il cursore
        Using mask As New Bitmap(bmp.Width, bmp.Height, System.Drawing.Imaging.PixelFormat.Format1bppIndexed)
            iconInfo.hbmMask = mask.GetHbitmap()
            ' Crea un'icona dalla bitmap maschera e dal colore del cursore
            Dim iconHandle As IntPtr = CreateIconIndirect(iconInfo)
            ' Pulisci gli oggetti GDI
            DeleteObject(iconInfo.hbmColor)
            DeleteObject(iconInfo.hbmMask)
            ' Restituisci il cursore personalizzato
            Return New Cursor(iconHandle)
        End Using
    End Function
    Private Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function CreateIconIndirect(ByRef iconInfo As ICONINFO) As IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("gdi32.dll", SetLastError:=True)>
    Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function
End Class
