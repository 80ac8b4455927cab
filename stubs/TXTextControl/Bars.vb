' Stand-in for TX Text Control's ButtonBar, RulerBar and StatusBar: plain controls linked to a
' TextControl. The button bar sets font, size, bold/italic/underline and alignment of the
' selection; the ruler shows the page's text width in centimetres; the status bar shows page,
' line, column and zoom of the input position.
Namespace TXTextControl

    Public Class ButtonBar
        Inherits Control

        Private _tc As TextControl
        Private ReadOnly _strip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden}
        Private ReadOnly _font As New ToolStripComboBox With {.Width = 150, .DropDownStyle = ComboBoxStyle.DropDown}
        Private ReadOnly _size As New ToolStripComboBox With {.Width = 50}
        Private _updating As Boolean

        Public Sub New()
            For Each fam In FontFamily.Families
                _font.Items.Add(fam.Name)
            Next
            _size.Items.AddRange(New Object() {"8", "9", "10", "11", "12", "14", "16", "18", "20", "24", "28", "36"})
            _strip.Items.Add(_font)
            _strip.Items.Add(_size)
            AddButton("G", FontStyle.Bold, Sub() _tc.Selection.Bold = Not _tc.Selection.Bold)
            AddButton("C", FontStyle.Italic, Sub() _tc.Selection.Italic = Not _tc.Selection.Italic)
            AddButton("S", FontStyle.Underline, Sub() _tc.Selection.Underline = If(_tc.Selection.Underline = FontUnderlineStyle.None, FontUnderlineStyle.Single, FontUnderlineStyle.None))
            _strip.Items.Add(New ToolStripSeparator())
            AddButton("≡←", FontStyle.Regular, Sub() _tc.Selection.SetAlignment(HorizontalAlignment.Left))
            AddButton("≡", FontStyle.Regular, Sub() _tc.Selection.SetAlignment(HorizontalAlignment.Center))
            AddButton("→≡", FontStyle.Regular, Sub() _tc.Selection.SetAlignment(HorizontalAlignment.Right))
            AddHandler _font.SelectedIndexChanged, Sub() If Not _updating AndAlso _tc IsNot Nothing Then _tc.Selection.FontName = _font.Text
            AddHandler _size.SelectedIndexChanged, Sub()
                                                       Dim v As Single
                                                       If Not _updating AndAlso _tc IsNot Nothing AndAlso Single.TryParse(_size.Text, v) Then _tc.Selection.FontSize = CInt(v * 20)
                                                   End Sub
            Controls.Add(_strip)
        End Sub

        Private Sub AddButton(text As String, style As FontStyle, action As Action)
            Dim b As New ToolStripButton(text) With {.Font = New Font(Font, style)}
            AddHandler b.Click, Sub() If _tc IsNot Nothing Then action() : _tc.Box.Focus()
            _strip.Items.Add(b)
        End Sub

        Friend Sub Attach(tc As TextControl)
            _tc = tc
            UpdateState()
        End Sub

        Friend Sub UpdateState()
            If _tc Is Nothing Then Return
            _updating = True
            Dim f = If(_tc.SelectionFont(), _tc.Font)
            _font.Text = f.Name
            _size.Text = f.SizeInPoints.ToString("0.#")
            _updating = False
        End Sub
    End Class

    Public Class RulerBar
        Inherits Control

        Private _tc As TextControl
        Public Property Alignment As RulerBarAlignment = RulerBarAlignment.Top

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
            BackColor = SystemColors.Control
        End Sub

        Friend Sub Attach(tc As TextControl)
            _tc = tc
            Invalidate()
        End Sub

        ''' <summary>Draws centimetre marks; the part outside the page margins is shaded.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ' Only centimetre marks and numbers are drawn, and the bar handles no mouse input.
            ' Unlike TX Text Control's RulerBar, indents and tab stops cannot be set or dragged on
            ' it in this stub.
            MyBase.OnPaint(e)
            If _tc Is Nothing Then Return
            Dim vertical = (Alignment And RulerBarAlignment.Left) <> 0
            Dim zoom = _tc.ZoomFactor / 100.0F
            Dim pxPerMm = 96 / 25.4F * zoom
            Dim lengthMm = If(vertical, _tc.PageHeightMm, _tc.PageWidthMm)
            Dim m0 = If(vertical, _tc.MarginsMm(0), _tc.MarginsMm(2))
            Dim m1 = If(vertical, _tc.MarginsMm(1), _tc.MarginsMm(3))
            Dim g = e.Graphics
            Using shade As New SolidBrush(Color.FromArgb(200, 200, 200))
                If vertical Then
                    g.FillRectangle(Brushes.White, 2, 0, Width - 4, CInt((lengthMm - m0 - m1) * pxPerMm))
                Else
                    g.FillRectangle(Brushes.White, 0, 2, CInt((lengthMm - m0 - m1) * pxPerMm), Height - 4)
                End If
            End Using
            For mm = 0 To CInt(lengthMm - m0 - m1) Step 5
                Dim p = CInt(mm * pxPerMm)
                Dim len = If(mm Mod 10 = 0, 8, 4)
                If vertical Then
                    g.DrawLine(Pens.Gray, Width - len, p, Width, p)
                    If mm Mod 10 = 0 AndAlso mm > 0 Then g.DrawString((mm \ 10).ToString(), SystemFonts.SmallCaptionFont, Brushes.Black, 1, p - 6)
                Else
                    g.DrawLine(Pens.Gray, p, Height - len, p, Height)
                    If mm Mod 10 = 0 AndAlso mm > 0 Then g.DrawString((mm \ 10).ToString(), SystemFonts.SmallCaptionFont, Brushes.Black, p - 4, 1)
                End If
            Next
        End Sub
    End Class

    Public Class StatusBar
        Inherits Control

        Private _tc As TextControl
        Public Property BorderStyle As StatusBarBorderStyle

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        End Sub

        Friend Sub Attach(tc As TextControl)
            _tc = tc
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If (BorderStyle And StatusBarBorderStyle.Sunken) <> 0 Then ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.SunkenOuter)
            If _tc Is Nothing Then Return
            Dim ip = _tc.InputPosition
            Dim s = $"Pagina {ip.Page}    Riga {ip.Line}    Colonna {ip.Column + 1}    Zoom {_tc.ZoomFactor}%"
            If _tc.InsertionMode = InsertionMode.Overwrite Then s &= "    SSC"
            e.Graphics.DrawString(s, Font, SystemBrushes.ControlText, 4, 3)
        End Sub
    End Class

End Namespace
