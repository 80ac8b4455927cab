' Stand-in for TX Text Control's Selection: the selected text (or, after a table column is
' selected, the column's cells) and its character/paragraph formatting. Formatting set on an empty
' selection is kept and applied to the next text inserted through Text, as the editor's report
' scripts expect. FontSize is in twips (points x 20).
Namespace TXTextControl

    Public Class Selection
        Private ReadOnly _tc As TextControl
        Private _ranges As List(Of Integer())
        Private _pendName As String, _pendSize As Single?, _pendBold As Boolean?, _pendItalic As Boolean?, _pendUnder As Boolean?
        Private _pendFore As Color?, _pendBack As Color?, _pendAlign As HorizontalAlignment?

        Friend Sub New(tc As TextControl)
            _tc = tc
            ListFormat = New ListFormat(tc)
        End Sub

        Public ReadOnly Property ParagraphFormat As ParagraphFormat
            Get
                Return _tc.ParagraphFormat
            End Get
        End Property

        Public ReadOnly Property ListFormat As ListFormat

        Public ReadOnly Property SectionFormat As SectionFormat
            Get
                Return New SectionFormat(_tc)
            End Get
        End Property

        ''' <summary>Forgets a multi-cell selection and the formatting waiting for the next insertion.</summary>
        Friend Sub Clear()
            _ranges = Nothing
            _pendName = Nothing : _pendSize = Nothing : _pendBold = Nothing : _pendItalic = Nothing : _pendUnder = Nothing
            _pendFore = Nothing : _pendBack = Nothing : _pendAlign = Nothing
        End Sub

        ''' <summary>Selects several ranges at once (the cells of a table column).</summary>
        Friend Sub SetRanges(ranges As List(Of Integer()))
            Clear()
            _ranges = ranges
            If ranges.Count > 0 Then _tc.Box.Select(ranges(0)(0), ranges(0)(1))
        End Sub

        Friend Function Ranges() As List(Of Integer())
            If _ranges IsNot Nothing Then Return _ranges
            Return New List(Of Integer()) From {New Integer() {_tc.Box.SelectionStart, _tc.Box.SelectionLength}}
        End Function

        Private ReadOnly Property Collapsed As Boolean
            Get
                Return _ranges Is Nothing AndAlso _tc.Box.SelectionLength = 0
            End Get
        End Property

        Public Property Start As Integer
            Get
                Return _tc.Box.SelectionStart
            End Get
            Set(value As Integer)
                Clear()
                _tc.Box.Select(Math.Max(0, Math.Min(value, _tc.Box.TextLength)), 0)
            End Set
        End Property

        Public Property Length As Integer
            Get
                Return _tc.Box.SelectionLength
            End Get
            Set(value As Integer)
                If value = 0 AndAlso _ranges IsNot Nothing Then _ranges = Nothing
                _tc.Box.SelectionLength = Math.Max(0, value)
            End Set
        End Property

        ''' <summary>The selected text; setting it replaces the selection and applies the waiting formatting to the new text.</summary>
        Public Property Text As String
            Get
                Return _tc.Box.SelectedText
            End Get
            Set(value As String)
                _ranges = Nothing
                Dim s = _tc.Box.SelectionStart
                Dim baseFont = If(_tc.Box.SelectionLength = 0 AndAlso s > 0, FontAt(s - 1), Nothing)
                _tc.ReplaceRange(s, _tc.Box.SelectionLength, value)
                Dim n = _tc.Box.SelectionStart - s
                If n > 0 Then
                    _tc.Box.Select(s, n)
                    If baseFont IsNot Nothing AndAlso _pendName Is Nothing AndAlso _pendSize Is Nothing Then _tc.Box.SelectionFont = baseFont
                    ApplyPending()
                    _tc.Box.Select(s + n, 0)
                End If
            End Set
        End Property

        Private Function FontAt(i As Integer) As Font
            _tc.Box.Select(i, 1)
            Dim f = _tc.SelectionFont()
            _tc.Box.Select(i + 1, 0)
            Return f
        End Function

        Private Sub ApplyPending()
            Dim st = _tc.Box.SelectionStart, ln = _tc.Box.SelectionLength
            If _pendName IsNot Nothing OrElse _pendSize.HasValue OrElse _pendBold.HasValue OrElse _pendItalic.HasValue OrElse _pendUnder.HasValue Then
                ApplyFont(st, ln, _pendName, _pendSize, _pendBold, _pendItalic, _pendUnder)
            End If
            If _pendFore.HasValue Then _tc.Box.Select(st, ln) : _tc.Box.SelectionColor = _pendFore.Value
            If _pendBack.HasValue Then _tc.Shade(st, ln, _pendBack.Value)
            If _pendAlign.HasValue Then AlignRange(st, ln, _pendAlign.Value)
        End Sub

        Private Sub ApplyFont(st As Integer, ln As Integer, name As String, size As Single?, bold As Boolean?, italic As Boolean?, under As Boolean?)
            If ln <= 0 Then Return
            _tc.Box.Select(st, ln)
            Dim cur = If(_tc.SelectionFont(), _tc.Font)
            Dim style = cur.Style
            If bold.HasValue Then style = If(bold.Value, style Or FontStyle.Bold, style And Not FontStyle.Bold)
            If italic.HasValue Then style = If(italic.Value, style Or FontStyle.Italic, style And Not FontStyle.Italic)
            If under.HasValue Then style = If(under.Value, style Or FontStyle.Underline, style And Not FontStyle.Underline)
            Dim pts = If(size.HasValue, size.Value, cur.SizeInPoints)
            If pts <= 0 Then pts = cur.SizeInPoints
            Try
                _tc.Box.SelectionFont = New Font(If(name, cur.FontFamily.Name), pts, style, GraphicsUnit.Point)
            Catch ex As ArgumentException
                _tc.Box.SelectionFont = New Font(cur.FontFamily, pts, style, GraphicsUnit.Point)
            End Try
        End Sub

        ''' <summary>Applies a change to every selected range, or keeps it for the next insertion when nothing is selected.</summary>
        Private Sub ForEachRange(apply As Action(Of Integer, Integer), keep As Action)
            If Collapsed Then
                keep()
                Return
            End If
            Dim s = _tc.Box.SelectionStart, l = _tc.Box.SelectionLength
            For Each r In Ranges()
                apply(r(0), r(1))
            Next
            _tc.Box.Select(s, l)
            _tc.NotifyFormatChanged()
        End Sub

        Private Function CurrentFont() As Font
            Return If(_tc.SelectionFont(), _tc.Font)
        End Function

        Public Property FontName As String
            Get
                Return If(_pendName, CurrentFont().Name)
            End Get
            Set(value As String)
                ForEachRange(Sub(s, l) ApplyFont(s, l, value, Nothing, Nothing, Nothing, Nothing), Sub() _pendName = value)
            End Set
        End Property

        ''' <summary>Font size in twips.</summary>
        Public Property FontSize As Integer
            Get
                Return CInt(If(_pendSize, CurrentFont().SizeInPoints) * 20)
            End Get
            Set(value As Integer)
                Dim pts = value / 20.0F
                ForEachRange(Sub(s, l) ApplyFont(s, l, Nothing, pts, Nothing, Nothing, Nothing), Sub() _pendSize = pts)
            End Set
        End Property

        Public Property Bold As Boolean
            Get
                Return If(_pendBold, CurrentFont().Bold)
            End Get
            Set(value As Boolean)
                ForEachRange(Sub(s, l) ApplyFont(s, l, Nothing, Nothing, value, Nothing, Nothing), Sub() _pendBold = value)
            End Set
        End Property

        Public Property Italic As Boolean
            Get
                Return If(_pendItalic, CurrentFont().Italic)
            End Get
            Set(value As Boolean)
                ForEachRange(Sub(s, l) ApplyFont(s, l, Nothing, Nothing, Nothing, value, Nothing), Sub() _pendItalic = value)
            End Set
        End Property

        ''' <summary>Underline; a double line is shown as a single one.</summary>
        Public Property Underline As FontUnderlineStyle
            Get
                Return If(If(_pendUnder, CurrentFont().Underline), FontUnderlineStyle.Single, FontUnderlineStyle.None)
            End Get
            Set(value As FontUnderlineStyle)
                Dim u = value <> FontUnderlineStyle.None
                ForEachRange(Sub(s, l) ApplyFont(s, l, Nothing, Nothing, Nothing, Nothing, u), Sub() _pendUnder = u)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return If(_pendFore, _tc.Box.SelectionColor)
            End Get
            Set(value As Color)
                If value.A = 0 Then value = Color.FromArgb(255, value)
                ForEachRange(Sub(s, l)
                                 _tc.Box.Select(s, l)
                                 _tc.Box.SelectionColor = value
                             End Sub, Sub() _pendFore = value)
            End Set
        End Property

        Public Property TextBackColor As Color
            Get
                Return If(_pendBack, _tc.ShadeAt(Start))
            End Get
            Set(value As Color)
                ForEachRange(Sub(s, l) _tc.Shade(s, l, value), Sub() _pendBack = value)
            End Set
        End Property

