' Runs a four-step wizard that imports point data from a delimited ASCII text file.
' btnAvanti_Click and btnIndietro_Click move the shared passo counter between the panels Box0 to
' Box3: pick a file, choose the separator, the start row and the columns to drop, label each
' displayed column, then import. CaricaFile reads the file into ListDati with up to six columns.
' The column menu handlers record each column's meaning in its header text and Tag.
' CostruzioneTabella rearranges the rows into ListDefi in a fixed order, and ImportaTabellaPunti
' copies ListDefi into the public arrays. The caller reads those arrays and Tipo after the form
' hides, and Annulla tells it the user cancelled.
Imports System.Windows.Forms
Imports System.IO
Imports System.Text

Public Class FrmImpASCII_graf
    ''' <summary>
    ''' Current wizard step, 0 to 3; step n shows Box n, and both navigation buttons branch on it.
    ''' </summary>
    Dim passo As Int16
    ''' <summary>
    ''' Zero-based index of the ListDati column whose header was last clicked; the context menu
    ''' handlers read it to know which column to label.
    ''' </summary>
    Dim ColClick As Int16
    ''' <summary>
    ''' Language code passed to every Traduci call for message boxes; it falls back to "ITA" when
    ''' the setting is absent.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' All six public arrays are 1-based: ImportaTabellaPunti sizes them to the row count and
    ''' leaves index 0 unused.
    ''' </summary>
    Public NomiP() As String 'Vettore contenente i Nomi
    Public Cx() As Double 'Vettore contenente le coordinate x
    Public Cy() As Double 'Vettore contenente le coordinate y
    Public Cz() As Double 'Vettore contenente le coordinate z
    Public Descr() As String 'Vettore contenente la descrizione
    Public CodeP() As String 'Vettore contenente i codici
    ''' <summary>
    ''' ImportaTabellaPunti sets this only when one of the two option buttons is checked; otherwise
    ''' it keeps its previous value.
    ''' </summary>
    Public Tipo As Int16 'Tipo di punto (0) = Topografico - (1) = CAD
    ''' <summary>
    ''' Set only by the Cancel button; an import that completes leaves it False, so the caller can
    ''' tell the two outcomes apart after the form is gone.
    ''' </summary>
    Public Annulla As Boolean 'indica che non si è importato nulla

    Public Sub New()
        InitializeComponent()
        ' Translation must follow InitializeComponent, because it walks the controls and context
        ' menus that method creates.
        TraduciInterfaccia() 'Traduco l'interfaccia
    End Sub

    Private Sub btnSelFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelFile.Click
        'Seleziona il file da importare
        Dim ofd As New OpenFileDialog
        ' Only a dialog closed with OK changes the path box, so cancelling keeps the previous
        ' file.
        ofd.FileName = "" 'Pulisco x sicurezza
        ofd.Filter = "All files (*.*)|*.*" '(ESTENSIONE)
        If ofd.ShowDialog = DialogResult.OK Then 'Seleziono e carico il file ASCII
            txt_file.Text = ofd.FileName
        End If
        ofd.Dispose()
    End Sub

    Private Sub btnEditFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditFile.Click
        ' The editor opens only for an existing path; an empty or wrong path does nothing and
        ' shows no message.
        If IO.File.Exists(txt_file.Text) Then
            Dim fEdit As New NorbeRix.ShowEditor
            fEdit.VisualizzaEditor(txt_file.Text, 4, Nothing, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Advances the wizard one step, but only after that step's checks pass; each failed check
    ''' shows a warning and leaves passo unchanged, so the user stays on the same panel.
    ''' </summary>
    Private Sub btnAvanti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAvanti.Click
        Select Case passo
            Case 0 'PASSO 1
                ' Step 0 needs a non-blank path that points to an existing file before the file is
                ' read.
                If txt_file.Text.Trim = "" Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare un file ASCII da importare", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                ElseIf Not IO.File.Exists(txt_file.Text) Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il file selezionato è inesistente", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    ' Fills the drop list with entries "Colonna 1" to "Colonna 20"; CaricaFile
                    ' maps entry z to field z of each line, so checking an entry removes that
                    ' field from every row.
                    ListElim.Items.Clear()
                    For i As Int16 = 1 To 20
                        ListElim.Items.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Colonna ") & i.ToString.Trim)
                    Next
                    Box1.BringToFront()
                    passo = passo + 1
                    btnIndietro.Enabled = True
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Seleziona il carattere separatore e la riga di partenza per la lettura dei dati")
                End If
            Case 1 'PASSO 2
                ' Option 9 means a custom separator, so its text box must not be empty; the other
                ' options carry a fixed character.
                If op_sep9.Checked And txt_sep.Text = "" Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Immettere il carattere separatore", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    Cursor.Current = Cursors.WaitCursor
                    ' Layout is suspended while CaricaFile adds one item per data line, and the
                    ' wait cursor covers the read.
                    ListDati.SuspendLayout()
                    CaricaFile()
                    ListDati.ResumeLayout()
                    Cursor.Current = Cursors.Default
                    ' A file of only blank lines, or one with fewer non-blank lines than the start
                    ' row, leaves ListDati empty, and the wizard refuses to go on.
                    If ListDati.Items.Count = 0 Then
                        MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il file ASCII selezionato non contiene nessun dato", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    Else
                        Box2.BringToFront()
                        passo = passo + 1
                        lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Attribuire ad ogni colonna il tipo di dato in essa contenuto ¤ ( fare click sull'intestazione di colonna )")
                    End If
                End If
            Case 2 'PASSO 3
                ' ControlloColonne must pass first, because an unlabelled column still carries its
                ' default Tag and would be copied to the field of the same position.
                If ControlloColonne() = True Then
                    Cursor.Current = Cursors.WaitCursor
                    ListDefi.SuspendLayout()
                    CostruzioneTabella()
                    ListDefi.ResumeLayout()
                    Cursor.Current = Cursors.Default
                    Box3.BringToFront()
                    passo = passo + 1
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Per importare il file premere il tasto 'Importa' ( i punti saranno inseriti in memoria )")
                    ' The Next button is relabelled as Import on the last panel; going back from
                    ' step 3 restores its text.
                    btnAvanti.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("I&mporta")
                End If
            Case 3 'PASSO 4
                ' Hide rather than Close keeps the form and its filled public arrays available to
                ' the caller after the import.
                ImportaTabellaPunti()
                Me.Hide()
        End Select
    End Sub

    ''' <summary>
    ''' Resets ListDati to six empty columns headed "Col. 1" to "Col. 6". Each Tag holds the
    ''' column's own position as a string, which is the default field code read by
    ''' CostruzioneTabella. The "Col." prefix marks a column as not yet labelled for
    ''' ControlloColonne and the menu handlers.
    ''' </summary>
    Private Sub ImpostaLista()
        'Colonna 1 -> Piano
        'Colonna 2 -> Nomi Punti
        'Colonna 3 -> Codice

        ListDati.View = View.Details
        ' Every call from CaricaFile runs this first, so reloading the file also drops any column
        ' labels chosen earlier.
        ListDati.FullRowSelect = True
        ListDati.GridLines = True
        ListDati.MultiSelect = False
        ListDati.CheckBoxes = False

        ListDati.Items.Clear()
        ListDati.Columns.Clear()

        ListDati.Columns.Add("Col. 1", 70, HorizontalAlignment.Left)
        ListDati.Columns(0).Tag = "1"
        ListDati.Columns.Add("Col. 2", 70, HorizontalAlignment.Left)
        ListDati.Columns(1).Tag = "2"
        ListDati.Columns.Add("Col. 3", 70, HorizontalAlignment.Left)
        ListDati.Columns(2).Tag = "3"
        ListDati.Columns.Add("Col. 4", 70, HorizontalAlignment.Left)
        ListDati.Columns(3).Tag = "4"
        ListDati.Columns.Add("Col. 5", 70, HorizontalAlignment.Left)
        ListDati.Columns(4).Tag = "5"
        ListDati.Columns.Add("Col. 6", 70, HorizontalAlignment.Left)
        ListDati.Columns(5).Tag = "6"

    End Sub

    ''' <summary>
    ''' Builds the final table in ListDefi with a fixed column order: name, X, Y, Z, description,
    ''' code. For each ListDati row it first fills every cell with "nn", then copies each source
    ''' column into the slot named by its Tag. For example, a file laid out as name, Y, X with Tags
    ''' "1", "3", "2" gives ListDefi cells name, X, Y. A slot no column maps to keeps "nn", which
    ''' Val later reads as 0.
    ''' </summary>
    Private Sub CostruzioneTabella()
        ListDefi.View = View.Details
        ListDefi.FullRowSelect = True
        ListDefi.GridLines = True
        ListDefi.MultiSelect = False
        ListDefi.CheckBoxes = False

        ListDefi.Items.Clear()
        ListDefi.Columns.Clear()

        ListDefi.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Punto"), 70, HorizontalAlignment.Left)
        ListDefi.Columns(0).Tag = "1"
        ListDefi.Columns.Add("X", 70, HorizontalAlignment.Left)
        ListDefi.Columns(1).Tag = "2"
        ListDefi.Columns.Add("Y", 70, HorizontalAlignment.Left)
        ListDefi.Columns(2).Tag = "3"
        ListDefi.Columns.Add("Z", 70, HorizontalAlignment.Left)
        ListDefi.Columns(3).Tag = "4"
        ListDefi.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Descriz."), 70, HorizontalAlignment.Left)
        ListDefi.Columns(4).Tag = "5"
        ListDefi.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Codice"), 70, HorizontalAlignment.Left)
        ListDefi.Columns(5).Tag = "6"

        ' ListDefi rows correspond one to one, by index, with ListDati rows.
        For i As Int32 = 0 To ListDati.Items.Count - 1
            ' The item text is SubItems(0), so six added subitems give indices 0 to 6, enough for
            ' the slots 1 to 5 written below.
            ListDefi.Items.Add("nn")
            ListDefi.Items(i).SubItems.Add("nn")
            ListDefi.Items(i).SubItems.Add("nn")
            ListDefi.Items(i).SubItems.Add("nn")
            ListDefi.Items(i).SubItems.Add("nn")
            ListDefi.Items(i).SubItems.Add("nn")
            ListDefi.Items(i).SubItems.Add("nn")
            ' When two columns carry the same Tag, the one further right wins, because it is
            ' written last.
            For T As Int32 = 0 To ListDati.Columns.Count - 1
                Select Case ListDati.Columns(T).Tag.ToString
                    Case "1" 'Nome Punto
                        ' Column 0 of a ListViewItem is its Text, the other columns are
                        ' SubItems(T), hence the T = 0 split in every case.
                        If T = 0 Then
                            ListDefi.Items(i).Text = ListDati.Items(i).Text
                        Else
                            ListDefi.Items(i).Text = ListDati.Items(i).SubItems(T).Text
                        End If

                    Case "2" 'Coordinata X
                        If T = 0 Then
                            ' Commas become dots because Val only accepts a dot as decimal
                            ' separator: "12,5" becomes "12.5" and then 12.5, whereas Val("12,5")
                            ' would give 12.
                            ListDefi.Items(i).SubItems(1).Text = ListDati.Items(i).Text.Replace(",", ".")

                        Else
                            ListDefi.Items(i).SubItems(1).Text = ListDati.Items(i).SubItems(T).Text.Replace(",", ".")

                        End If

                    Case "3" 'Coordinata Y
                        If T = 0 Then
                            ListDefi.Items(i).SubItems(2).Text = ListDati.Items(i).Text.Replace(",", ".")

                        Else
                            ListDefi.Items(i).SubItems(2).Text = ListDati.Items(i).SubItems(T).Text.Replace(",", ".")

                        End If

                    Case "4" 'Coordinata Z
                        If T = 0 Then
                            ListDefi.Items(i).SubItems(3).Text = ListDati.Items(i).Text.Replace(",", ".")

                        Else
                            ListDefi.Items(i).SubItems(3).Text = ListDati.Items(i).SubItems(T).Text.Replace(",", ".")

                        End If

                    Case "5"
                        If T = 0 Then
                            ListDefi.Items(i).SubItems(4).Text = ListDati.Items(i).Text

                        Else
                            ListDefi.Items(i).SubItems(4).Text = ListDati.Items(i).SubItems(T).Text

                        End If

                    Case "6"
                        If T = 0 Then
                            ListDefi.Items(i).SubItems(5).Text = ListDati.Items(i).Text

                        Else
                            ListDefi.Items(i).SubItems(5).Text = ListDati.Items(i).SubItems(T).Text

                        End If

                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads the chosen file into ListDati, one item per non-blank line at or after the start row.
    ''' Each line is split on the separator, checked fields in ListElim are removed, and the
    ''' remaining fields fill up to six columns. For example, with fields A, B, C, D and the second
    ''' one checked, the row shows A, C, D, so later fields shift left to close the gap.
    ''' </summary>
    Private Sub CaricaFile()
        ImpostaLista()

        'Carico il file secondo lo schema di colonne
        Dim Sep As String = "" 'Carattere separatore
        ' The option buttons act as a group; if none is checked, Sep stays empty.
        If op_sep1.Checked = True Then
            Sep = ","
        ElseIf op_sep2.Checked = True Then
            Sep = ";"
        ElseIf op_sep3.Checked = True Then
            Sep = "/"
        ElseIf op_sep4.Checked = True Then
            Sep = "\"
        ElseIf op_sep5.Checked = True Then
            Sep = ":"
        ElseIf op_sep6.Checked = True Then
            Sep = vbTab
        ElseIf op_sep7.Checked = True Then
            Sep = " "
        ElseIf op_sep8.Checked = True Then
            Sep = "|"
        ElseIf op_sep9.Checked Then
            Sep = txt_sep.Text
        End If
        ' Val turns a blank or non-numeric start row into 0, which, like 1, keeps the first
        ' non-blank line.
        Dim RigaInizio As Int32 = Val(txt_riga.Text)
        Dim Rigacor As Int32 = 0
        Dim z As Int16
        ' The encoding found from the byte order mark is passed on explicitly, so text without a
        ' mark is read with the reader's default.
        Dim sr As StreamReader = New StreamReader(txt_file.Text, GetFileEncoding(txt_file.Text))
        Dim Maxcol As Int32 'Massimo numero di colonne presenti nel dato
        Dim StringaRiga As String 'Conterrà una riga di dato dal file

        ' Rigacor counts only non-blank lines, so blank lines neither create rows nor count toward
        ' the start row: with a start row of 3, the first two non-blank lines are skipped.
        While Not sr.EndOfStream
            StringaRiga = sr.ReadLine()
            If Not StringaRiga.Trim = "" Then
                Rigacor = Rigacor + 1
                If Rigacor >= RigaInizio Then
                    ' With the pipe separator, runs of two or more spaces also become field
                    ' breaks, so column-aligned files split as if pipe-delimited.
                    If op_sep8.Checked Then SistemaRiga(StringaRiga)
                    ' A trailing separator closes the last field before the line is handed to
                    ' VarGlobal.estrai, whose result is used as the field count.
                    StringaRiga = StringaRiga & Sep
                    Maxcol = VarGlobal.estrai(Sep, StringaRiga)
                    'Sbianco la stringa
                    StringaRiga = ""
                    'Inserisco le colonne che intersecessano
                    If Maxcol > 19 Then Maxcol = 19
                    For z = 0 To Maxcol - 1
                        ' Fields are kept only when the matching ListElim entry is unchecked; the
                        ' field count is capped at 19 just above, so only the first 19 entries are
                        ' tested.
                        If ListElim.GetItemCheckState(z) = CheckState.Unchecked Then
                            ' Each kept field is rejoined with the separator, and the rebuilt line
                            ' is split again so that StrEstr indices refer only to the kept
                            ' fields.
                            StringaRiga = StringaRiga & VarGlobal.StrEstr(z) & Sep
                        End If
                    Next
                    'Ridetermino il numero di colonne non intersecate
                    Maxcol = VarGlobal.estrai(Sep, StringaRiga)
                    'Ora costruisco le colonne inserendo i dati
                    'necessariamente le colonne mancanti sono sfasate
                    ListDati.Items.Add(VarGlobal.StrEstr(0))
                    ' The first kept field went into the item text; z = 2 to 6 adds five subitems,
                    ' taking field z - 1, or an empty cell when fewer fields remain, so every row
                    ' has exactly six cells to match the headers.
                    For z = 2 To 6
                        If z <= Maxcol Then
                            ListDati.Items(ListDati.Items.Count - 1).SubItems.Add(VarGlobal.StrEstr(z - 1))
                        Else
                            ListDati.Items(ListDati.Items.Count - 1).SubItems.Add("")
                        End If
                    Next
                End If
            End If
        End While
        ' The reader is closed on the normal path only; an exception while reading skips these
        ' lines.
        sr.Close()
        sr.Dispose()
    End Sub

    ''' <summary>
    ''' Opens a second reader with byte order mark detection and reads one character, because
    ''' CurrentEncoding only reflects the detected encoding after a first read. An empty file or one
    ''' without a mark returns the reader's default encoding.
    ''' </summary>
    Private Function GetFileEncoding(ByVal filePath As String) As System.Text.Encoding
        Using sr As System.IO.StreamReader = New System.IO.StreamReader(filePath, True)
            sr.Read()
            Return (sr.CurrentEncoding)
        End Using
    End Function

    ''' <summary>
    ''' Replaces every run of 2 to 50 spaces in the line with a single "|". Longer runs are replaced
    ''' first: going from 2 upward would turn four spaces into "||" and make an empty field. Single
    ''' spaces are kept, so "A   B C" becomes "A|B C".
    ''' </summary>
    Private Sub SistemaRiga(ByRef va As String)
        Dim i As Int16
        For i = 50 To 2 Step -1
            Dim sp As String = Space(i)
            va = va.Replace(sp, "|")
        Next
    End Sub

    ''' <summary>
    ''' A column counts as unlabelled while its header still reads "Col. n" for its own position n;
    ''' the first such column found stops the check with a warning.
    ''' </summary>
    Private Function ControlloColonne() As Boolean
        'Controlla che tutte le colonne siano state etichettate
        'la colonna 1 DEVE essere etichettata
        If ListDati.Columns(0).Text = "Col. 1" Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Alla colonna 1 non è stato attribuito nessun tipo di etichetta", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' i is the 1-based column number, so Columns(i - 1) is the column whose default header is
        ' "Col. i".
        For i As Int16 = 2 To ListDati.Columns.Count
            If ListDati.Columns(i - 1).Text = "Col. " & i.ToString.Trim Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Alla colonna ", striLingua, "TabMsg") & i.ToString.Trim & Language.Lingue.ModGlobalTranslate.TradGlob.Traduci(" non è stato attribuito nessun tipo di etichetta", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Next
        'Tutto ok
        Return True
    End Function

    ''' <summary>
    ''' Copies ListDefi into the public arrays at index i + 1, leaving index 0 unused: three rows
    ''' give arrays of length 4 filled at 1 to 3.
    ''' </summary>
    Private Sub ImportaTabellaPunti()
        If OpPuntiTopo.Checked = True Then
            Tipo = 0
        ElseIf OpPuntiCAD.Checked = True Then
            Tipo = 1
        End If
        ReDim NomiP(ListDefi.Items.Count)
        ReDim Cx(ListDefi.Items.Count)
        ReDim Cy(ListDefi.Items.Count)
        ReDim Cz(ListDefi.Items.Count)
        ReDim Descr(ListDefi.Items.Count)
        ReDim CodeP(ListDefi.Items.Count)
        For i As Int32 = 0 To ListDefi.Items.Count - 1
            ' Point names are stored in upper case, so names that differ only in case become
            ' equal.
            NomiP(i + 1) = ListDefi.Items(i).Text.ToUpper
            ' Val stops at the first character it cannot read, so the "nn" placeholder or any text
            ' gives 0.
            Cx(i + 1) = Val(ListDefi.Items(i).SubItems(1).Text)
            Cy(i + 1) = Val(ListDefi.Items(i).SubItems(2).Text)
            Cz(i + 1) = Val(ListDefi.Items(i).SubItems(3).Text)
            Descr(i + 1) = ListDefi.Items(i).SubItems(4).Text
            CodeP(i + 1) = ListDefi.Items(i).SubItems(5).Text
        Next
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        ' The form is disposed right after closing, so the caller can only rely on Annulla and on
        ' values it has already read.
        Annulla = True
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Moves one step back by showing the previous panel; it does not clear data, but going forward
    ''' from step 1 rereads the file and resets ListDati.
    ''' </summary>
    Private Sub btnIndietro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIndietro.Click
        Select Case passo
            Case 1
                Box0.BringToFront()
                passo = passo - 1
                ' Step 0 is the first panel, so Back is disabled there; step 0 of btnAvanti_Click
                ' enables it again.
                btnIndietro.Enabled = False
                lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Seleziona il file da importare e il tipo di dati in esso contenuti")
            Case 2
                Box1.BringToFront()
                passo = passo - 1
                lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Seleziona il carattere separatore e la riga di partenza per la lettura dei dati")
            Case 3
                Box2.BringToFront()
                passo = passo - 1
                lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Attribuire ad ogni colonna il tipo di dato in essa contenuto ¤ ( fare click sull'intestazione di colonna )")
                btnAvanti.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("&Avanti ->")
        End Select
    End Sub

    Private Sub ListDati_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListDati.ColumnClick
        'La colonna indicata corrisponde alla colonna su cui è stato effettuato il click
        ColClick = e.Column
        ' The menu opens at the mouse position in screen coordinates, next to the clicked header.
        ContextMenuPunti.Show(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
    End Sub

    Private Sub NomePuntoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NomePuntoToolStripMenuItem.Click
        ' Only a column still headed "Col." can be labelled; a labelled one must first be reset
        ' with the delete item. The Tag set here is the field code CostruzioneTabella uses: "1"
        ' for the point name.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Punto")
            ListDati.Columns(ColClick).Tag = "1"
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub CoordinataXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoordinataXToolStripMenuItem.Click
        ' Tag "2" sends this column to the X slot of ListDefi.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = "X"
            ListDati.Columns(ColClick).Tag = "2"
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub CoordinataYToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoordinataYToolStripMenuItem.Click
        ' Tag "3" sends this column to the Y slot of ListDefi.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = "Y"
            ListDati.Columns(ColClick).Tag = "3"
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub CoordinataZToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CoordinataZToolStripMenuItem.Click
        ' Tag "4" sends this column to the Z slot of ListDefi.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = "Z"
            ListDati.Columns(ColClick).Tag = "4"
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub DescrizioneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescrizioneToolStripMenuItem.Click
        ' Tag "5" sends this column to the description slot of ListDefi.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Descriz.")
            ListDati.Columns(ColClick).Tag = "5"
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub CodiceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CodiceToolStripMenuItem.Click
        ' Tag "6" sends this column to the code slot of ListDefi.
        If ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria("Codice")
            ListDati.Columns(ColClick).Tag = "6"
        Else
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Tipo di dati già attribuito. Utilizza la voce 'Cancella' per eliminare l'associazione", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub CancellaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancellaToolStripMenuItem.Click
        ' Restores the default header and Tag set by ImpostaLista: for ColClick 2 this gives "Col.
        ' 3" and "3".
        If Not ListDati.Columns(ColClick).Text.StartsWith("Col.") Then
            ListDati.Columns(ColClick).Text = "Col. " & (ColClick + 1).ToString.Trim
            ListDati.Columns(ColClick).Tag = (ColClick + 1).ToString.Trim
        End If
    End Sub

    Private Sub frm_imp_ascii_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Paints a 60-pixel title band in the toolbar colour, matches the instruction label to it,
        ' and draws the 48-pixel icon at (10, 4) inside the band.
        Using BrushTitle As New SolidBrush(GetColorTheme(2))
            e.Graphics.FillRectangle(BrushTitle, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = BrushTitle.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
            Using img As Bitmap = My.Resources.imp_ascii_48
                e.Graphics.DrawImage(img, 10, 4, 48, 48)
            End Using
        End Using
        ' The bottom band starts 6 pixels above the Cancel button and runs to the bottom of the
        ' client area; at 90 degrees the gradient runs vertically from the form colour to the
        ' toolbar colour.
        Dim tb As New Rectangle(0, btnAnnulla.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - btnAnnulla.Top + 6)
        Using BrushToolB As New Drawing2D.LinearGradientBrush(tb, Me.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(BrushToolB, tb)
        End Using
        Using PenLine As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(PenLine, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    Private Sub frm_imp_ascii_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = GetColorTheme(1)
        ' DW and DH are the border and title bar sizes, so the form is sized to leave a 6-pixel
        ' margin right of and below the Cancel button.
        Dim DW As Int16 = (Me.Width - Me.ClientRectangle.Width)
        Dim DH As Int16 = (Me.Height - Me.ClientRectangle.Height)
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + DW + 6
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + DH + 6
    End Sub

    ''' <summary>
    ''' Reads a theme colour stored as "R,G,B" text. The red part ends at the first comma, and blue
    ''' starts after the last comma. For "218,222,230" the commas are at 3 and 7, so R = "218", G =
    ''' Substring(4, 3) = "222", B = "230". A missing comma, non-numeric text or a value outside 0
    ''' to 255 throws, and the method returns gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Try
            Dim di As String
            Select Case TypeC
                Case 1 'ClrSfondoWin
                    di = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'ClrSfondoTb
                    di = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'ClrSfondoLbl
                    di = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'ClrTextLbl
                    di = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                ' An unknown code gives black without reading settings.
                Case Else
                    di = "0,0,0"
            End Select
            di = di.Trim
            Dim R As Int16 = CInt(di.Substring(0, di.IndexOf(",")))
            Dim G As Int16 = CInt(di.Substring(di.IndexOf(",") + 1, (di.LastIndexOf(",")) - (di.IndexOf(",") + 1)))
            Dim B As Int16 = CInt(di.Substring(di.LastIndexOf(",") + 1))
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

#Region "Traduzione Interfaccia"
    ''' <summary>
    ''' Translates the title and then every control through TraduciControlli. The loop below also
    ''' handles ToolStrips that sit directly on the form.
    ''' </summary>
    Private Sub TraduciInterfaccia() '07-03-2011
        'Traduco il titolo
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)
        'Traduco gli elemeti del form
        TraduciControlli(Me.Controls)

        'traduct Form elements
        If (TypeOf Me Is Form) Then
            ' Only direct children of the form are checked here; nested ToolStrips are reached by
            ' TraduciControlli.
            For Each Ctrl As Object In Me.Controls
                If (TypeOf Ctrl Is ToolStrip) Then
                    TraduciToolStrip(DirectCast(Ctrl, ToolStrip))
                End If
                If (TypeOf Ctrl Is ToolStripMenuItem) Then
                    TraduciToolStripMenuItems(DirectCast(Ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub


    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        ' Select Case True takes the first type test that matches, so each control's text is
        ' translated once; types not listed keep their text, but their children are still visited.
        For Each Ctrl As Control In controls
            'vede chetipo di controllo è
            Select Case True
                Case TypeOf Ctrl Is Button
                    Ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Ctrl.Text)
                Case TypeOf Ctrl Is Label
                    Ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Ctrl.Text)
                Case TypeOf Ctrl Is CheckBox
                    Ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Ctrl.Text)
                Case TypeOf Ctrl Is RadioButton
                    Ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Ctrl.Text)
                Case TypeOf Ctrl Is TabPage
                    Ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Ctrl.Text)
                Case TypeOf Ctrl Is GroupBox
                    Ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Ctrl.Text)
                Case TypeOf Ctrl Is ToolStrip
                    TraduciToolStrip(DirectCast(Ctrl, ToolStrip)) ' cast to a toolstrip
                Case Else
            End Select

            ' The recursion reaches controls inside panels and group boxes such as Box0 to Box3.
            If Ctrl.HasChildren Then
                TraduciControlli(Ctrl.Controls)
            End If
        Next

        'cerca i contextMenus e li traduce
        If Not Me.components Is Nothing Then
            ' Context menus are components, not controls, so they are found in the designer's
            ' components container; this also covers ContextMenuPunti.
            For Each o As Object In Me.components.Components
                If (TypeOf o Is ContextMenuStrip) Then ' it is a contextmenu
                    TraduciContextMenuStrip(DirectCast(o, ContextMenuStrip))
                End If
            Next
        End If
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        'traduce i bottoni
        For Each Item As ToolStripItem In toolStrip.Items
            ' Buttons and labels get text and tooltip translated; menu items and drop-down buttons
            ' also have their drop-down lists walked.
            If (TypeOf Item Is ToolStripButton) OrElse (TypeOf Item Is ToolStripLabel) Then
                Item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.Text)
                Item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.ToolTipText)
            ElseIf (TypeOf Item Is ToolStripMenuItem) Then
                Item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.Text)
                TraduciToolStripMenuItems(DirectCast(Item, ToolStripMenuItem))
            ElseIf (TypeOf Item Is ToolStripDropDownButton) Then
                Item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.Text)
                Item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.ToolTipText)
                TraduciToolStripDropDownButton(DirectCast(Item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translates the text and tooltip of every drop-down entry, recursing into submenus to any
    ''' depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem) ' traduce menu items
        For Each Item As ToolStripItem In menuItem.DropDownItems
            Item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.Text)
            Item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.ToolTipText)
            If (TypeOf Item Is ToolStripMenuItem) Then
                TraduciToolStripMenuItems(DirectCast(Item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk as TraduciToolStripMenuItems, starting from a drop-down button's list.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each Item As ToolStripItem In dropDownButton.DropDownItems
            Item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.Text)
            Item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Item.ToolTipText)
            If (TypeOf Item Is ToolStripMenuItem) Then
                TraduciToolStripMenuItems(DirectCast(Item, ToolStripMenuItem))
            End If
        Next
    End Sub

    Private Sub TraduciContextMenuStrip(ByVal contextMenu As ContextMenuStrip)
        ' A Nothing menu is ignored; otherwise each top-level item goes to
        ' TraduciToolStripMenuItem.
        If contextMenu IsNot Nothing Then
            ' prende gli items
            For Each Item As ToolStripItem In contextMenu.Items
                TraduciToolStripMenuItem(Item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only menu items are translated, text only and not tooltips; separators and other item types
    ''' are skipped along with anything beneath them.
    ''' </summary>
    Private Sub TraduciToolStripMenuItem(ByVal item As ToolStripItem)
        If TypeOf item Is ToolStripMenuItem Then
            Dim MenuItem = DirectCast(item, ToolStripMenuItem)
            MenuItem.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(MenuItem.Text)

            For Each SubItem As ToolStripItem In MenuItem.DropDownItems
                TraduciToolStripMenuItem(SubItem)
            Next
        End If
    End Sub
#End Region
End Class
