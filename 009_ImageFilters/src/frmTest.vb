''' <summary>
''' Runs a filter dialog around a Bitmap that the caller puts in BitmapPass. On Load the form wraps
''' that image in a CustomImageFile, which keeps its own copy, an undo stack and a saved flag. That
''' object reports changes through events, and the handlers here use them to refresh bpImage, the
''' status text and the menu states. Each filter's dropdown builds previews on clones, while its Go
''' item runs the filter on the open bitmap and stores a code in TypeFilter. Confirm copies the
''' filtered image back into BitmapPass and hides the form; Close sets TypeFilter to 0 and hides it.
''' </summary>
Public Class frmTest
    ''' <summary>
    ''' Input and output image: Load reads it once to build OpenFile, and BtnConfFilter replaces it
    ''' with a copy of the filtered image.
    ''' </summary>
    Private _BitmapPass As Bitmap
    ''' <summary>
    ''' Code of the last filter run through a Go item, from 1 to 14 in the handlers below. 0 means
    ''' none, which is the value BtnClose resets to and the value BtnConfFilter refuses.
    ''' </summary>
    Private _TypeFilter As Int16

    ''' <summary>
    ''' ORs an extra bit into the window class style; CreateParams is read when the handle is
    ''' created, so the change takes effect from creation onward.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property


    Public Property BitmapPass() As Bitmap
        Get
            Return _BitmapPass
        End Get
        Set(ByVal value As Bitmap)
            _BitmapPass = value
        End Set
    End Property

    Public Property TypeFilter() As Int16
        Get
            Return _TypeFilter
        End Get
        Set(ByVal value As Int16)
            _TypeFilter = value
        End Set
    End Property



    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whichever CustomImageFile is assigned, so
    ''' assigning a new one rewires the handlers to it.
    ''' </summary>
    Private WithEvents mc_OpenFile As CustomImageFile
    Private Property OpenFile() As CustomImageFile
        Get
            Return mc_OpenFile
        End Get
        Set(ByVal value As CustomImageFile)
            ' The previous file owns its bitmap and undo snapshots, so it is disposed before being
            ' replaced.
            If Not mc_OpenFile Is Nothing Then mc_OpenFile.Dispose()
            mc_OpenFile = value
            ' Assigning the field raises no ImageChanged, so the handler is called directly to
            ' show the new bitmap in bpImage at once.
            mc_OpenFile_ImageChanged(mc_OpenFile, Nothing)
            tsiUndo.Text = "&Annulla"
            ' Menu states are recomputed from the new file. A file built from BitmapPass starts
            ' with Saved False and no snapshots, so Save is enabled and Undo is not.
            If OpenFile Is Nothing Then
                tsiSave.Enabled = False
                tsiUndo.Enabled = False
                tsiFilters.Enabled = False
            Else
                tsiSave.Enabled = Not mc_OpenFile.Saved
                tsiUndo.Enabled = mc_OpenFile.UndoStates.Count <> 0
                tsiFilters.Enabled = True
            End If
            tsiStats.Text = "Aperto " & mc_OpenFile.Filename
        End Set
    End Property


    ''' <summary>
    ''' The Undo caption names the move that would be undone, which is the method name FilterStarted
    ''' captured for the newest snapshot. With no snapshots it falls back to the bare caption and is
    ''' disabled.
    ''' </summary>
    Private Sub mc_OpenFile_UndoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mc_OpenFile.UndoChanged
        tsiUndo.Text = "&Annulla" & If(mc_OpenFile.UndoStates.Count > 0, " " & mc_OpenFile.UndoStates.Last.MoveName, "")
        tsiUndo.Enabled = mc_OpenFile.UndoStates.Count > 0
    End Sub


    Private Sub mc_OpenFile_FilterComplete(ByVal sender As Object, ByVal e As CustomImageFile.FilterCompleteEventArgs) Handles mc_OpenFile.FilterComplete
        ' Clearing first means the next assignment always changes the property, even though
        ' filters alter the same Bitmap object in place and the reference itself is unchanged.
        bpImage.BackgroundImage = Nothing
        bpImage.BackgroundImage = mc_OpenFile.bitmap
        ' FilterName is the method name read from the stack trace, and TimeTaken spans from
        ' FilterStarted to FilterFinished.
        tsiStats.Text = e.FilterName & " completato in " & e.TimeTaken.TotalMilliseconds.ToString & "ms"
    End Sub


    Private Sub mc_OpenFile_SaveChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mc_OpenFile.SaveChanged
        tsiSave.Enabled = Not mc_OpenFile.Saved
    End Sub

    ''' <summary>
    ''' Also invoked directly by the OpenFile setter with e as Nothing; it only reads the current
    ''' bitmap, so both paths behave the same.
    ''' </summary>
    Private Sub mc_OpenFile_ImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mc_OpenFile.ImageChanged
        bpImage.BackgroundImage = Nothing
        bpImage.BackgroundImage = mc_OpenFile.bitmap
    End Sub

    Private Sub tsiSave_ButtonClick(sender As Object, e As EventArgs)
        OpenFile.Save()
    End Sub

    ''' <summary>
    ''' The item is disabled while UndoStates is empty, which keeps Undo from reading Last on an
    ''' empty list.
    ''' </summary>
    Private Sub tsiUndo_Click(sender As Object, e As EventArgs) Handles tsiUndo.Click
        OpenFile.Undo()
    End Sub

    Private Sub BtnConfFilter_Click(sender As Object, e As EventArgs) Handles BtnConfFilter.Click

        ' TypeFilter still 0 means no Go item has completed since it was last reset. The user is
        ' warned and the form stays open.
        If TypeFilter = 0 Then
            MessageBox.Show("Nessun filtro applicato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' BitmapPass is rewritten here through the ByRef argument with a copy of OpenFile's
            ' Bitmap, so later filters, Undo and Dispose leave the caller's image alone.
            OpenFile.PassBitmpaFiltered(BitmapPass)
            ' Hide keeps this instance and its OpenFile alive. Load fires only on a form's first
            ' show, so showing the instance again does not rebuild OpenFile from a new BitmapPass.
            Me.Hide()

        End If


    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click

        ' Filters already applied stay on OpenFile's private copy, and BitmapPass is not rewritten
        ' on this path.
        TypeFilter = 0
        Me.Hide()

    End Sub

   
    ''' <summary>
    ''' The saved format comes from the extension of the chosen name inside CustomImageFile.Save,
    ''' not from the dialog's filter entry. A failure is only reported, and it leaves Filename and
    ''' Saved unchanged because Save throws before updating them.
    ''' </summary>
    Private Sub tsiSave_Click(sender As Object, e As EventArgs) Handles tsiSave.Click
        Using st As New SaveFileDialog()
            st.Filter = "File bitmap (*.bmp)|*.bmp|File GIF (*.gif)|*.gif|File interscambio EXIF (*.exif)|*.exif|File Jpeg (*.jpg)|*.jpg|File PNG (*.png)|*.png|File TIF (*.tif)|*.tif"
            st.FilterIndex = 0
            If st.ShowDialog(Me) = DialogResult.OK Then
                Try
                    OpenFile.Save(st.FileName)
                Catch ex As Exception
                    MsgBox("Errore in fase di salvataggio dell'immagine " & System.IO.Path.GetFileName(st.FileName) & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical)
                End Try
            End If
        End Using
    End Sub

#Region "Filters"

    ''' <summary>
    ''' Rebuilds a thumbnail for every filter item each time the menu opens, so the thumbnails
    ''' follow the current image. Each one filters its own Clone of the open bitmap with fixed
    ''' sample parameters, independent of that item's controls.
    ''' </summary>
    Private Sub tsiFilters_DropDownOpening(sender As Object, e As EventArgs) Handles tsiFilters.DropDownOpening
        Cursor.Current = Cursors.WaitCursor
        ' The bitmap's size is fitted into a 48 by 48 box once, and the same W and H serve every
        ' item.
        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, New Size(48, 48)), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        ' Int truncates, so a fitted width of 47.6 gives 47 pixels.
        Dim W As Integer = Int(BestFit.Width)
        Dim H As Integer = Int(BestFit.Height)

        With tsiAlpha
            ' Any image the item already holds is disposed before the new thumbnail replaces it,
            ' so repeated openings do not pile up bitmaps.
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            ' 127 sits next to the 128 that a 50 percent setting yields in CreateAlphaPreview.
            BT.Filters.Alpha(127)
            .Image = BT
            ' None keeps the thumbnail at its own pixel size instead of rescaling it to the menu's
            ' image size.
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiAlphaMask
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.AlphaMask(Color.Black, Color.Transparent)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiEdgeDetection
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.EdgeDetection()
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiBrightness
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            ' The same factor that a Brightness slider at -50 produces through Value / 100.
            BT.Filters.Brightness(-0.5)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiDropShadow
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            ' The shadow colour is black at alpha 127, offset 4 pixels on both axes; the last
            ' argument takes the place of tsiDropShadowBlur's value in the Go handler.
            BT.Filters.DropShadow(Color.FromArgb(127, Color.Black), New Point(4, 4), 4)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiEmboss
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.Emboss()
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiFontify
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            ' The font exists only for the Fontify call and is disposed right after it; the bitmap
            ' it drew into is kept as the thumbnail.
            Using FNT As Font = New Font("Small Fonts", 2, FontStyle.Regular)
                BT.Filters.Fontify(FNT, 255, True)
            End Using
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiGausianBlur
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.GausianBlur(4)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiGrayScale
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.GrayScale()
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiHSL
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            ' Matches hue -90, saturation 100 and luminance 0 on the HSL controls, since the
            ' handlers divide saturation and luminance by 100.
            BT.Filters.HSL(-90, 1, 0)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiInvert
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.Invert()
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiOilPainting
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.OilPainting(4, False)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiStatic
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.Static(4)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        With tsiTwoTone
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
            End If

            Dim BT As Bitmap = OpenFile.bitmap.Clone(W, H)
            BT.Filters.TwoTone(128)
            .Image = BT
            .ImageScaling = ToolStripItemImageScaling.None
        End With
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Every Go handler follows this pattern: run the filter on the open bitmap in place, then
    ''' record the filter's code. The Filters events wired in CustomImageFile take the undo snapshot
    ''' beforehand and raise FilterComplete, which refreshes the panel.
    ''' </summary>
    Private Sub tsiInvert_Click(sender As Object, e As EventArgs) Handles tsiInvert.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.Invert()
        Cursor.Current = Cursors.Default
        ' Set only after the filter returns, so a filter that throws leaves the previous code in
        ' place.
        TypeFilter = 1
    End Sub

    Private Sub tsiGrayScale_Click(sender As Object, e As EventArgs) Handles tsiGrayScale.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.GrayScale()
        Cursor.Current = Cursors.Default
        TypeFilter = 2
    End Sub

    Private Sub tsiEmboss_Click(sender As Object, e As EventArgs) Handles tsiEmboss.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.Emboss()
        Cursor.Current = Cursors.Default
        TypeFilter = 3
    End Sub

    Private Sub tsiEdgeDetection_Click(sender As Object, e As EventArgs) Handles tsiEdgeDetection.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.EdgeDetection()
        Cursor.Current = Cursors.Default
        TypeFilter = 4
    End Sub

    Private Sub tsiAlphaMaskGo_Click(sender As Object, e As EventArgs) Handles tsiAlphaMaskGo.Click
        Cursor.Current = Cursors.WaitCursor
        ' Uses the two colour pickers' current values, the same ones CreateAlphaMaskPreview reads.
        OpenFile.bitmap.Filters.AlphaMask(tsiAlphaMaskAlphaColor.SelectedColor, tsiAlphaMaskSolidColor.SelectedColor)
        Cursor.Current = Cursors.Default
        TypeFilter = 5
    End Sub

#Region "AlphaMask"
    Private Sub tsiAlphaMask_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiAlphaMask.DropDownOpening
        CreateAlphaMaskPreview()
    End Sub
    ''' <summary>
    ''' Every Create…Preview method works the same way. It fits the image to its preview item's size
    ''' and filters a clone with the current control values. It then swaps the clone in and disposes
    ''' the old preview; only the clone is filtered, so the open image is left alone.
    ''' </summary>
    Private Sub CreateAlphaMaskPreview()

        ' With no file or no bitmap loaded, the preview is cleared and no clone is made.
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiAlphaMaskPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiAlphaMaskPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        BT.Filters.AlphaMask(tsiAlphaMaskAlphaColor.SelectedColor, tsiAlphaMaskSolidColor.SelectedColor)
        ' The new image is complete before the old one is disposed, so the item is never left
        ' pointing at a disposed Bitmap.
        If Not tsiAlphaMaskPreview.Image Is Nothing Then tsiAlphaMaskPreview.Image.Dispose()
        tsiAlphaMaskPreview.Image = BT
    End Sub
    Private Sub tsiAlphaMaskAlphaColor_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiAlphaMaskAlphaColor.ColorChanged
        CreateAlphaMaskPreview()
    End Sub
    Private Sub tsiAlphaMaskSolidColor_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiAlphaMaskSolidColor.ColorChanged
        CreateAlphaMaskPreview()
    End Sub