#Region "Paragraphs"
        Private Sub AlignRange(st As Integer, ln As Integer, a As HorizontalAlignment)
            _tc.Box.Select(st, Math.Max(0, If(ln > 0 AndAlso st + ln <= _tc.Box.TextLength AndAlso _tc.Box.Text(st + ln - 1) = vbLf, ln - 1, ln)))
            Select Case a
                Case HorizontalAlignment.Right : _tc.Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Right
                Case HorizontalAlignment.Center : _tc.Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Center
                Case Else : _tc.Box.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Left
            End Select
        End Sub

        Friend Function GetAlignment() As HorizontalAlignment
            If _pendAlign.HasValue Then Return _pendAlign.Value
            Select Case _tc.Box.SelectionAlignment
                Case System.Windows.Forms.HorizontalAlignment.Right : Return HorizontalAlignment.Right
                Case System.Windows.Forms.HorizontalAlignment.Center : Return HorizontalAlignment.Center
                Case Else : Return HorizontalAlignment.Left
            End Select
        End Function

        ''' <summary>Sets the alignment of the selected paragraphs (or of the paragraph at the input position, and of the text inserted next).</summary>
        Friend Sub SetAlignment(a As HorizontalAlignment)
            Dim s = _tc.Box.SelectionStart, l = _tc.Box.SelectionLength
            If Collapsed Then _pendAlign = a
            For Each r In Ranges()
                AlignRange(r(0), r(1), a)
            Next
            _tc.Box.Select(s, l)
            _tc.NotifyFormatChanged()
        End Sub

        ''' <summary>Left indent of the paragraph at the selection, in pixels.</summary>
        Friend Function GetIndent() As Integer
            Return _tc.Box.SelectionIndent
        End Function

        Friend Sub SetIndent(px As Integer)
            _tc.Box.SelectionIndent = Math.Max(0, px)
            _tc.NotifyFormatChanged()
        End Sub

        ''' <summary>Paragraph start positions covered by the selection.</summary>
        Private Function ParagraphStarts() As List(Of Integer)
            Dim all = _tc.Box.Text
            ' Mono counts each line end twice in SelectionLength; the selected text has the true length.
            Dim s = _tc.Box.SelectionStart, e = s + _tc.Box.SelectedText.Length
            Dim p = If(s = 0, 0, all.LastIndexOf(vbLf, Math.Max(0, s - 1)) + 1)
            Dim res As New List(Of Integer) From {p}
            Dim i = all.IndexOf(vbLf, p)
            While i >= 0 AndAlso i + 1 < e
                res.Add(i + 1)
                i = all.IndexOf(vbLf, i + 1)
            End While
            Return res
        End Function

        Private Shared ReadOnly ListMark As New Text.RegularExpressions.Regex("^(•|([0-9]+|[A-Z]+|[a-z]+|[IVXLC]+|[ivxlc]+)\.)\t")

        Friend Function ListInfo() As (Type As ListType, Format As NumberFormat, Level As Integer)
            Dim all = _tc.Box.Text
            Dim p = ParagraphStarts()(0)
            Dim m = ListMark.Match(all.Substring(p, Math.Min(12, all.Length - p)))
            Dim level = Math.Max(1, _tc.Box.SelectionIndent \ 24)
            If Not m.Success Then Return (ListType.None, NumberFormat.ArabicNumbers, 1)
            If m.Groups(1).Value = "•" Then Return (ListType.Bulleted, NumberFormat.ArabicNumbers, level)
            Dim tok = m.Groups(2).Value
            Dim fmt = NumberFormat.ArabicNumbers
            If Char.IsDigit(tok(0)) Then
                fmt = NumberFormat.ArabicNumbers
            ElseIf tok.Trim("IVXLC".ToCharArray()) = "" AndAlso tok.Length > 0 AndAlso tok <> "C" Then
                fmt = NumberFormat.RomanNumbers
            ElseIf tok.Trim("ivxlc".ToCharArray()) = "" AndAlso tok <> "c" Then
                fmt = NumberFormat.SmallRomanNumbers
            ElseIf Char.IsUpper(tok(0)) Then
                fmt = NumberFormat.CapitalLetters
            Else
                fmt = NumberFormat.Letters
            End If
            Return (ListType.Numbered, fmt, level)
        End Function

        ''' <summary>Writes (or removes) the list marks of the selected paragraphs and indents them by level.</summary>
        Friend Sub ApplyList(type As ListType, fmt As NumberFormat, level As Integer)
            ' The list marks are written into the text as characters (a bullet or a number, then a
            ' tab), so they can be selected and deleted like text. In TX Text Control, bullets and
            ' numbering are paragraph formatting and the numbers are produced automatically.
            Dim starts = ParagraphStarts()
            Dim sel0 = _tc.Box.SelectionStart, end0 = sel0 + _tc.Box.SelectedText.Length
            Dim shift = 0
            For k = 0 To starts.Count - 1
                Dim p = starts(k) + shift
                Dim all = _tc.Box.Text
                Dim m = ListMark.Match(all.Substring(p, Math.Min(12, all.Length - p)))
                Dim oldLen = If(m.Success, m.Length, 0)
                Dim mark = ""
                Select Case type
                    Case ListType.Bulleted : mark = "•" & vbTab
                    Case ListType.Numbered : mark = NumberText(k + 1, fmt) & "." & vbTab
                End Select
                _tc.ReplaceRange(p, oldLen, mark)
                shift += mark.Length - oldLen
                Dim lineEnd = _tc.Box.Text.IndexOf(vbLf, p)
                _tc.Box.Select(p, If(lineEnd < 0, _tc.Box.TextLength, lineEnd) - p)
                _tc.Box.SelectionIndent = If(type = ListType.None, 0, level * 24)
                _tc.Box.SelectionHangingIndent = If(type = ListType.None, 0, 18)
            Next
            ' A selection stays on the same paragraphs, so that a second setting (the number format after the type) reaches them all.
            If end0 > sel0 Then _tc.Box.Select(starts(0), end0 + shift - starts(0)) Else _tc.Box.Select(sel0, 0)
        End Sub

        Friend Shared Function NumberText(n As Integer, fmt As NumberFormat) As String
            Select Case fmt
                Case NumberFormat.CapitalLetters : Return Letters(n)
                Case NumberFormat.Letters : Return Letters(n).ToLowerInvariant()
                Case NumberFormat.RomanNumbers : Return Roman(n)
                Case NumberFormat.SmallRomanNumbers : Return Roman(n).ToLowerInvariant()
                Case Else : Return n.ToString()
            End Select
        End Function

        Private Shared Function Letters(n As Integer) As String
            Dim s = ""
            While n > 0
                n -= 1
                s = ChrW(AscW("A"c) + n Mod 26) & s
                n \= 26
            End While
            Return s
        End Function

        Private Shared Function Roman(n As Integer) As String
            Dim vals = {100, 90, 50, 40, 10, 9, 5, 4, 1}
            Dim syms = {"C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
            Dim s = ""
            For i = 0 To vals.Length - 1
                While n >= vals(i)
                    s &= syms(i)
                    n -= vals(i)
                End While
            Next
            Return s
        End Function
#End Region

        ''' <summary>Asks for a file and inserts it at the selection.</summary>
        Public Overloads Sub Load(types As StreamType, settings As LoadSettings)
            ' The types argument is ignored, and the dialog offers only RTF, HTML and plain text.
            ' TX Text Control builds the dialog's file filter from the stream types it is given.
            Using dlg As New OpenFileDialog With {.Filter = "Documenti (*.rtf;*.htm;*.html;*.txt)|*.rtf;*.htm;*.html;*.txt"}
                settings.LoadedFile = ""
                If dlg.ShowDialog() <> DialogResult.OK Then Return
                Dim ext = IO.Path.GetExtension(dlg.FileName).ToLowerInvariant()
                Dim t = If(ext = ".rtf", StreamType.RichTextFormat, If(ext.StartsWith(".htm"), StreamType.HTMLFormat, StreamType.PlainText))
                Load(dlg.FileName, t)
                settings.LoadedFile = dlg.FileName
                settings.LoadedStreamType = t
            End Using
        End Sub

        ''' <summary>Inserts a file's content at the selection.</summary>
        Public Overloads Sub Load(file As String, type As StreamType)
            Dim content = TextControl.ReadDocument(file, type)
            If type <> StreamType.RichTextFormat Then
                Text = content
                Return
            End If
            ' Mono's RichTextBox fails on rich text inserted before a paragraph end (SelectedRtf), so the file is read by a
            ' box of its own and its text goes in as plain text, then takes the font and colour of each run
            ' and the alignment of its centred or right-aligned paragraphs.
            Using src As New RichTextBox With {.Rtf = content}
                Dim s = _tc.Box.SelectionStart
                _tc.ReplaceRange(s, _tc.Box.SelectionLength, src.Text)
                Dim i = 0
                While i < src.TextLength
                    src.Select(i, 1)
                    Dim f = src.SelectionFont, c = src.SelectionColor, a = src.SelectionAlignment
                    Dim j = i + 1
                    Do While j < src.TextLength
                        src.Select(j, 1)
                        If Not Equals(src.SelectionFont, f) OrElse src.SelectionColor <> c OrElse src.SelectionAlignment <> a Then Exit Do
                        j += 1
                    Loop
                    _tc.Box.Select(s + i, j - i)
                    If f IsNot Nothing Then _tc.Box.SelectionFont = f
                    _tc.Box.SelectionColor = c
                    If a <> System.Windows.Forms.HorizontalAlignment.Left Then _tc.Box.SelectionAlignment = a
                    i = j
                End While
                _tc.Box.Select(s + src.TextLength, 0)
            End Using
        End Sub
    End Class

End Namespace
