' Runs a small line editor for named patterns drawn inside a unit square, where real coordinates
' from 0 to 1 map to screen pixels at 500 per unit. Buttons and the command line feed
' InviaComando, which either starts a command or hands an "x,y" point to the pending line, circle
' or delete step. Every edit first pushes a snapshot of EntDis into numbered undo files in
' ThpTempDir. EntDis holds the current segments, and EntSimb holds the pattern list, read from
' campit.cat and written back to it. Segments can also be imported from project files and from
' ASCII DXF, which is shifted and scaled to fit the square.
Imports System.IO
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate

Public Class frmEdCampit

    ''' <summary>
    ''' Folder for the numbered undo files and other .tmc files. It must be assigned before the form
    ''' loads, because Load clears and recreates files there.
    ''' </summary>
    Public Property ThpTempDir As String
    ''' <summary>
    ''' Folder holding campit.cat, the pattern list that is read at load and rewritten when the form
    ''' closes through BtnClose.
    ''' </summary>
    Public Property ThpResDir As String
    ''' <summary>
    ''' Writer for the newest undo file. Each snapshot closes it in MemEntDis, so ReindirFileUndo
    ''' must open a new one before the next write.
    ''' </summary>
    Private MemUndo As BinaryWriter
    ''' <summary>
    ''' Reader opened by AnnullaAzione on the newest undo file and then consumed by UndoAzione.
    ''' </summary>
    Private ReadUndo As BinaryReader
    Private striLingua As String
    ''' <summary>
    ''' Pic holds the finished drawing (grid plus segments). Temp is rebuilt on every mouse move as
    ''' Pic plus the cursor, highlight and preview overlays, then copied onto PicCAD.
    ''' </summary>
    Private BufferBitmapPic, BufferBitmapTemp As Bitmap
    Private BufferGraphicPic, BufferGraphicTemp As Graphics
    'variabili-costanti per enità
    Private EntDis() As Tratto
    ''' <summary>
    ''' Pattern list loaded from campit.cat. Slot 0 is never filled and entries start at 1. An entry
    ''' whose Nome is empty counts as deleted and is skipped by listing, id search and saving.
    ''' EntDis above follows the same start-at-1 rule, with Tipo 0 marking a removed or empty
    ''' segment slot.
    ''' </summary>
    Private EntSimb() As Simboli
    ''' <summary>
    ''' Entities parsed from a DXF file, stored from index 1 up to DXFCount. The array is set to
    ''' Nothing once the import ends.
    ''' </summary>
    Private memDXF() As DXFElem
    ''' <summary>
    ''' Running count of entities stored by WriteObj, and so the last filled index in memDXF.
    ''' </summary>
    Private DXFCount As Integer
    ''' <summary>
    ''' Id of the pattern last loaded by LeggiSimbolo. ModificaSimbolo writes it back so an edited
    ''' pattern keeps its id.
    ''' </summary>
    Private idSimbAttivo As Int16
    ''' <summary>
    ''' Last pixel column and row of PicCAD. FinY is the screen row of real y = MinY, because the Y
    ''' axis is flipped on screen.
    ''' </summary>
    Private FinX, FinY As Int16
    ''' <summary>
    ''' Pixels per real unit: the whole 0..1 pattern square spans 500 pixels. The grid, the hit-test
    ''' tolerance and the circle preview all scale from this value.
    ''' </summary>
    Private Const FattScreen As Int16 = 500
    'variabili-costanti per lo SNAP
    Private Const Teta As Single = 0.0001
    ''' <summary>
    ''' Object-snap switches: indices 1 to 4 are endpoint, midpoint, intersection and perpendicular.
    ''' Index 0 is not read.
    ''' </summary>
    Private Osnap(4) As Boolean
    ''' <summary>
    ''' True when at least one of Osnap(1..4) is on; ImpostaOsnap sets it.
    ''' </summary>
    Private SnapOggetto As Boolean
    ''' <summary>
    ''' Snap kind found on the last mouse move, or 0 when there is none. The values match the cases
    ''' in DisegnaSimboloSnap.
    ''' </summary>
    Private ValTipoSnap As Int16
    ''' <summary>
    ''' MinX and MinY offset both conversion directions. With both at 0, the real origin sits at the
    ''' bottom-left pixel.
    ''' </summary>
    Private MaxX, MaxY, MinX, MinY As Single
    ''' <summary>
    ''' Last clicked point as "x,y" text, sent through the same path as typed coordinates.
    ''' </summary>
    Private StriCmd As String
    ''' <summary>
    ''' Name of the active command ("linea", "cerchio" or "cancella"), or empty before any command
    ''' is started.
    ''' </summary>
    Private VarCmdP As String
    ''' <summary>
    ''' Step of the active command: 0 means no command, 1 waits for the first point, 2 waits for the
    ''' second.
    ''' </summary>
    Private VarCmdS As Short
    ''' <summary>
    ''' First point of a two-point command, in real units. It is also the base for the rubber-band
    ''' preview and for the perpendicular snap.
    ''' </summary>
    Private P1Click As PointF
    Private P2Click As PointF
    ''' <summary>
    ''' Fields from the latest estrai call. Callers read it straight after calling, before any other
    ''' split overwrites it.
    ''' </summary>
    Private StrEstr() As String
    ''' <summary>
    ''' Set after a pattern is added, changed or deleted. BtnAnnulla reads it to warn before closing
    ''' without saving.
    ''' </summary>
    Private Salva As Boolean

    Sub New()
        ' The language is read before the designer call so that TraduciInterfaccia can translate
        ' captions as soon as the controls exist.
        striLingua = ConfigManager.GetSetting("Language", "ITA")
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        'Aggiunge le traduzioni dinamicamente a tutti gli item dei menù e degli altri controlli
        TraduciInterfaccia()

        'Setup immagini griglia
        PicCAD.BackColor = Color.Black
        ' Both buffers take PicCAD's size once, here. Every later drawing assumes that size.
        BufferBitmapPic = New Bitmap(PicCAD.Size.Width, PicCAD.Size.Height, PicCAD.CreateGraphics)
        BufferGraphicPic = Graphics.FromImage(BufferBitmapPic)
        ' Mode 0 favours speed for the static drawing; RefreshScreen uses mode 1 for the temporary
        ' buffer.
        SetGDIPerformance(BufferGraphicPic, 0)
        BufferGraphicPic.Clear(PicCAD.BackColor)
        BufferBitmapTemp = New Bitmap(PicCAD.Size.Width, PicCAD.Size.Height, PicCAD.CreateGraphics)
        If Not BufferBitmapPic Is Nothing Then
            BufferGraphicPic.DrawImage(BufferBitmapPic, 0, 0)
        End If

        ' One-slot arrays give an empty drawing and an empty pattern list, because every loop
        ' starts at 1 and stops at GetUpperBound.
        ReDim EntDis(0)
        ReDim EntSimb(0)
        ' Example: a PicCAD 501 pixels high gives FinY = 500, so real y = 0 lands on row 500 and y
        ' = 1 on row 0.
        FinX = PicCAD.Width - 1
        FinY = PicCAD.Height - 1
        ' Extents of the unit square; only MinX and MinY enter the conversions.
        MaxX = 1 : MaxY = 1 : MinX = 0 : MinY = 0

        Salva = False

    End Sub

    ''' <summary>
    ''' Handles left clicks only. The point is snapped to the 10-pixel grid when the grid is on,
    ''' converted to real units and sent as text. Mouse input and typed input therefore share the
    ''' same parsing and range checks.
    ''' </summary>
    Private Sub PicCAD_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD.MouseDown
        Dim P As PointF

        If e.Button.ToString = "Left" Then
            P.X = e.X
            P.Y = e.Y
            If BtnGrid.Checked = True Then
                SnapToGrid(P.X, P.Y)
            End If
            ' In locales that use a decimal comma, such as Italian, replacing it with a period
            ' keeps the comma free as the X/Y separator. Val in EstraiCordinate also reads only a
            ' period as the decimal mark. Example: 0,25 and 0,5 become "0.25,0.5".
            StriCmd = ScreenToRealX(P.X).ToString.Replace(",", ".") & "," & ScreenToRealY(P.Y).ToString.Replace(",", ".")
            ' Clicks with no pending command are dropped here instead of raising the
            ' unknown-command message.
            If VarCmdP <> "" And VarCmdS > 0 Then
                InviaComando(StriCmd)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the temporary frame on every move: a copy of the static drawing, the crosshair, the
    ''' coordinate label, the hover highlight, the snap marker and the preview of a pending line or
    ''' circle. The frame is then copied to the canvas. If RefreshScreen fails, nothing is drawn for
    ''' that move.
    ''' </summary>
    Private Sub PicCAD_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD.MouseMove
        Dim P, Pr As PointF
        Dim i As Int16
        Dim PenLine As Pen

        'Creo nuova immagine temporanea
        If RefreshScreen() Then
            PenLine = New Pen(Brushes.White)
            P.X = e.X
            P.Y = e.Y
            If BtnGrid.Checked = True Then
                SnapToGrid(P.X, P.Y)
            End If

            'Cross cursor
            Pr.X = ScreenToRealX(P.X)
            Pr.Y = ScreenToRealY(P.Y)
            BufferGraphicTemp.DrawLine(Pens.Green, 0, P.Y, FinX, P.Y)
            BufferGraphicTemp.DrawLine(Pens.Red, P.X, 0, P.X, FinY)
            ' The label shows real coordinates, not pixels, so a user can type the same values on
            ' the command line.
            LblCoord.Text = Pr.X.ToString.Trim & " ; " & Pr.Y.ToString.Trim

            'Selezione entità cad dinamica
            SelezioneCAD(e.X, e.Y, i)
            If i > 0 Then
                EvidenziaDin(i)

                If SnapOggetto = True Then
                    ' i is already set here, so CoordByOsnap skips its own search and works on the
                    ' highlighted segment.
                    CoordByOsnap(Pr.X, Pr.Y, i, Pr, ValTipoSnap)
                    If ValTipoSnap > 0 Then
                        'disegna-simbolo e prendi-coordinate
                        If SiSimboloOsnap() Then
                            DisegnaSimboloSnap(ValTipoSnap, Pr.X, Pr.Y, BufferGraphicTemp)
                        End If
                    End If
                Else
                    ' Clears the snap kind when object snap is off, so no stale value remains.
                    ValTipoSnap = 0
                End If
            End If

            'Comandi grafici su canvas
            Select Case VarCmdP
                Case "linea"
                    ' The line preview is drawn only at step 2, when P1Click holds the start
                    ' point.
                    If VarCmdS = 2 Then
                        BufferGraphicTemp.DrawLine(PenLine, RealToScreenX(P1Click.X), RealToScreenY(P1Click.Y), RealToScreenX(Pr.X), RealToScreenY(Pr.Y))
                    End If
                Case "cerchio"
                    If VarCmdS = 2 Then
                        Dim raggio As Single
                        ' Radius in real units from P1Click to the pointer. The check below skips
                        ' previews wider than half the square, since such a circle cannot fit.
                        raggio = Math.Sqrt((P1Click.X - Pr.X) ^ 2 + (P1Click.Y - Pr.Y) ^ 2)
                        If raggio <= 0.5 Then
                            ' Bounds are the center in pixels minus r·500 on each side. Example:
                            ' center (0.5,0.5) with r = 0.1 gives a 100-pixel square around (250,
                            ' FinY - 250).
                            BufferGraphicTemp.DrawEllipse(PenLine, RealToScreenX(P1Click.X) - (raggio * FattScreen), RealToScreenY(P1Click.Y) - (raggio * FattScreen), 2 * raggio * FattScreen, 2 * raggio * FattScreen)
                        End If
                    End If
            End Select

            ' The pen is created per move and released here; the cached Pens used for the
            ' crosshair are not disposed.
            PenLine.Dispose()

            If Not BufferBitmapTemp Is Nothing Then
                ' Copies the finished temporary frame to the canvas in one draw, so the overlays
                ' appear together.
                Using gPic As Graphics = PicCAD.CreateGraphics
                    gPic.DrawImage(BufferBitmapTemp, 0, 0)
                End Using
            End If

        End If

    End Sub

    Private Sub RigaComando_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RigaComando.KeyUp
        Dim striCmd As String

        'prendi dati e prova a controllarne la coerenza
        If e.KeyCode = Keys.Enter Then

            ' Enter submits the trimmed line to the same dispatcher as the buttons. Typing "linea"
            ' starts a line, and "0.2,0.3" supplies a point to the pending step.
            striCmd = RigaComando.Text.Trim

            '--se trovi il carattere "," allora è un comando per inserimento rapido punti. Qui la sintassi controlla
            '--solo le coordinate in valore. Il controllo sulla sequenza logica dei comandi viene effettuata in
            '--in funzione dei comandi disegno.
            If striCmd.Length > 0 Then
                InviaComando(striCmd)
                ' The box is cleared only after something was sent; blank input leaves it as it
                ' is.
                RigaComando.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Load must run after ThpTempDir and ThpResDir are set. It sizes the form to end just past
    ''' BtnClose, clears old .tmc files, seeds the undo chain and loads the pattern list.
    ''' </summary>
    Private Sub frmEdCampit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Imposta il colore di sfondo a seconda del thema  
        Dim dwof, dwtb As Int16
        'settare il colore di sfondo in base al colore definito nelle impostazioni dell'utente (config)
        Me.BackColor = GetColorTheme(1)

        ' Frame thickness (borders and title bar) is measured as outer size minus client size, so
        ' the new size only has to count client content.
        dwof = Me.Width - Me.ClientRectangle.Width       'width delle barre orizz. + margini sx e dx
        dwtb = Me.Height - Me.ClientRectangle.Height     'height delle barre vert. + margini sx e dx

        ' The window is set to end 6 pixels right of and 3 pixels below BtnClose.
        Me.Width = BtnClose.Left + BtnClose.Width + dwof + 6
        Me.Height = BtnClose.Top + BtnClose.Height + dwtb + 3

        CancellaFileTemp()
        ' Undo file 1 starts with flag 0, which AnnullaAzione reads as "nothing to restore". An
        ' undo before any edit therefore leaves the drawing unchanged.
        MemUndo = New BinaryWriter(File.Open(ThpTempDir & "\thedcampit1.tmc", FileMode.Create))
        MemUndo.Write(Convert.ToInt16(0))
        MemUndo.Close()

        ' Loading the patterns selects the first one, which also places its segments on the
        ' canvas.
        CaricaSimboli()

    End Sub

    Private Sub FrmEdCampit_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Draws a 3-pixel black frame around the canvas, decorative images along its top and left
        ' edges, and a separator line across the top of the client area.
        e.Graphics.FillRectangle(Brushes.Black, PicCAD.Left - 3, PicCAD.Top - 3, PicCAD.Width + 6, PicCAD.Height + 6)
        e.Graphics.DrawImage(My.Resources.barra_sup_c, PicCAD.Left, 0, PicCAD.Width, PicCAD.Top)
        e.Graphics.DrawImage(My.Resources.barra_lat_c, PicCAD.Left - 20, PicCAD.Top, 20, PicCAD.Height)
        e.Graphics.DrawImage(My.Resources.edit_campit_64, BtnClose.Left - 34, BtnImpDXF.Top + BtnImpDXF.Height + 45, 64, 64)

        Using p As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(p, 0, 0, ClientRectangle.Width, 0)
        End Using
    End Sub


    'corrispettivi di menù o comandi dell'ambiente cad
    Private Sub BtnLinea_Click(sender As Object, e As EventArgs) Handles BtnLinea.Click
        InviaComando("linea")
    End Sub
    Private Sub BtnCerchio_Click(sender As Object, e As EventArgs) Handles BtnCerchio.Click
        InviaComando("cerchio")
    End Sub
    Private Sub BtnCancella_Click(sender As Object, e As EventArgs) Handles BtnCancella.Click
        InviaComando("cancella")
    End Sub
    Private Sub BtnCancTutto_Click(sender As Object, e As EventArgs) Handles BtnCancTutto.Click
        InviaComando("canctutto")
    End Sub
    Private Sub BtnUndo_Click(sender As Object, e As EventArgs) Handles BtnUndo.Click
        InviaComando("annulla")
    End Sub
    Private Sub BtnGrid_Click(sender As Object, e As EventArgs) Handles BtnGrid.Click
        ' The grid dots depend on BtnGrid.Checked, so a redraw shows or hides them. Grid snapping
        ' in the mouse handlers reads the same flag.
        DisegnaGrafica(BufferGraphicPic)
    End Sub
    Private Sub BtnSnap1_Click(sender As Object, e As EventArgs) Handles BtnSnap1.Click
        ' All four snap buttons share ImpostaOsnap, which reads every button state again instead
        ' of toggling one flag.
        ImpostaOsnap()
    End Sub
    Private Sub BtnSnap2_Click(sender As Object, e As EventArgs) Handles BtnSnap2.Click
        ImpostaOsnap()
    End Sub
    Private Sub BtnSnap3_Click(sender As Object, e As EventArgs) Handles BtnSnap3.Click
        ImpostaOsnap()
    End Sub
    Private Sub BtnSnap4_Click(sender As Object, e As EventArgs) Handles BtnSnap4.Click
        ImpostaOsnap()
    End Sub
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        ' Closing through BtnClose always rewrites campit.cat, whether or not anything changed.
        SalvaListaSimboli()
        Me.Close()
    End Sub
    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        ' The question is asked only when Salva shows unsaved pattern changes. Closing here leaves
        ' the list file as it was.
        If Salva Then
            If MessageBox.Show(TradGlob.Traduci("Chiudere la finestra senza aggiornare la lista delle campiture?", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If
        Me.Close()

    End Sub
    Private Sub ListSimboli_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListSimboli.SelectedIndexChanged
        Dim StriSel As String
        If ListSimboli.SelectedItem Is Nothing Then Exit Sub
        StriSel = ListSimboli.SelectedItem.ToString
        ' Selecting a pattern replaces the drawing with that pattern's segments. This replacement
        ' is not recorded in the undo files.
        LeggiSimbolo(IdxSimboloByNome(StriSel))
    End Sub
    Private Sub BtnAgg_Click(sender As Object, e As EventArgs) Handles BtnAgg.Click
        AggiungiSimbolo()
    End Sub
    Private Sub BtnModif_Click(sender As Object, e As EventArgs) Handles BtnModif.Click
        ModificaSimbolo()
    End Sub
    Private Sub BtnCanc_Click(sender As Object, e As EventArgs) Handles BtnCanc.Click
        CancellaSimbolo()
    End Sub

    ''' <summary>
    ''' Importing a project file replaces the current drawing with the segments of its [entcad]
    ''' section.
    ''' </summary>
    Private Sub BtnImpTHP_Click(sender As Object, e As EventArgs) Handles BtnImpTHP.Click
        Dim FileTHP As String
        Dim openFileDialog1 As OpenFileDialog

        'dichiarazione oggetti
        openFileDialog1 = New OpenFileDialog()

        'assegna opzioni
        openFileDialog1.FileName = ""
        ' The filter label combines a translated prefix with the application name from the
        ' settings.
        openFileDialog1.Filter = TradGlob.Traduci("File progetto di ", striLingua, "TabMsg") & ConfigManager.GetSetting("AppName", "Drasanex") & " (*.thp)|*.thp"
        openFileDialog1.FilterIndex = 0

        'apri pagina selezezione file e controlla che sia stato selezionato un file
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            FileTHP = openFileDialog1.FileName
            ImportaFileTHP(FileTHP)
        End If

        openFileDialog1.Dispose()
    End Sub


    Private Sub BtnImpDXF_Click(sender As Object, e As EventArgs) Handles BtnImpDXF.Click
        ImportaFileDXF()
    End Sub

    ''' <summary>
    ''' Quality 0 trades quality for speed and 1 restores the defaults. Any other value leaves the
    ''' settings untouched.
    ''' </summary>
    Private Sub SetGDIPerformance(ByRef BufferGraphic As Graphics, Qualita As Short)
        Dim q As Short
        q = Qualita

        Select Case q
            Case 0
                BufferGraphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixel
                BufferGraphic.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed
                BufferGraphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
            Case 1
                BufferGraphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
                BufferGraphic.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.Default
                BufferGraphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.Default
        End Select
    End Sub

    ''' <summary>
    ''' Repaints the static buffer from scratch, then copies it to PicCAD. It clears the buffer,
    ''' draws an optional 51×51 grid of dots every 10 pixels (0.02 real units), then draws each
    ''' segment with Tipo 1. Segments with Tipo 0 are skipped, which is how a deletion hides a
    ''' segment without renumbering the others.
    ''' </summary>
    Private Sub DisegnaGrafica(ByVal BufferGraphic As Graphics)
        Dim myPen As New Pen(Brushes.White)
        Dim i, j As Int16

        BufferGraphic.Clear(PicCAD.BackColor)
        myPen.Width = 1

        'disegna griglia 
        If BtnGrid.Checked Then
            'con punti
            For i = 0 To FattScreen Step 10
                For j = 0 To FattScreen Step 10
                    BufferGraphic.FillRectangle(Brushes.LightYellow, i, j, 1, 1)
                Next
            Next
        End If

        'disegna il files selezionato
        For i = 1 To EntDis.GetUpperBound(0)
            If EntDis(i).Tipo = 1 Then
                BufferGraphic.DrawLine(myPen, RealToScreenX(EntDis(i).p.X), RealToScreenY(EntDis(i).p.Y), _
                                       RealToScreenX(EntDis(i).a.X), RealToScreenY(EntDis(i).a.Y))
            End If
        Next

        myPen.Dispose()

        'Aggiorna il canvas utilizzando il contenuto dell'immagine temp
        If Not BufferBitmapPic Is Nothing Then
            ' Drawing the finished buffer in one call avoids showing a half-drawn frame on the
            ' canvas.
            Using gPic As Graphics = PicCAD.CreateGraphics
                gPic.DrawImage(BufferBitmapPic, 0, 0)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Creates a fresh Graphics on the temporary bitmap on each call, disposing the previous one,
    ''' and fills it with the static drawing. Any exception returns False so the caller skips the
    ''' overlays.
    ''' </summary>
    Private Function RefreshScreen() As Boolean
        'Crea immagine temporanea su cui scrivere
        Try
            If BufferGraphicTemp IsNot Nothing Then BufferGraphicTemp.Dispose()
            BufferGraphicTemp = Graphics.FromImage(BufferBitmapTemp)
            SetGDIPerformance(BufferGraphicTemp, 1)
            BufferGraphicTemp.DrawImage(BufferBitmapPic, 0, 0)
            RefreshScreen = True
        Catch ex As Exception
            RefreshScreen = False
        End Try

    End Function

    ''' <summary>
    ''' Rounds pixel coordinates to the nearest multiple of 10 by adding FattScreen/100 = 5 before
    ''' truncating. Example: 37 gives Int(4.2)*10 = 40, and 34 gives Int(3.9)*10 = 30.
    ''' </summary>
    Private Sub SnapToGrid(ByRef X As Single, ByRef Y As Single)
        X = Int((X + FattScreen / 100) / 10) * 10
        Y = Int((Y + FattScreen / 100) / 10) * 10
    End Sub

    ''' <summary>
    ''' Converts real X to pixels. Example with MinX = 0: x = 0.3 gives 150.
    ''' </summary>
    Private Function RealToScreenX(ByVal CoordX As Single) As Single
        'converte coordinate reali in coordinate screen floàt
        RealToScreenX = CoordX * FattScreen - MinX * FattScreen
    End Function

    ''' <summary>
    ''' Y grows upward in real units but downward on screen, so the scaled value is subtracted from
    ''' FinY.
    ''' </summary>
    Private Function RealToScreenY(ByVal CoordY As Single) As Single
        'converte coordinate reali in coordinate screen floàt
        RealToScreenY = FinY - (CoordY * FattScreen - MinY * FattScreen)
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenX: pixel 150 gives 0.3 when MinX = 0.
    ''' </summary>
    Private Function ScreenToRealX(ByVal CoordX As Single) As Single
        'converte coordinate screen floàt in coordinate reali
        ScreenToRealX = (CoordX + MinX * FattScreen) / FattScreen
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenY. With FinY = 500 and MinY = 0, pixel row 400 gives (500 - 400)/500
    ''' = 0.2.
    ''' </summary>
    Private Function ScreenToRealY(ByVal CoordY As Single) As Single
        'converte coordinate screen floàt in coordinate reali
        ScreenToRealY = (FinY + MinY * FattScreen - CoordY) / FattScreen
    End Function

    'Cncs===============================================================
    Private Sub DisegnaLinea(StriCmd As String)
        ' Step 1 stores the start point. Step 2 appends the segment and returns to step 1, so each
        ' new line needs two fresh points. The local ValTipoSnap hides the field of the same name,
        ' so snapping here does not change the mouse-move marker.
        Dim CoordImp As PointF
        Dim ValTipoSnap As Int16

        'Estrae la terna di coordinate "inserite" e "verificate" dall'input utente 
        If EstraiCordinate(StriCmd, CoordImp, ValTipoSnap) Then
            If VarCmdS = 1 Then
                P1Click = CoordImp
                VarCmdS = 2
                LblIstruz.Text = TradGlob.Traduci("X,Y fine linea", striLingua, "TabMsg")
            ElseIf VarCmdS = 2 Then
                ' A second point within Teta of the first would make a zero-length segment. The
                ' call returns and stays at step 2.
                If (Math.Abs(P1Click.X - CoordImp.X) < Teta) And (Math.Abs(P1Click.Y - CoordImp.Y) < Teta) Then Exit Sub

                'leggi file
                ReindirFileUndo()
                MemUndo.Write(Convert.ToInt16(1))
                MemEntDis()

                Dim idx As Int16
                ' The segment is appended after the current last slot. Deleted segments keep their
                ' slots, so indices never shift.
                idx = EntDis.GetUpperBound(0) + 1
                ReDim Preserve EntDis(idx)
                EntDis(idx).Tipo = 1
                EntDis(idx).p = P1Click
                EntDis(idx).a = CoordImp
                DisegnaGrafica(BufferGraphicPic)

                VarCmdS = 1
                LblIstruz.Text = TradGlob.Traduci("X,Y inizio linea", striLingua, "TabMsg")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Draws a circle in two steps: the center first, then a point on the circumference. The circle
    ''' is stored as chords rather than as a circle entity, so the rest of the editor only handles
    ''' line segments.
    ''' </summary>
    Private Sub DisegnaCerchio(StriCmd As String)
        Dim CoordImp As PointF
        Dim ValTipoSnap As Int16

        'Estrae la terna di coordinate "inserite" e "verificate" dall'input utente 
        If EstraiCordinate(StriCmd, CoordImp, ValTipoSnap) Then
            If VarCmdS = 1 Then
                P1Click = CoordImp
                VarCmdS = 2
                LblIstruz.Text = TradGlob.Traduci("X,Y fine raggio", striLingua, "TabMsg")
            ElseIf VarCmdS = 2 Then
                If (Math.Abs(P1Click.X - CoordImp.X) < Teta) And (Math.Abs(P1Click.Y - CoordImp.Y) < Teta) Then Exit Sub

                Dim raggio As Single
                Dim idx, ii, fi As Int16
                ' The radius is the distance from the center to the second point, in real units.
                raggio = Math.Sqrt((P1Click.X - CoordImp.X) ^ 2 + (P1Click.Y - CoordImp.Y) ^ 2)

                ' The whole circle must lie inside the unit square. Example: center (0.2,0.5) with
                ' radius 0.3 gives 0.2 - 0.3 < 0 and is refused; center (0.5,0.5) with radius 0.4
                ' passes.
                If (P1Click.X + raggio > 1) Or (P1Click.X - raggio < 0) Or (P1Click.Y + raggio > 1) Or (P1Click.Y - raggio < 0) Then
                    MessageBox.Show(TradGlob.Traduci("Raggio troppo elevato. Selezionare un altro punto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                'leggi file
                ReindirFileUndo()
                MemUndo.Write(Convert.ToInt16(1))
                MemEntDis()

                ' The chord count grows with the square root of the radius, as sqrt(r)·100.
                ' Example: r = 0.25 gives 50 chords and r = 0.04 gives 20. Assigning to Int16
                ' rounds the value.
                fi = Math.Sqrt(raggio) * 50 / 0.5

                Dim angolo As Single
                angolo = 0
                For ii = 1 To fi
                    idx = EntDis.GetUpperBound(0) + 1
                    ReDim Preserve EntDis(idx)
                    EntDis(idx).Tipo = 1
                    ' Angles run clockwise from the top, because X uses Sin and Y uses Cos. Each
                    ' chord ends where the next one begins, and the last one closes at 2π.
                    EntDis(idx).p.X = P1Click.X + (raggio * Math.Sin(angolo))
                    EntDis(idx).p.Y = P1Click.Y + (raggio * Math.Cos(angolo))
                    angolo = angolo + ((2 * Math.PI) / fi)
                    EntDis(idx).a.X = P1Click.X + (raggio * Math.Sin(angolo))
                    EntDis(idx).a.Y = P1Click.Y + (raggio * Math.Cos(angolo))
                Next

                DisegnaGrafica(BufferGraphicPic)

                VarCmdS = 1
                LblIstruz.Text = TradGlob.Traduci("X,Y centro cerchio", striLingua, "TabMsg")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Works at step 1 only. The typed or clicked point is turned back into pixels so SelezioneCAD
    ''' can apply its 6-pixel tolerance. The command stays active for further picks.
    ''' </summary>
    Private Sub CancellaDisegno(StriCmd As String)
        Dim CoordImp As PointF
        Dim Snap_i As Int16
        Dim ValTipoSnap As Int16

        'Estrae la terna di coordinate "inserite" e "verificate" dall'input utente 
        If EstraiCordinate(StriCmd, CoordImp, ValTipoSnap) Then

            If VarCmdS = 1 Then
                'prendi snap per indice più vicino
                '------------------------------------------------------
                SelezioneCAD(RealToScreenX(CoordImp.X), RealToScreenY(CoordImp.Y), Snap_i)

                'cancella la linea dalla grafica
                '-------------------------------
                If Snap_i > 0 Then

                    'leggi file
                    ReindirFileUndo()
                    MemUndo.Write(Convert.ToInt16(1))
                    MemEntDis()

                    ' Setting Tipo to 0 hides the segment but keeps its slot, so undo snapshots
                    ' and later indices stay aligned.
                    EntDis(Snap_i).Tipo = 0
                    DisegnaGrafica(BufferGraphicPic)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The snapshot comes first so the whole drawing can be recovered with undo. ReDim EntDis(0)
    ''' then leaves only the unused slot 0.
    ''' </summary>
    Private Sub CancellaTutto()
        'cancella tutto file corrente
        ReindirFileUndo()
        MemUndo.Write(Convert.ToInt16(1))
        MemEntDis()

        ReDim EntDis(0)
        DisegnaGrafica(BufferGraphicPic)
    End Sub


    ''' <summary>
    ''' Known command names set VarCmdP, set step 1 and show a prompt. "annulla" and "canctutto" act
    ''' at once and leave any pending command as it was. Any other text is treated as coordinates
    ''' for the pending step, or rejected when no step is pending. Names are matched exactly,
    ''' including case.
    ''' </summary>
    Private Sub InviaComando(StriCmd As String)

        Select Case StriCmd
            Case "linea"
                VarCmdP = StriCmd
                LblIstruz.Text = TradGlob.Traduci("X,Y inizio linea", striLingua, "TabMsg")
                VarCmdS = 1
            Case "cerchio"
                VarCmdP = StriCmd
                LblIstruz.Text = TradGlob.Traduci("X,Y centro cerchio", striLingua, "TabMsg")
                VarCmdS = 1
            Case "cancella"
                VarCmdP = StriCmd
                LblIstruz.Text = TradGlob.Traduci("Seleziona la linea da cancellare", striLingua, "TabMsg")
                VarCmdS = 1
            Case "annulla"
                AnnullaAzione()
                ' The redraw is needed because UndoAzione only refills EntDis.
                DisegnaGrafica(BufferGraphicPic)
            Case "canctutto"
                CancellaTutto()
            Case Else
                ' VarCmdS > 0 means a command is waiting for a point, so the text goes to that
                ' command's handler.
                If VarCmdS > 0 Then
                    CompletaComando(StriCmd)
                Else
                    MessageBox.Show(TradGlob.Traduci("Comando non conosciuto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
        End Select

    End Sub


    ''' <summary>
    ''' Routes point text to the handler of the active command. An empty or unknown VarCmdP does
    ''' nothing.
    ''' </summary>
    Private Sub CompletaComando(StriCmd As String)
        Select Case VarCmdP
            Case "linea"
                DisegnaLinea(StriCmd)
            Case "cerchio"
                DisegnaCerchio(StriCmd)
            Case "cancella"
                CancellaDisegno(StriCmd)
        End Select

    End Sub

    ''' <summary>
    ''' Parses "x,y", applies object snap while a line is being drawn, then checks both values
    ''' against the range 0..1. A missing comma or an out-of-range value shows a message and returns
    ''' False. For an out-of-range value, CoordImp has still been filled.
    ''' </summary>
    Private Function EstraiCordinate(StriCmd As String, ByRef CoordImp As PointF, ByRef ValTipoSnap As Int16) As Boolean
        Dim Snap_i As Int16

        If StriCmd.IndexOf(",") < 0 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra 0 e +1", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Val reads leading digits with a period as the decimal mark and gives 0 for text it
        ' cannot read. Example: "0.25,0.5" gives 0.25 and 0.5; "a,0.5" gives 0 and 0.5.
        CoordImp.X = Val(StriCmd.Substring(0, StriCmd.IndexOf(",")))
        CoordImp.Y = Val(StriCmd.Substring(StriCmd.IndexOf(",") + 1))

        ' Snap_i starts at 0, so CoordByOsnap searches for the segment under the point itself. The
        ' range check below runs after snapping, so a snap point outside the square is refused
        ' too.
        If (SnapOggetto = True) And SiSimboloOsnap() Then
            'cerca cordinate osnap
            CoordByOsnap(CoordImp.X, CoordImp.Y, Snap_i, CoordImp, ValTipoSnap)
        End If

        '--verifica che le coordinate siano valide 
        If CoordImp.X < 0 Or CoordImp.X > 1 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra 0 e +1", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            EstraiCordinate = False
        ElseIf CoordImp.Y < 0 Or CoordImp.Y > 1 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra 0 e +1", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            EstraiCordinate = False
        Else
            EstraiCordinate = True
        End If

    End Function

    'Selezione dinamica delle entità CAD
    Private Sub SelezioneCAD(cdsx As Single, cdsy As Single, ByRef Snap_i As Int16)
        ' Hit test. Each segment with Tipo 1 is sampled from p toward a in steps of 11 pixels
        ' (0.022 real units). The first sample that falls inside a 12×12-pixel box around the
        ' screen point wins. Snap_i returns the array index, or 0 when nothing is near.
        ' Overlapping segments resolve to the lowest index.
        Dim xp, yp, xc, yc As Double
        Dim curs As Int16
        Dim flag As Boolean
        Dim disquad As Int16
        Dim x1, y1, x2, y2 As Double
        Dim azim, di, disx, disy As Double
        Dim inizio, fine As Double

        Snap_i = 0
        disquad = 6
        ' Box edges are in real units. y1 is the top edge, since a smaller pixel row means a
        ' larger real y, and x1 is the right edge. Example with FinY = 500 and the cursor at
        ' (250,250): x runs from 0.488 to 0.512 and y from 0.488 to 0.512.
        y1 = ScreenToRealY(cdsy - disquad)
        y2 = ScreenToRealY(cdsy + disquad)
        x1 = ScreenToRealX(cdsx + disquad)
        x2 = ScreenToRealX(cdsx - disquad)

        For curs = 1 To EntDis.GetUpperBound(0)
            Select Case EntDis(curs).Tipo
                Case 1 'tratto
                    disx = EntDis(curs).a.X - EntDis(curs).p.X
                    disy = EntDis(curs).a.Y - EntDis(curs).p.Y
                    ' The walk length is the segment length plus half a step (0.011), so the
                    ' sampling also reaches the end point when the length is not a multiple of the
                    ' step.
                    di = Math.Sqrt(disx * disx + disy * disy) + ((disquad * 2 - 1) / FattScreen / 2)
                    ' Azimut gives the direction as a bearing from +Y, so Sin and Cos below give
                    ' the unit step in X and in Y.
                    Call Azimut(disx, disy, azim)
                    xp = Math.Sin(azim)
                    yp = Math.Cos(azim)
                    inizio = 0
                    fine = di
                    For i = inizio To fine Step (disquad * 2 - 1) / FattScreen
                        xc = EntDis(curs).p.X + (i * xp)
                        yc = EntDis(curs).p.Y + (i * yp)
                        flag = ((yc <= y1) And (yc >= y2)) And (xc <= x1) And (xc >= x2)
                        If flag = True Then
                            Snap_i = curs
                            Exit Sub
                        End If
                    Next i
            End Select
        Next curs
    End Sub

    'ritorna azimutal()
    Private Sub Azimut(dx As Double, dy As Double, ByRef az As Double)
        ' Returns a bearing measured clockwise from +Y, in [0, 2π). Examples: dx = 1, dy = 0 gives
        ' π/2; dx = 0, dy = -1 gives atan(0) + π = π; dx = -1, dy = 1 gives -π/4 + 2π = 7π/4. A
        ' zero vector gives 0.
        If dy = 0 Then
            If dx > 0 Then az = Math.PI / 2
            If dx < 0 Then az = 3 * Math.PI / 2
            If dx = 0 Then az = 0
        Else
            az = Math.Atan(dx / dy)
            ' Atan only covers -π/2..π/2, so a negative dy needs π added, and negative results are
            ' wrapped by adding 2π.
            If dy < 0 Then az = az + Math.PI
            If az < 0 Then az = az + (2 * Math.PI)
        End If
    End Sub

    ''' <summary>
    ''' Overdraws the hovered segment with a 3-pixel dotted pen in the background colour, so it
    ''' shows as a broken line on the temporary frame only.
    ''' </summary>
    Private Sub EvidenziaDin(Snap_i As Int16)
        Dim PenEvid As Pen

        PenEvid = New Pen(PicCAD.BackColor)
        PenEvid.Width = 3

        PenEvid.DashStyle = Drawing2D.DashStyle.Dot


        Select Case EntDis(Snap_i).Tipo
            Case 1 'Linea
                BufferGraphicTemp.DrawLine(PenEvid, RealToScreenX(EntDis(Snap_i).p.X), RealToScreenY(EntDis(Snap_i).p.Y), RealToScreenX(EntDis(Snap_i).a.X), RealToScreenY(EntDis(Snap_i).a.Y))
        End Select
        PenEvid.Dispose()

    End Sub

    'ritorna coordinate osnap
    'restituisce a CoordByOsnap il punto di snap più vicino al click
    Private Sub CoordByOsnap(coordImpX As Single, coordImpY As Single, ByRef Snap_i As Int32, ByRef CSnap As PointF, ByRef ValTipoSnap As Int16)
        ' Collects candidate snap points for each enabled mode, then returns in CSnap the one
        ' nearest the given real point, with its segment in Snap_i and its kind in ValTipoSnap.
        ' With no candidate, CSnap is left unchanged and ValTipoSnap is 0. A nonzero Snap_i on
        ' entry skips the hit test and uses that segment. Only CurPos(1) holds a point; slots 2
        ' and 3 reuse X to hold distances.
        Dim CurPos(10) As PointF
        Dim v As PointF
        Dim SnapPos() As PointF
        Dim snapID() As Int32
        Dim SnapTipo() As Int16
        Dim j, i As Int16
        Dim tipo1, tipo2 As Int16
        Dim SnapTempID As Int32
        Dim x3, y3 As Single
        Dim DeltaX, DeltaY, dist1, dist2 As Single

        'coordinate reali del punto indicato
        CurPos(1).X = coordImpX
        CurPos(1).Y = coordImpY

        '--converte le coordinate del mouse in unità [schermo]
        v.X = RealToScreenX(coordImpX)
        v.Y = RealToScreenY(coordImpY)

        j = 0
        ReDim SnapPos(0)
        ReDim snapID(0)
        ReDim SnapTipo(0)

        ValTipoSnap = 0
        'OSNAP intorno al punto indicato
        If Osnap(1) = True Then
            'Ricerca snap()  --se non è già stato definito e restituito da una precedente selezione
            If Snap_i = 0 Then
                SelezioneCAD(v.X, v.Y, Snap_i)
            End If

            If Snap_i > 0 Then
                Select Case EntDis(Snap_i).Tipo
                    Case 1   '--linea
                        '---------------------
                        CurPos(2).X = Math.Sqrt((CurPos(1).X - EntDis(Snap_i).p.X) ^ 2 + (CurPos(1).Y - EntDis(Snap_i).p.Y) ^ 2)
                        CurPos(3).X = Math.Sqrt((CurPos(1).X - EntDis(Snap_i).a.X) ^ 2 + (CurPos(1).Y - EntDis(Snap_i).a.Y) ^ 2)

                        ' The endpoint snap keeps the nearer end, taking a when p is at least as
                        ' far away as a. Example: a point 0.1 from p and 0.4 from a yields p.
                        If CurPos(2).X >= CurPos(3).X Then
                            j = j + 1
                            ReDim Preserve SnapPos(j)
                            ReDim Preserve snapID(j)
                            ReDim Preserve SnapTipo(j)
                            SnapTipo(j) = 1
                            SnapPos(j) = EntDis(Snap_i).a
                            snapID(j) = Snap_i
                        Else
                            j = j + 1
                            ReDim Preserve SnapPos(j)
                            ReDim Preserve snapID(j)
                            ReDim Preserve SnapTipo(j)
                            SnapTipo(j) = 1
                            SnapPos(j) = EntDis(Snap_i).p
                            snapID(j) = Snap_i
                        End If
                End Select

            End If
        End If

        '--OSNAP sui punti medi per l'oggetto selezionato
        If Osnap(2) = True Then
            'Ricerca snap()  
            If Snap_i = 0 Then
                SelezioneCAD(v.X, v.Y, Snap_i)
            End If

            If Snap_i > 0 Then
                '--verifica l'oggetto più vicino al punto indicato
                Select Case EntDis(Snap_i).Tipo
                    Case 1   '--linea
                        j = j + 1
                        ReDim Preserve SnapPos(j)
                        ReDim Preserve snapID(j)
                        ReDim Preserve SnapTipo(j)
                        SnapTipo(j) = 2
                        ' The midpoint is the average of the two ends. Example: (0,0)-(0.4,0.2)
                        ' gives (0.2,0.1).
                        SnapPos(j).X = (EntDis(Snap_i).p.X + EntDis(Snap_i).a.X) / 2
                        SnapPos(j).Y = (EntDis(Snap_i).p.Y + EntDis(Snap_i).a.Y) / 2
                        snapID(j) = Snap_i
                End Select
            End If
        End If


        '--OSNAP sui punti di intersezione tra il componente cliccato e gli eventuali altri componenti
        If Osnap(3) = True Then

            'Ricerca snap()  
            If Snap_i = 0 Then
                SelezioneCAD(v.X, v.Y, Snap_i)
            End If

            If Snap_i > 0 Then
                '-ricerca elementi selezionati in quel punto
                SnapTempID = Snap_i                              '--salva snap da velocizzare
                Snap_i = 0
                tipo1 = EntDis(SnapTempID).Tipo
                EntDis(SnapTempID).Tipo = 0                       '--cancella temporaneamente snap da velocizzare
                SelezioneCAD(v.X, v.Y, Snap_i)                   '--come sopra: --determina punto selezionato in secondo passaggio con snap_i = 0
                '--salva nuova selezione snap_i

                If Snap_i > 0 Then
                    tipo2 = EntDis(Snap_i).Tipo
                    If tipo1 = 1 And tipo2 = 1 Then
                        '--determina il punto di intersezione tra le due linee
                        '----------------------------------------------------------------------------------
                        intersection(EntDis(Snap_i).p.X, EntDis(Snap_i).p.Y, EntDis(Snap_i).a.X, EntDis(Snap_i).a.Y, EntDis(SnapTempID).p.X, EntDis(SnapTempID).p.Y, EntDis(SnapTempID).a.X, EntDis(SnapTempID).a.Y, x3, y3)

                        ' intersection returns (0,0) for near-parallel lines. That pair then gives
                        ' no candidate, and control skips to the perpendicular check.
                        If x3 = 0 And y3 = 0 Then
                            EntDis(SnapTempID).Tipo = tipo1               '--reinserisce precedente elemento cancellato temporaneamente
                            Snap_i = 0
                            GoTo osnap4
                        Else
                            EntDis(SnapTempID).Tipo = tipo1               '--reinserisce precedente elemento cancellato temporaneamente
                            j = j + 1
                            ReDim Preserve SnapPos(j)
                            ReDim Preserve snapID(j)
                            ReDim Preserve SnapTipo(j)
                            SnapTipo(j) = 3         '--->tipo 3 coordinate punto di intersezione tra due linee
                            SnapPos(j).X = x3
                            SnapPos(j).Y = y3
                            snapID(j) = Snap_i
                        End If
                    Else
                        Snap_i = 0
                        '--reinserisce precedente elemento cancellato temporaneamente
                        EntDis(SnapTempID).Tipo = tipo1
                    End If

                    '--nessun elemento secondo criterio
                Else
                    Snap_i = 0
                    '--reinserisce precedente elemento cancellato temporaneamente
                    EntDis(SnapTempID).Tipo = tipo1
                End If
            End If
        End If

