' Lists the records kept in one archive file, and lets the user view, edit or delete one of them.
' The archive is written back when the form closes. The file is a single string of fields, each
' ended by Chr(1), six fields per record, split into the flat BlockElab array. The list view shows
' the first four fields of each record, LblNote shows the fifth, and the sixth is written to a
' temporary file and opened in ShowEditor. Every change rebuilds the list rows from BlockElab, and
' idxC ties the selected row to its six-field block. FileRel and ThpTempDir have to be set before
' the form loads.
Imports ConfigLib

Public Class FrmVisCalc

    Public Property FileRel As String
    Public Property ThpTempDir As String

    ''' <summary>
    ''' Record i occupies indexes i*6 to i*6+5: fields 0-3 fill the list columns, 4 is the note text
    ''' and 5 is the content shown in the editor. Because every field ends with Chr(1), the split
    ''' leaves one extra empty element at the end.
    ''' </summary>
    Private BlockElab() As String
    ''' <summary>
    ''' Zero-based index of the selected record, or -1 when none is selected. Every action on a
    ''' single record exits at once on -1.
    ''' </summary>
    Private idxC As Int16
    Private striLingua As String


    Public Sub New()

        ' Read before InitializeComponent and the column headers, because every Traduci call below
        ' passes this language code.
        striLingua = ConfigManager.GetSetting("Language", "ITA")

        InitializeComponent()

        ' Runs after InitializeComponent because it walks the controls that call creates.
        TraduciInterfaccia()

        ListElab.View = View.Details
        ListElab.FullRowSelect = True
        ListElab.GridLines = True
        ListElab.MultiSelect = False

        ListElab.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Titolo", striLingua, "TabMsg"), 200, HorizontalAlignment.Left)
        ListElab.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Categoria", striLingua, "TabMsg"), 120, HorizontalAlignment.Left)
        ListElab.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Data creazione", striLingua, "TabMsg"), 90, HorizontalAlignment.Left)
        ListElab.Columns.Add(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Ora creazione", striLingua, "TabMsg"), 80, HorizontalAlignment.Left)

        idxC = -1

    End Sub


    Private Sub FrmVisCalc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim iDW As Int16
        Dim iDH As Int16
        'Colora la maschera
        Me.BackColor = GetColorTheme(1)
        'Dimensiona il Form
        iDW = Me.Width - Me.ClientRectangle.Width
        iDH = Me.Height - Me.ClientRectangle.Height
        ' Fits the form to the cancel button's bottom-right corner plus a 9 pixel margin. iDW and
        ' iDH add back the border and title bar, which lie outside the client area.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + iDW + 9
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + iDH + 9
        'Carica le elaborazioni presente in archivio
        CaricaElaborazioni()

    End Sub

    Private Sub BtnVisCalc_Click(sender As Object, e As EventArgs) Handles BtnVisCalc.Click
        VisualizzaElaborazione()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
        Close()
    End Sub

    Private Sub FrmVisCalc_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        SalvaFileElaborazioni()
    End Sub

    Private Sub BtnElimElab_Click(sender As Object, e As EventArgs) Handles BtnElimElab.Click
        CancellaElaborazione()
    End Sub

    Private Sub ListElab_MouseClick(sender As Object, e As MouseEventArgs) Handles ListElab.MouseClick
        Try
            ' SelectedIndices(0) throws when the click leaves no row selected. The catch then
            ' exits with idxC and the note unchanged.
            idxC = ListElab.SelectedIndices(0)
        Catch ex As Exception
            Exit Sub
        End Try
        ' Offset 4 within the record's block is the note field.
        LblNote.Text = BlockElab((idxC * 6) + 4)
    End Sub

    Private Sub ListElab_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListElab.SelectedIndexChanged
        If ListElab.SelectedIndices.Count = 0 Then Exit Sub
        idxC = ListElab.SelectedIndices(0)
        LblNote.Text = BlockElab((idxC * 6) + 4)
    End Sub

    Private Sub BtnModifElab_Click(sender As Object, e As EventArgs) Handles BtnModifElab.Click
        ModificaElaborazione()
    End Sub
    Private Sub CancellaElaborazione()
        Dim strBlock As String
        Dim cnt As Int16
        Dim delim As String()
        Dim MaxE As Int16

        If idxC = -1 Then Exit Sub
        ' Answering No leaves both BlockElab and the list untouched.
        If MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Eliminare l" & "'" & "elaborazione :", striLingua, "TabMsg") + vbCrLf + BlockElab(idxC * 6) + vbCrLf + Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("L" & "'" & "operazione non potrà essere annullata", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Elimina elaborazione", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        strBlock = ""
        ' Rebuilds the archive string without record idxC, ending every field with Chr(1), so it
        ' has the same layout that CaricaElaborazioni parses.
        For cnt = 0 To ListElab.Items.Count - 1
            If cnt <> idxC Then
                strBlock = strBlock + BlockElab((cnt * 6)) + Chr(1) + BlockElab((cnt * 6) + 1) + Chr(1) + BlockElab((cnt * 6) + 2) + Chr(1) + BlockElab((cnt * 6) + 3) + Chr(1) + BlockElab((cnt * 6) + 4) + Chr(1) + BlockElab((cnt * 6) + 5) + Chr(1)
            End If
        Next
        ListElab.Items.Clear()
        idxC = -1
        delim = New String() {Chr(1)}
        ' If the only record was deleted, the empty string splits into one empty element. MaxE
        ' then becomes -1 and no rows are added.
        BlockElab = strBlock.Split(delim, StringSplitOptions.None)
        Try
            MaxE = BlockElab.GetUpperBound(0) - 1
        Catch ex As Exception
            Exit Sub
        End Try
        ' With n records there are 6n+1 elements, so MaxE is 6n-1. The Double limit (6n-1)/6 is
        ' rounded when converted for the Int16 counter. For example, 2 records give 11/6 = 1.83,
        ' which rounds to 2 rows.
        For cnt = 1 To MaxE / 6
            ListElab.Items.Add(BlockElab(((cnt - 1) * 6)))
            ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 1))
            ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 2))
            ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 3))
        Next
        LblNote.Text = ""
    End Sub

    Private Sub CaricaElaborazioni()
        Dim delim As String()
        Dim Block As String
        Dim MaxE As Int16
        Dim cnt As Int16

        ' Without the file, BlockElab stays Nothing and the list stays empty.
        ' SalvaFileElaborazioni then stops at its zero-count check before it reads the array.
        If IO.File.Exists(FileRel) Then
            Using sr As New IO.StreamReader(FileRel)
                Block = sr.ReadToEnd
            End Using

            delim = New String() {Chr(1)}
            BlockElab = Block.Split(delim, StringSplitOptions.None)
            Try
                ' The last element is the empty piece after the final Chr(1), so it is excluded
                ' from the count.
                MaxE = BlockElab.GetUpperBound(0) - 1
            Catch ex As Exception
                Exit Sub
            End Try
            For cnt = 1 To MaxE / 6
                ListElab.Items.Add(BlockElab(((cnt - 1) * 6)))
                ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 1))
                ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 2))
                ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 3))
            Next cnt
        End If
    End Sub

    Private Sub VisualizzaElaborazione()
        Dim objFrm As ShowEditor

        If idxC = -1 Then Exit Sub
        ' Any earlier temporary file is removed first, so the editor only ever opens the current
        ' record's content.
        If IO.File.Exists(ThpTempDir + "\tmpcalc.rep") Then IO.File.Delete(ThpTempDir + "\tmpcalc.rep")
        Using sw As New IO.StreamWriter(ThpTempDir + "\tmpcalc.rep")
            ' Field 5 is written as-is, with no delimiter added.
            sw.Write(BlockElab((idxC * 6) + 5))
        End Using
        If IO.File.Exists(ThpTempDir + "\tmpcalc.rep") Then
            objFrm = New ShowEditor
            objFrm.VisualizzaEditor(ThpTempDir + "\tmpcalc.rep", 2, Nothing, 0, 0)
            objFrm.Dispose()
        End If
    End Sub


#Region "Funzioni private"

    Private Sub SalvaFileElaborazioni()
        Dim Block As String
        Dim cnt As Integer

        Block = ""
        ' The file is deleted before the count check, so closing with an empty list leaves no
        ' archive file on disk.
        If IO.File.Exists(FileRel) Then IO.File.Delete(FileRel)
        If ListElab.Items.Count = 0 Then Exit Sub
        ' The record count comes from the list rows, not from BlockElab. This relies on every
        ' rebuild keeping one row per six-field block.
        For cnt = 0 To ListElab.Items.Count - 1
            Block = Block + BlockElab(cnt * 6) + Chr(1) + BlockElab((cnt * 6) + 1) + Chr(1) + BlockElab((cnt * 6) + 2) + Chr(1) + BlockElab((cnt * 6) + 3) + Chr(1) + BlockElab((cnt * 6) + 4) + Chr(1) + BlockElab((cnt * 6) + 5) + Chr(1)
        Next

        Using sw As New IO.StreamWriter(FileRel)
            sw.Write(Block)
        End Using
    End Sub
    Private Sub ModificaElaborazione()
        Dim objmemE As FrmMemElab
        Dim cnt As Int16
        Dim MaxE As Int16

        If idxC = -1 Then Exit Sub
        objmemE = New FrmMemElab
        objmemE.TipoForm = 1
        objmemE.ThpTempDir = ThpTempDir
        ' The dialog starts with the current title and note. The other four fields of the record
        ' cannot be edited here.
        objmemE.TxtTitolo.Text = BlockElab(idxC * 6)
        objmemE.TxtNote.Text = BlockElab((idxC * 6) + 4)
        objmemE.ShowDialog()
        ' AnnullaSel False means the dialog was confirmed. The new title and note go into
        ' BlockElab now and reach the file only when this form closes.
        If objmemE.AnnullaSel = False Then
            BlockElab(idxC * 6) = objmemE.TxtTitolo.Text
            BlockElab((idxC * 6) + 4) = objmemE.TxtNote.Text
            Try
                MaxE = BlockElab.GetUpperBound(0) - 1
            Catch ex As Exception
                objmemE.Close()
                objmemE.Dispose()
                Exit Sub
            End Try
            ' The rows are rebuilt so the edited title shows in the first column. The same
            ' rounding rule as in CaricaElaborazioni sets the row count.
            ListElab.Items.Clear()
            For cnt = 1 To MaxE / 6
                ListElab.Items.Add(BlockElab(((cnt - 1) * 6)))
                ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 1))
                ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 2))
                ListElab.Items(cnt - 1).SubItems.Add(BlockElab(((cnt - 1) * 6) + 3))
            Next cnt
            LblNote.Text = ""
        End If
        objmemE.Close()
        objmemE.Dispose()
    End Sub

#End Region

#Region "Impostazioni tema e la lingua"

    Private Function GetColorTheme(TypeC As Int16) As Color
        Dim strColor As String
        Dim intR As Int16
        Dim intG As Int16
        Dim intB As Int16

        Try
            Select Case TypeC
                Case 1
                    strColor = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    strColor = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    strColor = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    strColor = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    strColor = "0,0,0"
            End Select
            strColor = strColor.Trim
            ' The text before the first comma is red, the text between the first and last commas
            ' is green, and the text after the last comma is blue. For example, "218,222,230"
            ' gives 218, 222 and 230.
            intR = CShort(CInt(strColor.Substring(0, strColor.IndexOf(","))))
            intG = CShort(CInt(strColor.Substring(strColor.IndexOf(",") + 1, strColor.LastIndexOf(",") - strColor.IndexOf(",") - 1)))
            intB = CShort(CInt(strColor.Substring(strColor.LastIndexOf(",") + 1)))
            GetColorTheme = Color.FromArgb(intR, intG, intB)
        Catch ex As Exception
            ' A value with no comma, a non-numeric part or a number above 255 ends up here, and
            ' the colour becomes gray.
            Return Color.Gray ' Imposta un colore predefinito in caso di errore
        End Try
    End Function

    Private Sub TraduciInterfaccia()
        ' Traduci il titolo della form
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci i controlli nella form
        TraduciControlli(Me.Controls)

        ' Traduci la ToolStrip se è gestita separatamente
        If TypeOf Me Is Form Then
            ' Only the form's direct children are checked here; nested controls were already
            ' handled by TraduciControlli.
            For Each item As Object In Me.Controls
                If TypeOf item Is ToolStrip Then
                    TraduciToolStrip(CType(item, ToolStrip))
                End If
                If TypeOf item Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub


    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Select Case True takes the first Case whose type test matches. A control of any
            ' unlisted type keeps its text, but its children are still visited below.
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else

            End Select

            ' Se il controllo contiene altri controlli, traduci anche quelli
            If ctrl.HasChildren Then
                ' The recursion reaches controls nested in containers such as group boxes and tab
                ' pages.
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            ' Buttons and labels get both their text and their tooltip translated. Menu items go
            ' on to their drop-down children, and drop-down buttons go on to their own item lists.
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Every level of a menu is translated by recursing into each submenu item's DropDownItems.
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Each item of the drop-down is translated like a menu entry. Submenu items are passed on
        ' to TraduciToolStripMenuItems so their deeper levels are covered too.
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

#End Region

End Class
