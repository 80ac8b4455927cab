' Stand-in for TX Text Control's tables. A table lives in the text as one paragraph per row with
' its cells separated by tab characters; the Table object knows where it starts and how many rows
' and columns it has, and keeps each cell's format (background, borders, text distance) and the
' merged cells. Cell text, rows and columns are edited in the text itself, so the editor shows the
' table and the document saves it as tab-separated rows. Only the members 010_NorbeRix calls exist.
Namespace TXTextControl

    Public Class TableCollection
        Private ReadOnly _tc As TextControl
        Private _grid As Boolean = True

        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        Friend Function All() As List(Of Table)
            Return _tc.Anchors.OfType(Of Table)().OrderBy(Function(t) t.Start).ToList()
        End Function

        ''' <summary>Shows or hides the table grid in print and PDF output.</summary>
        Public Property GridLines As Boolean
            Get
                Return _grid
            End Get
            Set(value As Boolean)
                _grid = value
                _tc.Invalidate()
            End Set
        End Property

        Public ReadOnly Property CanAdd As Boolean
            Get
                Return GetItem() Is Nothing
            End Get
        End Property

        ''' <summary>Inserts an empty table at the input position (on a new paragraph) and puts the input position in its first cell.</summary>
        Public Function Add(rows As Integer, columns As Integer, id As Integer) As Boolean
            If rows < 1 OrElse columns < 1 OrElse Not CanAdd Then Return False
            Dim pos = _tc.Box.SelectionStart
            Dim all = _tc.Box.Text
            Dim prefix = If(pos > 0 AndAlso all(pos - 1) <> vbLf, vbLf, "")
            Dim rowText = New String(ControlChars.Tab, columns - 1) & vbLf
            Dim body As New System.Text.StringBuilder(prefix)
            For r = 1 To rows
                body.Append(rowText)
            Next
            _tc.ReplaceRange(pos, _tc.Box.SelectionLength, body.ToString())
            Dim t As New Table(_tc, id, rows, columns) With {.Start = pos + prefix.Length}
            _tc.Anchors.Add(t)
            t.SetTabStops()
            _tc.Select(t.Start, 0)
            Return True
        End Function

        Default Public ReadOnly Property Item(id As Integer) As Table
            Get
                Return All().FirstOrDefault(Function(t) t.Id = id)
            End Get
        End Property

        ''' <summary>The table at the input position, or Nothing.</summary>
        Public Function GetItem() As Table
            Dim pos = _tc.Box.SelectionStart
            Return All().FirstOrDefault(Function(t) pos >= t.Start AndAlso pos < t.Start + t.TextLength)
        End Function

        ''' <summary>Deletes the table at the input position.</summary>
        Public Function Remove() As Boolean
            Dim t = GetItem()
            If t Is Nothing Then Return False
            _tc.Anchors.Remove(t)
            _tc.ReplaceRange(t.Start, t.TextLength, "")
            Return True
        End Function
    End Class

    Public Class Table
        Inherits Anchor

        Friend ReadOnly Tc As TextControl
        Public ReadOnly Property Id As Integer
        Friend RowCount As Integer, ColCount As Integer
        Friend Formats As New List(Of List(Of TableCellFormat))
        Friend Merged As New List(Of List(Of Boolean))

        Public ReadOnly Property Cells As TableCellCollection
        Public ReadOnly Property Rows As TableRowCollection
        Public ReadOnly Property Columns As TableColumnCollection

        Friend Sub New(tc As TextControl, id As Integer, nRows As Integer, nCols As Integer)
            Me.Tc = tc
            Me.Id = id
            RowCount = nRows
            ColCount = nCols
            For r = 1 To nRows
                Formats.Add(NewFormatRow())
                Merged.Add(Enumerable.Repeat(False, nCols).ToList())
            Next
            Cells = New TableCellCollection(Me)
            Rows = New TableRowCollection(Me)
            Columns = New TableColumnCollection(Me)
        End Sub

        Friend Function NewFormatRow() As List(Of TableCellFormat)
            Return Enumerable.Range(0, ColCount).Select(Function(i) New TableCellFormat()).ToList()
        End Function

        ''' <summary>Start and end (before the paragraph end) of each row, 1-based index in the list's slot r-1.</summary>
        Friend Function RowSpans() As List(Of Integer())
            Dim all = Tc.Box.Text
            Dim res As New List(Of Integer())
            Dim p = Start
            For r = 1 To RowCount
                If p > all.Length Then Exit For
                Dim e = all.IndexOf(vbLf, p)
                If e < 0 Then e = all.Length
                res.Add(New Integer() {p, e})
                p = e + 1
            Next
            Return res
        End Function

        Friend ReadOnly Property TextLength As Integer
            Get
                Dim spans = RowSpans()
                If spans.Count = 0 Then Return 0
                Return Math.Min(spans(spans.Count - 1)(1) + 1, Tc.Box.TextLength) - Start
            End Get
        End Property

        ''' <summary>Start and length of a cell's text (1-based row and column).</summary>
        Friend Function CellSpan(row As Integer, col As Integer) As Integer()
            Dim spans = RowSpans()
            If row < 1 OrElse row > spans.Count OrElse col < 1 OrElse col > ColCount Then Throw New ArgumentOutOfRangeException(NameOf(row), $"Cella {row},{col} non presente nella tabella.")
            Dim all = Tc.Box.Text
            Dim p = spans(row - 1)(0), e = spans(row - 1)(1)
            For c = 1 To col - 1
                Dim tabAt = all.IndexOf(ControlChars.Tab, p, e - p)
                If tabAt < 0 Then Return New Integer() {e, 0}
                p = tabAt + 1
            Next
            Dim nextTab = If(p >= e, -1, all.IndexOf(ControlChars.Tab, p, e - p))
            Return New Integer() {p, If(nextTab < 0, e, nextTab) - p}
        End Function

        ''' <summary>Row and column of a text position inside the table.</summary>
        Friend Function CellAt(pos As Integer) As (Row As Integer, Col As Integer)
            Dim spans = RowSpans()
            For r = 1 To spans.Count
                If pos >= spans(r - 1)(0) AndAlso pos <= spans(r - 1)(1) Then
                    Dim all = Tc.Box.Text
                    Dim c = 1
                    For i = spans(r - 1)(0) To pos - 1
                        If all(i) = ControlChars.Tab Then c += 1
                    Next
                    Return (r, Math.Min(c, ColCount))
                End If
            Next
            Return (0, 0)
        End Function

        ''' <summary>The cells touched by the selection (with an empty selection, the cell at the input position when asked).</summary>
        Friend Function SelectedCells(includeCaretCell As Boolean) As List(Of TableCell)
            Dim res As New List(Of TableCell)
            Dim ranges = Tc.Selection.Ranges()
            For r = 1 To RowCount
                For c = 1 To ColCount
                    Dim sp = CellSpan(r, c)
                    For Each rg In ranges
                        Dim hit = If(rg(1) = 0, includeCaretCell AndAlso rg(0) >= sp(0) AndAlso rg(0) <= sp(0) + sp(1),
                                     rg(0) < sp(0) + sp(1) + 1 AndAlso sp(0) < rg(0) + rg(1))
                        If hit Then res.Add(New TableCell(Me, r, c)) : Exit For
                    Next
                Next
            Next
            Return res
        End Function

        ''' <summary>Lays the columns out on equal tab stops across the page's text width.</summary>
        Friend Sub SetTabStops()
            If ColCount < 2 Then Return
            Dim widthPx = (Tc.PageWidthMm - Tc.MarginsMm(2) - Tc.MarginsMm(3)) / 25.4F * 96
            Dim stops = Enumerable.Range(1, ColCount - 1).Select(Function(k) CInt(widthPx * k / ColCount)).ToArray()
            Dim s = Tc.Box.SelectionStart, l = Tc.Box.SelectionLength
            Try
                Tc.Box.Select(Start, Math.Max(0, TextLength - 1))
                Tc.Box.SelectionTabs = stops
            Catch ex As NotImplementedException
            End Try
            Tc.Box.Select(s, l)
        End Sub

        Friend Sub SetCellText(row As Integer, col As Integer, value As String)
            Dim sp = CellSpan(row, col)
            ' Line breaks and tabs in the value become spaces in this stub, because here a cell is
            ' one stretch of text between tabs in a single paragraph; in TX Text Control a table
            ' cell can hold several paragraphs of its own.
            Dim clean = If(value, "").Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ").Replace(vbTab, " ")
            Tc.ReplaceRange(sp(0), sp(1), clean, Me)
            Dim back = Formats(row - 1)(col - 1).BackColor
            If clean.Length > 0 AndAlso back <> Color.White AndAlso back.A > 0 Then Tc.Shade(sp(0), clean.Length, back)
        End Sub

        Public ReadOnly Property CanMergeCells As Boolean
            Get
                Return SelectedCells(False).Count > 1
            End Get
        End Property

        Public ReadOnly Property CanSplitCells As Boolean
            Get
                Return SelectedCells(True).Any(Function(c) Merged(c.Row - 1)(c.Column - 1))
            End Get
        End Property

        Public ReadOnly Property CanSplit As Boolean
            Get
                Return RowCount > 1
            End Get
        End Property

        ''' <summary>Merges the selected cells: their text goes into the first one, the others become part of it.</summary>
        Public Function MergeCells() As Boolean
            Dim cells = SelectedCells(False)
            If cells.Count < 2 Then Return False
            Dim first = cells(0)
            Dim joined = String.Join(" ", cells.Select(Function(c) c.Text).Where(Function(t) t.Trim() <> ""))
            For Each c In cells.Skip(1).Reverse()
                SetCellText(c.Row, c.Column, "")
                Merged(c.Row - 1)(c.Column - 1) = True
            Next
            SetCellText(first.Row, first.Column, joined)
            Tc.Selection.Clear()
            Tc.Select(CellSpan(first.Row, first.Column)(0), 0)
            Return True
        End Function

        ''' <summary>Splits merged cells back into separate (empty) cells.</summary>
        Public Function SplitCells() As Boolean
            Dim any = False
            For Each c In SelectedCells(True)
                If Merged(c.Row - 1)(c.Column - 1) Then Merged(c.Row - 1)(c.Column - 1) = False : any = True
                For k = c.Column + 1 To ColCount
                    If Not Merged(c.Row - 1)(k - 1) Then Exit For
                    Merged(c.Row - 1)(k - 1) = False
                    any = True
                Next
            Next
            Tc.NotifyFormatChanged()
            Return any
        End Function

        ''' <summary>Splits the table above (Before) or below (After) the row at the input position, with an empty paragraph between the parts.</summary>
        Public Function Split(position As TableAddPosition) As Boolean
            Dim cur = CellAt(Tc.Box.SelectionStart).Row
            If cur = 0 Then Return False
            Dim keep = If(position = TableAddPosition.Before, cur - 1, cur)
            Dim spans = RowSpans()
            If keep <= 0 OrElse keep >= RowCount Then
                Dim at = If(keep <= 0, Start, spans(spans.Count - 1)(1) + 1)
                Tc.ReplaceRange(at, 0, vbLf, If(keep <= 0, Nothing, Me))
                If keep <= 0 Then Start = at + 1
                Return True
            End If
            Dim cut = spans(keep)(0)
            Tc.ReplaceRange(cut, 0, vbLf, Me)
            Dim second As New Table(Tc, Id, RowCount - keep, ColCount) With {.Start = cut + 1}
            second.Formats = Formats.Skip(keep).ToList()
            second.Merged = Merged.Skip(keep).ToList()
            Formats = Formats.Take(keep).ToList()
            Merged = Merged.Take(keep).ToList()
            RowCount = keep
            Tc.Anchors.Add(second)
            Return True
        End Function

        Public Sub [Select]()
            Tc.Select(Start, TextLength)
        End Sub
    End Class

    ''' <summary>Cell format: background colour, border widths and text distances (twips).</summary>
    Public Class TableCellFormat
        Private ReadOnly _targets As List(Of TableCellFormat)
        Private _back As Color = Color.White
        Private _w As Integer() = {15, 15, 15, 15, 0, 0}
        Friend Cell As TableCell

        Public Sub New()
        End Sub

        Friend Sub New(targets As List(Of TableCellFormat))
            _targets = targets
        End Sub

        Private Function GetW(i As Integer) As Integer
            Return If(_targets IsNot Nothing AndAlso _targets.Count > 0, _targets(0).GetW(i), _w(i))
        End Function

        Private Sub SetW(i As Integer, v As Integer)
            If _targets IsNot Nothing Then
                For Each t In _targets
                    t.SetW(i, v)
                Next
            Else
                _w(i) = v
            End If
        End Sub

        Public Property BackColor As Color
            Get
                Return If(_targets IsNot Nothing AndAlso _targets.Count > 0, _targets(0).BackColor, _back)
            End Get
            Set(value As Color)
                If value.A = 0 AndAlso value.ToArgb() <> 0 Then value = Color.FromArgb(255, value)
                If _targets IsNot Nothing Then
                    For Each t In _targets
                        t.BackColor = value
                    Next
                Else
                    _back = value
                    If Cell IsNot Nothing Then Cell.ShowBackColor()
                End If
            End Set
        End Property

        Public Property TopBorderWidth As Integer
            Get
                Return GetW(0)
            End Get
            Set(value As Integer)
                SetW(0, value)
            End Set
        End Property

        Public Property BottomBorderWidth As Integer
            Get
                Return GetW(1)
            End Get
            Set(value As Integer)
                SetW(1, value)
            End Set
        End Property

        Public Property LeftBorderWidth As Integer
            Get
                Return GetW(2)
            End Get
            Set(value As Integer)
                SetW(2, value)
            End Set
        End Property

        Public Property RightBorderWidth As Integer
            Get
                Return GetW(3)
            End Get
            Set(value As Integer)
                SetW(3, value)
            End Set
        End Property

        Public Property TopTextDistance As Integer
            Get
                Return GetW(4)
            End Get
            Set(value As Integer)
                SetW(4, value)
            End Set
        End Property

        Public Property BottomTextDistance As Integer
            Get
                Return GetW(5)
            End Get
            Set(value As Integer)
                SetW(5, value)
            End Set
        End Property
    End Class

    Public Class TableCell
        Private ReadOnly _t As Table
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Friend Sub New(t As Table, row As Integer, col As Integer)
            _t = t
            Me.Row = row
            Column = col
        End Sub

        Public ReadOnly Property CellFormat As TableCellFormat
            Get
                Dim f = _t.Formats(Row - 1)(Column - 1)
                f.Cell = Me
                Return f
            End Get
        End Property

        ''' <summary>Text position (0-based) of the cell's first character.</summary>
        Public ReadOnly Property Start As Integer
            Get
                ' This stub gives a 0-based text position, the same numbering as the selection
                ' start; TX Text Control counts TableCell.Start from 1, so code that mixes the two
                ' numberings gets positions one apart.
                Return _t.CellSpan(Row, Column)(0)
            End Get
        End Property

        Public Property Text As String
            Get
                Dim sp = _t.CellSpan(Row, Column)
                Return _t.Tc.Box.Text.Substring(sp(0), sp(1))
            End Get
            Set(value As String)
                _t.SetCellText(Row, Column, value)
            End Set
        End Property

        Friend Sub ShowBackColor()
            Dim sp = _t.CellSpan(Row, Column)
            If sp(1) = 0 Then Return
            _t.Tc.Shade(sp(0), sp(1), CellFormat.BackColor)
            _t.Tc.NotifyFormatChanged()
        End Sub

        ''' <summary>Selects the cell's text and its end mark (the tab or paragraph end after it).</summary>
        Public Sub [Select]()
            Dim sp = _t.CellSpan(Row, Column)
            _t.Tc.Select(sp(0), Math.Min(sp(1) + 1, _t.Tc.Box.TextLength - sp(0)))
        End Sub
    End Class

    Public Class TableCellCollection
        Private ReadOnly _t As Table
        Friend Sub New(t As Table)
            _t = t
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As TableCell
            Get
                _t.CellSpan(row, column)
                Return New TableCell(_t, row, column)
            End Get
        End Property

        Public Function GetItem() As TableCell
            Dim rc = _t.CellAt(_t.Tc.Box.SelectionStart)
            Return If(rc.Row = 0, Nothing, New TableCell(_t, rc.Row, rc.Col))
        End Function

        Public ReadOnly Property CanRemove As Boolean
            Get
                Return GetItem() IsNot Nothing AndAlso _t.ColCount > 1
            End Get
        End Property

        ''' <summary>Deletes the cell at the input position; the cells on its right move left and an empty cell closes the row.</summary>
        Public Function Remove() As Boolean
            Dim cell = GetItem()
            If cell Is Nothing OrElse _t.ColCount < 2 Then Return False
            Dim r = cell.Row, c = cell.Column
            Dim sp = _t.CellSpan(r, c)
            Dim rowEnd = _t.RowSpans()(r - 1)(1)
            If c < _t.ColCount Then
                _t.Tc.ReplaceRange(rowEnd, 0, vbTab, _t)
                _t.Tc.ReplaceRange(sp(0), sp(1) + 1, "", _t)
            Else
                _t.Tc.ReplaceRange(sp(0), sp(1), "", _t)
            End If
            _t.Formats(r - 1).RemoveAt(c - 1) : _t.Formats(r - 1).Add(New TableCellFormat())
            _t.Merged(r - 1).RemoveAt(c - 1) : _t.Merged(r - 1).Add(False)
            Return True
        End Function
    End Class

    Public Class TableRow
        Private ReadOnly _t As Table
        Public ReadOnly Property Row As Integer
        Friend Sub New(t As Table, r As Integer)
            _t = t
            Row = r
        End Sub

        ''' <summary>The format of all the row's cells: reading gives the first cell's, setting changes every cell.</summary>
        Public ReadOnly Property CellFormat As TableCellFormat
            Get
                Return New TableCellFormat(Enumerable.Range(1, _t.ColCount).Select(Function(c) _t.Cells(Row, c).CellFormat).ToList())
            End Get
        End Property

        ''' <summary>Selects the row with its paragraph end.</summary>
        Public Sub [Select]()
            Dim sp = _t.RowSpans()(Row - 1)
            _t.Tc.Select(sp(0), Math.Min(sp(1) + 1, _t.Tc.Box.TextLength) - sp(0))
        End Sub
    End Class

    Public Class TableRowCollection
        Private ReadOnly _t As Table
        Friend Sub New(t As Table)
            _t = t
        End Sub

        Default Public ReadOnly Property Item(row As Integer) As TableRow
            Get
                If row < 1 OrElse row > _t.RowCount Then Throw New ArgumentOutOfRangeException(NameOf(row))
                Return New TableRow(_t, row)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _t.RowCount
            End Get
        End Property

        Public Function GetItem() As TableRow
            Dim rc = _t.CellAt(_t.Tc.Box.SelectionStart)
            Return If(rc.Row = 0, Nothing, New TableRow(_t, rc.Row))
        End Function

        Public ReadOnly Property CanAdd As Boolean
            Get
                Return GetItem() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanRemove As Boolean
            Get
                Return GetItem() IsNot Nothing
            End Get
        End Property

        ''' <summary>Adds empty rows above (Before) or below (After, Below) the row at the input position.</summary>
        Public Function Add(position As TableAddPosition, count As Integer) As Boolean
            Dim cur = GetItem()
            If cur Is Nothing OrElse count < 1 Then Return False
            Dim sp = _t.RowSpans()(cur.Row - 1)
            Dim at = If(position = TableAddPosition.Before, sp(0), Math.Min(sp(1) + 1, _t.Tc.Box.TextLength))
            Dim text = String.Concat(Enumerable.Repeat(New String(ControlChars.Tab, _t.ColCount - 1) & vbLf, count))
            If at = _t.Tc.Box.TextLength AndAlso (at = 0 OrElse _t.Tc.Box.Text(at - 1) <> vbLf) Then text = vbLf & text.Substring(0, text.Length - 1)
            _t.Tc.ReplaceRange(at, 0, text, _t)
            Dim idx = If(position = TableAddPosition.Before, cur.Row - 1, cur.Row)
            For k = 1 To count
                _t.Formats.Insert(idx, _t.NewFormatRow())
                _t.Merged.Insert(idx, Enumerable.Repeat(False, _t.ColCount).ToList())
            Next
            _t.RowCount += count
            _t.SetTabStops()
            _t.Tc.Select(at, 0)
            Return True
        End Function

        ''' <summary>Deletes the row at the input position (the whole table when it is the last row).</summary>
        Public Function Remove() As Boolean
            Dim cur = GetItem()
            If cur Is Nothing Then Return False
            If _t.RowCount = 1 Then
                _t.Tc.Select(_t.Start, 0)
                Return _t.Tc.Tables.Remove()
            End If
            Dim sp = _t.RowSpans()(cur.Row - 1)
            _t.Tc.ReplaceRange(sp(0), Math.Min(sp(1) + 1, _t.Tc.Box.TextLength) - sp(0), "", _t)
            _t.Formats.RemoveAt(cur.Row - 1)
            _t.Merged.RemoveAt(cur.Row - 1)
            _t.RowCount -= 1
            Return True
        End Function
    End Class

    Public Class TableColumn
        Private ReadOnly _t As Table
        Public ReadOnly Property Column As Integer
        Friend Sub New(t As Table, c As Integer)
            _t = t
            Column = c
        End Sub

        ''' <summary>The format of all the column's cells: reading gives the first cell's, setting changes every cell.</summary>
        Public ReadOnly Property CellFormat As TableCellFormat
            Get
                Dim targets = Enumerable.Range(1, _t.RowCount).Select(Function(r) _t.Cells(r, Column).CellFormat).ToList()
                Return New TableCellFormat(targets)
            End Get
        End Property

        ''' <summary>Selects every cell of the column; the formatting set on the selection then applies to all of them.</summary>
        Public Sub [Select]()
            Dim ranges As New List(Of Integer())
            For r = 1 To _t.RowCount
                Dim sp = _t.CellSpan(r, Column)
                ranges.Add(New Integer() {sp(0), sp(1) + 1})
            Next
            _t.Tc.Selection.SetRanges(ranges)
        End Sub
    End Class

    Public Class TableColumnCollection
        Implements IEnumerable(Of TableColumn)

        Private ReadOnly _t As Table
        Friend Sub New(t As Table)
            _t = t
        End Sub

        Default Public ReadOnly Property Item(column As Integer) As TableColumn
            Get
                If column < 1 OrElse column > _t.ColCount Then Throw New ArgumentOutOfRangeException(NameOf(column))
                Return New TableColumn(_t, column)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _t.ColCount
            End Get
        End Property

        Public Function GetItem() As TableColumn
            Dim rc = _t.CellAt(_t.Tc.Box.SelectionStart)
            Return If(rc.Row = 0, Nothing, New TableColumn(_t, rc.Col))
        End Function

        Public ReadOnly Property CanAdd As Boolean
            Get
                Return GetItem() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanRemove As Boolean
            Get
                Return GetItem() IsNot Nothing
            End Get
        End Property

        ''' <summary>Adds an empty column on the left (Before) or right of the column at the input position.</summary>
        Public Function Add(position As TableAddPosition) As Boolean
            Dim cur = GetItem()
            If cur Is Nothing Then Return False
            Dim c = cur.Column
            For r = _t.RowCount To 1 Step -1
                Dim sp = _t.CellSpan(r, c)
                _t.Tc.ReplaceRange(If(position = TableAddPosition.Before, sp(0), sp(0) + sp(1)), 0, vbTab, _t)
                Dim idx = If(position = TableAddPosition.Before, c - 1, c)
                _t.Formats(r - 1).Insert(idx, New TableCellFormat())
                _t.Merged(r - 1).Insert(idx, False)
            Next
            _t.ColCount += 1
            _t.SetTabStops()
            Return True
        End Function

        ''' <summary>Deletes the column at the input position (the whole table when it is the last column).</summary>
        Public Function Remove() As Boolean
            Dim cur = GetItem()
            If cur Is Nothing Then Return False
            If _t.ColCount = 1 Then
                _t.Tc.Select(_t.Start, 0)
                Return _t.Tc.Tables.Remove()
            End If
            Dim c = cur.Column
            For r = _t.RowCount To 1 Step -1
                Dim sp = _t.CellSpan(r, c)
                If c < _t.ColCount Then
                    _t.Tc.ReplaceRange(sp(0), sp(1) + 1, "", _t)
                Else
                    _t.Tc.ReplaceRange(sp(0) - 1, sp(1) + 1, "", _t)
                End If
                _t.Formats(r - 1).RemoveAt(c - 1)
                _t.Merged(r - 1).RemoveAt(c - 1)
            Next
            _t.ColCount -= 1
            _t.SetTabStops()
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TableColumn) Implements IEnumerable(Of TableColumn).GetEnumerator
            Return Enumerable.Range(1, _t.ColCount).Select(Function(c) New TableColumn(_t, c)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