#End Region

#Region "GausianBlur"
    Private Sub CreateGausianBlurPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiGausianBlurPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiGausianBlurPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' The amount control's value is passed unscaled, as in tsiGausianBlurGo_Click.
        BT.Filters.GausianBlur(tsiGausianBlurAmount.Value)
        If Not tsiGausianBlurPreview.Image Is Nothing Then tsiGausianBlurPreview.Image.Dispose()
        tsiGausianBlurPreview.Image = BT
    End Sub
    Private Sub tsiGausianBlurGo_Click(sender As Object, e As EventArgs) Handles tsiGausianBlurGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.GausianBlur(tsiGausianBlurAmount.Value)
        Cursor.Current = Cursors.Default
        TypeFilter = 6
    End Sub
    Private Sub tsiGausianBlur_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiGausianBlur.DropDownOpening
        CreateGausianBlurPreview()
    End Sub
    Private Sub tsiGausianBlurAmount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiGausianBlurAmount.ValueChanged
        CreateGausianBlurPreview()
    End Sub
#End Region

#Region "Alpha"
    Private Sub CreateAlphaPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiAlphaPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiAlphaPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' Converts a percentage to a byte. For example 50 gives 127.5, which CByte rounds to the
        ' even 128. The control must stay within 0 to 100, because anything above 255 makes CByte
        ' throw an OverflowException.
        BT.Filters.Alpha(CByte((tsiAlphaAmount.Value / 100) * 255))
        If Not tsiAlphaPreview.Image Is Nothing Then tsiAlphaPreview.Image.Dispose()
        tsiAlphaPreview.Image = BT
    End Sub

    Private Sub tsiAlpha_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiAlpha.DropDownOpening
        CreateAlphaPreview()
    End Sub
    Private Sub tsiAlphaGo_Click(sender As Object, e As EventArgs) Handles tsiAlphaGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.Alpha(CByte((tsiAlphaAmount.Value / 100) * 255))
        Cursor.Current = Cursors.Default
        TypeFilter = 7
    End Sub
    Private Sub tsiAlphaAmount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiAlphaAmount.ValueChanged
        CreateAlphaPreview()
    End Sub
