' Stand-in for TX Text Control's TextControl (commercial Windows word processor control). It wraps
' a RichTextBox: the text, character and paragraph formatting live in the RichTextBox; tables,
' images and text frames are objects anchored at text positions that follow every edit; page size
' and margins, headers and footers are kept here for printing, print preview and PDF export; RTF
' files keep the images and the header and footer. Mono's RichTextBox keeps no text background
' colour, so each character's is kept here and drawn under the (transparent) box.
' Only the members called by 010_NorbeRix exist.
Imports System.IO

Namespace TXTextControl

    Public Class TextControl
        Inherits Control

        Friend ReadOnly Box As New TransparentRichTextBox With {.Dock = DockStyle.Fill, .HideSelection = False, .AcceptsTab = True, .WordWrap = True, .DetectUrls = False}
        Friend ReadOnly Anchors As New List(Of Anchor)
        ''' <summary>The background colour of each character of the box's text (Color.Empty: none).</summary>
        Private ReadOnly _shades As New List(Of Color)
        Private _lastText As String = ""
        Private _internal As Integer
        Private _unit As MeasuringUnit = MeasuringUnit.Twips
        Friend PageWidthMm As Single = 210, PageHeightMm As Single = 297
        Friend MarginsMm As Single() = {20, 20, 20, 20}
        Friend Landscape As Boolean
        Private _buttonBar As ButtonBar, _rulerBar As RulerBar, _vRulerBar As RulerBar, _statusBar As StatusBar

        Public Event Changed As EventHandler
        Public Event InputPositionChanged As EventHandler
        Public Event ImageClicked As EventHandler(Of ImageEventArgs)
        Public Event ImageDeleted As EventHandler(Of ImageEventArgs)
        Public Event ImageRightClicked As EventHandler(Of ImageEventArgs)
        Public Event TextFrameRightClicked As EventHandler(Of TextFrameEventArgs)

        Public ReadOnly Property Selection As Selection
        Public ReadOnly Property Tables As TableCollection
        Public ReadOnly Property Images As ImageCollection
        Public ReadOnly Property TextFrames As TextFrameCollection
        Public ReadOnly Property Frames As FrameCollection
        Public ReadOnly Property Sections As SectionCollection
        Public ReadOnly Property PageSize As PageSize
        Public ReadOnly Property PageMargins As PageMargins
        Public ReadOnly Property ParagraphFormat As ParagraphFormat
        Public ReadOnly Property TextChars As TextCharCollection
        Public ReadOnly Property Lines As LineCollection

        Public Property AllowUndo As Boolean = True
        Public Property FormattingPrinter As String = ""
        Public Property UserNames As String()
        Public Property InsertionMode As InsertionMode = InsertionMode.Insert
        Public Property ViewMode As ViewMode = ViewMode.PageView
        Public Property TextFrameMarkerLines As Boolean

        Public Sub New()
            Selection = New Selection(Me)
            Tables = New TableCollection(Me)
            Images = New ImageCollection(Me)
            TextFrames = New TextFrameCollection(Me)
            Frames = New FrameCollection(Me)
            Sections = New SectionCollection(Me)
            PageSize = New PageSize(Me)
            PageMargins = New PageMargins(Me)
            ParagraphFormat = New ParagraphFormat(Me)
            TextChars = New TextCharCollection(Me)
            Lines = New LineCollection(Me)
            BackColor = SystemColors.Window
            Box.Owner = Me
            Box.AllowDrop = True
            Controls.Add(Box)
            AddHandler Box.TextChanged, AddressOf Box_TextChanged
            AddHandler Box.SelectionChanged, Sub() OnInputPositionChanged()
            AddHandler Box.Click, Sub(s, e) OnClick(e)
            AddHandler Box.MouseUp, AddressOf Box_MouseUp
            AddHandler Box.GotFocus, Sub(s, e) OnGotFocus(e)
            AddHandler Box.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler Box.DragEnter, Sub(s, e) OnDragEnter(e)
            AddHandler Box.DragOver, Sub(s, e) OnDragOver(e)
            AddHandler Box.DragDrop, Sub(s, e) OnDragDrop(e)
        End Sub

#Region "Bars"
        Public Property ButtonBar As ButtonBar
            Get
                Return _buttonBar
            End Get
            Set(value As ButtonBar)
                _buttonBar = value
                If value IsNot Nothing Then value.Attach(Me)
            End Set
        End Property

        Public Property RulerBar As RulerBar
            Get
                Return _rulerBar
            End Get
            Set(value As RulerBar)
                _rulerBar = value
                If value IsNot Nothing Then value.Attach(Me)
            End Set
        End Property

        Public Property VerticalRulerBar As RulerBar
            Get
                Return _vRulerBar
            End Get
            Set(value As RulerBar)
                _vRulerBar = value
                If value IsNot Nothing Then value.Attach(Me)
            End Set
        End Property

        Public Property StatusBar As StatusBar
            Get
                Return _statusBar
            End Get
            Set(value As StatusBar)
                _statusBar = value
                If value IsNot Nothing Then value.Attach(Me)
            End Set
        End Property
#End Region

#Region "Text and edits"
        ''' <summary>The selection's font, or Nothing when it mixes fonts (the RichTextBox can fail while it lays out).</summary>
        Friend Function SelectionFont() As Font
            Try
                Return Box.SelectionFont
            Catch ex As NullReferenceException
                Return Nothing
            End Try
        End Function

        Public Overrides Property Text As String
            Get
                If Box Is Nothing Then Return ""
                Return Box.Text
            End Get
            Set(value As String)
                ResetContents()
                Box.Text = If(value, "").Replace(vbCrLf, vbLf)
            End Set
        End Property

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            Box.Font = Font
        End Sub

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            MyBase.OnBackColorChanged(e)
            Box.Invalidate()
        End Sub

        ''' <summary>Paints the page under the transparent box: its colour, then the text background colours, one rectangle for each
        ''' run of a colour on a line of the box.</summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            Dim all = Box.Text
            Dim last = Math.Min(_shades.Count, Box.GetCharIndexFromPosition(New Point(Box.ClientSize.Width, Box.ClientSize.Height)) + 1)
            Dim i = Box.GetCharIndexFromPosition(Point.Empty)
            While i < last
                Dim c = _shades(i), lineEnd = Box.GetFirstCharIndexFromLine(Box.GetLineFromCharIndex(i) + 1)
                If lineEnd <= i Then lineEnd = all.Length
                Dim j = i + 1
                While j < Math.Min(last, lineEnd) AndAlso _shades(j) = c
                    j += 1
                End While
                If Not c.IsEmpty Then
                    Dim p = Box.GetPositionFromCharIndex(i)
                    Dim x = If(j < lineEnd, Box.GetPositionFromCharIndex(j).X, Box.GetPositionFromCharIndex(j - 1).X + If(all(j - 1) = vbLf, 0, TextRenderer.MeasureText(all(j - 1), Box.Font).Width))
                    Dim y = If(lineEnd < all.Length, Box.GetPositionFromCharIndex(lineEnd).Y, p.Y + Box.Font.Height)
                    Using b As New SolidBrush(c)
                        e.Graphics.FillRectangle(b, p.X, p.Y, x - p.X, y - p.Y)
                    End Using
                End If
                i = j
            End While
        End Sub

        ''' <summary>The background colour of the character at a text position (Color.Empty: none).</summary>
        Friend Function ShadeAt(i As Integer) As Color
            Return If(i >= 0 AndAlso i < _shades.Count, _shades(i), Color.Empty)
        End Function

        ''' <summary>Gives a range of text a background colour (a transparent one removes it).</summary>
        Friend Sub Shade(start As Integer, length As Integer, c As Color)
            For i = Math.Max(0, start) To Math.Min(start + length, _shades.Count) - 1
                _shades(i) = If(c.A = 0, Color.Empty, c)
            Next
            Box.Invalidate()
        End Sub

        ''' <summary>Keeps the background colours in step with an edit at p: the replaced characters' colours go, the new characters take
        ''' the colour of the one before them.</summary>
        Private Sub MoveShades(p As Integer, oldLength As Integer, newLength As Integer)
            p = Math.Min(p, _shades.Count)
            _shades.RemoveRange(p, Math.Min(oldLength, _shades.Count - p))
            _shades.InsertRange(p, Enumerable.Repeat(If(p > 0, _shades(p - 1), Color.Empty), newLength))
        End Sub

        Protected Overrides Sub OnContextMenuStripChanged(e As EventArgs)
            MyBase.OnContextMenuStripChanged(e)
            Box.ContextMenuStrip = ContextMenuStrip
            ' Over an image or a text frame the object's own menu opens (ImageRightClicked, TextFrameRightClicked) instead.
            If ContextMenuStrip IsNot Nothing Then AddHandler ContextMenuStrip.Opening, Sub(o, ev) ev.Cancel = FrameAt(Box.PointToClient(Cursor.Position)) IsNot Nothing
        End Sub

        ''' <summary>Replaces a range of text by code. Objects anchored after the range move with it; the owner (a table being edited) keeps its start.</summary>
        Friend Sub ReplaceRange(start As Integer, length As Integer, newText As String, Optional owner As Anchor = Nothing)
            newText = If(newText, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            _internal += 1
            Try
                Box.Select(start, length)
                Box.SelectedText = newText
            Finally
                _internal -= 1
            End Try
            Dim delta = newText.Length - length
            MoveShades(start, length, newText.Length)
            For Each a In Anchors.ToArray()
                If a Is owner Then Continue For
                If a.Start >= start + length Then
                    a.Start += delta
                ElseIf a.Start >= start AndAlso a.Start < start + length AndAlso length > 0 AndAlso Not TypeOf a Is Table Then
                    Anchors.Remove(a)
                End If
            Next
            _lastText = Box.Text
            Box.Select(start + newText.Length, 0)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Edits typed by the user: the changed span is found by comparing with the previous text, and anchors after it move.</summary>
        Private Sub Box_TextChanged(sender As Object, e As EventArgs)
            If _internal > 0 Then Return
            Dim now = Box.Text
            Dim old = _lastText
            Dim p = 0
            Dim n = Math.Min(old.Length, now.Length)
            While p < n AndAlso old(p) = now(p)
                p += 1
            End While
            Dim s = 0
            While s < n - p AndAlso old(old.Length - 1 - s) = now(now.Length - 1 - s)
                s += 1
            End While
            Dim oldEnd = old.Length - s
            Dim delta = now.Length - old.Length
            MoveShades(p, oldEnd - p, now.Length - s - p)
            For Each a In Anchors.ToArray()
                If a.Start >= oldEnd Then
                    a.Start += delta
                ElseIf a.Start >= p AndAlso Not TypeOf a Is Table Then
                    Anchors.Remove(a)
                    If TypeOf a Is Image Then RaiseEvent ImageDeleted(Me, New ImageEventArgs(DirectCast(a, Image)))
                End If
            Next
            _lastText = now
            ' Mono measures text typed after a tab wrongly and so repaints too little of it: an edited table is repainted whole.
            If Tables.All().Any(Function(t) p >= t.Start AndAlso p <= t.Start + t.TextLength) Then Box.Invalidate()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Sub SuspendTracking()
            _internal += 1
        End Sub

        Friend Sub ResumeTracking()
            _internal -= 1
            If _internal = 0 Then _lastText = Box.Text
        End Sub

        ''' <summary>True while the control changes its own text or selection (no events then).</summary>
        Friend ReadOnly Property Busy As Boolean
            Get
                Return _internal > 0
            End Get
        End Property

        Friend Sub NotifyFormatChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Private Sub OnInputPositionChanged()
            If _internal > 0 Then Return
            RaiseEvent InputPositionChanged(Me, EventArgs.Empty)
            If _statusBar IsNot Nothing Then _statusBar.Invalidate()
            If _buttonBar IsNot Nothing Then _buttonBar.UpdateState()
        End Sub

        ''' <summary>A right-click selects the image or text frame under the mouse; other clicks find it at the input position.</summary>
        Private Sub Box_MouseUp(sender As Object, e As MouseEventArgs)
            Dim obj = If(e.Button = MouseButtons.Right, FrameAt(e.Location), Frames.GetItem())
            If obj IsNot Nothing AndAlso e.Button = MouseButtons.Right Then Box.Select(obj.Start, obj.Length)
            Dim img = TryCast(obj, Image)
            If img IsNot Nothing Then
                If e.Button = MouseButtons.Right Then RaiseEvent ImageRightClicked(Me, New ImageEventArgs(img)) Else RaiseEvent ImageClicked(Me, New ImageEventArgs(img))
            ElseIf TypeOf obj Is TextFrame AndAlso e.Button = MouseButtons.Right Then
                RaiseEvent TextFrameRightClicked(Me, New TextFrameEventArgs(DirectCast(obj, TextFrame)))
            End If
        End Sub

        ''' <summary>The image or text frame drawn at a point of the box, or Nothing.</summary>
        Friend Function FrameAt(pt As Point) As FrameBase
            For Each f In Anchors.OfType(Of FrameBase)()
                If f.Start >= Box.TextLength Then Continue For
                Dim bmp = f.Render()
                If New Rectangle(Box.GetPositionFromCharIndex(f.Start), New Size(CInt(bmp.Width * Box.ZoomFactor), CInt(bmp.Height * Box.ZoomFactor))).Contains(pt) Then Return f
            Next
            Return Nothing
        End Function

        Public Sub ResetContents()
            _internal += 1
            Try
                Box.Clear()
            Finally
                _internal -= 1
            End Try
            Anchors.Clear()
            _shades.Clear()
            Sections.GetItem().HeadersAndFooters.Clear()
            _lastText = ""
            Box.ClearUndo()
        End Sub

        ''' <summary>Deletes the selected text.</summary>
        Public Sub Clear()
            If Box.SelectionLength > 0 Then ReplaceRange(Box.SelectionStart, Box.SelectionLength, "")
        End Sub

        Public Sub ClearUndo()
            Box.ClearUndo()
        End Sub

        Public Sub Undo()
            Box.Undo()
        End Sub

        Public Sub Redo()
            Box.Redo()
        End Sub

        Public Sub Cut()
            Box.Cut()
        End Sub

        Public Sub Copy()
            Box.Copy()
        End Sub

        ''' <summary>Inserts the clipboard text at the input position.</summary>
        Public Sub Paste()
            Dim t As String = Nothing
            Try
                If Clipboard.ContainsText() Then t = Clipboard.GetText()
            Catch
            End Try
            If t IsNot Nothing Then
                Selection.Text = t
            Else
                Box.Paste()
            End If
        End Sub

        Public Sub SelectAll()
            Box.SelectAll()
        End Sub

        Public Overloads Sub [Select](start As Integer, length As Integer)
            Selection.Clear()
            Box.Select(Math.Max(0, Math.Min(start, Box.TextLength)), Math.Max(0, length))
        End Sub

        Public ReadOnly Property CanCopy As Boolean
            Get
                Return Box.SelectionLength > 0
            End Get
        End Property

        Public ReadOnly Property CanPaste As Boolean
            Get
                Try
                    Return Clipboard.ContainsText() OrElse Clipboard.ContainsImage()
                Catch
                    Return False
                End Try
            End Get
        End Property

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return Box.CanUndo
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return Box.CanRedo
            End Get
        End Property

        Public ReadOnly Property UndoActionName As String
            Get
                Return If(Box.CanUndo, Box.UndoActionName, "")
            End Get
        End Property

        Public ReadOnly Property RedoActionName As String
            Get
                Return If(Box.CanRedo, Box.RedoActionName, "")
            End Get
        End Property

        ''' <summary>Finds text from a start position; selects it and returns its index, or -1.</summary>
        Public Function Find(text As String, start As Integer, options As FindOptions) As Integer
            If String.IsNullOrEmpty(text) Then Return -1
            Dim cmp = If((options And FindOptions.MatchCase) <> 0, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim all = Box.Text
            Dim i As Integer
            If (options And FindOptions.Reverse) <> 0 Then
                i = all.LastIndexOf(text, Math.Min(Math.Max(start, 0), Math.Max(all.Length - 1, 0)), cmp)
            Else
                i = If(start > all.Length, -1, all.IndexOf(text, Math.Max(0, start), cmp))
            End If
            If i >= 0 Then Box.Select(i, text.Length)
            Return i
        End Function

        ''' <summary>Shows the find dialog.</summary>
        Public Function Find() As Boolean
            Using f As New FindReplaceForm(Me, False)
                f.ShowDialog(Me)
            End Using
            Return True
        End Function

        ''' <summary>Shows the find and replace dialog.</summary>
        Public Function Replace() As Boolean
            Using f As New FindReplaceForm(Me, True)
                f.ShowDialog(Me)
            End Using
            Return True
        End Function
#End Region

#Region "Units, view, positions"
        Public Property PageUnit As MeasuringUnit
            Get
                Return _unit
            End Get
            Set(value As MeasuringUnit)
                _unit = value
            End Set
        End Property

        Friend Function ToMm(v As Single) As Single
            Select Case _unit
                Case MeasuringUnit.Millimeter : Return v
                Case MeasuringUnit.Centimeter : Return v * 10
                Case MeasuringUnit.Inch : Return v * 25.4F
                Case Else : Return v / 1440.0F * 25.4F
            End Select
        End Function

        Friend Function FromMm(v As Single) As Single
            Select Case _unit
                Case MeasuringUnit.Millimeter : Return v
                Case MeasuringUnit.Centimeter : Return v / 10
                Case MeasuringUnit.Inch : Return v / 25.4F
                Case Else : Return v / 25.4F * 1440.0F
            End Select
        End Function

        Public Property ZoomFactor As Integer
            Get
                Return CInt(Math.Round(Box.ZoomFactor * 100))
            End Get
            Set(value As Integer)
                Box.ZoomFactor = Math.Max(10, Math.Min(400, value)) / 100.0F
                If _statusBar IsNot Nothing Then _statusBar.Invalidate()
            End Set
        End Property

        ''' <summary>Vertical position of a character from the document's top, in pixels.</summary>
        Friend Function DocY(index As Integer) As Integer
            If Box.TextLength = 0 Then Return 0
            index = Math.Max(0, Math.Min(index, Box.TextLength - 1))
            Return Box.GetPositionFromCharIndex(index).Y - Box.GetPositionFromCharIndex(0).Y
        End Function

        ''' <summary>The top-left point of the visible part of the document, in twips.</summary>
        Public Property ScrollLocation As Point
            Get
                If Box.TextLength = 0 Then Return Point.Empty
                ' X is always 0 here and the setter uses only Y, whereas TX Text Control's
                ' ScrollLocation also carries the horizontal scroll position.
                Return New Point(0, -Box.GetPositionFromCharIndex(0).Y * 15)
            End Get
            Set(value As Point)
                If Box.TextLength = 0 Then Return
                Dim target = Math.Max(0, value.Y \ 15)
                Dim lo = 0, hi = Box.TextLength - 1
                While lo < hi
                    Dim mid = (lo + hi) \ 2
                    If DocY(mid) < target Then lo = mid + 1 Else hi = mid
                End While
                Dim s = Box.SelectionStart, l = Box.SelectionLength
                _internal += 1
                Try
                    Box.Select(Box.TextLength, 0)
                    Box.ScrollToCaret()
                    Box.Select(lo, 0)
                    Box.ScrollToCaret()
                    Box.Select(s, l)
                Finally
                    _internal -= 1
                End Try
            End Set
        End Property

        Public Property InputPosition As InputPosition
            Get
                Dim pos = Box.SelectionStart
                Dim all = Box.Text
                Dim page = 1
                For i = 0 To Math.Min(pos, all.Length) - 1
                    If all(i) = ControlChars.FormFeed Then page += 1
                Next
                Dim line = Box.GetLineFromCharIndex(pos)
                Dim col = pos - Box.GetFirstCharIndexFromLine(line)
                Dim pt = If(all.Length = 0, Point.Empty, Box.GetPositionFromCharIndex(Math.Min(pos, all.Length - 1)))
                Return New InputPosition(page, line + 1, col) With {.TextPosition = pos, .Location = New Point(pt.X * 15, DocY(pos) * 15)}
            End Get
            Set(value As InputPosition)
                Dim pos As Integer
                If value.TextPosition >= 0 Then
                    pos = value.TextPosition
                Else
                    Dim all = Box.Text
                    Dim p = 1
                    pos = 0
                    While p < value.Page AndAlso pos < all.Length
                        If all(pos) = ControlChars.FormFeed Then p += 1
                        pos += 1
                    End While
                    Dim firstLine = Box.GetLineFromCharIndex(pos)
                    Dim lineStart = Box.GetFirstCharIndexFromLine(Math.Min(firstLine + Math.Max(0, value.Line - 1), Math.Max(0, Box.Lines.Length - 1)))
                    If lineStart >= 0 Then pos = lineStart
                    pos += value.Column
                End If
                [Select](pos, 0)
            End Set
        End Property

        ''' <summary>Number of pages: one more than the page breaks in the text, or more where the text overflows a page.</summary>
        Public ReadOnly Property Pages As Integer
            Get
                Return Math.Max(1, DocumentPrinter.CountPages(Me))
            End Get
        End Property

        Public Function GetPages() As Page()
            Dim n = Pages
            Dim arr(n) As Page
            For i = 1 To n
                arr(i) = New Page(i)
            Next
            Return arr
        End Function
