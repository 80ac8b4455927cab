Imports System.IO
Imports Xunit

''' <summary>The editor jobs, run through the start as a user runs them.</summary>
Public Class EditorTests
    Implements IDisposable

    ''' <summary>
    ''' Started in the constructor and stopped in Dispose, so message boxes are answered for the
    ''' whole of each test.
    ''' </summary>
    Private ReadOnly _boxes As New Timer With {.Interval = 200}
    ''' <summary>
    ''' Shared so that the Shared handler can add to it. It is cleared in each constructor, so a
    ''' test sees only its own messages.
    ''' </summary>
    Friend Shared ReadOnly Messages As New List(Of String)

    Public Sub New()
        TestHost.Init()
        Messages.Clear()
        AddHandler _boxes.Tick, AddressOf AnswerMessageBoxes
        _boxes.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _boxes.Stop()
        _boxes.Dispose()
    End Sub

    ''' <summary>Message boxes are answered Yes (or closed); their text is kept in Messages.</summary>
    Friend Shared Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        ' ToList snapshots the boxes, because answering them changes OpenForms.
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm" AndAlso x.Visible).ToList()
            ' The box's text is taken as all of its non-public String fields joined by spaces, so
            ' a Contains check can match the message wherever it is stored.
            Messages.Add(String.Join(" ", box.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(box)))))
            ' The Yes button is found by DialogResult or by caption; boxes without one, such as
            ' OK-only boxes, are closed.
            Dim yes = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = DialogResult.Yes OrElse b.Text.Replace("&", "") = "Yes")
            If yes IsNot Nothing Then yes.PerformClick() Else box.Close()
        Next
    End Sub

    Friend Shared ReadOnly Property ResNorbeRix As String
        Get
            Return Path.Combine(TestHost.ResDir, "NorbeRix")
        End Get
    End Property

    Friend Shared Function Res(name As String) As String
        Return Path.Combine(ResNorbeRix, name)
    End Function

    ''' <summary>Runs act on the first visible form of type T that opens, then closes it.</summary>
    Friend Shared Sub OnForm(Of T As Form)(act As Action(Of T))
        ' Acts on the first visible T, but only once no MessageBoxForm is open, visible or not, so
        ' AnswerMessageBoxes answers such boxes first. The timer stops before act.
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                ' A message box still open over the form is answered first (AnswerMessageBoxes).
                                If f Is Nothing OrElse Application.OpenForms.Cast(Of Form)().Any(Function(x) x.GetType().Name = "MessageBoxForm") Then Return
                                tm.Stop()
                                Try
                                    act(f)
                                Finally
                                    ' Closing in Finally ensures the form is closed even when act
                                    ' throws, so the editor run can return.
                                    If Not f.IsDisposed AndAlso f.Visible Then f.Close()
                                End Try
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>
    ''' Depth-first search in control order; it returns the first match, or Nothing when the tree
    ''' holds no T.
    ''' </summary>
    Friend Shared Function FindControl(Of T As Control)(root As Control) As T
        For Each c As Control In root.Controls
            If TypeOf c Is T Then Return DirectCast(c, T)
            Dim inner = FindControl(Of T)(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>True when control c lies wholly inside its window's client area.</summary>
    Friend Shared Function InsideWindow(c As Control) As Boolean
        ' Both rectangles are compared in screen coordinates, so a nested control is measured
        ' against its form. c must sit on a form, otherwise FindFormOf gives Nothing.
        Dim f = c.FindForm()
        Return f.RectangleToScreen(f.ClientRectangle).Contains(c.RectangleToScreen(c.ClientRectangle))
    End Function

    Private Shared Function ShowEditor(file As String, tipo As Integer) As Integer
        ' Runs the program entry with the resource folder, the VisualizzaEditor command, the file
        ' and tipo, and returns its exit code, which every test expects to be 0. tipo selects how
        ' the file is opened: here 1 for a .txt, 6 for an .rtf, 8 for a template and 2 or 10 for
        ' report scripts.
        Return Start.Program.Run({"NorbeRix.ShowEditor", "ThpResDir=" & ResNorbeRix, "VisualizzaEditor", file, tipo.ToString()})
    End Function

    Private Shared Sub NotDirty(f As frmEditor)
        ' Closing asks to save a changed document: the tests close without that question.
        Dim fh = GetType(frmEditor).GetField("_fileHandler", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
        CallByName(fh, "DocumentDirty", CallType.Let, False)
    End Sub

    <Fact>
    Public Sub ReportScriptBecomesFormattedDocumentWithIndex()
        ' Everything is captured inside the form and asserted after ShowEditor returns, when the
        ' form is already closed.
        Dim text As String = Nothing, nodes As New List(Of String), problem As Color, cellColor As Color, cellBold As Boolean, cellSize As Integer, treeShown As Boolean, inserted As Color
        OnForm(Of frmEditor)(Sub(f)
                                 Dim tc = FindControl(Of TXTextControl.TextControl)(f)
                                 text = tc.Text
                                 treeShown = InsideWindow(f.TreeIndice)
                                 For Each n As TreeNode In f.TreeIndice.Nodes
                                     nodes.Add(n.Text)
                                     For Each c As TreeNode In n.Nodes
                                         nodes.Add(c.Text)
                                         ' The background of the "Stazioni" node is kept; it must
                                         ' be the warning colour asserted below.
                                         If c.Text = "Stazioni" Then problem = c.BackColor
                                     Next
                                 Next
                                 Dim t = tc.Tables(11)
                                 Assert.Equal(4, t.Rows.Count)
                                 ' Cells are addressed as (row, column) from 1: row 3 column 3
                                 ' holds the out-of-tolerance verdict and row 4 column 1 the
                                 ' total.
                                 Assert.Equal("FUORI TOLLERANZA", t.Cells(3, 3).Text)
                                 Assert.Equal("Totale", t.Cells(4, 1).Text)
                                 ' The cell text is selected so that Selection reports its format.
                                 tc.Select(t.Cells(3, 3).Start, t.Cells(3, 3).Text.Length)
                                 cellColor = tc.Selection.ForeColor
                                 cellBold = tc.Selection.Bold
                                 cellSize = tc.Selection.FontSize
                                 ' The first "345" belongs to the rich text that INSERTRTF
                                 ' inserted.
                                 tc.Select(tc.Text.IndexOf("345"), 3)
                                 inserted = tc.Selection.ForeColor
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(Res("rapporto.rep"), 10))
        ' No message box appeared during the whole run.
        Assert.Empty(Messages)
        ' The control reports line ends as vbLf.
        Assert.Contains("RAPPORTO DI ELABORAZIONE" & vbLf, text)
        Assert.Contains("Stazione" & vbTab & "Punti" & vbTab & "Esito" & vbLf & "100" & vbTab & "12" & vbTab & "OK", text)
        ' The figure marker was replaced, so it no longer appears in the text.
        Assert.DoesNotContain("[FIGURA]", text)
        ' After the page break, the rich text of INSERTRTF (red "345"), then the rest of the script.
        Assert.Contains(ControlChars.FormFeed & "Estratto di mappa" & vbLf & "Foglio 12 particella 345" & vbLf & "Elaborazione conclusa", text)
        Assert.Equal(Color.FromArgb(200, 0, 0).ToArgb(), inserted.ToArgb())
        Assert.Equal({"Dati generali", "Stazioni", "Conclusioni"}, nodes.ToArray())
        Assert.True(treeShown)
        Assert.Equal(Color.FromArgb(255, 75, 79).ToArgb(), problem.ToArgb())
        Assert.Equal(Color.Red.ToArgb(), cellColor.ToArgb())
        Assert.True(cellBold)
        Assert.Equal(200, cellSize)
    End Sub

    <Fact>
    Public Sub PlainTextAndRtfOpenInTheEditor()
        Dim text As String = Nothing
        OnForm(Of frmEditor)(Sub(f)
                                 text = FindControl(Of TXTextControl.TextControl)(f).Text
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(Res("esempio.txt"), 1))
        ' Apart from CRLF becoming LF, the control's text equals the file.
        Assert.Equal(File.ReadAllText(Res("esempio.txt")).Replace(vbCrLf, vbLf), text)

        OnForm(Of frmEditor)(Sub(f)
                                 text = FindControl(Of TXTextControl.TextControl)(f).Text
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(Res("estratto.rtf"), 6))
        Assert.StartsWith("Estratto di mappa" & vbLf & "Foglio 12 particella 345", text)
    End Sub

    <Fact>
    Public Sub BoundaryTemplateGetsFieldAndIsSavedAsRtf()
        Dim tmp = Path.Combine(Path.GetTempPath(), "norberix_rt1_test.rt1")
        ' The RTF escapes its braces, so the fields are literal text. Its three paragraphs are
        ' left, centred (\qc) and right (\qr), and "Mappa" is highlighted with colour 1, yellow.
        File.WriteAllText(tmp, "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}{\colortbl;\red255\green255\blue0;}\f0\fs24 Relazione di riconfinamento\par" &
                          "\pard\qc Calcolo: \{calcolo_georef1\}\par\pard\qr {\highlight1 Mappa}: \{mappa_georef1\}\par}")
        Dim panelShown As Boolean, text As String = Nothing, aligned As New List(Of TXTextControl.HorizontalAlignment), back As Color
        OnForm(Of frmEditor)(Sub(f)
                                 Dim tc = FindControl(Of TXTextControl.TextControl)(f)
                                 panelShown = InsideWindow(f.BtnInsertCampo) AndAlso InsideWindow(f.BtnConfRelConfini)
                                 f.ListaCampiRel.SelectedItem = "{verifica_tolleranze}"
                                 ' The caret is moved to the end, so the inserted field is
                                 ' appended, as EndsWith checks later.
                                 tc.Selection.Start = tc.Text.Length
                                 f.BtnInsertCampo.PerformClick()
                                 ' This click writes the document back to tmp, which the RTF check
                                 ' below confirms.
                                 f.BtnConfRelConfini.PerformClick()
                             End Sub)
        Assert.Equal(0, ShowEditor(tmp, 8))
        Assert.True(panelShown)
        Assert.StartsWith("{\rtf", File.ReadAllText(tmp))
        ' Opened again, the new red field and the old ones are whole, the paragraphs keep their alignment and "Mappa" its background.
        OnForm(Of frmEditor)(Sub(f)
                                 Dim tc = FindControl(Of TXTextControl.TextControl)(f)
                                 text = tc.Text
                                 For Each w In {"Relazione", "Calcolo", "Mappa"}
                                     ' One character of each word is selected to read its
                                     ' paragraph's alignment. After the loop the selection rests
                                     ' on the "M" of "Mappa".
                                     tc.Select(text.IndexOf(w), 1)
                                     aligned.Add(tc.Selection.ParagraphFormat.Alignment)
                                 Next
                                 ' This reads the highlight of the "Mappa" character still
                                 ' selected from the last loop turn.
                                 back = tc.Selection.TextBackColor
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(tmp, 8))
        Assert.Contains("Calcolo: {calcolo_georef1}", text)
        Assert.EndsWith("{verifica_tolleranze}", text)
        Assert.Equal({TXTextControl.HorizontalAlignment.Left, TXTextControl.HorizontalAlignment.Center, TXTextControl.HorizontalAlignment.Right}, aligned.ToArray())
        Assert.Equal(Color.Yellow.ToArgb(), back.ToArgb())
    End Sub

    <Fact>
    Public Sub ReportScriptErrorClosesProgressWindow()
        Dim script = Path.Combine(Path.GetTempPath(), "norberix_err_test.rep")
        ' INSERTRTF names a file that this test never writes, so the insert must fail.
        File.WriteAllText(script, "INSERTRTF" & vbCrLf & Path.Combine(Path.GetTempPath(), "norberix_missing.rtf") & vbCrLf)
        Dim progOpen As Boolean = True
        OnForm(Of frmEditor)(Sub(f)
                                 ' Any progress window still open when the editor shows counts as
                                 ' left open.
                                 Dim progs = Application.OpenForms.OfType(Of frm_prog)().ToList()
                                 progOpen = progs.Any()
                                 progs.ForEach(Sub(p) p.Close()) ' left open, it would keep the start from returning
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(script, 2))
        ' The missing-file error must reach a message box.
        Assert.Contains(Messages, Function(m) m.Contains("Could not find file"))
        Assert.False(progOpen)
    End Sub

    <Fact>
    Public Sub ReportScriptRowAspectAndImageWithoutMarker()
        Dim script = Path.Combine(Path.GetTempPath(), "norberix_rowaspect_test.rep")
        ' Each command is followed by its argument lines. ROWASPECT is given row 1 and the yellow
        ' ARGB, and ADDIMAGEPOS is given a marker that does not occur in the text.
        File.WriteAllLines(script, {"ADDTEXT", "Intestazione", "Arial", "200", "-16777216", "-1", "0", "0", "0", "sx",
                                    "ADDTABLE", "2", "2", "0",
                                    "ROWASPECT", "1", Color.Yellow.ToArgb().ToString(), "15", "15", "15", "15", "0", "0",
                                    "GOTOEND",
                                    "ADDIMAGEPOS", "40", "20", "[NON PRESENTE]", Res("logo.png"),
                                    "ADDTEXT", "Fine", "Arial", "200", "-16777216", "-1", "0", "0", "0", "sx"})
        Dim text As String = Nothing, backs As New List(Of Integer), undo As Boolean
        OnForm(Of frmEditor)(Sub(f)
                                 Dim tc = FindControl(Of TXTextControl.TextControl)(f)
                                 text = tc.Text
                                 Dim t = tc.Tables(11)
                                 ' Row 1, then row 2, each with columns 1 and 2.
                                 For Each rc In {(1, 1), (1, 2), (2, 1), (2, 2)}
                                     backs.Add(t.Cells(rc.Item1, rc.Item2).CellFormat.BackColor.ToArgb())
                                 Next
                                 undo = tc.AllowUndo
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(script, 2))
        Assert.Empty(Messages)
        ' ROWASPECT 1 colours the cells of row 1, not those of the column last named.
        Assert.Equal({Color.Yellow.ToArgb(), Color.Yellow.ToArgb(), Color.White.ToArgb(), Color.White.ToArgb()}, backs.ToArray())
        ' A marker that is not in the text leaves the text whole and the script goes on to its end.
        Assert.StartsWith("Intestazione", text)
        Assert.EndsWith("Fine" & vbLf, text)
        Assert.True(undo)
    End Sub

    <Fact>
    Public Sub RtfDocumentCanBeUndone()
        Dim undo As Boolean
        OnForm(Of frmEditor)(Sub(f)
                                 undo = FindControl(Of TXTextControl.TextControl)(f).AllowUndo
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(Res("estratto.rtf"), 6))
        Assert.True(undo)
    End Sub

    <Fact>
    Public Sub PregeoReportListsTextBlocks()
        Dim blocks As New List(Of String), first As String = Nothing
        OnForm(Of frmEditor)(Sub(f)
                                 ' ListBlocchi lists the titles of the text blocks, and TxtBlocco
                                 ' shows the text of the selected one, the first here.
                                 For Each b In f.ListBlocchi.Items
                                     blocks.Add(CStr(b))
                                 Next
                                 first = f.TxtBlocco.Text
                                 NotDirty(f)
                             End Sub)
        Assert.Equal(0, ShowEditor(Res("esempio.txt"), 3))
        Assert.Equal({"Premessa", "Strumentazione"}, blocks.ToArray())
        Assert.StartsWith("Il sottoscritto tecnico", first)
    End Sub

    <Fact>
    Public Sub PlainTextEditorSavesChanges()
        Dim tmp = Path.Combine(Path.GetTempPath(), "norberix_txt_test.txt")
        File.WriteAllText(tmp, "riga uno" & vbCrLf)
        Dim buttonsShown As Boolean
        OnForm(Of frmTxtEditor)(Sub(f)
                                    buttonsShown = InsideWindow(f.BtnSalva) AndAlso InsideWindow(f.btnClose)
                                    f.TextBox.Text = "riga modificata"
                                    ' A double-click on the row counter saves over the file (the message is answered Yes).
                                    GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.LblRows, {EventArgs.Empty})
                                End Sub)
        Assert.Equal(0, ShowEditor(tmp, 4))
        Assert.True(buttonsShown)
        ' Contains rather than Equal, so any line ending the save adds does not matter.
        Assert.Contains("riga modificata", File.ReadAllText(tmp))
    End Sub

    <Fact>
    Public Sub HtmlPageIsShown()
        Dim shown As String = Nothing
        OnForm(Of frm_html)(Sub(f)
                                ' Under Xvfb there is no window manager to activate the form, so its Activated event is raised here.
                                GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                                ' The page text arrives only after activation, so messages are
                                ' pumped with DoEvents for up to 5 s until the box is filled.
                                Dim deadline = Date.Now.AddSeconds(5)
                                Dim box = FindControl(Of RichTextBox)(f)
                                While box.Text = "" AndAlso Date.Now < deadline
                                    Application.DoEvents()
                                End While
                                shown = box.Text
                            End Sub)
        Assert.Equal(0, ShowEditor(Res("info.htm"), 9))
        Assert.Contains("Informazioni particella", shown)
        ' Table cells appear separated by a tab in the box's text.
        Assert.Contains("Superficie" & vbTab & "1230 m²", shown)
    End Sub
End Class