#End Region

#Region "Brightness"
    Private Sub CreateBrightnessPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiBrightnessPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiBrightnessPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' The slider works in hundredths: -50 becomes -0.5, the factor the menu thumbnail uses.
        BT.Filters.Brightness(tsiBrightnessAmount.Value / 100)
        If Not tsiBrightnessPreview.Image Is Nothing Then tsiBrightnessPreview.Image.Dispose()
        tsiBrightnessPreview.Image = BT
    End Sub

    Private Sub tsiBrightness_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiBrightness.DropDownOpening
        CreateBrightnessPreview()
    End Sub
    Private Sub tsiBrightnessAmount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiBrightnessAmount.ValueChanged
        CreateBrightnessPreview()
    End Sub
    Private Sub tsiBrightnessGo_Click(sender As Object, e As EventArgs) Handles tsiBrightnessGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.Brightness(tsiBrightnessAmount.Value / 100)
        Cursor.Current = Cursors.Default
        TypeFilter = 8
    End Sub
#End Region

#Region "Static"
    Private Sub CreateStaticPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiStaticPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiStaticPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' The amount is passed unscaled; the menu thumbnail uses 4.
        BT.Filters.Static(tsiStaticAmount.Value)
        If Not tsiStaticPreview.Image Is Nothing Then tsiStaticPreview.Image.Dispose()
        tsiStaticPreview.Image = BT
    End Sub
    Private Sub tsiStaticGo_Click(sender As Object, e As EventArgs) Handles tsiStaticGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.Static(tsiStaticAmount.Value)
        Cursor.Current = Cursors.Default
        TypeFilter = 9
    End Sub

    Private Sub tsiStatic_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiStatic.DropDownOpening
        CreateStaticPreview()
    End Sub
    Private Sub tsiStaticAmount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiStaticAmount.ValueChanged
        CreateStaticPreview()
    End Sub
