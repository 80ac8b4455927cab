' Loads the file named by OpenFile into the _textControl editor, with TypeFile choosing the
' loader. Plain text (1) and RTF (6) are loaded directly. Type 2 is a line-oriented script in
' which each keyword line is followed by a fixed number of value lines; these build page settings,
' tables, formatted text, images and index entries. While the script is read, a frm_prog window
' shows progress against a total line count from CalcolaRigheTot. Table commands act on the table
' added last and text and image commands act at the current selection, so the order of commands in
' the file decides where content lands. Index entries gathered in IndiceDoc are turned into a
' document index by CostruisciIndice once reading ends, and layout and undo are restored at the
' end whichever branch runs.
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate
Imports TXTextControl

Partial Public Class frmEditor
    Inherits Form

    '''<summary>
    '''Carica il file partendo dal tipo
    '''Procedura e funzioni
    '''</summary>
    Private Sub CaricaFile()
        ' st holds the line just read; each script handler overwrites it as it consumes its own
        ' value lines, so it never keeps a keyword beyond its case.
        Dim st As String
        Dim riga As Integer
        Dim colonna As Integer
        ' numriga counts lines consumed so far for the progress bar, and righetot receives the
        ' total line count from CalcolaRigheTot.
        Dim numriga As Integer
        Dim righetot As Integer
        Dim fstream As System.IO.StreamReader = Nothing
        Dim p1 As Integer
        Dim sTxt As String
        Dim pp As InputPosition
        ' tabnumber counts tables created by ADDTABLE and is1 counts index entries stored in
        ' IndiceDoc; both start at zero, so the first table gets id 11 and the first index entry
        ' lands in slot 1.
        Dim tabnumber As Short
        Dim is1 As Short
        Dim is2 As Short
        Dim imageIdx As Integer
        Dim tabIdx As Integer

        ' Cleared once a text or RTF file is loaded, and once a script file has been read to its end without error.
        NoEvents = True
        ' Layout of the form and of the editor is suspended for the whole load and resumed at the
        ' end of the method, whichever branch runs or fails, so the editor is not relaid out after
        ' every inserted piece.
        Me.SuspendLayout()

        _textControl.SuspendLayout()
        ' Undo recording is off while content is built, so the loaded document does not become a
        ' chain of undoable edits; it is switched back on as the very last step.
        _textControl.AllowUndo = False
        ' Grid lines keep table cell boundaries visible in the editor even where a table's border
        ' width is zero.
        _textControl.Tables.GridLines = True
        ' Resetting IndiceDoc to a single slot discards any previous index; slot 0 stays unused
        ' and entries start at 1, which is why later checks compare the upper bound with 0.
        ReDim IndiceDoc(0)
        tabnumber = 0
        Cursor.Current = Cursors.WaitCursor
        ' TypeFile 1 loads plain text, 2 runs the command script and 6 loads RTF; any other value
        ' loads nothing but still reaches the layout and undo restore at the end.
        Select Case TypeFile
            Case 1 ' testo solo a video
                Try
                    ' The monospaced Courier New 10 font is set as the control's default before
                    ' the plain text is loaded.
                    _textControl.Font = New Font("Courier New", 10, FontStyle.Regular)
                    _textControl.Load(OpenFile, StreamType.PlainText)
                    NoEvents = False
                    Cursor.Current = Cursors.Default
                    Cursor.Show()
                Catch ex As Exception
                    ' A failure is reported in a translated warning box and the Select is left, so
                    ' in this branch NoEvents stays True and the cursor is not reset.
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Select
                End Try
            Case 2 ' hifi su ok

                Dim mult As Integer
                Dim frakrig As Integer
                Dim Prog As New frm_prog
                Using g As Graphics = _textControl.CreateGraphics()
                    ' mult is 1440 divided by the horizontal DPI, stored as an Integer, e.g. 1440
                    ' / 96 = 15 or 1440 / 120 = 12; PAGEBREAK multiplies the top page margin by it
                    ' when computing the scroll offset.
                    mult = 1440 / g.DpiX
                End Using
                ' The total line count sets the scale of the progress bar, since each step below
                ' is numriga as a percentage of righetot.
                Call CalcolaRigheTot(righetot)

                'definizione barra progresso
                Prog.ProgBar.Minimum = 0
                ' Maximum is 101, one above the 100 the percentage reaches, and the bar is set to
                ' 101 only after the last line is read, so the bar shows full only when reading
                ' has finished.
                Prog.ProgBar.Maximum = 101
                Prog.Show(Me)
                Prog.Refresh()
                Prog.Focus()

                numriga = 0
                Try
                    ' The page unit is set to centimetres before any PAGESIZE or PAGEMARGIN
                    ' command is read, so the numbers in those commands are taken as centimetres.
                    _textControl.PageUnit = MeasuringUnit.Centimeter
                    ' The script is decoded with the system default encoding, not with a fixed
                    ' one.
                    fstream = New System.IO.StreamReader(OpenFile, System.Text.Encoding.Default)
                    ' Each pass reads one keyword line and its handler reads its own value lines
                    ' from the same stream, so the script must give exactly the expected number of
                    ' value lines after each keyword or the following lines are read in the wrong
                    ' role.
                    Do While Not fstream.EndOfStream
                        st = fstream.ReadLine
                        numriga += 1
                        ' The percentage uses floating division and is rounded on assignment to
                        ' Integer, e.g. 37 of 200 lines gives 18.5, stored as 18 because Visual
                        ' Basic rounds halves to even.
                        frakrig = numriga / righetot * 100
                        ' The bar only moves forward and is refreshed only when the percentage
                        ' grows, which limits repaints to about one per percent.
                        If frakrig > Prog.ProgBar.Value Then
                            Prog.ProgBar.Value = frakrig
                            Prog.Focus()
                            Prog.Refresh()
                        End If
                        ' A keyword must match the whole line exactly; a line with extra spaces or
                        ' different text falls into Case Else and is ignored.
                        Select Case st
                            ' pagina - ok
                            Case "PAGESIZE"
                                st = fstream.ReadLine
                                numriga += 1
                                ' Val reads the leading number of the line and gives 0 for text
                                ' that does not start with a number, so a malformed value becomes
                                ' 0 instead of raising an error.
                                _textControl.PageSize.Width = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.PageSize.Height = Val(st)
                            Case "PAGEMARGIN"
                                st = fstream.ReadLine
                                numriga += 1
                                ' The four margins follow the keyword in the order top, bottom,
                                ' right, left.
                                _textControl.PageMargins.Top = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.PageMargins.Bottom = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.PageMargins.Right = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.PageMargins.Left = Val(st)
                                ' fine pagina
                            Case "FONTDEFAULT"
                                Dim FontName As String
                                Dim FontSize As Integer
                                ' FONTDEFAULT takes a font name line and a size line; CInt on the
                                ' size raises an error for non-numeric text, which ends the whole
                                ' script load through the Catch below, unlike the Val conversions
                                ' elsewhere.
                                FontName = fstream.ReadLine
                                st = fstream.ReadLine
                                FontSize = CInt(st)
                                _textControl.Font = New Font(FontName, FontSize, FontStyle.Regular)
                                ' tabella - ok
                            Case "ADDTABLE"
                                ' ADDTABLE reads a row count, a column count and a third line that
                                ' is consumed but not used.
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                colonna = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                tabnumber += 1
                                ' Table ids are offset by 10, so the first table is id 11 and the
                                ' second 12; tabIdx stays on the newest table and every later
                                ' table command uses it, so table commands reach only the table
                                ' added last, and before any ADDTABLE tabIdx is 0.
                                tabIdx = tabnumber + 10
                                _textControl.Tables.Add(riga, colonna, tabIdx)
                            Case "ROWFORMAT"
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                ' Selecting the whole row first makes the Selection settings that
                                ' follow apply to every cell of that row.
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).Select()
                                st = fstream.ReadLine
                                numriga += 1
                                ' After the row number come font name, size, packed colour number,
                                ' bold, italic and underline flags, then an alignment code, in
                                ' that fixed order; each flag is on only for exactly "1".
                                _textControl.Selection.FontName = st
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontSize = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                ' Color.FromArgb with one number takes it as a packed 32-bit ARGB
                                ' value, e.g. -16777216 is opaque black.
                                _textControl.Selection.ForeColor = Color.FromArgb(Val(st))
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Bold = True
                                Else
                                    _textControl.Selection.Bold = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Italic = True
                                Else
                                    _textControl.Selection.Italic = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Underline = FontUnderlineStyle.Single
                                Else
                                    _textControl.Selection.Underline = FontUnderlineStyle.None
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                ' Alignment codes are dx right, sx left, ce centre and gi justify;
                                ' any other text leaves the alignment as it was.
                                Select Case st
                                    Case "dx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Right
                                    Case "sx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                    Case "ce"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Center
                                    Case "gi"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Justify
                                End Select
                                ' Collapsing the selection to zero length keeps the next command
                                ' from reformatting or overwriting the row just styled.
                                _textControl.Selection.Length = 0

                            Case "COLFORMAT"
                                st = fstream.ReadLine
                                numriga += 1
                                colonna = Val(st)
                                ' COLFORMAT reads the same value sequence as ROWFORMAT but applies
                                ' it to every cell of one column.
                                _textControl.Tables.Item(tabIdx).Columns.Item(colonna).Select()
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontName = st
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontSize = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.ForeColor = Color.FromArgb(Val(st))
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Bold = True
                                Else
                                    _textControl.Selection.Bold = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Italic = True
                                Else
                                    _textControl.Selection.Italic = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Underline = FontUnderlineStyle.Single
                                Else
                                    _textControl.Selection.Underline = FontUnderlineStyle.None
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                Select Case st
                                    Case "dx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Right
                                    Case "sx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                    Case "ce"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Center
                                    Case "gi"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Justify
                                End Select
                                _textControl.Selection.Length = 0

                            Case "CELLTEXT"
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                colonna = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                ' CELLTEXT reads row, column and text, and the text replaces the
                                ' whole content of that cell; indexes start at 1, as with
                                ' Cells.Item(riga, 1) in ADDROW.
                                _textControl.Tables.Item(tabIdx).Cells.Item(riga, colonna).Text = st

                            Case "CELLBACKCOLOR"
                                ' Table.Cell.Column.Row.BackColor
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                colonna = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                ' Colours the background of a single cell from the packed ARGB
                                ' number on the third value line.
                                _textControl.Tables.Item(tabIdx).Cells.Item(riga, colonna).CellFormat.BackColor = Color.FromArgb(Val(st))

                                ' .RowMerge
                            Case "ROWMERGE"
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                ' MergeCells works on the current selection, so the row is
                                ' selected first and its cells are joined into one.
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).Select()
                                _textControl.Tables.Item(tabIdx).MergeCells()

                            Case "COLMERGE"
                                st = fstream.ReadLine
                                numriga += 1
                                colonna = Val(st)
                                ' Same as ROWMERGE, but the cells of one column are selected and
                                ' merged.
                                _textControl.Tables.Item(tabIdx).Columns.Item(colonna).Select()
                                _textControl.Tables.Item(tabIdx).MergeCells()

                            Case "ROWASPECT"
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                ' After the row number, ROWASPECT reads seven value lines:
                                ' background colour, top, bottom, right and left border widths,
                                ' then top and bottom text distances.
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.BackColor = Color.FromArgb(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.TopBorderWidth = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.BottomBorderWidth = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.RightBorderWidth = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.LeftBorderWidth = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.TopTextDistance = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Tables.Item(tabIdx).Rows.Item(riga).CellFormat.BottomTextDistance = Val(st)

                            ' CELLASPECT is recognised but reads no value lines, so any lines
                            ' after it are handled as keywords or ignored by Case Else.
                            Case "CELLASPECT"

                            Case "CELLFORMAT"
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                colonna = Val(st)
                                ' CELLFORMAT applies the same font, colour, style and alignment
                                ' sequence as ROWFORMAT, but only to the one cell at the given row
                                ' and column.
                                _textControl.Tables.Item(tabIdx).Cells.Item(riga, colonna).Select()
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontName = st
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontSize = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.ForeColor = Color.FromArgb(st)
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Bold = True
                                Else
                                    _textControl.Selection.Bold = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Italic = True
                                Else
                                    _textControl.Selection.Italic = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Underline = FontUnderlineStyle.Single
                                Else
                                    _textControl.Selection.Underline = FontUnderlineStyle.None
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                Select Case st
                                    Case "dx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Right
                                    Case "sx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                    Case "ce"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Center
                                    Case "gi"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Justify
                                End Select
                                _textControl.Selection.Length = 0


                                ' FINE TABELLA

                                ' inserimento riga nella tabella 
                            Case "ADDROW"
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                ' The caret is put at the start of the first cell of the given row
                                ' so that Rows.Add works relative to that row; the second value
                                ' line is then passed to Rows.Add with TableAddPosition.Below.
                                _textControl.Select(_textControl.Tables.Item(tabIdx).Cells.Item(riga, 1).Start, 0)
                                st = fstream.ReadLine
                                numriga += 1
                                riga = Val(st)
                                _textControl.Tables.Item(tabIdx).Rows.Add(TableAddPosition.Below, riga)

                                ' CONTORNO DELLA TABELLA
                            Case "TABLEBORDER"
                                Dim BorderWidth As Integer
                                st = fstream.ReadLine
                                numriga += 1
                                BorderWidth = Val(st)
                                ' The border width goes on all four sides of every column's cell
                                ' format, which covers every cell of the newest table.
                                For Each Column As TableColumn In _textControl.Tables.Item(tabIdx).Columns
                                    Column.CellFormat.TopBorderWidth = BorderWidth
                                    Column.CellFormat.LeftBorderWidth = BorderWidth
                                    Column.CellFormat.RightBorderWidth = BorderWidth
                                    Column.CellFormat.BottomBorderWidth = BorderWidth
                                Next

                                ' *****************      TESTO      ***********************
                                ' inserimento testo con formattazione
                            Case "ADDTEXT"
                                ' ADDTEXT reads the text first, then font, size, fore colour,
                                ' background colour, bold, italic, underline and alignment, and
                                ' formats the empty selection before the text is written at the
                                ' caret.
                                sTxt = fstream.ReadLine
                                numriga += 1
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontName = st
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.FontSize = Val(st)
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.ForeColor = Color.FromArgb(Val(st))
                                st = fstream.ReadLine
                                numriga += 1
                                _textControl.Selection.TextBackColor = Color.FromArgb(Val(st))
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Bold = True
                                Else
                                    _textControl.Selection.Bold = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                If st = "1" Then
                                    _textControl.Selection.Italic = True
                                Else
                                    _textControl.Selection.Italic = False
                                End If
                                st = fstream.ReadLine
                                numriga += 1
                                ' Underline here also accepts "2" for a double line; any other
                                ' value removes underlining.
                                Select Case st
                                    Case "1"
                                        _textControl.Selection.Underline = FontUnderlineStyle.Single
                                    Case "2"
                                        _textControl.Selection.Underline = FontUnderlineStyle.Doubled
                                    Case Else
                                        _textControl.Selection.Underline = FontUnderlineStyle.None
                                End Select
                                st = fstream.ReadLine
                                numriga += 1
                                Select Case st
                                    Case "dx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Right
                                    Case "sx"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                    Case "ce"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Center
                                    Case "gi"
                                        _textControl.Selection.ParagraphFormat.Alignment = HorizontalAlignment.Justify
                                End Select
                                ' Each ADDTEXT appends a line break after its text, so consecutive
                                ' ADDTEXT commands produce separate paragraphs.
                                _textControl.Selection.Text = sTxt & vbCrLf
                                _textControl.Selection.Length = 0

                                'allineamento paragrafo
                            Case "ALLIGN" ' allineamento paragrafo
                                ' ALLIGN reads one alignment code and sets it on the control's
                                ' current paragraph format rather than on a selection.
                                st = fstream.ReadLine
                                Select Case st
                                    Case "dx"
                                        _textControl.ParagraphFormat.Alignment = HorizontalAlignment.Right
                                    Case "sx"
                                        _textControl.ParagraphFormat.Alignment = HorizontalAlignment.Left
                                    Case "ce"
                                        _textControl.ParagraphFormat.Alignment = HorizontalAlignment.Center
                                    Case "gi"
                                        _textControl.ParagraphFormat.Alignment = HorizontalAlignment.Justify
                                End Select

                                ' IMMAGINI
                            Case "ADDIMAGE"
                                Dim widthimage As Int16
                                Dim heigthimage As Int16

                                st = fstream.ReadLine
                                ' Width and height pass through CInt into 16-bit variables, so
                                ' non-numeric text or a value above 32767 raises an error that
                                ' ends the load through the Catch.
                                widthimage = CInt(st)
                                st = fstream.ReadLine
                                heigthimage = CInt(st)
                                st = fstream.ReadLine

                                Dim imm As TXTextControl.Image = Nothing
                                ' ElaboraImmagine receives the third value line with the size and
                                ' fills imm; when it returns False, Continue Do moves on to the
                                ' next keyword and no image is added.
                                If Not (ElaboraImmagine(st, widthimage, heigthimage, imm)) Then
                                    Continue Do
                                End If
                                ' The image is placed at the end of the current text, using the
                                ' text length as the position.
                                _textControl.Images.Add(imm, _textControl.Text.Length)

                            Case "ADDIMAGEPOS"
                                Dim widthimage As Int16
                                Dim heigthimage As Int16

                                st = fstream.ReadLine
                                widthimage = CInt(st)
                                st = fstream.ReadLine
                                heigthimage = CInt(st)
                                st = fstream.ReadLine
                                ' attenzione: conviene posizionarsi prima sul testo giusto
                                imageIdx = _textControl.Find(st, 0, FindOptions.MatchCase) ' singolo valore
                                If imageIdx >= 0 Then
                                    _textControl.Selection.Start = imageIdx
                                    _textControl.Selection.Length = st.Length
                                    _textControl.Selection.Text = ""
                                    _textControl.Selection.Length = 0
                                End If
                                ' The fourth value line is the image source handed to
                                ' ElaboraImmagine.
                                st = fstream.ReadLine
                                Dim imm As TXTextControl.Image = Nothing
                                If imageIdx >= 0 Then
                                    If Not (ElaboraImmagine(st, widthimage, heigthimage, imm)) Then
                                        Continue Do
                                    End If
                                    _textControl.Selection.Start = imageIdx
                                    _textControl.Selection.Length = 0
                                    ' With a marker found, the image is inserted centred at the
                                    ' marker's former position without extra line spacing.
                                    _textControl.Images.Add(imm, HorizontalAlignment.Center, -1, ImageInsertionMode.InsertWithoutLineSpacing)
                                Else
                                    ' l'immagine va messa senza emoticon
                                    If Not (ElaboraImmagine(st, widthimage, heigthimage, imm)) Then
                                        Continue Do
                                    End If
                                    ' Without a marker the image is appended at the end of the
                                    ' text, as ADDIMAGE does.
                                    _textControl.Images.Add(imm, _textControl.Text.Length)
                                End If

                            Case "PAGEBREAK"
                                ' A form feed character at the selection acts as the page break,
                                ' then the view scrolls to the new caret position, shifted by the
                                ' top page margin multiplied by mult.
                                _textControl.Selection.Text = ControlChars.FormFeed
                                _textControl.ScrollLocation = New Point(_textControl.ScrollLocation.X, _textControl.InputPosition.Location.Y - _textControl.Selection.SectionFormat.PageMargins.Top * mult)
                            Case "INSERTRTF"
                                st = fstream.ReadLine
                                ' INSERTRTF reads a file path and loads that RTF file into the
                                ' current selection, so its content enters the document at the
                                ' caret.
                                _textControl.Selection.Load(st, StreamType.RichTextFormat)
                            Case "GOTOEND"
                                ' GOTOEND puts the caret before the last character of the text and
                                ' GOTOSTART puts it at position 0, both leaving nothing selected.
                                _textControl.Selection.Start = _textControl.Text.Length - 1
                                _textControl.Selection.Length = 0
                            Case "GOTOSTART"
                                _textControl.Selection.Start = 0
                                _textControl.Selection.Length = 0
                            Case "VIEWPAGE"
                                st = fstream.ReadLine
                                pp = New InputPosition(Convert.ToInt16(st), 1, 0)
                                _textControl.InputPosition = pp
                                _textControl.ScrollLocation = New Point(0, _textControl.InputPosition.Location.Y)
                            Case "GOTOWORD"
                                st = fstream.ReadLine
                                ' GOTOWORD finds the first case-sensitive match of a marker from
                                ' the start, sets its colour to black, deletes it and leaves an
                                ' empty caret in its place; with no match the caret goes to the
                                ' last character instead.
                                p1 = _textControl.Find(st, 0, FindOptions.MatchCase)
                                If p1 >= 0 Then
                                    _textControl.Selection.Start = p1
                                    _textControl.Selection.Length = st.Length
                                    _textControl.Selection.ForeColor = Color.Black
                                    _textControl.Selection.Text = ""
                                    _textControl.Selection.Length = 0
                                Else
                                    _textControl.Selection.Start = _textControl.Text.Length - 1
                                    _textControl.Selection.Length = 0
                                End If
                            Case "ENDTABLE"
                                ' ENDTABLE selects the last cell of the newest table, by row and
                                ' column count, and puts the caret just after the end of that
                                ' selection with nothing selected.
                                riga = _textControl.Tables.Item(tabIdx).Rows.Count
                                colonna = _textControl.Tables.Item(tabIdx).Columns.Count
                                _textControl.Tables.Item(tabIdx).Cells.Item(riga, colonna).Select()
                                p1 = _textControl.Selection.Start + _textControl.Selection.Length
                                _textControl.Selection.Start = p1
                                _textControl.Selection.Length = 0
                            Case "MEMPOSITION" ' indice
                                ' The caret position is captured before the value lines are read,
                                ' so the index entry points at where the text stood when
                                ' MEMPOSITION was reached.
                                pp = _textControl.InputPosition
                                is1 += 1
                                ' The array grows by one slot per entry and keeps earlier ones;
                                ' the values are paragraph id, title, icon and level, and Problema
                                ' starts False.
                                ReDim Preserve IndiceDoc(is1)
                                st = fstream.ReadLine ' indice a video
                                IndiceDoc(is1).IdxPar = Convert.ToInt32(st)
                                st = fstream.ReadLine ' indice a video
                                IndiceDoc(is1).Titolo = st
                                st = fstream.ReadLine ' indice a video
                                IndiceDoc(is1).Icon = Convert.ToInt16(st)
                                st = fstream.ReadLine ' indice a video
                                IndiceDoc(is1).Liv = Convert.ToInt16(st)
                                IndiceDoc(is1).Problema = False
                                IndiceDoc(is1).TxtPos = pp.TextPosition
                            Case "MEMPROBLEM"
                                st = fstream.ReadLine
                                ' MEMPROBLEM flags the first index entry whose paragraph id equals
                                ' the value line, skipping slot 0; a value with no match changes
                                ' nothing.
                                For is2 = 1 To IndiceDoc.GetUpperBound(0)
                                    If IndiceDoc(is2).IdxPar = Convert.ToInt32(st) Then
                                        IndiceDoc(is2).Problema = True
                                        Exit For
                                    End If
                                Next
                            Case Else
                                ' caratteristica non trovata, va bene lo stesso continua
                        End Select
                    Loop
                    ' The reader is closed once the whole script is read; the Finally below also
                    ' disposes it, which covers the error path.
                    fstream.Close()
                    fstream.Dispose()
                    Prog.ProgBar.Value = 101
                    Prog.Focus()

                    _textControl.Selection.Length = 0
                    ' The index is built only when at least one MEMPOSITION entry was stored,
                    ' since slot 0 alone is the empty state.
                    If IndiceDoc.GetUpperBound(0) > 0 Then
                        CostruisciIndice()
                    End If
                    NoEvents = False

                    Cursor.Current = Cursors.Default

                    Prog.Close()
                    Prog.Dispose()

                Catch ex As Exception
                    ' On error the progress window is closed before the warning is shown so it
                    ' does not cover it; NoEvents stays True in this path.
                    Prog.Close()
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Select
                Finally
                    ' The Finally releases the reader and the progress form after both success and
                    ' error.
                    If fstream IsNot Nothing Then fstream.Dispose()
                    Prog.Dispose()
                End Try

            Case 6 ' rtf
                Try
                    _textControl.Font = New Font("Courier New", 10, FontStyle.Regular)
                    ' RTF gets the same Courier New 10 default font as plain text before loading.
                    _textControl.Load(OpenFile, StreamType.RichTextFormat)
                    NoEvents = False
                    Cursor.Current = Cursors.Default
                    Cursor.Show()
                Catch ex As Exception
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Select
                End Try
        End Select
        ' This runs after every branch, including after Exit Select from a failed load, so the
        ' form and editor always leave the suspended state and undo is switched back on.
        Me.ResumeLayout()
        _textControl.ResumeLayout()
        _textControl.AllowUndo = True
    End Sub
End Class
