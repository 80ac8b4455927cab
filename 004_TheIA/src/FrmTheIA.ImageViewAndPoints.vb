Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Text
Imports TheIA.TheiaSDK
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class FrmTheIA
    Inherits System.Windows.Forms.Form

#Region "Dichiarazioni"

#End Region

#Region "Variabili e Classi"

    ' Buffer per la gestione della grafica del PictureBox

    'Variabili per la gestione della grafica e dello zoom

    'Variabili per la gestione dei punti e immagini

    'Variabile per la gestione del salvataggio dei punti

#End Region

#Region "Eventi - Mouse"

#Region "Mouse"

    ''' <summary>
    ''' Evento per la gestione del movimento e dello zoom della img, attiva solo dopo il caricamento dell'immagine
    ''' </summary>
    Private Sub PicCad_MouseWheel(sender As Object, e As MouseEventArgs) Handles PicCad.MouseWheel
        ' IndexSel = -1 means no image is open, and the view commands return early.
        If IndexSel = -1 Then Exit Sub

        ' WZCenter is captured before the scale changes, so it holds the image point that was
        ' under the cursor.
        Dim pt As PointF

        ' Salva la posizione corrente del cursore del mouse per il riposizionamento
        WZCenterX = ScreenToRealX(e.X)
        WZCenterY = ScreenToRealY(e.Y)

        ' Verifica se è un ingrandimento o uno zoom uscente
        If e.Delta > 0 Then 'Ingrandiemto
            'Ingrandimento
            MaxPicY -= (FattZoom / FattScr) : MaxPicX -= (FattZoom / FattScr)
            ' The step is in image pixels and equals FattZoom screen pixels at the current scale,
            ' so each notch crops about the same screen amount from every side. Example: FattZoom
            ' 20 with FattScr 0.5 removes 40 image pixels per side.
            MinPicY += (FattZoom / FattScr) : MinPicX += (FattZoom / FattScr)

            ' If the edges would meet or cross, the step on that axis is undone, so the window
            ' never shrinks to zero size.
            If MinPicY >= MaxPicY Then
                MinPicY -= (FattZoom / FattScr)
                MaxPicY += (FattZoom / FattScr)
            End If

            If MinPicX >= MaxPicX Then
                MinPicX -= (FattZoom / FattScr)
                MaxPicX += (FattZoom / FattScr)
            End If
        End If

        If e.Delta < 0 Then 'Uscita
            'Riduzione
            MaxPicY += (FattZoom / FattScr) : MaxPicX += (FattZoom / FattScr)
            ' Zooming out has no limit, so the window can grow past the image borders.
            MinPicY -= (FattZoom / FattScr) : MinPicX -= (FattZoom / FattScr)
        End If

        'Calcola il nuovo fattore scala
        FattoreGrafica()

        'prepara il centro dello zoom a video
        pt.X = ScreenToRealX(e.X)
        ' Computed only after FattoreGrafica: under the new scale the same screen position maps to
        ' a different image point.
        pt.Y = ScreenToRealY(e.Y)

        'pt contiene la posizione in REAL del cursore (centro dello zoom)
        'WZCenter contiene la posizione in REAL del cursore prima dello zoom
        'MaxPicX è la variabile che delimita l'angolo in alto a DX dell'immagine a video
        'MinPicX è la variabile che delimita l'angolo in basso a SX dell'immagine a video

        MaxPicX -= pt.X - WZCenterX 'Nuovo quantità di spostamento cx
        ' Moving both edges by the same amount keeps the zoom level and brings the point WZCenter
        ' back under the cursor.
        MinPicX -= pt.X - WZCenterX 'Nuovo quantità di spostamento sx

        MaxPicY -= pt.Y - WZCenterY 'Nuovo quantità di spostamento up
        MinPicY -= pt.Y - WZCenterY 'Nuovo quantità di spostamento dw


        DisegnaGrafica(IndexSel)

        If RefreshScreen() Then
            If Not IsNothing(BufferBmpTmp) Then
                PicCad.CreateGraphics.DrawImage(BufferBmpTmp, 0, 0)
            End If
        End If

    End Sub

    Private Sub PicCad_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCad.MouseUp
        ' PanDin marks a drag in progress. Releasing the button ends it and redraws once at the
        ' final position.
        If PanDin = True Then
            PanDin = False
            If IndexSel >= 0 Then
                DisegnaGrafica(IndexSel)
            End If

            ' The hand cursor stays while the pan tool is active. Otherwise the cursor of the
            ' active point tool comes back.
            If VarCmdP <> "pandin" Then
                'Se è stata selezionata la modalità di cancellazione di punti, ripristina il cursore appropriato
                If VarCmdP = "cancpoint" Then
                    PicCad.Cursor = CursorTrash
                Else
                    PicCad.Cursor = Cursors.Cross
                End If
            End If
        End If
    End Sub

#End Region

#End Region

#Region "Eventi - ToolBar"

    ''' <summary>
    ''' Abilita la modalità di lettura immagine o selezione punto
    ''' </summary>
    Private Sub BtnSelNorm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSelNorm.Click
        If Not IndexSel = -1 Then
            PicCad.Cursor = Cursors.Cross

            'Disabilita Pan
            BtnPan.Checked = False
            BtnSelNorm.Checked = True

            ' The command comes from whichever point tool is still checked.
            If BtnInsPunto.Checked = True Then
                VarCmdP = "inspoint"
                PicCad.Cursor = Cursors.Cross
                Exit Sub
            End If

            If BtnCancPunto.Checked = True Then
                VarCmdP = "cancpoint"
                PicCad.Cursor = CursorTrash
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Abilita la modalità di spostamento immagine
    ''' </summary>
    Private Sub BtnPan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPan.Click
        If Not IndexSel = -1 Then
            VarCmdP = "pandin" : PicCad.Cursor = Cursors.Hand

            'Abilita Pan, disabilita selezione
            BtnPan.Checked = True
            BtnSelNorm.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Agendo sul bottone ripristina lo zoom a Max, come all'apertura immagine
    ''' </summary>
    Private Sub BtnZoomLim_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnZoomLim.Click
        If IndexSel = -1 Then Exit Sub
        Try
            Using immagine As Image = BinaryToImage(ImageListRil(IndexSel).BByte)
                ' Resets the window to the full image, the same view as when the image is first
                ' opened.
                MinPicX = 0 : MinPicY = 0
                MaxPicX = immagine.Width : MaxPicY = immagine.Height
            End Using

            'Calcola il nuovo fattore scala
            FattoreGrafica()
            DisegnaGrafica(IndexSel)

            If RefreshScreen() Then
                If Not IsNothing(BufferBmpTmp) Then
                    PicCad.CreateGraphics.DrawImage(BufferBmpTmp, 0, 0)
                End If
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Agendo sul bottone incrementa lo zoom dell'immagine
    ''' </summary>
    Private Sub BtnZoomPiu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnZoomPiu.Click
        If IndexSel = -1 Then Exit Sub

        'Ingrandimento
        MaxPicY -= (FattZoom / FattScr) : MaxPicX -= (FattZoom / FattScr)
        ' Unlike the mouse wheel, the buttons zoom around the centre of the current window and do
        ' not recentre on the cursor.
        MinPicY += (FattZoom / FattScr) : MinPicX += (FattZoom / FattScr)

        'Evita che raggiunga la convergensenza o la divergensenza
        If MinPicY >= MaxPicY Then
            MinPicY -= (FattZoom / FattScr) : MaxPicY += (FattZoom / FattScr)
        End If
        If MinPicX >= MaxPicX Then
            MinPicX -= (FattZoom / FattScr) : MaxPicX += (FattZoom / FattScr)
        End If

        'Calcola il nuovo fattor scala
        FattoreGrafica()
        DisegnaGrafica(IndexSel)

        If RefreshScreen() Then
            If Not IsNothing(BufferBmpTmp) Then
                PicCad.CreateGraphics.DrawImage(BufferBmpTmp, 0, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Agendo sul bottone riduce lo zoom dell'immagine
    ''' </summary>
    Private Sub BtnZoomMeno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnZoomMeno.Click
        If IndexSel = -1 Then Exit Sub

        'Diminuzione
        MaxPicY += (FattZoom / FattScr) : MaxPicX += (FattZoom / FattScr)
        MinPicY -= (FattZoom / FattScr) : MinPicX -= (FattZoom / FattScr)

        FattoreGrafica()
        DisegnaGrafica(IndexSel)

        If RefreshScreen() Then
            If Not IsNothing(BufferBmpTmp) Then
                PicCad.CreateGraphics.DrawImage(BufferBmpTmp, 0, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Permette di editare l'immagine con il programma associato alla sua estensione
    ''' </summary>
    Private Sub BtnEditImg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEditImg.Click
        EditaImmagine()
    End Sub

    ''' <summary>
    ''' Gestisce la selezione della Tab in base alla Tab corrente
    ''' </summary>
    Private Sub MenuTabTheIA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTabTheIA.SelectedIndexChanged
        If ImageListRil Is Nothing OrElse ImageListRil.Count = 0 OrElse
           IndexSel < 0 OrElse IndexSel >= ImageListRil.Count OrElse
           ImageListRil(IndexSel).BByte Is Nothing Then
            ' Uscita anticipata: nessun dato valido su cui operare
            Exit Sub
        End If

        ' Tabs are told apart by TabIndex, so the three pages must keep distinct TabIndex values.
        If MenuTabTheIA.SelectedTab.TabIndex = TabImmagini.TabIndex Then
            If IndexSel >= 0 Then
                ' Cancella la bandierina per evitare l'effetto vedo-non vedo
                Application.DoEvents()

                ' Relies on PanelImg.Controls holding one Label per image, in the same order as
                ' ImageListRil.
                DirectCast(PanelImg.Controls(IndexSel), Label).CreateGraphics.DrawImage(My.Resources.conferma_32, 4, 92, 32, 32)

                ' Ridisegna il tutto
                DisegnaGrafica(IndexSel)
                If Not IsNothing(BufferBmpTmp) Then
                    PicCad.CreateGraphics.DrawImage(BufferBmpTmp, 0, 0)
                End If

            End If

            AggiornaListaPunti()
        ElseIf MenuTabTheIA.SelectedTab.TabIndex = TabGrid.TabIndex Then
            AggiornaGrigliaPunti()
        ElseIf MenuTabTheIA.SelectedTab.TabIndex = TabMappa.TabIndex Then
            AggiornaPuntiSuMappa()
            CentraMappaSuTuttiIPunti()
        End If
    End Sub

#End Region

#Region "Gestione immagini"

    ''' <summary>
    ''' Funzioni base per la gestione e visualizzazione dell'immagine
    ''' </summary>
    Private Function InizializzaImmagine(Index As Integer) As Boolean
        Try

            Using immagine As Image = BinaryToImage(ImageListRil(Index).BByte)
                ' At start the window spans the whole image, from 0,0 to width and height. The
                ' function returns False if the image bytes cannot be read.
                MinPicX = 0 : MinPicY = 0
                MaxPicX = immagine.Width : MaxPicY = immagine.Height
            End Using

            'Calcola il nuovo fattor scala
            FattoreGrafica()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub DisegnaGrafica(ByVal Index As Integer)
        Try
            If ImageListRil Is Nothing Then Exit Sub
            If ImageListRil.Count = 0 Then Exit Sub
            If Index < 0 OrElse Index >= ImageListRil.Count Then Exit Sub
            If ImageListRil(Index).BByte Is Nothing Then Exit Sub

            ' Drawing is clipped to the PictureBox size, so crosses and labels near the edges are
            ' cut off there.
            BufferGraphicImg.Clip = New Region(New Rectangle(0, 0, PicX, PicY))
            BufferGraphicImg.Clear(Color.Transparent)

            ' Carica immagine e la disegna 
            Dim immagine As Image = BinaryToImage(ImageListRil(Index).BByte)
            Dim pbgColor As New SolidBrush(Color.FromArgb(200, 128, 128, 128))
            Dim dimText As New SizeF
            Dim pPen As Pen = New Pen(Color.Red)
            Dim pFont As New Font("Arial", 9, FontStyle.Regular)

            'Disegna immagine 
            Dim DrawRect As Rectangle
            DrawRect.X = RealToScreenX(0.0)
            ' The image's top edge is image Y = Height in the bottom-up system, which gives the
            ' screen Y of the rectangle's top-left corner.
            DrawRect.Y = RealToScreenY(CSng(immagine.Height))
            DrawRect.Width = immagine.Width * FattScr
            DrawRect.Height = immagine.Height * FattScr

            BufferGraphicImg.DrawImage(immagine, DrawRect, 0, 0, immagine.Width, immagine.Height, GraphicsUnit.Pixel)

            If String.IsNullOrEmpty(_theiaManager.CurrentBaseImage) Then
            End If

            'Disegna Punti inseriti a video
            If Not PointListRil Is Nothing Then
                Dim nome As String
                ' Points are matched to the open image by file name, ignoring case. Points of
                ' other images stay in the list but are not drawn.
                For i As Integer = 0 To PointListRil.Count - 1
                    'Disegna solo i punti relativi all'immagine aperta
                    If PointListRil(i).FileImg.ToLower = ImageListRil(Index).FileImg.ToLower Then
                        '##############Disegna Punto####################
                        pPen.Color = Color.Red
                        pPen.Width = 2
                        'Disegna punto a croce
                        BufferGraphicImg.DrawLine(pPen, RealToScreenX(PointListRil(i).PixPos.X) - 8, RealToScreenY(PointListRil(i).PixPos.Y) - 8, _
                        RealToScreenX(PointListRil(i).PixPos.X) + 8, RealToScreenY(PointListRil(i).PixPos.Y) + 8)
                        ' Both diagonals reach 8 screen pixels each way from the point, so the
                        ' cross keeps the same size at every zoom.
                        BufferGraphicImg.DrawLine(pPen, RealToScreenX(PointListRil(i).PixPos.X) - 8, RealToScreenY(PointListRil(i).PixPos.Y) + 8, _
                        RealToScreenX(PointListRil(i).PixPos.X) + 8, RealToScreenY(PointListRil(i).PixPos.Y) - 8)

                        '#############Scrittura testo####################
                        nome = PointListRil(i).Nome

                        pPen.Color = Color.LightGray
                        pPen.Width = 1
                        'Calcola la dimensione del testo
                        dimText = BufferGraphicImg.MeasureString(nome, pFont)
                        ' The label sits at the lower-right end of the cross. Its width gets 3
                        ' extra pixels so the text does not touch the border.
                        dimText.Width += 3
                        'Disegna Rettangolo grigio per il testo
                        BufferGraphicImg.FillRectangle(pbgColor, RealToScreenX(PointListRil(i).PixPos.X) + 8, RealToScreenY(PointListRil(i).PixPos.Y) + 8, dimText.Width, dimText.Height)
                        BufferGraphicImg.DrawRectangle(pPen, RealToScreenX(PointListRil(i).PixPos.X) + 8, RealToScreenY(PointListRil(i).PixPos.Y) + 8, dimText.Width, dimText.Height)
                        BufferGraphicImg.DrawString(nome, pFont, Brushes.White, RealToScreenX(PointListRil(i).PixPos.X) + 8, RealToScreenY(PointListRil(i).PixPos.Y) + 8)
                    End If
                Next
            End If

            LblNomeFileImg.Text = ImageListRil(Index).NomeImg & " - " & MyOutFormat(immagine.Width, "0", 0) & " x " & MyOutFormat(immagine.Height, "0", 0)

            immagine.Dispose()
            pbgColor.Dispose()
            pPen.Dispose()
            pFont.Dispose()
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto durante il diseno dell'immagine", StriLingua, "TabMsg") & ex.Message,
                            TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Calcolo Variabili
    ''' </summary>
    ''' <param name="CoordX"></param>
    Private Function RealToScreenX(CoordX As Double) As Single
        ' Image coordinates here start at the bottom-left of the image with Y pointing up. MinPicX
        ' and MinPicY are the image point at the left and bottom edges of the box, and FattScr
        ' turns image pixels into screen pixels.
        Return (CoordX * FattScr) - ((MinPicX * FattScr) - 2)
    End Function

    Private Function RealToScreenY(CoordY As Double) As Single
        ' Y is flipped against the screen: image Y equal to MinPicY lands near the bottom edge
        ' (PicY), and larger image Y moves up.
        Return PicY - ((CoordY * FattScr) - ((MinPicY * FattScr) - 2))
    End Function

    Private Function ScreenToRealX(CoordX As Single) As Single
        Return (CoordX + ((MinPicX * FattScr) - 4)) / FattScr
    End Function

    Private Function ScreenToRealY(CoordY As Single) As Single
        ' Screen Y grows downward while image Y grows upward, so the screen value is subtracted
        ' from PicY before scaling back.
        Return (PicY + ((MinPicY * FattScr) - 4) - CoordY) / FattScr
    End Function

    ''' <summary>
    ''' Takes the smaller of the two ratios so the whole visible window fits on both axes, with 6
    ''' screen pixels of margin. Example: a box of 806 x 606 and a window of 4000 x 2000 give 0.2
    ''' and 0.3, so FattScr becomes 0.2 and the height has spare room. MaxPic must stay above MinPic
    ''' on each axis, or the ratio divides by zero or turns negative.
    ''' </summary>
    Private Sub FattoreGrafica()
        'Calcola fattore scala
        If (PicX - 6) / (MaxPicX - MinPicX) >= (PicY - 6) / (MaxPicY - MinPicY) Then
            FattScr = (PicY - 6) / (MaxPicY - MinPicY)
        Else
            FattScr = (PicX - 6) / (MaxPicX - MinPicX)
        End If
    End Sub

    ''' <summary>
    ''' Returns False on any failure, and callers then skip copying BufferBmpTmp to the screen.
    ''' </summary>
    Private Function RefreshScreen() As Boolean
        Try
            If BufferGrTmp IsNot Nothing Then BufferGrTmp.Dispose()
            BufferGrTmp = Graphics.FromImage(BufferBmpTmp)
            ' BufferGraphicImg is cleared to transparent, so after this copy the areas outside the
            ' image show the PictureBox background color.
            BufferGrTmp.Clear(PicCad.BackColor)
            'Copia il buffer delle geometrie su quello di Backside in movimento
            BufferGrTmp.DrawImageUnscaled(BufferBitmapImg, 0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Per settare la grafica con basso utilizzo di risorse CPU
    ''' </summary>
    ''' <param name="Qualita">Valore da 0 a 1 dove 0 meno risorse e qualita 1 più risorse e qualita</param>
    Private Sub SetGDIPerformance(ByRef BufferGraphic As Graphics, Qualita As Short)
        Select Case Qualita
            Case 0
                BufferGraphic.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel
                BufferGraphic.SmoothingMode = SmoothingMode.HighSpeed
                BufferGraphic.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                BufferGraphic.PixelOffsetMode = PixelOffsetMode.HighSpeed
                BufferGraphic.InterpolationMode = InterpolationMode.NearestNeighbor
            Case 1
                BufferGraphic.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
                BufferGraphic.SmoothingMode = SmoothingMode.Default
                BufferGraphic.CompositingQuality = Drawing2D.CompositingQuality.Default
                BufferGraphic.PixelOffsetMode = PixelOffsetMode.Half
                BufferGraphic.InterpolationMode = InterpolationMode.HighQualityBilinear
        End Select
        BufferGraphic.InterpolationMode = InterpolationMode.Default
    End Sub

    Private Sub EditaImmagine()
        If IndexSel >= 0 Then
            Try
                'Avvia il programma associato all'estensione

                ' Check if the file exists
                If File.Exists(ImageListRil(IndexSel).FileImg) Then
                    ' Create a new Process
                    Dim startInfo As New ProcessStartInfo With {
                        .FileName = ImageListRil(IndexSel).FileImg,
                        .UseShellExecute = True,
                        .Verb = "open" ' Opens the file with its associated program
                        }

                    ' Start the process
                    Process.Start(startInfo)
                Else
                    MessageBox.Show("File not exist : " & ImageListRil(IndexSel).FileImg)
                End If
            Catch ex As Exception
                MessageBox.Show("Error: " & ex.Message)
            End Try
        End If
    End Sub
#End Region

#Region "Eventi - punti"

    ''' <summary>
    ''' Gestisce la modalità di aggiunta di un punto
    ''' </summary>
    Private Sub BtnInsPunto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnInsPunto.Click
        BtnCancPunto.Checked = False
        BtnInsPunto.Checked = True

        VarCmdP = "inspoint" : PicCad.Cursor = Cursors.Cross
        ' DaSalvare is set as soon as either mode is entered, before any point is added or
        ' removed.
        DaSalvare = True
    End Sub

    ''' <summary>
    ''' Gestisce la modalità di tolta del punto
    ''' </summary>
    Private Sub BtnCancPunto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancPunto.Click
        BtnInsPunto.Checked = False
        BtnCancPunto.Checked = True

        VarCmdP = "cancpoint" : PicCad.Cursor = CursorTrash
        DaSalvare = True
    End Sub

    ''' <summary>
    ''' Registra il nome cambiato del punto
    ''' </summary>
    Private Sub TxtNomeP_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtNomeP.TextChanged
        ' Blank or whitespace-only text leaves NomeIniziale unchanged.
        If Not TxtNomeP.Text.Trim = "" Then
            NomeIniziale = TxtNomeP.Text : NomeCambiato = True
        End If
    End Sub

    Private Sub BtnExpGrid_Click(sender As Object, e As EventArgs) Handles BtnExpGrid.Click
        ConfermaPunti()
    End Sub

    Private Sub BtnExpPunti_Click(sender As Object, e As EventArgs) Handles BtnExpPunti.Click
        SalvaGrigliaPunti()
    End Sub

    Private Sub BtnAnalisiIperdet_Click(sender As Object, e As EventArgs) Handles BtnAnalisiIperdet.Click
        AnalizzaPuntiDuplicati()
    End Sub

    Private Sub BtnAnalisiImg_Click(sender As Object, e As EventArgs) Handles BtnAnalisiImg.Click
        CreaVisualizzatorePunti()
    End Sub

    ''' <summary>
    ''' Gestisce la conferma dei punti
    ''' </summary>
    Private Sub ConfermaPunti()
        If Not PointListRil Is Nothing Then
            If PointListRil.Count = 0 Then
                MessageBox.Show(TradGlob.Traduci("Nessun punto da inserire nel libretto", StriLingua, "TabMsg"),
                                TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Else
            MessageBox.Show(TradGlob.Traduci("Nessun punto da inserire nel libretto", StriLingua, "TabMsg"),
                            TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' AnnullaExp False tells the caller the points were confirmed, and LastNomeP carries the
        ' highest name for later numbering.
        AnnullaExp = False
        LastNomeP = TrovaNomePiuGrande(PointListRil)
        ' The image list is emptied before closing, so it holds nothing after a confirm.
        ImageListRil.Clear()
        Me.Close()
    End Sub

    Private Function TrovaNomePiuGrande(PointListRil As List(Of PuntoRilievo)) As String
        ' A null or empty list gives an empty string.
        If PointListRil Is Nothing OrElse PointListRil.Count = 0 Then
            Return String.Empty
        End If

        Dim maxNomeStringa As String = String.Empty
        Dim maxNumero As Integer = Integer.MinValue
        Dim trovato As Boolean = False

        For Each punto In PointListRil
            If Not String.IsNullOrEmpty(punto.Nome) Then
                Dim nomeCorrente As String = punto.Nome.Trim()

                Dim numDirect As Integer
                ' A name that is entirely an integer is compared by that value. Negative names
                ' such as "-5" are also parsed here.
                If Integer.TryParse(nomeCorrente, numDirect) Then
                    If Not trovato OrElse numDirect > maxNumero Then
                        maxNumero = numDirect
                        maxNomeStringa = nomeCorrente
                        trovato = True
                    End If
                    Continue For
                End If

                Dim parteTesto As String = String.Empty
                Dim partePunto As String = String.Empty

                ' Splits at the first digit. The text before it plays no part in the comparison.
                ' Example: "P3", "12" and "P10" give "12", and "B7" beats "A5" just as "A7" would.
                For i = 0 To nomeCorrente.Length - 1
                    If Char.IsDigit(nomeCorrente(i)) Then
                        parteTesto = nomeCorrente.Substring(0, i)
                        partePunto = nomeCorrente.Substring(i)
                        Exit For
                    End If
                Next

                If String.IsNullOrEmpty(partePunto) Then
                    ' Names without digits are returned only when no numbered name exists. Among
                    ' those, the last one in the list wins.
                    If Not trovato Then
                        maxNomeStringa = nomeCorrente
                    End If
                Else
                    'Tenta di convertire la parte numerica in un intero
                    Dim numDoppo As Integer
                    ' The whole suffix must parse as an Integer, so names like "P12a", or a digit
                    ' run too long for Integer, are skipped.
                    If Integer.TryParse(partePunto, numDoppo) Then
                        ' Strict comparison, so on equal numbers the first name found is kept.
                        If Not trovato OrElse numDoppo > maxNumero Then
                            maxNumero = numDoppo
                            maxNomeStringa = nomeCorrente
                            trovato = True
                        End If
                    End If

                End If
            End If
        Next

        Return maxNomeStringa
    End Function

    Private Sub AggiungiPuntoTopografico(pos As Point)
        Try
            Dim NomeP As String
            Dim nomeEsistente As String = ""

            'Variabili per gestione punto
            Dim pPosPix As PointF
            Dim pCampoPix As PointF

            'Calcola posizione
            pPosPix.X = ScreenToRealX(pos.X)
            pPosPix.Y = ScreenToRealY(pos.Y)
            pCampoPix.X = pPosPix.X
            ' Turns the bottom-up Y into a top-down pixel row for the position calculation.
            ' Example: ImgHeight 3000 and image Y 2900 give row 100.
            pCampoPix.Y = ImageListRil(IndexSel).ImgHeight - pPosPix.Y
            Dim posCalc As New PositionResult()

            ' Calcola la posizione reale usando il manager SDK
            posCalc = CalcolaPosizione(pCampoPix.X, pCampoPix.Y)

            Dim puntoIperdeterminato As Boolean = False
            ' Controlla se il punto è valido
            If posCalc.IsValid Then
                'Esegue Controllo Iperdeterminazione
                If PuntoEsistente(posCalc.Latitude, posCalc.Longitude, posCalc.Height, nomeEsistente) Then
                    ' A point at the position of an existing one takes that point's name, the
                    ' proposed name stays for the next new point, and the tooltip marks it as
                    ' hyperdetermined.
                    puntoIperdeterminato = True
                    NomeP = nomeEsistente
                Else
                    'Genera Nome Punto
                    NomeP = GeneraNomePunto()
                End If

                'Prende Descrizione e codice punto
                Dim DescrP As String = TxtDescrP.Text.Trim
                ' Empty description and code get fixed placeholders, so no point is stored with
                ' blank fields.
                If DescrP = "" Then
                    DescrP = "__"
                End If
                Dim CodeP As String = TxtCodeP.Text.Trim
                If CodeP = "" Then
                    CodeP = "-"
                End If

                ' Aggiunge il punto 
                PointListRil.Add(New PuntoRilievo(NomeP, DescrP, CodeP, MakeSnapShot(ImageListRil(IndexSel).FileImg, pCampoPix, posCalc.Latitude, posCalc.Longitude),
                                        ImageListRil(IndexSel).FileImg, pPosPix, posCalc))

                ' Mostra un tooltip o messaggio con informazioni sul punto aggiunto
                Dim infoPunto As String = CreaTestoTooltipPunto(posCalc, NomeP, puntoIperdeterminato)
                MostraTooltipTemporaneo(infoPunto, pos)

                'Modifica miniatura immagine con nuovo testo i Punti per le immagini
                Dim Punti As Integer = PuntiSuImmagine(ImageListRil(IndexSel).FileImg)
                ' The thumbnail shows the point count of this image, and its text is removed when
                ' no points remain.
                If Punti > 0 Then
                    Dim immTemp As Image = My.Resources.picchetti
                    ModificaMiniatura(IndexSel, Punti, immTemp)
                    immTemp.Dispose()
                Else
                    EliminaTestoMiniatura(IndexSel)
                End If

                AggiornaListaPunti()
            Else
                ' Mostra un messaggio di errore
                Dim errMsg As String = TradGlob.Traduci("Punto non valido", StriLingua, "TabMsg") & vbCrLf & posCalc.ErrorMessage
                ' An invalid result adds nothing; only the calculation's error message is shown.
                MostraTooltipTemporaneo(errMsg, pos)
            End If
        Catch ex As Exception
            Dim errorMsg As String = TradGlob.Traduci("Errore nell'aggiunta del punto", StriLingua, "TabMsg") & vbCrLf & ex.Message
            MostraTooltipTemporaneo(errorMsg, pos)
        End Try

    End Sub

    Private Sub CancellaPuntoTopografico(pos As Point)
        'Toglie il punto sotto il cursore
        Dim IndexP As Short = IndexPuntoSel(pos)
        ' Nothing changes when no point is under the cursor or the user answers No.
        If IndexP >= 0 Then
            Dim NomeP As String = PointListRil(IndexP).Nome
            If MessageBox.Show(TradGlob.Traduci("Eliminare dall'immagine attiva il punto : ", StriLingua, "TabMsg") & NomeP, TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"),
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                PointListRil.RemoveAt(IndexP)
                DisegnaGrafica(IndexSel)
                Dim Punti As Integer = PuntiSuImmagine(ImageListRil(IndexSel).FileImg)
                If Punti > 0 Then
                    Dim temp As Image = My.Resources.picchetti
                    ModificaMiniatura(IndexSel, Punti, temp) : temp.Dispose()
                Else
                    EliminaTestoMiniatura(IndexSel)
                End If
                AggiornaListaPunti()
            End If
        End If
    End Sub

#Region "Metodi Supporto eventi punti"

    ''' <summary>
    ''' Crea un tooltip informativo con le coordinate del punto inserito
    ''' </summary>
    ''' <param name="posCalc">Risultato del calcolo della posizione</param>
    ''' <param name="nomePunto">Nome del punto</param>
    Private Function CreaTestoTooltipPunto(posCalc As PositionResult, nomePunto As String, IperDet As Boolean) As String
        Dim tooltipBuilder As New StringBuilder()

        ' Intestazione
        tooltipBuilder.AppendLine(TradGlob.Traduci("Aggiunto il punto : ", StriLingua, "TabMsg") & nomePunto)
        tooltipBuilder.AppendLine()

        ' Coordinate
        tooltipBuilder.AppendLine(TradGlob.Traduci("Coordinate:", StriLingua, "TabMsg"))
        ' Coordinates are shown in degrees with six decimals. Heights and deviations are in
        ' metres.
        tooltipBuilder.AppendLine($"Lat: {posCalc.Latitude:F6}°")
        tooltipBuilder.AppendLine($"Lng: {posCalc.Longitude:F6}°")
        tooltipBuilder.AppendLine($"Alt: {posCalc.Height:F2}m")
        tooltipBuilder.AppendLine()

        ' Precisione
        tooltipBuilder.AppendLine(TradGlob.Traduci("Precisione:", StriLingua, "TabMsg"))
        tooltipBuilder.AppendLine($"±{posCalc.LatitudeStdDev:F3}m, ±{posCalc.LongitudeStdDev:F3}m")
        tooltipBuilder.AppendLine($"Alt: ±{posCalc.HeightStdDev:F2}m")

        ' Iperdeterminazione
        If IperDet = True Then
            tooltipBuilder.AppendLine()
            tooltipBuilder.AppendLine(TradGlob.Traduci("Punto iperdeterminato", StriLingua, "TabMsg"))
        End If

        Return tooltipBuilder.ToString()
    End Function

    ''' <summary>
    ''' Mostra un tooltip temporaneo con informazioni sul punto
    ''' </summary>
    ''' <param name="testo">Testo da visualizzare</param>
    ''' <param name="posizione">Posizione su schermo</param>
    Private Sub MostraTooltipTemporaneo(testo As String, posizione As Point)
        ' Usa un tooltip per visualizzare le informazioni
        Try

            ' Individua il controllo su cui mostrare il tooltip
            Dim controllo As Control
            controllo = PicCad

            ' Mostra il tooltip
            tooltipTemp.Show(testo, controllo, posizione.X + 1, posizione.Y + 1, 2000) ' 2 secondi di visualizzazione

        Catch ex As Exception
            ' If the tooltip cannot be shown, the same text appears in a message box instead.
            MessageBox.Show(testo, TradGlob.Traduci("Informazioni Punto", StriLingua, "TabMsg"),
                             MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    'Determina Punto Selezionato
    Private Function IndexPuntoSel(pos As Point) As Short
        ' Returns the first point in list order that is on the open image and within the
        ' tolerance, so overlapping points are removed one at a time in that order. The index is a
        ' Short, so the list must stay below 32768 points.
        Dim i As Short
        'Cerca il punto in PUBLIC POINTLISTRILIEVO
        For i = 0 To PointListRil.Count - 1
            If PointListRil(i).FileImg.ToLower = ImageListRil(IndexSel).FileImg.ToLower AndAlso SiPuntoSel(PointListRil(i).PixPos.X, PointListRil(i).PixPos.Y, pos.X, pos.Y) Then
                Return i
            End If
        Next i
        Return -1
    End Function

    'Determina se ho cliccato su un punto
    Private Function SiPuntoSel(RealX As Double, RealY As Double, ScreenX As Single, ScreenY As Single) As Boolean
        ' The hit area is a square reaching 10 screen pixels each side of the point, so it is the
        ' same size on screen at every zoom. Example: a point drawn at 100,200 is hit by a click
        ' at 108,195 but not at 111,200.
        Dim TolleranzaPix As Short = 10
        If RealToScreenX(RealX) >= ScreenX - TolleranzaPix And RealToScreenX(RealX) <= ScreenX + TolleranzaPix And
            RealToScreenY(RealY) >= ScreenY - TolleranzaPix And RealToScreenY(RealY) <= ScreenY + TolleranzaPix Then
            Return True
        Else
            Return False
        End If
    End Function

    'Calcola il numero di punti su di una certa immagine
    Private Function PuntiSuImmagine(FileImg As String) As Short
        Dim p As Short = 0S
        ' With an empty list the upper bound is -1, the loop does not run and the count is 0.
        For i As Short = 0S To CShort(PointListRil.Count - 1)
            If PointListRil(i).FileImg.ToLower = FileImg.ToLower Then p += 1S
        Next i
        Return p
    End Function

    'Restituisce un nome PUNTO proposto in automatico
    Private Function NomePuntoProposto(LastName As String) As String
        Dim Base As String = ""
        Dim Numeri As String = ""

        Try
            ' Every character IsNumeric accepts goes to the number and all others to the base,
            ' wherever they occur. Example: "A1B2" gives base "AB" and number 12, so "AB13" is
            ' proposed. "P0099" proposes "P100", and the leading zeros are lost.
            For k As Short = 0S To CShort(LastName.Length - 1)
                If IsNumeric(LastName.Substring(k, 1)) Then
                    Numeri &= LastName.Substring(k, 1)
                Else
                    Base &= LastName.Substring(k, 1)
                End If
            Next

            Dim NomePunto As Integer
            ' With no digits, including an empty LastName where the loop never runs, numbering
            ' starts at 1.
            If Numeri = "" Then
                NomePunto = 1I
            Else
                NomePunto = Convert.ToInt32(Numeri) + 1I
            End If

            ' Tries numbers up to 9999. The check runs after each attempt, so a start above 9999
            ' is still tried once.
            Do
                Dim Nome As String = Base & NomePunto.ToString.Trim
                If NomeEsiste(Nome) = False Then Return Nome
                NomePunto += 1
            Loop While NomePunto <= 9999

            ' When every number up to 9999 is taken, a time-of-day suffix keeps the name distinct.
            Return Base & NomePunto.ToString & "_" & Date.Now.ToString("HHmmss")
        Catch ex As Exception
            ' A null LastName, or a digit run too large for Int32, ends here.
            Return "PUNTO_" & Date.Now.ToString("yyyyMMdd_HHmmss")
        End Try
    End Function

    'Verifica se un nome punto è già usato
    Private Function NomeEsiste(nome As String) As Boolean
        Return PointListRil.Any(Function(p) String.Equals(p.Nome, nome, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Restituisce il nome del punto da rilevare e propone in TxtNomeP il successivo. Un nome
    ''' scritto dall'utente vale anche se già usato (stesso punto su un'altra immagine); quello
    ''' proposto, se nel frattempo è stato preso, passa al primo libero.
    ''' </summary>
    Private Function GeneraNomePunto() As String
        Dim Nome As String = NomeIniziale.Trim
        If Not NomeCambiato AndAlso NomeEsiste(Nome) Then Nome = NomePuntoProposto(Nome)

        TxtNomeP.Text = NomePuntoProposto(Nome)
        NomeCambiato = False
        Return Nome
    End Function

    ''' <summary>
    ''' Cerca il punto già rilevato più vicino entro la tolleranza planimetrica TxtTollIperdet (metri)
    ''' </summary>
    Private Function PuntoEsistente(lat As Double, lon As Double, h As Double, ByRef nomeEsistente As String) As Boolean
        Const RaggioTerra As Double = 6371000.0
        Dim Toll As Double = Val(TxtTollIperdet.Text.Replace(",", "."))
        Dim DistMin As Double = Double.MaxValue

        For Each p As PuntoRilievo In PointListRil
            If p.Posizione Is Nothing OrElse Not p.Posizione.IsValid Then Continue For
            Dim dN As Double = (p.Posizione.Latitude - lat) * Math.PI / 180 * RaggioTerra
            Dim dE As Double = (p.Posizione.Longitude - lon) * Math.PI / 180 * RaggioTerra * Math.Cos(lat * Math.PI / 180)
            Dim Dist As Double = Math.Sqrt(dN * dN + dE * dE)
            If Dist <= Toll AndAlso Dist < DistMin Then
                DistMin = Dist
                nomeEsistente = p.Nome
            End If
        Next

        Return DistMin <= Toll
    End Function

    ''' <summary>
    ''' Ritaglio 200x200 dell'immagine centrato sul pixel (riga dall'alto), con croce e coordinate
    ''' </summary>
    Private Function MakeSnapShot(fileImg As String, pixel As PointF, lat As Double, lon As Double) As Bitmap
        Const Lato As Integer = 200
        Dim Snap As New Bitmap(Lato, Lato)

        Using g As Graphics = Graphics.FromImage(Snap)
            g.Clear(Color.FromArgb(34, 35, 38))
            Using img As Image = BinaryToImage(File.ReadAllBytes(fileImg))
                g.DrawImage(img, New Rectangle(CInt(Lato / 2 - pixel.X), CInt(Lato / 2 - pixel.Y), img.Width, img.Height))
            End Using

            Using pPen As New Pen(Color.Red, 2)
                g.DrawLine(pPen, Lato \ 2 - 10, Lato \ 2, Lato \ 2 + 10, Lato \ 2)
                g.DrawLine(pPen, Lato \ 2, Lato \ 2 - 10, Lato \ 2, Lato \ 2 + 10)
            End Using

            Dim Testo As String = "Lat: " & MyOutFormat(lat, "0.000000") & "  Lon: " & MyOutFormat(lon, "0.000000")
            Using pFont As New Font("Arial", 8, FontStyle.Regular), pBrush As New SolidBrush(Color.FromArgb(200, 33, 33, 33))
                Dim dimText As SizeF = g.MeasureString(Testo, pFont)
                g.FillRectangle(pBrush, 0, Lato - dimText.Height - 2, Lato, dimText.Height + 2)
                g.DrawString(Testo, pFont, Brushes.White, 2, Lato - dimText.Height - 1)
            End Using
        End Using

        Return Snap
    End Function

    ''' <summary>
    ''' Riempie la lista a lato con tutti i punti rilevati (idx = indice in PointListRil)
    ''' </summary>
    Private Sub AggiornaListaPunti()
        ListMarker.BeginUpdate()
        ListMarker.Items.Clear()
        For i As Integer = 0 To PointListRil.Count - 1
            ListMarker.Items.Add(New ListViewItem({PointListRil(i).Nome, PointListRil(i).Descrizione, i.ToString}))
        Next
        ListMarker.EndUpdate()
    End Sub

#End Region

#End Region

End Class