#End Region

#Region "DropShadow"
    Private Sub CreateDropShadowPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiDropShadowPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiDropShadowPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' The transparency percentage becomes the shadow colour's alpha; 50 gives CInt(127.5),
        ' which rounds to the even 128. The single depth value feeds both X and Y of the offset,
        ' so the shadow shifts equally on both axes.
        BT.Filters.DropShadow(Color.FromArgb(CInt((tsiDropShadowTrans.Value / 100) * 255), tsiDropShadowColor.SelectedColor), New Point(tsiDropShadowDepth.Value, tsiDropShadowDepth.Value), tsiDropShadowBlur.Value)
        If Not tsiDropShadowPreview.Image Is Nothing Then tsiDropShadowPreview.Image.Dispose()
        tsiDropShadowPreview.Image = BT
    End Sub

    Private Sub tsiDropShadow_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiDropShadow.DropDownOpening
        CreateDropShadowPreview()
    End Sub
    Private Sub tsiDropShadowDepth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiDropShadowDepth.ValueChanged
        CreateDropShadowPreview()
    End Sub
    Private Sub tsiDropShadowBlur_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiDropShadowBlur.ValueChanged
        CreateDropShadowPreview()
    End Sub
    Private Sub tsiDropShadowColor_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiDropShadowColor.ColorChanged
        CreateDropShadowPreview()
    End Sub
    Private Sub tsiDropShadowGo_Click(sender As Object, e As EventArgs) Handles tsiDropShadowGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.DropShadow(Color.FromArgb(CInt((tsiDropShadowTrans.Value / 100) * 255), tsiDropShadowColor.SelectedColor), New Point(tsiDropShadowDepth.Value, tsiDropShadowDepth.Value), tsiDropShadowBlur.Value)
        Cursor.Current = Cursors.Default
        TypeFilter = 10
    End Sub

    Private Sub tsiDropShadowTrans_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiDropShadowTrans.ValueChanged
        CreateDropShadowPreview()
    End Sub
#End Region

#Region "HSL"
    Private Sub CreateHSLPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiHSLPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiHSLPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' Hue is passed as is while saturation and luminance are scaled, so 100 and 0 become 1 and
        ' 0, the thumbnail's values.
        BT.Filters.HSL(tsiHSLHue.Value, tsiHSLSaturation.Value / 100, tsiHSLLuminance.Value / 100)
        If Not tsiHSLPreview.Image Is Nothing Then tsiHSLPreview.Image.Dispose()
        tsiHSLPreview.Image = BT
    End Sub
    Private Sub tsiHSL_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiHSL.DropDownOpening
        CreateHSLPreview()
    End Sub
    Private Sub tsiHSLHue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiHSLHue.ValueChanged
        CreateHSLPreview()
    End Sub
    Private Sub tsiHSLSaturation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiHSLSaturation.ValueChanged
        CreateHSLPreview()
    End Sub
    Private Sub tsiHSLLuminance_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiHSLLuminance.ValueChanged
        CreateHSLPreview()
    End Sub
    Private Sub tsiHSLGo_Click(sender As Object, e As EventArgs) Handles tsiHSLGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.HSL(tsiHSLHue.Value, tsiHSLSaturation.Value / 100, tsiHSLLuminance.Value / 100)
        Cursor.Current = Cursors.Default
        TypeFilter = 11
    End Sub
#End Region

