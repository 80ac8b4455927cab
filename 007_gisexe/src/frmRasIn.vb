' Shows a raster image in a MapWinGIS map control so the user can preview it and then either
' import or export it, depending on Azione. In mode 0 the user picks a file through ApriImmagine,
' and ImportaRaster writes the loaded image to the path the caller placed in FileRas; BtnSave can
' also save a separate copy. In mode 1 the form loads FileRas by itself once shown, and
' SalvaImmagine writes it to FileEsp. A HandleLayer of -1 marks that no layer is on the map and
' gates every tool button, while Importato and FileRas together tell the caller, after closing,
' whether an import took place.
Option Strict Off
Option Explicit On

Public Class frmRasIn

    ''' <summary>
    ''' Serves as both input and output: in mode 1 it names the raster to preview, and in mode 0 it
    ''' is the destination ImportaRaster writes to. After close it stays non-empty only when
    ''' ImportaRaster reached its end with the file present on disk.
    ''' </summary>
    Public Property FileRas As String
    ''' <summary>
    ''' Used only in mode 1; its extension selects the export format.
    ''' </summary>
    Public Property FileEsp As String
    ''' <summary>
    ''' 0 selects import mode and 1 export mode; with any other value the save button and the title
    ''' updates do nothing.
    ''' </summary>
    Public Property Azione As Short
    Private HandleLayer As Integer       'Handle (numero d'ordine) del raster aperto
    Private MyImage As New MapWinGIS.Image       'raster di partenza
    Private Importato As Boolean       'True quando ImportaRaster chiude il form

    '*****************************************************************************************************
    Private Sub ApriImmagine()
        ' Answering No keeps the current layer on the map while the file dialog still opens; Yes
        ' removes it and resets the labels and mouse tracking to the empty state.
        If HandleLayer >= 0 Then
            If MessageBox.Show("Scaricare l'immagine in memoria?", _
                                "Nuova immagine", _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Map.RemoveLayer(HandleLayer)
                HandleLayer = -1
                Map.SendMouseMove = False
                LabelTit.Text = "Anteprima dell'immagine da importare"
                LblFile.Text = ""
                LblCoord.Text = ""
            End If
        End If
        Dim InFormato As String = "Bitmap Files (*.bmp)|*.bmp|" & _
                                   "JPEG Files (*.jpg, *.jpeg)|*.jpg;*.jpeg|" & _
                                   "PNG Files (*.png)|*.png|" & _
                                   "GIF Files (*.gif)|*.gif|" & _
                                   "BIL (ESRI HDR/BIL Images) (*.bil) (*.bil)|*.bil|" & _
                                   "ERDAS Images (*.img)|*.img|" & _
                                   "GeoTIFF Images(*.tif, *.tiff)|*.tif;*.tiff|" & _
                                   "ASCII Grid Images (*.asc)|*.asc|" & _
                                   "Binary Terrain Images (*.bt)|*.bt|" & _
                                   "ECW Images (*.ecw)|*.ecw|" & _
                                   "PC Raster Images (*.map)|*.map|" & _
                                   "JPEG 2000 Images (*.jp2)|*.jp2|" & _
                                   "SID (MrSID Images) (*.sid)|*.sid|" & _
                                   "Windows Meta Files (*.wmf)|*.wmf|" & _
                                   "Tutti i formati supportati|*.bmp;*.jpg;*.jpeg;*.png;*.gif;*.bil;*.img;*.tif;*.tiff;*.asc;*.bt;*.ecw;*.map;*.jp2;*.sid;*.wmf"
        Dim RasFileName As String
        Using openDialog As New System.Windows.Forms.OpenFileDialog
            With openDialog
                .Filter = InFormato
                .FileName = ""
                ' Index 15 is the last pair of the filter string, counting from 1 (Bitmap = 1, WMF
                ' = 14), so the combined list of every supported extension is preselected.
                .FilterIndex = 15
                If (openDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    RasFileName = openDialog.FileName
                    Try
                        ' The reader is chosen from the file extension; any exception thrown while
                        ' opening or adding is caught below and reported as a corrupt or unknown
                        ' file.
                        MyImage.Open(RasFileName, MapWinGIS.ImageType.USE_FILE_EXTENSION, False, Nothing)
                        ' AddLayer returns -1 when the map refuses the image, and -1 is the same
                        ' value every other handler checks for "no image".
                        HandleLayer = Map.AddLayer(MyImage, True)
                        If HandleLayer = -1 Then
                            MessageBox.Show("Errore nel caricamento del file. File corrotto o formato non riconosciuto", _
                                "Attenzione", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)

                            LabelTit.Text = "Anteprima dell'immagine da importare"
                            LblFile.Text = ""
                            LblCoord.Text = ""
                            Map.SendMouseMove = False

                        Else
                            LblFile.Text = RasFileName
                            ' Mouse-move events are switched on only while a layer is present, so
                            ' the coordinate and title updates follow the loaded image.
                            Map.SendMouseMove = True
                        End If

                    Catch ex As Exception
                        MessageBox.Show("Errore nel caricamento del file. File corrotto o formato non riconosciuto", _
                                "Attenzione", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)

                        LabelTit.Text = "Anteprima dell'immagine da importare"
                        LblFile.Text = ""
                        LblCoord.Text = ""
                        ' Reset here because the exception may come before AddLayer runs, which
                        ' would leave HandleLayer holding the previous image's handle.
                        HandleLayer = -1
                        Map.SendMouseMove = False
                    End Try
                End If
            End With
        End Using
    End Sub

    '*******************************************************************************
    Private Sub ImportaRaster()
        If HandleLayer = -1 Then
            MessageBox.Show("Nessuna immagine caricata!", _
                                "Attenzione", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' A zero cell size in either direction ends the import without a message; the wait cursor
        ' has not been set yet, so there is nothing to restore.
        If MyImage.dY = 0 Or MyImage.dX = 0 Then Exit Sub
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The caller reads FileRas after the form closes: it is cleared if nothing is imported, and
        ' on failure the form stays open so the user can change zoom or export.
        If MyImage.Save(FileRas, True, MapWinGIS.ImageType.USE_FILE_EXTENSION, Nothing) = False Then
            Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show("Errore nell'importazione del file. Cambiare livello di zoom o esportare su file", _
                             "Attenzione", _
                             MessageBoxButtons.OK, _
                             MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' A True result from Save is checked against the disk. If the file is absent, FileRas is
        ' cleared, but execution still falls through: Importato is set, the form closes, and the
        ' caller sees an empty path.
        If System.IO.File.Exists(FileRas) = False Then
            Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show("Errore nell'importazione del file. Cambiare livello di zoom o esportare su file", _
                             "Attenzione", _
                             MessageBoxButtons.OK, _
                             MessageBoxIcon.Warning)
            FileRas = ""
        End If
        Windows.Forms.Cursor.Current = Cursors.Default
        ' Set before Close because FormClosed runs inside Close, and it keeps FileRas only when
        ' this flag is True.
        Importato = True
        Me.Close()
    End Sub

    '*******************************************************************************
    Private Sub SalvaImmagine()

        If HandleLayer = -1 Then
            MessageBox.Show("Nessuna immagine caricata!", _
                                "Attenzione", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Mode 0 asks for a destination and saves a copy but leaves the form open; mode 1 writes
        ' straight to FileEsp and then closes.
        If Azione = 0 Then       'salva per uso temporaneo da importare

            Dim OutFormato As String = "Bitmap Files (*.bmp)|*.bmp|" & _
                                       "JPEG Files (*.jpg)|*.jpg|" & _
                                       "PNG Files (*.png)|*.png|" & _
                                       "GIF Files (*.gif)|*.gif|" & _
                                       "ECW Files (*.ecw)|*.ecw|" & _
                                       "Jpeg2000 Files (*.jp2)|*.jp2"
            Dim ImgFile As String

            Using saveDialog As New SaveFileDialog
                With saveDialog
                    .Filter = OutFormato
                    .FilterIndex = 1

                    If (saveDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        ' The whole path is lowercased, then the extension for the chosen filter
                        ' is appended when it is missing. For example, "C:\Dati\Mappa" with filter
                        ' 2 becomes "c:\dati\mappa.jpg", while "foto.png" saved under filter 1
                        ' becomes "foto.png.bmp".
                        ImgFile = saveDialog.FileName.ToLower()
                        Select Case saveDialog.FilterIndex
                            Case 1
                                If Not ImgFile.EndsWith(".bmp") Then
                                    ImgFile = ImgFile & ".bmp"
                                End If
                            Case 2
                                If Not ImgFile.EndsWith(".jpg") Then
                                    ImgFile = ImgFile & ".jpg"
                                End If
                            Case 3
                                If Not ImgFile.EndsWith(".png") Then
                                    ImgFile = ImgFile & ".png"
                                End If
                            Case 4
                                If Not ImgFile.EndsWith(".gif") Then
                                    ImgFile = ImgFile & ".gif"
                                End If
                            Case 5
                                If Not ImgFile.EndsWith(".ecw") Then
                                    ImgFile = ImgFile & ".ecw"
                                End If
                            Case 6
                                If Not ImgFile.EndsWith(".jp2") Then
                                    ImgFile = ImgFile & ".jp2"
                                End If

                        End Select
                        ' The Boolean result is not used here, because SalvaSuFile has already
                        ' shown any error and restored the cursor.
                        SalvaSuFile(ImgFile)

                        Windows.Forms.Cursor.Current = Cursors.Default
                    End If
                End With
            End Using
        ElseIf Azione = 1 Then       'esporta georeferenziato sotto forma di immagini e file .wld

            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' On failure the form stays open, and SalvaSuFile has already restored the default
            ' cursor.
            If SalvaSuFile(FileEsp) = False Then Exit Sub

            Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show("Immagine esportata con successo", _
                     "Esporta raster", _
                     MessageBoxButtons.OK, _
                     MessageBoxIcon.Information)
            ' Cleared so the caller finds no imported file after an export; FormClosed would clear
            ' it too, since Importato is still False at this point.
            FileRas = ""
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Saves MyImage to NomeFile; the extension picks the format. A failed save or an exception is
    ''' shown to the user and gives False.
    ''' </summary>
    Private Function SalvaSuFile(ByVal NomeFile As String) As Boolean
        Try
            ' Only an explicit True returns early; a False result and an exception each show their
            ' own message and then reach the final Return False.
            If MyImage.Save(NomeFile, True, MapWinGIS.ImageType.USE_FILE_EXTENSION, Nothing) = True Then Return True
            Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show("Errore nel salvataggio dell'immagine.", _
                            "Attenzione", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
        Catch ex As Exception
            Windows.Forms.Cursor.Current = Cursors.Default
            ' The exception text follows on a new line (CR LF), so the user sees the library's own
            ' reason.
            MessageBox.Show("Errore inaspettato nel salvataggio dell'immagine." & Chr(13) & Chr(10) & ex.Message, _
                            "Attenzione", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Performs the same load as ApriImmagine, but for mode 1. It opens FileRas without a dialog or
    ''' an unload prompt, since it runs from Shown while no layer is on the map yet.
    ''' </summary>
    Private Sub CaricaImmaginePassata()
        Try
            MyImage.Open(FileRas, MapWinGIS.ImageType.USE_FILE_EXTENSION, False, Nothing)
            HandleLayer = Map.AddLayer(MyImage, True)
            If HandleLayer = -1 Then
                MessageBox.Show("Errore nel caricamento del file. File corrotto o formato non riconosciuto", _
                    "Attenzione", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning)

                LabelTit.Text = "Anteprima dell'immagine da esportare"
                LblFile.Text = ""
                LblCoord.Text = ""
                Map.SendMouseMove = False

            Else
                LblFile.Text = FileRas
                Map.SendMouseMove = True
            End If

        Catch ex As Exception
            MessageBox.Show("Errore nel caricamento del file. File corrotto o formato non riconosciuto", _
                    "Attenzione", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning)

            LabelTit.Text = "Anteprima dell'immagine da esportare"
            LblFile.Text = ""
            LblCoord.Text = ""
            HandleLayer = -1
            Map.SendMouseMove = False
        End Try
    End Sub

    Private Sub frmRasIn_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Size and state are stored here and read back by the constructor the next time the form
        ' is created.
        My.Settings.RasFormSize = Me.Size
        My.Settings.RasFormState = Me.WindowState
        My.Settings.Save()
        ' Releases the raster opened by MyImage.Open before the reference is dropped.
        MyImage.Close()
        MyImage = Nothing
        ' Every exit path other than a completed ImportaRaster leaves FileRas empty for the
        ' caller.
        If Not Importato Then
            FileRas = ""
        End If
    End Sub

    '*******************************************************************************
    Private Sub frmRasIn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Set here because an Integer field starts at 0, which every handler would read as a
        ' loaded layer.
        HandleLayer = -1

        'combo unit
        ListUnit.Items.Add("Millimetri")
        ListUnit.Items.Add("Centimetri")
        ListUnit.Items.Add("Metri")
        ListUnit.Items.Add("Ettometri")
        ListUnit.Items.Add("Kilometri")
        ' Index 2 selects Metri. The chosen text is only appended to the size shown in the title;
        ' no unit conversion is done.
        ListUnit.SelectedIndex = 2

    End Sub

    Private Sub frmRasIn_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Keeps equal margins on both sides and leaves room below for the coordinate label. For
        ' example, a client area of 800 x 600 with the map at (10, 40) and a 20-pixel label gives
        ' a 780 x 528 map.
        Map.Width = Me.ClientRectangle.Width - Map.Left * 2
        Map.Height = Me.ClientRectangle.Height - Map.Top - LblCoord.Height - 12

        ' With those numbers, the coordinate label sits at 574, which is 6 pixels under the map,
        ' and the file label sits 3 pixels lower at 577.
        LblCoord.Top = Map.Top + Map.Height + 6
        LblFile.Top = LblCoord.Top + 3
        LabelTit.Width = Map.Width

    End Sub

    Private Sub BtnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOpen.Click
        ApriImmagine()
    End Sub

    Private Sub BtnImpRas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImpRas.Click
        ImportaRaster()
    End Sub

    '*******************************************************************************
    Private Sub Map_MouseMoveEvent(ByVal sender As Object, ByVal e As AxMapWinGIS._DMapEvents_MouseMoveEvent) Handles Map.MouseMoveEvent

        Dim X As Double
        Dim Y As Double

        ' Converts the cursor's pixel position into map coordinates, which are returned through X
        ' and Y.
        Map.PixelToProj(e.x, e.y, X, Y)

        LblCoord.Text = "X = " & Format(X, "0.000") & " ; Y = " & Format(Y, "0.000")

        If Azione = 0 Then
            If HandleLayer >= 0 Then
                ' Ground size is pixel count times cell size: a 1000 x 800 image with dX = dY =
                ' 0.5 shows ( 500.00 x 400.00 ). Str puts a leading space before positive numbers.
                LabelTit.Text = "Anteprima dell'immagine da importare (" & Str(MyImage.Width) & " x" & Str(MyImage.Height) & " ) pixel -> ( " & Format(MyImage.Width * MyImage.dX, "0.00") & " x " & Format(MyImage.Height * MyImage.dY, "0.00") & " ) " & ListUnit.Text
            End If

        ElseIf Azione = 1 Then
            If HandleLayer >= 0 Then
                LabelTit.Text = "Anteprima dell'immagine da esportare (" & Str(MyImage.Width) & " x" & Str(MyImage.Height) & " )"
            End If
        End If

    End Sub

    '*******************************************************************************
    Private Sub BtnZoomMeno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomMeno.Click
        If HandleLayer = -1 Then
            Exit Sub
        End If
        ' The cursor-mode buttons do nothing until an image is loaded, and Escape in
        ' Map_PreviewKeyDown switches the mode back off.
        Map.CursorMode = MapWinGIS.tkCursorMode.cmZoomOut
    End Sub

    Private Sub BtnPan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPan.Click
        If HandleLayer = -1 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmPan
    End Sub

    Private Sub BtnZoomLimiti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomLimiti.Click
        If HandleLayer = -1 Then
            Exit Sub
        End If
        ' Fits the view to the full extent of the loaded layer after any zooming or panning.
        Map.ZoomToMaxExtents()
    End Sub

    Private Sub BtnZoomP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomP.Click
        If HandleLayer = -1 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmZoomIn
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        ' This button clears FileRas; closing from the title bar clears it on FormClosed.
        FileRas = ""
        Me.Close()
    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        SalvaImmagine()
    End Sub

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        Me.WindowState() = My.Settings.RasFormState
        'overwrite the current size with the size stored in My.Settings
        'that is, of course, if we aren't in a Maximized state

        If My.Settings.RasFormState = FormWindowState.Normal Then
            Me.Size = My.Settings.RasFormSize
        End If

    End Sub

    Private Sub BtnMisura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMisura.Click
        If HandleLayer = -1 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmMeasure
    End Sub

    Private Sub Map_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Map.PreviewKeyDown

        ' Only Escape is handled, and only while a layer is loaded; it ends zoom, pan or measure
        ' mode by setting the cursor mode to none.
        If e.KeyCode = Windows.Forms.Keys.Escape Then
            If HandleLayer = -1 Then
                Exit Sub
            End If
            Map.CursorMode = MapWinGIS.tkCursorMode.cmNone
        Else
            Exit Sub
        End If

    End Sub

    Private Sub frmRasIn_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs after Load has set HandleLayer to -1 and filled the unit list. In mode 0 nothing is
        ' preloaded, and the user opens a file with BtnOpen instead.
        If Azione = 1 Then
            CaricaImmaginePassata()
        End If
    End Sub

End Class