#End Region

#Region "Load and save"
        Private Shared Function FilterFor(types As StreamType, ByRef map As List(Of StreamType)) As String
            map = New List(Of StreamType)
            Dim parts As New List(Of String)
            If (types And StreamType.RichTextFormat) <> 0 Then parts.Add("Rich Text Format (*.rtf)|*.rtf") : map.Add(StreamType.RichTextFormat)
            If (types And StreamType.HTMLFormat) <> 0 Then parts.Add("HTML (*.htm;*.html)|*.htm;*.html") : map.Add(StreamType.HTMLFormat)
            If (types And (StreamType.PlainText Or StreamType.PlainAnsiText)) <> 0 Then parts.Add("Testo (*.txt)|*.txt") : map.Add(If((types And StreamType.PlainText) <> 0, StreamType.PlainText, StreamType.PlainAnsiText))
            If (types And StreamType.AdobePDF) <> 0 Then parts.Add("Adobe PDF (*.pdf)|*.pdf") : map.Add(StreamType.AdobePDF)
            Return String.Join("|", parts)
        End Function

        ''' <summary>Asks for a file of one of the given types and loads it; fills the settings (LoadedFile "" on cancel).</summary>
        Public Overloads Sub Load(types As StreamType, settings As LoadSettings)
            Dim map As List(Of StreamType) = Nothing
            Using dlg As New OpenFileDialog With {.Filter = FilterFor(types, map)}
                settings.LoadedFile = ""
                If dlg.ShowDialog() <> DialogResult.OK Then Return
                Load(dlg.FileName, map(Math.Max(0, dlg.FilterIndex - 1)), settings)
            End Using
        End Sub

        Public Overloads Sub Load(file As String, type As StreamType)
            Load(file, type, New LoadSettings)
        End Sub

        Public Overloads Sub Load(file As String, type As StreamType, settings As LoadSettings)
            Dim content = ReadDocument(file, type)
            ResetContents()
            Dim pictures As New List(Of Bitmap), colors As New List(Of Color)
            If type = StreamType.RichTextFormat Then content = MarkShading(TakeParts(content, pictures), colors)
            _internal += 1
            Try
                If type = StreamType.RichTextFormat Then Box.Rtf = content Else Box.Text = content
                TakeShades(colors)
            Finally
                _internal -= 1
            End Try
            _lastText = Box.Text
            For Each bmp In pictures
                Dim at = Box.Text.IndexOf(PictureMark)
                If at < 0 Then Exit For
                Dim img As New Image(bmp) With {.Tc = Me, .Length = 1}
                img.Place(at, True)
            Next
            Box.Select(0, 0)
            Box.ClearUndo()
            If settings IsNot Nothing Then
                settings.LoadedFile = file
                settings.LoadedStreamType = type
            End If
        End Sub

        ''' <summary>Reads a file as RTF source or as text (HTML is reduced to its text).</summary>
        Friend Shared Function ReadDocument(file As String, type As StreamType) As String
            Select Case type
                Case StreamType.AdobePDF
                    Throw New NotSupportedException("Il formato PDF non può essere caricato.")
                Case StreamType.RichTextFormat
                    Return IO.File.ReadAllText(file, System.Text.Encoding.Default)
                Case StreamType.HTMLFormat
                    ' TX Text Control loads HTML with its formatting, but here only the text of
                    ' the HTML is kept and loaded as plain text.
                    Return HtmlText.ToPlainText(IO.File.ReadAllText(file, System.Text.Encoding.UTF8))
                Case Else
                    Return IO.File.ReadAllText(file, System.Text.Encoding.Default).Replace(vbCrLf, vbLf)
            End Select
        End Function

        ''' <summary>Asks for a file name and type and saves; fills the settings (SavedFile "" on cancel).</summary>
        Public Overloads Sub Save(types As StreamType, settings As SaveSettings)
            Dim map As List(Of StreamType) = Nothing
            Using dlg As New SaveFileDialog With {.Filter = FilterFor(types, map)}
                settings.SavedFile = ""
                If dlg.ShowDialog() <> DialogResult.OK Then Return
                Save(dlg.FileName, map(Math.Max(0, dlg.FilterIndex - 1)), settings)
            End Using
        End Sub

        Public Overloads Sub Save(file As String, type As StreamType)
            Save(file, type, New SaveSettings)
        End Sub

        Public Overloads Sub Save(file As String, type As StreamType, settings As SaveSettings)
            Select Case type
                Case StreamType.RichTextFormat
                    IO.File.WriteAllText(file, DocumentRtf(), New System.Text.UTF8Encoding(False))
                Case StreamType.HTMLFormat
                    IO.File.WriteAllText(file, HtmlText.FromControl(Me), System.Text.Encoding.UTF8)
                Case StreamType.AdobePDF
                    DocumentPrinter.SavePdf(Me, file)
                Case StreamType.PlainText
                    IO.File.WriteAllText(file, Box.Text.Replace(vbLf, vbCrLf), System.Text.Encoding.UTF8)
                Case Else
                    IO.File.WriteAllText(file, Box.Text.Replace(vbLf, vbCrLf), System.Text.Encoding.Default)
            End Select
            If settings IsNot Nothing Then
                settings.SavedFile = file
                settings.SavedStreamType = type
            End If
        End Sub

        ''' <summary>The character that holds the place of a picture read from RTF until the picture is placed.</summary>
        Private Const PictureMark As Char = ChrW(&HE000)
        ''' <summary>The character (plus a colour table index) that marks where the text background changes in RTF read by the box.</summary>
        Private Const ShadeMark As Char = ChrW(&HE100)
        Private Shared ReadOnly PartStart As New System.Text.RegularExpressions.Regex("\{\\(header|footer|pict)[lrf]?(?![a-z])")
        Private Shared ReadOnly RtfToken As New System.Text.RegularExpressions.Regex("\\u(-?\d+) ?\??|\\'([0-9a-fA-F]{2})|\\([\\{}])|\\([a-z]+)-?\d* ?|[{}\r\n]")
        ''' <summary>An RTF control word (groups 1 and 2), text (group 3), another control symbol, a brace or a line end.</summary>
        Private Shared ReadOnly RtfPiece As New System.Text.RegularExpressions.Regex("\\([a-z]+)(-?\d+)? ?|(\\'[0-9a-fA-F]{2}|\\[\\{}]|[^\\{}\r\n]+)|\\[\s\S]|[{}\r\n]")

        ''' <summary>The document as RTF, written from the box's paragraphs and runs (Mono's RichTextBox.Rtf leaves some braces of the
        ''' text unescaped and writes neither the paragraphs' alignment nor the text background colours): each image as a \pict group
        ''' with its PNG data, the header and footer as {\header}/{\footer} groups.</summary>
        Private Function DocumentRtf() As String
            Dim fonts As New List(Of String) From {Font.Name}, colors As New List(Of Integer)
            Dim body As New System.Text.StringBuilder, last = "", paras = DocModel.Read(Me)
            For Each p In paras
                body.Append("\pard").Append(If(p.Align = HorizontalAlignment.Center, "\qc ", If(p.Align = HorizontalAlignment.Right, "\qr ", " ")))
                For Each r In p.Runs
                    If r.Image IsNot Nothing Then
                        Dim bmp = r.Image.Bitmap
                        Using ms As New MemoryStream
                            bmp.Save(ms, Imaging.ImageFormat.Png)
                            body.Append($"{{\pict\pngblip\picw{bmp.Width}\pich{bmp.Height}\picwgoal{bmp.Width * 15}\pichgoal{bmp.Height * 15} ")
                            body.Append(BitConverter.ToString(ms.ToArray()).Replace("-", "")).Append("}"c)
                        End Using
                        Continue For
                    End If
                    If Not fonts.Contains(r.Font.Name) Then fonts.Add(r.Font.Name)
                    For Each c In {r.Color, r.BackColor}.Where(Function(x) Not x.IsEmpty AndAlso Not colors.Contains(x.ToArgb()))
                        colors.Add(c.ToArgb())
                    Next
                    Dim props = $"\f{fonts.IndexOf(r.Font.Name)}\fs{CInt(r.Font.SizeInPoints * 2)}{If(r.Font.Bold, "\b", "\b0")}{If(r.Font.Italic, "\i", "\i0")}" &
                        $"{If(r.Font.Underline, "\ul", "\ul0")}{If(r.Font.Strikeout, "\strike", "\strike0")}\cf{colors.IndexOf(r.Color.ToArgb()) + 1}" &
                        $"\highlight{If(r.BackColor.IsEmpty, 0, colors.IndexOf(r.BackColor.ToArgb()) + 1)} "
                    If props <> last Then body.Append(props) : last = props
                    AppendText(body, r.Text)
                Next
                If p IsNot paras.Last() Then body.Append(If(p.PageBreakAfter, ControlChars.FormFeed, "\par")).AppendLine()
            Next
            Dim sb As New System.Text.StringBuilder("{\rtf1\ansi\deff0\uc1{\fonttbl")
            For k = 0 To fonts.Count - 1
                sb.Append($"{{\f{k}\fnil {fonts(k)};}}")
            Next
            sb.Append("}{\colortbl;").Append(String.Concat(colors.Select(Function(c) $"\red{c >> 16 And 255}\green{c >> 8 And 255}\blue{c And 255};"))).AppendLine("}")
            For Each t In {HeaderFooterType.Header, HeaderFooterType.Footer}
                Dim hf = Sections.GetItem().HeadersAndFooters.GetItem(t)
                If hf Is Nothing OrElse hf.Text = "" Then Continue For
                sb.Append(If(t = HeaderFooterType.Header, "{\header", "{\footer")).Append("\pard\plain\uc1 ")
                AppendText(sb, hf.Text)
                sb.Append("\par}")
            Next
            Return sb.Append(body).Append("}"c).ToString()
        End Function

        ''' <summary>Appends text to RTF: \, { and } escaped, paragraph ends as \par, characters past ASCII as \uN.</summary>
        Private Shared Sub AppendText(sb As System.Text.StringBuilder, text As String)
            For Each ch In text
                Dim n = AscW(ch)
                If ch = vbLf Then
                    sb.Append("\par ")
                ElseIf ch = "\"c OrElse ch = "{"c OrElse ch = "}"c Then
                    sb.Append("\"c).Append(ch)
                ElseIf n < 128 Then
                    sb.Append(ch)
                Else
                    sb.Append("\u").Append(If(n > 32767, n - 65536, n)).Append("?"c)
                End If
            Next
        End Sub

        ''' <summary>Reads the colour table of RTF source into colors and marks where the text background changes (\highlightN or \cbN,
        ''' which Mono's RTF reader skips) with a ShadeMark character plus the colour's index. Justified paragraphs (\qj, which Mono's
        ''' reader takes as centred) are read as left-aligned, as the box has no justification.</summary>
        Private Shared Function MarkShading(rtf As String, colors As List(Of Color)) As String
            For Each entry In System.Text.RegularExpressions.Regex.Match(rtf, "\{\\colortbl([^}]*)\}").Groups(1).Value.Split(";"c).Reverse().Skip(1).Reverse()
                Dim m = System.Text.RegularExpressions.Regex.Match(entry, "\\red(\d+)\\green(\d+)\\blue(\d+)")
                colors.Add(If(m.Success, Color.FromArgb(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value)), Color.Empty))
            Next
            Dim sb As New System.Text.StringBuilder, outer As New Stack(Of Integer), cur = 0, shown = 0, skip = 0
            For Each t As System.Text.RegularExpressions.Match In RtfPiece.Matches(rtf)
                Select Case If(t.Groups(1).Success, "\" & t.Groups(1).Value, t.Value)
                    Case "{" : outer.Push(cur)
                    Case "}"
                        If outer.Count = skip Then skip = 0
                        If outer.Count > 0 Then cur = outer.Pop()
                    Case "\*" : If skip = 0 Then skip = outer.Count
                    Case "\highlight", "\cb" : cur = If(t.Groups(2).Success AndAlso CInt(t.Groups(2).Value) < colors.Count, CInt(t.Groups(2).Value), 0)
                    Case "\plain" : cur = 0
                    Case "\qj" : sb.Append("\ql") : Continue For
                End Select
                If cur <> shown AndAlso skip = 0 AndAlso (t.Groups(3).Success OrElse t.Groups(1).Value = "u") Then
                    sb.Append("\uc1\u").Append(AscW(ShadeMark) + cur - 65536).Append("?"c)
                    shown = cur
                End If
                sb.Append(t.Value)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Takes the ShadeMark characters out of the box's text; the text after each has the background colour of its colour
        ''' table entry (none for entry 0).</summary>
        Private Sub TakeShades(colors As List(Of Color))
            Dim c = Color.Empty
            _shades.Clear()
            For Each ch In Box.Text
                Dim k = AscW(ch) - AscW(ShadeMark)
                If k >= 0 AndAlso k < colors.Count Then
                    c = If(k > 0, colors(k), Color.Empty)
                    Box.Select(_shades.Count, 1)
                    Box.SelectedText = ""
                Else
                    _shades.Add(c)
                End If
            Next
        End Sub

        ''' <summary>Takes the header, footer and picture groups out of RTF source: the header and footer texts go to the section,
        ''' the pictures that can be read to the list, each leaving a PictureMark in the text.</summary>
        Private Function TakeParts(rtf As String, pictures As List(Of Bitmap)) As String
            Dim sb As New System.Text.StringBuilder
            Dim i = 0
            Dim m = PartStart.Match(rtf)
            While m.Success
                Dim depth = 0, e = m.Index
                Do While e < rtf.Length
                    Select Case rtf(e)
                        Case "\"c : e += 1
                        Case "{"c : depth += 1
                        Case "}"c : depth -= 1
                    End Select
                    e += 1
                    If depth = 0 Then Exit Do
                Loop
                sb.Append(rtf, i, m.Index - i)
                Dim group = rtf.Substring(m.Index, e - m.Index)
                If m.Groups(1).Value = "pict" Then
                    Dim bmp = ReadPicture(group)
                    If bmp IsNot Nothing Then pictures.Add(bmp) : sb.Append("\uc1\u-8192?")
                Else
                    Dim t = If(m.Groups(1).Value = "header", HeaderFooterType.Header, HeaderFooterType.Footer)
                    Dim hf = Sections.GetItem().HeadersAndFooters
                    hf.Add(t)
                    hf.GetItem(t).Text = RtfToken.Replace(group, Function(x) If(x.Groups(1).Success, ChrW(CInt(x.Groups(1).Value) And &HFFFF),
                        If(x.Groups(2).Success, ChrW(Convert.ToInt32(x.Groups(2).Value, 16)), If(x.Groups(3).Success, x.Groups(3).Value,
                        If(x.Groups(4).Value = "par" OrElse x.Groups(4).Value = "line", vbLf, ""))))).TrimEnd(ControlChars.Lf)
                End If
                i = e
                m = PartStart.Match(rtf, e)
            End While
            Return sb.Append(rtf, i, rtf.Length - i).ToString()
        End Function

        ''' <summary>The picture of a \pict group with hex data (PNG, JPEG, BMP, GIF) at its goal size, or Nothing.</summary>
        Private Shared Function ReadPicture(group As String) As Bitmap
            Dim m = System.Text.RegularExpressions.Regex.Match(group, "^\{\\pict(?:\\[a-z]+-?\d* ?)*([0-9a-fA-F\s]+)\}$")
            If Not m.Success Then Return Nothing
            Dim hex = System.Text.RegularExpressions.Regex.Replace(m.Groups(1).Value, "\s", "")
            Dim bytes = Enumerable.Range(0, hex.Length \ 2).Select(Function(k) Convert.ToByte(hex.Substring(2 * k, 2), 16)).ToArray()
            Dim w = System.Text.RegularExpressions.Regex.Match(group, "\\picwgoal(\d+)"), h = System.Text.RegularExpressions.Regex.Match(group, "\\pichgoal(\d+)")
            Try
                Using ms As New MemoryStream(bytes), img = System.Drawing.Image.FromStream(ms)
                    Return New Bitmap(img, If(w.Success, Math.Max(1, CInt(w.Groups(1).Value) \ 15), img.Width), If(h.Success, Math.Max(1, CInt(h.Groups(1).Value) \ 15), img.Height))
                End Using
            Catch ex As ArgumentException
                Return Nothing
            End Try
        End Function
#End Region

#Region "Printing and dialogs"
        Public Sub Print(docName As String)
            Using doc = DocumentPrinter.CreatePrintDocument(Me, docName)
                Using dlg As New PrintDialog With {.Document = doc, .UseEXDialog = True}
                    If dlg.ShowDialog() = DialogResult.OK Then doc.Print()
                End Using
            End Using
        End Sub

        Public Sub PrintPreview(docName As String)
            If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                DocumentPrinter.ShowPagesPreview(Me, docName)
                Return
            End If
            Using doc = DocumentPrinter.CreatePrintDocument(Me, docName)
                Using dlg As New PrintPreviewDialog With {.Document = doc, .Width = 800, .Height = 900, .Text = docName}
                    dlg.ShowDialog()
                End Using
            End Using
        End Sub

        Public Function FontDialog() As DialogResult
            ' This opens the standard Windows Forms font dialog rather than TX Text Control's own.
            ' Of its choices, only name, size, bold, italic, underline and colour reach the
            ' selection, so a strikeout ticked in the dialog is dropped.
            Using dlg As New System.Windows.Forms.FontDialog With {.ShowColor = True, .Font = If(SelectionFont(), Font), .Color = Box.SelectionColor}
                Dim r = dlg.ShowDialog()
                If r = DialogResult.OK Then
                    Selection.FontName = dlg.Font.Name
                    Selection.FontSize = CInt(dlg.Font.SizeInPoints * 20)
                    Selection.Bold = dlg.Font.Bold
                    Selection.Italic = dlg.Font.Italic
                    Selection.Underline = If(dlg.Font.Underline, FontUnderlineStyle.Single, FontUnderlineStyle.None)
                    Selection.ForeColor = dlg.Color
                End If
                Return r
            End Using
        End Function

        Public Function ParagraphFormatDialog() As DialogResult
            ' Only alignment and the left indent are offered, converted between millimetres and
            ' pixels at 96 per inch. TX Text Control's own paragraph dialog also sets spacing and
            ' the other indents.
            Dim p As New ParagraphSettings With {.Allineamento = Selection.GetAlignment(), .RientroSinistroMm = Selection.GetIndent() * 25.4F / 96}
            Dim r = PropertyDialog.Show(Me, "Paragrafo", p)
            If r = DialogResult.OK Then
                Selection.SetAlignment(p.Allineamento)
                Selection.SetIndent(CInt(p.RientroSinistroMm / 25.4F * 96))
            End If
            Return r
        End Function

        Public Function ListFormatDialog() As DialogResult
            Dim info = Selection.ListInfo()
            Dim p As New ListSettings With {.Tipo = info.Type, .Numerazione = info.Format, .Livello = Math.Max(1, info.Level)}
            Dim r = PropertyDialog.Show(Me, "Elenchi puntati e numerati", p)
            If r = DialogResult.OK Then Selection.ApplyList(p.Tipo, p.Numerazione, Math.Max(1, Math.Min(10, p.Livello)))
            Return r
        End Function

        Public Function TabDialog() As DialogResult
            Dim tabs = If(Box.SelectionTabs, New Integer() {})
            Dim p As New TabSettings With {.TabulazioniMm = String.Join(";", tabs.Select(Function(t) (t * 25.4 / 96).ToString("0.#", Globalization.CultureInfo.InvariantCulture)))}
            Dim r = PropertyDialog.Show(Me, "Tabulazioni", p)
            If r = DialogResult.OK Then
                Dim vals As New List(Of Integer)
                For Each part In p.TabulazioniMm.Split(";"c)
                    Dim v As Double
                    If Double.TryParse(part.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) AndAlso v > 0 Then vals.Add(CInt(v / 25.4 * 96))
                Next
                Box.SelectionTabs = vals.ToArray()
                NotifyFormatChanged()
            End If
            Return r
        End Function

        Public Function FormattingStylesDialog() As DialogResult
            ' In TX Text Control this dialog manages named styles stored in the document. Here a
            ' choice only sets font size, bold and italic directly on the selection, and nothing
            ' records that a style was applied.
            Dim p As New StyleSettings
            Dim r = PropertyDialog.Show(Me, "Stili", p)
            If r = DialogResult.OK Then
                Select Case p.Stile
                    Case StyleSettings.NamedStyle.Titolo1 : Selection.FontSize = 16 * 20 : Selection.Bold = True
                    Case StyleSettings.NamedStyle.Titolo2 : Selection.FontSize = 13 * 20 : Selection.Bold = True
                    Case StyleSettings.NamedStyle.Titolo3 : Selection.FontSize = 11 * 20 : Selection.Bold = True : Selection.Italic = True
                    Case Else : Selection.FontSize = CInt(Font.SizeInPoints * 20) : Selection.Bold = False : Selection.Italic = False
                End Select
            End If
            Return r
        End Function

        Public Function ImageAttributesDialog() As DialogResult
            Dim img = Images.GetItem()
            If img Is Nothing Then Return DialogResult.Cancel
            Dim p As New ImageSettings With {.LarghezzaPixel = img.Bitmap.Width, .AltezzaPixel = img.Bitmap.Height}
            Dim r = PropertyDialog.Show(Me, "Immagine", p)
            If r = DialogResult.OK Then img.Resize(Math.Max(1, p.LarghezzaPixel), Math.Max(1, p.AltezzaPixel))
            Return r
        End Function

        Public Function TableFormatDialog() As DialogResult
            Dim t = Tables.GetItem()
            If t Is Nothing Then Return DialogResult.Cancel
            Dim cell = t.Cells.GetItem()
            Dim p As New TableSettings With {.ColoreSfondo = cell.CellFormat.BackColor, .SpessoreBordi = cell.CellFormat.TopBorderWidth}
            Dim r = PropertyDialog.Show(Me, "Tabella", p)
            If r = DialogResult.OK Then
                For Each c In t.SelectedCells(True)
                    c.CellFormat.BackColor = p.ColoreSfondo
                    c.CellFormat.TopBorderWidth = p.SpessoreBordi : c.CellFormat.BottomBorderWidth = p.SpessoreBordi
                    c.CellFormat.LeftBorderWidth = p.SpessoreBordi : c.CellFormat.RightBorderWidth = p.SpessoreBordi
                Next
            End If
            Return r
        End Function

        Public Function SectionFormatDialog(page As Integer) As DialogResult
            Dim p As New PageSettingsMm With {.LarghezzaMm = PageWidthMm, .AltezzaMm = PageHeightMm, .MargineSuperioreMm = MarginsMm(0), .MargineInferioreMm = MarginsMm(1), .MargineSinistroMm = MarginsMm(2), .MargineDestroMm = MarginsMm(3), .Orizzontale = Landscape}
            Dim hf = Sections.GetItem().HeadersAndFooters
            p.Intestazione = If(hf.GetItem(HeaderFooterType.Header)?.Text, "")
            p.PieDiPagina = If(hf.GetItem(HeaderFooterType.Footer)?.Text, "")
            Dim r = PropertyDialog.Show(Me, "Pagina", p)
            If r = DialogResult.OK Then
                PageWidthMm = p.LarghezzaMm : PageHeightMm = p.AltezzaMm : Landscape = p.Orizzontale
                MarginsMm = {p.MargineSuperioreMm, p.MargineInferioreMm, p.MargineSinistroMm, p.MargineDestroMm}
                If p.Intestazione <> "" Then hf.Add(HeaderFooterType.Header) : hf.GetItem(HeaderFooterType.Header).Text = p.Intestazione
                If p.PieDiPagina <> "" Then hf.Add(HeaderFooterType.Footer) : hf.GetItem(HeaderFooterType.Footer).Text = p.PieDiPagina
                NotifyFormatChanged()
            End If
            Return r
        End Function
#End Region

    End Class

    ''' <summary>The RichTextBox that shows the text over its owner's page (it is transparent); after it paints, the pictures of the
    ''' anchored images and frames are drawn over their place.</summary>
    Friend Class TransparentRichTextBox
        Inherits RichTextBox
        Friend Owner As TextControl

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            If m.Msg = &HF AndAlso Owner IsNot Nothing AndAlso TextLength > 0 Then
                Using g = CreateGraphics()
                    For Each f In Owner.Anchors.OfType(Of FrameBase)().ToArray()
                        If f.Start >= TextLength Then Continue For
                        Dim p = GetPositionFromCharIndex(f.Start)
                        Dim bmp = f.Render()
                        g.DrawImage(bmp, p.X, p.Y, CInt(bmp.Width * ZoomFactor), CInt(bmp.Height * ZoomFactor))
                    Next
                End Using
            End If
        End Sub
    End Class

    ''' <summary>One printed page; every page belongs to the single section 1.</summary>
    Public Class Page
        Public ReadOnly Property Number As Integer
        Public ReadOnly Property Section As Integer = 1
        Friend Sub New(n As Integer)
            Number = n
        End Sub
    End Class

    ''' <summary>An object anchored at a text position (table, image, text frame).</summary>
    Public MustInherit Class Anchor
        Friend Start As Integer
    End Class

End Namespace