#Region "OilPainting"
    Private Sub CreateOilPaintingPreview()

        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiOilPaintingPreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiOilPaintingPreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' The second argument is fixed at False in both the preview and the Go handler, so no
        ' control changes it.
        BT.Filters.OilPainting(tsiOilPaintingAmount.Value, False)
        If Not tsiOilPaintingPreview.Image Is Nothing Then tsiOilPaintingPreview.Image.Dispose()
        tsiOilPaintingPreview.Image = BT
    End Sub

    Private Sub tsiOilPaintingGo_Click(sender As Object, e As EventArgs) Handles tsiOilPaintingGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.OilPainting(tsiOilPaintingAmount.Value, False)
        Cursor.Current = Cursors.Default
        TypeFilter = 12
    End Sub

    Private Sub tsiOilPainting_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiOilPainting.DropDownOpening
        CreateOilPaintingPreview()
    End Sub

    Private Sub tsiOilPaintingAmount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiOilPaintingAmount.ValueChanged
        CreateOilPaintingPreview()
    End Sub
#End Region

#Region "Twotone"
    Private Sub CreateTwoTonePreview()

        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiTwoTonePreview.Image = Nothing
            Exit Sub
        End If

        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiTwoTonePreview.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width, BestFit.Height)
        ' The amount is passed unscaled; the menu thumbnail uses 128.
        BT.Filters.TwoTone(tsiTwoToneAmount.Value)
        If Not tsiTwoTonePreview.Image Is Nothing Then tsiTwoTonePreview.Image.Dispose()
        tsiTwoTonePreview.Image = BT
    End Sub

    Private Sub tsiTwoToneGo_Click(sender As Object, e As EventArgs) Handles tsiTwoToneGo.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFile.bitmap.Filters.TwoTone(tsiTwoToneAmount.Value)
        Cursor.Current = Cursors.Default
        TypeFilter = 13
    End Sub

    Private Sub tsiTwoTone_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiTwoTone.DropDownOpening
        CreateTwoTonePreview()
    End Sub

    Private Sub tsiTwoToneAmount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiTwoToneAmount.ValueChanged
        CreateTwoTonePreview()
    End Sub
#End Region

