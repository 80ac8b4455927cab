' Hosts a small drawing editor for line-type symbols: the user draws segments in a model window of
' X 0 to 1 and Y -0.5 to 0.5, shown at 500 pixels per unit on PicCAD, and stores them as named
' entries that are read from and written back to linepatt.txt. Clicks and typed "x,y" text both
' reach InviaComando, which sets the active command and step in VarCmdP and VarCmdS and passes
' coordinates through CompletaComando to the line, circle or delete routines. Line, circle,
' delete, clear-all and import first write the previous EntDis to a rotating set of undo files in
' ThpTempDir, which AnnullaAzione reads back. The finished drawing lives in a bitmap redrawn after
' each model change, while each mouse move copies it to a second bitmap for guides, highlights and
' object-snap markers. A .thp project import can also load segments, and closing with BtnClose
' rewrites the list file.
Imports System.Drawing.Text
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate

''' <summary>
''' EntDis and EntSimb are both used from index 1 and slot 0 stays empty, so GetUpperBound(0) equals
''' the number of stored items and every loop over them starts at 1.
''' </summary>
Public Class frmEdLine
    'Definisce la struttura dado che i dati sono eterogenei
    Private Structure Tratto
        ''' <summary>
        ''' Only Tipo 0 and 1 are produced here: circles are stored as chains of type 1 chords, and
        ''' deleted segments keep their slot with Tipo set to 0.
        ''' </summary>
        Dim Tipo As Short   '0=Inutilizzato, 1=Linea definita da due punti, 2=Cerchio definito da centro e da punto sulla periferia
        Dim p As PointF     'Primo punto: lineare e circolare
        Dim a As PointF     'Secondo punto: lineare e circolare
    End Structure

    ''' <summary>
    ''' One line-type entry as read from or written to linepatt.txt; Vert holds 2 × NumL points from
    ''' index 1, so segment l runs from Vert(2l-1) to Vert(2l), and an empty Nome marks an entry
    ''' deleted in this session.
    ''' </summary>
    Private Structure TipoLinea
        Dim id As Short
        Dim Nome As String
        Dim NumL As Short   'Numero di linee elementari compositrici il simbolo
        Dim Vert() As PointF    'Definito sui relativi di ciascuna macroposizione
        Dim TipoRacc As Short       '0 = non specificato, 1 = line con linetype esterno, 2 = linetype esterno, 3 = linetype esterno + line
    End Structure

    ''' <summary>
    ''' Folder for the thedline*.tml undo files; it is read in Load, so it has to be assigned before
    ''' the form is shown.
    ''' </summary>
    Public Property ThpTempDir As String
    ''' <summary>
    ''' Folder holding linepatt.txt, read in Load through CaricaTipiLinea and rewritten when the
    ''' form is closed with BtnClose.
    ''' </summary>
    Public Property ThpResDir As String
    ''' <summary>
    ''' Set to False by BtnClose after saving and to True by BtnAnnulla, so the caller can tell how
    ''' the form was left.
    ''' </summary>
    Public Property Annulla As Boolean
    '----------------------------------------------------------------------
    Private MemUndo As System.IO.BinaryWriter
    ''' <summary>
    ''' MemUndo is reopened on a fresh thedline1.tml by ReindirFileUndo and closed again by
    ''' MemEntDis after each snapshot; ReadUndo is used only inside AnnullaAzione.
    ''' </summary>
    Private ReadUndo As System.IO.BinaryReader
    '----------------------------------------------------------------------
    Private BufferBitmapPic As Bitmap                   'Definizione delle aree per la gestione grafica dei disegni
    Private BufferGraphicPic As Drawing.Graphics
    ''' <summary>
    ''' BufferBitmapPic holds the finished drawing and is redrawn only when the model changes;
    ''' BufferBitmapTemp receives a copy of it on each mouse move plus the transient guides, so the
    ''' overlay never alters the main image.
    ''' </summary>
    Private BufferBitmapTemp As Bitmap
    Private BufferGraphicTemp As Drawing.Graphics
    '----------------------------------------------------------------------
    Private EntDis() As Tratto      'Entità disegnate
    ''' <summary>
    ''' Line types loaded from linepatt.txt plus those added in this session.
    ''' </summary>
    Private EntSimb() As TipoLinea      'Simboli disegnati
    ''' <summary>
    ''' Id of the entry last loaded by LeggiSimbolo; ModificaSimbolo writes it back and passes it to
    ''' NomeValido so the entry may keep its own name.
    ''' </summary>
    Private idSimbAttivo As Short
    '----------------------------------------------------------------------
    Private FinX As Short
    ''' <summary>
    ''' FinX and FinY are the last pixel column and row of PicCAD; FinY anchors the Y flip in the
    ''' coordinate conversions.
    ''' </summary>
    Private FinY As Short
    ''' <summary>
    ''' Used as the scale from model units to pixels: one model unit spans 500 pixels, so the X
    ''' range 0..1 covers 500 columns.
    ''' </summary>
    Private Const FattScreen As Short = 500     'Lunghezza, in caratteri mm., della scala orizzontale
    ''' <summary>
    ''' Tolerance for treating two points as coincident and two lines as parallel.
    ''' </summary>
    Private Const Teta As Single = 0.0001       'piccolo fattore per la comparazione
    '----------------------------------------------------------------------
    Private Osnap(4) As Boolean
    ''' <summary>
    ''' True when at least one of Osnap(1..4) is on; set in ImpostaOsnap.
    ''' </summary>
    Private SnapOggetto As Boolean
    ''' <summary>
    ''' Snap kind found by the last mouse move: 0 for none, otherwise the codes 1..4 of
    ''' CoordByOsnap.
    ''' </summary>
    Private ValTipoSnap As Short
    '----------------------------------------------------------------------
    Private MaxX As Single
    Private MaxY As Single
    ''' <summary>
    ''' The conversions subtract MinX and MinY, so they are the model coordinates at the left edge
    ''' and at the bottom row FinY.
    ''' </summary>
    Private MinX As Single
    Private MinY As Single
    '----------------------------------------------------------------------
    Private StriCmd As String
    ''' <summary>
    ''' Active command name: "linea", "cerchio", "cancella" or empty.
    ''' </summary>
    Private VarCmdP As String
    ''' <summary>
    ''' Step of the active command: 0 none, 1 waiting for the first point, 2 waiting for the second;
    ''' a finished segment only sends it back to 1, so the command stays active for further input.
    ''' </summary>
    Private VarCmdS As Short
    '----------------------------------------------------------------------
    Private P1Click As PointF       'Registra il primo punto selezionato
    Private P2Click As PointF       'Registra il secondo punto selezionato
    '----------------------------------------------------------------------
    Private StrEstr() As String     'Stringa di appoggio alla funzione estrai
    '----------------------------------------------------------------------
    Private Salva As Boolean        'Valore vero se si è realmente salvato qualcosa
    ''' <summary>
    ''' Read once when the form is created; every message passed to TradGlob.Traduci uses it.
    ''' </summary>
    Private striLingua As String = ConfigManager.GetSetting("Language", "ITA")      'Lingua attiva

    ''' <summary>
    ''' Builds the screen buffers sized to PicCAD, sets the model window to X 0..1 and Y -0.5..0.5
    ''' and fills ListTipoRacc; BufferGraphicTemp is not created here but on each mouse move by
    ''' RefreshScreen.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()        ' Aggiungere qualsiasi inizializzazione dopo la chiamata a InitializeComponent().
        'Traduzione dell'interfaccia
        TraduciInterfaccia()
        '-----------------------------------------------------------------
        PicCAD.BackColor = Color.Black                          'Il colore di sfondo è nero
        '-----------------------------------------------------------------
        BufferBitmapPic = New Bitmap(PicCAD.Size.Width, PicCAD.Size.Height, PicCAD.CreateGraphics)
        BufferGraphicPic = Graphics.FromImage(BufferBitmapPic)      'Crea un'area di disegno (graphics)
        ' The persistent buffer uses the fastest rendering settings; the overlay gets the default
        ' ones in RefreshScreen.
        SetGDIPerformance(BufferGraphicPic, 0)
        BufferGraphicPic.Clear(PicCAD.BackColor)                    'Inizializza lo sfondo
        BufferBitmapTemp = New Bitmap(PicCAD.Size.Width, PicCAD.Size.Height, PicCAD.CreateGraphics)
        'Disegna, se presente, il contenuto della ScreenNormal
        If Not BufferBitmapPic Is Nothing Then
            BufferGraphicPic.DrawImage(BufferBitmapPic, 0, 0)
        End If
        '-----------------------------------------------------------------
        ReDim EntDis(0)
        ' With EntDis above, both arrays now hold only the unused slot 0: no segments and no line
        ' types yet.
        ReDim EntSimb(0)
        FinX = PicCAD.Width - 1
        FinY = PicCAD.Height - 1
        '------------------------------------------------------------------
        'Dimensiona i dati di riferimento delle coordinate e i Dati GIS
        MaxX = 1
        ' With MinX = 0 and MinY = -0.5, model point (0, -0.5) maps to pixel (0, FinY) and (1,
        ' 0.5) to (500, FinY - 500).
        MaxY = 0.5
        MinX = 0
        MinY = -0.5
        '------------------------------------------------------------------
        ListTipoRacc.Items.Add(TradGlob.Traduci("Nessuno", striLingua, "TabMsg"))
        ' Items are added in the order of the TipoRacc codes 0 to 3, so SelectedIndex is stored
        ' directly as TipoRacc.
        ListTipoRacc.Items.Add(TradGlob.Traduci("Con tipo linea", striLingua, "TabMsg"))
        ListTipoRacc.Items.Add(TradGlob.Traduci("Con linea continua", striLingua, "TabMsg"))
        ListTipoRacc.Items.Add(TradGlob.Traduci("Motivo aggiunto dopo", striLingua, "TabMsg"))
        '------------------------------------------------------------------
        Salva = False
    End Sub

    ''' <summary>
    ''' A left click becomes the same "x,y" text a user could type, and it is sent only while a
    ''' command is waiting for a point.
    ''' </summary>
    Private Sub PicCAD_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD.MouseDown
        Dim PointMouse As PointF
        If e.Button.ToString = "Left" Then
            'Esecuzione click sinistro
            PointMouse.X = e.X
            PointMouse.Y = e.Y
            ' Grid snapping is applied in pixels before conversion, so the clicked point lands on
            ' a 10-pixel grid node.
            If BtnGrid.Checked Then SnapToGrid(PointMouse.X, PointMouse.Y)
            ' ToString follows the current culture; replacing the decimal comma with a dot keeps
            ' the comma free as the X/Y separator and lets Val in EstraiCordinate read the
            ' numbers. Example: 0,25 and 0,1 become "0.25,0.1".
            StriCmd = ScreenToRealX(PointMouse.X).ToString.Replace(",", ".") & "," & ScreenToRealY(PointMouse.Y).ToString.Replace(",", ".")
            ' Without an active command the text is dropped here, so a stray click never reaches
            ' the unknown-command message in InviaComando.
            If VarCmdP <> "" Then
                If VarCmdS > 0 Then
                    InviaComando(StriCmd)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws the overlay on each move: copies the finished drawing, adds cross-hair guides,
    ''' highlights the segment under the cursor, marks any snap point and shows the rubber band for
    ''' the pending line or circle, then copies the result to PicCAD.
    ''' </summary>
    Private Sub PicCAD_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicCAD.MouseMove
        Dim Pen_tmp As Pen
        Dim PunCur, Ps As PointF
        Dim iSel As Short
        '---------------------------------------------------------------
        If RefreshScreen() = False Then Return
        Pen_tmp = New Pen(Brushes.White)
        '----------------------------------------------------------------
        PunCur.X = e.X
        PunCur.Y = e.Y
        ' Same grid rounding as a click, so the guides and the coordinate label show where a click
        ' would land.
        If BtnGrid.Checked Then SnapToGrid(PunCur.X, PunCur.Y)
        ' Ps starts as the model position of the cursor and may be replaced by the snap point
        ' below, so the rubber band follows the snap.
        Ps.X = ScreenToRealX(PunCur.X)
        Ps.Y = ScreenToRealY(PunCur.Y)
        '----------------------------------------------------------------
        '   Disegnare le linee guida ORTOGONALI
        '----------------------------------------------------------------
        BufferGraphicTemp.DrawLine(Pens.Green, 0, PunCur.Y, FinX, PunCur.Y)   'Linea guida orizzontale 
        BufferGraphicTemp.DrawLine(Pens.Red, PunCur.X, 0, PunCur.X, FinY)     'Linea guida verticale sinistro
        LblCoord.Text = Ps.X.ToString.Trim & " ; " & Ps.Y.ToString.Trim
        '----------------------------------------------------------------
        'Se esiste uno snap oggetto selezionare l'entità più vicina
        '----------------------------------------------------------------
        Call SelezioneCAD(e.X, e.Y, iSel)
        ' iSel is the first segment within the 6-pixel selection box; passing it in lets
        ' CoordByOsnap skip its own search.
        If iSel > 0 Then
            Call EvidenziaDin(iSel)
            If SnapOggetto Then
                Call CoordByOsnap(Ps.X, Ps.Y, iSel, Ps, ValTipoSnap)
                If ValTipoSnap > 0 Then
                    ' Markers are drawn only while the line command is active.
                    If SiSimboloOsnap() Then
                        DisegnaSimboloSnap(ValTipoSnap, Ps.X, Ps.Y, BufferGraphicTemp)
                    End If
                End If
            Else
                ' ValTipoSnap is reset only when a segment is under the cursor and snapping is
                ' off; otherwise it keeps the value from the last move.
                ValTipoSnap = 0
            End If
        End If
        Select Case VarCmdP
            Case "linea"
                'Dopo che è stato inserito il primo punto disegnare la linea elastica dal punto di partenza alla posizione attuale
                If VarCmdS = 2 Then
                    ' P1Click is the first point stored at step 1, so the elastic line runs from
                    ' it to the current, possibly snapped, position.
                    BufferGraphicTemp.DrawLine(Pen_tmp, RealToScreenX(P1Click.X), RealToScreenY(P1Click.Y), RealToScreenX(Ps.X), RealToScreenY(Ps.Y))
                End If
            Case "cerchio"
                If VarCmdS = 2 Then
                    Dim rXSic As Single
                    ' Radius in model units; multiplying by FattScreen gives pixels, so a radius
                    ' of 0.1 draws a circle 100 pixels wide.
                    rXSic = System.Math.Sqrt((P1Click.X - Ps.X) ^ 2 + (P1Click.Y - Ps.Y) ^ 2)
                    ' Previews stop above a radius of 0.5, half the X range; the fit check in
                    ' DisegnaCerchio is stricter.
                    If rXSic <= 0.5 Then
                        BufferGraphicTemp.DrawEllipse(Pen_tmp, RealToScreenX(P1Click.X) - rXSic * FattScreen, RealToScreenY(P1Click.Y) - rXSic * FattScreen, 2 * rXSic * FattScreen, 2 * rXSic * FattScreen)
                    End If
                End If
        End Select
        Pen_tmp.Dispose()
        If Not BufferBitmapTemp Is Nothing Then
            ' The overlay is composed off-screen and copied to the control in a single DrawImage
            ' call.
            Using gPic As Graphics = Me.PicCAD.CreateGraphics
                gPic.DrawImage(BufferBitmapTemp, 0, 0)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Enter sends the trimmed command-line text through the same path as toolbar buttons and
    ''' clicks, then clears the box; an empty line does nothing.
    ''' </summary>
    Private Sub RigaComando_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RigaComando.KeyUp
        Dim pp As String
        If e.KeyCode = Keys.Return Then
            pp = RigaComando.Text.Trim
            If pp.Length > 0 Then
                InviaComando(pp)
                RigaComando.Text = ""
            ElseIf pp.Length = 0 Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sizes the form around BtnClose, clears leftover undo files and starts a new undo chain
    ''' before loading the line types.
    ''' </summary>
    Private Sub frmEdLIne_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim OffX As Short
        Dim OffY As Short

        'Cambiare i colori di background
        Me.BackColor = GetColorTheme(1)

        ' OffX and OffY are the border and title sizes, so the client area ends 6 pixels right of
        ' and 3 pixels below BtnClose.
        OffX = Me.Width - Me.ClientRectangle.Width
        OffY = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + OffX + 6
        Me.Height = BtnClose.Top + BtnClose.Height + OffY + 3

        'Inizializzazione variabili
        Call CancellaFileTemp()
        ' CancellaFileTemp has to run first, otherwise it would remove this file; the first undo
        ' file holds only the flag 0, which AnnullaAzione treats as nothing to restore.
        MemUndo = New System.IO.BinaryWriter(System.IO.File.Open(ThpTempDir & "\thedline1.tml", IO.FileMode.Create))
        MemUndo.Write(CShort(0))
        MemUndo.Close()
        ' Needs ThpResDir; without linepatt.txt the list simply stays empty.
        CaricaTipiLinea()
    End Sub

    ''' <summary>
    ''' Frames PicCAD in black, draws the top and side bars, the icon and a grey line along the top
    ''' of the client area; nothing here touches the drawing buffers.
    ''' </summary>
    Private Sub FrmEdLIne_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'Schermo nero
        e.Graphics.FillRectangle(Brushes.Black, PicCAD.Left - 3, PicCAD.Top - 3, PicCAD.Width + 6, PicCAD.Height + 6)
        'Barra superiore
        e.Graphics.DrawImage(My.Resources.barra_sup_c, PicCAD.Left, 0, PicCAD.Width, PicCAD.Top)
        'Barra laterale
        e.Graphics.DrawImage(My.Resources.barra_lat, PicCAD.Left - 20, PicCAD.Top, 20, PicCAD.Height)
        '---------------------------------------------------------------------------------------
        'Disegno dell'immagine ed intestazione
        e.Graphics.DrawImage(My.Resources.edit_line_64, BtnClose.Left - 34, BtnImpTHP.Top + BtnImpTHP.Height + 60, 64, 64)
        '---------------------------------------------------------------------------------------
        'Disegno della linea
        Using MyPen As Pen = New Pen(Color.DarkGray, 1.0F)
            e.Graphics.DrawLine(MyPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    Private Sub BtnLinea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLinea.Click
        InviaComando("linea")
    End Sub

    Private Sub BtnCerchio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCerchio.Click
        InviaComando("cerchio")
    End Sub

    Private Sub BtnCancella_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancella.Click
        InviaComando("cancella")
    End Sub

    Private Sub BtnCancTutto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancTutto.Click
        InviaComando("canctutto")
    End Sub

    Private Sub BtnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUndo.Click
        InviaComando("annulla")
    End Sub

    Private Sub BtnGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGrid.Click
        ' Redraws the persistent buffer so the grid dots appear or disappear with the button
        ' state.
        Call DisegnaGrafica(BufferGraphicPic)
    End Sub

    Private Sub BtnSnap1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSnap1.Click
        ' Each of the four snap buttons rebuilds the whole Osnap array from the buttons' Checked
        ' states.
        Call ImpostaOsnap()
    End Sub

    Private Sub BtnSnap2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSnap2.Click
        Call ImpostaOsnap()
    End Sub

    Private Sub BtnSnap3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSnap3.Click
        Call ImpostaOsnap()
    End Sub
    Private Sub BtnSnap4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSnap4.Click
        Call ImpostaOsnap()
    End Sub

    ''' <summary>
    ''' Saving happens on every close through this button; Salva is checked only on the cancel path.
    ''' </summary>
    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        'Prima di chiudere la finestra bisogna salvare i tipi linea che già non sono stati cancellati e quelli che sono stati aggiunti
        SalvaListaLinee()
        Annulla = False
        Me.Close()
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        ' The confirmation appears only when a line type was added, changed or deleted; answering
        ' No keeps the form open.
        If Salva Then
            If MessageBox.Show(TradGlob.Traduci("Chiudere la finestra senza aggiornare la lista dei tipi linea?", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If
        Annulla = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Selecting a name loads that line type into EntDis and redraws it, replacing the current
    ''' drawing without an undo snapshot.
    ''' </summary>
    Private Sub ListSimboli_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListSimboli.SelectedIndexChanged
        Dim nomeSimb As String
        If ListSimboli.SelectedItem Is Nothing Then Exit Sub
        nomeSimb = ListSimboli.SelectedItem.ToString
        Call LeggiSimbolo(IdxSimboloByNome(nomeSimb))
    End Sub

    Private Sub BtnAgg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAgg.Click
        AggiungiSimbolo()
    End Sub

    Private Sub BtnModif_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnModif.Click
        ModificaSimbolo()
    End Sub

    Private Sub BtnCanc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCanc.Click
        CancellaSimbolo()
    End Sub
    ''' <summary>
    ''' Lets the user pick a .thp project file and hands the path to ImportaFileTHP; cancelling the
    ''' dialog changes nothing.
    ''' </summary>
    Private Sub BtnImpTHP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImpTHP.Click
        Dim FileDBF As String                           'Variabili ausiliarie
        Dim finddlg As OpenFileDialog = New OpenFileDialog
        finddlg.FileName = ""
        finddlg.Filter = TradGlob.Traduci("File progetto di ", striLingua, "TabMsg") & ConfigManager.GetSetting("AppName", "Drasanex") & " (*.thp)|*.thp"
        finddlg.FilterIndex = 0
        If finddlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FileDBF = finddlg.FileName
            ImportaFileTHP(FileDBF)
        End If
        finddlg.Dispose()
        finddlg = Nothing
    End Sub

    '------------------------------------------------------------
    ' FUNZIONI E SUBROUTINE INTERNE
    '------------------------------------------------------------
    Private Sub SetGDIPerformance(ByRef BufferGraphic As Drawing.Graphics, ByVal Qualita As Short)
        ' Mode 0 trades quality for speed and mode 1 restores defaults; any other value leaves the
        ' settings unchanged.
        Select Case Qualita
            Case 0
                BufferGraphic.TextRenderingHint = TextRenderingHint.SingleBitPerPixel
                BufferGraphic.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                BufferGraphic.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
            Case 1
                BufferGraphic.TextRenderingHint = TextRenderingHint.SystemDefault
                BufferGraphic.SmoothingMode = Drawing2D.SmoothingMode.Default
                BufferGraphic.CompositingQuality = Drawing2D.CompositingQuality.Default
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds a buffer from the model: clears it to the background colour, adds the grid dots if
    ''' enabled, draws every segment with Tipo 1 and copies BufferBitmapPic to PicCAD; every model
    ''' change ends with a call here on BufferGraphicPic.
    ''' </summary>
    Private Sub DisegnaGrafica(ByVal BufferGraphic As Drawing.Graphics)
        Dim i As Short
        Dim j As Short
        Dim pn As Pen = New Pen(Brushes.White)
        'Disegna il background
        BufferGraphic.Clear(PicCAD.BackColor)
        'Disegna la griglia se richiesto
        pn.Width = 1
        If BtnGrid.Checked Then
            ' A dot every 10 pixels over 0..500 matches the 10-pixel rounding of SnapToGrid.
            For i = 0 To 500 Step 10
                For j = 0 To 500 Step 10
                    BufferGraphic.FillRectangle(Brushes.LightYellow, i, j, 1, 1)
                Next
            Next
        End If
        'Disegnare l'entità
        For i = 1 To EntDis.GetUpperBound(0)
            ' Deleted segments (Tipo 0) are skipped but keep their index.
            If EntDis(i).Tipo = 1 Then
                BufferGraphic.DrawLine(pn, RealToScreenX(EntDis(i).p.X), RealToScreenY(EntDis(i).p.Y), RealToScreenX(EntDis(i).a.X), RealToScreenY(EntDis(i).a.Y))
            End If
        Next
        pn.Dispose()
        'Disegna, se presente, il contenuto della ScreenNormal
        If Not BufferBitmapPic Is Nothing Then
            Using gPic As Graphics = Me.PicCAD.CreateGraphics
                gPic.DrawImage(BufferBitmapPic, 0, 0)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Starts each overlay frame by creating a Graphics on BufferBitmapTemp and copying the
    ''' finished drawing into it; returns False if any step throws, and the caller then skips the
    ''' frame.
    ''' </summary>
    Private Function RefreshScreen() As Boolean
        Try
            ' Disposing the previous Graphics before creating the next keeps only one per bitmap
            ' alive.
            If Not BufferGraphicTemp Is Nothing Then BufferGraphicTemp.Dispose()
            BufferGraphicTemp = Graphics.FromImage(BufferBitmapTemp)
            SetGDIPerformance(BufferGraphicTemp, 1)
            BufferGraphicTemp.DrawImage(BufferBitmapPic, 0, 0)
            RefreshScreen = True
        Catch ex As Exception
            RefreshScreen = False
        End Try
    End Function

    ''' <summary>
    ''' Rounds pixel coordinates to the nearest multiple of 10, halves going up: 14 gives 10 and 15
    ''' gives 20.
    ''' </summary>
    Private Sub SnapToGrid(ByRef X As Single, ByRef Y As Single)
        X = Int((X + 5.0) / 10.0) * 10.0
        Y = Int((Y + 5.0) / 10.0) * 10.0
    End Sub

    ''' <summary>
    ''' Model X to pixel column: (x - MinX) × 500, so 0.25 becomes 125.
    ''' </summary>
    Private Function RealToScreenX(ByVal CoordX As Single) As Single
        RealToScreenX = CoordX * FattScreen - MinX * FattScreen
    End Function

    ''' <summary>
    ''' Y grows upward in the model but downward on screen, so the offset from MinY is subtracted
    ''' from FinY; with FinY = 500, y = 0 gives row 250.
    ''' </summary>
    Private Function RealToScreenY(ByVal CoordY As Single) As Single
        RealToScreenY = FinY - (CoordY * FattScreen - MinY * FattScreen)
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenX: column 125 gives 0.25.
    ''' </summary>
    Private Function ScreenToRealX(ByVal CoordX As Single) As Single
        ScreenToRealX = (CoordX + MinX * FattScreen) / FattScreen
    End Function

    ''' <summary>
    ''' Inverse of RealToScreenY: with FinY = 500, row 250 gives (500 - 250 - 250) / 500 = 0.
    ''' </summary>
    Private Function ScreenToRealY(ByVal CoordY As Single) As Single
        ScreenToRealY = (FinY + MinY * FattScreen - CoordY) / FattScreen
    End Function

    ''' <summary>
    ''' Two-step line command: step 1 stores the start point, step 2 records an undo snapshot,
    ''' appends the segment and returns to step 1 so the next input starts a new line.
    ''' </summary>
    Private Sub DisegnaLinea(ByVal StriCmd As String)
        Dim PointInp As PointF
        Dim vt As Short

        ' Text without a comma or outside the model window is rejected in EstraiCordinate and
        ' leaves the step unchanged.
        If EstraiCordinate(StriCmd, PointInp, vt) Then
            If VarCmdS = 1 Then
                'Memorizza le coordinate acquisite
                P1Click = PointInp
                VarCmdS = 2
                LblIstruz.Text = TradGlob.Traduci("X,Y fine linea", striLingua, "TabMsg")
            ElseIf VarCmdS = 2 Then
                'Effettua il comando di disegno linea
                If Math.Abs(P1Click.X - PointInp.X) < Teta And Math.Abs(P1Click.Y - PointInp.Y) < Teta Then Exit Sub
                'Memorizza in ReadUndo.tml
                ReindirFileUndo()
                ' ReindirFileUndo has opened a fresh thedline1.tml and the flag 1 tells
                ' AnnullaAzione that an EntDis state follows; a point within Teta of the start has
                ' already returned above, so it leaves no undo entry.
                MemUndo.Write(CShort(1))
                ' MemEntDis writes the pre-change EntDis and closes the writer, so the next
                ' snapshot needs another ReindirFileUndo first.
                Call MemEntDis()
                'Disegna la linea che parte da P1Click e che arriva a PointInput
                Dim idxX As Short = EntDis.GetUpperBound(0) + 1          'Estende EntDis
                ' Appends after the last slot, deleted ones included, so existing indices never
                ' shift.
                ReDim Preserve EntDis(idxX)
                EntDis(idxX).Tipo = 1
                EntDis(idxX).p = P1Click
                EntDis(idxX).a = PointInp
                Call DisegnaGrafica(BufferGraphicPic)
                ' Back to step 1 with the same command, ready for the next line.
                VarCmdS = 1
                LblIstruz.Text = TradGlob.Traduci("X,Y inizio linea", striLingua, "TabMsg")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two-step circle command: step 1 stores the centre, step 2 takes the radius from the second
    ''' point, checks that the circle fits the model window and stores it as a closed chain of
    ''' straight segments.
    ''' </summary>
    Private Sub DisegnaCerchio(ByVal StriCmd As String)
        Dim PointInp As PointF
        Dim vt As Short

        If EstraiCordinate(StriCmd, PointInp, vt) Then
            If VarCmdS = 1 Then
                'Memorizza le coordinate acquisite
                P1Click = PointInp
                VarCmdS = 2
                LblIstruz.Text = TradGlob.Traduci("X,Y fine raggio", striLingua, "TabMsg")
            ElseIf VarCmdS = 2 Then
                'Effettua il comando di disegno cerchio
                If Math.Abs(P1Click.X - PointInp.X) < Teta And Math.Abs(P1Click.Y - PointInp.Y) < Teta Then Exit Sub
                'Disegna l'entità cerchio definita da Cerchio, Raggio e NSeg
                Dim i, j, NSeg As Short
                Dim fir As Single
                Dim rcer As Single
                ' Example: centre (0.5, 0) and point (0.5, 0.25) give a radius of 0.25.
                rcer = System.Math.Sqrt((P1Click.X - PointInp.X) ^ 2 + (P1Click.Y - PointInp.Y) ^ 2)
                ' The whole circle must lie in X 0..1 and Y -0.5..0.5; with centre (0.5, 0) the
                ' largest accepted radius is 0.5.
                If P1Click.X + rcer > 1 Or P1Click.X - rcer < 0 Or P1Click.Y + rcer > 0.5 Or P1Click.Y - rcer < -0.5 Then
                    MessageBox.Show(TradGlob.Traduci("Raggio troppo elevato. Selezionare un altro punto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                'Memorizza in ReadUndo.tml
                ReindirFileUndo()
                ' The snapshot covers every chord added below, so one undo removes the whole
                ' circle.
                MemUndo.Write(CShort(1))
                Call MemEntDis()
                ' The segment count grows with the square root of the radius: 0.25 gives 0.5 × 50
                ' / 0.5 = 50 chords, and 0.01 gives 10.
                NSeg = CShort(System.Math.Sqrt(rcer) * 50 / 0.5)
                ' Angles are measured from +Y with X taken from the sine, so the first vertex sits
                ' straight above the centre and the chain runs clockwise.
                fir = 0
                For j = 1 To NSeg
                    i = EntDis.GetUpperBound(0) + 1
                    ReDim Preserve EntDis(i)
                    EntDis(i).Tipo = 1
                    EntDis(i).p.X = P1Click.X + rcer * Math.Sin(fir)
                    EntDis(i).p.Y = P1Click.Y + rcer * Math.Cos(fir)
                    ' Each chord ends where the next begins, in steps of 2π/NSeg; the last one
                    ' ends at 2π, back on the first vertex up to rounding.
                    fir += 2 * Math.PI / NSeg
                    EntDis(i).a.X = P1Click.X + rcer * Math.Sin(fir)
                    EntDis(i).a.Y = P1Click.Y + rcer * Math.Cos(fir)
                Next
                Call DisegnaGrafica(BufferGraphicPic)
                VarCmdS = 1
                LblIstruz.Text = TradGlob.Traduci("X,Y centro cerchio", striLingua, "TabMsg")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delete command: each point removes the first segment within the selection box; the step
    ''' stays at 1, so further points keep deleting.
    ''' </summary>
    Private Sub CancellaDisegno(ByVal StriCmd As String)
        Dim PointInp As PointF
        Dim Snap_i As Short
        Dim vt As Short

        If EstraiCordinate(StriCmd, PointInp, vt) Then
            If VarCmdS = 1 Then
                'Cancella l'entità che è stata selezionata
                'Memorizza la selezione in ReadUndo.tml
                Call SelezioneCAD(RealToScreenX(PointInp.X), RealToScreenY(PointInp.Y), Snap_i)
                ' SelezioneCAD works in pixels, so the model point was converted back; 0 means
                ' nothing lies within the 6-pixel box, and then no undo entry is written.
                If Snap_i > 0 Then
                    ReindirFileUndo()
                    MemUndo.Write(CShort(1))
                    Call MemEntDis()
                    ' Deletion only sets Tipo to 0, so the slot and every index after it stay in
                    ' place while the undo file still holds the old Tipo.
                    EntDis(Snap_i).Tipo = 0
                    Call DisegnaGrafica(BufferGraphicPic)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the drawing after saving it to the undo chain, so Annulla can bring every segment
    ''' back.
    ''' </summary>
    Private Sub CancellaTutto()
        'Memorizza in ReadUndo.tml
        ReindirFileUndo()
        MemUndo.Write(CShort(1))
        Call MemEntDis()
        ReDim EntDis(0)
        'Disegna il background e la griglia se richiesto
        Call DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Dispatches one input string: the three command names start a mode at step 1, "annulla" and
    ''' "canctutto" act at once, and any other text is taken as coordinates for the active mode.
    ''' </summary>
    Private Sub InviaComando(ByVal StriCmd As String)
        Select Case StriCmd
            'Comandi generali
            Case "linea"
                VarCmdP = StriCmd                       'Interpretazione generale, per la seconda riga di comando riconosce i 2 punti
                LblIstruz.Text = TradGlob.Traduci("X,Y inizio linea", striLingua, "TabMsg")
                VarCmdS = 1
            Case "cerchio"
                VarCmdP = StriCmd                       'Interpretazione generale, per la seconda riga di comando riconosce i 2 punti
                LblIstruz.Text = TradGlob.Traduci("X,Y centro cerchio", striLingua, "TabMsg")
                VarCmdS = 1
            Case "cancella"
                VarCmdP = StriCmd                       'Interpretazione generale, al click riconosce l'oggetto da cancellare
                LblIstruz.Text = TradGlob.Traduci("Seleziona la linea da cancellare", striLingua, "TabMsg")
                VarCmdS = 1
            ' Undo restores EntDis from the newest snapshot and the redraw shows it; the active
            ' command and step are left as they are.
            Case "annulla"
                Call AnnullaAzione()
                Call DisegnaGrafica(BufferGraphicPic)
            Case "canctutto"
                CancellaTutto()
            Case Else
                ' VarCmdS stays above 0 once a command has started, so typed coordinates go to it;
                ' before any command they produce the unknown-command message.
                If VarCmdS > 0 Then
                    Call CompletaComando(StriCmd)
                Else
                    MessageBox.Show(TradGlob.Traduci("Comando non conosciuto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Routes coordinate text to the routine of the active command; an empty or unknown VarCmdP
    ''' ignores the input.
    ''' </summary>
    Private Sub CompletaComando(ByVal StriCmd As String)
        Select Case VarCmdP
            Case "linea"
                'Completa il comando linea
                Call DisegnaLinea(StriCmd)
            Case "cerchio"
                'Completa il comando cerchio
                Call DisegnaCerchio(StriCmd)
            Case "cancella"
                Call CancellaDisegno(StriCmd)
        End Select
    End Sub

    ''' <summary>
    ''' Parses "x,y" into CoordImp, applies object snap during the line command and accepts the
    ''' point only inside X 0..1 and Y -0.5..0.5, showing a message otherwise. Example: "0.3,0.2"
    ''' passes and "1.2,0" is refused.
    ''' </summary>
    Private Function EstraiCordinate(ByVal StriCmd As String, ByRef CoordImp As PointF, ByRef ValTipoSnap As Short) As Boolean
        Dim itmp As Short
        ' Text without a comma returns False without a message; Val reads up to the first
        ' character it cannot parse, so "0.3abc" gives 0.3.
        If StriCmd.IndexOf(",") < 0 Then Return False
        CoordImp.X = Val(StriCmd.Substring(0, StriCmd.IndexOf(",")))
        ' After Y is read, a snap during the line command may move the point to the nearest
        ' candidate, and the range check that follows applies to the moved point.
        CoordImp.Y = Val(StriCmd.Substring(StriCmd.IndexOf(",") + 1))
        '----------------------------------------------------------------
        'Tenere conto del vincolo di SNAP destivato
        '----------------------------------------------------------------
        If SnapOggetto And SiSimboloOsnap() Then Call CoordByOsnap(CoordImp.X, CoordImp.Y, itmp, CoordImp, ValTipoSnap)
        '----------------------------------------------------------------
        If CoordImp.X < 0 Or CoordImp.X > 1 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra 0 e +1", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            EstraiCordinate = False
        ElseIf CoordImp.Y < -0.5 Or CoordImp.Y > 0.5 Then
            MessageBox.Show(TradGlob.Traduci("Valori di coordinate non ammessi. Valore compreso tra -0.5 e +0.5", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            EstraiCordinate = False
        Else
            EstraiCordinate = True
        End If
    End Function

    ''' <summary>
    ''' Returns in Snap_i the lowest-index segment that passes within about 6 pixels of pixel (cdsx,
    ''' cdsy), or 0. Each segment is sampled from p toward a and the first sample inside the box
    ''' selects it, so the first hit wins rather than the nearest.
    ''' </summary>
    Private Sub SelezioneCAD(ByVal cdsx As Single, ByVal cdsy As Single, ByRef Snap_i As Short)
        Dim k As Short
        Dim AscM As Double
        Dim OrdM As Double

        'Effettua la selezione col cursore del tratto
        Snap_i = 0
        Dim RagSel As Short = 6                'Raggio di selezione dell'entità posta in pixel
        ' Screen Y runs downward, so cdsy - 6 converts to the larger model Y: CdsMin is the top of
        ' the box and CdsMax the bottom, which is why the test below uses <= CdsMin and >= CdsMax.
        Dim CdsMin As Double = ScreenToRealY(cdsy - Convert.ToSingle(RagSel))
        Dim CdsMax As Double = ScreenToRealY(cdsy + Convert.ToSingle(RagSel))
        ' Right and left edges of the same box in model X.
        Dim CdsDex As Double = ScreenToRealX(cdsx + Convert.ToSingle(RagSel))
        Dim CdsSin As Double = ScreenToRealX(cdsx - Convert.ToSingle(RagSel))
        For k = 1 To EntDis.GetUpperBound(0)
            Select Case EntDis(k).Tipo
                Case 1  'Linea
                    Dim difx As Double = EntDis(k).a.X - EntDis(k).p.X                              'Delta x in modello
                    Dim dify As Double = EntDis(k).a.Y - EntDis(k).p.Y                              'Delta y in modello
                    ' Sampling extends half a step, 11 / 500 / 2 = 0.011, past the far end so the
                    ' endpoint region is covered.
                    Dim LungTrat As Double = Math.Sqrt((difx * difx) + (dify * dify)) + (RagSel * 2 - 1) / FattScreen / 2
                    ' Azimut measures from +Y, so its sine gives the X step and its cosine the Y
                    ' step; OrdM and AscM are reused for those unit components.
                    Call Azimut(difx, dify, AscM)
                    OrdM = Math.Sin(AscM)
                    AscM = Math.Cos(AscM)
                    Dim PC As Double
                    ' Samples are 11 pixels apart (0.022 model units), one less than the 12-pixel
                    ' box width. Example: a horizontal segment from (0, 0) of length 0.1 is
                    ' sampled at X 0, 0.022, ... 0.11.
                    For PC = 0 To LungTrat Step ((RagSel * 2 - 1) / FattScreen)
                        Dim tmpOrdM As Double = EntDis(k).p.X + (PC * OrdM)
                        Dim tmpAscM As Double = EntDis(k).p.Y + (PC * AscM)
                        If tmpAscM <= CdsMin And tmpAscM >= CdsMax And tmpOrdM <= CdsDex And tmpOrdM >= CdsSin Then
                            Snap_i = k
                            Exit Sub
                        End If
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Angle of the direction (dx, dy) measured clockwise from +Y, in 0..2π. Examples: (1, 0) gives
    ''' π/2, (1, 1) gives π/4, (0, -1) gives π, (-1, 1) gives 7π/4, and a zero vector gives 0.
    ''' </summary>
    Private Sub Azimut(ByVal dx As Double, ByVal dy As Double, ByRef az As Double)
        'Calcola l'angolo senza tenere conto delle condizioni di geometria analitica
        If dy = 0 Then
            If dx > 0 Then az = Math.PI / 2
            If dx < 0 Then az = 3 * Math.PI / 2
            If dx = 0 Then az = 0
        Else
            az = Math.Atan(dx / dy)
            ' Atan covers only -π/2..π/2, so a downward direction is moved into the other
            ' half-turn before negatives are wrapped.
            If dy < 0 Then az = az + Math.PI
            If az < 0 Then az = az + 2 * Math.PI
        End If
    End Sub

    ''' <summary>
    ''' Highlights a segment by drawing a wide dotted line in the background colour over it on the
    ''' overlay, which makes it look broken up under the cursor.
    ''' </summary>
    Private Sub EvidenziaDin(ByVal Snap_i As Short)
        Dim pn As Pen = New Pen(PicCAD.BackColor)
        pn.Width = 3
        pn.DashStyle = Drawing2D.DashStyle.Dot
        Select Case EntDis(Snap_i).Tipo
            Case 1
                BufferGraphicTemp.DrawLine(pn, RealToScreenX(EntDis(Snap_i).p.X), RealToScreenY(EntDis(Snap_i).p.Y), RealToScreenX(EntDis(Snap_i).a.X), RealToScreenY(EntDis(Snap_i).a.Y))
        End Select
        pn.Dispose()
    End Sub

    ''' <summary>
    ''' Collects snap candidates around the model point for each enabled kind, then returns in
    ''' CSnap, Snap_i and ValTipoSnap the one nearest the input point. A Snap_i above 0 on entry is
    ''' used as the picked segment; 0 makes each kind search with SelezioneCAD. Kinds: 1 nearer
    ''' endpoint, 2 midpoint, 3 crossing with a second segment in the box, 4 foot of the
    ''' perpendicular from P1Click. ValTipoSnap 0 means CSnap was left unchanged.
    ''' </summary>
    Private Sub CoordByOsnap(ByVal coordImpX As Single, ByVal coordImpY As Single, ByRef Snap_i As Integer, ByRef CSnap As PointF, ByRef ValTipoSnap As Short)
        Dim lgt2, lgt1 As Single
        Dim itmp As Short
        Dim ntemp1 As Integer
        Dim TipoEnt1, TipoEnt2 As Short
        Dim XTemp, YTemp As Single
        Dim PSnap() As PointF       'Punti di snap rilevati
        Dim PSnapI() As Integer     'Indici delle entità dove sussiste lo snap trovato
        Dim PSnapT() As Short       'Tipo di snap [1=snap ad estremi, 2=snap a punto medio, 3= snap ad intersezione tra linee, 4= snap perpendicolare]
        ' Only PCSnap(1) to (3) are used: (1) holds the input point, (2).X and (3).X the distances
        ' to the two endpoints.
        Dim PCSnap(10) As PointF        'Punti disponibili per lo snap: numero necessario almeno doppio del numero delle aree snap
        '------------------------------------------------------------------------------------------
        PCSnap(1).X = coordImpX
        PCSnap(1).Y = coordImpY
        Dim CordSnapX As Single = RealToScreenX(coordImpX)           'coordinate in pixel
        Dim CordSnapY As Single = RealToScreenY(coordImpY)           'coordinate in pixel
        '------------------------------------------------------------------------------------------
        'Fase 1 rilevazione dei punti di possibile snap e riconosciuti dal programma
        '------------------------------------------------------------------------------------------
        Dim bound As Short = 0
        ' The candidate arrays are filled from index 1, and bound counts the candidates.
        ReDim PSnap(bound)
        ReDim PSnapI(bound)
        ReDim PSnapT(bound)
        ValTipoSnap = 0
        '----------------------------------------------------------------
        'In base al tipo di Osnap richiesto verificare la presenza di punti appetibili
        '----------------------------------------------------------------
        If Osnap(1) = True Then              'Verifica la prossimità dell'oggetto agli estremità degli elementi, se trovato mette in coda IF le coordinate ideali
            ' Later kinds reuse Snap_i, so once one kind has found a segment the following ones
            ' work on it or, after the intersection step, on the second segment found there.
            If Snap_i = 0 Then Call SelezioneCAD(CordSnapX, CordSnapY, Snap_i)
            If Snap_i > 0 Then
                Select Case EntDis(Snap_i).Tipo
                    Case 1
                        'Modificare le coordinate in funzione delle misure x e y sperimentate
                        PCSnap(2).X = System.Math.Sqrt((PCSnap(1).X - EntDis(Snap_i).p.X) ^ 2 + (PCSnap(1).Y - EntDis(Snap_i).p.Y) ^ 2)
                        PCSnap(3).X = System.Math.Sqrt((PCSnap(1).X - EntDis(Snap_i).a.X) ^ 2 + (PCSnap(1).Y - EntDis(Snap_i).a.Y) ^ 2)
                        ' The nearer endpoint wins, and on equal distances a is taken. Example:
                        ' input (0.4, 0) on a segment from (0, 0) to (1, 0) gives distances 0.4
                        ' and 0.6, so p is added.
                        If PCSnap(2).X >= PCSnap(3).X Then 'Aggiunge in PSnap l'estremo di quadro più vicino alle coordinate percorse
                            bound += 1
                            ReDim Preserve PSnap(bound)
                            ReDim Preserve PSnapI(bound)
                            ReDim Preserve PSnapT(bound)
                            PSnapT(bound) = 1
                            PSnap(bound) = EntDis(Snap_i).a
                            PSnapI(bound) = Snap_i
                        Else
                            bound += 1
                            ReDim Preserve PSnap(bound)
                            ReDim Preserve PSnapI(bound)
                            ReDim Preserve PSnapT(bound)
                            PSnapT(bound) = 1
                            PSnap(bound) = EntDis(Snap_i).p
                            PSnapI(bound) = Snap_i
                        End If
                End Select
            End If
        End If
        '-----------------------------------------------------------------------------------------
        If Osnap(2) = True Then              'Verifica la prossimità dell'oggetto al punto medio segmento, se trovato mette in coda IF le coordinate ideali
            If Snap_i = 0 Then Call SelezioneCAD(CordSnapX, CordSnapY, Snap_i)
            If Snap_i > 0 Then
                Select Case EntDis(Snap_i).Tipo
                    Case 1
                        'Aggiunge in PSnap il punto medio del segmento
                        bound += 1
                        ReDim Preserve PSnap(bound)
                        ReDim Preserve PSnapI(bound)
                        ReDim Preserve PSnapT(bound)
                        PSnapT(bound) = 2
                        ' Example: the midpoint of (0, 0)-(1, 0) is (0.5, 0).
                        PSnap(bound).X = (EntDis(Snap_i).p.X + EntDis(Snap_i).a.X) / 2
                        PSnap(bound).Y = (EntDis(Snap_i).p.Y + EntDis(Snap_i).a.Y) / 2
                        PSnapI(bound) = Snap_i
                End Select
            End If
        End If
        ''----------------------------------------------------------------
        ''
        ''----------------------------------------------------------------
        If Osnap(3) = True Then          'Snap ad intersezioni di componenti lineari e circolari
            If Snap_i = 0 Then Call SelezioneCAD(CordSnapX, CordSnapY, Snap_i)
            If Snap_i > 0 Then
                ' The first segment's Tipo is set to 0 for the second search so SelezioneCAD can
                ' return a different segment inside the box; every path below puts Tipo back.
                ntemp1 = Snap_i
                Snap_i = 0
                TipoEnt1 = EntDis(ntemp1).Tipo
                EntDis(ntemp1).Tipo = 0                             'Disabilita il rilevamento di se stesso
                Call SelezioneCAD(CordSnapX, CordSnapY, Snap_i)
                If Snap_i > 0 Then
                    TipoEnt2 = EntDis(Snap_i).Tipo
                    If TipoEnt1 = 1 And TipoEnt2 = 1 Then
                        ' Crossing of the two infinite lines through the segments, so the point
                        ' may lie outside either segment.
                        Call intersection(EntDis(Snap_i).p.X, EntDis(Snap_i).p.Y, EntDis(Snap_i).a.X, EntDis(Snap_i).a.Y, EntDis(ntemp1).p.X, EntDis(ntemp1).p.Y, EntDis(ntemp1).a.X, EntDis(ntemp1).a.Y, XTemp, YTemp)
                        ' A result of (0, 0) is what intersection returns for parallel lines, and
                        ' here it adds no candidate.
                        If XTemp = 0 And YTemp = 0 Then
                            EntDis(ntemp1).Tipo = TipoEnt1
                            Snap_i = 0
                        Else
                            EntDis(ntemp1).Tipo = TipoEnt1
                            bound = bound + 1
                            ReDim Preserve PSnap(bound)
                            ReDim Preserve PSnapI(bound)
                            ReDim Preserve PSnapT(bound)
                            PSnapT(bound) = 3
                            PSnap(bound).X = XTemp
                            PSnap(bound).Y = YTemp
                            PSnapI(bound) = Snap_i
                        End If
                    Else
                        Snap_i = 0
                        EntDis(ntemp1).Tipo = TipoEnt1
                    End If
                Else
                    Snap_i = 0
                    EntDis(ntemp1).Tipo = TipoEnt1
                End If
            End If
        End If
        ''----------------------------------------------------------------
        ''
        ''----------------------------------------------------------------
        If Osnap(4) = True Then          'Snap ad lineee perpendicolari
            ' The perpendicular needs the start point, so it is offered only at step 2 of the line
            ' command.
            If OsnapAttivo() Then
                If Snap_i = 0 Then Call SelezioneCAD(CordSnapX, CordSnapY, Snap_i)
                If Snap_i > 0 Then
                    Select Case EntDis(Snap_i).Tipo
                        Case 1
                            ' Foot of the perpendicular from P1Click onto the picked segment's
                            ' line.
                            Call ProiectionPointOnLine(EntDis(Snap_i).p.X, EntDis(Snap_i).p.Y, EntDis(Snap_i).a.X, EntDis(Snap_i).a.Y, P1Click.X, P1Click.Y, XTemp, YTemp)
                            bound = bound + 1
                            ReDim Preserve PSnap(bound)
                            ReDim Preserve PSnapI(bound)
                            ReDim Preserve PSnapT(bound)
                            PSnapT(bound) = 4
                            PSnap(bound).X = XTemp
                            PSnap(bound).Y = YTemp
                            PSnapI(bound) = Snap_i
                    End Select
                End If
            Else
                XTemp = 0
                YTemp = 0
                Snap_i = 0
            End If
        End If
        '----------------------------------------------------------------
        If bound = 0 Then
            ValTipoSnap = 0
        ElseIf bound = 1 Then                                'L'unico disponibile
            CSnap = PSnap(bound)
            Snap_i = PSnapI(bound)
            ValTipoSnap = PSnapT(bound)
        Else                                                    'Bisogna aver cura di presentare quello con distanza (dinamica) minima cursore - punto
            ' With several candidates, the first is taken and any later one strictly closer to the
            ' input point replaces it, so ties go to the earlier kind.
            CSnap = PSnap(1)
            Snap_i = PSnapI(1)
            ValTipoSnap = PSnapT(1)
            Dim xx As Single = PCSnap(1).X - PSnap(1).X
            Dim yy As Single = PCSnap(1).Y - PSnap(1).Y
            lgt2 = System.Math.Sqrt(xx * xx + yy * yy)
            For itmp = 2 To bound
                Dim xx1 As Single = PCSnap(1).X - PSnap(itmp).X
                Dim yy1 As Single = PCSnap(1).Y - PSnap(itmp).Y
                lgt1 = System.Math.Sqrt((xx1 * xx1) + (yy1 * yy1))
                If lgt1 < lgt2 Then
                    CSnap = PSnap(itmp)
                    Snap_i = PSnapI(itmp)
                    ValTipoSnap = PSnapT(itmp)
                    lgt2 = lgt1
                End If
            Next
        End If
        PSnap = Nothing
        PSnapI = Nothing
        PSnapT = Nothing
    End Sub

    ''' <summary>
    ''' Intersects the infinite line through (xp1, yp1)-(xp2, yp2) with the one through (xp3,
    ''' yp3)-(xp4, yp4); d is zero for parallel lines, which return (0, 0). Example: (0, 0)-(1, 1)
    ''' and (0, 1)-(1, 0) give d = 2 and the point (0.5, 0.5).
    ''' </summary>
    Private Sub intersection(ByVal xp1 As Single, ByVal yp1 As Single, ByVal xp2 As Single, ByVal yp2 As Single, _
                             ByVal xp3 As Single, ByVal yp3 As Single, ByVal xp4 As Single, ByVal yp4 As Single, _
                             ByRef Xint As Single, ByRef Yint As Single)
        Dim d As Single
        'Determinare l'intersezione
        d = (yp2 - yp1) * (xp4 - xp3) - (yp4 - yp3) * (xp2 - xp1)
        ' Below Teta the lines count as parallel.
        If Math.Abs(d) < Teta Then
            Xint = 0
            Yint = 0
            Exit Sub
        End If
        Yint = ((yp2 - yp1) * (yp3 * xp4 - yp4 * xp3) - (yp4 - yp3) * (yp1 * xp2 - yp2 * xp1)) / d
        Xint = ((xp2 - xp1) * (yp3 * xp4 - yp4 * xp3) - (xp4 - xp3) * (yp1 * xp2 - yp2 * xp1)) / d
    End Sub
    '----------------------------------------------------------------------------------------
    'Calcola le coordinate del punto proiezione del punto
    '----------------------------------------------------------------------------------------
    Private Sub ProiectionPointOnLine(ByVal xp1 As Double, ByVal yp1 As Double, ByVal xp2 As Double, ByVal yp2 As Double, _
                                      ByVal xpp As Double, ByVal ypp As Double, ByRef Xint As Double, ByRef Yint As Double)
        ' Projects (xpp, ypp) onto the line through (xp1, yp1)-(xp2, yp2) by building a second
        ' point 100 units away along the perpendicular and intersecting the two lines. Example:
        ' line (0, 0)-(1, 0) and point (0.3, 0.2) give (0.3, 0).
        Dim angAz As Double, XOrto As Double, YOrto As Double, xxt As Double, yyt As Double
        'Primo passaggio: Trova il punto 2 della linea ortogonale passante per p
        xxt = xp2 - xp1
        yyt = yp2 - yp1
        Call Azimut(xxt, yyt, angAz)
        ' Adding a quarter turn to the azimuth gives the perpendicular direction.
        angAz = angAz + (Math.PI / 2)
        XOrto = xpp + (100 * Math.Sin(angAz))               'Punto ortogonale
        YOrto = ypp + (100 * Math.Cos(angAz))               'Punto ortogonale
        Call intersection(CSng(xp1), CSng(yp1), CSng(xp2), CSng(yp2), CSng(xpp), CSng(ypp), CSng(XOrto), CSng(YOrto), Xint, Yint)
    End Sub
    '----------------------------------------------------------------------------------------
    'Verifica se il cursore ha abilitato i calcoli dinamici che consentono di interpretare la posizione
    '----------------------------------------------------------------------------------------
    Private Function SiSimboloOsnap() As Boolean
        ' Snap is applied to typed and clicked points, and markers are drawn, only while the line
        ' command is active.
        If VarCmdP = "linea" Then 'Abilita OSNAP per linea (porta + lato) e arco
            SiSimboloOsnap = True
        Else
            SiSimboloOsnap = False
        End If
    End Function

    '----------------------------------------------------------------------------------------
    'Verifica se il cursore ha abilitato i calcoli dinamici che consentono di interpretare la posizione
    '----------------------------------------------------------------------------------------
    Private Function OsnapAttivo() As Boolean
        ' True only while the line command waits for its end point, when P1Click holds a start
        ' point.
        If VarCmdP = "linea" And VarCmdS = 2 Then 'Abilita OSNAP per linea (porta + lato) e arco
            OsnapAttivo = True
        Else
            OsnapAttivo = False
        End If
    End Function

    '----------------------------------------------------------------------------------------
    Private Sub DisegnaSimboloSnap(ByVal TipoSnap As Short, ByVal CurPosX As Single, ByVal CurPosY As Single, ByVal BufferGr As Graphics)
        ' Draws the marker for snap kind 1..4 at the model point: a 12-pixel square for endpoints,
        ' a triangle for midpoints, an X for intersections and a right-angle mark for
        ' perpendiculars, each with a grey label 12 pixels right and 18 pixels above.
        Dim font1 As Font = New Font("Arial", 9)
        Dim pn As Pen = New Pen(Color.Orange)
        pn.Width = 2
        pn.DashStyle = Drawing2D.DashStyle.Solid
        Select Case TipoSnap
            Case 1
                BufferGr.DrawRectangle(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) - 6), 12, 12)
                BufferGr.DrawString("Estremi", font1, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)
            Case 2
                BufferGr.DrawLine(pn, RealToScreenX(CurPosX), CInt(RealToScreenY(CurPosY) - 6), CInt(RealToScreenX(CurPosX) + 6), CInt(RealToScreenY(CurPosY) + 6))
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) + 6), CInt(RealToScreenY(CurPosY) + 6), CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) + 6))
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) + 6), RealToScreenX(CurPosX), CInt(RealToScreenY(CurPosY) - 6))
                BufferGr.DrawString("Medio", font1, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)
            Case 3
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) - 6), CInt(RealToScreenX(CurPosX) + 6), CInt(RealToScreenY(CurPosY) + 6))
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) + 6), CInt(RealToScreenX(CurPosX) + 6), CInt(RealToScreenY(CurPosY) - 6))
                BufferGr.DrawString("Intersezione", font1, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)
            Case 4
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) - 6), CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) + 6))
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY) + 6), CInt(RealToScreenX(CurPosX) + 6), CInt(RealToScreenY(CurPosY) + 6))
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX) - 6), CInt(RealToScreenY(CurPosY)), CInt(RealToScreenX(CurPosX)), CInt(RealToScreenY(CurPosY)))
                BufferGr.DrawLine(pn, CInt(RealToScreenX(CurPosX)), CInt(RealToScreenY(CurPosY)), CInt(RealToScreenX(CurPosX)), CInt(RealToScreenY(CurPosY) + 6))
                BufferGr.DrawString("Perpendicolare", font1, Brushes.Gray, RealToScreenX(CurPosX) + 12, RealToScreenY(CurPosY) - 18)
        End Select
        font1.Dispose()
        pn.Dispose()
    End Sub
    ''' <summary>
    ''' Copies the four snap buttons into Osnap(1..4) and sets SnapOggetto when any is on; each snap
    ''' button click calls it.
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
    ''' Splits StriTot on the whole string cr into the shared StrEstr and returns the number of
    ''' parts; callers read StrEstr straight after, before the next call overwrites it. Example:
    ''' "12;Prova;p;1" on ";" gives 4, and an empty string gives 1.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        'Sostituisce la funzione Split che per alcune stringhe pare bacata
        Dim SplitterChar() As String = {cr}
        StrEstr = StriTot.Split(SplitterChar, StringSplitOptions.None)
        Try
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function
    ''' <summary>
    ''' Deletes every .tml file in ThpTempDir, which removes any undo files left from before; a
    ''' failure only shows a message.
    ''' </summary>
    Private Sub CancellaFileTemp()
        'Cancella tutti i file temporanei associati col comando estensione TMP
        Dim diTemp As System.IO.DirectoryInfo
        Dim fiArr() As System.IO.FileInfo
        Dim fri As System.IO.FileInfo

        Try
            diTemp = New System.IO.DirectoryInfo(ThpTempDir)
            fiArr = diTemp.GetFiles("*.tml")
            For Each fri In fiArr
                System.IO.File.Delete(fri.FullName)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message & TradGlob.Traduci("Errore durante l'accesso ai file temporanei, si consiglia di riavviare il programma", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" setting for the requested theme slot and returns it as a colour; any parse
    ''' error or out-of-range value gives grey. Example: "218,222,230" splits at the first and last
    ''' comma into 218, 222 and 230.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Try
            Dim tmpstri As String
            Dim tmpRed, tmpGreen, tmpBlue As Short
            Select Case TypeC
                Case 1
                    tmpstri = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    tmpstri = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    tmpstri = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    tmpstri = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    tmpstri = "0,0,0"
            End Select
            tmpstri = tmpstri.Trim
            tmpRed = CInt(tmpstri.Substring(0, tmpstri.IndexOf(",")))
            ' Green is the text between the first and last comma: with commas at 3 and 7 it starts
            ' at 4 and is 3 characters long.
            tmpGreen = CInt(tmpstri.Substring(tmpstri.IndexOf(",") + 1, tmpstri.LastIndexOf(",") - tmpstri.IndexOf(",") - 1))
            tmpBlue = CInt(tmpstri.Substring(tmpstri.LastIndexOf(",") + 1))
            Return Color.FromArgb(tmpRed, tmpGreen, tmpBlue)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function
    '------------------------------------------------------------------------------------------
    'Funzioni o subroutine per la gestione del buffer UNDO-REDO che permettono di memorizzare
    'l'esecuzione delle ultime 100 azioni (su disco)
    '------------------------------------------------------------------------------------------
    Private Sub ReindirFileUndo()
        'Ri-denominazione dei FileUndo secondo la serie più recente
        Dim v As Short
        ' Shifts the undo chain up one place, from thedline99 to thedline100 down to thedline1 to
        ' thedline2, so at most 100 files exist and the oldest is overwritten. Working from the
        ' top keeps each target free before a file moves into it.
        For v = 100 - 1 To 1 Step -1
            If System.IO.File.Exists(ThpTempDir & "\thedline" & v.ToString.Trim & ".tml") Then
                If System.IO.File.Exists(ThpTempDir & "\thedline" & (v + 1).ToString.Trim & ".tml") Then System.IO.File.Delete(ThpTempDir & "\thedline" & (v + 1).ToString.Trim & ".tml")
                System.IO.File.Move(ThpTempDir & "\thedline" & v.ToString.Trim & ".tml", ThpTempDir & "\thedline" & (v + 1).ToString.Trim & ".tml")
            End If
        Next v
        If System.IO.File.Exists(ThpTempDir & "\thedline1.tml") Then System.IO.File.Delete(ThpTempDir & "\thedline1.tml")
        ' Callers must write the flag and call MemEntDis next, which closes this writer.
        MemUndo = New System.IO.BinaryWriter(System.IO.File.Open(ThpTempDir & "\thedline1.tml", IO.FileMode.Create))
    End Sub
    ''' <summary>
    ''' Undoes one step: reads thedline1, restores EntDis if its flag is 1, then shifts the chain
    ''' down so thedline2 becomes the newest snapshot. A flag of 0, as in the file written at load,
    ''' leaves EntDis as it is.
    ''' </summary>
    Private Sub AnnullaAzione()
        Dim tmpStri As Short
        '--------------------------------------------
        MemUndo.Close()
        '--------------------------------------------
        Try
            ' The writer was closed just above, and after MemEntDis it is already closed, so the
            ' file can be opened for reading here.
            If System.IO.File.Exists(ThpTempDir & "\thedline1.tml") Then
                ReadUndo = New System.IO.BinaryReader(System.IO.File.Open(ThpTempDir & "\thedline1.tml", IO.FileMode.Open))
                tmpStri = ReadUndo.ReadInt16()
            Else
                tmpStri = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & " ; Errore inaspettato su UNDO", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tmpStri = 0
        End Try

        If tmpStri = 1 Then Call UndoAzione()
        ReadUndo.Close()
        Call OldUndoFile()
    End Sub
    ''' <summary>
    ''' Moves thedline2..thedline100 down one place each, deleting the target first; when thedline2
    ''' is missing, thedline1 stays where it is.
    ''' </summary>
    Private Sub OldUndoFile()
        'Ri-denominazione dei FileUndo secondo la serie più recente
        Dim v As Short
        For v = 2 To 100
            If System.IO.File.Exists(ThpTempDir & "\thedline" & v.ToString.Trim & ".tml") Then
                If System.IO.File.Exists(ThpTempDir & "\thedline" & (v - 1).ToString.Trim & ".tml") Then System.IO.File.Delete(ThpTempDir & "\thedline" & (v - 1).ToString.Trim & ".tml")
                System.IO.File.Move(ThpTempDir & "\thedline" & v.ToString.Trim & ".tml", ThpTempDir & "\thedline" & (v - 1).ToString.Trim & ".tml")
            End If
        Next v
    End Sub
    ''' <summary>
    ''' Reads the snapshot written by MemEntDis after the flag: the count n, then for each slot its
    ''' Tipo as Int16 and p.X, p.Y, a.X, a.Y as Single, rebuilding EntDis with n slots from index 1.
    ''' </summary>
    Private Sub UndoAzione()
        Dim i, n As Short
        n = ReadUndo.ReadInt16()
        ReDim EntDis(n)
        'Legge lo stato di EntDis
        For i = 1 To n
            EntDis(i).Tipo = ReadUndo.ReadInt16()
            EntDis(i).p.X = ReadUndo.ReadSingle
            EntDis(i).p.Y = ReadUndo.ReadSingle
            EntDis(i).a.X = ReadUndo.ReadSingle
            EntDis(i).a.Y = ReadUndo.ReadSingle
        Next i
    End Sub
    ''' <summary>
    ''' Writes the current EntDis to the open undo writer in the layout UndoAzione reads: count,
    ''' then Tipo and four coordinates per slot, deleted slots included. Example: two segments take
    ''' 2 + 2 × 18 = 38 bytes after the flag.
    ''' </summary>
    Private Sub MemEntDis()
        Dim i, n As Short
        n = EntDis.GetUpperBound(0)
        MemUndo.Write(n)
        'Memorizza lo stato di EntDis
        For i = 1 To EntDis.GetUpperBound(0)
            MemUndo.Write(EntDis(i).Tipo)
            MemUndo.Write(EntDis(i).p.X)
            MemUndo.Write(EntDis(i).p.Y)
            MemUndo.Write(EntDis(i).a.X)
            MemUndo.Write(EntDis(i).a.Y)
        Next i
        ' Closing here completes the snapshot file, so AnnullaAzione can later open it for
        ' reading.
        MemUndo.Close()
    End Sub

    ''' <summary>
    ''' Loads user line types from linepatt.txt: each line is split on ";" and kept only with more
    ''' than 5 fields and "p" in the third; fields are id, name, "p", TipoRacc and then X;Y pairs.
    ''' Example: "12;Prova;p;1;0;0;1;0" gives 8 fields, NumL 1 and the segment (0, 0)-(1, 0).
    ''' </summary>
    Private Sub CaricaTipiLinea()
        Dim tstr As String
        Dim ns As Short
        Dim np As Short
        Dim tnp As Short
        'Carica le definizioni dei tipi linea
        If System.IO.File.Exists(ThpResDir & "\linepatt.txt") Then
            Using sr As New System.IO.StreamReader(ThpResDir & "\linepatt.txt", System.Text.Encoding.Default)
                Do While sr.EndOfStream = False
                    tstr = sr.ReadLine
                    ns = estrai(";", tstr)
                    ' Lines of other kinds, such as the fixed "s" patterns written by
                    ' SalvaListaLinee, are skipped; only "p" entries enter EntSimb.
                    If ns > 5 And StrEstr(2).ToLower = "p" Then
                        'Distingue tra ID Nome NumElementiLinea Elementi TipoRaccordo
                        np += 1
                        ReDim Preserve EntSimb(np)
                        EntSimb(np).id = CShort(StrEstr(0))
                        EntSimb(np).Nome = StrEstr(1)
                        ' Four header fields, then four numbers per segment.
                        EntSimb(np).NumL = (ns - 4) / 4
                        ' Vert gets 2 × NumL + 1 slots because index 0 is unused.
                        ReDim EntSimb(np).Vert((EntSimb(np).NumL * 2))
                        EntSimb(np).TipoRacc = CShort(StrEstr(3))
                        ' Coordinates are read only when the field count matches exactly;
                        ' otherwise the entry keeps its name and NumL while its vertices stay at
                        ' (0, 0).
                        If ns = (EntSimb(np).NumL * 4 + 4) Then
                            For tnp = 1 To EntSimb(np).NumL * 2
                                ' Vertex tnp takes fields 2·tnp + 2 and 2·tnp + 3, so vertex 1
                                ' comes from fields 4 and 5.
                                EntSimb(np).Vert(tnp).X = Val(StrEstr(tnp * 2 - 1 + 3))
                                EntSimb(np).Vert(tnp).Y = Val(StrEstr(tnp * 2 + 3))
                            Next
                        End If
                    End If
                Loop
            End Using
            Call AggiornaListaSimboli()
            ' Selecting the first entry fires ListSimboli_SelectedIndexChanged, which loads it
            ' into the drawing.
            If ListSimboli.Items.Count > 0 Then ListSimboli.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Rewrites linepatt.txt from scratch: twelve fixed "s" patterns with ids 0 to 11, then every
    ''' entry whose Nome is not empty, in the layout CaricaTipiLinea reads back, so deleted entries
    ''' disappear from the file.
    ''' </summary>
    Private Sub SalvaListaLinee()
        Dim tstr As String
        Dim i, n As Short
        'Prima di salvare il file viene cancellato
        If System.IO.File.Exists(ThpResDir & "\linepatt.txt") = True Then System.IO.File.Delete(ThpResDir & "\linepatt.txt")
        'Viene ricostruito a partire dai tipo linea correnti
        Using sw As New System.IO.StreamWriter(ThpResDir & "\linepatt.txt", False, System.Text.Encoding.Default)
            sw.WriteLine("0;———————————————————;s;0;1")
            sw.WriteLine("1;— — — — — — — — — —;s;0;0.5;0.5")
            sw.WriteLine("2; —— —— —— —— —— —— ;s;0;1;0.5")
            sw.WriteLine("3;· · · · · · · · · ·;s;0;0.1;0.1")
            sw.WriteLine("4;— · — · — · — · — ·;s;0;0.5;0.2;0.1;0.2")
            sw.WriteLine("5;— ·· — ·· — ·· — ··;s;0;0.5;0.2;0.1;0.1;0.1;0.2")
            sw.WriteLine("6;·--·--·--·--·--·--·;s;0;0.1;0.2;0.4;0.2;0.4;0.2")
            sw.WriteLine("7;--··--··--··--··--·;s;0;0.4;0.2;0.4;0.2;0.1;0.2;0.1;0.2")
            sw.WriteLine("8;···-···-···-···-···;s;0;0.1;0.2;0.1;0.2;0.1;0.2;0.4;0.2")
            sw.WriteLine("9;···- -···- -···- - ;s;0;0.1;0.2;0.1;0.2;0.1;0.2;0.4;0.2;0.4;0.2")
            sw.WriteLine("10;—— — —— — —— — —— —;s;0;0.6;0.2;0.3;0.2")
            sw.WriteLine("11; —— — — —— — — ——  ;s;0;0.6;0.2;0.3;0.2;0.3;0.2")
            'Aggiunge le definizioni nuove e modificate presenti in memoria
            For i = 1 To EntSimb.GetUpperBound(0)
                If EntSimb(i).Nome <> "" Then
                    ' Example: id 12, name Prova, TipoRacc 1 and segment (0, 0)-(1, 0) produce
                    ' "12;Prova;p;1;0;0;1;0" once the trailing ";" is cut.
                    tstr = EntSimb(i).id.ToString.Trim & ";" & EntSimb(i).Nome & ";p;" & EntSimb(i).TipoRacc.ToString.Trim & ";"
                    For n = 1 To EntSimb(i).NumL * 2
                        ' The culture's decimal comma becomes a dot, so ";" stays the only
                        ' separator and Val reads the value back.
                        tstr = tstr & EntSimb(i).Vert(n).X.ToString.Trim.Replace(",", ".") & ";" & EntSimb(i).Vert(n).Y.ToString.Trim.Replace(",", ".") & ";"
                    Next
                    If tstr.EndsWith(";") Then tstr = tstr.Substring(0, tstr.Length - 1)
                    sw.WriteLine(tstr)
                End If
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Stores the current drawing as a new line type named from TxtNomeSimb, with a fresh id and
    ''' the chosen TipoRacc; only live segments (Tipo 1) are copied, two vertices each.
    ''' </summary>
    Private Sub AggiungiSimbolo()
        Dim nm As String
        Dim i As Short
        Dim p As Short
        Dim lnod As Integer

        ' Nothing is added while EntDis holds only the empty slot 0.
        If EntDis.GetUpperBound(0) = 0 Then Exit Sub
        nm = TxtNomeSimb.Text.Trim
        ' NomeValido receives nm by reference and may replace ",", ";" and "." in it with "_".
        If NomeValido(nm, 0) = False Then Exit Sub
        'Ridimensiona e memorizza
        i = EntSimb.GetUpperBound(0) + 1
        ReDim Preserve EntSimb(i)
        EntSimb(i).Nome = nm
        EntSimb(i).id = idLibero()            'Usa come chiave dei tipi linea un intero positivo di 16 bit
        EntSimb(i).TipoRacc = CShort(ListTipoRacc.SelectedIndex)  '0 = non specificato, 1 = line con linetype esterno, 2 = linetype esterno, 3 = linetype esterno + line
        ' Sized for two vertices per slot, then trimmed to the vertices actually copied once
        ' deleted slots are skipped.
        ReDim EntSimb(i).Vert((EntDis.GetUpperBound(0) * 2))
        p = 0
        For lnod = 1 To EntDis.GetUpperBound(0)
            If EntDis(lnod).Tipo = 1 Then
                p += 1
                EntSimb(i).Vert(p).X = EntDis(lnod).p.X
                EntSimb(i).Vert(p).Y = EntDis(lnod).p.Y
                p += 1
                EntSimb(i).Vert(p).X = EntDis(lnod).a.X
                EntSimb(i).Vert(p).Y = EntDis(lnod).a.Y
            End If
        Next
        ReDim Preserve EntSimb(i).Vert(p)
        ' p is always even, so NumL is the number of copied segments.
        EntSimb(i).NumL = p / 2
        'Aggiorna la lista
        Call AggiornaListaSimboli()
        'Seleziona il nuovo simbolo mettendo il focus sul nuovo elemento
        If ListSimboli.Items.Count > 0 Then ListSimboli.SelectedIndex = ListSimboli.Items.Count - 1
        ' Marks unsaved changes so BtnAnnulla asks before discarding them.
        Salva = True
        MessageBox.Show(TradGlob.Traduci("Tipo linea ", striLingua, "TabMsg") & nm & TradGlob.Traduci(" aggiunta con successo", striLingua, "TabMsg"), TradGlob.Traduci("Aggiungi tipo linea", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' After confirmation, replaces the entry selected in ListSimboli with the current drawing,
    ''' name and TipoRacc, keeping idSimbAttivo as its id; the list is rebuilt and the entry
    ''' selected again.
    ''' </summary>
    Private Sub ModificaSimbolo()
        Dim nm As String
        Dim i As Short
        Dim p As Short
        Dim lnod As Integer
        Dim idx As Short

        idx = IdxSimboloByNome(ListSimboli.Text)
        If idx <> -1 Then
            If MessageBox.Show(TradGlob.Traduci("Modificare il tipo linea ", striLingua, "TabMsg") & EntSimb(idx).Nome & TradGlob.Traduci(" con il nuovo disegno o con il nuovo nome? L'operazione non potrà essere annullata", striLingua, "TabMsg"), TradGlob.Traduci("Modifica tipo linea", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                nm = TxtNomeSimb.Text.Trim
                ' Passing idSimbAttivo lets the entry keep its own name without being reported as
                ' a duplicate.
                If NomeValido(nm, idSimbAttivo) Then
                    'Ridimensiona e memorizza
                    EntSimb(idx).Nome = nm
                    EntSimb(idx).id = idSimbAttivo
                    EntSimb(idx).TipoRacc = CShort(ListTipoRacc.SelectedIndex)
                    ReDim EntSimb(idx).Vert((EntDis.GetUpperBound(0) * 2))
                    p = 0
                    For lnod = 1 To EntDis.GetUpperBound(0)
                        If EntDis(lnod).Tipo = 1 Then
                            p += 1
                            EntSimb(idx).Vert(p).X = EntDis(lnod).p.X
                            EntSimb(idx).Vert(p).Y = EntDis(lnod).p.Y
                            p += 1
                            EntSimb(idx).Vert(p).X = EntDis(lnod).a.X
                            EntSimb(idx).Vert(p).Y = EntDis(lnod).a.Y
                        End If
                    Next
                    ReDim Preserve EntSimb(idx).Vert(p)
                    EntSimb(idx).NumL = p / 2
                    'Aggiorna
                    Call AggiornaListaSimboli()
                    'Seleziona il nuovo simbolo con il focus sul nuovo elemento
                    For i = 1 To ListSimboli.Items.Count
                        ' The name may have changed, so the entry is found again by its new text.
                        If ListSimboli.Items.Item(i - 1).ToString = EntSimb(idx).Nome Then
                            ListSimboli.SelectedIndex = i - 1
                            Exit For
                        End If
                    Next
                    Salva = True
                Else
                    'Errore la ridenominazione è ERRATA
                    Exit Sub
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces EntDis with the segments of line type idx, fills the name box and TipoRacc list,
    ''' remembers its id in idSimbAttivo and redraws; no undo snapshot is written.
    ''' </summary>
    Private Sub LeggiSimbolo(ByVal idx As Short)
        Dim l As Short
        'Cancella EntDis
        ReDim EntDis(EntSimb(idx).NumL)
        For l = 1 To EntSimb(idx).NumL
            EntDis(l).Tipo = 1
            ' Segment l uses vertices 2l-1 and 2l; for l = 2 that is Vert(3) and Vert(4).
            EntDis(l).p = EntSimb(idx).Vert(l * 2 - 1)
            EntDis(l).a = EntSimb(idx).Vert(l * 2)
        Next
        TxtNomeSimb.Text = EntSimb(idx).Nome
        ' Codes above 3 have no list item, so they show as item 0.
        If EntSimb(idx).TipoRacc <= 3 Then
            ListTipoRacc.SelectedIndex = EntSimb(idx).TipoRacc
        Else
            ListTipoRacc.SelectedIndex = 0
        End If
        idSimbAttivo = EntSimb(idx).id
        'Disegna su Schermo
        Call DisegnaGrafica(BufferGraphicPic)
    End Sub
    ''' <summary>
    ''' Accepts a name of 1 to 20 characters, replaces ",", ";" and "." with "_" in the caller's
    ''' variable, and refuses it when an entry with a different id already has it.
    ''' </summary>
    Private Function NomeValido(ByRef Nome As String, ByVal idSimb As Short) As Boolean
        Dim l As Short
        ' An empty name marks a deleted entry, so it is refused.
        If Nome = "" Then Return False
        If Nome.Length > 20 Then
            MessageBox.Show(TradGlob.Traduci("Il nome può essere lungo al massimo 20 caratteri", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Nome = Nome.Replace(",", "_").Replace(";", "_").Replace(".", "_")
        For l = 1 To EntSimb.GetUpperBound(0)
            ' Comparison ignores case: "Prova" and "PROVA" clash unless the matching entry has the
            ' id passed in.
            If EntSimb(l).Nome.ToLower = Nome.ToLower And EntSimb(l).id <> idSimb Then
                MessageBox.Show(TradGlob.Traduci("Il nome scelto esiste già. Cambiare nome", striLingua, "TabMsg"), TradGlob.Traduci("Atenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Returns the smallest id from 12 upward that no live entry uses, above the fixed ids 0..11
    ''' written by SalvaListaLinee, capped at 32700. Example: live ids 12, 13 and 15 give 14.
    ''' </summary>
    Private Function idLibero() As Short
        Dim mem As Integer = 11
        Dim l As Short
        Do
            mem += 1
            For l = 1 To EntSimb.GetUpperBound(0)
                ' A match jumps to the end of the Do body and tries the next value; a full pass
                ' without a match leaves the loop.
                If EntSimb(l).Nome <> "" AndAlso EntSimb(l).id = mem Then
                    GoTo EndProvaID
                End If
            Next
            Exit Do
EndProvaID:
        Loop
        If mem < 32700 Then
            idLibero = mem
        Else
            idLibero = 32700
        End If
    End Function
    ''' <summary>
    ''' Lists live entries in EntSimb order, skipping deleted ones, so list positions and EntSimb
    ''' indices can differ.
    ''' </summary>
    Private Sub AggiornaListaSimboli()
        Dim i As Short
        ListSimboli.Items.Clear()
        For i = 1 To EntSimb.GetUpperBound(0)
            If EntSimb(i).Nome <> "" Then
                ListSimboli.Items.Add(EntSimb(i).Nome)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Exact, case-sensitive lookup of the first entry with that name; -1 when none matches.
    ''' </summary>
    Private Function IdxSimboloByNome(ByVal Nome As String) As Short
        Dim l As Short
        For l = 1 To EntSimb.GetUpperBound(0)
            If EntSimb(l).Nome = Nome Then
                Return l
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' After confirmation, deletes the selected entry by clearing its Nome; the slot stays in
    ''' EntSimb and is left out of the list and of the file written by SalvaListaLinee.
    ''' </summary>
    Private Sub CancellaSimbolo()
        Dim idx As Short
        idx = IdxSimboloByNome(ListSimboli.Text)
        If idx <> -1 Then
            If MessageBox.Show(TradGlob.Traduci("Cancellare il tipo linea ", striLingua, "TabMsg") & EntSimb(idx).Nome & TradGlob.Traduci(" ? L'operazione non potrà essere annullata", striLingua, "TabMsg"), TradGlob.Traduci("Cancella tipo linea", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                EntSimb(idx).Nome = ""
                'Aggiorna
                Call AggiornaListaSimboli()
                If ListSimboli.Items.Count > 0 Then ListSimboli.SelectedIndex = 0
                Salva = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads segments from a .thp project into EntDis after saving the current drawing to the undo
    ''' chain. Lines are split on Chr(1): a one-field line is a section header, and inside
    ''' "[entcad]" a "dm" record sizes EntDis, each "ec" record of type 1 with field 11 equal to 2
    ''' adds a segment from the lines that follow, and "eob" trims EntDis to the segments kept.
    ''' </summary>
    Private Sub ImportaFileTHP(ByVal FileTHP As String)
        Dim sw As IO.StreamReader
        Dim tstr As String
        Dim ns As Short
        Dim s As Short
        Dim spec As Short       'Vale 1 se deve acquisire una specifica
        Dim tmpEnt As Tratto
        Dim itm As Integer
        '----------------------------------------------------------------------------------------
        'Legge il contenuto del file di progetto ed in particolare le sole entità del modello EntDis
        '----------------------------------------------------------------------------------------
        sw = New IO.StreamReader(FileTHP, System.Text.Encoding.Default)
        '------------------------------------------------------------
        ReindirFileUndo()
        ' The snapshot comes before any record is read, so undo returns to the drawing shown
        ' before the import even when the file turns out corrupt.
        MemUndo.Write(CShort(1))
        Call MemEntDis()
        '------------------------------------------------------------
        s = 0
        Do While (sw.EndOfStream = False)
            tstr = sw.ReadLine
            ns = estrai(Chr(1), tstr)
            ' Any header other than "[entcad]" sets the state back to 0, and records outside that
            ' section are ignored.
            If ns = 1 Then
                Select Case StrEstr(0)
                    Case "[entcad]"
                        s = 3
                        spec = 0
                        itm = 0
                    Case Else
                        s = 0
                        spec = 0
                        itm = 0
                End Select
            ElseIf ns > 1 Then
                Select Case s
                    Case 3  'Acquisizione disegno
                        Select Case StrEstr(0)
                            Case "dm"
                                ' EntDis is cleared to the announced size; more segments than that
                                ' make the assignment below throw, which ends the import with the
                                ' corrupt-file message.
                                ReDim EntDis(CInt(Val(StrEstr(1))))
                                spec = 1
                            Case "eob"
                                ' Trims to the segments actually kept; without an "eob" the extra
                                ' slots stay empty with Tipo 0 and are not drawn.
                                ReDim Preserve EntDis(itm)
                                s = 0
                            Case Else
                                ' Records other than "ec" after "dm", or any record before "dm",
                                ' stop the import with the corrupt-file message, leaving EntDis as
                                ' filled so far.
                                If spec = 1 Then
                                    Try
                                        If StrEstr(0) = "ec" Then
                                            If CShort(StrEstr(1)) = 1 Then      'Entità tipo 1
                                                tmpEnt.Tipo = 1
                                                ' Only entities whose field 11 is 2 are read; other
                                                ' type 1 entities are skipped without reading any
                                                ' following lines.
                                                If CInt(Val(StrEstr(11))) = 2 Then 'Variabili double Fino a 2 componenti per ogni oggetto
                                                    ' Fixed layout after the record: three lines
                                                    ' skipped, then p.X and p.Y, one more skipped, then
                                                    ' a.X and a.Y, and one final line consumed.
                                                    tstr = sw.ReadLine     'Laywe
                                                    tstr = sw.ReadLine      'colorctn1
                                                    tstr = sw.ReadLine      'colorp
                                                    tstr = sw.ReadLine      'colort
                                                    tmpEnt.p.X = Val(tstr)
                                                    tstr = sw.ReadLine
                                                    tmpEnt.p.Y = Val(tstr)
                                                    tstr = sw.ReadLine      'colorctn2
                                                    tstr = sw.ReadLine      'xfine1
                                                    tmpEnt.a.X = Val(tstr)
                                                    tstr = sw.ReadLine
                                                    tmpEnt.a.Y = Val(tstr)
                                                    tstr = sw.ReadLine     'yfine1
                                                    ' Only segments with X in 0..1 and Y in -0.5..0.5
                                                    ' are kept. Others are dropped without a message.
                                                    If tmpEnt.p.X >= 0 And tmpEnt.p.X <= 1 And (tmpEnt.p.Y >= -0.5 And tmpEnt.p.Y <= 0.5) And (tmpEnt.a.X >= 0 And tmpEnt.a.X <= 1) And (tmpEnt.a.Y >= -0.5 And tmpEnt.a.Y <= 0.5) Then
                                                        itm += 1
                                                        EntDis(itm) = tmpEnt
                                                    End If
                                                End If
                                            End If
                                        Else
                                            MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            sw.Close()
                                            sw.Dispose()
                                            Call DisegnaGrafica(BufferGraphicPic)
                                            Exit Sub
                                        End If
                                    Catch ex As Exception
                                        MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        sw.Close()
                                        sw.Dispose()
                                        Call DisegnaGrafica(BufferGraphicPic)
                                        Exit Sub
                                    End Try
                                Else
                                    MessageBox.Show(TradGlob.Traduci("File corrotto o modificato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    sw.Close()
                                    sw.Dispose()
                                    Exit Sub
                                End If
                        End Select
                End Select
            End If
        Loop
        sw.Close()
        sw.Dispose()
        'Disegna la grafica
        Call DisegnaGrafica(BufferGraphicPic)
    End Sub

    ''' <summary>
    ''' Translates the form caption and, through TraduciControlli, every control below the form;
    ''' top-level ToolStrips are also passed to TraduciToolStrip in the loop below.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)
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
    ''' Walks the control tree depth-first, replacing the text of buttons, labels, check boxes,
    ''' radio buttons, tab pages and group boxes with the result of TradGlob.TraduciDaMemoria and
    ''' handing ToolStrips to TraduciToolStrip.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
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
                Case Else
            End Select

            ' Recursion reaches controls nested inside containers at any depth.
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Items other than buttons, labels, menu items and drop-down buttons keep their text.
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
    ''' Recurses into submenus so every level of a dropdown is translated.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        For Each menuItemDropDownItem As ToolStripItem In menuItem.DropDownItems
            menuItemDropDownItem.Text = TradGlob.TraduciDaMemoria(menuItemDropDownItem.Text)
            menuItemDropDownItem.ToolTipText = TradGlob.TraduciDaMemoria(menuItemDropDownItem.ToolTipText)
            If TypeOf menuItemDropDownItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(menuItemDropDownItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same as TraduciToolStripMenuItems, but starting from the items of a drop-down button.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each button2DropDownItem As ToolStripItem In dropDownButton.DropDownItems
            button2DropDownItem.Text = TradGlob.TraduciDaMemoria(button2DropDownItem.Text)
            button2DropDownItem.ToolTipText = TradGlob.TraduciDaMemoria(button2DropDownItem.ToolTipText)
            If TypeOf button2DropDownItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(button2DropDownItem, ToolStripMenuItem))
            End If
        Next
    End Sub


End Class
