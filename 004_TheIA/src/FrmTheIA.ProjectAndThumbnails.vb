' Loads a survey project and shows its images as clickable thumbnails, then drives the drawing
' surface PicCad where the selected image is panned and points are added or removed.
' SelezionaProgetto finds the "Images" folder beside the chosen .dat file. CaricaMiniature fills
' ImageListRil, AddImages reads each file into memory, and MakeThumbnail adds one 128x128 label
' per entry to PanelImg, so a label's child index matches its ImageListRil index. IndexSel holds
' that shared index for the selected image, or -1. Each redraw calls DisegnaGrafica, then
' RefreshScreen, then copies BufferBmpTmp onto PicCad.
Imports System.IO
Imports System.Windows.Forms
Imports GMap.NET.WindowsForms
Imports GMap.NET
Imports Language.Lingue
Imports System.Drawing.Drawing2D
Imports System.Web
Imports System.Runtime.InteropServices ' Aggiunto per proprietà di interoperabilità
Imports System.Reflection

Partial Public Class FrmTheIA
    Inherits System.Windows.Forms.Form


#Region "Immagine"
    ''' <summary>
    ''' Imposta l'immagine di base
    ''' </summary>
    ''' <param name="imageName">Il nome del file immagine da caricare</param>
    ''' <returns>True se l'immagine è stata caricata con successo, False altrimenti</returns>
    Private Function ImpostaImmagineBase(imageName As String) As Boolean
        ' Verifica che TheiaManager sia inizializzato
        If Not _theiaManager.IsInitialized Then
            Return False
        End If

        ' Imposta l'immagine di base
        Try
            ' Exceptions from SetBaseImage become False at the Catch, so callers such as
            ' thumb_Click check only the Boolean and never see an exception.
            Return _theiaManager.SetBaseImage(imageName)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the candidate paths in list order and stops at the first existing file. For example,
    ''' if only exe\x64\libTheia22.dll exists, the root entry fails and the x64 entry matches. That
    ''' file is copied to exe\libTheia22.dll and the function returns True. The bare name at the end
    ''' is checked by File.Exists relative to the process's current directory.
    ''' </summary>
    Private Function VerificaDLL() As Boolean
        Try
            ' Ottieni la cartella dell'eseguibile corrente
            Dim exePath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

            ' Percorsi possibili per la DLL (solo nella cartella dell'eseguibile e nel runtime)
            Dim possiblePaths As List(Of String) = New List(Of String) From {
            Path.Combine(exePath, "libTheia22.dll"),                  ' Root directory (prioritaria)
            Path.Combine(exePath, "x64", "libTheia22.dll"),           ' x64 subfolder
            Path.Combine(exePath, "bin", "libTheia22.dll"),           ' bin directory
            Path.Combine(exePath, "bin", "x64", "libTheia22.dll"),    ' bin/x64 directory
            "libTheia22.dll"                                         ' Cerca nel PATH di sistema (come fallback)
        }

            ' Cerca la DLL nei percorsi possibili
            For Each dllPath In possiblePaths
                If File.Exists(dllPath) Then
                    ' Copia la DLL nel percorso dell'eseguibile se trovata altrove
                    Dim targetPath = Path.Combine(exePath, "libTheia22.dll")
                    ' The first condition stops a root-folder match from being copied onto itself.
                    ' The second leaves an existing root copy untouched, so the overwrite flag on
                    ' File.Copy only matters if the file appears in between.
                    If dllPath <> targetPath AndAlso Not File.Exists(targetPath) Then
                        Try
                            File.Copy(dllPath, targetPath, True)
                        Catch
                            ' Ignora errori di copia
                        End Try
                    End If

                    ' Returns True as soon as a file is found, even when the copy above failed and
                    ' was ignored.
                    Return True
                End If
            Next

            ' DLL non trovata
            For Each percorso In possiblePaths
            Next


            ' Reached only when none of the five candidates exists. The Catch below also returns
            ' False, for example when the assembly location cannot be resolved.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "LoadProg"

    ''' <summary>
    ''' Thumbnails are loaded before the project file is parsed, so the image list is already filled
    ''' when CaricaProgetto runs. A project whose folder has no "Images" subfolder is abandoned
    ''' silently, with no message and no label change.
    ''' </summary>
    Private Sub SelezionaProgetto()

        Using dialog As New OpenFileDialog()
            dialog.FileName = ""
            dialog.Filter = "Cube a image project file (*.dat)|*.dat"
            dialog.FilterIndex = 0

            If dialog.ShowDialog() = DialogResult.OK Then

                Dim FilePrj As String = dialog.FileName
                ' The folder is built by plain concatenation, so a project at C:\Survey\p.dat
                ' looks for C:\Survey\Images.
                Dim DirImg As String = Path.GetDirectoryName(dialog.FileName) & "\Images"
                If Not Directory.Exists(DirImg) Then
                    Exit Sub
                End If

                CaricaMiniature(DirImg)

                ' The project path is passed with forward slashes, the same conversion thumb_Click
                ' applies to image names before handing them to _theiaManager.
                FilePrj = FilePrj.Replace("\", "/")
                Dim rUtil As Boolean = CaricaProgetto(FilePrj)
                If rUtil = True Then

                    LblProgetto.BackColor = Color.LightGoldenrodYellow

                    ' Long paths keep only their tail. A 60-character path is shown as "..."
                    ' followed by its last 45 characters, 48 characters in total.
                    If FilePrj.Length > 45 Then
                        LblProgetto.Text = "..." & FilePrj.Substring(FilePrj.Length - 45)
                    Else
                        LblProgetto.Text = FilePrj
                    End If


                Else
                    LblProgetto.BackColor = Color.OrangeRed
                    LblProgetto.Text = TradGlob.Traduci("Errore nel caricamento progetto", StriLingua, "TabMsg")
                    MessageBox.Show(TradGlob.Traduci("Impossibile caricare il progetto", StriLingua, "TabMsg"), TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Returns Nothing for Nothing input. Otherwise it writes the bytes into a fresh MemoryStream
    ''' that is deliberately not disposed, because a GDI+ Image built from a stream needs that
    ''' stream for its whole lifetime.
    ''' </summary>
    Private Shared Function BinaryToImage(binaryData As Byte()) As Image

        'Ritorna un oggetto Immagine
        If binaryData Is Nothing Then
            Return Nothing
        End If

        ' Converte il buffer binario in array di byte
        Dim byteData As Byte() = binaryData.ToArray()

        ' Crea un flusso in memoria (MemoryStream) dall'array di byte
        Dim ms As New MemoryStream()
        ms.Write(byteData, 0, byteData.Length)

        ' Crea un oggetto Image dal flusso
        Return Image.FromStream(ms)
    End Function

    ''' <summary>
    ''' Reads every listed image into memory and builds its thumbnail while the rest of the UI is
    ''' disabled. Because thumbnails are added in list order, the thumbnail labels stay aligned with
    ''' ImageListRil. Every entry with a recognised extension gets a label, even if its file could
    ''' not be read.
    ''' </summary>
    Private Sub AddImages()

        Cursor.Current = Cursors.WaitCursor

        Dim NomeF As String
        Dim NumImgCaricate As Short = 0

        Try
            ProgLoad.Value = 0
            ProgLoad.Visible = True
            buttonCancel.Visible = True

            BtnLoadProject.Enabled = False
            SplitContainer.Panel2.Enabled = False
            PanelPunti.Enabled = False
            TabMappa.Enabled = False

            For Ind As Integer = 0 To ImageListRil.Count - 1
                ' The extension is upper-cased, including its dot, before the lookup, so
                ' ImageExtensions must hold upper-case entries.
                If ImageExtensions.Contains(Path.GetExtension(ImageListRil(Ind).FileImg).ToUpperInvariant) Then

                    Dim imgRil As ImgRilievo = ImageListRil(Ind)

                    '##################################################
                    '#### CARICAMENTO IMMAGINI
                    '##################################################

                    Dim fileData As Byte()
                    Try
                        ' The whole file is kept in BByte. Later thumbnail rebuilds and the
                        ' double-click viewer decode from these bytes rather than from disk.
                        fileData = IO.File.ReadAllBytes(ImageListRil(Ind).FileImg)
                        imgRil.BByte = fileData

                        ' The decoded image is used only to read its pixel size and is disposed at
                        ' once; only the raw bytes are retained.
                        Using img As Image = BinaryToImage(fileData)
                            imgRil.ImgWidth = img.Width
                            imgRil.ImgHeight = img.Height
                        End Using

                    Catch ex As Exception
                        ' On a read or decode failure BByte stays Nothing. MakeThumbnail then
                        ' falls back to a blank bitmap, and AggiornaTutteMiniature later skips
                        ' this entry.
                        fileData = Nothing
                        imgRil.BByte = Nothing
                    End Try

                    ' imgRil is written back at the same index, so the list holds the updated
                    ' bytes and size.
                    ImageListRil(Ind) = imgRil

                    NomeF = Path.GetFileName(ImageListRil(Ind).FileImg)

                    MakeThumbnail(fileData, NomeF)

                    ' For example, the third of eight images gives (3/8)*100 = 37.5, which CInt
                    ' rounds to the even value 38.
                    ProgLoad.Value = CInt(((Ind + 1) / ImageListRil.Count) * 100)

                    ' On every even index the message queue is pumped so a click on buttonCancel
                    ' can set Interrompi. Answering Yes empties both the thumbnails and the list
                    ' together, keeping them aligned. Answering No just clears the flag and
                    ' continues.
                    If (Ind Mod 2) = 0 Then
                        Application.DoEvents()
                        If Interrompi Then
                            If MessageBox.Show(TradGlob.Traduci("Interrompere il caricamento delle immagini ?", StriLingua, "TabMsg"), TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                PanelImg.Controls.Clear()
                                ImageListRil.Clear()
                                IndexSel = -1
                                Interrompi = False
                                Exit For
                            Else
                                Interrompi = False
                            End If
                        End If
                    End If

                    ' Counts entries processed, including ones whose file failed to load. An
                    ' interrupted load leaves the loop before this increment.
                    NumImgCaricate += 1

                End If
            Next

            buttonCancel.Visible = False
            ProgLoad.Visible = False

            BtnLoadProject.Enabled = True
            SplitContainer.Panel2.Enabled = True
            PanelPunti.Enabled = True
            TabMappa.Enabled = True

            LblNumImg.Text = NumImgCaricate.ToString.Trim & TradGlob.Traduci(" Immagini", StriLingua, "TabMsg")


            ' After a load the normal selection tool is active again. If the insert or delete
            ' point button is still checked, its command string and cursor are restored.
            BtnSelNorm.Checked = True
            BtnPan.Checked = False

            If BtnInsPunto.Checked = True Then
                VarCmdP = "inspoint"
                PicCad.Cursor = Cursors.Cross
            ElseIf BtnCancPunto.Checked = True Then
                VarCmdP = "cancpoint"
                PicCad.Cursor = CursorTrash
            End If


            ' A fresh load has no selection, so the drawing surface is wiped directly on screen.
            IndexSel = -1
            PicCad.CreateGraphics().Clear(PicCad.BackColor)

            ' Forces a collection after many file buffers and temporary images were allocated
            ' during the loop.
            GC.Collect()

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            ' The cursor is restored before the message so the user is not left with a wait
            ' cursor.
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato :", StriLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one fixed 128x128 bordered label. The picture is 126x126 so it fits inside the
    ''' one-pixel FixedSingle border. The file name is drawn in white on a dark box at the top-left
    ''' corner. The label is appended to PanelImg last, so its child index equals its position in
    ''' ImageListRil.
    ''' </summary>
    Private Sub MakeThumbnail(binary As Byte(), NomeF As String)
        Dim thumb As New Label

        thumb.MaximumSize = New Size(128, 128)
        thumb.MinimumSize = New Size(128, 128)
        thumb.Size = New Size(128, 128)

        thumb.BorderStyle = BorderStyle.FixedSingle
        thumb.AutoSize = False
        thumb.Width = 128
        thumb.Height = 128

        thumb.Text = ""

        ' All five handlers identify the label by its child index in PanelImg. Removing or
        ' reordering controls would break the mapping to ImageListRil.
        AddHandler thumb.MouseEnter, AddressOf thumb_MouseEnter
        AddHandler thumb.MouseLeave, AddressOf thumb_MouseLeave
        AddHandler thumb.DoubleClick, AddressOf thumb_DoubleClick
        AddHandler thumb.Paint, AddressOf thumb_Paint
        AddHandler thumb.Click, AddressOf thumb_Click

        Dim ms As New MemoryStream
        Dim bmpT As Bitmap = Nothing
        Dim g2 As Graphics
        Dim ss As SizeF

        Try
            ' GetThumbnailImage scales to exactly 126x126, so images with other proportions are
            ' stretched. A Nothing array makes the MemoryStream constructor throw, which lands in
            ' the fallback below.
            Using imgFull As Image = Image.FromStream(New MemoryStream(binary))
                bmpT = imgFull.GetThumbnailImage(thumb.Width - 2, thumb.Height - 2, Nothing, Nothing)
            End Using
        Catch ex As Exception
            ' A blank transparent 32-bit bitmap of the same size still gets the file name, so an
            ' unreadable file keeps its label.
            bmpT = New Bitmap(thumb.Width - 2, thumb.Height - 2, Imaging.PixelFormat.Format32bppArgb)
        End Try

        g2 = Graphics.FromImage(bmpT)

        Using fontS As New Font("Arial", 9, FontStyle.Regular)
            Using btl As New SolidBrush(Color.FromArgb(33, 33, 33))
                Using btr As New SolidBrush(Color.White)
                    ' Calcola l'area di testo
                    ss = g2.MeasureString(NomeF, fontS)
                    'disegna un riquadro colorato sotto il testo
                    g2.FillRectangle(btl, 2, 2, ss.Width, ss.Height)
                    'Disegna il testo
                    g2.DrawString(NomeF, fontS, btr, 2, 2)
                End Using
            End Using
        End Using

        ' The label receives its own copy, which is why bmpT can be disposed immediately
        ' afterwards.
        thumb.Image = bmpT.Clone()

        bmpT.Dispose()
        g2.Dispose()
        ms.Close()
        ms.Dispose()

        PanelImg.Controls.Add(thumb)

    End Sub

    ''' <summary>
    ''' Only raises the flag. AddImages notices it the next time it pumps messages.
    ''' </summary>
    Private Sub buttonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
        Interrompi = True
    End Sub

    ''' <summary>
    ''' Runs on every repaint of a thumbnail, so the selection mark survives invalidation. The icon
    ''' is drawn at x=4, y=128-32-4=92, the bottom-left corner with a 4-pixel margin, only on the
    ''' label whose index equals IndexSel.
    ''' </summary>
    Private Sub thumb_Paint(sender As Object, e As PaintEventArgs)
        Dim idx As Integer
        idx = PanelImg.Controls.GetChildIndex(CType(sender, Label))

        If idx = IndexSel Then
            Using imgOk As Image = My.Resources.conferma_32
                e.Graphics.DrawImage(imgOk, 4, (128 - 32 - 4), 32, 32)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Opens a modal 800x600 viewer showing the full image scaled to fit. If the entry's bytes are
    ''' Nothing, BinaryToImage returns Nothing and the viewer stays empty. Dispose is called
    ''' explicitly because a form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub thumb_DoubleClick(sender As Object, e As EventArgs)

        Dim imgForm As New Form()
        imgForm.FormBorderStyle = FormBorderStyle.SizableToolWindow
        imgForm.MinimizeBox = False
        imgForm.Size = New Size(800, 600)
        imgForm.StartPosition = FormStartPosition.CenterScreen

        Dim picImg As New PictureBox()
        picImg.Dock = DockStyle.Fill

        Dim ind As Integer = PanelImg.Controls.GetChildIndex(CType(sender, Label))

        picImg.Image = BinaryToImage(ImageListRil(ind).BByte)
        picImg.SizeMode = PictureBoxSizeMode.Zoom

        imgForm.Controls.Add(picImg)
        imgForm.ShowDialog()

        imgForm.Dispose()

    End Sub

    ''' <summary>
    ''' Invalidating the old selection lets its Paint handler run later, after IndexSel has changed,
    ''' so its mark disappears. If InizializzaImmagine fails, IndexSel is unchanged and the old
    ''' label repaints with its mark.
    ''' </summary>
    Private Sub thumb_Click(sender As Object, e As EventArgs)
        ' Rimuove qualsiasi elemento precedentemente selezionato
        If IndexSel >= 0 AndAlso TypeOf PanelImg.Controls(IndexSel) Is Label Then
            PanelImg.Controls(IndexSel).Invalidate()
        End If

        ' Ottiene l'indice dell'immagine selezionata
        Dim ind As Integer = PanelImg.Controls.GetChildIndex(CType(sender, Label))

        ' Disegna la sola icona di conferma sopra l'immagine selezionata
        CType(PanelImg.Controls(ind), Label).CreateGraphics().DrawImage(My.Resources.conferma_32, 4, (128 - 32 - 4), 32, 32)

        ' Inizializza l'immagine selezionata
        If InizializzaImmagine(ind) Then
            ' IndexSel changes only after InizializzaImmagine succeeds. A warning from
            ' ImpostaImmagineBase does not undo the selection, and the drawing below still runs.
            IndexSel = ind

            ' Carica l'immagine su TheiaManager
            Dim imageName As String = ImageListRil(IndexSel).FileImg.Replace("\", "/")
            If Not ImpostaImmagineBase(imageName) Then
                MessageBox.Show(TradGlob.Traduci("Impossibile caricare l'immagine", StriLingua, "TabMsg"),
                               TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning)
            End If

            ' Disegna il contenuto dell'immagine selezionata
            DisegnaGrafica(ind)

            ' This sequence repeats in the resize and mouse handlers: DisegnaGrafica composes the
            ' picture, RefreshScreen gates it, and BufferBmpTmp is copied onto PicCad.
            If RefreshScreen() = True Then
                If IsNothing(BufferBmpTmp) = False Then
                    PicCad.CreateGraphics().DrawImage(BufferBmpTmp, 0, 0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invalidating erases the red hover border drawn by thumb_MouseEnter. DoEvents lets that
    ''' repaint finish before the mark is drawn on top, so the repaint does not erase it.
    ''' </summary>
    Private Sub thumb_MouseLeave(sender As Object, e As EventArgs)

        Dim ind As Integer = PanelImg.Controls.GetChildIndex(CType(sender, Label))
        PanelImg.Controls(ind).Invalidate()

        Application.DoEvents()
        If ind = IndexSel Then
            Using gT As Graphics = CType(PanelImg.Controls(ind), Label).CreateGraphics, imgOk As Image = My.Resources.conferma_32
                gT.DrawImage(imgOk, 4, (128 - 32 - 4), 32, 32)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Draws straight onto the screen, so the highlight is temporary and vanishes with the next
    ''' repaint, which thumb_MouseLeave triggers. It is a one-pixel red frame plus a 3D bump border
    ''' two pixels inside it.
    ''' </summary>
    Private Sub thumb_MouseEnter(sender As Object, e As EventArgs)
        Dim rect As Rectangle = CType(sender, Label).ClientRectangle
        rect.Inflate(-2, -2)
        Using gT As Graphics = CType(sender, Label).CreateGraphics
            ControlPaint.DrawBorder(gT, CType(sender, Label).ClientRectangle, Color.Red, ButtonBorderStyle.Solid)
            ControlPaint.DrawBorder3D(gT, rect, Border3DStyle.Bump)
        End Using

    End Sub

    ''' <summary>
    ''' ImageListRil is cleared and rebuilt from files with recognised extensions. PanelImg is
    ''' cleared and AddImages runs only when at least two images were found; with one image the
    ''' method stops after a warning.
    ''' </summary>
    Private Sub CaricaMiniature(DirImg As String)
        If Directory.Exists(DirImg) Then

            Dim LstFiles() As String = Directory.GetFiles(DirImg)

            If IsNothing(LstFiles) = False Then

                ' Only a completely empty folder stops here. A folder holding only non-image files
                ' passes and is caught by the count check below.
                If LstFiles.Length = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Nessun file immagine riconosciuto trovato nella cartella .", StriLingua, "TabMsg"), TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' This listing served only the emptiness check; the actual scan uses DirectoryInfo
                ' below.
                LstFiles = Nothing

                Application.DoEvents()

                Cursor.Current = Cursors.WaitCursor

                Dim di As New IO.DirectoryInfo(DirImg)
                Dim aryFi As IO.FileInfo() = di.GetFiles("*.*")

                ImageListRil.Clear()

                Dim fi As IO.FileInfo
                For Each fi In aryFi
                    If ImageExtensions.Contains(Path.GetExtension(fi.Name).ToUpperInvariant) Then
                        ImageListRil.Add(New ImgRilievo(fi.FullName, fi.Name))
                    End If
                Next

                Cursor.Current = Cursors.Default

                Application.DoEvents()

                If ImageListRil.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Nessun file immagine riconosciuto trovato nella cartella", StriLingua, "TabMsg"), TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                ElseIf ImageListRil.Count < 2 Then
                    MessageBox.Show(TradGlob.Traduci("Servono minimo 3 immagini per identificare dei punti", StriLingua, "TabMsg"), TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                PanelImg.Controls.Clear()
                AddImages()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds a thumbnail from the stored bytes, so BByte must not be Nothing. It adds TxtAgg at
    ''' (50,60), near the middle, and ImgAgg as a 16x16 icon at (108,108), which ends at 124 inside
    ''' the 126-pixel picture.
    ''' </summary>
    Private Sub ModificaMiniatura(IdxImg As Integer, TxtAgg As String, ImgAgg As Image)

        Dim thumb As Label

        thumb = CType(PanelImg.Controls(IdxImg), Label)

        Dim NomeImg As String, ss As SizeF
        NomeImg = ImageListRil(IdxImg).NomeImg

        Dim bmpT As Bitmap = Nothing

        Using imgFull As Image = Image.FromStream(New MemoryStream(ImageListRil(IdxImg).BByte))
            bmpT = imgFull.GetThumbnailImage(thumb.Width - 2, thumb.Height - 2, Nothing, Nothing)
        End Using

        Dim g2 As Graphics = Graphics.FromImage(bmpT)

        Using fontS As New Font("Arial", 9, FontStyle.Regular)
            Using btl As New SolidBrush(Color.FromArgb(33, 33, 33))
                Using btr As New SolidBrush(Color.White)
                    'Nome del file
                    ss = g2.MeasureString(NomeImg, fontS)
                    g2.FillRectangle(btl, 2, 2, ss.Width, ss.Height)
                    g2.DrawString(NomeImg, fontS, btr, 2, 2)

                    'Testo aggiuntivo
                    ss = g2.MeasureString(TxtAgg, fontS)
                    g2.FillRectangle(btl, 50, 60, ss.Width, ss.Height)
                    g2.DrawString(TxtAgg, fontS, btr, 50, 60)

                    'Immagine
                    If Not ImgAgg Is Nothing Then
                        g2.DrawImage(ImgAgg, 108, 108, 16, 16)
                    End If
                End Using
            End Using
        End Using

        ' The old label image is disposed only after the new one is assigned, so the label never
        ' shows a disposed bitmap.
        Dim imgOld As Image = thumb.Image
        thumb.Image = bmpT.Clone()
        If imgOld IsNot Nothing Then imgOld.Dispose()

        ' DoEvents lets the label repaint with its new image before the selection mark is drawn
        ' directly over it.
        If IdxImg = IndexSel Then
            Application.DoEvents()
            thumb.CreateGraphics().DrawImage(My.Resources.conferma_32, 4, (128 - 32 - 4), 32, 32)
        End If

        bmpT.Dispose()
        g2.Dispose()

    End Sub

    ''' <summary>
    ''' Same rebuild as ModificaMiniatura but only with the file name, giving the plain look
    ''' MakeThumbnail produced.
    ''' </summary>
    Private Sub EliminaTestoMiniatura(IdxImg As Integer)
        Dim thumb As Label
        thumb = CType(PanelImg.Controls(IdxImg), Label)


        Dim NomeImg As String, ss As SizeF
        NomeImg = ImageListRil(IdxImg).NomeImg

        Dim bmpT As Bitmap = Nothing

        Using imgFull As Image = Image.FromStream(New MemoryStream(ImageListRil(IdxImg).BByte))
            bmpT = imgFull.GetThumbnailImage(thumb.Width - 2, thumb.Height - 2, Nothing, Nothing)
        End Using

        Dim g2 As Graphics = Graphics.FromImage(bmpT)

        Using fontS As New Font("Arial", 9, FontStyle.Regular)
            Using btl As New SolidBrush(Color.FromArgb(33, 33, 33))
                Using btr As New SolidBrush(Color.White)
                    'Nome del file
                    ss = g2.MeasureString(NomeImg, fontS)
                    g2.FillRectangle(btl, 2, 2, ss.Width, ss.Height)
                    g2.DrawString(NomeImg, fontS, btr, 2, 2)
                End Using
            End Using
        End Using

        Dim imgOld As Image = thumb.Image
        thumb.Image = bmpT.Clone()
        If imgOld IsNot Nothing Then imgOld.Dispose()
        If IdxImg = IndexSel Then
            Application.DoEvents()
            thumb.CreateGraphics().DrawImage(My.Resources.conferma_32, 4, (128 - 32 - 4), 32, 32)
        End If

        bmpT.Dispose()
        g2.Dispose()

    End Sub

    ''' <summary>
    ''' Refreshes every loaded thumbnail from PuntiSuImmagine. For example, an image with 3 points
    ''' gets "3" and the marker icon, while one with 0 points returns to the plain name-only
    ''' thumbnail. Entries with no bytes are skipped because the rebuild decodes BByte.
    ''' </summary>
    Private Sub AggiornaTutteMiniature()
        Cursor.Current = Cursors.WaitCursor
        Dim i As Short
        Dim ImgP As Image
        Dim NumPTmp As Integer

        ImgP = My.Resources.picchetti

        For i = 0 To ImageListRil.Count - 1
            If ImageListRil(i).BByte Is Nothing Then Continue For
            NumPTmp = PuntiSuImmagine(ImageListRil(i).FileImg)
            If NumPTmp > 0 Then ModificaMiniatura(i, NumPTmp.ToString.Trim, ImgP) Else EliminaTestoMiniatura(i)
        Next i

        ImgP.Dispose()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds the off-screen bitmaps whenever PicCad changes size, because the buffers must match
    ''' the control's size for the redraw to line up.
    ''' </summary>
    Private Sub PicCad_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicCad.Resize

        ' A minimized window reports zero size, so nothing is rebuilt until it is restored.
        If Me.WindowState = FormWindowState.Minimized Then
            Exit Sub
        End If
        PicX = PicCad.Width
        PicY = PicCad.Height


        '_______________________________________________
        '|-0.0---------------PicX-----------MaxPicX----|
        '|                                            |
        '|MinPicY                                    |
        '|                                            |
        '|MinPicY+delta_Y                             | 
        '|            +PX                             |
        '|                                            |
        '|                    +P0 (Mouse Y)           |
        '|MinPicY+DY .(Location Y del mouse DY)       |
        '|                                            |
        '|                                            |
        '|                                            |
        '|PicY                                        |
        '|                                            |
        '|                                            |
        '|                                            |
        '|MaxPicY                                     |
        '---------------------------------------------- 

        If PicX <= 0 Or PicY <= 0 Then Exit Sub

        ' Returns early on zero sizes because a Bitmap cannot be created with a zero dimension.
        ' FattoreGrafica runs with the new PicX and PicY before the buffers are replaced.
        FattoreGrafica()

        Try

            ' The old buffers are disposed before new ones are created, and the graphics object
            ' before its bitmap, since it draws onto that bitmap.
            If BufferGraphicImg IsNot Nothing Then BufferGraphicImg.Dispose()
            If BufferGrTmp IsNot Nothing Then BufferGrTmp.Dispose()
            If BufferBitmapImg IsNot Nothing Then BufferBitmapImg.Dispose()
            If BufferBmpTmp IsNot Nothing Then BufferBmpTmp.Dispose()

            Using gPic As Graphics = PicCad.CreateGraphics()
                ' Both bitmaps are created from the screen Graphics so they match its resolution.
                ' BufferGraphicImg is recreated here to draw onto BufferBitmapImg.
                BufferBitmapImg = New Bitmap(PicCad.Size.Width, PicCad.Size.Height, gPic)
                BufferBmpTmp = New Bitmap(PicCad.Size.Width, PicCad.Size.Height, gPic)


                BufferGraphicImg = Graphics.FromImage(BufferBitmapImg)
                SetGDIPerformance(BufferGraphicImg, 1)

                gPic.InterpolationMode = InterpolationMode.NearestNeighbor
                gPic.SmoothingMode = SmoothingMode.HighSpeed
                gPic.CompositingQuality = CompositingQuality.HighSpeed
                gPic.CompositingMode = CompositingMode.SourceCopy
                gPic.PixelOffsetMode = PixelOffsetMode.HighSpeed
            End Using

            ' The selected image is redrawn at once so the enlarged area is not left blank.
            If IndexSel >= 0 Then
                DisegnaGrafica(IndexSel)
                If RefreshScreen() = True Then
                    If IsNothing(BufferBmpTmp) = False Then
                        PicCad.CreateGraphics().DrawImage(BufferBmpTmp, 0, 0)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato :", StriLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub

    ''' <summary>
    ''' The middle button, or the left button while VarCmdP is "pandin", starts a pan. It records
    ''' the screen start point in PZoom and snapshots the current view limits into the *_din fields,
    ''' which PicCad_MouseMove shifts from.
    ''' </summary>
    Private Sub PicCad_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCad.MouseDown

        Dim rUtil As Boolean

        If e.Button.ToString = "Middle" Or (e.Button.ToString = "Left" And VarCmdP = "pandin") Then

            PanDin = True        'Inizio pan dinamico
            PZoom.X = e.X        'Coordinate iniziali dello schermo
            PZoom.Y = e.Y        'Coordinate iniziali dello schermo
            MinPicX_din = MinPicX : MinPicY_din = MinPicY
            MaxPicX_din = MaxPicX : MaxPicY_din = MaxPicY
            PicCad.Cursor = Cursors.Hand


        Else

            ' Point insertion and deletion need the left button, an initialized manager with a
            ' loaded project, a base image and a selected thumbnail. Other clicks do nothing.
            Select Case VarCmdP

                Case "inspoint"

                    rUtil = (_theiaManager.IsInitialized AndAlso _theiaManager.IsProjectLoaded AndAlso
                     Not String.IsNullOrEmpty(_theiaManager.CurrentBaseImage) AndAlso
                     IndexSel >= 0)

                    If rUtil And e.Button.ToString = "Left" Then
                        AggiungiPuntoTopografico(e.Location)
                        DisegnaGrafica(IndexSel)
                        If RefreshScreen() = True Then
                            If IsNothing(BufferBmpTmp) = False Then
                                PicCad.CreateGraphics().DrawImage(BufferBmpTmp, 0, 0)
                            End If
                        End If
                    End If


                Case "cancpoint"

                    rUtil = (_theiaManager.IsInitialized AndAlso _theiaManager.IsProjectLoaded AndAlso
                     Not String.IsNullOrEmpty(_theiaManager.CurrentBaseImage) AndAlso
                     IndexSel >= 0)

                    If rUtil And e.Button.ToString = "Left" Then
                        CancellaPuntoTopografico(e.Location)
                        DisegnaGrafica(IndexSel)
                        If RefreshScreen() = True Then
                            If IsNothing(BufferBmpTmp) = False Then
                                PicCad.CreateGraphics().DrawImage(BufferBmpTmp, 0, 0)
                            End If
                        End If
                    End If

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Does nothing without a selected image or when RefreshScreen returns False. Taking focus
    ''' moves keyboard input to PicCad as the pointer passes over it.
    ''' </summary>
    Private Sub PicCad_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicCad.MouseMove

        If IndexSel = -1 Then Exit Sub

        If Not RefreshScreen() Then
            Exit Sub
        End If

        PicCad.Focus()

        ' New limits are the snapshot shifted by the mouse offset divided by FattScr. Dragging 40
        ' px right with FattScr 2 lowers MinPicX and MaxPicX by 20, so the view width stays the
        ' same. Dragging 30 px down raises both Y limits by 15.
        If (PanDin And e.Button.ToString = "Middle") Or (PanDin And VarCmdP = "pandin") Then
            MinPicX = MinPicX_din - (e.X - PZoom.X) / FattScr
            MaxPicX = MaxPicX_din - (e.X - PZoom.X) / FattScr
            MinPicY = MinPicY_din + (e.Y - PZoom.Y) / FattScr
            MaxPicY = MaxPicY_din + (e.Y - PZoom.Y) / FattScr

            If IndexSel >= 0 Then
                DisegnaGrafica(IndexSel)
                If RefreshScreen() = True Then
                    If IsNothing(BufferBmpTmp) = False Then
                        Using gPic As Graphics = PicCad.CreateGraphics()
                            gPic.DrawImage(BufferBmpTmp, 0, 0)
                        End Using
                    End If
                End If
            End If

        Else

            Dim BrushT As New SolidBrush(Color.FromArgb(200, 128, 128, 128))
            Dim PenP As New System.Drawing.Pen(Color.Gray)
            Dim FontT As New System.Drawing.Font("Arial", 9, FontStyle.Regular)

            BrushT.Dispose() : PenP.Dispose() : FontT.Dispose()

            ' Outside a pan, the pointer position is converted to real coordinates and shown with
            ' one decimal. The buffered image is copied again so PicCad stays current.
            LblCoord.Text = MyOutFormat(ScreenToRealX(e.X), "0.0", 0) & " ; " & MyOutFormat(ScreenToRealY(e.Y), "0.0", 0)
            If IsNothing(BufferBmpTmp) = False Then
                Using gPic As Graphics = PicCad.CreateGraphics()
                    gPic.DrawImage(BufferBmpTmp, 0, 0)
                End Using
            End If

        End If

    End Sub
#End Region

End Class
