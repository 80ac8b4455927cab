' Stand-in for TX Text Control's document output: the text is read back from the RichTextBox as
' paragraphs of formatted runs (plus the anchored tables and images) and laid out on pages of the
' document's size and margins with header and footer. The pages go to the printer, to the print
' preview, or (as page pictures, through PDFsharp) to a PDF file; the same paragraphs give the HTML
' export. HTML import keeps the text of the page.
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Namespace TXTextControl

    Friend Class Run
        Public Text As String
        Public Font As Font
        Public Color As Color
        Public BackColor As Color
        Public Image As Image
    End Class

    Friend Class Paragraph
        Public Start As Integer
        Public Runs As New List(Of Run)
        Public Align As HorizontalAlignment
        Public Indent As Single
        Public Table As Table
        Public Row As Integer
        Public PageBreakAfter As Boolean
    End Class

    Friend Module DocModel
        ''' <summary>Reads the document as paragraphs of runs of equal font and colour. Finding the runs splits a range in halves until both are uniform.</summary>
        Function Read(tc As TextControl) As List(Of Paragraph)
            Dim res As New List(Of Paragraph)
            Dim all = tc.Box.Text
            Dim s0 = tc.Box.SelectionStart, l0 = tc.Box.SelectionLength
            Dim images = tc.Anchors.OfType(Of FrameBase)().ToDictionary(Function(a) a.Start)
            Dim tables = tc.Tables.All()
            tc.SuspendTracking()
            Try
                Dim p = 0
                While p <= all.Length
                    Dim e = all.IndexOfAny({ControlChars.Lf, ControlChars.FormFeed}, p)
                    If e < 0 Then e = all.Length
                    Dim para As New Paragraph With {.Start = p, .PageBreakAfter = e < all.Length AndAlso all(e) = ControlChars.FormFeed}
                    tc.Box.Select(p, 0)
                    Select Case tc.Box.SelectionAlignment
                        Case System.Windows.Forms.HorizontalAlignment.Center : para.Align = HorizontalAlignment.Center
                        Case System.Windows.Forms.HorizontalAlignment.Right : para.Align = HorizontalAlignment.Right
                    End Select
                    para.Indent = tc.Box.SelectionIndent * 0.75F
                    For Each t In tables
                        If p >= t.Start AndAlso p < t.Start + t.TextLength Then para.Table = t : para.Row = t.CellAt(p).Row
                    Next
                    Dim i = p
                    While i < e
                        Dim fb As FrameBase = Nothing
                        If images.TryGetValue(i, fb) Then
                            para.Runs.Add(New Run With {.Text = "", .Image = TryCast(fb, Image), .Font = tc.Font})
                            If para.Runs.Last().Image Is Nothing Then para.Runs.Last().Image = New Image(fb.Render())
                            i += Math.Max(1, fb.Length)
                            Continue While
                        End If
                        Dim nextImg = images.Keys.Where(Function(k) k > i AndAlso k < e).DefaultIfEmpty(e).Min()
                        AddRuns(tc, all, i, nextImg, para.Runs)
                        i = nextImg
                    End While
                    res.Add(para)
                    If e >= all.Length Then Exit While
                    p = e + 1
                End While
            Finally
                tc.Box.Select(s0, l0)
                tc.ResumeTracking()
            End Try
            Return res
        End Function

        Private Sub AddRuns(tc As TextControl, all As String, a As Integer, b As Integer, runs As List(Of Run))
            If b <= a Then Return
            tc.Box.Select(a, b - a)
            Dim f = tc.SelectionFont()
            Dim back = tc.ShadeAt(a)
            ' A mixed range has no single font, and no single colour (an empty one); Mono's RichTextBox tells them only within one of
            ' its lines. The background colours are the control's own.
            If (f IsNot Nothing AndAlso Not tc.Box.SelectionColor.IsEmpty AndAlso tc.Box.GetLineFromCharIndex(a) = tc.Box.GetLineFromCharIndex(b - 1) AndAlso
                Enumerable.Range(a, b - a).All(Function(k) tc.ShadeAt(k) = back)) OrElse b - a = 1 Then
                runs.Add(New Run With {.Text = all.Substring(a, b - a), .Font = If(f, tc.Font), .Color = ColorAt(tc, a), .BackColor = back})
            Else
                Dim m = (a + b) \ 2
                AddRuns(tc, all, a, m, runs)
                AddRuns(tc, all, m, b, runs)
            End If
        End Sub

        Private Function ColorAt(tc As TextControl, i As Integer) As Color
            tc.Box.Select(i, 1)
            Dim c = tc.Box.SelectionColor
            Return If(c.IsEmpty, Color.Black, c)
        End Function
    End Module

    Friend Module HtmlText
        ''' <summary>The text of an HTML page: one paragraph per block element, table cells separated by tabs.</summary>
        Function ToPlainText(html As String) As String
            Dim body = Regex.Replace(html, "<(head|script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "\s+", " ")
            body = Regex.Replace(body, "<br\s*/?>|</(p|div|tr|h\d|li|table)>", vbLf, RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "</t[dh]>\s*(?=<t[dh])", vbTab, RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "<[^>]+>", "")
            body = Net.WebUtility.HtmlDecode(body)
            body = Regex.Replace(body, " *\n *", vbLf)
            Return body.Trim()
        End Function

        ''' <summary>The document as an HTML page: paragraphs with their alignment and runs, tables, embedded images.</summary>
        Function FromControl(tc As TextControl) As String
            Dim sb As New System.Text.StringBuilder("<!DOCTYPE html>" & vbLf & "<html><head><meta charset=""utf-8""></head><body>" & vbLf)
            Dim curTable As Table = Nothing
            For Each p In DocModel.Read(tc)
                If p.Table IsNot curTable Then
                    If curTable IsNot Nothing Then sb.Append("</table>" & vbLf)
                    curTable = p.Table
                    If curTable IsNot Nothing Then sb.Append("<table border=""" & If(tc.Tables.GridLines, 1, 0) & """ cellspacing=""0"">" & vbLf)
                End If
                If curTable IsNot Nothing Then
                    sb.Append("<tr>")
                    Dim cells = String.Concat(p.Runs.Select(Function(r) r.Text)).Split(ControlChars.Tab)
                    For c = 0 To curTable.ColCount - 1
                        Dim bg = curTable.Formats(p.Row - 1)(c).BackColor
                        sb.Append("<td style=""background:" & ColorTranslator.ToHtml(bg) & """>" & Net.WebUtility.HtmlEncode(If(c < cells.Length, cells(c), "")) & "</td>")
                    Next
                    sb.Append("</tr>" & vbLf)
                    Continue For
                End If
                sb.Append("<p style=""text-align:" & p.Align.ToString().ToLowerInvariant() & """>")
                For Each r In p.Runs
                    If r.Image IsNot Nothing Then
                        Using ms As New IO.MemoryStream()
                            r.Image.Bitmap.Save(ms, Drawing.Imaging.ImageFormat.Png)
                            sb.Append("<img src=""data:image/png;base64," & Convert.ToBase64String(ms.ToArray()) & """>")
                        End Using
                        Continue For
                    End If
                    sb.Append($"<span style=""font-family:'{r.Font.Name}';font-size:{r.Font.SizeInPoints:0.#}pt;color:{ColorTranslator.ToHtml(r.Color)}")
                    If r.Font.Bold Then sb.Append(";font-weight:bold")
                    If r.Font.Italic Then sb.Append(";font-style:italic")
                    If r.Font.Underline Then sb.Append(";text-decoration:underline")
                    sb.Append(""">" & Net.WebUtility.HtmlEncode(r.Text).Replace(vbTab, "&emsp;") & "</span>")
                Next
                sb.Append("</p>" & vbLf)
            Next
            If curTable IsNot Nothing Then sb.Append("</table>" & vbLf)
            Return sb.Append("</body></html>" & vbLf).ToString()
        End Function
    End Module

    ''' <summary>Lays the document out on pages (units: points) and draws them.</summary>
    Friend Module DocumentPrinter

        Private Class PageOps
            Public Ops As New List(Of Action(Of Graphics))
        End Class

        Private Function PageSizePt(tc As TextControl) As SizeF
            Dim w = tc.PageWidthMm / 25.4F * 72, h = tc.PageHeightMm / 25.4F * 72
            Return If(tc.Landscape AndAlso h > w, New SizeF(h, w), New SizeF(w, h))
        End Function

        Private Function Layout(tc As TextControl) As List(Of PageOps)
            Dim pages As New List(Of PageOps) From {New PageOps}
            Dim size = PageSizePt(tc)
            Dim mt = tc.MarginsMm(0) / 25.4F * 72, mb = tc.MarginsMm(1) / 25.4F * 72
            Dim ml = tc.MarginsMm(2) / 25.4F * 72, mr = tc.MarginsMm(3) / 25.4F * 72
            Dim width = size.Width - ml - mr
            Dim bottom = size.Height - mb
            Dim y = mt
            Dim fmt = StringFormat.GenericTypographic
            fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            Using bmp As New Bitmap(1, 1)
                Using g = Graphics.FromImage(bmp)
                    g.PageUnit = GraphicsUnit.Point
                    Dim newPage = Sub()
                                      pages.Add(New PageOps)
                                      y = mt
                                  End Sub
                    For Each p In DocModel.Read(tc)
                        If p.Table IsNot Nothing Then
                            LayoutRow(tc, g, p, ml, width, bottom, y, pages, newPage)
                        Else
                            LayoutParagraph(g, p, ml, width, bottom, fmt, y, pages, newPage, tc.Font)
                        End If
                        If p.PageBreakAfter Then newPage()
                    Next
                End Using
            End Using
            Dim hf = tc.Sections.GetItem().HeadersAndFooters
            Dim header = hf.GetItem(HeaderFooterType.Header), footer = hf.GetItem(HeaderFooterType.Footer)
            For k = 0 To pages.Count - 1
                Dim n = k + 1
                ' Header and footer are drawn as plain text in the control's font and in black. In
                ' TX Text Control they are formatted text areas of their own.
                If header IsNot Nothing AndAlso header.Text <> "" Then pages(k).Ops.Add(Sub(gr) gr.DrawString(header.Text, tc.Font, Brushes.Black, New RectangleF(ml, mt / 3, width, mt * 2 / 3)))
                ' The footer gets a page number only where its text holds the literal {page},
                ' which is replaced by the page's 1-based index. TX Text Control numbers pages
                ' through page number fields instead.
                If footer IsNot Nothing AndAlso footer.Text <> "" Then pages(k).Ops.Add(Sub(gr) gr.DrawString(footer.Text.Replace("{page}", n.ToString()), tc.Font, Brushes.Black, New RectangleF(ml, bottom + mb / 4, width, mb * 3 / 4)))
            Next
            Return pages
        End Function

        Private Sub LayoutParagraph(g As Graphics, p As Paragraph, left As Single, width As Single, bottom As Single, fmt As StringFormat, ByRef y As Single, pages As List(Of PageOps), newPage As Action, baseFont As Font)
            ' Pieces: words (with their trailing space) or images, each with its size.
            Dim pieces As New List(Of (Run As Run, Text As String, W As Single, H As Single))
            For Each r In p.Runs
                If r.Image IsNot Nothing Then
                    pieces.Add((r, "", r.Image.Bitmap.Width * 0.75F, r.Image.Bitmap.Height * 0.75F))
                    Continue For
                End If
                For Each m As Match In Regex.Matches(r.Text, "[^ \t]*[ \t]*")
                    If m.Length = 0 Then Continue For
                    Dim t = m.Value.Replace(vbTab, "    ")
                    pieces.Add((r, t, g.MeasureString(t, r.Font, PointF.Empty, fmt).Width, r.Font.GetHeight(g)))
                Next
            Next
            If pieces.Count = 0 Then
                y += baseFont.GetHeight(g)
                If y > bottom Then newPage()
                Return
            End If
            Dim lineStart = 0
            While lineStart < pieces.Count
                Dim w = 0.0F, h = 0.0F, k = lineStart
                While k < pieces.Count AndAlso (k = lineStart OrElse w + pieces(k).W <= width - p.Indent)
                    w += pieces(k).W
                    h = Math.Max(h, pieces(k).H)
                    k += 1
                End While
                If y + h > bottom AndAlso y > 0 Then newPage()
                Dim x = left + p.Indent
                Select Case p.Align
                    Case HorizontalAlignment.Center : x += (width - p.Indent - w) / 2
                    Case HorizontalAlignment.Right : x += width - p.Indent - w
                End Select
                Dim yy = y, lineH = h
                For j = lineStart To k - 1
                    Dim pc = pieces(j), xx = x
                    If pc.Run.Image IsNot Nothing Then
                        Dim bmp = pc.Run.Image.Bitmap
                        pages.Last().Ops.Add(Sub(gr) gr.DrawImage(bmp, xx, yy + lineH - pc.H, pc.W, pc.H))
                    Else
                        Dim br = pc.Run.Color
                        pages.Last().Ops.Add(Sub(gr)
                                                 Using b As New SolidBrush(br)
                                                     gr.DrawString(pc.Text, pc.Run.Font, b, xx, yy + lineH - pc.H, fmt)
                                                 End Using
                                             End Sub)
                    End If
                    x += pc.W
                Next
                y += h
                lineStart = k
            End While
        End Sub

        Private Sub LayoutRow(tc As TextControl, g As Graphics, p As Paragraph, left As Single, width As Single, bottom As Single, ByRef y As Single, pages As List(Of PageOps), newPage As Action)
            Dim t = p.Table
            Dim cells = String.Concat(p.Runs.Select(Function(r) r.Text)).Split(ControlChars.Tab)
            ' Every cell of a row is drawn in the font and colour of the row's first run. TX Text
            ' Control keeps the character formatting of each cell's text.
            Dim font = If(p.Runs.Count > 0, p.Runs(0).Font, tc.Font)
            Dim color = If(p.Runs.Count > 0, p.Runs(0).Color, Drawing.Color.Black)
            Dim colW = width / Math.Max(1, t.ColCount)
            Dim spans As New List(Of (C As Integer, X As Single, W As Single))
            For c = 0 To t.ColCount - 1
                If c > 0 AndAlso p.Row >= 1 AndAlso t.Merged(p.Row - 1)(c) Then
                    Dim last = spans(spans.Count - 1)
                    spans(spans.Count - 1) = (last.C, last.X, last.W + colW)
                Else
                    spans.Add((c, left + c * colW, colW))
                End If
            Next
            Dim h = font.GetHeight(g) + 4
            For Each s In spans
                Dim txt = If(s.C < cells.Length, cells(s.C), "")
                h = Math.Max(h, g.MeasureString(txt, font, CInt(s.W - 4)).Height + 4)
            Next
            If y + h > bottom Then newPage()
            Dim yy = y, rowH = h, grid = tc.Tables.GridLines
            For Each s In spans
                Dim f = t.Formats(p.Row - 1)(s.C)
                Dim txt = If(s.C < cells.Length, cells(s.C), "")
                Dim back = f.BackColor, border = Math.Max(f.TopBorderWidth, Math.Max(f.LeftBorderWidth, Math.Max(f.RightBorderWidth, f.BottomBorderWidth)))
                Dim cell = s
                pages.Last().Ops.Add(Sub(gr)
                                         Dim rect As New RectangleF(cell.X, yy, cell.W, rowH)
                                         If back.A > 0 AndAlso back.ToArgb() <> Drawing.Color.White.ToArgb() Then
                                             Using b As New SolidBrush(back)
                                                 gr.FillRectangle(b, rect)
                                             End Using
                                         End If
                                         If grid OrElse border > 0 Then
                                             Using pen As New Pen(Drawing.Color.Black, Math.Max(0.5F, border / 20.0F))
                                                 gr.DrawRectangle(pen, rect.X, rect.Y, rect.Width, rect.Height)
                                             End Using
                                         End If
                                         Using b As New SolidBrush(color)
                                             gr.DrawString(txt, font, b, rect.X + 2, rect.Y + 2, StringFormat.GenericTypographic)
                                         End Using
                                     End Sub)
            Next
            y += h
        End Sub

        Function CountPages(tc As TextControl) As Integer
            Return Layout(tc).Count
        End Function

        Private Sub DrawPage(g As Graphics, page As PageOps)
            ' Points through a scale transform: libgdiplus places text in pixels under PageUnit Point.
            g.PageUnit = GraphicsUnit.Pixel
            g.ScaleTransform(g.DpiX / 72.0F, g.DpiY / 72.0F)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            For Each op In page.Ops
                op(g)
            Next
        End Sub

        Function CreatePrintDocument(tc As TextControl, docName As String) As PrintDocument
            Dim doc As New PrintDocument With {.DocumentName = docName}
            Dim pages As List(Of PageOps) = Nothing
            Dim index = 0
            Dim size = PageSizePt(tc)
            doc.DefaultPageSettings.PaperSize = New PaperSize("Documento", CInt(size.Width / 72 * 100), CInt(size.Height / 72 * 100))
            doc.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
            AddHandler doc.BeginPrint, Sub()
                                           pages = Layout(tc)
                                           index = 0
                                       End Sub
            AddHandler doc.PrintPage, Sub(s, e)
                                          DrawPage(e.Graphics, pages(index))
                                          index += 1
                                          e.HasMorePages = index < pages.Count
                                      End Sub
            Return doc
        End Function

        ''' <summary>Draws a page onto a white bitmap of the given resolution.</summary>
        Function RenderPage(tc As TextControl, pageIndex As Integer, dpi As Integer) As Bitmap
            Dim pages = Layout(tc)
            Dim size = PageSizePt(tc)
            Dim bmp As New Bitmap(CInt(size.Width / 72 * dpi), CInt(size.Height / 72 * dpi))
            bmp.SetResolution(dpi, dpi)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                DrawPage(g, pages(Math.Min(pageIndex, pages.Count - 1)))
            End Using
            Return bmp
        End Function

        ''' <summary>The preview when no printer is installed (Mono's own preview needs one): the pages as pictures in a scrolling window.</summary>
        Sub ShowPagesPreview(tc As TextControl, docName As String)
            Dim size = PageSizePt(tc)
            Const dpi = 80
            Using f As New Form With {.Text = docName, .Width = 800, .Height = 900, .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False}
                Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .BackColor = Color.Gray}
                For Each page In Layout(tc)
                    Dim bmp As New Bitmap(CInt(size.Width / 72 * dpi), CInt(size.Height / 72 * dpi))
                    bmp.SetResolution(dpi, dpi)
                    Using g = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        DrawPage(g, page)
                    End Using
                    panel.Controls.Add(New System.Windows.Forms.PictureBox With {.Image = bmp, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(20)})
                Next
                f.Controls.Add(panel)
                f.ShowDialog()
                For Each pb As System.Windows.Forms.PictureBox In panel.Controls
                    pb.Image.Dispose()
                Next
            End Using
        End Sub

        ''' <summary>Writes the pages into a PDF file, one page picture each.</summary>
        Sub SavePdf(tc As TextControl, file As String)
            Dim pages = Layout(tc)
            Dim size = PageSizePt(tc)
            Const dpi = 150
            Using pdf As New PdfSharp.Pdf.PdfDocument()
                For Each page In pages
                    Using bmp As New Bitmap(CInt(size.Width / 72 * dpi), CInt(size.Height / 72 * dpi))
                        bmp.SetResolution(dpi, dpi)
                        Using g = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            DrawPage(g, page)
                        End Using
                        Dim pg = pdf.AddPage()
                        pg.Width = PdfSharp.Drawing.XUnit.FromPoint(size.Width)
                        pg.Height = PdfSharp.Drawing.XUnit.FromPoint(size.Height)
                        Using ms As New IO.MemoryStream()
                            bmp.Save(ms, Drawing.Imaging.ImageFormat.Png)
                            ms.Position = 0
                            Using xg = PdfSharp.Drawing.XGraphics.FromPdfPage(pg)
                                Using xi = PdfSharp.Drawing.XImage.FromStream(ms)
                                    xg.DrawImage(xi, 0, 0, size.Width, size.Height)
                                End Using
                            End Using
                        End Using
                    End Using
                Next
                pdf.Save(file)
            End Using
        End Sub
    End Module

End Namespace