osnap4:         'os4


        If Osnap(4) = True Then
            ' The perpendicular snap needs a start point, so it runs only while a line waits for
            ' its second point. It projects P1Click onto the segment's infinite line, so the foot
            ' may lie beyond the segment's ends.
            If OsnapAttivo() Then       'il perpendicolare attiva solo quando il processo creerà una linea

                'Ricerca snap()   '--se non è già stato definito e restituito da una precedente selezione
                If Snap_i = 0 Then
                    SelezioneCAD(v.X, v.Y, Snap_i)
                End If

                If Snap_i > 0 Then
                    '--verifica l'oggetto più vicino al punto indicato
                    Select Case EntDis(Snap_i).Tipo
                        Case 1    '--linea
                            Call ProiectionPointOnLine(EntDis(Snap_i).p.X, EntDis(Snap_i).p.Y, EntDis(Snap_i).a.X, EntDis(Snap_i).a.Y, P1Click.X, P1Click.Y, x3, y3)
                            j = j + 1
                            ReDim Preserve SnapPos(j)
                            ReDim Preserve snapID(j)
                            ReDim Preserve SnapTipo(j)
                            SnapTipo(j) = 4
                            SnapPos(j).X = x3
                            SnapPos(j).Y = y3
                            snapID(j) = Snap_i
                    End Select
                End If
            Else
                ' Without a pending line start, Snap_i is cleared as well.
                x3 = 0
                y3 = 0
                Snap_i = 0
            End If
        End If

        '------------------------------
        ' Aggiorna il CSnap selezionato
        '------------------------------
        If j = 0 Then
            ' With no candidate, CSnap keeps the caller's value and the early exit skips the
            ' cleanup below.
            ValTipoSnap = 0
            Exit Sub

        ElseIf j = 1 Then
            '-se si è trovato un solo osnap lo restituisce direttamente
            CSnap = SnapPos(j)
            Snap_i = snapID(j)
            ValTipoSnap = SnapTipo(j)

        ElseIf j > 1 Then
            ' With several candidates, the one nearest the given point wins. On equal distances
            ' the earlier mode keeps it, in the order endpoint, midpoint, intersection,
            ' perpendicular.
            CSnap = SnapPos(1)
            Snap_i = snapID(1)
            ValTipoSnap = SnapTipo(1)
            '--verifica le varie distanze se trovati più osnaps e letto il più vicino
            DeltaX = CurPos(1).X - SnapPos(1).X
            DeltaY = CurPos(1).Y - SnapPos(1).Y
            dist1 = Math.Sqrt((DeltaX * DeltaX) + (DeltaY * DeltaY))
            '--cerca punto più vicino
            For i = 2 To j
                DeltaX = CurPos(1).X - SnapPos(i).X
                DeltaY = CurPos(1).Y - SnapPos(i).Y
                dist2 = Math.Sqrt((DeltaX * DeltaX) + (DeltaY * DeltaY))
                If dist2 < dist1 Then
                    CSnap = SnapPos(i)
                    Snap_i = snapID(i)
                    ValTipoSnap = SnapTipo(i)
                    dist1 = dist2
                End If
            Next i
        End If

        SnapPos = Nothing
        snapID = Nothing
        SnapTipo = Nothing

    End Sub

    ''' <summary>
    ''' Computes the crossing point of the infinite lines through (xp1,yp1)-(xp2,yp2) and
    ''' (xp3,yp3)-(xp4,yp4) using the determinant form. It returns (0,0) when |denom| &lt; Teta.
    ''' Example: (0,0)-(1,1) and (0,1)-(1,0) give denom = 2 and the point (0.5,0.5).
    ''' </summary>
    Private Sub intersection(xp1 As Single, yp1 As Single, xp2 As Single, yp2 As Single, xp3 As Single, yp3 As Single, xp4 As Single, yp4 As Single, ByRef Xint As Single, ByRef Yint As Single)
        Dim denom As Single

        '--1)ricerca punto di intersezione tra le due linee
        denom = (yp2 - yp1) * (xp4 - xp3) - (yp4 - yp3) * (xp2 - xp1)
        '--2)verifica se le linee sono parallele
        If Math.Abs(denom) < Teta Then
            Xint = 0
            Yint = 0
            Exit Sub      '--esce con coordinate nulle se le linee sono parallele
        Else
            Yint = ((yp2 - yp1) * (yp3 * xp4 - yp4 * xp3) - (yp4 - yp3) * (yp1 * xp2 - yp2 * xp1)) / denom
            Xint = ((xp2 - xp1) * (yp3 * xp4 - yp4 * xp3) - (xp4 - xp3) * (yp1 * xp2 - yp2 * xp1)) / denom
        End If
    End Sub

    'La funzione ritorna il Punto proiezione
    Private Sub ProiectionPointOnLine(xp1 As Double, yp1 As Double, xp2 As Double, yp2 As Double, xpp As Double, ypp As Double, ByRef Xint As Double, ByRef Yint As Double)
        ' Finds the foot of the perpendicular from (xpp,ypp) onto the line through the first two
        ' points. A helper point 100 units away, along the line's bearing plus π/2, defines the
        ' perpendicular, and intersection crosses the two lines. Example: line (0,0)-(1,0) and
        ' point (0.3,0.5) give bearing π/2, perpendicular bearing π, helper point (0.3,-99.5) and
        ' foot (0.3,0).
        Dim x3, y3 As Double
        Dim dx, dy As Double
        Dim az As Double
        Dim xsngp1, ysngp1, xsngp2, ysngp2, xsngpp, ysngpp As Single
        Dim xsngx3, ysngy3 As Single

        dx = xp2 - xp1
        dy = yp2 - yp1
        Azimut(dx, dy, az)
        az = az + Math.PI / 2
        x3 = xpp + (100 * Math.Sin(az))
        y3 = ypp + (100 * Math.Cos(az))

        ' The Single copies match intersection's parameter types. xsngx3 and ysngy3 serve as both
        ' input and output; this works because xp4 and yp4 arrive by value before the result is
        ' written.
        xsngp1 = xp1 : ysngp1 = yp1 : xsngp2 = xp2 : ysngp2 = yp2 : xsngpp = xpp : ysngpp = ypp : xsngx3 = x3 : ysngy3 = y3
        intersection(xsngp1, ysngp1, xsngp2, ysngp2, xsngpp, ysngpp, xsngx3, ysngy3, xsngx3, ysngy3)
        Yint = ysngy3 : Xint = xsngx3
    End Sub

    ''' <summary>
    ''' Snapping, both the marker and the point substitution, applies only to the line command, not
    ''' to circles or deletion.
    ''' </summary>
    Private Function SiSimboloOsnap() As Boolean
        If VarCmdP = "linea" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only at the second step of a line, when P1Click is set and a perpendicular foot can be
    ''' computed.
    ''' </summary>
    Private Function OsnapAttivo() As Boolean
        If VarCmdP = "linea" And VarCmdS = 2 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Draws an orange marker about 12 pixels across at the snap point, with a translated grey
    ''' label 12 pixels right and 18 pixels up. Kind 1 is a square, 2 a triangle, 3 a cross and 4 a
    ''' right-angle sign.
    ''' </summary>
    Private Sub DisegnaSimboloSnap(TipoSnap As Int16, CurPosX As Single, CurPosY As Single, BufferGr As System.Drawing.Graphics)
        Dim Font As New System.Drawing.Font("Arial", 9)
        Dim PenSnap As New System.Drawing.Pen(Color.Orange)

        PenSnap.Width = 2
        PenSnap.DashStyle = Drawing2D.DashStyle.Solid

        Select Case TipoSnap
            Case 1  '--estremi linea e testo
                'estremi osnap coordinate ricavate da puntatore su linea
                '-----------------------------------------------------------------------------------------------
                BufferGr.DrawRectangle(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) - 6.0), 12, 12)
                BufferGr.DrawString(TradGlob.Traduci("Estremi", striLingua, "TabMsg"), Font, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)

            Case 2  '--centroide linea e testo
                'parte centro osnap coordinate ricavate da puntatore su linea
                '-----------------------------------------------------------------------------------------------
                BufferGr.DrawLine(PenSnap, RealToScreenX(CurPosX), CInt(RealToScreenY(CurPosY) - 6.0), CInt(RealToScreenX(CurPosX) + 6.0), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) + 6.0), CInt(RealToScreenY(CurPosY) + 6.0), CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) + 6.0), RealToScreenX(CurPosX), CInt(RealToScreenY(CurPosY) - 6.0))
                BufferGr.DrawString(TradGlob.Traduci("Medio", striLingua, "TabMsg"), Font, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)

            Case 3  '--punto intersezione linea e testo
                'parte intersezioni tra puntatore e linee vicine
                '-----------------------------------------------------------------------------------------------
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) - 6.0), CInt(RealToScreenX(CurPosX) + 6.0), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) + 6.0), CInt(RealToScreenX(CurPosX) + 6.0), CInt(RealToScreenY(CurPosY) - 6.0))
                BufferGr.DrawString(TradGlob.Traduci("Intersezione", striLingua, "TabMsg"), Font, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)

            Case 4  '--perpendicolare a puntatore su linea in coordinate osnap
                'coordinate perpendicolare a puntatore su linea in coordinate osnap e simbolo
                '-----------------------------------------------------------------------------------------------
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) - 6.0), CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) + 6.0), CInt(RealToScreenX(CurPosX) + 6.0), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY)), CInt(RealToScreenX(CurPosX)), CInt(RealToScreenY(CurPosY)))
                BufferGr.DrawLine(PenSnap, CInt(RealToScreenX(CurPosX)), CInt(RealToScreenY(CurPosY)), CInt(RealToScreenX(CurPosX)), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawString(TradGlob.Traduci("Perpendicolare", striLingua, "TabMsg"), Font, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)

        End Select
        Font.Dispose()
        PenSnap.Dispose()
    End Sub

    ''' <summary>
    ''' Recomputes every flag from the four button states, then sets SnapOggetto when at least one
    ''' is on.
    ''' </summary>
    Private Sub ImpostaOsnap()
        '-- Imposta lo Snap in base ai pulsanti premuti puntatori
        If BtnSnap1.Checked = True Then Osnap(1) = True Else Osnap(1) = False
        If BtnSnap2.Checked = True Then Osnap(2) = True Else Osnap(2) = False
        If BtnSnap3.Checked = True Then Osnap(3) = True Else Osnap(3) = False
        If BtnSnap4.Checked = True Then Osnap(4) = True Else Osnap(4) = False

        If Osnap(1) = False And Osnap(2) = False And Osnap(3) = False And Osnap(4) = False Then
            SnapOggetto = False
        Else
            SnapOggetto = True
        End If
    End Sub

    ''' <summary>
    ''' Splits StriTot on the whole string cr into the StrEstr field and returns the number of
    ''' fields. Split keeps empty fields, so "a,,b" gives 3 and an empty line gives 1.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Int16
        'divide la stringa in base al separatore e restituisce il numero di parti
        Dim delimiter As String() = New String(0) {cr}
        StrEstr = StriTot.Split(delimiter, StringSplitOptions.None)

        Try
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch exc As Exception
            estrai = 0
        End Try
    End Function

    ''' <summary>
    ''' Removes every .tmc file in ThpTempDir, which clears undo files left from earlier sessions.
    ''' Failures only show a message.
    ''' </summary>
    Private Sub CancellaFileTemp()
        Try
            Dim dir As New DirectoryInfo(ThpTempDir)
            Dim myFiles() As FileInfo = dir.GetFiles("*.tmc")
            For i = 0 To myFiles.Length - 1
                File.Delete(myFiles(i).FullName)
            Next
        Catch exc As Exception
            MessageBox.Show(exc.Message & TradGlob.Traduci("Errore durante l'accesso ai file temporanei, si consiglia di riavviare il programma", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Reads an "r,g,b" setting and builds the colour. Any parse error, or a value outside 0..255,
    ''' falls back to gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Dim str As String
        Dim r, g, b As Short

        Try
            Select Case TypeC
                Case 1
                    str = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    str = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    str = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    str = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    str = "0,0,0"
            End Select

            'formatta la stringa per renderla accettabile
            str = str.Trim
            ' Example "218,222,230": the first comma is at 3 and the last at 7, so r = "218", g =
            ' Substring(4, 3) = "222" and b = "230".
            r = CInt(str.Substring(0, str.IndexOf(",")))
            g = CInt(str.Substring(str.IndexOf(",") + 1, str.LastIndexOf(",") - str.IndexOf(",") - 1))
            b = CInt(str.Substring(str.LastIndexOf(",") + 1))

            Return Color.FromArgb(r, g, b)

        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Pushes the undo stack. Working from 99 down to 1, file N is moved to N+1, replacing any file
    ''' already there, so the content of file 100 is lost and slot 1 becomes free. A new writer on
    ''' file 1 is left open for the caller's flag and for MemEntDis.
    ''' </summary>
    Private Sub ReindirFileUndo()
        'Cancella l'ultimo elemento e quindi segue propagazione verso il basso
        Dim idx As Int16
        ' The descending order moves each file once; an ascending loop would carry file 1 all the
        ' way up to 100.
        For idx = 100 - 1 To 1 Step -1
            If File.Exists(ThpTempDir & "\thedcampit" & idx.ToString.Trim & ".tmc") = True Then
                If File.Exists(ThpTempDir & "\thedcampit" & (idx + 1).ToString.Trim & ".tmc") = True Then
                    File.Delete(ThpTempDir & "\thedcampit" & (idx + 1).ToString.Trim & ".tmc")
                End If
                File.Move(ThpTempDir & "\thedcampit" & idx.ToString.Trim & ".tmc", ThpTempDir & "\thedcampit" & (idx + 1).ToString.Trim & ".tmc")
            End If
        Next
        If File.Exists(ThpTempDir & "\thedcampit1.tmc") = True Then File.Delete(ThpTempDir & "\thedcampit1.tmc")
        MemUndo = New BinaryWriter(File.Open(ThpTempDir & "\thedcampit1.tmc", FileMode.Create))
    End Sub

    ''' <summary>
    ''' Pops the undo stack. It reads the flag from file 1 and restores EntDis when the flag is 1,
    ''' then shifts files 2..100 down one slot so the previous snapshot becomes file 1. With flag 0,
    ''' as seeded at load, the drawing stays as it is.
    ''' </summary>
    Private Sub AnnullaAzione()
        Dim MemUndoFlag As Int16

        ' Closes any writer still on file 1 so the file can be opened for reading.
        MemUndo.Close()
        Try
            If File.Exists(ThpTempDir & "\thedcampit1.tmc") = True Then
                ReadUndo = New BinaryReader(File.Open(ThpTempDir & "\thedcampit1.tmc", FileMode.Open))
                MemUndoFlag = ReadUndo.ReadInt16()
            Else
                MemUndoFlag = 0
            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message & " ; Errore inaspettato su UNDO", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MemUndoFlag = 0
        End Try


        ' Only a snapshot written after a flag of 1 holds a count and segments to read.
        If MemUndoFlag = 1 Then
            'ripropone la versione precedente del disegno
            UndoAzione()
        End If

        ReadUndo.Close()

        'sposta indietro i file di undo
        OldUndoFile()
    End Sub

    ''' <summary>
    ''' Walks upward from 2 so each file moves one slot down. File N-1 is deleted first because
    ''' File.Move does not overwrite an existing file.
    ''' </summary>
    Private Sub OldUndoFile()
        Dim idx As Int16

        'leggi file undo.tmc e sposta i files indietro
        For idx = 2 To 100
            If File.Exists(ThpTempDir & "\thedcampit" & idx.ToString.Trim & ".tmc") = True Then
                If File.Exists(ThpTempDir & "\thedcampit" & (idx - 1).ToString.Trim & ".tmc") = True Then File.Delete(ThpTempDir & "\thedcampit" & (idx - 1).ToString.Trim & ".tmc")
                File.Move(ThpTempDir & "\thedcampit" & idx.ToString.Trim & ".tmc", ThpTempDir & "\thedcampit" & (idx - 1).ToString.Trim & ".tmc")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a snapshot in MemEntDis's layout: an Int16 count, then for each segment an Int16 Tipo
    ''' and four Singles p.X, p.Y, a.X, a.Y. AnnullaAzione has already consumed the flag, so this
    ''' must follow that read.
    ''' </summary>
    Private Sub UndoAzione()
        Dim i, kend As Int16

        kend = ReadUndo.ReadInt16()

        ' Resizes to the saved count, so slots created after the snapshot disappear and deleted
        ' segments come back as they were.
        ReDim EntDis(kend)

        For i = 1 To kend
            EntDis(i).Tipo = ReadUndo.ReadInt16()
            EntDis(i).p.X = ReadUndo.ReadSingle()
            EntDis(i).p.Y = ReadUndo.ReadSingle()
            EntDis(i).a.X = ReadUndo.ReadSingle()
            EntDis(i).a.Y = ReadUndo.ReadSingle()
        Next i

    End Sub

    ''' <summary>
    ''' Writes the count and every segment, deleted ones with Tipo 0 included, then closes the
    ''' writer. Callers must write the Int16 flag first, and ReindirFileUndo must open a new writer
    ''' before the next snapshot.
    ''' </summary>
    Private Sub MemEntDis()
        Dim i, kend As Int16

        ' Writing the count as Int16 matches the ReadInt16 in UndoAzione.
        kend = EntDis.GetUpperBound(0)
        'salva nel file .tmc le entità
        MemUndo.Write(kend)
        For i = 1 To EntDis.GetUpperBound(0)
            MemUndo.Write(EntDis(i).Tipo)
            MemUndo.Write(EntDis(i).p.X)
            MemUndo.Write(EntDis(i).p.Y)
            MemUndo.Write(EntDis(i).a.X)
            MemUndo.Write(EntDis(i).a.Y)
        Next i
        MemUndo.Close()
    End Sub
    ''' <summary>
    ''' Parses campit.cat. A line starting with # opens a pattern ("#id,name"), and each later line
    ''' with exactly four fields "x1,y1,x2,y2" adds one segment to it. Lines before the first
    ''' header, or with any other field count, are ignored. Example: "#3,A" then "0,0,1,0" makes a
    ''' pattern with id 3, name A and one segment.
    ''' </summary>
    Private Sub CaricaSimboli()
        Dim f As Int16
        Dim num As String
        Dim i, vn As Int16
        Dim inizio As Boolean

        '--legge il file database dei simboli
        If File.Exists(ThpResDir & "\campit.cat") Then
            Using Sr As StreamReader = New StreamReader(ThpResDir & "\campit.cat", System.Text.Encoding.Default)

                Do While Sr.EndOfStream = False
                    num = Sr.ReadLine
                    f = estrai(",", num)
                    ' Every line is split on commas first, so a header's name field is only the
                    ' text up to the next comma.
                    If StrEstr(0).StartsWith("#") Then
                        i = i + 1
                        ReDim Preserve EntSimb(i)
                        ' Every # is removed before the conversion; a non-numeric id raises an
                        ' exception from Convert.ToInt16.
                        EntSimb(i).id = Convert.ToInt16(StrEstr(0).Replace("#", ""))
                        EntSimb(i).Nome = StrEstr(1)
                        inizio = True
                        vn = 0
                    ElseIf inizio And f = 4 Then
                        ' Vertices are stored in pairs at vn-1 and vn, so segment k uses
                        ' Vert(2k-1) and Vert(2k), and NumL is vn/2.
                        vn = vn + 2
                        'Attenzione, l'elemento 0 non viene utilizzato
                        ReDim Preserve EntSimb(i).Vert(vn)
                        ' Val reads a period as the decimal mark in every locale, matching how
                        ' SalvaListaSimboli writes the numbers.
                        EntSimb(i).Vert(vn - 1).X = Val(StrEstr(0))
                        EntSimb(i).Vert(vn - 1).Y = Val(StrEstr(1))
                        EntSimb(i).Vert(vn).X = Val(StrEstr(2))
                        EntSimb(i).Vert(vn).Y = Val(StrEstr(3))
                        EntSimb(i).NumL = vn / 2
                    End If
                Loop
            End Using

            AggiornaListaSimboli()
            If ListSimboli.Items.Count > 0 Then
                ' Selecting the first entry fires SelectedIndexChanged, which loads that pattern
                ' onto the canvas.
                ListSimboli.SelectedIndex = 0
            End If

        End If

    End Sub
    ''' <summary>
    ''' Rewrites campit.cat from EntSimb in the layout CaricaSimboli reads. Entries whose name was
    ''' cleared by CancellaSimbolo are skipped, so deletions become permanent here.
    ''' </summary>
    Private Sub SalvaListaSimboli()
        Dim stri As String
        Dim i, ii As Int16

        If File.Exists(ThpResDir & "\campit.cat") Then
            File.Delete(ThpResDir & "\campit.cat")
        End If
        Using Sw As StreamWriter = New StreamWriter(ThpResDir & "\campit.cat", False, System.Text.Encoding.Default)
            For i = 1 To EntSimb.GetUpperBound(0)
                If EntSimb(i).Nome <> "" Then
                    stri = "#" & EntSimb(i).id.ToString.Trim & "," & EntSimb(i).Nome
                    Sw.WriteLine(stri)
                    For ii = 2 To EntSimb(i).NumL * 2 Step 2
                        ' Decimal commas from the current culture are turned into periods. This
                        ' keeps the comma as the field separator and matches Val on reload.
                        ' Example: 0,5 becomes 0.5.
                        stri = EntSimb(i).Vert(ii - 1).X.ToString.Trim.Replace(",", ".") & "," & EntSimb(i).Vert(ii - 1).Y.ToString.Trim.Replace(",", ".") & "," & EntSimb(i).Vert(ii).X.ToString.Trim.Replace(",", ".") & "," & EntSimb(i).Vert(ii).Y.ToString.Trim.Replace(",", ".")
                        Sw.WriteLine(stri)
                    Next ii
                End If
            Next i
        End Using

    End Sub


    ''' <summary>
    ''' Stores the drawing as a new pattern under the typed name, with the lowest free id. Only
    ''' segments with Tipo 1 are copied, as vertex pairs starting at Vert(1). Nothing happens when
    ''' EntDis has no slot past 0.
    ''' </summary>
    Private Sub AggiungiSimbolo()
        Dim Nome As String
        Dim NewIdx As Int16
        Dim vi, id As Int16

        If EntDis.GetUpperBound(0) = 0 Then Exit Sub

        Nome = TxtNomeSimb.Text.Trim
        If NomeValido(Nome, 0) Then

            NewIdx = EntSimb.GetUpperBound(0) + 1
            ReDim Preserve EntSimb(NewIdx)
            EntSimb(NewIdx).Nome = Nome
            EntSimb(NewIdx).id = idLibero()

            ' The vertex array is sized for every slot, then trimmed to the vertices used.
            ' Example: three slots with one deleted give Vert sized 6, trimmed to 4, with NumL 2.
            ReDim EntSimb(NewIdx).Vert(EntDis.GetUpperBound(0) * 2)
            id = 0
            For vi = 1 To EntDis.GetUpperBound(0)
                If EntDis(vi).Tipo = 1 Then
                    id = id + 1
                    EntSimb(NewIdx).Vert(id).X = EntDis(vi).p.X
                    EntSimb(NewIdx).Vert(id).Y = EntDis(vi).p.Y
                    id = id + 1
                    EntSimb(NewIdx).Vert(id).X = EntDis(vi).a.X
                    EntSimb(NewIdx).Vert(id).Y = EntDis(vi).a.Y
                End If
            Next vi
            ReDim Preserve EntSimb(NewIdx).Vert(id)
            EntSimb(NewIdx).NumL = id / 2

            AggiornaListaSimboli()
            If ListSimboli.Items.Count > 0 Then
                ' The new pattern is last in EntSimb and so last in the list; selecting it loads
                ' it back from EntSimb.
                ListSimboli.SelectedIndex = ListSimboli.Items.Count - 1
            End If
            Salva = True
            MessageBox.Show(TradGlob.Traduci("Campitura ", striLingua, "TabMsg") & Nome & TradGlob.Traduci(" aggiunta con successo", striLingua, "TabMsg"), TradGlob.Traduci("Aggiungi campitura", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub ModificaSimbolo()
        'dalla selezione nella listbox prende il nome e trova il nome simbolo corrispondente
        'tra la collezione di simboli caricati. ricava l'id della campitura da modificare
        Dim Nome As String
        Dim SimbIdx As Int16
        Dim vi, id, ii As Int16

        ' Overwrites the selected pattern's name and segments with the current drawing and keeps
        ' idSimbAttivo as its id. Passing that id lets the duplicate check ignore the pattern's
        ' own old name.
        SimbIdx = IdxSimboloByNome(ListSimboli.Text)
        If SimbIdx = -1 Then Exit Sub

        If MessageBox.Show(TradGlob.Traduci("Modificare la campitura ", striLingua, "TabMsg") & EntSimb(SimbIdx).Nome & " con il nuovo disegno o con il nuovo nome? L'operazione non potrà essere annullata", TradGlob.Traduci("Modifica campitura", striLingua, "TabMsg"), _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            Nome = TxtNomeSimb.Text.Trim
            ' NomeValido may rewrite Nome, replacing # with _.
            If NomeValido(Nome, idSimbAttivo) Then

                EntSimb(SimbIdx).Nome = Nome
                EntSimb(SimbIdx).id = idSimbAttivo

                ReDim EntSimb(SimbIdx).Vert(EntDis.GetUpperBound(0) * 2)
                id = 0
                For vi = 1 To EntDis.GetUpperBound(0)
                    If EntDis(vi).Tipo = 1 Then
                        id = id + 1
                        EntSimb(SimbIdx).Vert(id).X = EntDis(vi).p.X
                        EntSimb(SimbIdx).Vert(id).Y = EntDis(vi).p.Y
                        id = id + 1
                        EntSimb(SimbIdx).Vert(id).X = EntDis(vi).a.X
                        EntSimb(SimbIdx).Vert(id).Y = EntDis(vi).a.Y
                    End If
                Next vi
                ReDim Preserve EntSimb(SimbIdx).Vert(id)
                EntSimb(SimbIdx).NumL = id / 2

                AggiornaListaSimboli()
                ' The list skips deleted entries, so the new name is searched for to reselect it
                ' instead of reusing the array index.
                For ii = 1 To ListSimboli.Items.Count
                    If ListSimboli.Items(ii - 1).ToString = EntSimb(SimbIdx).Nome Then
                        ListSimboli.SelectedIndex = ii - 1
                        Exit For
                    End If
                Next ii
                Salva = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces EntDis with the pattern's segments, rebuilding each one from Vert(2k-1) and
    ''' Vert(2k), and records the pattern's id in idSimbAttivo. The previous drawing is not saved to
    ''' undo.
    ''' </summary>
    Private Sub LeggiSimbolo(idx As Int16)
        Dim vi As Int16

        ReDim EntDis(EntSimb(idx).NumL)
        For vi = 1 To EntSimb(idx).NumL
            EntDis(vi).Tipo = 1
            EntDis(vi).p = EntSimb(idx).Vert(2 * vi - 1)
            EntDis(vi).a = EntSimb(idx).Vert(2 * vi)
        Next
        TxtNomeSimb.Text = EntSimb(idx).Nome
        idSimbAttivo = EntSimb(idx).id
        DisegnaGrafica(BufferGraphicPic)
    End Sub
    ''' <summary>
    ''' Nome is ByRef so the caller receives the version with # replaced. A # would make a saved
    ''' name line look like a pattern header.
    ''' </summary>
    Private Function NomeValido(ByRef Nome As String, idSimb As Int16) As Boolean
        Dim s As Int16

        ' An empty name marks a deleted pattern, so it is refused.
        If Nome = "" Then Return False
        If Nome.Length > 30 Then
            MessageBox.Show(TradGlob.Traduci("Il nome può essere lungo al massimo 30 caratteri", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        'Sostituisce: # --> _ 
        Nome = Nome.Replace("#", "_")

        ' The comparison ignores case and skips the entry whose id equals idSimb; AggiungiSimbolo
        ' passes 0. Deleted entries have an empty name and never match.
        For s = 1 To EntSimb.GetUpperBound(0)
            If EntSimb(s).Nome.ToLower = Nome.ToLower And EntSimb(s).id <> idSimb Then
                'ricerca il nome in tutta la collezione di simboli caricati
                MessageBox.Show(TradGlob.Traduci("Il nome scelto esiste già. Cambiare nome", striLingua, "TabMsg"), TradGlob.Traduci("Atenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the smallest positive id not held by a named entry, capped at 32700. Example: live
    ''' ids 1, 2 and 4 give 3. A deleted entry's id can be reused.
    ''' </summary>
    Private Function idLibero() As Int16
        Dim a, b As Int16

        Do While (1)
            a = a + 1
            For b = 1 To EntSimb.GetUpperBound(0)
                If EntSimb(b).Nome <> "" Then
                    If EntSimb(b).id = a Then
                        Exit For
                    End If
                End If
            Next b

            ' b passes the upper bound only when the For loop ran to the end without a match,
            ' which means a is free.
            If b > EntSimb.GetUpperBound(0) Then
                Exit Do
            End If
        Loop

        If a < 32700 Then
            Return a
        End If
        Return 32700

    End Function

    ''' <summary>
    ''' Lists named entries in array order. List positions therefore differ from EntSimb indices
    ''' whenever an entry was deleted, which is why lookups go by name.
    ''' </summary>
    Private Sub AggiornaListaSimboli()
        ListSimboli.Items.Clear()
        For i As Int16 = 1 To EntSimb.GetUpperBound(0)
            If EntSimb(i).Nome <> "" Then
                ListSimboli.Items.Add(EntSimb(i).Nome)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first exact, case-sensitive name match, or -1.
    ''' </summary>
    Private Function IdxSimboloByNome(ByVal Nome As String) As Int16
        For i As Int16 = 1 To EntSimb.GetUpperBound(0)
            If EntSimb(i).Nome = Nome Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Soft delete: clearing Nome hides the entry from the list, frees its id for idLibero and
    ''' drops it on the next save. The array slot stays in place.
    ''' </summary>
    Private Sub CancellaSimbolo()
        Dim i As Int16
        i = IdxSimboloByNome(ListSimboli.Text)

        If i = -1 Then Exit Sub

        If MessageBox.Show(TradGlob.Traduci("Cancellare la campitura ", striLingua, "TabMsg") & EntSimb(i).Nome & TradGlob.Traduci(" ? L'operazione non potrà essere annullata", striLingua, "TabMsg"), TradGlob.Traduci("Cancella campitura", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            EntSimb(i).Nome = ""
            AggiornaListaSimboli()
            If ListSimboli.Items.Count > 0 Then
                ListSimboli.SelectedIndex = 0
            End If
            Salva = True
        End If
    End Sub

    ''' <summary>
    ''' Reads a project file whose fields are separated by ChrW(1). A single-field line is a section
    ''' header, and only "[entcad]" is read. Within that section, "dm" sizes EntDis, each "ec" line
    ''' of type 1 with field 11 equal to 2 adds one segment, and "eob" trims EntDis to the segments
    ''' kept. Any other key, or an "ec" before "dm", stops with a message.
    ''' </summary>
    Private Sub ImportaFileTHP(FileTHP As String)
        Dim ReadTHP As StreamReader
        Dim Riga As String
        Dim id As Int16
        Dim app As Int32
        Dim stato, dimP As Int16
        Dim UpperDim As Int32
        Dim FlagAddOK As Tratto

        ReadTHP = New StreamReader(FileTHP, System.Text.Encoding.Default)

        '--reinderizza gli undo e apri un nuovo file tmp
        ReindirFileUndo()
        MemUndo.Write(Convert.ToInt16(1))
        MemEntDis()

        stato = 0 : dimP = 0 : UpperDim = 0
        Do While ReadTHP.EndOfStream = False
            Riga = ReadTHP.ReadLine

            'Lettura sequenziale del file ricalca la struttura del file THP
            'prepara stati di lettura per estrazione parziali
            id = estrai(ChrW(1), Riga)
            If id = 1 Then
                Select Case StrEstr(0)
                    Case "[entcad]"
                        stato = 3   '[entcad]
                        dimP = 0
                        UpperDim = 0
                    Case Else
                        stato = 0
                        dimP = 0
                        UpperDim = 0
                End Select
            ElseIf id > 1 And stato = 3 Then
                Select Case StrEstr(0)
                    Case "dm"
                        ' The size comes from the file. Segments are then written from slot 1 up
                        ' to UpperDim.
                        ReDim EntDis(Val(StrEstr(1)))
                        dimP = 1
                    Case "eob"
                        ReDim Preserve EntDis(UpperDim)
                        stato = 0
                    Case Else
                        If dimP = 1 Then
                            Try
                                Select Case StrEstr(0)
                                    Case "ec"   'estrae entità cad
                                        app = Convert.ToInt16(StrEstr(1))
                                        Select Case app
                                            Case 1
                                                FlagAddOK.Tipo = 1
                                                ' The coordinates follow on their own lines: three
                                                ' lines skipped, then p.X and p.Y, one line skipped,
                                                ' then a.X and a.Y, and one more line consumed after
                                                ' them.
                                                Select Case CInt(Val(StrEstr(11)))
                                                    Case 2
                                                        'memorizza le coordinate del punto
                                                        Riga = ReadTHP.ReadLine
                                                        Riga = ReadTHP.ReadLine
                                                        Riga = ReadTHP.ReadLine
                                                        Riga = ReadTHP.ReadLine
                                                        FlagAddOK.p.X = Val(Riga)
                                                        Riga = ReadTHP.ReadLine
                                                        FlagAddOK.p.Y = Val(Riga)
                                                        Riga = ReadTHP.ReadLine
                                                        Riga = ReadTHP.ReadLine
                                                        FlagAddOK.a.X = Val(Riga)
                                                        Riga = ReadTHP.ReadLine
                                                        FlagAddOK.a.Y = Val(Riga)
                                                        Riga = ReadTHP.ReadLine
                                                        'verifica validità delle coordinate rispetto alla griglia di 1x1m
                                                        If FlagAddOK.p.X >= 0 And FlagAddOK.p.X <= 1 And FlagAddOK.p.Y >= 0 And FlagAddOK.p.Y <= 1 And FlagAddOK.a.X >= 0 And FlagAddOK.a.X <= 1 And FlagAddOK.a.Y >= 0 And FlagAddOK.a.Y <= 1 Then
                                                            UpperDim = UpperDim + 1
                                                            EntDis(UpperDim) = FlagAddOK
                                                        End If
                                                End Select
                                        End Select
                                    ' Inside the section, any key other than "ec" after "dm" ends
                                    ' the import; EntDis keeps what was read so far.
                                    Case Else
                                        MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        ReadTHP.Close()
                                        ReadTHP.Dispose()
                                        DisegnaGrafica(BufferGraphicPic)
                                        Exit Sub
                                End Select
                            Catch ex As Exception
                                MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                ReadTHP.Close()
                                ReadTHP.Dispose()
                                DisegnaGrafica(BufferGraphicPic)
                                Exit Sub
                            End Try
                        Else
                            ' Reached when a key arrives before "dm" in the section.
                            MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ReadTHP.Close()
                            ReadTHP.Dispose()
                            Exit Sub
                        End If
                End Select
            End If
        Loop

        ReadTHP.Close()
        ReadTHP.Dispose()

        DisegnaGrafica(BufferGraphicPic)

    End Sub

    ''' <summary>
    ''' Takes an undo snapshot, then appends the DXF content to the current drawing. The snapshot is
    ''' taken even when loading then fails.
    ''' </summary>
    Private Sub ImportaFileDXF()
        Dim OpenFileDialog1 As OpenFileDialog
        Dim NomeFile As String
        Dim CaricaDXF As Boolean

        OpenFileDialog1 = New OpenFileDialog()

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "File DXF (*.dxf)|*.dxf"
        OpenFileDialog1.FilterIndex = 0

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            NomeFile = OpenFileDialog1.FileName

            ReindirFileUndo()
            MemUndo.Write(Convert.ToInt16(1))
            MemEntDis()

            CaricaDXF = LoadDXF(NomeFile)
            If CaricaDXF Then
                DisegnaGrafica(BufferGraphicPic)
            End If

        End If
        OpenFileDialog1.Dispose()
    End Sub

    ''' <summary>
    ''' Reads an ASCII DXF as pairs of lines, a group code followed by its value, into memDXF
    ''' through WriteObj. It then validates the entities, shifts and scales them into the unit
    ''' square, and appends segments to EntDis. LINE, POLYLINE with its VERTEX list, LWPOLYLINE,
    ''' CIRCLE and ARC are collected. It returns False when the file cannot be opened, is binary, or
    ''' fails to parse.
    ''' </summary>
    Private Function LoadDXF(FileDXF As String) As Boolean
        Dim ReadDXF As StreamReader
        Dim flag As Short
        Dim layer As String
        Dim quote As Boolean
        Dim Nv As Int32 'numero di vertici
        Dim id As Int32 'identificatore del vertice
        Dim ve() As co3D 'dichiara i vertici delle singole entità (linee,poliline,circles)
        Dim numriga As Int32
        Dim riga As String
        Dim col As Int16
        Dim angle As Single
        Dim textheight As Single
        Dim textattrib As String
        Dim ang2 As Single
        Dim textfont As String
        Dim tipolin As Int16
        Dim flag70 As Int16
        Dim h As Int16
        Dim ZExtrusion As Short
        Dim upDXF As Int32

        '--"memDXF()" è la struttura del form con tutte le entità lette
        '--"ve()" è una struttura dichiarata localmente che sul primo elemento accoglie le coordinate
        '--dell'inserimento dell'oggetto
        Try
            ' This first open only tests that the file can be read; the reader is disposed and
            ' opened again below.
            ReadDXF = New StreamReader(FileDXF, System.Text.Encoding.Default)

        Catch exc As Exception
            MessageBox.Show(TradGlob.Traduci("File non disponibile, probabilmente è in uso su altro programma", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try


        'inizializzazione operativa
        '--------------------------------------------
        flag = 0 : col = -1 : tipolin = -1 : id = -1                                      '--flag azzerato per evitare variazione di entità complesse
        Cursor.Current = Cursors.WaitCursor

        ' ridimensiona struttura temporanea vertici
        Nv = 2000
        ' Vertex buffer for the entity being read, grown by 2000 as needed. Slot 0 is reset to the
        ' origin between entities.
        ReDim ve(Nv)

        upDXF = 5000      '--riserva spazio maggiore alla memoria temporanea ad ogni inizializzazione di file
        ' Entity store with 5000 slots to start; WriteObj adds 5000 more each time it fills up.
        ReDim memDXF(upDXF)

        riga = "0"
        '--inizializzazione di file aperto
        '---------------------------------
        flag70 = -1
        layer = "0"                                                 'inizializza variabile layer
        h = 0
        textattrib = "" : textfont = ""

        'inizializza il vertice 0 come componente del sistema: fondamentale per blocchi
        '------------------------------------------
        ve(0).X = 0 : ve(0).Y = 0 : ve(0).Z = 0
        '------------------------------------------
        numriga = 0
        ReadDXF.Dispose()
        ReadDXF = New StreamReader(FileDXF, System.Text.Encoding.Default)
        Try

            Do While ReadDXF.EndOfStream = False
                riga = ReadDXF.ReadLine.Replace(".", ", ")
                numriga = numriga + 1

                If numriga = 1 Then
                    ' Only the first line is checked for the binary-format marker.
                    If riga.Trim.ToLower.IndexOf("binary dxf") >= 0 Then
                        MessageBox.Show(TradGlob.Traduci("File DXF in formato binario. Utilizzare file DXF in formato ASCII.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ReadDXF.Close()
                        memDXF = Nothing
                        ReadDXF.Dispose()
                        Return False
                    End If
                End If

                ' Reads the group code line. A non-numeric line throws and ends the import with
                ' the error message.
                flag70 = Convert.ToInt16(riga)
                riga = ReadDXF.ReadLine.Trim()

                'primo ciclo di controllo generale delle entità o fine comandi ENTITIES ('0' o '0 SEQEND')
                If quote = True Then
                    ' After SEQEND, flag 7 lets the close check below store the finished polyline.
                    If riga = "SEQEND" Then
                        quote = False
                        flag = 7
                    End If
                End If

                If flag <> 9 And quote = False Then
                    ' A code 0 line closes the pending entity, unless that entity is a POLYLINE
                    ' still followed by VERTEX records. SEQEND closes a POLYLINE after its
                    ' vertices. id ≥ 0 means at least one vertex was read.
                    If (flag70 = 0 And flag <> 0 And flag <> 6 And riga <> "VERTEX" And id >= 0) Or (riga = "SEQEND" And id >= 0) Then
                        '-->fine lettura un singolo elemento: salva elemento in vettore finale
                        If id > Nv Then id = Nv
                        WriteObj(flag, id, ve, layer, col, textattrib, angle, textheight, textfont, ang2, h, tipolin, "", upDXF, ZExtrusion)
                        ' After storing, every per-entity value is reset so the next entity starts
                        ' clean.
                        ve(0).X = 0 : ve(0).Y = 0 : ve(0).Z = 0           'reinserisce vertice temporale 0, asse entita anonima
                        id = -1 : flag = 0 : h = 0 : col = -1             '--inizializza tutto e riparte
                        textattrib = "" : layer = ""
                        angle = 0 : ang2 = 0 : textheight = 0
                        textfont = "" : tipolin = -1 : ZExtrusion = 1
                    End If
                End If

                'inizia la lettura di un nuovo elemento
                '--------------------------------------
                '--riga entrante come '0': comando speciale
                '--di seguito gestisce casistiche legate al '0' fondamentali per la valutazione dell'oggetto
                If flag70 = 0 Then
                    If riga = "LINE" Then                 'entità linea
                        id = -1 : flag = 1                            'inizializza lettura di un ciclo con id=-1
                    ElseIf riga = "POLYLINE" Then         'entità polilinea
                        ' Reads the POLYLINE header up to the first VERTEX and keeps its code 70
                        ' flags in h. The vertices that follow are collected under flag 3.
                        Do While riga <> "VERTEX"
                            flag70 = Convert.ToInt16(ReadDXF.ReadLine.Replace(".", ", "))
                            riga = ReadDXF.ReadLine
                            If flag70 = 70 Then
                                h = Val(riga)     'Prelevato indicatore del codice 70
                            End If
                        Loop
                        flag = 3 : id = -1                          'posiziona flag3 che salverà tutti i vertici VERTEX e id=-1 poichè nessun vertice già inizializzato
                    ElseIf riga = "LWPOLYLINE" Then       'linee multiple
                        flag = 10 : id = -1
                    ElseIf riga = "CIRCLE" Then           'elemento cerchio
                        flag = 5 : id = -1
                    ElseIf riga = "ARC" Then              'elemento arco
                        flag = 8 : id = -1
                    ElseIf riga = "SEQEND" Then
                        flag = 0
                    ElseIf riga = "IMAGEDEF" Then         'flag legato all'immagine per riconoscimento proporzioni variate
                        flag = 17 : id = -1
                    End If
                End If

                '--gestisce per ogni entità i contenuti per la potenziale entità che sarà scritta in memoria
                '-----------------------------------------------------------------------------------------
                If flag <> 0 And flag70 <> 0 And flag70 <> 9 Then
                    ' Codes 10–19 start a new vertex with its X; 20–29 and 30–39 fill Y and Z of
                    ' the current vertex. A LINE thus gets its start (10) in ve(0) and its end
                    ' (11) in ve(1). A CIRCLE or ARC gets its center in ve(0), its radius from
                    ' code 40 in textheight, and, for an ARC, its angles from codes 50 and 51.
                    Select Case flag70
                        Case 10 To 19
                            id = id + 1
                            If id > Nv Then
                                Nv = Nv + 2000
                                ReDim Preserve ve(Nv)
                            End If
                            ve(id).X = Val(riga)
                        Case 20 To 29
                            If id > Nv Then
                                Nv = Nv + 2000
                                ReDim Preserve ve(Nv)
                            End If
                            If id >= 0 Then ve(id).Y = Val(riga)
                        Case 30 To 39
                            If id > Nv Then
                                Nv = Nv + 2000
                                ReDim Preserve ve(Nv)
                            End If
                            If id >= 0 Then ve(id).Z = Val(riga)
                        Case 40
                            If flag = 5 Or flag = 8 Then
                                textheight = Val(riga)
                            End If
                        Case 50
                            angle = Val(riga)
                        Case 51
                            ang2 = Val(riga)
                        Case 70
                            If flag = 10 Or flag = 15 Or flag = 19 Then
                                h = Val(riga)
                            End If
                    End Select
                End If
            Loop
            ReadDXF.Close()

            '-elimina eventuali strutture vuote--------
            ReDim Preserve memDXF(DXFCount)

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato nell'importazione del file DXF :", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ReadDXF.Close()
            memDXF = Nothing
            Cursor.Current = Cursors.Default
            ReadDXF.Dispose()
            Return False
        End Try

        ' VerificaEntitaDXF fails only when memDXF holds no array.
        If Not VerificaEntitaDXF() Then
            memDXF = Nothing
            ReadDXF.Dispose()
            Cursor.Current = Cursors.Default
            Return False
        End If

        '--determina le coordinate ed esegue aggiustamenti dimensionali
        ReadDXF.Dispose()
        Call ScalaSpostaEntita()

        DisegnaDXF()

        Cursor.Current = Cursors.Default
        memDXF = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Normalises entities before scaling. Angles become radians as 2π minus the DXF degrees,
    ''' except for type 19; for example 90° gives 3π/2. LINEs with coinciding ends become type 13,
    ''' and those with fewer than two vertices become type 0. Polylines with fewer than two
    ''' vertices, and circles or arcs with radius ≤ 0, become type 0. Only types 1, 3, 5, 8 and 10
    ''' are scaled and drawn later.
    ''' </summary>
    Private Function VerificaEntitaDXF() As Boolean
        Dim i As Integer
        Dim mtot As Integer

        Try
            mtot = memDXF.GetUpperBound(0)
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Il file DXF non contiene entità valide", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        For i = 1 To mtot
            If memDXF(i).tipo <> 19 Then
                memDXF(i).angle = 2 * Math.PI - memDXF(i).angle * Math.PI / 180        'restituisce l'angolo Rad positivo orientato come regola la trigonometria
                memDXF(i).ang2 = 2 * Math.PI - memDXF(i).ang2 * Math.PI / 180          'restituisce l'angolo Rad positivo orientato come regola la trigonometria
            End If
            If memDXF(i).tipo = 1 Then
                If memDXF(i).Nvrt >= 1 Then
                    'riconvertire eventuale linea con vertice finale coincidente al primo
                    If Math.Abs(memDXF(i).Vert(0).X - memDXF(i).Vert(1).X) < Teta And Math.Abs(memDXF(i).Vert(0).Y - memDXF(i).Vert(1).Y) < Teta And Math.Abs(memDXF(i).Vert(0).Z - memDXF(i).Vert(1).Z) < Teta Then
                        ' A zero-length line keeps only vertex 0.
                        ReDim Preserve memDXF(i).Vert(1 - 1)
                        memDXF(i).tipo = 13
                    End If
                Else
                    memDXF(i).tipo = 0
                End If
            End If

            If memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Then
                If memDXF(i).Nvrt < 1 Then
                    memDXF(i).tipo = 0
                End If
            End If

            If memDXF(i).tipo = 5 Then
                If memDXF(i).TextHeight <= 0 Then
                    memDXF(i).tipo = 0
                End If
            End If

            If memDXF(i).tipo = 8 Then
                If memDXF(i).TextHeight <= 0 Then
                    memDXF(i).tipo = 0
                End If
            End If
        Next i

        Return True

    End Function

    ''' <summary>
    ''' Translates the kept entities so the bounding box starts at (0,0), then scales them uniformly
    ''' so the longer side becomes 1, keeping proportions. Circles and arcs add center ± radius to
    ''' the box. Example: x from 10 to 30 and y from 5 to 15 shift by (10,5), then scale by 1/20,
    ''' giving x in 0..1 and y in 0..0.5.
    ''' </summary>
    Private Sub ScalaSpostaEntita()
        Dim i As Integer
        Dim minvx As Double
        Dim minvy As Double
        Dim maxvx As Double
        Dim maxvy As Double
        Dim sp As co3D
        Dim j, NumVert As Int32
        Dim UsEss As Double

        'inizializzazione dei valori delle proporzioni
        maxvx = -9000000000000000.0
        maxvy = -9000000000000000.0
        minvx = 9000000000000000.0
        minvy = 9000000000000000.0
        sp.X = 0
        sp.Y = 0

        'calcola le proporzioni definitive
        'il ciclo for va da 1 a n
        For i = 1 To memDXF.GetUpperBound(0)
            ' Only these types contribute to the box; entities set to 0 or 13 during validation
            ' are left out.
            If memDXF(i).tipo = 1 Or memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Or memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                NumVert = memDXF(i).Nvrt
                For j = 0 To NumVert
                    If memDXF(i).Vert(j).X < minvx Then minvx = memDXF(i).Vert(j).X
                    If memDXF(i).Vert(j).X > maxvx Then maxvx = memDXF(i).Vert(j).X
                    If memDXF(i).Vert(j).Y < minvy Then minvy = memDXF(i).Vert(j).Y
                    If memDXF(i).Vert(j).Y > maxvy Then maxvy = memDXF(i).Vert(j).Y
                Next j

                If memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                    If (memDXF(i).Vert(0).X - memDXF(i).TextHeight) < minvx Then minvx = (memDXF(i).Vert(0).X - memDXF(i).TextHeight)
                    If (memDXF(i).Vert(0).X + memDXF(i).TextHeight) > maxvx Then maxvx = (memDXF(i).Vert(0).X + memDXF(i).TextHeight)
                    If (memDXF(i).Vert(0).Y - memDXF(i).TextHeight) < minvy Then minvy = (memDXF(i).Vert(0).Y - memDXF(i).TextHeight)
                    If (memDXF(i).Vert(0).Y + memDXF(i).TextHeight) > maxvy Then maxvy = (memDXF(i).Vert(0).Y + memDXF(i).TextHeight)
                End If
            End If
        Next i

        sp.X = minvx : sp.Y = minvy

        'spostamento rispetto al rettangolo di inquadratura per le entità
        For i = 1 To memDXF.GetUpperBound(0)
            If memDXF(i).tipo = 1 Or memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Or memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                NumVert = memDXF(i).Nvrt
                For j = 0 To NumVert
                    memDXF(i).Vert(j).X = memDXF(i).Vert(j).X - sp.X
                    memDXF(i).Vert(j).Y = memDXF(i).Vert(j).Y - sp.Y
                Next j
            End If
        Next i

        'Proporzionamento-----------------------------------------------------------
        maxvx = maxvx - sp.X : minvx = minvx - sp.X
        maxvy = maxvy - sp.Y : minvy = minvy - sp.Y

        ' A zero-size box, such as a single point, keeps a scale of 1.
        If (maxvx - minvx) >= (maxvy - minvy) Then
            If (maxvx - minvx) <> 0 Then
                UsEss = 1.0 / (maxvx - minvx)
            Else
                UsEss = 1.0
            End If
        Else
            If (maxvy - minvy) <> 0 Then
                UsEss = 1.0 / (maxvy - minvy)
            Else
                UsEss = 1.0
            End If
        End If

        'Scala--------------------------------------------------------------------
        For i = 1 To memDXF.GetUpperBound(0)
            If memDXF(i).tipo = 1 Or memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Or memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                NumVert = memDXF(i).Nvrt
                For j = 0 To NumVert
                    memDXF(i).Vert(j).X = memDXF(i).Vert(j).X * UsEss
                    memDXF(i).Vert(j).Y = memDXF(i).Vert(j).Y * UsEss
                Next j
                If memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                    ' The radius scales with the coordinates, so circles and arcs keep their
                    ' shape.
                    memDXF(i).TextHeight = memDXF(i).TextHeight * UsEss
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Appends one entity to memDXF at DXFCount, growing the array by 5000 slots when it is full,
    ''' and copies vertices 0 through IV. The radius arrives as TextHeight, and the code 70 value
    ''' arrives as flag.
    ''' </summary>
    Private Sub WriteObj(stato As Short, IV As Integer, Vert() As co3D, layer As String, col As Short, Text As String, angolo As Single, TextHeight As Single, TextAttrib As String, ang2 As Single, flag As Short, tipolin As Short, NomeFont As String, ByRef upDXF As Int32, ZExtrusion As Short)
        Dim iii As Int32
        Dim NumV As Int32

        '--assegno il nero o il bianco
        If col = 7 Then col = 15                     'se nero o bianco va sull'inverso
        If col = 8 Then col = 0                      'conversione da indice AutoCAD in colore windows
        If col = 15 Then col = 0

        DXFCount = DXFCount + 1
        If DXFCount > upDXF Then
            upDXF = upDXF + 5000
            ReDim Preserve memDXF(upDXF)
        End If

        NumV = DXFCount
        ReDim memDXF(NumV).Vert(IV)
        memDXF(NumV).Nvrt = IV                   '--conta da 0
        memDXF(NumV).tipo = stato
        memDXF(NumV).flag = flag
        memDXF(NumV).layer = layer
        memDXF(NumV).Text = Text
        memDXF(NumV).angle = angolo
        ' For type 12 with two vertices and no angle, Azimut is called with Y and X swapped. This
        ' gives the angle from +X, counter-clockwise, which is stored in degrees.
        If stato = 12 Then         'possibile in mancanza di angolo principale
            If angolo = 0 And IV = 1 Then
                Dim ang1 As Double
                Call Azimut(Vert(1).Y, Vert(1).X, ang1)
                memDXF(NumV).angle = ang1 * 180 / Math.PI
            End If
        End If
        memDXF(NumV).TextHeight = TextHeight
        memDXF(NumV).TextAttrib = TextAttrib
        memDXF(NumV).ang2 = ang2
        memDXF(NumV).Color = col
        memDXF(NumV).ZExtrusion = ZExtrusion
        memDXF(NumV).TipoLinea = tipolin
        memDXF(NumV).TextFont = NomeFont
        For iii = 0 To IV
            memDXF(NumV).Vert(iii) = Vert(iii)
        Next iii
    End Sub

    ''' <summary>
    ''' Appends segments to EntDis: one per LINE, one per polyline edge between consecutive
    ''' vertices, and chords for circles and arcs. Space is reserved 1000 slots at a time, and the
    ''' array is trimmed at the end.
    ''' </summary>
    Private Sub DisegnaDXF()
        Dim Upmdxf, iii As Integer
        Dim CountEntis As Integer
        Dim AddProtect As Integer = 1000

        'azzerare la struttura esistente prima di metterci quella futura
        CountEntis = 0
        Upmdxf = EntDis.GetUpperBound(0)
        ReDim Preserve EntDis(Upmdxf + AddProtect)

        'le coordinate delle entità convogliano nella lista delle entità cad
        For i = 1 To memDXF.GetUpperBound(0)
            Select Case memDXF(i).tipo
                Case 1
                    If memDXF(i).Nvrt >= 1 Then
                        Upmdxf = Upmdxf + 1
                        CountEntis = CountEntis + 1
                        ' CountEntis counts additions within the current reserve. At 1001 it
                        ' restarts, and 1000 more slots are added past Upmdxf. Example: starting
                        ' at upper bound U, the array holds U+1000 slots, and the 1001st addition
                        ' grows it to U+2000.
                        If CountEntis = AddProtect + 1 Then
                            CountEntis = 1
                            ReDim Preserve EntDis(Upmdxf + AddProtect - 1)
                        End If

                        EntDis(Upmdxf).Tipo = 1
                        EntDis(Upmdxf).p.X = memDXF(i).Vert(0).X
                        EntDis(Upmdxf).p.Y = memDXF(i).Vert(0).Y
                        EntDis(Upmdxf).a.X = memDXF(i).Vert(1).X
                        EntDis(Upmdxf).a.Y = memDXF(i).Vert(1).Y
                    End If
                Case 5
                    If memDXF(i).Nvrt >= 0 Then
                        CerchioToLine(i, Upmdxf, CountEntis, AddProtect)
                    End If
                Case 8
                    If memDXF(i).Nvrt >= 0 Then
                        ArcoToLine(i, Upmdxf, CountEntis, AddProtect)
                    End If
                Case 3, 10
                    If memDXF(i).Nvrt >= 1 Then
                        For iii = 1 To memDXF(i).Nvrt
                            Upmdxf = Upmdxf + 1
                            CountEntis = CountEntis + 1
                            If CountEntis = AddProtect + 1 Then
                                CountEntis = 1
                                ReDim Preserve EntDis(Upmdxf + AddProtect - 1)
                            End If

                            EntDis(Upmdxf).Tipo = 1
                            EntDis(Upmdxf).p.X = memDXF(i).Vert(iii - 1).X
                            EntDis(Upmdxf).p.Y = memDXF(i).Vert(iii - 1).Y
                            EntDis(Upmdxf).a.X = memDXF(i).Vert(iii).X
                            EntDis(Upmdxf).a.Y = memDXF(i).Vert(iii).Y
                        Next iii
                    End If
            End Select
        Next i

        'riadatta la dimensione della memoria ora che le entità al suo interno sono state accorciate
        ReDim Preserve EntDis(Upmdxf)
    End Sub

    ''' <summary>
    ''' Turns a bearing from +Y (clockwise) into the same value minus π/2, wrapped into [0, 2π).
    ''' Example: 0 becomes 3π/2 and π becomes π/2.
    ''' </summary>
    Private Sub AzimutToDirez(ByRef angolo As Double)
        angolo = angolo - Math.PI / 2
        If angolo < 0 Then
            angolo = (2 * Math.PI) + angolo
        End If
    End Sub

    'converte il cerchio in una serie di tratti
    Private Sub CerchioToLine(idxE As Integer, ByRef ne As Integer, ByRef ne_agg As Integer, ByRef ne_sup As Integer)
        Dim nfig As Int32         'quantizzazione dei componenti del cerchio
        Dim ang As Double
        Dim i As Int32

        ' The chord count is sqrt(r)·100 on the already scaled radius; for example r = 0.25 gives
        ' 50. Chords start at the top and run clockwise, as in DisegnaCerchio. ne, ne_agg and
        ' ne_sup are DisegnaDXF's index, reserve counter and reserve size, updated in place.
        nfig = Math.Sqrt(memDXF(idxE).TextHeight) * 50 / 0.5
        ang = 0
        For i = 1 To nfig
            ne = ne + 1
            ne_agg = ne_agg + 1
            If ne_agg = ne_sup + 1 Then
                ne_agg = 1
                ReDim Preserve EntDis(ne + ne_sup - 1)
            End If
            EntDis(ne).Tipo = 1
            EntDis(ne).p.X = memDXF(idxE).Vert(0).X + memDXF(idxE).TextHeight * Math.Sin(ang)   'coordinate punto iniziale
            EntDis(ne).p.Y = memDXF(idxE).Vert(0).Y + memDXF(idxE).TextHeight * Math.Cos(ang)
            ang = ang + (2 * Math.PI) / nfig
            EntDis(ne).a.X = memDXF(idxE).Vert(0).X + memDXF(idxE).TextHeight * Math.Sin(ang)  'coordinate punto finale
            EntDis(ne).a.Y = memDXF(idxE).Vert(0).Y + memDXF(idxE).TextHeight * Math.Cos(ang)
        Next i
    End Sub

    'converte l'arco in una serie di tratti: angle e ang2 valgono 2π meno gli angoli DXF, l'arco va da angle a ang2 decrescendo
    Private Sub ArcoToLine(idxE As Integer, ByRef ne As Integer, ByRef ne_agg As Integer, ByRef ne_sup As Integer)
        Dim nfig As Int32
        Dim ang, apertura As Double
        Dim i As Int32

        ' The span runs from angle down to ang2, wrapped into (0, 2π]. Example: DXF 0° to 90°
        ' gives angle 2π, ang2 3π/2 and a span of π/2. With r = 0.25 that is CInt(12.5) = 12
        ' chords; at least 1 chord is always drawn.
        apertura = memDXF(idxE).angle - memDXF(idxE).ang2
        If apertura <= 0 Then apertura = apertura + 2 * Math.PI
        nfig = Math.Max(1, CInt(Math.Sqrt(memDXF(idxE).TextHeight) * 50 / 0.5 * apertura / (2 * Math.PI)))
        ang = memDXF(idxE).angle
        For i = 1 To nfig
            ne = ne + 1
            ne_agg = ne_agg + 1
            If ne_agg = ne_sup + 1 Then
                ne_agg = 1
                ReDim Preserve EntDis(ne + ne_sup - 1)
            End If
            EntDis(ne).Tipo = 1
            ' Cos for X and minus Sin for Y undo the 2π mirror, so ang = 2π is the point (cx + r,
            ' cy) and a decreasing ang moves counter-clockwise.
            EntDis(ne).p.X = memDXF(idxE).Vert(0).X + memDXF(idxE).TextHeight * Math.Cos(ang)
            EntDis(ne).p.Y = memDXF(idxE).Vert(0).Y - memDXF(idxE).TextHeight * Math.Sin(ang)
            ang = ang - apertura / nfig
            EntDis(ne).a.X = memDXF(idxE).Vert(0).X + memDXF(idxE).TextHeight * Math.Cos(ang)
            EntDis(ne).a.Y = memDXF(idxE).Vert(0).Y - memDXF(idxE).TextHeight * Math.Sin(ang)
        Next i
    End Sub

    ''' <summary>
    ''' Translates the form title and all controls in place through TradGlob.TraduciDaMemoria, then
    ''' walks the top-level ToolStrips and menu items.
    ''' </summary>
    Private Sub TraduciInterfaccia()  'per traduzioni dinamiche da memoria globale

        'Traduzione automatica della titlebar del form principale
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        'Traduzione automatica dei controlli standard  
        TraduciControlli(Me.Controls)

        'Traduzione automatica di Toolstrip e ToolstripManu
        If TypeOf Me Is Form Then
            For Each ctrl As Object In Me.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Recursive walk: Button, Label, CheckBox, RadioButton, TabPage and GroupBox get their Text
    ''' translated, ToolStrips get their items translated, and any control with children is entered.
    ''' </summary>
    Private Sub TraduciControlli(controls As System.Windows.Forms.Control.ControlCollection)
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
            End Select

            ' Attiva la ricorsione se il controllo ha figli
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Buttons and labels get their text and tooltip translated. Menu items and drop-down buttons
    ''' also have their sub-items walked.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recurses through nested menu levels, translating text and tooltip at each level.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' One parsed DXF entity. tipo is the entity kind (1 LINE, 3 POLYLINE, 5 CIRCLE, 8 ARC, 10
    ''' LWPOLYLINE), Vert holds points 0..Nvrt, and TextHeight carries a circle or arc radius.
    ''' </summary>
    Private Structure DXFElem
        Public tipo As Short
        Public flag As Short
        Public layer As String
        Public Vert() As co3D
        Public Nvrt As Integer
        Public Color As Short
        Public Text As String
        Public angle As Single
        Public TextHeight As Single
        Public TextAttrib As String
        Public ang2 As Single
        Public ZExtrusion As Short
        Public TipoLinea As Integer
        Public TextFont As String
    End Structure

    ''' <summary>
    ''' One saved pattern: id, name (empty once deleted), segment count NumL, and its vertices in
    ''' pairs starting at Vert(1).
    ''' </summary>
    Private Structure Simboli
        Public id As Short
        Public Nome As String
        Public NumL As Short
        Public Vert() As PointF
    End Structure

    ''' <summary>
    ''' One editor segment in real units, from p to a. Tipo 1 is drawn and selectable; 0 marks an
    ''' empty or deleted slot.
    ''' </summary>
    Private Structure Tratto
        Public Tipo As Short
        Public p As PointF
        Public a As PointF
    End Structure

    ''' <summary>
    ''' Point with double-precision coordinates, used while reading a DXF file.
    ''' </summary>
    Private Structure co3D
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

End Class