#Region "Fontify"
    Private Sub CreateFontifyPreview()
        If OpenFile Is Nothing OrElse OpenFile.bitmap Is Nothing Then
            tsiFontifyPreview.Image = Nothing
            Exit Sub
        End If

        ' Unlike the other previews, the fit uses the size of the tsiFontify item itself, and the
        ' clone is twice the fitted size. For example, a 40 by 30 fit gives an 80 by 60 clone.
        Dim BestFit As RectangleF = DrawingFunctions.GetBestFitRect(New RectangleF(Point.Empty, tsiFontify.Size), New RectangleF(Point.Empty, OpenFile.bitmap.Size), DrawingFunctions.BestFitStyle.Stretch)
        Dim BT As Bitmap = OpenFile.bitmap.Clone(BestFit.Width * 2, BestFit.Height * 2)

        ' Style starts as Regular, 0. Each toggle adds its flag only when it is both checked and
        ' enabled, so toggles disabled for the chosen family are ignored.
        Dim Style As FontStyle

        If tsiFontifyFontBold.Checked AndAlso tsiFontifyFontBold.Enabled Then Style = Style Or FontStyle.Bold
        If tsiFontifyFontItalic.Checked AndAlso tsiFontifyFontItalic.Enabled Then Style = Style Or FontStyle.Italic
        If tsiFontifyFontUnderline.Checked AndAlso tsiFontifyFontUnderline.Enabled Then Style = Style Or FontStyle.Underline
        If tsiFontifyFontStrikeout.Checked AndAlso tsiFontifyFontStrikeout.Enabled Then Style = Style Or FontStyle.Strikeout

        Dim fli As FontListItem = tsiFontifyFontFace.SelectedItem
        ' If the family cannot render the combined style, the first single style it supports is
        ' used, tried as Bold, Italic, Underline, Strikeout. For example, Bold plus Italic on a
        ' family that only has Bold falls back to Bold. With none available, the old preview
        ' stays, and a typed name with no selected item skips this check.
        If Not fli Is Nothing AndAlso Not fli.FontFamily.IsStyleAvailable(Style) Then
            If fli.FontFamily.IsStyleAvailable(FontStyle.Bold) Then
                Style = FontStyle.Bold
            ElseIf fli.FontFamily.IsStyleAvailable(FontStyle.Italic) Then
                Style = FontStyle.Italic
            ElseIf fli.FontFamily.IsStyleAvailable(FontStyle.Underline) Then
                Style = FontStyle.Underline
            ElseIf fli.FontFamily.IsStyleAvailable(FontStyle.Strikeout) Then
                Style = FontStyle.Strikeout
            Else
                Exit Sub
            End If
        End If


        ' The font is built from the combo box text, while the style check above used the selected
        ' item.
        Using fnt As New Font(tsiFontifyFontFace.Text, tsiFontifyFontSize.Value, Style)
            BT.Filters.Fontify(fnt, tsiFontifyColorCount.Value, tsiFontifyColorize.Checked)
        End Using
        If Not tsiFontifyPreview.Image Is Nothing Then tsiFontifyPreview.Image.Dispose()
        tsiFontifyPreview.Image = BT
    End Sub
    ''' <summary>
    ''' Repeats the preview's style selection so the filter gets the same font the preview used; the
    ''' two blocks must be changed together.
    ''' </summary>
    Private Sub tsiFontifyGo_Click(sender As Object, e As EventArgs) Handles tsiFontifyGo.Click
        Dim Style As FontStyle
        If tsiFontifyFontBold.Checked AndAlso tsiFontifyFontBold.Enabled Then Style = Style Or FontStyle.Bold
        If tsiFontifyFontItalic.Checked AndAlso tsiFontifyFontItalic.Enabled Then Style = Style Or FontStyle.Italic
        If tsiFontifyFontUnderline.Checked AndAlso tsiFontifyFontUnderline.Enabled Then Style = Style Or FontStyle.Underline
        If tsiFontifyFontStrikeout.Checked AndAlso tsiFontifyFontStrikeout.Enabled Then Style = Style Or FontStyle.Strikeout

        Dim fli As FontListItem = tsiFontifyFontFace.SelectedItem
        If Not fli Is Nothing AndAlso Not fli.FontFamily.IsStyleAvailable(Style) Then
            If fli.FontFamily.IsStyleAvailable(FontStyle.Bold) Then
                Style = FontStyle.Bold
            ElseIf fli.FontFamily.IsStyleAvailable(FontStyle.Italic) Then
                Style = FontStyle.Italic
            ElseIf fli.FontFamily.IsStyleAvailable(FontStyle.Underline) Then
                Style = FontStyle.Underline
            ElseIf fli.FontFamily.IsStyleAvailable(FontStyle.Strikeout) Then
                Style = FontStyle.Strikeout
            Else
                ' Exits before the cursor or TypeFilter is touched, so nothing is applied and the
                ' previous code stays.
                Exit Sub
            End If
        End If
 
        Using fnt As New Font(tsiFontifyFontFace.Text, tsiFontifyFontSize.Value, Style)
            Cursor.Current = Cursors.WaitCursor
            OpenFile.bitmap.Filters.Fontify(fnt, tsiFontifyColorCount.Value, tsiFontifyColorize.Checked)
            Cursor.Current = Cursors.Default
            TypeFilter = 14
        End Using
    End Sub
    Private Sub tsiFontify_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontify.DropDownOpening
        ' The font list is filled once, on the first opening. Setting Text then raises
        ' TextChanged, whose handler acts only when an item is selected.
        If tsiFontifyFontFace.Items.Count = 0 Then
            For Each FontFam As FontFamily In FontFamily.Families
                tsiFontifyFontFace.Items.Add(New FontListItem() With {.FontFamily = FontFam})
            Next
            tsiFontifyFontFace.Text = SystemFonts.DefaultFont.Name
        End If
        CreateFontifyPreview()
    End Sub
  
    Private Sub tsiFontifyColorCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyColorCount.ValueChanged
        CreateFontifyPreview()
    End Sub

    Private Sub tsiFontifyColorize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyColorize.Click
        CreateFontifyPreview()
    End Sub

    ''' <summary>
    ''' Enables each of Bold, Italic and Underline only if the selected family supports that style
    ''' alone, then refreshes the preview. Strikeout's Enabled state is not changed here.
    ''' </summary>
    Private Sub tsiFontifyFontFace_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyFontFace.TextChanged
        Dim fli As FontListItem = tsiFontifyFontFace.SelectedItem
        If Not fli Is Nothing Then
            tsiFontifyFontBold.Enabled = fli.FontFamily.IsStyleAvailable(FontStyle.Bold)
            tsiFontifyFontItalic.Enabled = fli.FontFamily.IsStyleAvailable(FontStyle.Italic)
            tsiFontifyFontUnderline.Enabled = fli.FontFamily.IsStyleAvailable(FontStyle.Underline)
            CreateFontifyPreview()
        End If
    End Sub

    Private Sub tsiFontifyFontBold_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyFontBold.Click
        CreateFontifyPreview()
    End Sub

    Private Sub tsiFontifyFontItalic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyFontItalic.Click
        CreateFontifyPreview()
    End Sub

    Private Sub tsiFontifyFontStrikeout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyFontStrikeout.Click
        CreateFontifyPreview()
    End Sub

    Private Sub tsiFontifyFontUnderline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyFontUnderline.Click
        CreateFontifyPreview()
    End Sub

    Private Sub tsiFontifyFontSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsiFontifyFontSize.ValueChanged
        CreateFontifyPreview()
    End Sub

    ''' <summary>
    ''' Wraps a FontFamily for the combo box; ToString supplies the displayed name, which is also
    ''' the text the Font is later built from.
    ''' </summary>
    Private Class FontListItem
        Public FontFamily As FontFamily

        Public Overrides Function ToString() As String
            Return FontFamily.Name
        End Function
    End Class

#End Region

