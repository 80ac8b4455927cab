''' <summary>
''' Opens a map dialog with the stored resource folder and map keys and, unless the user cancels,
''' returns the picked point's latitude and longitude in radians and its height.
''' </summary>
Public Class ClsMappeN
    Private ThpResDir, ThpTempDir, KeyGoog, KeyBing As String
    Public Sub New(ResDir As String, TempDir As String, KGoog As String, KBing As String)
        ThpResDir = ResDir
        ThpTempDir = TempDir
        KeyGoog = KGoog
        KeyBing = KBing
    End Sub
    Public Function CoordinateDaMappa(ByRef LatP As Double, ByRef LonP As Double, ByRef QtEllP As Single) As Boolean
        Dim frm As New FrmCoordMappa(ThpResDir, KeyGoog, KeyBing)
        frm.ShowDialog()
        ' On cancel, the ByRef arguments keep their incoming values; the form is closed and
        ' disposed on both paths.
        If frm.Annulla = False Then
            ' The form gives degrees: 45 becomes 45 × π / 180 ≈ 0.7854 rad.
            LatP = frm.LatPtoEsp * Math.PI / 180
            LonP = frm.LonPtoEsp * Math.PI / 180
            QtEllP = frm.QtPtoEsp
            frm.Close()
            frm.Dispose()
            Return True
        Else
            frm.Close()
            frm.Dispose()
            Return False
        End If
    End Function
End Class
