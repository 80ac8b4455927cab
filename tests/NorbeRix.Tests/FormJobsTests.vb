Imports System.IO
Imports Xunit

''' <summary>The editor's menu commands and the archive, template and CAD catalogue forms, opened as the start opens them.</summary>
Public Class FormJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Windows Forms timer: every 200 ms its Tick runs EditorTests.AnswerMessageBoxes, so a message
    ''' box raised during a test gets answered instead of blocking the modal flow. The constructor
    ''' starts it and Dispose stops it.
    ''' </summary>
    Private ReadOnly _boxes As New Timer With {.Interval = 200}
    ''' <summary>
    ''' Scratch folder shared by every test in the class. xUnit builds a new instance per test, so
    ''' each test begins with it emptied by the constructor.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "norberix_jobs")

    Public Sub New()
        TestHost.Init()
        ' Cleared so the "PDF creato" assertion can only match messages raised by the current
        ' test.
        EditorTests.Messages.Clear()
        AddHandler _boxes.Tick, AddressOf EditorTests.AnswerMessageBoxes
        _boxes.Start()
        ' Recursive delete before recreating, so files left by an earlier test or run cannot
        ' satisfy a file assertion.
        If Directory.Exists(_dir) Then Directory.Delete(_dir, True)
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _boxes.Stop()
        _boxes.Dispose()
    End Sub

    ''' <summary>
    ''' The Global prefix is needed because inside this class the name Start resolves to this
    ''' method, not to the Start namespace.
    ''' </summary>
    Private Shared Function Start(ParamArray args As String()) As Integer
        Return Global.Start.Program.Run(args)
    End Function

    ''' <summary>
    ''' Simulates an event that has no public trigger by invoking the protected On* method looked up
    ''' on Control. Virtual dispatch still runs any override in the actual control type.
    ''' </summary>
    Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>Types a path into Mono's file dialog and presses its Save/Open button.</summary>
    Private Shared Sub ChooseFile(dlg As Form, file As String)
        ' The file-name field is the first combo box in DropDown style, picked by style rather
        ' than by name.
        Dim box = dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
        box.Text = file
        ' Whichever of Save or Open exists is clicked, so one helper serves both save and open
        ' dialogs.
        dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
    End Sub

    <Fact>
    Public Sub EditorMenusInsertTableReplaceTextSavePdfAndPreview()
        Dim doc = Path.Combine(_dir, "estratto.rtf"), pdf = Path.Combine(_dir, "estratto.pdf"), saved = Path.Combine(_dir, "salvato.rtf")
        File.Copy(EditorTests.Res("estratto.rtf"), doc)
        Dim text As String = Nothing, rows = 0, preview As Form = Nothing, pages = 0, saveAsOpen As Boolean
        Dim listed As String = Nothing, title As String = Nothing, saveOpen As Boolean, menus As String = Nothing
        ' OnForm only queues this body for the frmEditor that Run shows further down. Results are
        ' copied into the locals above and asserted after Run returns.
        EditorTests.OnForm(Of frmEditor)(
            Sub(f)
                Dim tc = EditorTests.FindControl(Of TXTextControl.TextControl)(f)
                ' The whole text is selected so the numbering reaches both paragraphs, giving "I."
                ' and "II." in the expected text.
                tc.Select(0, tc.Text.Length)
                f.mnuFormat_BulletsAndNumbering_RomanNumbers.PerformClick()
                listed = tc.Text
                ' The edit marks the document changed: "*" in the title and Salva enabled.
                title = f.Text
                ' Enabled is read while the File menu is open, as a user would see it.
                f.mnuFile.ShowDropDown()
                saveOpen = f.mnuFile_Save.Enabled
                f.mnuFile.HideDropDown()
                ' Collapses the selection to the end, so the table goes after the text.
                tc.Select(tc.Text.Length, 0)
                ' Registered before the click, because the dialog the menu opens is modal and the
                ' click does not return until it closes.
                TestHost.OnNextForm(Sub(d)
                                        With CType(d, frmInsertTable)
                                            .NumRighe.Value = 2 : .NumColonne.Value = 2 : .BtnOk.PerformClick()
                                        End With
                                    End Sub)
                f.mnuTable_Insert_Table.PerformClick()
                ' GetItem with no argument returns the table at the input position, the one just
                ' inserted; 2 rows are expected.
                rows = tc.Tables.GetItem().Rows.Count
                TestHost.OnNextForm(Sub(d)
                                        Dim boxes = d.Controls.OfType(Of TextBox)().ToList()
                                        ' By control order the first box is the search text and
                                        ' the second the replacement, so "345" becomes "346"
                                        ' throughout.
                                        boxes(0).Text = "345" : boxes(1).Text = "346"
                                        d.Controls.OfType(Of Button)().First(Function(b) b.Text = "Sostituisci tutto").PerformClick()
                                        ' Closed explicitly so the Replace command returns.
                                        d.Close()
                                    End Sub)
                f.mnuEdit_Replace.PerformClick()
                TestHost.OnNextForm(Sub(d) ChooseFile(d, pdf))
                ' The PDF item is reached by name through DropDownItems. Its save dialog receives
                ' the pdf path, later checked for the "%PDF" header and the "PDF creato" message.
                f.mnuFile.DropDownItems("mnuCrea_PDF").PerformClick()
                TestHost.OnNextForm(Sub(d)
                                        preview = d
                                        ' Each child of the preview's FlowLayoutPanel counts as
                                        ' one page; one is expected.
                                        pages = EditorTests.FindControl(Of FlowLayoutPanel)(d).Controls.Count
                                        d.Close()
                                    End Sub)
                f.mnuFile_PrintPreview.PerformClick()
                f.mnuFile.ShowDropDown()
                saveAsOpen = f.mnuFile_SaveAs.Enabled
                f.mnuFile.HideDropDown()
                ' An image, a right-click on it (the input position elsewhere), a header, then Salva.
                TestHost.OnNextForm(Sub(d) ChooseFile(d, EditorTests.Res("logo.png")))
                f.mnuInsert_imgAsChar.PerformClick()
                Dim box = EditorTests.FindControl(Of RichTextBox)(tc)
                ' 4 px right and down from the top-left of the marker character that the inserted
                ' image occupies in the text, so the point lies on the image.
                Dim at = box.GetPositionFromCharIndex(tc.Text.IndexOf(ChrW(&H2003))) + New Size(4, 4)
                tc.Select(0, 0)
                ' The right button is released on the image while the caret is at 0, so the menu
                ' choice has to come from the click point.
                Raise(box, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
                Cursor.Position = box.PointToScreen(at)
                ' The text menu is also shown at that point; the expected "True False" means the
                ' images menu stays open and the text menu does not.
                f._contextMenu_Text.Show(box, at)
                menus = f._contextMenu_Images.Visible & " " & f._contextMenu_Text.Visible
                f._contextMenu_Images.Close()
                f._contextMenu_Text.Close()
                TestHost.OnNextForm(Sub(d)
                                        ' The first text box takes the header text and the first
                                        ' button confirms it.
                                        d.Controls.OfType(Of TextBox)().First().Text = "Studio tecnico Rossi"
                                        d.Controls.OfType(Of Button)().First().PerformClick()
                                    End Sub)
                f.mnuInsert_intestazione.PerformClick()
                text = tc.Text
                TestHost.OnNextForm(Sub(d) ChooseFile(d, saved))
                f.mnuFile_Save.PerformClick()
            End Sub)
        ' Runs the queued body: exit code 0 is expected, and the captured values are checked
        ' below.
        Assert.Equal(0, Start("NorbeRix.ShowEditor", "ThpResDir=" & EditorTests.ResNorbeRix, "VisualizzaEditor", doc, "6"))
        Assert.Equal("I." & vbTab & "Estratto di mappa" & vbLf & "II." & vbTab & "Foglio 12 particella 345" & vbLf, listed)
        Assert.EndsWith("*", title)
        Assert.True(saveOpen)
        Assert.Equal("True False", menus)
        Dim rtf = File.ReadAllText(saved)
        ' The saved RTF must hold the header group and a PNG picture group, matched by its size
        ' keywords and the start of its hex data.
        Assert.Contains("{\header\pard\plain\uc1 Studio tecnico Rossi\par}", rtf)
        Assert.Contains("{\pict\pngblip\picw120\pich80\picwgoal1800\pichgoal1200 89504E47", rtf)
        ' Reopened, the image and the header are back.
        Dim image As TXTextControl.Image = Nothing, header As TXTextControl.HeaderFooter = Nothing
        EditorTests.OnForm(Of frmEditor)(Sub(f)
                                             Dim tc = EditorTests.FindControl(Of TXTextControl.TextControl)(f)
                                             ' The caret is placed on the marker character so
                                             ' Images.GetItem returns the image at the input
                                             ' position.
                                             tc.Select(tc.Text.IndexOf(ChrW(&H2003)), 0)
                                             image = tc.Images.GetItem()
                                             header = tc.Sections.GetItem().HeadersAndFooters.GetItem(TXTextControl.HeaderFooterType.Header)
                                         End Sub)
        ' Second run on the saved file, to show that the image and header survive a reload.
        Assert.Equal(0, Start("NorbeRix.ShowEditor", "ThpResDir=" & EditorTests.ResNorbeRix, "VisualizzaEditor", saved, "6"))
        Assert.NotNull(image)
        Assert.NotNull(header)
        Assert.Equal(2, rows)
        Assert.Contains("particella 346", text)
        Assert.DoesNotContain("345", text)
        Assert.StartsWith("%PDF", File.ReadAllText(pdf))
        Assert.Contains(EditorTests.Messages, Function(m) m.Contains("PDF creato"))
        Assert.NotNull(preview)
        Assert.Equal(1, pages)
        Assert.True(saveAsOpen)
    End Sub

    <Fact>
    Public Sub BoundaryTemplateManagerCreatesTemplateOfTheChosenKind()
        ' Template folder under the folder later passed as ResDir; the copied "Modello base.rt1"
        ' is the only entry expected in the first list.
        Dim conf = Path.Combine(_dir, "Relazioni", "Confini")
        Directory.CreateDirectory(conf)
        File.Copy(EditorTests.Res("Relazioni/Confini/Modello base.rt1"), Path.Combine(conf, "Modello base.rt1"))
        Dim first As New List(Of String), second As New List(Of String), onScreen As Boolean
        EditorTests.OnForm(Of FrmRelConfini)(
            Sub(f)
                first.AddRange(f.ListRel1.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                ' Second tab: the name "Lotto 3" becomes the file "lotto_3.rt2", as the assertions
                ' expect.
                f.TabRelazioni.SelectedIndex = 1
                f.TxtNameRel2.Text = "Lotto 3"
                ' Queued before BtnNewRel opens the editor. The typed text reaches the new
                ' template file once the editor's confirm button is clicked.
                EditorTests.OnForm(Of frmEditor)(Sub(ed)
                                                     Dim tc = EditorTests.FindControl(Of TXTextControl.TextControl)(ed)
                                                     ' The editor window must lie entirely within the
                                                     ' working area of its screen.
                                                     onScreen = Screen.FromControl(ed).WorkingArea.Contains(ed.Bounds)
                                                     tc.Selection.Text = "Verbale di riconfinamento "
                                                     ed.BtnConfRelConfini.PerformClick()
                                                 End Sub)
                f.BtnNewRel.PerformClick()
                second.AddRange(f.ListRel2.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            End Sub)
        Assert.Equal(0, Start("NorbeRix.FrmRelConfini", "ResDir=" & _dir))
        Assert.Equal({"Modello base.rt1"}, first.ToArray())
        Assert.Equal({"lotto_3.rt2"}, second.ToArray())
        Assert.True(onScreen)
        Assert.Contains("Verbale di riconfinamento", File.ReadAllText(Path.Combine(conf, "lotto_3.rt2")))
    End Sub

    <Fact>
    Public Sub CalculationIsArchivedShownAndRenamed()
        ' The archive is created in the folder given as ThpTempDir by the first run and read back
        ' through FileRel by the second.
        Dim archive = Path.Combine(_dir, "memelab.tdl")
        EditorTests.OnForm(Of FrmMemElab)(Sub(f)
                                              f.TxtTitolo.Text = "Poligonale 7"
                                              f.btn_sel.PerformClick()
                                          End Sub)
        Assert.Equal(0, Start("NorbeRix.FrmMemElab", "FileCalc=" & EditorTests.Res("rapporto.rep"), "Categoria=Poligonale", "ThpTempDir=" & _dir))

        Dim titles As New List(Of String), shown As String = Nothing
        EditorTests.OnForm(Of FrmVisCalc)(
            Sub(f)
                ' Each row is recorded as "title|category"; exactly one is expected.
                titles.AddRange(f.ListElab.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "|" & i.SubItems(1).Text))
                f.ListElab.Items(0).Selected = True
                ' The row is selected and a left click is raised as well, so the list's
                ' mouse-click handling runs.
                Raise(f.ListElab, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                ' Queued before BtnVisCalc opens the editor, capturing the text it shows.
                EditorTests.OnForm(Of frmEditor)(Sub(ed) shown = EditorTests.FindControl(Of TXTextControl.TextControl)(ed).Text)
                f.BtnVisCalc.PerformClick()
                TestHost.OnNextForm(Sub(m)
                                        With CType(m, FrmMemElab)
                                            .TxtTitolo.Text = "Poligonale 7 bis" : .BtnModif.PerformClick()
                                        End With
                                    End Sub)
                ' Opens FrmMemElab on the selected record; the queued handler retitles it and
                ' confirms with BtnModif.
                f.BtnModifElab.PerformClick()
                ' Closes the viewer so Run returns.
                f.btnAnnulla.PerformClick()
            End Sub)
        Assert.Equal(0, Start("NorbeRix.FrmVisCalc", "FileRel=" & archive, "ThpTempDir=" & _dir))
        Assert.Equal({"Poligonale 7|Poligonale"}, titles.ToArray())
        Assert.Contains("RAPPORTO DI ELABORAZIONE", shown)
        ' A record begins with the new title and the category, each followed by the ChrW(1)
        ' separator.
        Assert.StartsWith("Poligonale 7 bis" & ChrW(1) & "Poligonale" & ChrW(1), File.ReadAllText(archive))
    End Sub

    <Fact>
    Public Sub CalculationDeletedFromTheKeyboardStaysDeleted()
        ' Each record has six fields, each ended by ChrW(1), the last being GOTOEND.
        Dim archive = Path.Combine(_dir, "calcoli.rel"), S = ChrW(1)
        Dim first = "Primo" & S & "Poligonale" & S & "01/01/2026" & S & "10:00" & S & "Nessuna" & S & "GOTOEND" & S
        File.WriteAllText(archive, first & "Secondo" & S & "Livellazione" & S & "02/01/2026" & S & "11:00" & S & "Nessuna" & S & "GOTOEND" & S)
        EditorTests.OnForm(Of FrmVisCalc)(Sub(f)
                                              ' Selected without a mouse click, as the arrow keys select, then the window is closed.
                                              f.ListElab.Items(1).Selected = True
                                              ' Deletes the row selected only through Selected, as
                                              ' keyboard selection leaves it.
                                              f.BtnElimElab.PerformClick()
                                              f.Close()
                                          End Sub)
        Assert.Equal(0, Start("NorbeRix.FrmVisCalc", "FileRel=" & archive, "ThpTempDir=" & _dir))
        ' Exact equality: the second record is gone and the first is unchanged.
        Assert.Equal(first, File.ReadAllText(archive))
    End Sub

    Private Shared Function Ctl(Of C)(f As Form, name As String) As C
        ' Reads a control through a non-public instance property of the form, by name. A wrong
        ' name leaves GetProperty returning Nothing and the call throws.
        Return CType(f.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), C)
    End Function

    ''' <summary>Draws the commands in a CAD catalogue editor, adds the drawing under a name and confirms; returns the catalogue.</summary>
    Private Function DrawAndAdd(Of T As Form)(catalogue As String, name As String, ParamArray commands As String()) As String
        ' The catalogue is copied into the folder passed as ThpResDir, so the form edits the copy
        ' that is read back at the end.
        File.Copy(EditorTests.Res(catalogue), Path.Combine(_dir, catalogue))
        Dim temp = Path.Combine(_dir, "tmp")
        Directory.CreateDirectory(temp)
        Dim shown As T = Nothing
        EditorTests.OnForm(Of T)(Sub(f)
                                     shown = f
                                     Dim cmd = Ctl(Of TextBox)(f, "RigaComando")
                                     For Each c In commands
                                         cmd.Text = c
                                         ' Each command is typed into the command line and
                                         ' confirmed with an Enter key-up.
                                         Raise(cmd, "OnKeyUp", New KeyEventArgs(Keys.Enter))
                                     Next
                                     Ctl(Of TextBox)(f, "TxtNomeSimb").Text = name
                                     Ctl(Of Button)(f, "BtnAgg").PerformClick()
                                     Ctl(Of Button)(f, "BtnClose").PerformClick()
                                 End Sub)
        ' The form's full type name is the first argument, so Run shows that form.
        Assert.Equal(0, Start(GetType(T).FullName, "ThpResDir=" & _dir, "ThpTempDir=" & temp))
        ' The start disposes the form it showed: left to the finalizer with the message box it owns, it ended the process.
        Assert.True(shown.IsDisposed)
        ' Read with the platform default encoding.
        Return File.ReadAllText(Path.Combine(_dir, catalogue), Text.Encoding.Default)
    End Function

    <Fact>
    Public Sub PointSymbolIsDrawnAndAddedToTheCatalogue()
        ' canctutto clears the drawing; each linea is followed by two endpoints. The new "Croce"
        ' record must list the segment ends -0.2,0 to 0.2,0, then 0,-0.2 to 0,0.2.
        Dim cat = DrawAndAdd(Of FrmEdSimb)("simbptopt.cat", "Croce", "canctutto", "linea", "-0.2,0", "0.2,0", "0,-0.2", "0,0.2")
        Dim S = ChrW(1)
        Assert.Contains("Picchetto" & S, cat)
        Assert.Contains("3" & S & "Croce" & S & "0" & S & "0" & S & "2" & S & "-0.2" & S & "0" & S & "0.2" & S & "0" & S & "0" & S & "-0.2" & S & "0" & S & "0.2" & S & Environment.NewLine, cat)
    End Sub

    <Fact>
    Public Sub HatchPatternIsDrawnAndAddedToTheCatalogue()
        ' One horizontal segment from 0,0.5 to 1,0.5. "Orizzontale" must be stored as #3 with that
        ' line, and the existing #1 entry must remain.
        Dim cat = DrawAndAdd(Of frmEdCampit)("campit.cat", "Orizzontale", "canctutto", "linea", "0,0.5", "1,0.5")
        Assert.Contains("#1,Diagonale", cat)
        Assert.Contains("#3,Orizzontale" & Environment.NewLine & "0,0.5,1,0.5" & Environment.NewLine, cat)
    End Sub

    <Fact>
    Public Sub LineTypeIsDrawnAndAddedToTheList()
        ' Two linea commands of two points each. The new "Siepe" line must list both segments, and
        ' the existing "Recinzione" entry must remain.
        Dim cat = DrawAndAdd(Of frmEdLine)("linepatt.txt", "Siepe", "canctutto", "linea", "0,0", "0.5,0", "linea", "0.5,0", "0.5,0.3")
        Assert.Contains("12;Recinzione;p;", cat)
        Assert.Contains(";Siepe;p;0;0;0;0.5;0;0.5;0;0.5;0.3" & Environment.NewLine, cat)
    End Sub
End Class
