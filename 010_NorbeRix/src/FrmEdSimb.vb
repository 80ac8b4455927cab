' Provides a line-only CAD editor for building point symbols inside a square drawing area from
' -0.5 to +0.5 real units, plus a selection mode that writes one chosen symbol to a temporary
' file. Mouse clicks and typed text both become command strings for InviaComando, which uses
' VarCmdP (active command) and VarCmdS (step) as a small state machine and passes coordinates to
' the drawing routines through EstraiCordinate and object snapping. The drawing lives in EntDis,
' and every edit first saves a snapshot of EntDis into a rotating stack of undo files in
' ThpTempDir. Symbols are kept in EntSimb, loaded from and saved to a catalogue in ThpResDir, and
' the drawing can also be filled from project files or ASCII DXF files that are recentred and
' scaled into the area. ThpTempDir, ThpResDir and TipoForm must be set before the form loads.
Imports System.IO
Imports System.Math
Imports System.Threading.Timer
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Language.Lingue.ModGlobalTranslate

''' <summary>
''' EntDis, EntSimb, memDXF and each symbol's Vert leave index 0 unused, so their loops run from 1
''' to GetUpperBound; only the DXF vertex arrays start at 0.
''' </summary>
Public Class FrmEdSimb

    Public Property ThpTempDir As String                                  'Directory dei file temporanei (undo e simbolo selezionato)
    Public Property ThpResDir As String                                   'Directory in cui sono salvate le risorse (es. simbptopt.cat)
    Public Property TipoForm As Short                                     'Se 0 - modifica simboli se 1 - selezione simbolo

    ''' <summary>
    ''' Writer for the newest undo file thedsimb1.tms; ReindirFileUndo opens it and MemEntDis closes
    ''' it after one snapshot, so it is open only between those two calls.
    ''' </summary>
    Private MemUndo As BinaryWriter
    ''' <summary>
    ''' Reader that AnnullaAzione opens on thedsimb1.tms and UndoAzione reads the snapshot from.
    ''' </summary>
    Private ReadUndo As BinaryReader

    ''' <summary>
    ''' Static layer holding the grid, the drawing and the origin marker, drawn by DisegnaGrafica
    ''' with the fast GDI settings.
    ''' </summary>
    Private BufferBitmapPic As Bitmap
    Private BufferGraphicPic As Graphics
    ''' <summary>
    ''' Overlay layer rebuilt on each mouse move: RefreshScreen copies the static layer into it,
    ''' then the crosshair, highlight, snap marker and rubber band are drawn on top before it is
    ''' copied to PicCAD.
    ''' </summary>
    Private BufferBitmapTemp As Bitmap
    Private BufferGraphicTemp As Graphics

    ''' <summary>
    ''' Current drawing. An entry with Tipo 1 is a drawn segment and Tipo 0 marks a deleted one,
    ''' which drawing, selection and symbol capture all skip.
    ''' </summary>
    Private EntDis() As Tratto                 'Array entità disegno
    ''' <summary>
    ''' Symbol library as read from the catalogue; a symbol whose Nome is empty counts as deleted
    ''' and is neither listed nor saved.
    ''' </summary>
    Private EntSimb() As Simboli               'Array elenco simboli

    ''' <summary>
    ''' Entities parsed from a DXF file; the array exists only during LoadDXF and is set to Nothing
    ''' when the import ends.
    ''' </summary>
    Private memDXF() As DXFElem               'File DXF in memoria
    ''' <summary>
    ''' Last filled slot of memDXF, advanced by WriteObj before each store.
    ''' </summary>
    Private DXFCount As Integer

    ''' <summary>
    ''' id of the symbol last loaded by LeggiSimbolo; ModificaSimbolo writes it back as the id and
    ''' uses it to exempt that symbol from the duplicate-name check.
    ''' </summary>
    Private idSimbAttivo As Short             'Simbolo corrente in uso per l'aggiunta in lista

    ''' <summary>
    ''' Insertion point saved with the symbol, in real units, and drawn as a red X.
    ''' </summary>
    Dim Origine As PointF                     'Origine del simbolo

    ''' <summary>
    ''' Last pixel column and row of PicCAD; FinY is the row where real Y equals MinY, which is how
    ''' the Y axis gets flipped.
    ''' </summary>
    Dim FinX, FinY As Short

    ''' <summary>
    ''' Pixels per real unit: with MinX = -0.5 the range -0.5 to +0.5 spans 500 pixels, so one grid
    ''' step of 10 pixels is 0.02 units.
    ''' </summary>
    Const FattScreen As Short = 500  'fattore di ingrandimento. Se 1 --> 1 metro corrisponde a 1 pixel
    ''' <summary>
    ''' Per-axis tolerance below which two coordinates count as equal; it is also the threshold for
    ''' parallel lines in intersection.
    ''' </summary>
    Const Teta As Single = 0.0001     'per confronto tra due punti

    ''' <summary>
    ''' Object snap switches, indexes 1 to 4 matching the snap modes in CoordByOsnap; index 0 is not
    ''' used.
    ''' </summary>
    Dim Osnap(4) As Boolean
    ''' <summary>
    ''' True when at least one of Osnap(1) to Osnap(4) is on, as set by ImpostaOsnap.
    ''' </summary>
    Dim SnapOggetto As Boolean
    ''' <summary>
    ''' Snap type found on the last mouse move, used to choose the marker drawn by
    ''' DisegnaSimboloSnap; 0 means no snap.
    ''' </summary>
    Dim ValTipoSnap As Short

    'Variabili globali per gestione dei comandi
    Dim StriCmd As String
    ''' <summary>
    ''' Real bounds of the view. Only MinX and MinY enter the coordinate conversions; the
    ''' constructor fixes all four to ±0.5.
    ''' </summary>
    Dim MaxX, MaxY, MinX, MinY As Single
    ''' <summary>
    ''' Active command keyword (linea, cerchio, cancella, origine), or empty when none;
    ''' CompletaComando dispatches on it.
    ''' </summary>
    Dim VarCmdP As String
    ''' <summary>
    ''' Step within the active command: 1 waits for the first point, 2 for the second, and 0 (the
    ''' start value) means no command, so coordinate text is refused.
    ''' </summary>
    Dim VarCmdS As Short
    ''' <summary>
    ''' First point given to the line or circle command, kept between steps for the rubber band and
    ''' for the perpendicular snap.
    ''' </summary>
    Dim P1Click, P2Click As PointF

    'Variabile per array di Striche
    Dim StrEstr() As String

    ''' <summary>
    ''' Set when the symbol list has changed in memory; BtnAnnulla asks for confirmation only while
    ''' it is True.
    ''' </summary>
    Dim Salva As Boolean

    ''' <summary>
    ''' Language code passed to every TradGlob.Traduci call, read once per form instance with ITA as
    ''' the default argument.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' Creates both layers at the size of PicCAD and sets the view to -0.5..+0.5 on both axes. The
    ''' overlay Graphics is created later by RefreshScreen, so nothing may draw on BufferGraphicTemp
    ''' before that first call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Translation runs right after InitializeComponent, so every control and its text already
        ' exist when they are replaced.
        Call TraduciInterfaccia()

        PicCAD.BackColor = Color.Black
        BufferBitmapPic = New Bitmap(PicCAD.Size.Width, PicCAD.Size.Height, PicCAD.CreateGraphics)
        BufferGraphicPic = Graphics.FromImage(BufferBitmapPic)
        SetGDIPerformance(BufferGraphicPic, 0)
        BufferGraphicPic.Clear(PicCAD.BackColor)
        BufferBitmapTemp = New Bitmap(PicCAD.Size.Width, PicCAD.Size.Height, PicCAD.CreateGraphics)
        If BufferBitmapPic IsNot Nothing Then
            BufferGraphicPic.DrawImage(BufferBitmapPic, 0, 0)
        End If

        ' Both arrays start with only the unused slot 0, so an empty drawing or library has upper
        ' bound 0.
        ReDim EntDis(0)
        ReDim EntSimb(0)

        FinX = CShort(PicCAD.Width - 1)
        FinY = CShort(PicCAD.Height - 1)
        ' These bounds make MinX * FattScreen and MinY * FattScreen equal -250, the pixel offset
        ' used by all four coordinate conversions.
        MaxX = 0.5
        MaxY = 0.5
        MinX = -0.5
        MinY = -0.5

        Salva = False
    End Sub

    ''' <summary>
    ''' A left click becomes the same "x,y" text a user could type, so clicks and the command line
    ''' share one path through InviaComando.
    ''' </summary>
    Private Sub PicCAD_MouseDown(sender As Object, e As MouseEventArgs) Handles PicCAD.MouseDown
        Dim CDSPointPre As PointF

        ' Comparing the button name as text matches only a plain left button; right and middle
        ' clicks do nothing.
        If e.Button.ToString = "Left" Then

            CDSPointPre.X = e.X
            CDSPointPre.Y = e.Y

            ' Grid snapping works on pixels before conversion, so the point lands on a multiple of
            ' 10 pixels, which is a multiple of 0.02 units counted from -0.5.
            If BtnGrid.Checked = True Then
                SnapToGrid(CDSPointPre.X, CDSPointPre.Y)
            End If

            ' ToString may use a comma as the decimal separator under the current culture, so
            ' commas become periods and EstraiCordinate can split on the single comma left; for
            ' example (0.1, -0.2) gives "0.1,-0.2".
            StriCmd = ScreenToRealX(CDSPointPre.X).ToString.Replace(",", ".") & "," & ScreenToRealY(CDSPointPre.Y).ToString.Replace(",", ".")

            ' Clicks are ignored until a command is active, which avoids the unknown-command
            ' message InviaComando would otherwise show.
            If VarCmdP <> "" Then
                If VarCmdS > 0 Then
                    InviaComando(StriCmd)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Redraws the overlay on each move: static layer, crosshair, coordinates, hovered-line
    ''' highlight, snap marker and rubber band, then copies it to the screen. Nothing is stored, so
    ''' the next move starts again from a clean copy.
    ''' </summary>
    Private Sub PicCAD_MouseMove(sender As Object, e As MouseEventArgs) Handles PicCAD.MouseMove
        Dim CDSPoint, RealPoint As PointF
        Dim ValSel As Short
        Dim CurPosX, CurPosY, BoxVal As Single

        ' RefreshScreen resets the overlay to the static layer; if it fails the move is skipped
        ' rather than drawn on a stale Graphics.
        If RefreshScreen() = False Then Exit Sub
        Dim Wht As Pen = New System.Drawing.Pen(Brushes.White)

        CDSPoint.X = e.X
        CDSPoint.Y = e.Y

        CurPosX = CDSPoint.X
        CurPosY = CDSPoint.Y

        ' The grid-snapped pixel is what the crosshair and coordinates show, while selection below
        ' uses the raw mouse pixel.
        If BtnGrid.Checked = True Then
            SnapToGrid(CurPosX, CurPosY)
            CDSPoint.Y = CurPosY
            CDSPoint.X = CurPosX
        End If

        RealPoint.X = ScreenToRealX(CDSPoint.X)
        RealPoint.Y = ScreenToRealY(CDSPoint.Y)

        'Disegno delle linee del cursore
        BufferGraphicTemp.DrawLine(Pens.Green, 0, CDSPoint.Y, FinX, CDSPoint.Y)
        BufferGraphicTemp.DrawLine(Pens.Red, CDSPoint.X, 0, CDSPoint.X, FinY)
        'Disegno delle coordinate
        LblCoord.Text = RealPoint.X.ToString.Trim & " ; " & RealPoint.Y.ToString.Trim

        ' ValSel receives the index of the first live segment within 6 pixels of the cursor, or 0
        ' when there is none.
        SelezioneCAD(e.X, e.Y, ValSel)
        If ValSel > 0 Then
            EvidenziaDin(ValSel)
            ' Passing ValSel in lets CoordByOsnap skip its own search and snap to the highlighted
            ' line; RealPoint is replaced by the snap point when one is found.
            If SnapOggetto = True Then
                CoordByOsnap(RealPoint.X, RealPoint.Y, ValSel, RealPoint, ValTipoSnap)                        'Estrae la coordinata con Snap agli oggetti
                If ValTipoSnap > 0 Then
                    ' The marker is shown only while a command that takes points for geometry or
                    ' the origin is active.
                    If SiSimboloOsnap() = True Then DisegnaSimboloSnap(ValTipoSnap, RealPoint.X, RealPoint.Y, BufferGraphicTemp)    'Disegna il simbolo Osnap
                End If

            Else
                ' With object snap off the type is cleared, so no earlier marker type remains.
                ValTipoSnap = 0
            End If
        End If

        ' Rubber band for step 2: a line from the first point, or a circle centred on it.
        Select Case VarCmdP
            Case "linea"
                If VarCmdS = 2 Then
                    BufferGraphicTemp.DrawLine(Wht, RealToScreenX(P1Click.X), RealToScreenY(P1Click.Y), RealToScreenX(RealPoint.X), RealToScreenY(RealPoint.Y))
                End If
            Case "cerchio"
                If VarCmdS = 2 Then
                    ' Radius in real units, e.g. first point (0,0) and cursor (0.3,0.4) give 0.5,
                    ' the largest radius still previewed; the ellipse box extends radius times
                    ' FattScreen pixels on each side of the centre.
                    BoxVal = CSng(Sqrt((P1Click.X - RealPoint.X) ^ 2 + (P1Click.Y - RealPoint.Y) ^ 2))
                    If BoxVal <= 0.5 Then
                        BufferGraphicTemp.DrawEllipse(Wht, RealToScreenX(P1Click.X) - BoxVal * FattScreen, RealToScreenY(P1Click.Y) - BoxVal * FattScreen, 2 * BoxVal * FattScreen, 2 * BoxVal * FattScreen)
                    End If
                End If
        End Select

        Wht.Dispose()

        ' The finished overlay goes to PicCAD in a single DrawImage, so the partly drawn layers
        ' never reach the screen.
        If BufferBitmapTemp IsNot Nothing Then
            Using GrPic As Graphics = PicCAD.CreateGraphics
                GrPic.DrawImage(BufferBitmapTemp, 0, 0)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Enter sends the trimmed command-line text, either a keyword or "x,y", and clears the box;
    ''' empty text is ignored.
    ''' </summary>
    Private Sub RigaComando_KeyUp(sender As Object, e As KeyEventArgs) Handles RigaComando.KeyUp
        Dim Azione As String

        If e.KeyCode = Keys.Enter Then
            Azione = RigaComando.Text.Trim
            If Azione.Length > 0 Then
                InviaComando(Azione)
                RigaComando.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sizes the form around its controls, switches to selection mode when TipoForm = 1, resets the
    ''' undo files and loads the library; ThpTempDir and ThpResDir must already be set.
    ''' </summary>
    Private Sub FrmEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim DiffSuppSx As Short
        Dim DiffSuppDx As Short

        Me.BackColor = GetColorTheme(1)

        ' Width and height taken by borders and title bar, added back so the client area ends just
        ' past BtnClose.
        DiffSuppSx = Me.Width - Me.ClientRectangle.Width
        DiffSuppDx = Me.Height - Me.ClientRectangle.Height

        Me.Width = BtnClose.Left + BtnClose.Width + DiffSuppSx + 6
        Me.Height = BtnClose.Top + BtnClose.Height + DiffSuppDx + 3
        ' Selection mode disables the command line, toolbar, symbol editing and import controls
        ' and shows BtnSeleziona in place of BtnClose.
        If TipoForm = 1 Then
            BtnClose.Visible = False
            BtnSeleziona.Visible = True
            Me.Text = TradGlob.Traduci("Seleziona simbolo", striLingua, "TabMsg")
            RigaComando.Enabled = False
            TbPulsanti.Enabled = False
            BtnAgg.Enabled = False
            BtnModif.Enabled = False
            BtnCanc.Enabled = False
            BtnImpTHP.Enabled = False
            BtnImpDXF.Enabled = False
            TxtNomeSimb.Enabled = False
        End If


        'Cancella eventuali file *.tms in cartella temp
        Call CancellaFileTemp()

        'Predispone file undo
        MemUndo = New BinaryWriter(File.Open(ThpTempDir & "\" & "thedsimb1.tms", FileMode.Create))
        ' The base undo file holds only a 0 flag, so undoing back to it restores nothing; each new
        ' snapshot pushes it one slot further and it marks the bottom of the undo stack.
        MemUndo.Write(CType(0, Short))
        MemUndo.Close()

        'Carica elenco simboli
        Call CaricaSimboli()

    End Sub

    ''' <summary>
    ''' Creates the overlay Graphics through RefreshScreen once the form is visible.
    ''' </summary>
    Private Sub FrmEdSimb_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Call RefreshScreen()
    End Sub

    ''' <summary>
    ''' Decorates the form around PicCAD: a 3-pixel black frame, the top and side bar images, an
    ''' icon near BtnClose and a gray line along the top edge.
    ''' </summary>
    Private Sub FrmEdit_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        'Cornice dell'area di disegno
        e.Graphics.FillRectangle(Brushes.Black, PicCAD.Left - 3, PicCAD.Top - 3, PicCAD.Width + 6, PicCAD.Height + 6)

        'Disegna barra superiore e laterale
        e.Graphics.DrawImage(My.Resources.barra_sup, PicCAD.Left, 0, PicCAD.Width, PicCAD.Top)
        e.Graphics.DrawImage(My.Resources.barra_lat, PicCAD.Left - 20, PicCAD.Top, 20, PicCAD.Height)

        e.Graphics.DrawImage(My.Resources.edit_simb_64, BtnClose.Left - 34, BtnImpDXF.Top + BtnImpDXF.Height + 45, 64, 64)

        Using myPen As System.Drawing.Pen = New System.Drawing.Pen(Drawing.Color.DarkGray, 1)
            e.Graphics.DrawLine(myPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    ''' <summary>
    ''' The toolbar buttons only send the same keywords a user can type, so all command behaviour
    ''' lives in InviaComando.
    ''' </summary>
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

    Private Sub BtnDefOrigine_Click(sender As Object, e As EventArgs) Handles BtnDefOrigine.Click
        InviaComando("origine")
    End Sub

    Private Sub BtnCentraOrig_Click(sender As Object, e As EventArgs) Handles BtnCentraOrig.Click
        InviaComando("centra")
    End Sub

    Private Sub BtnUndo_Click(sender As Object, e As EventArgs) Handles BtnUndo.Click
        InviaComando("annulla")
    End Sub

    ''' <summary>
    ''' The grid is drawn by DisegnaGrafica according to BtnGrid.Checked, so toggling it needs a
    ''' full redraw.
    ''' </summary>
    Private Sub BtnGrid_Click(sender As Object, e As EventArgs) Handles BtnGrid.Click
        DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Each of the four snap buttons rebuilds every Osnap flag from the current check states, so
    ''' the order of clicks does not matter.
    ''' </summary>
    Private Sub BtnSnap1_Click(sender As Object, e As EventArgs) Handles BtnSnap1.Click
        Call ImpostaOsnap()
    End Sub

    Private Sub BtnSnap2_Click(sender As Object, e As EventArgs) Handles BtnSnap2.Click
        Call ImpostaOsnap()
    End Sub

    Private Sub BtnSnap3_Click(sender As Object, e As EventArgs) Handles BtnSnap3.Click
        Call ImpostaOsnap()
    End Sub

    Private Sub BtnSnap4_Click(sender As Object, e As EventArgs) Handles BtnSnap4.Click
        Call ImpostaOsnap()
    End Sub

    ''' <summary>
    ''' BtnClose always rewrites the catalogue from EntSimb, whether or not Salva is set.
    ''' </summary>
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Call SalvaListaSimboli()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves without saving the list; confirmation is asked only when Salva shows unsaved changes,
    ''' and any simbpto.tmp in ThpTempDir is deleted before closing.
    ''' </summary>
    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        Dim risp As DialogResult
        If Salva = True Then
            risp = MessageBox.Show(TradGlob.Traduci("Chiudere la finestra senza aggiornare la lista dei simboli?", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        Else
            risp = DialogResult.Yes
        End If

        If risp = Windows.Forms.DialogResult.Yes Then
            If File.Exists(ThpTempDir & "\simbpto.tmp") Then File.Delete(ThpTempDir & "\simbpto.tmp")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Selecting a name replaces the drawing with that symbol; no undo snapshot is taken for this
    ''' switch.
    ''' </summary>
    Private Sub ListSimboli_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListSimboli.SelectedIndexChanged
        Dim NomeSimb As String
        If ListSimboli.SelectedItem Is Nothing Then Exit Sub
        NomeSimb = ListSimboli.SelectedItem.ToString
        Call LeggiSimbolo(IdxSimboloByNome(NomeSimb))
    End Sub

    Private Sub BtnAgg_Click(sender As Object, e As EventArgs) Handles BtnAgg.Click
        Call AggiungiSimbolo()
    End Sub

    Private Sub BtnModif_Click(sender As Object, e As EventArgs) Handles BtnModif.Click
        Call ModificaSimbolo()
    End Sub

    Private Sub BtnCanc_Click(sender As Object, e As EventArgs) Handles BtnCanc.Click
        Call CancellaSimbolo()
    End Sub

    ''' <summary>
    ''' Asks for a project file and imports its line entities into the drawing through
    ''' ImportaFileTHP.
    ''' </summary>
    Private Sub BtnImpTHP_Click(sender As Object, e As EventArgs) Handles BtnImpTHP.Click
        Dim myOpen As OpenFileDialog = New OpenFileDialog()
        Dim NomeFile As String

        myOpen.FileName = ""
        myOpen.Filter = TradGlob.Traduci("File progetto di ", striLingua, "TabMsg") & ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " (*.thp)|*.thp"
        myOpen.FilterIndex = 0
        If myOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NomeFile = myOpen.FileName
            Call ImportaFileTHP(NomeFile)
        End If
        myOpen.Dispose()

    End Sub

    ''' <summary>
    ''' Selection mode: writes the highlighted symbol to simbpto.tmp in ThpTempDir and closes;
    ''' nothing is written when no symbol is selected.
    ''' </summary>
    Private Sub BtnSeleziona_Click(sender As Object, e As EventArgs) Handles BtnSeleziona.Click
        Call SalvaSimboloSuDisco()
        Me.Close()
    End Sub

    Private Sub BtnImpDXF_Click(sender As Object, e As EventArgs) Handles BtnImpDXF.Click
        Call ImportaFileDXF()
    End Sub

    ''' <summary>
    ''' Quality 0 favours speed and is used for the static layer; 1 restores default settings and is
    ''' used for the overlay. Other values leave the Graphics unchanged.
    ''' </summary>
    Private Sub SetGDIPerformance(ByRef BufferGraphic As Graphics, ByVal Qualita As Short)
        Select Case Qualita
            Case 0          'Qualita  a basso livello
                BufferGraphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixel
                BufferGraphic.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                BufferGraphic.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
            Case 1          'Qualità ad alto livello
                BufferGraphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
                BufferGraphic.SmoothingMode = Drawing2D.SmoothingMode.Default
                BufferGraphic.CompositingQuality = Drawing2D.CompositingQuality.Default
        End Select
    End Sub

    ''' <summary>
    ''' Full redraw of the static layer: clear, optional grid, all live segments, origin marker,
    ''' then a copy to the screen. Every change to EntDis or Origine ends with a call to it.
    ''' </summary>
    Private Sub DisegnaGrafica(ByVal BufferGraphic As Graphics)
        Dim X, Y As Short
        Dim Whi As Pen = New System.Drawing.Pen(Brushes.White)

        BufferGraphic.Clear(PicCAD.BackColor)
        Whi.Width = 1


        ' Grid dots every 10 pixels from 0 to FattScreen on both axes, 51 by 51 dots, the same
        ' pitch SnapToGrid rounds to.
        If BtnGrid.Checked = True Then
            X = 0
            Do
                Y = 0
                Do
                    BufferGraphic.FillRectangle(Brushes.LightYellow, CType(X, Integer), CType(Y, Integer), 1, 1)
                    Y += 10
                Loop Until Y > FattScreen
                X += 10
            Loop Until X > FattScreen
        End If


        ' Only Tipo 1 is drawn; deleted entries (Tipo 0) stay in the array but are invisible.
        For X = 1 To EntDis.GetUpperBound(0)
            If EntDis(X).Tipo = 1 Then
                BufferGraphic.DrawLine(Whi, RealToScreenX(EntDis(X).p.X), RealToScreenY(EntDis(X).p.Y), RealToScreenX(EntDis(X).a.X), RealToScreenY(EntDis(X).a.Y))
            End If
        Next

        'Disegno origine
        Whi.Color = Drawing.Color.Red
        ' Origin marker: two diagonals 10 pixels across, centred on Origine.
        BufferGraphic.DrawLine(Whi, RealToScreenX(Origine.X) - 5, RealToScreenY(Origine.Y) - 5, RealToScreenX(Origine.X) + 5, RealToScreenY(Origine.Y) + 5)
        BufferGraphic.DrawLine(Whi, RealToScreenX(Origine.X) - 5, RealToScreenY(Origine.Y) + 5, RealToScreenX(Origine.X) + 5, RealToScreenY(Origine.Y) - 5)

        Whi.Dispose()

        If BufferBitmapPic IsNot Nothing Then
            Using GrPic As Graphics = PicCAD.CreateGraphics
                GrPic.DrawImage(BufferBitmapPic, 0, 0)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns False on any exception so callers skip drawing instead of using a Graphics that
    ''' could not be created.
    ''' </summary>
    Private Function RefreshScreen() As Boolean
        Dim Err As Exception

        Try
            ' The previous overlay Graphics is disposed before a new one is made on the same
            ' bitmap, so only one is alive at a time.
            If BufferGraphicTemp IsNot Nothing Then BufferGraphicTemp.Dispose()
            BufferGraphicTemp = Graphics.FromImage(BufferBitmapTemp)
            Call SetGDIPerformance(BufferGraphicTemp, 1)
            BufferGraphicTemp.DrawImage(BufferBitmapPic, 0, 0)
            Return True
        Catch Err
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rounds a pixel position to the nearest multiple of 10 with halves going up: 23 gives 20, 25
    ''' gives 30, -3 gives 0.
    ''' </summary>
    Private Sub SnapToGrid(ByRef X As Single, ByRef Y As Single)

        X = Int((X + 5.0) / 10) * 10
        Y = Int((Y + 5.0) / 10) * 10

    End Sub

    ''' <summary>
    ''' Real to pixel X is (x - MinX) * FattScreen, so with MinX = -0.5, x = 0.1 gives 300 and x =
    ''' -0.5 gives 0.
    ''' </summary>
    Private Function RealToScreenX(CoordX As Single) As Single
        Return (CoordX * FattScreen - MinX * FattScreen)
    End Function

    ''' <summary>
    ''' Real to pixel Y with the axis flipped, FinY - (y - MinY) * FattScreen: with FinY = 500, y =
    ''' 0.1 gives 200 and y = -0.5 gives 500.
    ''' </summary>
    Private Function RealToScreenY(CoordY As Single) As Single
        Return (FinY - (CoordY * FattScreen - MinY * FattScreen))
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenX: pixel 300 gives (300 - 250) / 500 = 0.1.
    ''' </summary>
    Private Function ScreenToRealX(CoordX As Single) As Single
        Return ((CoordX + MinX * FattScreen) / FattScreen)
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenY: with FinY = 500, pixel 200 gives (500 - 250 - 200) / 500 = 0.1.
    ''' </summary>
    Private Function ScreenToRealY(CoordY As Single) As Single
        Return ((FinY + MinY * FattScreen - CoordY) / FattScreen)
    End Function

    ''' <summary>
    ''' Line command: step 1 stores the start point, step 2 adds a segment and returns to step 1, so
    ''' each pair of points makes a separate segment rather than a chained polyline.
    ''' </summary>
    Private Sub DisegnaLinea(StriCmd As String)
        Dim CoordImp As PointF
        Dim ValTipoSnap As Short

        ' Invalid or out-of-range input leaves the step unchanged, so the user can simply enter
        ' the point again.
        If EstraiCordinate(StriCmd, CoordImp, ValTipoSnap) = False Then Exit Sub

        If VarCmdS = 1 Then
            P1Click = CoordImp
            VarCmdS = 2
            LblIstruz.Text = TradGlob.Traduci("X,Y fine linea", striLingua, "TabMsg")
        ElseIf VarCmdS = 2 Then
            'scartati elementi senza lunghezza
            If Abs(P1Click.X - CoordImp.X) < Teta And Abs(P1Click.Y - CoordImp.Y) < Teta Then Exit Sub
            'Predispone e memorizza file undo
            ReindirFileUndo()
            ' The undo order matters: ReindirFileUndo shifts the older files and opens a new
            ' writer, the flag 1 marks a real snapshot, and MemEntDis writes the state from before
            ' this change and closes the writer.
            MemUndo.Write(CType(1, Short))
            MemEntDis()

            Dim QuanEnt As Short

            ' The new segment takes the slot after the current upper bound; ReDim Preserve keeps
            ' all earlier entries.
            QuanEnt = EntDis.GetUpperBound(0) + 1
            ReDim Preserve EntDis(QuanEnt)
            EntDis(QuanEnt).Tipo = 1
            EntDis(QuanEnt).p = P1Click
            EntDis(QuanEnt).a = CoordImp
            Call DisegnaGrafica(BufferGraphicPic)
            VarCmdS = 1
            LblIstruz.Text = TradGlob.Traduci("X,Y inizio linea", striLingua, "TabMsg")
        End If
    End Sub

    ''' <summary>
    ''' Circle command: step 1 stores the centre, step 2 takes a point on the circle and stores the
    ''' circle as short straight segments, since EntDis holds only segments.
    ''' </summary>
    Private Sub DisegnaCerchio(StriCmd As String)
        Dim CoordImp As PointF
        Dim ValTipoSnap As Short
        Dim Raggio As Single
        Dim NumSegm, i, QuanEnt As Short

        If EstraiCordinate(StriCmd, CoordImp, ValTipoSnap) = False Then Exit Sub

        If VarCmdS = 1 Then
            P1Click = CoordImp
            VarCmdS = 2
            LblIstruz.Text = TradGlob.Traduci("X,Y fine raggio", striLingua, "TabMsg")
        ElseIf VarCmdS = 2 Then
            'scartati elementi senza lunghezza
            If Abs(P1Click.X - CoordImp.X) < Teta And Abs(P1Click.Y - CoordImp.Y) < Teta Then Exit Sub

            ' Radius is the distance from the centre to the clicked point.
            Raggio = Math.Sqrt((P1Click.X - CoordImp.X) ^ 2 + (P1Click.Y - CoordImp.Y) ^ 2)
            ' The whole circle must fit the drawing area; e.g. centre (0.3, 0) with radius 0.25
            ' reaches 0.55 and is refused, leaving step 2 active for another point.
            If P1Click.X + Raggio > 0.5 Or P1Click.X - Raggio < -0.5 Or P1Click.Y + Raggio > 0.5 Or P1Click.Y - Raggio < -0.5 Then
                MessageBox.Show(TradGlob.Traduci("Raggio troppo elevato. Selezionare un altro punto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            'Predispone e memorizza file undo
            ReindirFileUndo()
            MemUndo.Write(CType(1, Short))
            MemEntDis()

            'Calcolo dei segmenti su cui costruire il cerchio = 50 segmenti per 0.5 m
            NumSegm = CType(Math.Sqrt((Raggio)) * 50 / 0.5, Short)
            Dim Angolo As Single = 0
            ' Sin gives X and Cos gives Y, so the first point is straight above the centre and the
            ' segments run clockwise; each end point is the next start point, closing the ring
            ' after NumSegm steps.
            For i = 1 To NumSegm
                QuanEnt = EntDis.GetUpperBound(0) + 1
                ReDim Preserve EntDis(QuanEnt)
                EntDis(QuanEnt).Tipo = 1
                EntDis(QuanEnt).p.X = P1Click.X + Raggio * Math.Sin(Angolo)
                EntDis(QuanEnt).p.Y = P1Click.Y + Raggio * Math.Cos(Angolo)
                Angolo = Angolo + (2 * Math.PI) / NumSegm
                EntDis(QuanEnt).a.X = P1Click.X + Raggio * Math.Sin(Angolo)
                EntDis(QuanEnt).a.Y = P1Click.Y + Raggio * Math.Cos(Angolo)
            Next

            Call DisegnaGrafica(BufferGraphicPic)
            VarCmdS = 1
            LblIstruz.Text = TradGlob.Traduci("X,Y centro cerchio", striLingua, "TabMsg")

        End If
    End Sub

    ''' <summary>
    ''' Origin command: each valid point moves Origine there, and the command stays at step 1 so
    ''' further clicks keep moving it.
    ''' </summary>
    Private Sub ImpostaOrigine(StriCmd As String)
        Dim CoordImp As PointF
        Dim ValTipoSnap As Short

        If EstraiCordinate(StriCmd, CoordImp, ValTipoSnap) = False Then Exit Sub

        If VarCmdS = 1 Then
            Origine = CoordImp
            DisegnaGrafica(BufferGraphicPic)
        End If

    End Sub

    ''' <summary>
    ''' Delete command: finds the first live segment within 6 pixels of the point and marks it Tipo
    ''' 0 instead of removing it, so the indices of other entries do not change.
    ''' </summary>
    Private Sub CancellaDisegno(StriCmd As String)
        Dim ValoreSelCAD As Short
        Dim CR_P1 As PointF
        Dim ValTipoSnap As Short

        If EstraiCordinate(StriCmd, CR_P1, ValTipoSnap) = False Then Exit Sub

        If VarCmdS = 1 Then
            ' SelezioneCAD works in pixels, so the real point is converted back to screen
            ' coordinates first.
            SelezioneCAD(RealToScreenX(CR_P1.X), RealToScreenY(CR_P1.Y), ValoreSelCAD)
            If ValoreSelCAD > 0 Then
                'Predispone e memorizza file undo
                ReindirFileUndo()
                MemUndo.Write(CType(1, Short))
                MemEntDis()

                EntDis(ValoreSelCAD).Tipo = 0
                Call DisegnaGrafica(BufferGraphicPic)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves an undo snapshot, then empties EntDis down to its unused slot 0; Origine is left where
    ''' it was.
    ''' </summary>
    Private Sub CancellaTutto()
        'Predispone e memorizza file undo
        ReindirFileUndo()
        MemUndo.Write(CType(1, Short))
        MemEntDis()

        ReDim EntDis(0)
        Call DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Dispatches one input: a keyword starts a command or runs an immediate action, and any other
    ''' text is treated as coordinates for the active command. Immediate actions (annulla,
    ''' canctutto, centra) leave VarCmdP and VarCmdS as they were, so the current command carries on
    ''' afterwards.
    ''' </summary>
    Private Sub InviaComando(StriCmd As String)

        Select Case StriCmd
            Case "linea"
                'StriCmd può significare: inizio comando oppure coordinata per poligonale o segnalazione errore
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
            ' Undo replaces EntDis from the newest snapshot, so the drawing is rebuilt right
            ' after.
            Case "annulla"
                Call AnnullaAzione()
                Call DisegnaGrafica(BufferGraphicPic)
            Case "canctutto"
                ' si vuole cancellare tutto e memorizzare cancellazione in memUndo
                Call CancellaTutto()
            Case "origine"
                VarCmdP = StriCmd
                LblIstruz.Text = TradGlob.Traduci("X,Y origine simbolo", striLingua, "TabMsg")
                VarCmdS = 1
            Case "centra"
                Call CentraOrigine()
                Call DisegnaGrafica(BufferGraphicPic)

            ' Keywords match exactly and case-sensitively; any other text, a mistyped keyword
            ' included, reaches the coordinate path.
            Case Else
                'Comando provvisto di coordinate
                If VarCmdS > 0 Then
                    Call CompletaComando(StriCmd)
                Else

                    MessageBox.Show(TradGlob.Traduci("Comando non conosciuto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Routes coordinate text to the handler of the active command; an unrecognised VarCmdP does
    ''' nothing.
    ''' </summary>
    Private Sub CompletaComando(StriCmd As String)
        Select Case VarCmdP
            Case "linea"
                Call DisegnaLinea(StriCmd)
            Case "cerchio"
                Call DisegnaCerchio(StriCmd)
            Case "cancella"
                Call CancellaDisegno(StriCmd)
            Case "origine"
                Call ImpostaOrigine(StriCmd)
        End Select
    End Sub

    ''' <summary>
    ''' Parses "x,y" into real coordinates, applies object snap when active and checks both axes
    ''' against -0.5..+0.5. Returns False after showing a message for text without a comma or for a
    ''' point outside the area; ValTipoSnap receives the snap type applied.
    ''' </summary>
    Private Function EstraiCordinate(StriCmd As String, ByRef CoordImp As PointF, ByRef ValTipoSnap As Short) As Boolean
        Dim ValSnap As Short

        ' StriCmd must contain a comma. Text without one is refused as an unknown command. Val
        ' reads only a leading number with a period decimal, so "0.1,0.2" gives (0.1,
        ' 0.2).
        If StriCmd.IndexOf(",") < 0 Then
            MessageBox.Show(TradGlob.Traduci("Comando non conosciuto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        CoordImp.X = Val(StriCmd.Substring(0, StriCmd.IndexOf(",")))
        CoordImp.Y = Val(StriCmd.Substring(StriCmd.IndexOf(",") + 1))

        ' ValSnap is 0, so CoordByOsnap searches for a line around the typed point itself;
        ' snapping runs before the range check, so a snapped point must also lie inside the area.
        If SnapOggetto = True And SiSimboloOsnap() = True Then CoordByOsnap(CoordImp.X, CoordImp.Y, ValSnap, CoordImp, ValTipoSnap)     'Estrae la coordinata con Snap agli oggetti

        'Controllo valori esterni all'intervallo -0.5 e +0.5
        If CoordImp.X < -0.5 Or CoordImp.X > 0.5 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra -0,5 e +0,5", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If CoordImp.Y < -0.5 Or CoordImp.Y > 0.5 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra -0,5 e +0,5", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Hit test: returns in Snap_i the index of the first live segment passing within 6 pixels of
    ''' the screen point, or 0. Each segment is sampled at points 11 pixels (0.022 units) apart, and
    ''' a sample inside the 12-pixel square around the point counts as a hit.
    ''' </summary>
    Private Sub SelezioneCAD(cdsx As Single, cdsy As Single, ByRef Snap_i As Short)
        Dim i As Short
        Dim x, y As Double
        Dim tolleranza As Short = 6
        Dim ycv_min, ycv_max, xc_dx, xc_sx As Double

        Snap_i = 0

        ' Screen Y grows downward, so ycv_min, taken from the upper pixel, is the larger real Y
        ' and ycv_max the smaller, which is why the test below reads y <= ycv_min and y >=
        ' ycv_max.
        ycv_min = ScreenToRealY(cdsy - tolleranza)
        ycv_max = ScreenToRealY(cdsy + tolleranza)
        xc_dx = ScreenToRealX(cdsx + tolleranza)
        xc_sx = ScreenToRealX(cdsx - tolleranza)

        For i = 1 To EntDis.GetUpperBound(0)
            Select Case EntDis(i).Tipo
                Case 1
                    Dim dx, dy, dist, az, inc, deltaudx, deltavdy As Double
                    'Primo punto della linea
                    dx = (EntDis(i).a.X - EntDis(i).p.X)
                    dy = (EntDis(i).a.Y - EntDis(i).p.Y)
                    ' Length plus 11/1000 = 0.011 units, so sampling runs slightly past the end
                    ' point and a line ending just short of the square can still be hit.
                    dist = Math.Sqrt(dx * dx + dy * dy) + (tolleranza * 2 - 1) / FattScreen / 2
                    'Determinazione delle coordinate per la discretizzazione della linea
                    Call Azimut(dx, dy, az)
                    deltaudx = Math.Sin(az)
                    deltavdy = Math.Cos(az)
                    ' Step (2 * 6 - 1) / 500 = 0.022 units; a 0.1-unit line (length 0.111 with the
                    ' margin) is sampled at 0, 0.022, 0.044, 0.066, 0.088 and 0.110, six points.
                    For inc = 0 To dist Step (tolleranza * 2 - 1) / FattScreen
                        x = EntDis(i).p.X + inc * deltaudx
                        y = EntDis(i).p.Y + inc * deltavdy
                        'Test punti sul tratto
                        If y <= ycv_min And y >= ycv_max And x <= xc_dx And x >= xc_sx Then
                            Snap_i = i
                            Exit Sub
                        End If
                    Next inc
            End Select
        Next i

    End Sub

    ''' <summary>
    ''' Direction of (dx, dy) measured clockwise from +Y, in radians within [0, 2π): (1,1) gives
    ''' π/4, (1,-1) gives 3π/4, (-1,-1) gives 5π/4, (-1,1) gives 7π/4, and a zero vector gives 0.
    ''' </summary>
    Private Sub Azimut(ByVal dx As Double, ByVal dy As Double, ByRef az As Double)
        'Calcola l'angolo a partire dal Nord Geografico da una Visione TOP in senso orario
        If dy = 0 Then
            If dx > 0 Then
                az = Math.PI / 2
            End If
            If dx < 0 Then
                az = 3 * Math.PI / 2
            End If
            If dx = 0 Then
                az = 0
                Exit Sub
            End If
        Else
            ' Atan covers only -π/2..π/2, so a negative dy adds π and a remaining negative result
            ' wraps by 2π.
            az = Math.Atan(dx / dy)
            If dy < 0 Then
                az = az + Math.PI
            End If
            If az < 0 Then
                az = az + 2 * Math.PI
            End If
        End If

    End Sub

    ''' <summary>
    ''' Marks the hovered segment on the overlay by drawing over it with a 3-pixel dotted pen in the
    ''' background colour, which breaks the white line into dashes.
    ''' </summary>
    Private Sub EvidenziaDin(Snap_i As Short)
        Dim Evid As Pen = New System.Drawing.Pen(PicCAD.BackColor)

        Evid.Width = 3
        Evid.DashStyle = Drawing2D.DashStyle.Dot

        Select Case EntDis(Snap_i).Tipo
            Case 1
                BufferGraphicTemp.DrawLine(Evid, RealToScreenX(EntDis(Snap_i).p.X), RealToScreenY(EntDis(Snap_i).p.Y), RealToScreenX(EntDis(Snap_i).a.X), RealToScreenY(EntDis(Snap_i).a.Y))
        End Select

        Evid.Dispose()
    End Sub

    ''' <summary>
    ''' Object snap: collects one candidate per active mode (end, midpoint, intersection,
    ''' perpendicular) around the real point and returns in CSnap the candidate nearest that point,
    ''' with its entity in Snap_i and its mode in ValTipoSnap. A non-zero Snap_i on entry is used as
    ''' the entity; otherwise SelezioneCAD looks for one. With no candidate CSnap is left unchanged
    ''' and ValTipoSnap is 0.
    ''' </summary>
    Private Sub CoordByOsnap(coordImpX As Single, coordImpY As Single, ByRef Snap_i As Integer, ByRef CSnap As PointF, ByRef ValTipoSnap As Short)
        '-----------------------------------------------------------------------------
        '* FUNZIONE PER IL CALCOLO DELLE COORDINATE CON SNAP *
        'Modalità SNAP: 0 = No snap
        '               1 = Snap alle estremità
        '               2 = Snap al punto medio
        '               3 = Snap sull'intersezione tra due entità
        '               4 = Perpendicolare
        '-----------------------------------------------------------------------------
        Dim DeltaX1, MinDeltaX As Single
        Dim DeltaY1, MinDeltaY As Single
        Dim SnapX, SnapY As Single          'Coordinate intersezione
        Dim S As Short
        Dim SnapI1 As Integer               'Variabile per la selezione delle entità
        Dim SnapI2 As Integer               'Variabile per la selezione delle entità
        Dim TipoLinea1, TipoLinea2 As Short 'Tipi linea per entità di selezione
        ' Only slots 1 to 3 are used: slot 1 holds the input point, and the X fields of slots 2
        ' and 3 hold the distances to the two ends.
        Dim ManagerPunti(10) As PointF      'ricavato da coordImp o da intersezione di rette
        Dim xint, yint As Single
        Dim CurPosX, CurPosY As Single
        Dim Index As Short
        Dim xppr, yppr As Double

        Dim arrPonti() As PointF
        Dim arrSnap() As Integer
        Dim arrTipiSnap() As Short

        ManagerPunti(1).X = coordImpX     'prima coordinata x
        ManagerPunti(1).Y = coordImpY     'prima coordinata y

        ' Selection works in pixels, so the real point is converted once here for every mode.
        CurPosX = RealToScreenX(coordImpX)
        CurPosY = RealToScreenY(coordImpY)

        Index = 0

        ReDim arrPonti(0)
        ReDim arrSnap(0)
        ReDim arrTipiSnap(0)
        ValTipoSnap = 0

        '---------------------------------------------------------------------------------
        '* SNAP ENDPOINT
        '---------------------------------------------------------------------------------
        If Osnap(1) = True Then
            If Snap_i = 0 Then SelezioneCAD(CurPosX, CurPosY, Snap_i)                      ' seleziono punto snap su CAD
            If Snap_i > 0 Then                                                  'entità selezionata e snap selezionato
                Select Case EntDis(Snap_i).Tipo
                    Case 1
                        ' Distances from the input point to p and to a; the nearer end becomes the
                        ' candidate, and a wins when they are equal.
                        ManagerPunti(2).X = Sqrt((ManagerPunti(1).X - EntDis(Snap_i).p.X) ^ 2 + (ManagerPunti(1).Y - EntDis(Snap_i).p.Y) ^ 2)
                        ManagerPunti(3).X = Sqrt((ManagerPunti(1).X - EntDis(Snap_i).a.X) ^ 2 + (ManagerPunti(1).Y - EntDis(Snap_i).a.Y) ^ 2)

                        If ManagerPunti(2).X >= ManagerPunti(3).X Then
                            Index += 1
                            ReDim Preserve arrPonti(Index)
                            ReDim Preserve arrSnap(Index)
                            ReDim Preserve arrTipiSnap(Index)
                            arrTipiSnap(Index) = 1
                            arrPonti(Index) = EntDis(Snap_i).a
                            arrSnap(Index) = Snap_i
                        Else
                            Index += 1
                            ReDim Preserve arrPonti(Index)
                            ReDim Preserve arrSnap(Index)
                            ReDim Preserve arrTipiSnap(Index)
                            arrTipiSnap(Index) = 1
                            arrPonti(Index) = EntDis(Snap_i).p
                            arrSnap(Index) = Snap_i
                        End If
                End Select
            End If
        End If

        '---------------------------------------------------------------------------------
        '* SNAP MIDPOINT
        '---------------------------------------------------------------------------------
        If Osnap(2) = True Then
            If Snap_i = 0 Then SelezioneCAD(CurPosX, CurPosY, Snap_i)                      ' seleziono punto snap su CAD
            If Snap_i > 0 Then
                Select Case EntDis(Snap_i).Tipo
                    Case 1
                        ' Midpoint candidate is the average of the two ends, e.g. (0,0)-(0.2,0.1)
                        ' gives (0.1, 0.05).
                        Index += 1
                        ReDim Preserve arrPonti(Index)
                        ReDim Preserve arrSnap(Index)
                        ReDim Preserve arrTipiSnap(Index)
                        arrTipiSnap(Index) = 2
                        arrPonti(Index).X = (EntDis(Snap_i).p.X + EntDis(Snap_i).a.X) / 2
                        arrPonti(Index).Y = (EntDis(Snap_i).p.Y + EntDis(Snap_i).a.Y) / 2
                        arrSnap(Index) = Snap_i
                End Select
            End If
        End If

        '---------------------------------------------------------------------------------
        '* SNAP INTERSEZIONE TRA DUE ENTITA'
        '---------------------------------------------------------------------------------
        If Osnap(3) = True Then
            If Snap_i = 0 Then SelezioneCAD(CurPosX, CurPosY, Snap_i)                      '** seleziono punto snap su CAD
            If Snap_i > 0 Then
                ' To find a second line under the cursor, the first one is hidden by setting its
                ' Tipo to 0 during the second search; every branch below writes TipoLinea1 back,
                ' so the drawing is unchanged on exit.
                SnapI1 = Snap_i
                Snap_i = 0
                TipoLinea1 = EntDis(SnapI1).Tipo
                EntDis(SnapI1).Tipo = 0
                SelezioneCAD(CurPosX, CurPosY, Snap_i)
                If Snap_i > 0 Then
                    SnapI2 = Snap_i
                    TipoLinea2 = EntDis(SnapI2).Tipo
                    If TipoLinea1 = 1 And TipoLinea2 = 1 Then
                        ' Intersection of the two infinite lines through the segments, so the
                        ' point may lie outside either segment.
                        intersection(EntDis(SnapI2).p.X, EntDis(SnapI2).p.Y, EntDis(SnapI2).a.X, EntDis(SnapI2).a.Y,
                                        EntDis(SnapI1).p.X, EntDis(SnapI1).p.Y, EntDis(SnapI1).a.X, EntDis(SnapI1).a.Y,
                                            SnapX, SnapY)
                        ' intersection returns (0,0) for parallel lines, so (0,0) is treated here
                        ' as no intersection.
                        If SnapX = 0 And SnapY = 0 Then     'Coordinata errata, esci alla fine
                            EntDis(SnapI1).Tipo = TipoLinea1        'Riscrivo il vero tipo linea
                            Snap_i = 0
                        Else
                            EntDis(SnapI1).Tipo = TipoLinea1        'Riscrivo il vero tipo linea
                            Index += 1
                            ReDim Preserve arrPonti(Index)
                            ReDim Preserve arrSnap(Index)
                            ReDim Preserve arrTipiSnap(Index)
                            arrTipiSnap(Index) = 3

                            arrPonti(Index).X = SnapX
                            arrPonti(Index).Y = SnapY
                            arrSnap(Index) = Snap_i
                        End If
                    Else
                        Snap_i = 0
                        EntDis(SnapI1).Tipo = TipoLinea1       'Riscrivo il vero tipo linea
                    End If
                Else
                    Snap_i = 0
                    EntDis(SnapI1).Tipo = TipoLinea1       'Riscrivo il vero tipo linea
                End If
            End If
        End If

        '---------------------------------------------------------------------------------
        '* SNAP PERPENDICOLARE
        '---------------------------------------------------------------------------------
        If Osnap(4) = True Then
            ' The perpendicular snap needs the first point of a line in progress, so it applies
            ' only while the line command is at step 2.
            If OsnapAttivo() = True Then

                'determino posizione cursore
                If Snap_i = 0 Then SelezioneCAD(CurPosX, CurPosY, Snap_i)                                    'cerco oggetto
                If Snap_i > 0 Then
                    If EntDis(Snap_i).Tipo = 1 Then
                        ' Foot of the perpendicular dropped from the line's first point P1Click
                        ' onto the hovered line.
                        Call ProiectionPointOnLine(EntDis(Snap_i).p.X, EntDis(Snap_i).p.Y, EntDis(Snap_i).a.X, EntDis(Snap_i).a.Y, P1Click.X, P1Click.Y, xppr, yppr)
                        yint = CSng(yppr)
                        xint = CSng(xppr)
                        Index += 1
                        ReDim Preserve arrPonti(Index)
                        ReDim Preserve arrSnap(Index)
                        ReDim Preserve arrTipiSnap(Index)
                        arrTipiSnap(Index) = 4
                        arrPonti(Index).X = xint
                        arrPonti(Index).Y = yint
                        arrSnap(Index) = Snap_i
                    End If
                End If
            Else
                xint = 0
                yint = 0
                Snap_i = 0
            End If
        End If

        '---------------------------------------------------------------------------------

        If Index = 0 Then
            ValTipoSnap = 0
            Exit Sub
        End If
        ' With several candidates the one nearest the input point wins, and ties keep the earlier
        ' mode in the order end, midpoint, intersection, perpendicular. Example: input (0,0) with
        ' an end at (0.1,0) and a midpoint at (0.05,0) selects the midpoint.
        If Index = 1 Then
            CSnap = arrPonti(1)
            Snap_i = arrSnap(1)
            ValTipoSnap = arrTipiSnap(1)
        ElseIf Index > 1 Then
            CSnap = arrPonti(1)
            Snap_i = arrSnap(1)
            ValTipoSnap = arrTipiSnap(1)
            DeltaX1 = ManagerPunti(1).X - arrPonti(1).X
            DeltaY1 = ManagerPunti(1).Y - arrPonti(1).Y
            MinDeltaX = Sqrt(DeltaX1 * DeltaX1 + DeltaY1 * DeltaY1)
            For S = 2 To Index
                DeltaX1 = ManagerPunti(1).X - arrPonti(S).X
                DeltaY1 = ManagerPunti(1).Y - arrPonti(S).Y
                MinDeltaY = Sqrt(DeltaX1 * DeltaX1 + DeltaY1 * DeltaY1)

                If MinDeltaY < MinDeltaX Then
                    CSnap = arrPonti(S)
                    Snap_i = arrSnap(S)
                    ValTipoSnap = arrTipiSnap(S)
                    MinDeltaX = MinDeltaY
                End If
            Next
        End If

        Erase arrPonti
        Erase arrSnap
        Erase arrTipiSnap
    End Sub

    ''' <summary>
    ''' Intersection of the infinite line through points 1 and 2 with the one through points 3 and
    ''' 4, in determinant form; if |denom| &lt; Teta the lines count as parallel and (0,0) is
    ''' returned. Example: (0,0)-(1,1) with (0,1)-(1,0) gives denom 2 and the point (0.5, 0.5).
    ''' </summary>
    Private Sub intersection(xp1 As Single, yp1 As Single, xp2 As Single, yp2 As Single, xp3 As Single, yp3 As Single, xp4 As Single, yp4 As Single, ByRef Xint As Single, ByRef Yint As Single)

        Dim denom As Single

        denom = (yp2 - yp1) * (xp4 - xp3) - (yp4 - yp3) * (xp2 - xp1)
        If Abs(denom) < Teta Then
            'Linee parallele
            Xint = 0
            Yint = 0
            Exit Sub
        End If
        Yint = ((yp2 - yp1) * (yp3 * xp4 - yp4 * xp3) - (yp4 - yp3) * (yp1 * xp2 - yp2 * xp1)) / denom
        Xint = ((xp2 - xp1) * (yp3 * xp4 - yp4 * xp3) - (xp4 - xp3) * (yp1 * xp2 - yp2 * xp1)) / denom

    End Sub

    ''' <summary>
    ''' Foot of the perpendicular from (xpp, ypp) onto the line through points 1 and 2: a second
    ''' point 100 units away along the line's direction turned by 90° defines the perpendicular, and
    ''' intersection finds where it meets the line.
    ''' </summary>
    Private Sub ProiectionPointOnLine(xp1 As Double, yp1 As Double, xp2 As Double, yp2 As Double, xpp As Double, ypp As Double, ByRef Xint As Double, ByRef Yint As Double)
        Dim dx As Double, dy As Double
        Dim xpr, ypr As Double
        Dim theta As Double

        dx = xp2 - xp1
        dy = yp2 - yp1

        Call Azimut(dx, dy, theta)

        theta = theta + (Math.PI / 2) 'perpendicular

        xpr = xpp + (100 * Math.Sin(theta))
        ypr = ypp + (100 * Math.Cos(theta))

        intersection(xp1, yp1, xp2, yp2, xpp, ypp, xpr, ypr, Xint, Yint)

    End Sub

    ''' <summary>
    ''' Snapped input and snap markers apply only to commands that place geometry or the origin; the
    ''' delete command works on the raw point.
    ''' </summary>
    Private Function SiSimboloOsnap() As Boolean

        If VarCmdP = "linea" Or VarCmdP = "cerchio" Or VarCmdP = "origine" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only while a line has its first point, the one case in which the perpendicular snap has
    ''' a point to project.
    ''' </summary>
    Private Function OsnapAttivo() As Boolean
        If VarCmdP = "linea" And VarCmdS = 2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Each marker is about 12 pixels across and centred on the point converted to pixels, with the
    ''' translated label 12 pixels to the right and 18 pixels above. Types other than 1 to 4 draw
    ''' nothing; the font and pen are created for each call and disposed at the end.
    ''' </summary>
    Private Sub DisegnaSimboloSnap(TipoSnap As Short, CurPosX As Single, CurPosY As Single, BufferGr As Graphics)
        Dim FontBox As Font = New Font("Arial", 9)
        Dim SnapSmb As Pen

        SnapSmb = New System.Drawing.Pen(Drawing.Color.Orange)
        SnapSmb.Width = 2
        SnapSmb.DashStyle = Drawing2D.DashStyle.Solid

        Select Case TipoSnap

            Case 1      'Tipo 1 = Snap agli estremi --> Disegna quadrato
                BufferGr.DrawRectangle(SnapSmb, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) - 6.0F, 12, 12)
                BufferGr.DrawString(TradGlob.Traduci("Estremi", striLingua, "TabMsg"), FontBox, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18.0)
            Case 2      'Tipo 2 = Snap al punto medio --> Disegna triangolo
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX), CInt(RealToScreenY(CurPosY) - 6.0), CInt(RealToScreenX(CurPosX) + 6.0), CInt(RealToScreenY(CurPosY) + 6.0))
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX) + 6.0F, RealToScreenY(CurPosY) + 6.0F, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) + 6.0F)
                BufferGr.DrawLine(SnapSmb, CInt(RealToScreenX(CurPosX) - 6.0), CInt(RealToScreenY(CurPosY) + 6.0), RealToScreenX(CurPosX), CInt(RealToScreenY(CurPosY) - 6.0))
                BufferGr.DrawString(TradGlob.Traduci("Medio", striLingua, "TabMsg"), FontBox, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18.0)
            Case 3      'Tipo 3 = Snap all'intersezione --> Disegna una X (croce inclinata)
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) - 6.0F, RealToScreenX(CurPosX) + 6.0F, RealToScreenY(CurPosY) + 6.0F)
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) + 6.0F, RealToScreenX(CurPosX) + 6.0F, RealToScreenY(CurPosY) - 6.0F)
                BufferGr.DrawString(TradGlob.Traduci("Intersezione", striLingua, "TabMsg"), FontBox, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18.0)
            Case 4      'Tipo 4 = Snap perpendicolare -->  Disegna simbolo di perpendicolarità
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) - 6.0F, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) + 6.0F)
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY) + 6.0F, RealToScreenX(CurPosX) + 6.0F, RealToScreenY(CurPosY) + 6.0F)
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX) - 6.0F, RealToScreenY(CurPosY), RealToScreenX(CurPosX), RealToScreenY(CurPosY))
                BufferGr.DrawLine(SnapSmb, RealToScreenX(CurPosX), RealToScreenY(CurPosY), RealToScreenX(CurPosX), RealToScreenY(CurPosY) + 6.0F)
                BufferGr.DrawString(TradGlob.Traduci("Perpendicolare", striLingua, "TabMsg"), FontBox, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18.0)
        End Select

        FontBox.Dispose()
        SnapSmb.Dispose()

    End Sub

    ''' <summary>
    ''' Copies the four toolbar check states into Osnap(1) to Osnap(4) and derives SnapOggetto,
    ''' which the mouse and coordinate handlers test before any snapping.
    ''' </summary>
    Private Sub ImpostaOsnap()

        If BtnSnap1.Checked = True Then
            Osnap(1) = True
        Else
            Osnap(1) = False
        End If
        If BtnSnap2.Checked = True Then
            Osnap(2) = True
        Else
            Osnap(2) = False
        End If
        If BtnSnap3.Checked = True Then
            Osnap(3) = True
        Else
            Osnap(3) = False
        End If
        If BtnSnap4.Checked = True Then
            Osnap(4) = True
        Else
            Osnap(4) = False
        End If

        If Osnap(1) = False And Osnap(2) = False And Osnap(3) = False And Osnap(4) = False Then
            SnapOggetto = False
        Else
            SnapOggetto = True
        End If

    End Sub

    ''' <summary>
    ''' Splits StriTot on the whole string cr, stores the pieces in StrEstr and returns their count.
    ''' Split returns at least one piece, so an empty line gives 1, and a line ending with the
    ''' separator gives an empty last piece that callers allow for.
    ''' </summary>
    Private Function estrai(cr As String, StriTot As String) As Short
        Dim num As Short
        Dim Delimit(0) As String

        Delimit(0) = cr
        StrEstr = StriTot.Split(Delimit, StringSplitOptions.None)
        Try
            num = StrEstr.GetUpperBound(0) + 1

        Catch ex As Exception
            num = 0
        End Try

        Return num
    End Function

    ''' <summary>
    ''' Deletes every *.tms file in ThpTempDir so the undo stack starts empty before Load writes the
    ''' base file; a failure is reported but does not stop loading.
    ''' </summary>
    Private Sub CancellaFileTemp()

        Try
            Dim Dir_temp As New DirectoryInfo(ThpTempDir)
            Dim Files() As FileInfo

            Files = Dir_temp.GetFiles("*.tms")          'File di appoggio Simboli

            For Each FileDaCanc In Files
                File.Delete(FileDaCanc.FullName)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message & TradGlob.Traduci("Errore durante l'accesso ai file temporanei, si consiglia di riavviare il programma", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the origin to the centre of the drawing area and redraws.
    ''' </summary>
    Private Sub CentraOrigine()

        Origine.X = 0
        Origine.Y = 0

        Call DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" colour setting for theme slot TypeC (1 to 4; other values give black). The
    ''' text between the first and last comma is the green part, so "218,222,230" gives 218, 222 and
    ''' 230. Any parse error, or a value outside 0 to 255, falls back to Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As System.Drawing.Color
        'Carica colori personalizzati
        Dim ClrSfondoWin, StrClr As String
        Dim ValR, ValG, ValB As Short

        Try
            Select Case TypeC
                Case 1
                    ClrSfondoWin = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    ClrSfondoWin = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    ClrSfondoWin = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    ClrSfondoWin = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    ClrSfondoWin = "0,0,0"
            End Select
            StrClr = ClrSfondoWin

            StrClr = StrClr.Trim
            ValR = CType(StrClr.Substring(0, StrClr.IndexOf(",")), Integer)
            ValG = CType(StrClr.Substring(StrClr.IndexOf(",") + 1, StrClr.LastIndexOf(",") - StrClr.IndexOf(",") - 1), Integer)
            ValB = CType(StrClr.Substring(StrClr.LastIndexOf(",") + 1), Integer)

            Return Color.FromArgb(ValR, ValG, ValB)

        Catch ex As Exception
            Return Color.Gray
        End Try


    End Function

    'GESTIONE FILE UNDO
    Private Sub ReindirFileUndo()
        ' Pushes the undo stack: thedsimb99 becomes 100, down to 1 becoming 2, each overwriting
        ' its target, then a new empty thedsimb1.tms is opened on MemUndo. Counting down moves
        ' each file before its own name is reused, and what was in slot 100 is overwritten, so at
        ' most 100 files are kept. The caller must then write the flag and call MemEntDis, which
        ' closes the writer.
        Dim NFile As Short
        Const QF As Short = 100           'quanti file undo

        For NFile = QF - 1 To 1 Step -1
            If File.Exists(ThpTempDir & "\thedsimb" & NFile.ToString.Trim & ".tms") Then
                If File.Exists(ThpTempDir & "\thedsimb" & (NFile + 1).ToString.Trim & ".tms") Then File.Delete(ThpTempDir & "\thedsimb" & (NFile + 1).ToString.Trim & ".tms")
                File.Move(ThpTempDir & "\thedsimb" & NFile.ToString.Trim & ".tms", ThpTempDir & "\thedsimb" & (NFile + 1).ToString.Trim & ".tms")
            End If
        Next
        If File.Exists(ThpTempDir & "\thedsimb1.tms") Then File.Delete(ThpTempDir & "\thedsimb1.tms")

        'apre il nuovo file undo
        MemUndo = New BinaryWriter(File.Open(ThpTempDir & "\" & "thedsimb1.tms", FileMode.Create))
    End Sub

    ''' <summary>
    ''' Undoes the last edit: reads thedsimb1.tms, restores EntDis from it when its flag is 1, then
    ''' shifts every older file down one slot so the next undo reads the snapshot before it. A 0
    ''' flag, as in the base file written at load, restores nothing.
    ''' </summary>
    Private Sub AnnullaAzione()
        Dim ValUndo As Short

        ' The writer is closed again in case it is still open, since the same file is opened for
        ' reading next.
        MemUndo.Close()

        'leggi file
        Try
            If File.Exists(ThpTempDir & "\" & "thedsimb1.tms") = True Then
                ReadUndo = New BinaryReader(File.Open(ThpTempDir & "\thedsimb1.tms", FileMode.Open))
                ValUndo = ReadUndo.ReadInt16
            Else
                ValUndo = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & " ; Errore inaspettato su UNDO", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ValUndo = 0
        End Try

        Select Case ValUndo
            Case 1
                Call UndoAzione()
        End Select

        ReadUndo.Close()

        'Ripristina i file Undo sorgenti
        OldUndoFile()

    End Sub

    ''' <summary>
    ''' Pops the undo stack: thedsimb2 replaces 1, 3 replaces 2, up to 100 replacing 99, so the file
    ''' just read is dropped and the highest slot becomes empty. Counting upward means each target
    ''' has already been moved away before it is reused.
    ''' </summary>
    Private Sub OldUndoFile()
        Dim NFile As Short
        Const QF As Short = 100           'quanti file undo

        For NFile = 2 To QF
            If File.Exists(ThpTempDir & "\thedsimb" & NFile.ToString.Trim & ".tms") Then
                If File.Exists(ThpTempDir & "\thedsimb" & (NFile - 1).ToString.Trim & ".tms") Then File.Delete(ThpTempDir & "\thedsimb" & (NFile - 1).ToString.Trim & ".tms")
                File.Move(ThpTempDir & "\thedsimb" & NFile.ToString.Trim & ".tms", ThpTempDir & "\thedsimb" & (NFile - 1).ToString.Trim & ".tms")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a snapshot written by MemEntDis after the flag: a Short count, then for each entity
    ''' its Tipo as Short and p.X, p.Y, a.X, a.Y as Single. EntDis is resized to the count, so a
    ''' count of 0 gives an empty drawing.
    ''' </summary>
    Private Sub UndoAzione()
        Dim i, QuantEnt As Short

        QuantEnt = ReadUndo.ReadInt16
        ReDim EntDis(QuantEnt)

        For i = 1 To QuantEnt
            EntDis(i).Tipo = ReadUndo.ReadInt16
            EntDis(i).p.X = ReadUndo.ReadSingle
            EntDis(i).p.Y = ReadUndo.ReadSingle
            EntDis(i).a.X = ReadUndo.ReadSingle
            EntDis(i).a.Y = ReadUndo.ReadSingle
        Next

    End Sub

    ''' <summary>
    ''' Writes the current EntDis after the flag already written by the caller, in the layout
    ''' UndoAzione reads and including deleted (Tipo 0) entries, then closes MemUndo. It must follow
    ''' ReindirFileUndo, which opens the writer.
    ''' </summary>
    Private Sub MemEntDis()
        Dim NumEnt, x As Short

        'Scrivi file
        NumEnt = EntDis.GetUpperBound(0)
        ' NumEnt is a Short, so the count is written as the two bytes that ReadInt16 in UndoAzione
        ' expects.
        MemUndo.Write(NumEnt)

        For x = 1 To EntDis.GetUpperBound(0)
            MemUndo.Write(EntDis(x).Tipo)
            MemUndo.Write(EntDis(x).p.X)
            MemUndo.Write(EntDis(x).p.Y)
            MemUndo.Write(EntDis(x).a.X)
            MemUndo.Write(EntDis(x).a.Y)
        Next

        MemUndo.Close()

    End Sub

    ''' <summary>
    ''' Loads simbptopt.cat from ThpResDir, one symbol per line, with fields separated by the
    ''' character with code 1: id, name, origin X, origin Y, line count NumL, then the 4 * NumL
    ''' vertex coordinates, followed by a trailing separator. If the file does not exist the library
    ''' stays empty.
    ''' </summary>
    Private Sub CaricaSimboli()
        Dim Stri, STematc As String
        Dim NVal, i, NumSimb As Short

        'Carica libreria simboli
        If File.Exists(ThpResDir & "\simbptopt.cat") Then
            STematc = Chr(1)        'Carattere separatore ulteriore campi
            Dim objReader As StreamReader = New StreamReader(ThpResDir & "\simbptopt.cat", System.Text.Encoding.Default)
            Using objReader
                Do While objReader.EndOfStream <> True
                    Stri = objReader.ReadLine
                    ' Subtracting 1 discounts the empty piece after the trailing separator, so
                    ' NVal is the number of written fields; lines with five fields or fewer, a
                    ' symbol with no lines included, are skipped.
                    NVal = estrai(STematc, Stri) - 1
                    If NVal > 5 Then
                        NumSimb += 1
                        ReDim Preserve EntSimb(NumSimb)
                        EntSimb(NumSimb).id = Convert.ToInt16(StrEstr(0))
                        EntSimb(NumSimb).Nome = StrEstr(1)
                        ' Val reads only period decimals, so commas are converted first; Val also
                        ' stops at the first character it cannot read and gives 0 for text without
                        ' a number.
                        EntSimb(NumSimb).Orig.X = CSng(Val(StrEstr(2).Replace(",", ".")))
                        EntSimb(NumSimb).Orig.Y = CSng(Val(StrEstr(3).Replace(",", ".")))
                        EntSimb(NumSimb).NumL = Convert.ToInt16(StrEstr(4))
                        ReDim EntSimb(NumSimb).Vert(EntSimb(NumSimb).NumL * 2)    'Dimenzione vettore vertici
                        ' The vertex fields are read only when their count matches NumL exactly,
                        ' e.g. NumL = 2 needs 5 + 8 = 13 fields; otherwise the symbol is kept with
                        ' every vertex at (0,0).
                        If NVal = EntSimb(NumSimb).NumL * 4 + 5 Then
                            For i = 1 To EntSimb(NumSimb).NumL * 2
                                ' Vertex i sits in fields 2i+3 (X) and 2i+4 (Y): vertex 1 in
                                ' fields 5 and 6, vertex 2 in 7 and 8, after the header fields 0
                                ' to 4.
                                EntSimb(NumSimb).Vert(i).X = CSng(Val(StrEstr((i * 2 - 1) + 4)))
                                EntSimb(NumSimb).Vert(i).Y = CSng(Val(StrEstr(i * 2 + 4)))
                            Next
                        End If
                    End If
                Loop
            End Using

            Call AggiornaListaSimboli()

            If ListSimboli.Items.Count > 0 Then
                ' Selecting the first entry raises SelectedIndexChanged, which loads that symbol
                ' into the drawing.
                ListSimboli.SelectedIndex = 0
            End If
        End If


    End Sub

    ''' <summary>
    ''' Rewrites simbptopt.cat from EntSimb in the layout CaricaSimboli reads. Symbols with an empty
    ''' name are skipped, so deletions become permanent here while the remaining symbols keep their
    ''' ids.
    ''' </summary>
    Private Sub SalvaListaSimboli()
        Dim TotSt, STematc As String
        Dim i, k As Short

        If File.Exists(ThpResDir & "\simbptopt.cat") Then File.Delete(ThpResDir & "\simbptopt.cat")

        Cursor.Current = Cursors.WaitCursor

        STematc = Chr(1)        'Carattere separatore ulteriore campi
        Dim objWriter As StreamWriter = New StreamWriter(ThpResDir & "\simbptopt.cat", False, System.Text.Encoding.Default)
        Using objWriter
            'Salva da elemento 1 poichè 0 non utilizzato
            For i = 1 To EntSimb.GetUpperBound(0)
                If EntSimb(i).Nome <> "" Then
                    ' Numbers are written with commas replaced by periods so Val reads them back
                    ' whatever the current culture.
                    TotSt = EntSimb(i).id.ToString.Trim & STematc & EntSimb(i).Nome & STematc & EntSimb(i).Orig.X.ToString.Trim.Replace(",", ".") & STematc & EntSimb(i).Orig.Y.ToString.Trim.Replace(",", ".") & STematc & EntSimb(i).NumL.ToString.Trim & STematc
                    ' All 2 * NumL vertices are written in order, X then Y, each value followed by
                    ' the separator.
                    For k = 1 To EntSimb(i).NumL * 2
                        TotSt = TotSt & EntSimb(i).Vert(k).X.ToString.Trim.Replace(",", ".") & STematc & EntSimb(i).Vert(k).Y.ToString.Trim.Replace(",", ".") & STematc
                    Next
                    'Salva linea
                    objWriter.WriteLine(TotSt)
                End If
            Next i
        End Using
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Stores the current drawing as a new symbol at the end of EntSimb with a free id, the current
    ''' origin and the entered name; an empty drawing or an invalid name does nothing.
    ''' </summary>
    Private Sub AggiungiSimbolo()
        Dim NomeSimb As String
        Dim ValNext As Short
        Dim NumVertici, i As Short

        'Verifica che ci siano entità presenti
        If EntDis.GetUpperBound(0) = 0 Then
            Exit Sub
        End If

        'Verifica che il nome sia valido
        NomeSimb = TxtNomeSimb.Text.Trim
        ' NomeValido may rewrite the name, so the cleaned value is what gets stored; passing 0 as
        ' id checks against every existing symbol.
        If NomeValido(NomeSimb, 0) = False Then
            Exit Sub
        End If

        'Inserisci nuovo simbolo in coda
        ValNext = EntSimb.GetUpperBound(0) + 1
        ReDim Preserve EntSimb(ValNext)
        EntSimb(ValNext).Nome = NomeSimb
        EntSimb(ValNext).id = idLibero()
        EntSimb(ValNext).Orig = Origine
        'Carica i vertici degli oggetti su linee
        ReDim EntSimb(ValNext).Vert(EntDis.GetUpperBound(0) * 2)    'Dimenzione vettore vertici
        NumVertici = 0
        ' Each live segment adds its start and end as consecutive vertices, so line k occupies
        ' Vert(2k-1) and Vert(2k); three segments with one deleted give four vertices and NumL =
        ' 2.
        For i = 1 To EntDis.GetUpperBound(0)
            If EntDis(i).Tipo = 1 Then
                NumVertici += 1
                EntSimb(ValNext).Vert(NumVertici).X = EntDis(i).p.X
                EntSimb(ValNext).Vert(NumVertici).Y = EntDis(i).p.Y
                NumVertici += 1
                EntSimb(ValNext).Vert(NumVertici).X = EntDis(i).a.X
                EntSimb(ValNext).Vert(NumVertici).Y = EntDis(i).a.Y
            End If
        Next

        'Ridefinisce la grandezza del vettore vertici
        ReDim Preserve EntSimb(ValNext).Vert(NumVertici)
        ' NumVertici is always even here, so the division is exact.
        EntSimb(ValNext).NumL = NumVertici / 2

        Call AggiornaListaSimboli()

        If ListSimboli.Items.Count > 0 Then
            ' The new symbol is listed last, so selecting the last entry loads it back into the
            ' drawing.
            ListSimboli.SelectedIndex = ListSimboli.Items.Count - 1
        End If

        Salva = True

        MessageBox.Show(TradGlob.Traduci("Simbolo ", striLingua, "TabMsg") & NomeSimb & TradGlob.Traduci(" aggiunto con successo", striLingua, "TabMsg"), TradGlob.Traduci("Aggiungi simbolo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Overwrites the symbol selected in the list with the current drawing, origin and name after
    ''' confirmation; the id comes from idSimbAttivo, set when that symbol was loaded.
    ''' </summary>
    Private Sub ModificaSimbolo()
        Dim NomeSimb As String
        Dim i, NumVertici, idx, QEle As Short

        'ID simbolo attivo da visualizzare
        idx = IdxSimboloByNome(ListSimboli.Text)
        If idx = -1 Then Exit Sub

        'scelta dell'utilizzo
        If MessageBox.Show(TradGlob.Traduci("Modificare il simbolo ", striLingua, "TabMsg") & EntSimb(idx).Nome & TradGlob.Traduci(" con il nuovo disegno o con il nuovo nome? L'operazione non potrà essere annullata", striLingua, "TabMsg"), TradGlob.Traduci("Modifica simbolo", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        'Verifica che il nome sia valido e rimpiazza eventuali caratteri vietati
        NomeSimb = TxtNomeSimb.Text.Trim
        ' The symbol's own id is exempt from the duplicate check, so keeping the same name is
        ' allowed.
        If NomeValido(NomeSimb, idSimbAttivo) = False Then
            Exit Sub
        End If

        'Copia in lista le informazioni relative al simbolo selezionato
        EntSimb(idx).Nome = NomeSimb
        EntSimb(idx).id = idSimbAttivo
        EntSimb(idx).Orig = Origine

        'Carica i vertici degli oggetti su linee
        ReDim EntSimb(idx).Vert(EntDis.GetUpperBound(0) * 2)    'Dimenzione vettore vertici
        NumVertici = 0
        For i = 1 To EntDis.GetUpperBound(0)
            If EntDis(i).Tipo = 1 Then
                NumVertici += 1
                EntSimb(idx).Vert(NumVertici).X = EntDis(i).p.X
                EntSimb(idx).Vert(NumVertici).Y = EntDis(i).p.Y
                NumVertici += 1
                EntSimb(idx).Vert(NumVertici).X = EntDis(i).a.X
                EntSimb(idx).Vert(NumVertici).Y = EntDis(i).a.Y
            End If
        Next
        'Ridefinisce la grandezza del vettore vertici
        ReDim Preserve EntSimb(idx).Vert(NumVertici)
        EntSimb(idx).NumL = NumVertici / 2

        Call AggiornaListaSimboli()

        'Imposta la lista dei simboli al simbolo corrente che è stato ridefinito
        QEle = ListSimboli.Items.Count
        For i = 1 To QEle
            If ListSimboli.Items(i - 1).ToString = EntSimb(idx).Nome Then
                ListSimboli.SelectedIndex = i - 1
                Exit For
            End If
        Next

        Salva = True

    End Sub

    ''' <summary>
    ''' Replaces the drawing with symbol idx: each vertex pair (2i-1, 2i) becomes a live segment,
    ''' and the name box, idSimbAttivo and Origine are set from the symbol.
    ''' </summary>
    Private Sub LeggiSimbolo(idx As Short)
        Dim i As Short

        'Copia la lista dei vertici del simbolo nelle entità di disegno
        ReDim EntDis(EntSimb(idx).NumL)
        For i = 1 To EntSimb(idx).NumL
            EntDis(i).Tipo = 1
            EntDis(i).p = EntSimb(idx).Vert((i * 2 - 1))
            EntDis(i).a = EntSimb(idx).Vert(i * 2)
        Next

        TxtNomeSimb.Text = EntSimb(idx).Nome
        idSimbAttivo = EntSimb(idx).id
        Origine = EntSimb(idx).Orig

        Call DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Checks a symbol name: not empty, at most 30 characters, and unique in EntSimb ignoring case;
    ''' the cleaned name is returned through the ByRef argument.
    ''' </summary>
    Private Function NomeValido(ByRef Nome As String, idSimb As Short) As Boolean
        Dim i As Short

        ' An empty name marks a deleted symbol, so it is refused.
        If Nome = "" Then Return False
        If Nome.Length > 30 Then
            MessageBox.Show(TradGlob.Traduci("Il nome può essere lungo al massimo 30 caratteri", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Square brackets become parentheses and "Vario" becomes "Var." before the duplicate
        ' check, so the check sees the final name.
        Nome = Nome.Replace("]", ")").Replace("[", "(").Replace("Vario", "Var.")

        For i = 1 To EntSimb.GetUpperBound(0)
            ' Names must be unique ignoring case, apart from the symbol whose id is idSimb. A new
            ' symbol passes 0, which no symbol has because idLibero starts from 1.
            If EntSimb(i).Nome.ToLower = Nome.ToLower And EntSimb(i).id <> idSimb Then
                MessageBox.Show(TradGlob.Traduci("Il nome scelto esiste già. Cambiare nome", striLingua, "TabMsg"), TradGlob.Traduci("Atenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the smallest positive id not used by a named symbol, e.g. ids 1, 2 and 4 give 3.
    ''' Deleted symbols (empty name) do not hold on to their id, and the result is capped at 32700.
    ''' </summary>
    Private Function idLibero() As Short
        Dim i, id As Short
        Dim StNum As Integer

        'Trova un generico id al disponibile
        Do
            StNum += 1
            For id = 1 To EntSimb.GetUpperBound(0)
                If Not EntSimb(id).Nome = "" Then
                    If EntSimb(id).id = StNum Then GoTo Prossimo
                End If
            Next
            Exit Do
Prossimo:
        Loop
        If StNum < 32700 Then
            i = CType(StNum, Short)
        Else
            i = 32700
        End If
        Return i

    End Function

    ''' <summary>
    ''' Rebuilds the list from EntSimb in array order, leaving out deleted symbols.
    ''' </summary>
    Private Sub AggiornaListaSimboli()
        Dim i As Short

        'Carica nella lista dei simboli i nomi
        ListSimboli.Items.Clear()
        For i = 1 To EntSimb.GetUpperBound(0)
            If Not EntSimb(i).Nome = "" Then
                ListSimboli.Items.Add(EntSimb(i).Nome)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match returning the first symbol with that name, or -1 when none
    ''' matches.
    ''' </summary>
    Private Function IdxSimboloByNome(Nome As String) As Short
        Dim i As Short

        'Trova l'indice in base al nome passato e lo restituisce, se non trovato restituisce -1
        For i = 1 To EntSimb.GetUpperBound(0)
            If EntSimb(i).Nome = Nome Then
                Return i
            End If
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Deletes the selected symbol after confirmation by clearing its name; the slot stays in
    ''' EntSimb, and SalvaListaSimboli leaves it out of the file.
    ''' </summary>
    Private Sub CancellaSimbolo()
        Dim idx As Short

        'ID simbolo attivo da visualizzare
        idx = IdxSimboloByNome(ListSimboli.Text)
        If idx = -1 Then Exit Sub

        If MessageBox.Show(TradGlob.Traduci("Cancellare il simbolo ", striLingua, "TabMsg") & EntSimb(idx).Nome & TradGlob.Traduci(" ? L'operazione non potrà essere annullata", striLingua, "TabMsg"), TradGlob.Traduci("Cancella simbolo", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        EntSimb(idx).Nome = ""
        Call AggiornaListaSimboli()

        If ListSimboli.Items.Count > 0 Then
            ListSimboli.SelectedIndex = 0
        End If

        Salva = True

    End Sub

    ''' <summary>
    ''' Imports line entities from a project file, replacing the drawing once a "dm" line is read.
    ''' Lines split on the character with code 1: a single field "[entcad]" opens the entity section
    ''' and any other "[...]" closes it; inside, "dm" sizes EntDis to the given count, "ec" lines
    ''' add segments and "eob" trims EntDis to the segments kept.
    ''' </summary>
    Private Sub ImportaFileTHP(FileTHP As String)
        Dim objReader As StreamReader = New StreamReader(FileTHP, System.Text.Encoding.Default)
        Dim StriLetta As String
        Dim ValTipoSeparatore As Short
        Dim EntityStatus, EntityDataStatus As Short
        Dim Val_ne As Integer
        Dim EntApp As Tratto

        'Predispone file undo
        Call ReindirFileUndo()
        MemUndo.Write(CType(1, Short))
        Call MemEntDis()

        EntityStatus = 0
        Do While objReader.EndOfStream <> True
            StriLetta = objReader.ReadLine()

            'Selezione separatore
            ValTipoSeparatore = estrai(Chr(1), StriLetta)

            Select Case ValTipoSeparatore
                Case 1
                    'Cerca aperture di delimiter
                    Select Case StrEstr(0)
                        ' Opening the section resets the counters; Val_ne counts the segments kept
                        ' so far.
                        Case "[entcad]"
                            EntityStatus = 3
                            EntityDataStatus = 0
                            Val_ne = 0
                        Case Else
                            'Cerca inizio di altri delimiters ---------------------------------------------------------------------
                            If StrEstr(0).StartsWith("[") And StrEstr(0).EndsWith("]") And StrEstr(0) <> "[entcad]" Then
                                'Condizioni di uscita dalla sezione delle entità
                                EntityStatus = 0
                                EntityDataStatus = 0
                                Val_ne = 0
                            End If
                    End Select
                ' Lines with at least one separator are data lines, read only inside the entity
                ' section.
                Case Is > 1
                    'Legge i dati delimitati ------------------------------------------------------------------------------
                    If EntityStatus = 3 Then
                        Select Case StrEstr(0)
                            Case "dm"
                                ' EntDis is sized to the declared count; slots never filled keep
                                ' Tipo 0, so they are neither drawn nor selected.
                                ReDim EntDis(CType(Val(StrEstr(1)), Integer))
                                EntityDataStatus = 1
                            Case "eob"
                                ' Trims EntDis to the segments actually kept and leaves the
                                ' section.
                                ReDim Preserve EntDis(Val_ne)
                                EntityStatus = 0
                            Case Else
                                ' Data before "dm", with EntityDataStatus still 0, is rejected as
                                ' a corrupt file.
                                Select Case EntityDataStatus
                                    Case 1
                                        Try
                                            Select Case StrEstr(0)
                                                Case "ec"
                                                    ' Only "ec" records with 1 in field 1 and 2 in field
                                                    ' 11 are read; records with other values there are
                                                    ' skipped. The nine following lines are consumed,
                                                    ' and of them the fourth, fifth, seventh and eighth
                                                    ' give p.X, p.Y, a.X and a.Y.
                                                    If Convert.ToInt16(StrEstr(1)) = 1 Then   'Legge linea
                                                        EntApp.Tipo = 1
                                                        If CInt(Val(StrEstr(11))) = 2 Then   'Legge 3D
                                                            StriLetta = objReader.ReadLine()        'Layer
                                                            StriLetta = objReader.ReadLine()        'Colore
                                                            StriLetta = objReader.ReadLine()        'Spessore
                                                            StriLetta = objReader.ReadLine()
                                                            EntApp.p.X = CType(Val(StriLetta), Single)
                                                            StriLetta = objReader.ReadLine()
                                                            EntApp.p.Y = CType(Val(StriLetta), Single)
                                                            StriLetta = objReader.ReadLine()
                                                            StriLetta = objReader.ReadLine()        'Profondità
                                                            EntApp.a.X = CType(Val(StriLetta), Single)
                                                            StriLetta = objReader.ReadLine()
                                                            EntApp.a.Y = CType(Val(StriLetta), Single)
                                                            StriLetta = objReader.ReadLine()        'Profondità

                                                            'Scrittura linea se entro i limiti
                                                            If EntApp.p.X >= -0.5 And EntApp.p.X <= 0.5 And EntApp.p.Y >= -0.5 And EntApp.p.Y <= 0.5 And EntApp.a.X >= -0.5 And EntApp.a.X <= 0.5 And EntApp.a.Y >= -0.5 And EntApp.a.Y <= 0.5 Then
                                                                ' A file with more kept segments than its "dm" count
                                                                ' makes this index fail, which the Catch reports as
                                                                ' a corrupt file.
                                                                Val_ne += 1
                                                                EntDis(Val_ne) = EntApp
                                                            End If

                                                        End If
                                                    End If
                                                ' Any other key inside the section ends the import
                                                ' with a message; segments read so far stay in
                                                ' EntDis.
                                                Case Else
                                                    MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                    objReader.Close()
                                                    objReader.Dispose()
                                                    Call DisegnaGrafica(BufferGraphicPic)
                                                    Exit Sub
                                            End Select
                                        Catch ex As Exception
                                            'Carattere non trovato
                                            MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            objReader.Close()
                                            objReader.Dispose()
                                            Call DisegnaGrafica(BufferGraphicPic)
                                            Exit Sub
                                        End Try
                                    Case Else
                                        MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        objReader.Close()
                                        objReader.Dispose()
                                        Exit Sub
                                End Select
                        End Select
                    End If
            End Select

        Loop
        objReader.Close()
        objReader.Dispose()

        'Origine
        Origine.X = 0
        ' The imported drawing is shown with the origin reset to the centre.
        Origine.Y = 0
        DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Writes the selected symbol to simbpto.tmp in ThpTempDir: name, id, origin X, origin Y and
    ''' NumL on separate lines, then all vertices on one line; nothing is written without a
    ''' selection.
    ''' </summary>
    Private Sub SalvaSimboloSuDisco()
        Dim NomeSimb As String
        Dim idx As Short
        Dim StriElemV As String

        'ID simbolo attivo da visualizzare
        If ListSimboli.SelectedItem Is Nothing Then Exit Sub
        NomeSimb = ListSimboli.SelectedItem.ToString
        idx = IdxSimboloByNome(NomeSimb)
        If idx = -1 Then Exit Sub

        If File.Exists(ThpTempDir & "\simbpto.tmp") Then File.Delete(ThpTempDir & "\simbpto.tmp")

        Dim objWriter As StreamWriter = New StreamWriter(ThpTempDir & "\simbpto.tmp", False, System.Text.Encoding.Default)
        Using objWriter
            objWriter.WriteLine(EntSimb(idx).Nome)
            objWriter.WriteLine(EntSimb(idx).id.ToString.Trim)
            objWriter.WriteLine(EntSimb(idx).Orig.X.ToString.Trim)
            objWriter.WriteLine(EntSimb(idx).Orig.Y.ToString.Trim)
            objWriter.WriteLine(EntSimb(idx).NumL.ToString.Trim)

            'Scrive in un'unica riga i vertici
            StriElemV = ""
            ' Each line contributes x1, y1, x2, y2 from Vert(2i-1) and Vert(2i), each followed by
            ' the character with code 1 and with commas turned into periods.
            For i = 1 To EntSimb(idx).NumL
                StriElemV = StriElemV & EntSimb(idx).Vert((i * 2 - 1)).X.ToString.Trim.Replace(",", ".") & Chr(1) & EntSimb(idx).Vert((i * 2 - 1)).Y.ToString.Trim.Replace(",", ".") & Chr(1) & EntSimb(idx).Vert(i * 2).X.ToString.Trim.Replace(",", ".") & Chr(1) & EntSimb(idx).Vert(i * 2).Y.ToString.Trim.Replace(",", ".") & Chr(1)
            Next
            'Scrive i vertici su una riga
            objWriter.WriteLine(StriElemV)

        End Using

    End Sub

    ''' <summary>
    ''' Asks for a DXF file, saves an undo snapshot, then merges the file's lines, polylines,
    ''' circles and arcs into the drawing through LoadDXF. The snapshot is written even if loading
    ''' then fails.
    ''' </summary>
    Private Sub ImportaFileDXF()
        Dim myOpen As OpenFileDialog = New OpenFileDialog()
        Dim NomeFile As String

        myOpen.FileName = ""
        myOpen.Filter = "File DXF (*.dxf)|*.dxf"
        myOpen.FilterIndex = 0
        If myOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NomeFile = myOpen.FileName

            'Predispone file undo
            Call ReindirFileUndo()
            MemUndo.Write(CType(1, Short))
            Call MemEntDis()

            If LoadDXF(NomeFile) = True Then Call DisegnaGrafica(BufferGraphicPic)
        End If
        myOpen.Dispose()

    End Sub

    ''' <summary>
    ''' Reads an ASCII DXF as pairs of lines, a group code then its value. Group code 0 starts an
    ''' entity, and the data collected for the previous one goes to WriteObj when the next group 0
    ''' arrives. The kept entities are then checked, recentred, scaled into -0.5..+0.5 and appended
    ''' to EntDis as segments. Returns False for an unreadable or binary file, a parse error, or no
    ''' parsed entities.
    ''' </summary>
    Private Function LoadDXF(ByVal FileDXF As String) As Boolean
        Dim appErr As Exception
        Dim Tipo, colDXF, colPolyLineDXF, ZEstrusion As Short
        Dim Nent, numverts, DimDXF As Integer
        Dim layer As String
        Dim AppoS, StriText, TextAttrib, NomeFont As String
        Dim TipoLinea As Short
        Dim Angolo As Single
        Dim TextHeight As Single
        Dim ang2 As Single
        Dim Flag As Short
        Dim IsVertexPolyLine As Boolean
        Dim numrighe As Integer = 0
        Dim StriLetta As String = ""
        Dim VettVert() As co3D


        Dim StreamRead As StreamReader
        Try
            ' This first open only tests that the file can be read; it is disposed and opened
            ' again below before parsing.
            StreamRead = New StreamReader(FileDXF, System.Text.Encoding.Default)
        Catch appErr
            MessageBox.Show(TradGlob.Traduci("File non disponibile, probabilmente è in uso su altro programma", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        Tipo = 0

        colPolyLineDXF = -1

        TipoLinea = -1      'Diverso da 0 in modo da forzare la prima lettura di TipoLin
        Nent = -1

        Cursor.Current = Cursors.WaitCursor     'Inserisce la clessidra


        ' Starting capacities are 2000 vertices per entity and 5000 entities, both grown as
        ' needed.
        numverts = 2000                        '2000 vertici
        ReDim VettVert(numverts)
        DimDXF = 5000
        ReDim memDXF(DimDXF)    'contenitore delle entità

        AppoS = "0"
        colDXF = -1
        layer = CStr(0)
        Flag = 0
        StriText = ""
        TextAttrib = ""
        NomeFont = ""
        VettVert(0).X = 0
        VettVert(0).Y = 0
        VettVert(0).Z = 0

        StreamRead.Dispose()
        StreamRead = New StreamReader(FileDXF, System.Text.Encoding.Default)

        Try
            Do While StreamRead.EndOfStream <> True
                StriLetta = StreamRead.ReadLine()
                StriLetta = StriLetta.Replace(".", ", ")        'Sostituzione del punto con la virgola
                numrighe += 1
                ' Only the first line is checked for the binary DXF marker.
                If numrighe = 1 Then    'controlla se la prima riga indica nella stringa contiene binary dxf
                    If StriLetta.Trim.ToLower.IndexOf("binary dxf") >= 0 Then
                        MessageBox.Show(TradGlob.Traduci("File DXF in formato binario. Utilizzare file DXF in formato ASCII.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        StreamRead.Close()
                        memDXF = Nothing
                        StreamRead.Dispose()
                        Return False
                    End If
                End If

                'Legge il tipo di valore
                colDXF = Convert.ToInt16(StriLetta)

                'Legge il valore
                AppoS = StreamRead.ReadLine()
                ' Trimming lets names such as LINE match even when the value line carries padding
                ' spaces.
                AppoS = AppoS.Trim

                'Controllo di chiusura della polyline
                If IsVertexPolyLine = True And AppoS = "SEQEND" Then
                    IsVertexPolyLine = False
                    Tipo = 7
                End If

                'Caricamento entità CAD passata allo stato successivo e salvataggio entità
                If Not (Tipo = 9 Or IsVertexPolyLine = True) Then  'Verifica che ci sia un'entità da scrivere
                    If colDXF = 0 And Tipo <> 0 And Tipo <> 6 And AppoS <> "VERTEX" Or AppoS = "SEQEND" Then
                        If Nent >= 0 Then

                            ' Nent is the last vertex index; it is clamped to the array's top
                            ' index before writing.
                            If Nent > numverts Then Nent = numverts
                            Call WriteObj(Tipo, Nent, VettVert, layer, colPolyLineDXF, StriText, Angolo, TextHeight, TextAttrib, ang2, Flag, TipoLinea, NomeFont, DimDXF, ZEstrusion)
                            VettVert(0).X = 0
                            VettVert(0).Y = 0
                            VettVert(0).Z = 0
                            Nent = -1
                            Tipo = 0
                            Flag = 0
                            colPolyLineDXF = -1
                            StriText = ""
                            layer = ""
                            Angolo = 0
                            ang2 = 0
                            TextHeight = 0
                            TextAttrib = ""         'Cancella informazione
                            NomeFont = ""
                            TipoLinea = -1
                            ZEstrusion = 1
                        End If
                    End If
                End If

                'ESTRAZIONE OGGETTI-------------------------------------------------------------------------------------------------
                If colDXF = 0 Then
                    ' Each recognised name sets the entity type and clears the vertex count, then
                    ' moves to the next pair; any other group 0 name leaves Tipo at 0 after the
                    ' flush, so the data that follows is ignored.
                    If AppoS = "LINE" Then
                        Nent = -1
                        Tipo = 1
                        Continue Do
                    ElseIf AppoS = "POLYLINE" Then
                        ' POLYLINE header: pairs are read until the first VERTEX, keeping the
                        ' group 70 flag; the vertices then arrive as group 10/20/30 values of the
                        ' VERTEX entities that follow.
                        Do
                            colDXF = Convert.ToInt16(StreamRead.ReadLine.Replace(".", ", "))
                            AppoS = StreamRead.ReadLine
                            If colDXF = 70 Then Flag = CType(Val(AppoS), Short)
                        Loop Until AppoS = "VERTEX"
                        Tipo = 3
                        Nent = -1
                        Continue Do
                    ElseIf AppoS = "LWPOLYLINE" Then
                        Tipo = 10
                        Nent = -1
                        Continue Do
                    ElseIf AppoS = "CIRCLE" Then
                        Tipo = 5
                        Nent = -1
                        Continue Do
                    ElseIf AppoS = "ARC" Then
                        Tipo = 8
                        Nent = -1
                        Continue Do
                    ElseIf AppoS = "SEQEND" Then
                        Tipo = 0
                        Continue Do
                    ElseIf AppoS = "IMAGEDEF" Then              'Immagine raster
                        Tipo = 17
                        Nent = -1
                        Continue Do

                    End If
                End If

                ' caricamento dati continuazione delle entità
                If Not (Tipo = 0 Or colDXF = 0 Or colDXF = 9) Then
                    Select Case colDXF
                        ' Each X code starts a new vertex, growing VettVert by 2000 when full, and
                        ' the following Y and Z codes fill that same vertex; a LINE thus gets
                        ' vertex 0 from codes 10/20/30 and vertex 1 from 11/21/31.
                        Case 10 To 19             ' coordinata vertice X
                            Nent = Nent + 1         ' nuovo vertice
                            If Nent > numverts Then
                                numverts = numverts + 2000      'Nuova dimensione del vettore
                                Array.Resize(VettVert, numverts + 1)
                            End If
                            VettVert(Nent).X = Val(AppoS)

                        Case 20 To 29             ' coordinata vertice Y
                            If Nent > numverts Then
                                numverts = numverts + 2000      'Nuova dimensione del vettore
                                Array.Resize(VettVert, numverts + 1)
                            End If
                            If Nent >= 0 Then VettVert(Nent).Y = Val(AppoS)

                        Case 30 To 39               ' coordinata vertice Z
                            If Nent > numverts Then
                                numverts = numverts + 2000      'Nuova dimensione del vettore
                                Array.Resize(VettVert, numverts + 1)
                            End If
                            If Nent >= 0 Then VettVert(Nent).Z = Val(AppoS)

                        ' Circle and arc radius is kept in TextHeight, which the later steps read
                        ' as the radius.
                        Case 40                 ' Raggio
                            If Tipo = 5 Or Tipo = 8 Then TextHeight = Val(AppoS)

                        Case 50                 ' angolo Start
                            Angolo = CType(Val(AppoS), Single)

                        Case 51                 ' angolo End
                            ang2 = CType(Val(AppoS), Single)

                        Case 70
                            ' Group 70 sets Flag only for types 10, 15 and 19; POLYLINE reads its
                            ' flag in the header loop.
                            If Tipo = 10 Or Tipo = 15 Or Tipo = 19 Then Flag = CType(Val(AppoS), Short)     'Stato polyline

                    End Select
                End If

            Loop
            StreamRead.Close()

            ' Trims memDXF to the entities stored.
            ReDim Preserve memDXF(DXFCount)     ' giusto adeguare
        Catch appErr
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato nell'importazione del file DXF :", striLingua, "TabMsg") & appErr.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            StreamRead.Close()
            memDXF = Nothing
            Cursor.Current = Cursors.Default
            StreamRead.Dispose()
            Return False
        End Try

        'Verifica di entità presenti
        If VerificaEntitaDXF() = False Then
            memDXF = Nothing
            StreamRead.Dispose()
            Cursor.Current = Cursors.Default
            Return False
        End If

        StreamRead.Dispose()
        ' Recentres and scales the DXF entities, then converts them to segments appended to
        ' EntDis.
        Call ScalaSpostaEntita()

        '----------------------------------------------------
        Call DisegnaDXF()
        '----------------------------------------------------

        Cursor.Current = Cursors.Default

        memDXF = Nothing   ' la cancellazione dovrebbe permettere l'import di file di dimensioni enormi
        Return True
    End Function

    ''' <summary>
    ''' Prepares the parsed entities: converts angles from degrees to 2π minus radians (90° becomes
    ''' 3π/2), turns a line whose ends coincide into type 13 with one vertex, and sets type 0 on
    ''' lines and polylines with fewer than two vertices and on circles and arcs with radius 0 or
    ''' less. Returns False only when memDXF holds no array.
    ''' </summary>
    Private Function VerificaEntitaDXF() As Boolean
        Dim i, nE As Integer

        Try
            nE = memDXF.GetUpperBound(0)
        Catch
            MessageBox.Show(TradGlob.Traduci("Il file DXF non contiene entità valide", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        ' Index 0 is skipped because WriteObj starts storing at 1.
        For i = 1 To nE
            If memDXF(i).tipo <> 19 Then
                'Conversione in a in Rad e inversione senso (Radianti=Gradi*pi/180)
                memDXF(i).angle = 2 * Math.PI - (memDXF(i).angle * Math.PI) / 180
                memDXF(i).ang2 = 2 * Math.PI - (memDXF(i).ang2 * Math.PI) / 180
            End If

            'Verifica che la lunghezza sia sufficiente
            If memDXF(i).tipo = 1 Then
                If memDXF(i).Nvrt >= 1 Then
                    ' Ends closer than Teta on all three axes count as the same point.
                    If Math.Abs(memDXF(i).Vert(0).X - memDXF(i).Vert(1).X) < Teta And Math.Abs(memDXF(i).Vert(0).Y - memDXF(i).Vert(1).Y) < Teta And Math.Abs(memDXF(i).Vert(0).Z - memDXF(i).Vert(1).Z) < Teta Then
                        Array.Resize(memDXF(i).Vert, 1)
                        memDXF(i).tipo = 13                                ' trasforma la linea in punto
                    End If
                Else
                    memDXF(i).tipo = 0                 ' toglie le entità punti
                End If
            End If

            'Verifica che ci siano punti a sufficienza
            If memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Then
                If memDXF(i).Nvrt < 1 Then
                    memDXF(i).tipo = 0
                End If
            End If


            'Cancella i cerchi e gli archi con raggio <=0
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

        Next
        Return True

    End Function

    ''' <summary>
    ''' Fits the drawing into the editor area: takes the bounding box of lines, polylines, circles
    ''' and arcs (circles and arcs by the full centre ± radius), moves its centre to (0,0) and
    ''' scales so the larger side becomes 1. Example: a box x 10..30, y 0..10 has centre (20, 5) and
    ''' scale 1/20, giving x -0.5..0.5 and y -0.25..0.25.
    ''' </summary>
    Private Sub ScalaSpostaEntita()
        Dim i, k As Integer
        ' Bounds start at ±9e15 so the first vertex replaces them.
        Dim dxfMaxX As Double = -9.0E+15
        Dim dxfMaxY As Double = -9.0E+15
        Dim dxfMinX As Double = 9.0E+15
        Dim dxfMinY As Double = 9.0E+15
        Dim scalatot As Double
        Dim coG As co3D

        coG.X = 0
        coG.Y = 0

        For i = 1 To memDXF.GetUpperBound(0)
            If memDXF(i).tipo = 1 Or memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Or memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                ' Every vertex from 0 to Nvrt counts; for circles and arcs vertex 0 is the centre.
                For k = 0 To memDXF(i).Nvrt
                    If memDXF(i).Vert(k).X < dxfMinX Then dxfMinX = memDXF(i).Vert(k).X
                    If memDXF(i).Vert(k).X > dxfMaxX Then dxfMaxX = memDXF(i).Vert(k).X
                    If memDXF(i).Vert(k).Y < dxfMinY Then dxfMinY = memDXF(i).Vert(k).Y
                    If memDXF(i).Vert(k).Y > dxfMaxY Then dxfMaxY = memDXF(i).Vert(k).Y
                Next
                If memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                    If memDXF(i).Vert(0).X - memDXF(i).TextHeight < dxfMinX Then dxfMinX = memDXF(i).Vert(0).X - memDXF(i).TextHeight
                    If memDXF(i).Vert(0).X + memDXF(i).TextHeight > dxfMaxX Then dxfMaxX = memDXF(i).Vert(0).X + memDXF(i).TextHeight
                    If memDXF(i).Vert(0).Y - memDXF(i).TextHeight < dxfMinY Then dxfMinY = memDXF(i).Vert(0).Y - memDXF(i).TextHeight
                    If memDXF(i).Vert(0).Y + memDXF(i).TextHeight > dxfMaxY Then dxfMaxY = memDXF(i).Vert(0).Y + memDXF(i).TextHeight
                End If
            End If
        Next

        coG.X = (dxfMaxX + dxfMinX) / 2
        coG.Y = (dxfMaxY + dxfMinY) / 2

        'sposta a cavallo della schermata ( -0.5 to 0.5)
        For i = 1 To memDXF.GetUpperBound(0)
            If memDXF(i).tipo = 1 Or memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Or memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                For k = 0 To memDXF(i).Nvrt
                    memDXF(i).Vert(k).X = memDXF(i).Vert(k).X - (coG.X)
                    memDXF(i).Vert(k).Y = memDXF(i).Vert(k).Y - (coG.Y)
                Next
            End If
        Next

        dxfMaxX -= coG.X
        dxfMinX -= coG.X
        dxfMaxY -= coG.Y
        dxfMinY -= coG.Y

        ' resizing
        If dxfMaxX - dxfMinX >= dxfMaxY - dxfMinY Then
            If dxfMaxX - dxfMinX <> 0 Then
                scalatot = 1 / (dxfMaxX - dxfMinX)
            Else
                scalatot = 1
            End If
        Else
            If dxfMaxY - dxfMinY <> 0 Then
                scalatot = 1 / (dxfMaxY - dxfMinY)
            Else
                scalatot = 1
            End If
        End If

        For i = 1 To memDXF.GetUpperBound(0)
            If memDXF(i).tipo = 1 Or memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Or memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                For k = 0 To memDXF(i).Nvrt
                    memDXF(i).Vert(k).X = memDXF(i).Vert(k).X * scalatot
                    memDXF(i).Vert(k).Y = memDXF(i).Vert(k).Y * scalatot
                Next
                ' Radii scale with the coordinates, so circles and arcs keep their proportions.
                If memDXF(i).tipo = 5 Or memDXF(i).tipo = 8 Then
                    memDXF(i).TextHeight = memDXF(i).TextHeight * scalatot
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stores one collected entity in the next memDXF slot: adjusts the colour (7, 8 and 15 all end
    ''' as 0), grows memDXF by 5000 when full, and copies vertices 0 to IV, so Nvrt holds the last
    ''' index, not the count. upDXF is ByRef so the caller's capacity follows the resize.
    ''' </summary>
    Private Sub WriteObj(stato As Short, IV As Integer, Vert() As co3D, layer As String, col As Short, Text As String, angolo As Single,
                        TextHeight As Single, TextAttrib As String, ang2 As Single, flag As Short, tipolin As Short, NomeFont As String,
                        ByRef upDXF As Integer, ZExtrusion As Short)
        Dim i As Integer
        Dim DxfCountA As Integer

        'Modifica colore
        If col = 7 Then col = 15
        If col = 8 Then col = 0

        'additional measures sul default color
        If col = 15 Then
            col = 0        ' default color
        End If

        'Incrementato all'inizio: alla prima entità si parte da 1, essendo l'indice 0 non utilizzato
        DXFCount = DXFCount + 1

        'post-resizing
        If DXFCount > upDXF Then
            upDXF = upDXF + 5000
            Array.Resize(memDXF, upDXF + 1)       ' giusto adeguare
        End If

        DxfCountA = DXFCount

        'Carica informazioni in DXFCOUNT
        ReDim memDXF(DxfCountA).Vert(IV)
        memDXF(DxfCountA).Nvrt = IV
        memDXF(DxfCountA).tipo = stato
        memDXF(DxfCountA).flag = flag
        memDXF(DxfCountA).layer = layer
        memDXF(DxfCountA).Text = Text
        memDXF(DxfCountA).angle = angolo

        'Applica trasformazione a coordinata localizzata per i testi
        If stato = 12 Then
            If angolo = 0 And IV = 1 Then
                Dim angxy As Double
                Azimut(Vert(1).Y, Vert(1).X, angxy)         'Invertito X con Y
                memDXF(DxfCountA).angle = angxy * 180 / Math.PI
            End If
        End If

        memDXF(DxfCountA).TextHeight = TextHeight
        memDXF(DxfCountA).TextAttrib = TextAttrib
        memDXF(DxfCountA).ang2 = ang2
        memDXF(DxfCountA).Color = col
        memDXF(DxfCountA).ZExtrusion = ZExtrusion
        memDXF(DxfCountA).TipoLinea = tipolin
        memDXF(DxfCountA).TextFont = NomeFont

        For i = 0 To IV          'carica vertici
            memDXF(DxfCountA).Vert(i) = Vert(i)
        Next

    End Sub

    ''' <summary>
    ''' Three-axis point for DXF vertices, kept as Double until copied into the Single PointF fields
    ''' of EntDis.
    ''' </summary>
    Private Structure co3D
        Public X, Y, Z As Double
    End Structure

    ''' <summary>
    ''' One parsed DXF entity. Nvrt is the top index of Vert, so a line has Nvrt = 1; TextHeight
    ''' holds the radius of circles and arcs; angle and ang2 are start and end angles, in degrees as
    ''' read and in 2π-minus radians after VerificaEntitaDXF.
    ''' </summary>
    Private Structure DXFElem
        Public tipo As Short    ' 1---> linea, 2 --> testo, 3 ---> poli-line,
        Public flag As Short    ' da utilizzare per circoscrivere o meno poligoni (70)
        Public layer As String
        Public Vert() As co3D
        Public Nvrt As Integer          '  se -1 allora scartato
        Public Color As Short
        'Text information
        Public Text As String
        Public angle As Single
        Public TextHeight As Single
        Public TextAttrib As String
        Public ang2 As Single           'Apertura settoriale o angolo inclinazione
        Public ZExtrusion As Short      '2D oriented entity
        Public TipoLinea As Integer
        Public TextFont As String
    End Structure

    ''' <summary>
    ''' Appends DXF entities to EntDis as segments: a line gives one, a polyline one per consecutive
    ''' vertex pair with no segment back to the first vertex, and circles and arcs go through
    ''' CerchioToLine and ArcoToLine. Other types, those cleared to 0 included, are skipped; finally
    ''' Origine is reset and EntDis trimmed.
    ''' </summary>
    Private Sub DisegnaDXF()
        Dim Ne, ne_agg, i, k, Index, MaxArr As Integer
        ne_agg = 0

        MaxArr = 1000

        Ne = memDXF.GetUpperBound(0)
        'Effettua il riscalaggio raggruppato di vettori (overhead)
        Index = EntDis.GetUpperBound(0)
        Array.Resize(EntDis, Index + MaxArr + 1)
        For i = 1 To Ne
            If memDXF(i).tipo = 1 Then
                If memDXF(i).Nvrt >= 1 Then
                    Index += 1
                    ne_agg += 1
                    If ne_agg = MaxArr + 1 Then
                        ne_agg = 1
                        Array.Resize(EntDis, Index + MaxArr)
                    End If
                    EntDis(Index).Tipo = 1
                    EntDis(Index).p.X = memDXF(i).Vert(0).X
                    EntDis(Index).p.Y = memDXF(i).Vert(0).Y
                    EntDis(Index).a.X = memDXF(i).Vert(1).X
                    EntDis(Index).a.Y = memDXF(i).Vert(1).Y

                End If
            End If

            If memDXF(i).tipo = 5 Then          'Cerchi
                If memDXF(i).Nvrt >= 0 Then
                    Call CerchioToLine(i, Index, ne_agg, MaxArr)         ' disegna i cerchi
                End If
            End If

            If memDXF(i).tipo = 8 Then          'Archi
                If memDXF(i).Nvrt >= 0 Then
                    Call ArcoToLine(i, Index, ne_agg, MaxArr)            ' disegna gli archi
                End If
            End If

            If memDXF(i).tipo = 3 Or memDXF(i).tipo = 10 Then
                If memDXF(i).Nvrt >= 1 Then
                    For k = 1 To memDXF(i).Nvrt
                        Index += 1
                        ne_agg += 1
                        If ne_agg = MaxArr + 1 Then
                            ne_agg = 1
                            Array.Resize(EntDis, Index + MaxArr)
                        End If
                        EntDis(Index).Tipo = 1
                        EntDis(Index).p.X = memDXF(i).Vert(k - 1).X
                        EntDis(Index).p.Y = memDXF(i).Vert(k - 1).Y
                        EntDis(Index).a.X = memDXF(i).Vert(k).X
                        EntDis(Index).a.Y = memDXF(i).Vert(k).Y
                    Next
                End If
            End If
        Next

        'Origine
        Origine.X = 0
        Origine.Y = 0

        'Libera memoria Riduce dimensioni vettore finale
        ReDim Preserve EntDis(Index)

    End Sub

    ''' <summary>
    ''' Turns a clockwise-from-north azimuth into that angle minus π/2, wrapped into [0, 2π): π/4
    ''' gives 7π/4 and π gives π/2.
    ''' </summary>
    Private Sub AzimutToDirez(ByRef angolo As Double)
        'conversione da azimut ad un senso assoluto
        angolo = angolo - (Math.PI / 2)
        If angolo < 0 Then
            angolo = 2 * Math.PI + angolo
        End If
    End Sub

    ''' <summary>
    ''' Converts a DXF circle into segments by the same rule as the circle command, 100 *
    ''' Sqrt(radius), so a radius of 0.5 after scaling gives 71, starting straight above the centre
    ''' and going clockwise. A radius below 0.000025 gives no segments; ne, ne_agg and ne_sup follow
    ''' the block growth rule of DisegnaDXF.
    ''' </summary>
    Private Sub CerchioToLine(ByVal idxE As Integer, ByRef ne As Integer, ByRef ne_agg As Integer, ByRef ne_sup As Integer)
        Dim NumSegm, i As Integer
        Dim Angolo As Double
        NumSegm = CType(Math.Sqrt((memDXF(idxE).TextHeight)) * 50 / 0.5, Integer)      'Calcolo dei segmenti su cui costruire il cerchio = 50 segmenti per 0.5 m
        Angolo = 0

        For i = 1 To NumSegm
            ne += 1
            ne_agg += 1
            If ne_agg = ne_sup + 1 Then
                ne_agg = 1
                Array.Resize(EntDis, ne + ne_sup)
            End If
            EntDis(ne).Tipo = 1
            EntDis(ne).p.X = memDXF(idxE).Vert(0).X + memDXF(idxE).TextHeight * Math.Sin(Angolo)
            EntDis(ne).p.Y = memDXF(idxE).Vert(0).Y + memDXF(idxE).TextHeight * Math.Cos(Angolo)
            Angolo = Angolo + (2 * Math.PI) / NumSegm
            EntDis(ne).a.X = memDXF(idxE).Vert(0).X + memDXF(idxE).TextHeight * Math.Sin(Angolo)
            EntDis(ne).a.Y = memDXF(idxE).Vert(0).Y + memDXF(idxE).TextHeight * Math.Cos(Angolo)

        Next i

    End Sub

    ''' <summary>
    ''' Splits a DXF arc into segments like CerchioToLine, with the count in proportion to the
    ''' opening. angle and ang2 hold 2π minus the DXF angles, so the arc runs from angle down to
    ''' ang2.
    ''' </summary>
    Private Sub ArcoToLine(ByVal idxE As Integer, ByRef ne As Integer, ByRef ne_agg As Integer, ByRef ne_sup As Integer)
        Dim NumSegm, i As Integer
        Dim Angolo, Apertura, Raggio As Double
        Raggio = memDXF(idxE).TextHeight
        ' Both angles are stored as 2π minus the DXF value, so start 0° and end 90° give 2π - 3π/2
        ' = π/2 here.
        Apertura = memDXF(idxE).angle - memDXF(idxE).ang2
        ' Brings the opening into (0, 2π], so an arc crossing 0° still gets a positive sweep.
        Do While Apertura <= 0
            Apertura = Apertura + 2 * Math.PI
        Loop
        Do While Apertura > 2 * Math.PI
            Apertura = Apertura - 2 * Math.PI
        Loop
        ' The full-circle count is scaled by the opening: radius 0.25 and a half circle give 50 *
        ' 0.5 = 25 segments, and at least one is always made.
        NumSegm = CType(Math.Sqrt(Raggio) * 50 / 0.5 * Apertura / (2 * Math.PI), Integer)
        If NumSegm < 1 Then NumSegm = 1
        Angolo = memDXF(idxE).angle

        For i = 1 To NumSegm
            ne += 1
            ne_agg += 1
            If ne_agg = ne_sup + 1 Then
                ne_agg = 1
                Array.Resize(EntDis, ne + ne_sup)
            End If
            EntDis(ne).Tipo = 1
            ' Cos of the stored angle and minus its Sin equal Cos and Sin of the DXF angle, so
            ' points sit at the DXF angle counted counterclockwise from +X; stepping the stored
            ' angle down walks counterclockwise from the start angle to the end angle.
            EntDis(ne).p.X = memDXF(idxE).Vert(0).X + Raggio * Math.Cos(Angolo)
            EntDis(ne).p.Y = memDXF(idxE).Vert(0).Y - Raggio * Math.Sin(Angolo)
            Angolo = Angolo - Apertura / NumSegm
            EntDis(ne).a.X = memDXF(idxE).Vert(0).X + Raggio * Math.Cos(Angolo)
            EntDis(ne).a.Y = memDXF(idxE).Vert(0).Y - Raggio * Math.Sin(Angolo)
        Next i

    End Sub

    ''' <summary>
    ''' Translates the form title and every control text through TradGlob.TraduciDaMemoria,
    ''' recursing into containers and tool strips, then translates the tool strips placed directly
    ''' on the form.
    ''' </summary>
    Private Sub TraduciInterfaccia()

        ' Traduci il testo del titolo del form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci il testo dei controlli contenuti nel Form
        TraduciControlli(Me.Controls)

        ' Traduzione delle ToolStrip e dei menù del Form
        If TypeOf Me Is Form Then
            For Each ctr As Object In Me.Controls
                If TypeOf ctr Is ToolStrip Then TraduciToolStrip(CType(ctr, ToolStrip))
                If TypeOf ctr Is ToolStripMenuItem Then TraduciToolStripMenuItems(CType(ctr, ToolStripMenuItem))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recursive walk over a control collection: buttons, labels, check boxes, radio buttons, tab
    ''' pages and group boxes get their Text translated, tool strips go to TraduciToolStrip, and any
    ''' control with children is walked in turn.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)

        ' Ciclo di tutti i controlli all'interno del contenitore
        For Each ctl As Control In controls

            ' Verifica il tipo per tradurne il testo
            Select Case True
                Case TypeOf ctl Is Button
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is Label
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is CheckBox
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is RadioButton
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is TabPage
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is GroupBox
                    ctl.Text = TradGlob.TraduciDaMemoria(ctl.Text)
                Case TypeOf ctl Is ToolStrip
                    TraduciToolStrip(CType(ctl, ToolStrip))
                Case Else
                    'Nessuna traduzione
            End Select

            ' Ricerca e traduzione dei controlli contenuti (es. Panel)
            If ctl.HasChildren Then TraduciControlli(ctl.Controls)
        Next

    End Sub

    ''' <summary>
    ''' Translates text and tooltip of tool strip buttons, labels and drop-down buttons and the text
    ''' of menu items, descending into the children of menus and drop-downs.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        ' Traduce tutti gli elementi contenuti nel ToolStrip, compresi i menù e i loro sottoelementi
        For Each ctr As ToolStripItem In toolStrip.Items

            If TypeOf ctr Is ToolStripButton OrElse TypeOf ctr Is ToolStripLabel Then
                ctr.Text = TradGlob.TraduciDaMemoria(ctr.Text)
                ctr.ToolTipText = TradGlob.TraduciDaMemoria(ctr.ToolTipText)
            ElseIf TypeOf ctr Is ToolStripMenuItem Then
                ctr.Text = TradGlob.TraduciDaMemoria(ctr.Text)
                ' Traduzione degli elementi inclusi (anche su livelli di profondità successivi)
                TraduciToolStripMenuItems(CType(ctr, ToolStripMenuItem))
            ElseIf TypeOf ctr Is ToolStripDropDownButton Then
                ctr.Text = TradGlob.TraduciDaMemoria(ctr.Text)
                ctr.ToolTipText = TradGlob.TraduciDaMemoria(ctr.ToolTipText)
                TraduciToolStripDropDownButton(CType(ctr, ToolStripDropDownButton))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Translates text and tooltip of each drop-down item and recurses into nested menu items to
    ''' any depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        Dim txt As String

        ' Se il controllo è un menuitem, verifica anche gli elementi inclusi
        For Each itm As ToolStripItem In menuItem.DropDownItems
            txt = itm.Text
            itm.Text = TradGlob.TraduciDaMemoria(txt)
            txt = itm.ToolTipText
            itm.ToolTipText = TradGlob.TraduciDaMemoria(txt)
            If TypeOf itm Is ToolStripMenuItem Then TraduciToolStripMenuItems(CType(itm, ToolStripMenuItem))
        Next

    End Sub

    ''' <summary>
    ''' Same as TraduciToolStripMenuItems for the items of a drop-down button, with nested menu
    ''' items handed on to that method.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        Dim txt As String

        ' Verifica anche gli elementi inclusi nel pulsante a discesa
        For Each itm As ToolStripItem In dropDownButton.DropDownItems
            txt = itm.Text
            itm.Text = TradGlob.TraduciDaMemoria(txt)
            txt = itm.ToolTipText
            itm.ToolTipText = TradGlob.TraduciDaMemoria(txt)
            If TypeOf itm Is ToolStripMenuItem Then TraduciToolStripMenuItems(CType(itm, ToolStripMenuItem))
        Next

    End Sub

#Region "      DICHIARAZIONE DI STRUTTURE        "

    ''' <summary>
    ''' One library symbol: NumL lines stored as 2 * NumL vertices in Vert(1) to Vert(2 * NumL),
    ''' where line k runs from Vert(2k-1) to Vert(2k) and Vert(0) is unused; Orig is the insertion
    ''' point in the same real units.
    ''' </summary>
    Private Structure Simboli
        Public id As Short      'id deve iniziare da 1
        Public Nome As String
        Public NumL As Short        'Numero di Linee custom (2 vertici = 1 linea) 2 linee = 4 vertici
        Public Orig As PointF
        Public Vert() As PointF
    End Structure

    ''' <summary>
    ''' One drawing segment from p to a in real units; Tipo 1 is drawn and 0 marks a deleted entry.
    ''' </summary>
    Private Structure Tratto
        Public Tipo As Short
        Public p As PointF
        Public a As PointF
    End Structure

#End Region

End Class
