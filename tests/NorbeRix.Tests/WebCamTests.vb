Imports Xunit

''' <summary>A still from the capture device (the stand-in camera of stubs/WebCamCapture).</summary>
Public Class WebCamTests
    Public Sub New()
        TestHost.Init()
    End Sub

    <Fact>
    Public Sub SaveTakesTheCurrentFrameFromTheClipboard()
        Using f As New NorbeRix.frmWebCam
            TestHost.OnNextForm(Sub(w)
                                    ' Without a window manager Activated does not start the preview: Avvia does.
                                    If f.BtnStart.Enabled Then f.BtnStart.PerformClick()
                                    f.BtnSave.PerformClick()
                                    If f.Visible Then f.Close()
                                End Sub)
            f.ShowDialog()
            Assert.Equal("Stand-in camera", f.lstDevices.Text)
            Assert.False(f.Annulla)
            Assert.NotNull(f.BmpSnap)
            Assert.Same(f.BmpSnap, f.PicCapture.Image)
            Assert.Equal(New Size(640, 480), f.BmpSnap.Size)
            ' The frame's colour bars: white, yellow, ... blue, black.
            Assert.Equal(Color.White.ToArgb(), f.BmpSnap.GetPixel(40, 100).ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), f.BmpSnap.GetPixel(120, 100).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), f.BmpSnap.GetPixel(520, 100).ToArgb())
            ' After the still the preview is closed and can be started again.
            Assert.True(f.BtnStart.Enabled)
            Assert.False(f.BtnSave.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithoutSaveIsACancel()
        Using f As New NorbeRix.frmWebCam
            TestHost.OnNextForm(Sub(w) f.Close())
            f.ShowDialog()
            Assert.True(f.Annulla)
        End Using
    End Sub
End Class
