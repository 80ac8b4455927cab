' Stand-in for the outside ImgStore image-store assembly that 006_RendaZa's frm_StartDemo reads its demo
' splash from. The original art is not available: each product's splash is a blank 600x480 placeholder
' (the splash form's client size). Only the members the suite calls.
Namespace ImgStore

    Public Enum Prg
        ThPdemo
        ThP_tr_demo
        TDemo
        CubeDesk
        OvermapDemo
    End Enum

    Public Class ListImages
        Implements IDisposable

        Private _img As Image

        Public Sub New(ByVal p As Prg)
            _img = New Bitmap(600, 480)
            Using g As Graphics = Graphics.FromImage(_img)
                g.Clear(Color.White)
            End Using
        End Sub

        Public ReadOnly Property ImgLoad As Image
            Get
                Return _img
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The form keeps the image as its background after this call, so it is not disposed here.
            _img = Nothing
        End Sub
    End Class

End Namespace