#End Region

  

    ''' <summary>
    ''' The constructor copies BitmapPass. If BitmapPass is Nothing or the copy fails, the exception
    ''' comes before OpenFile is assigned, so the message is shown and the menus keep their initial
    ''' states.
    ''' </summary>
    Private Sub frmTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tsiStats.Text = ""
        Try
            OpenFile = New CustomImageFile(BitmapPass)
        Catch ex As Exception
            MsgBox("Errore in fase di apertura dell'immagine " & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Paints a 16 by 16 tile holding two diagonal 8 by 8 squares of black at alpha 16, repeated by
    ''' the TextureBrush over the whole client area as a checkerboard.
    ''' </summary>
    Private Sub Form_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Using b As Bitmap = New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(b)
                Using sb As New SolidBrush(Color.FromArgb(16, Color.Black))
                    g.FillRectangle(sb, New Rectangle(0, 0, 8, 8))
                    g.FillRectangle(sb, New Rectangle(8, 8, 8, 8))
                End Using
            End Using
            Using tb As TextureBrush = New TextureBrush(b)
                e.Graphics.FillRectangle(tb, Me.ClientRectangle)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Owns the working Bitmap and its undo snapshots and notifies the form through four events.
    ''' The bitmap setter subscribes to the bitmap's FilterStarted and FilterFinished, so each
    ''' filter run on the current bitmap is first snapshotted for undo and then reported as
    ''' complete.
    ''' </summary>
    Private Class CustomImageFile
        Implements IDisposable
        Public Event ImageChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Public Event SaveChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Public Event UndoChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Public Event FilterComplete(ByVal sender As Object, ByVal e As FilterCompleteEventArgs)

        Private mc_Saved As Boolean
        Public Property Saved() As Boolean
            Get
                Return mc_Saved
            End Get
            Set(ByVal value As Boolean)
                ' SaveChanged is raised only on a real change, so setting False after every filter
                ' does not repeat the event.
                If mc_Saved <> value Then
                    mc_Saved = value
                    RaiseEvent SaveChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Name of the filter in progress; it is cleared when that filter finishes. It pairs a
        ''' start with its finish and blocks nested starts.
        ''' </summary>
        Private LastFilter As String
        Private FilterStartTime As Date
        ''' <summary>
        ''' The label is the name of the method two frames up the stack, so renaming filter methods
        ''' changes the undo captions and status text. Starts while LastFilter is set are ignored,
        ''' so a filter that runs other filters gets one snapshot and one timing.
        ''' </summary>
        Private Sub FilterStarted(ByVal sender As Object, ByVal e As EventArgs)
            ' VB string comparison treats the initial Nothing as equal to the empty string, so the
            ' first filter also passes.
            If LastFilter = "" Then
                LastFilter = New StackTrace().GetFrame(2).GetMethod.Name
                ' The snapshot is cloned before the filter changes any pixels, so Undo restores
                ' the image as it was before that filter.
                TakeUndo(LastFilter)
                FilterStartTime = Now
            End If
        End Sub
        Private Sub FilterFinished(ByVal sender As Object, ByVal e As EventArgs)
            ' Only the finish whose method name matches the recorded start completes; finishes of
            ' inner filters fall through without effect.
            If New StackTrace().GetFrame(2).GetMethod.Name = LastFilter Then
                RaiseEvent FilterComplete(Me, New FilterCompleteEventArgs With {.TimeTaken = Now.Subtract(FilterStartTime), .FilterName = New StackTrace().GetFrame(2).GetMethod.Name})
                Saved = False
                ' Clearing LastFilter re-arms FilterStarted for the next filter.
                LastFilter = ""
            End If
        End Sub
        Private mc_bitmap As Bitmap
        Public Property bitmap() As Bitmap
            Get
                Return mc_bitmap
            End Get
            Set(ByVal value As Bitmap)
                ' Handlers move from the old bitmap to the new one, so only the current image
                ' records undo states. The old bitmap is not disposed here; Undo disposes the one
                ' it replaces.
                If Not mc_bitmap Is Nothing Then
                    RemoveHandler mc_bitmap.Filters.FilterStarted, AddressOf FilterStarted
                    RemoveHandler mc_bitmap.Filters.FilterFinished, AddressOf FilterFinished
                End If
                mc_bitmap = value
                If Not mc_bitmap Is Nothing Then
                    AddHandler mc_bitmap.Filters.FilterStarted, AddressOf FilterStarted
                    AddHandler mc_bitmap.Filters.FilterFinished, AddressOf FilterFinished
                End If
                RaiseEvent ImageChanged(Me, EventArgs.Empty)
                ' Any new image counts as unsaved; the file constructor overrides this right
                ' after.
                Saved = False
            End Set
        End Property

        Public Filename As String = ""
        ''' <summary>
        ''' One snapshot: the image before a filter and the filter's method name, which the Undo
        ''' caption shows.
        ''' </summary>
        Public Class UndoMoves
            Public MoveName As String = ""
            Public Image As Bitmap
        End Class
        ''' <summary>
        ''' Oldest first; Undo takes entries from the end.
        ''' </summary>
        Public UndoStates As New List(Of UndoMoves)

        Public Class FilterCompleteEventArgs
            Inherits EventArgs
            Public TimeTaken As TimeSpan
            Public FilterName As String
        End Class

        Sub New(ByVal bitmap As Bitmap)
            ' A copy of the passed Bitmap is stored, so filters and Dispose leave the caller's
            ' instance untouched.
            Me.bitmap = DirectCast(bitmap.Clone(), Bitmap)

            ' Se il formato dell'immagine corrente non supporta LockBits...
            If Not ImageFilter.SupportsLockBits(Me.bitmap) Then
                ImageFilter.ConvertToSupportLockBits(Me.bitmap)
            End If
        End Sub

        ''' <summary>
        ''' Reads the whole file into memory and redraws it into a fresh Bitmap, so the result does
        ''' not depend on the stream and the file is not held once the Using blocks end.
        ''' </summary>
        Sub New(ByVal File As String)
            Dim locbitmap As Bitmap

            ' Carica l'immagine da file
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream(System.IO.File.ReadAllBytes(File))
                Using b As Bitmap = Bitmap.FromStream(ms)
                    ' New Bitmap(width, height) uses the default 32bpp ARGB format, whatever the
                    ' source file's format.
                    locbitmap = New Bitmap(b.Width, b.Height)

                    Using g As Graphics = Graphics.FromImage(locbitmap)
                        g.DrawImageUnscaled(b, New Point(0, 0))
                    End Using
                End Using
            End Using

            ' Se il formato dell'immagine corrente non supporta LockBits...
            If Not ImageFilter.SupportsLockBits(locbitmap) Then
                ImageFilter.ConvertToSupportLockBits(locbitmap)
            End If

            Filename = File
            bitmap = locbitmap
            ' Set through the field to skip SaveChanged: a freshly loaded file counts as saved,
            ' even though the bitmap setter just marked it unsaved.
            mc_Saved = True
        End Sub
        Private Sub TakeUndo(Optional ByVal MoveName As String = "")
            ' The clone belongs to UndoStates until Undo puts it back as the current bitmap or
            ' Dispose frees it.
            UndoStates.Add(New UndoMoves With {.Image = bitmap.Clone, .MoveName = MoveName})
            RaiseEvent UndoChanged(Me, EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' UndoStates must not be empty, or Last throws. The snapshot becomes the current bitmap,
        ''' taking the Filters handlers with it, before its entry is removed and the replaced image
        ''' is disposed.
        ''' </summary>
        Public Sub Undo()
            Dim Replaced As Bitmap = bitmap
            bitmap = UndoStates.Last.Image
            UndoStates.Remove(UndoStates.Last)
            If Not Replaced Is Nothing Then Replaced.Dispose()
            Saved = False
            RaiseEvent UndoChanged(Me, EventArgs.Empty)
            ' The bitmap setter has already raised ImageChanged, so listeners see it twice per
            ' Undo.
            RaiseEvent ImageChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub Save(Optional ByVal Filename As String = "")
            ' An empty argument falls back to the last used path; with neither, it throws.
            If Filename = "" Then Filename = Me.Filename
            If Filename = "" Then
                Throw New Exception("No filename specified")
            End If

            ' The extension picks the format, PNG when it is unknown or absent. For example,
            ' "photo.JPG" gives "jpg" and JPEG, while "scan" gives PNG.
            Dim FileType As System.Drawing.Imaging.ImageFormat = Drawing.Imaging.ImageFormat.Png
            Select Case LCase(Replace(IO.Path.GetExtension(Filename), ".", ""))
                Case "jpg", "jpeg" : FileType = Drawing.Imaging.ImageFormat.Jpeg
                Case "gif" : FileType = Drawing.Imaging.ImageFormat.Gif
                Case "bmp" : FileType = Drawing.Imaging.ImageFormat.Bmp
                Case "emf" : FileType = Drawing.Imaging.ImageFormat.Emf
                Case "tif", "tiff" : FileType = Drawing.Imaging.ImageFormat.Tiff
                Case "wmf" : FileType = Drawing.Imaging.ImageFormat.Wmf
                Case "ico" : FileType = Drawing.Imaging.ImageFormat.Icon
                Case "exif" : FileType = Drawing.Imaging.ImageFormat.Exif
            End Select

            bitmap.Save(Filename, FileType)
            ' Filename and Saved change only after bitmap.Save returns, so a failed save leaves
            ' both as they were.
            Me.Filename = Filename
            Saved = True
        End Sub

        ''' <summary>
        ''' Because the argument is ByRef, passing a property such as BitmapPass makes VB write the
        ''' value back through its setter. The caller's property ends up holding a copy of this
        ''' object's current Bitmap.
        ''' </summary>
        Public Sub PassBitmpaFiltered(ByRef bitmap As Bitmap)
            bitmap = DirectCast(Me.bitmap.Clone(), Bitmap)
        End Sub

        Public Sub ConvertTo2bitBitmap()
            ImageFilter.ConvertTo2bitBitmap(bitmap)
        End Sub

        Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Frees the current bitmap and every undo snapshot. Errors are swallowed, so one
            ' failed Dispose does not stop the rest.
            If Not Me.disposedValue Then
                If disposing Then
                    Try
                        If bitmap IsNot Nothing Then bitmap.Dispose()
                    Catch ex As Exception
                    End Try

                    For Each u As UndoMoves In UndoStates
                        Try
                            If u IsNot Nothing AndAlso u.Image IsNot Nothing Then u.Image.Dispose()
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If
            ' Set after the first call, so any later call does nothing.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare questo codice.  Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean)
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

   
End Class
