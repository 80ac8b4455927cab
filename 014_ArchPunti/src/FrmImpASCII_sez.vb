' Runs a four-step wizard that imports section points from a delimited text file into public
' arrays read by the caller. The passo field tracks the step. Step 0 checks the chosen file and
' fills the list of columns to drop. Step 1 reads the file into ListDati through CaricaFile. Step
' 2 requires the user to tag each ListDati column through the header context menu as Punto,
' Progressiva, Quota or Descrizione, then copies the tagged cells into ListDefi, and step 3 fills
' NomiP, ProgP, QtProg and DescrP from ListDefi. Colours come from configuration settings, and
' visible texts pass through the translation module when the form is built.
Imports System.IO
Imports NorbeRix
Imports Language.Lingue.ModGlobalTranslate

Public Class FrmImpASCII_sez

    ''' <summary>
    ''' Output arrays filled by ImportaTabellaPunti, sized to the ListDefi row count plus one and
    ''' filled from index 1, so table row 0 lands at index 1 and index 0 keeps its default value.
    ''' </summary>
    Public NomiP() As String
    Public ProgP() As Double
    Public QtProg() As Single
    Public DescrP() As String
    ''' <summary>
    ''' Set True only by the Cancel button; the import step leaves it as it is.
    ''' </summary>
    Public Annulla As Boolean

    ''' <summary>
    ''' Current wizard step, 0 to 3; btnAvanti raises it and btnIndietro lowers it, one step at a
    ''' time.
    ''' </summary>
    Private passo As Short
    ''' <summary>
    ''' Index of the ListDati header last clicked; the context menu handlers use it to pick the
    ''' column they tag.
    ''' </summary>
    Private ColClick As Short
    ''' <summary>
    ''' Read once when the form is created, defaulting to "ITA", and passed to every Traduci message
    ''' lookup.
    ''' </summary>
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    Public Sub New()
        InitializeComponent()
        ' Translation runs after InitializeComponent because it rewrites the texts of the controls
        ' and menus the designer has just created.
        TraduciInterfaccia()
    End Sub

    ' ************************************************
    '               EVENTI PULSANTI 
    ' ************************************************

    Private Sub btnSelFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelFile.Click

        Dim ofd As New OpenFileDialog

        ofd.FileName = ""
        ofd.Filter = "All files (*.*)|*.*"


        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Only the path is stored here; step 0 of btnAvanti checks it when Next is pressed.
            txt_file.Text = ofd.FileName
        End If

        ofd.Dispose()
    End Sub

    Private Sub btnEditFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditFile.Click

        ' The editor opens only for an existing path; otherwise nothing happens and no message is
        ' shown.
        If File.Exists(txt_file.Text) Then
            Dim fEdit As New ShowEditor
            fEdit.VisualizzaEditor(txt_file.Text, 4, New Point, 0, 0)
        End If
    End Sub

    Private Sub btnAvanti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAvanti.Click

        ' Each case validates its step and only on success brings the next panel to the front,
        ' raises passo and updates the instruction label; an Exit Sub leaves the wizard on the
        ' same step.
        Select Case passo

            Case 0  ' verifica il file selezionato

                If txt_file.Text.Trim = "" Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare un file ASCII da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If Not File.Exists(txt_file.Text) Then
                    MessageBox.Show(TradGlob.Traduci("Il file selezionato è inesistente", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' ListElim is rebuilt with 20 unchecked entries each time step 0 is passed, so
                ' returning to the first step clears any columns marked for removal.
                ListElim.Items.Clear()
                For ca As Short = 1 To 20
                    ListElim.Items.Add(TradGlob.Traduci("Colonna ", striLingua, "TabMsg") + ca.ToString.Trim)
                Next ca
                
                Box1.BringToFront()
                passo += 1
                btnIndietro.Enabled = True
                lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona il carattere separatore e la riga di partenza per la lettura dei dati")

            Case 1       ' spartisci riga

                ' Only the custom separator option needs typed text; the other options carry a
                ' fixed character.
                If op_sep9.Checked And txt_sep.Text = "" Then
                    MessageBox.Show(TradGlob.Traduci("Immettere il carattere separatore", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ListDati.SuspendLayout()

                ' CaricaFile also recreates the ListDati headers, so coming back to this step and
                ' pressing Next again drops any column types assigned at step 2.
                CaricaFile()

                ListDati.ResumeLayout()
                Windows.Forms.Cursor.Current = Cursors.Default

                If ListDati.Items.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Il file ASCII selezionato non contiene nessun dato", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Box2.BringToFront()
                passo += 1
                lbl_istruz.Text = TradGlob.TraduciDaMemoria("Attribuire ad ogni colonna il tipo di dato in essa contenuto ¤ ( fare click sull'intestazione di colonna )")

            Case 2      '   configura colonne - cliccando sulle intestazioni

                ' ControlloColonne shows its own warning, so a failed check simply stays on step
                ' 2.
                If ControlloColonne() Then
                    Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    ListDefi.SuspendLayout()

                    CostruzioneTabella()

                    ListDefi.ResumeLayout()
                    Windows.Forms.Cursor.Current = Cursors.Default

                    Box3.BringToFront()
                    passo += 1
                    lbl_istruz.Text = TradGlob.TraduciDaMemoria("Per importare il file premere il tasto 'Importa' ( le misure saranno inserite nella tabella sezione )")
                    btnAvanti.Text = TradGlob.TraduciDaMemoria("I&mporta")
                End If

            Case 3      '   importa

                ' Hiding rather than closing leaves the form and the arrays just filled undisposed
                ' for the caller to read.
                ImportaTabellaPunti()
                Me.Hide()

        End Select
    End Sub

    ''' <summary>
    ''' Creates four headers "Col. 1" to "Col. 4" with tags "1" to "4". The header text "Col. n"
    ''' marks an untyped column for ControlloColonne and the menu handlers; the default tags
    ''' coincide with the type codes 1-4, so the column check must pass before CostruzioneTabella
    ''' reads tags.
    ''' </summary>
    Private Sub ImpostaLista()
        ListDati.View = View.Details
        ListDati.FullRowSelect = True
        ListDati.GridLines = True
        ListDati.MultiSelect = False
        ListDati.CheckBoxes = False
        ListDati.Items.Clear()
        ListDati.Columns.Clear()
        ListDati.Columns.Add("Col. 1", 100, HorizontalAlignment.Left)
        ListDati.Columns(0).Tag = "1"
        ListDati.Columns.Add("Col. 2", 100, HorizontalAlignment.Left)
        ListDati.Columns(1).Tag = "2"
        ListDati.Columns.Add("Col. 3", 100, HorizontalAlignment.Left)
        ListDati.Columns(2).Tag = "3"
        ListDati.Columns.Add("Col. 4", 100, HorizontalAlignment.Left)
        ListDati.Columns(3).Tag = "4"

    End Sub

    ''' <summary>
    ''' Builds one ListDefi row per ListDati row, with cells in fixed order Punto, Progressiva,
    ''' Quota, Descrizione, choosing the target cell from each ListDati column tag. Columns are
    ''' scanned left to right, so if two columns carry the same type the rightmost wins; a type
    ''' given to no column leaves the placeholder "nn", which Val later reads as 0.
    ''' </summary>
    Private Sub CostruzioneTabella()

        ListDefi.View = View.Details
        ListDefi.FullRowSelect = True
        ListDefi.GridLines = True
        ListDefi.MultiSelect = False
        ListDefi.CheckBoxes = False
        ListDefi.Items.Clear()
        ListDefi.Columns.Clear()

        ' aggiunge le colonne 
        ListDefi.Columns.Add(TradGlob.TraduciDaMemoria("Punto"), 100, HorizontalAlignment.Left)
        ListDefi.Columns(0).Tag = "1"
        ListDefi.Columns.Add(TradGlob.TraduciDaMemoria("Progressiva"), 100, HorizontalAlignment.Left)
        ListDefi.Columns(1).Tag = "2"
        ListDefi.Columns.Add(TradGlob.TraduciDaMemoria("Quota"), 100, HorizontalAlignment.Left)
        ListDefi.Columns(2).Tag = "3"
        ListDefi.Columns.Add(TradGlob.TraduciDaMemoria("Descrizione"), 100, HorizontalAlignment.Left)
        ListDefi.Columns(3).Tag = "4"


        '  riempe i dati
        Dim iy As Integer
        Dim ix As Integer

        For iy = 0 To ListDati.Items.Count - 1

            ' The placeholders make SubItems(1) to SubItems(3) exist before the switch below
            ' writes to them by index.
            ListDefi.Items.Add("nn")
            ListDefi.Items(iy).SubItems.Add("nn")
            ListDefi.Items(iy).SubItems.Add("nn")
            ListDefi.Items(iy).SubItems.Add("nn")

            For ix = 0 To ListDati.Columns.Count - 1

                Select Case ListDati.Columns(ix).Tag.ToString

                    Case "1"      ' Punti

                        ' Column 0 of a ListView row is read through the item Text; later columns
                        ' through SubItems.
                        If ix = 0 Then
                            ListDefi.Items(iy).Text = ListDati.Items(iy).Text
                        Else
                            ListDefi.Items(iy).Text = ListDati.Items(iy).SubItems(ix).Text
                        End If

                    Case "2"      ' Progressiva

                        If ix = 0 Then
                            ' Commas become dots because Val only accepts a dot as decimal
                            ' separator: "12,5" would give 12, while "12.5" gives 12.5.
                            ListDefi.Items(iy).SubItems(1).Text = ListDati.Items(iy).Text.Replace(",", ".")
                        Else
                            ListDefi.Items(iy).SubItems(1).Text = ListDati.Items(iy).SubItems(ix).Text.Replace(",", ".")
                        End If

                    Case "3"      ' Quota

                        If ix = 0 Then
                            ListDefi.Items(iy).SubItems(2).Text = ListDati.Items(iy).Text.Replace(",", ".")
                        Else
                            ListDefi.Items(iy).SubItems(2).Text = ListDati.Items(iy).SubItems(ix).Text.Replace(",", ".")
                        End If

                    Case "4"      ' Descrizione

                        If ix = 0 Then
                            ListDefi.Items(iy).SubItems(3).Text = ListDati.Items(iy).Text
                        Else
                            ListDefi.Items(iy).SubItems(3).Text = ListDati.Items(iy).SubItems(ix).Text
                        End If
                End Select
            Next ix
        Next iy
    End Sub

    ''' <summary>
    ''' Reads the file line by line with the encoding found by GetFileEncoding, skips blank lines
    ''' and those before the start row, splits each line on the chosen separator, removes the fields
    ''' checked in ListElim and adds one ListDati row per kept line.
    ''' </summary>
    Private Sub CaricaFile()

        Dim RdSt As StreamReader = Nothing    'stream lettura file
        Dim ch As Integer
        Dim j As Short
        Dim stmp As String      'appoggio contenuto riga
        Dim nEstr As Integer    'numero campi estratti da tabella

        ' imposta la tabella 
        ImpostaLista()

        ' seleziona il carattere separatore da immetere
        Dim straltr As String = ""

        If op_sep1.Checked Then
            straltr = ","
        ElseIf op_sep2.Checked Then
            straltr = ";"
        ElseIf op_sep3.Checked Then
            straltr = "/"
        ElseIf op_sep4.Checked Then
            straltr = "\"
        ElseIf op_sep5.Checked Then
            straltr = ":"
        ElseIf op_sep6.Checked Then
            straltr = vbTab
        ElseIf op_sep7.Checked Then
            straltr = " "
        ElseIf op_sep8.Checked Then
            straltr = "|"
        ElseIf op_sep9.Checked Then
            straltr = txt_sep.Text
        End If

        ' carica dati
        Dim rigaStart As Integer = CInt(Val(txt_riga.Text))
        If rigaStart < 1 Then rigaStart = 1
        RdSt = New StreamReader(txt_file.Text, GetFileEncoding(txt_file.Text))
        Try
        ch = 0

        Do While Not RdSt.EndOfStream

            stmp = RdSt.ReadLine()

            If stmp.Trim <> "" Then

                ch += 1

                If ch >= rigaStart Then

                    ' With the | option, runs of 2 to 50 spaces are first turned into | so
                    ' space-aligned columns split like pipe-delimited ones.
                    If op_sep8.Checked Then SistemaRiga(stmp)   ' se è il separatore di colonna

                    ' Appending the separator leaves the final field followed by a separator, like
                    ' every other field.
                    stmp = stmp & straltr
                    nEstr = VarGlobal.estrai(straltr, stmp)

                    '*************** ELIMINA CLONNE NON SELEZIONATE **************
                    stmp = ""
                    ' Capped at 19 so j stays within the 20 entries of ListElim; fields past the
                    ' 19th are dropped.
                    If nEstr > 19 Then nEstr = 19

                    ' Unchecked fields are joined again into a separated string and checked ones
                    ' are left out, so later fields shift down: with entry 1 checked, field 2 of
                    ' the line becomes field 1 of the row.
                    For j = 0 To nEstr - 1
                        If ListElim.GetItemCheckState(j) = 0 Then       'se checkbox è deselezionato
                            stmp += VarGlobal.StrEstr(j) & straltr
                        End If
                    Next j

                    ' Splitting again makes nEstr and StrEstr describe only the kept fields.
                    nEstr = VarGlobal.estrai(straltr, stmp)

                    '*************** aggiunge nuovo elemento lista  *************

                    ' colonna 1
                    ListDati.Items.Add(VarGlobal.StrEstr(0))

                    ' Every row gets five subitems after the first cell, empty when fewer fields
                    ' remain; ListDati has only four columns, so CostruzioneTabella never reads
                    ' the extra cells.
                    For j = 2 To 6
                        If j <= nEstr Then
                            ' ch - rigaStart is the index of the row just added: with rigaStart 3,
                            ' the third non-blank line has ch 3 and becomes row 0.
                            ListDati.Items(ch - rigaStart).SubItems.Add(VarGlobal.StrEstr(j - 1))
                        Else
                            ListDati.Items(ch - rigaStart).SubItems.Add("")
                        End If
                    Next j
                End If
            End If
        Loop

        Finally
        'chiude stream di lettura file
        RdSt.Close()
        RdSt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the file with byte-order-mark detection; the single Read triggers detection, so
    ''' CurrentEncoding reports the encoding the mark shows, or the reader's UTF-8 default when
    ''' there is none. CaricaFile then reopens the file with it.
    ''' </summary>
    Private Function GetFileEncoding(ByVal filePath As String) As System.Text.Encoding
        Using RdSt As New StreamReader(filePath, True)
            RdSt.Read()
            Return RdSt.CurrentEncoding
        End Using
    End Function

    Private Sub SistemaRiga(ByRef va As String)
        ' Sostituisce lo spazio multiplo con carattere '|' solo se è il separatore di colonna
        ' anziche lo spazio [" "]

        Dim sstmp As String
        ' Longest runs go first: "A   B" with three spaces becomes "A|B" at i = 3, whereas going
        ' from 2 upward would give "A| B". Single spaces are left as they are.
        For i As Short = 50 To 2 Step -1

            ' aggiunge spazi con rapporto calante
            ' per migliorare la standardizzazione dello spazio come separatore
            sstmp = Space(i)
            va = va.Replace(sstmp, "|")
        Next i

    End Sub

    ''' <summary>
    ''' Passes only when every ListDati header has been renamed from its "Col. n" default by a menu
    ''' choice; two columns with the same type still pass.
    ''' </summary>
    Private Function ControlloColonne() As Boolean

        If ListDati.Columns(0).Text = "Col. 1" Then
            MessageBox.Show(TradGlob.Traduci("Alla colonna 1 non è stato attribuito nessun tipo di etichetta", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim ix As Short
        ' ix is the 1-based column number, so column ix - 1 is compared with "Col. " followed by
        ' ix.
        For ix = 2 To ListDati.Columns.Count
            If ListDati.Columns(ix - 1).Text = "Col. " & ix.ToString.Trim Then
                MessageBox.Show(TradGlob.Traduci("Alla colonna ", striLingua, "TabMsg") + ix.ToString.Trim + TradGlob.Traduci(" non è stato attribuito nessun tipo di etichetta", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Next ix

        Return True
    End Function

    ''' <summary>
    ''' Val reads the leading number of a cell and gives 0 for text such as "nn"; names are
    ''' upper-cased and the Double from Val is narrowed to Single for QtProg.
    ''' </summary>
    Private Sub ImportaTabellaPunti()

        ' ReDim with Count sets the upper bound to Count, giving Count + 1 elements, so the
        ' 1-based loop fits: 5 rows fill indices 1 to 5.
        ReDim NomiP(ListDefi.Items.Count)
        ReDim ProgP(ListDefi.Items.Count)
        ReDim QtProg(ListDefi.Items.Count)
        ReDim DescrP(ListDefi.Items.Count)

        Dim il As Integer

        For il = 0 To ListDefi.Items.Count - 1

            NomiP(il + 1) = ListDefi.Items(il).Text.ToUpper
            ProgP(il + 1) = Val(ListDefi.Items(il).SubItems(1).Text)
            QtProg(il + 1) = Val(ListDefi.Items(il).SubItems(2).Text)

            If IsNothing(ListDefi.Items(il).SubItems(3).Text) Then
                DescrP(il + 1) = "__"

            Else
                DescrP(il + 1) = ListDefi.Items(il).SubItems(3).Text
            End If
        Next il

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        ' The flag lets the caller tell an abandoned wizard from a completed import after the form
        ' is closed and disposed.
        Annulla = True
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnIndietro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIndietro.Click

        ' Back only swaps panels and lowers passo; the lists keep their data until a forward step
        ' rebuilds them.
        Select Case passo

            Case 1      ' indietro a scelta file 

                Box0.BringToFront()
                passo -= 1
                btnIndietro.Enabled = False
                lbl_istruz.Text = TradGlob.Traduci("Seleziona il file da importare, verifica il contenuto e premi il tasto 'Avanti'", striLingua, "TabInter")

            Case 2      ' indietro scelta separatore      

                Box1.BringToFront()
                passo -= 1
                lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona il carattere separatore e la riga di partenza per la lettura dei dati")

            Case 3      '   indietro di colonna

                Box2.BringToFront()
                passo -= 1
                lbl_istruz.Text = TradGlob.TraduciDaMemoria("Attribuire ad ogni colonna il tipo di dato in essa contenuto ¤ ( fare click sull'intestazione di colonna )")
                ' Step 2 renamed the Next button to Import, so going back restores its text.
                btnAvanti.Text = TradGlob.TraduciDaMemoria("&Avanti ->")

        End Select
    End Sub

    ' ************************************************
    '               EVENTI MENU CONTESTUALE
    ' ************************************************

    Private Sub ListDati_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListDati.ColumnClick
        ' e.Column is 0-based and matches the ListDati column index the menu handlers use.
        ColClick = e.Column
        ContextMenuPunti.Show(Windows.Forms.Cursor.Position.X, Windows.Forms.Cursor.Position.Y)
    End Sub

    Private Sub NomePuntoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NomePuntoToolStripMenuItem.Click

        ' A column can be tagged only while its header still starts with "Col."; otherwise it must
        ' first be cleared with Cancella. The three handlers below keep the same rule.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = TradGlob.TraduciDaMemoria("Punto")
            ListDati.Columns(ColClick).Tag = "1"

        Else
            MessageBox.Show(TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Wired to CoordinataXToolStripMenuItem; tag "2" is the Progressiva code read by
    ''' CostruzioneTabella.
    ''' </summary>
    Private Sub ProgressivaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoordinataXToolStripMenuItem.Click

        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = TradGlob.TraduciDaMemoria("Progressiva")
            ListDati.Columns(ColClick).Tag = "2"

        Else
            MessageBox.Show(TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Wired to CoordinataYToolStripMenuItem; tag "3" is the Quota code read by CostruzioneTabella.
    ''' </summary>
    Private Sub QuotaPToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoordinataYToolStripMenuItem.Click

        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = TradGlob.TraduciDaMemoria("Quota")
            ListDati.Columns(ColClick).Tag = "3"

        Else
            MessageBox.Show(TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub DescrizToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescrizToolStripMenuItem.Click

        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = TradGlob.TraduciDaMemoria("Descrizione")
            ListDati.Columns(ColClick).Tag = "4"

        Else
            MessageBox.Show(TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub CancellaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancellaToolStripMenuItem.Click
        ' Restores the exact header and tag ImpostaLista gave, so ControlloColonne again sees the
        ' column as untyped: ColClick 2 gives "Col. 3" with tag "3".
        If Not ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = "Col. " & (ColClick + 1).ToString.Trim
            ListDati.Columns(ColClick).Tag = (ColClick + 1).ToString.Trim
        End If
    End Sub

    Private Sub frm_imp_ascii_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' Fills a 60-pixel band at the top with theme colour 2, gives the instruction label the
        ' same colours and draws the icon inside the band.
        Using SolidBrush As New SolidBrush(GetColorTheme(2))

            e.Graphics.FillRectangle(SolidBrush, 0, 0, ClientRectangle.Width, 60)
            lbl_istruz.BackColor = SolidBrush.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
            Using img As Bitmap = My.Resources.imp_ascii_48
                e.Graphics.DrawImage(img, 10, 4, 48, 48)
            End Using

        End Using

        ' The gradient area starts 6 pixels above the Cancel button and runs to the bottom of the
        ' client area.
        Dim drb As New Rectangle(0, btnAnnulla.Top - 6, ClientRectangle.Width, ClientRectangle.Height - btnAnnulla.Top + 6)

        Using LinearGradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(drb, BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(LinearGradientBrush, drb)
        End Using

        Using PenLine As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(PenLine, 0, 0, ClientRectangle.Width, 0)
        End Using

    End Sub

    Private Sub frm_imp_ascii_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        BackColor = GetColorTheme(1)

        ' wb and hb are the border and title sizes, so the client area ends 6 pixels to the right
        ' of and below the Cancel button.
        Dim wb As Short = Width - ClientRectangle.Width
        Dim hb As Short = Height - ClientRectangle.Height
        Width = btnAnnulla.Left + btnAnnulla.Width + wb + 6
        Height = btnAnnulla.Top + btnAnnulla.Height + hb + 6

    End Sub

    ''' <summary>
    ''' Parses an "r,g,b" setting by its first and last comma: for "47,57,71" the first comma at 2
    ''' gives r "47", the last at 5 gives g from index 3 with length 2, "57", and b is "71". Any
    ''' parse failure or component over 255 is caught and returns Gray; an unknown TypeC gives
    ''' black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Try
            Dim strRgb As String
            Select Case TypeC
                Case 1
                    strRgb = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    strRgb = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    strRgb = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    strRgb = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    strRgb = "0,0,0"
            End Select

            strRgb = strRgb.Trim
            Dim r As Short = CInt(strRgb.Substring(0, strRgb.IndexOf(",")))
            Dim g As Short = CInt(strRgb.Substring(strRgb.IndexOf(",") + 1, strRgb.LastIndexOf(",") - strRgb.IndexOf(",") - 1))
            Dim b As Short = CInt(strRgb.Substring(strRgb.LastIndexOf(",") + 1))

            Return Color.FromArgb(r, g, b)

        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function
    
        ' ************************************************
        '       TRADUZIONE FORM
        ' ************************************************

    Private Sub TraduciInterfaccia()

        ' Traduci il titolo della form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci i controlli nella form
        TraduciControlli(Me.Controls)

        ' Traduci i MenuStrip e altri controlli dinamici
        If TypeOf Me Is Form Then
            ' A further pass over the top-level controls sends tool strips and menu items to their
            ' own translators.
            For Each ctl As Object In Me.Controls
                If TypeOf ctl Is ToolStrip Then
                    TraduciToolStrip(CType(ctl, ToolStrip))
                End If
                If TypeOf ctl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctl, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Recursively translates the Text of buttons, labels, check boxes, radio buttons, tab pages
    ''' and group boxes, descends into every control with children and hands tool strips to
    ''' TraduciToolStrip. Context menus are not controls, so they are reached through the designer's
    ''' components container.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)

        For Each oControl As Control In controls

            Select Case True
                Case TypeOf oControl Is Button
                    oControl.Text = TradGlob.TraduciDaMemoria(oControl.Text)
                Case TypeOf oControl Is Label
                    oControl.Text = TradGlob.TraduciDaMemoria(oControl.Text)
                Case TypeOf oControl Is CheckBox
                    oControl.Text = TradGlob.TraduciDaMemoria(oControl.Text)
                Case TypeOf oControl Is RadioButton
                    oControl.Text = TradGlob.TraduciDaMemoria(oControl.Text)
                Case TypeOf oControl Is TabPage
                    oControl.Text = TradGlob.TraduciDaMemoria(oControl.Text)
                Case TypeOf oControl Is GroupBox
                    oControl.Text = TradGlob.TraduciDaMemoria(oControl.Text)
                Case TypeOf oControl Is ToolStrip
                    TraduciToolStrip(CType(oControl, ToolStrip))

                Case Else
            End Select


            If oControl.HasChildren Then TraduciControlli(oControl.Controls)

        Next oControl

        ' components is Nothing when the designer created no components.
        If Not components Is Nothing Then
        For Each oComp As Object In components.Components
                If TypeOf oComp Is ContextMenuStrip Then
                    TraduciContextMenuStrip(CType(oComp, ContextMenuStrip))
                End If
            Next oComp
        End If
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' chiama ricorsivamente sottomenu toolbar
        For Each item As ToolStripItem In toolStrip.Items
            ' Buttons and labels get both text and tooltip translated; menu items and drop-down
            ' buttons also recurse into their drop-down items.
            If TypeOf item Is ToolStripButton OrElse _
                TypeOf item Is ToolStripLabel Then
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
        Next item
    End Sub

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' chiama ricorsivamente sottomenu menustrip
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next item
    End Sub


    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' chiama ricorsivamente sottomenu del DropDownButton 
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next item
    End Sub

    Private Sub TraduciContextMenuStrip(ByVal contextMenu As ContextMenuStrip)
        ' Context menu items get only their Text translated; separators and other non-menu items
        ' are skipped, and submenus are handled by the recursion in TraduciToolStripMenuItem.
        If contextMenu IsNot Nothing Then
            For Each item As ToolStripItem In contextMenu.Items
                TraduciToolStripMenuItem(item)
            Next item
        End If
    End Sub

    Private Sub TraduciToolStripMenuItem(ByVal item As ToolStripItem)
        If TypeOf item Is ToolStripMenuItem Then
            Dim menuItem As ToolStripMenuItem = CType(item, ToolStripMenuItem)
            menuItem.Text = TradGlob.TraduciDaMemoria(menuItem.Text)
            For Each subItem As ToolStripItem In menuItem.DropDownItems
                TraduciToolStripMenuItem(subItem)
            Next

        End If
    End Sub


End Class
