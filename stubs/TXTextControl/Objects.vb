' Stand-in for TX Text Control's anchored objects and document parts: images and text frames
' (shown in the text as pictures that move with it), the single section with its header and
' footer (printed on every page), and the character and line collections used to scroll to a text
' position. Only the members 010_NorbeRix calls exist.
Namespace TXTextControl

    Public MustInherit Class FrameBase
        Inherits Anchor
        Friend Tc As TextControl
        Friend Length As Integer

        Public Property InsertionMode As FrameInsertionMode = FrameInsertionMode.AsCharacter

        ''' <summary>The picture shown in the text for this object.</summary>
        Friend MustOverride Function Render() As Bitmap

        ''' <summary>Puts the object into the text at a position (replacing its old place when it is already there): it holds a run of
        ''' em spaces as wide and high as its picture, and the control draws the picture over them.</summary>
        Friend Sub Place(pos As Integer, replace As Boolean)
            Dim bmp = Render()
            Dim pts = Math.Max(4.0F, bmp.Height * 0.75F / 1.2F)
            Dim emPx = pts / 0.75F
            Dim n = Math.Max(1, CInt(Math.Ceiling(bmp.Width / emPx)))
            Dim oldLen = If(replace, Length, 0)
            Tc.Anchors.Remove(Me)
            Tc.ReplaceRange(pos, oldLen, New String(ChrW(&H2003), n))
            Tc.Box.Select(pos, n)
            Tc.Box.SelectionFont = New Font(Tc.Font.FontFamily, pts)
            Start = pos
            Length = n
            Tc.Anchors.Add(Me)
            Tc.Box.Select(pos + n, 0)
            Tc.Box.Invalidate()
            Tc.NotifyFormatChanged()
        End Sub

    End Class

    Public Class Image
        Inherits FrameBase
        Friend Bitmap As Bitmap
        Friend Alignment As HorizontalAlignment = HorizontalAlignment.Left

        ''' <summary>An image whose file is asked for when it is added.</summary>
        Public Sub New()
        End Sub

        Public Sub New(image As System.Drawing.Image)
            Bitmap = New Bitmap(image)
        End Sub

        Friend Overrides Function Render() As Bitmap
            Return Bitmap
        End Function

        Friend Sub Resize(w As Integer, h As Integer)
            Dim b As New Bitmap(w, h)
            Using g = Graphics.FromImage(b)
                g.DrawImage(Bitmap, 0, 0, w, h)
            End Using
            Bitmap = b
            Place(Start, True)
        End Sub
    End Class

    Public Class ImageCollection
        Private ReadOnly _tc As TextControl
        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        ''' <summary>Adds an image at a text position (-1: the input position).</summary>
        Public Function Add(image As Image, textPosition As Integer) As Boolean
            Return Add(image, HorizontalAlignment.Left, textPosition, ImageInsertionMode.AsCharacter)
        End Function

        Public Function Add(image As Image, alignment As HorizontalAlignment, textPosition As Integer, insertionMode As ImageInsertionMode) As Boolean
            If image.Bitmap Is Nothing Then
                Using dlg As New OpenFileDialog With {.Filter = "Immagini (*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.tif)|*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.tif"}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return False
                    Using src = System.Drawing.Image.FromFile(dlg.FileName)
                        image.Bitmap = New Bitmap(src)
                    End Using
                End Using
            End If
            image.Tc = _tc
            image.Alignment = alignment
            Dim pos = If(textPosition < 0, _tc.Box.SelectionStart, Math.Min(textPosition, _tc.Box.TextLength))
            image.Place(pos, False)
            If alignment <> HorizontalAlignment.Left Then
                _tc.Box.Select(pos, 0)
                _tc.Box.SelectionAlignment = If(alignment = HorizontalAlignment.Right, System.Windows.Forms.HorizontalAlignment.Right, System.Windows.Forms.HorizontalAlignment.Center)
                _tc.Box.Select(image.Start + image.Length, 0)
            End If
            Return True
        End Function

        ''' <summary>The selected image, or Nothing.</summary>
        Public Function GetItem() As Image
            Return TryCast(_tc.Frames.GetItem(), Image)
        End Function
    End Class

    Public Class TextFrame
        Inherits FrameBase
        Private _size As Size
        Private _back As Color = Color.White

        ''' <summary>A frame of the given size in twips.</summary>
        Public Sub New(size As Size)
            _size = size
        End Sub

        Public Property Size As Size
            Get
                Return _size
            End Get
            Set(value As Size)
                _size = value
                If Tc IsNot Nothing Then Place(Start, True)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(value As Color)
                _back = value
                If Tc IsNot Nothing Then Place(Start, True)
            End Set
        End Property

        Friend Overrides Function Render() As Bitmap
            Dim b As New Bitmap(Math.Max(8, _size.Width \ 15), Math.Max(8, _size.Height \ 15))
            Using g = Graphics.FromImage(b)
                g.Clear(_back)
                g.DrawRectangle(Pens.Gray, 0, 0, b.Width - 1, b.Height - 1)
            End Using
            Return b
        End Function
    End Class

    Public Class TextFrameCollection
        Private ReadOnly _tc As TextControl
        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        Public Function Add(frame As TextFrame, textPosition As Integer) As Boolean
            frame.Tc = _tc
            frame.Place(If(textPosition < 0, _tc.Box.SelectionStart, Math.Min(textPosition, _tc.Box.TextLength)), False)
            Return True
        End Function

        Public Function GetItem() As TextFrame
            Return TryCast(_tc.Frames.GetItem(), TextFrame)
        End Function
    End Class

    Public Class FrameCollection
        Private ReadOnly _tc As TextControl
        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        ''' <summary>The image or text frame selected, or just before the input position; Nothing when there is none.</summary>
        Public Function GetItem() As FrameBase
            Dim s = _tc.Box.SelectionStart, l = _tc.Box.SelectionLength
            For Each f In _tc.Anchors.OfType(Of FrameBase)()
                If (l > 0 AndAlso f.Start >= s AndAlso f.Start < s + l) OrElse (l = 0 AndAlso (f.Start = s OrElse f.Start + f.Length = s)) Then Return f
            Next
            Return Nothing
        End Function
    End Class

    Public Class SectionCollection
        Private ReadOnly _section As Section
        Friend Sub New(tc As TextControl)
            _section = New Section(tc)
        End Sub

        ''' <summary>The document has one section.</summary>
        Public Function GetItem() As Section
            Return _section
        End Function
    End Class

    Public Class Section
        Public ReadOnly Property Number As Integer = 1
        Public ReadOnly Property HeadersAndFooters As HeaderFooterCollection
        Friend Sub New(tc As TextControl)
            HeadersAndFooters = New HeaderFooterCollection(tc)
        End Sub
    End Class

    Public Class HeaderFooterCollection
        Private ReadOnly _tc As TextControl
        Private ReadOnly _items As New Dictionary(Of HeaderFooterType, HeaderFooter)
        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        Public Function GetItem(type As HeaderFooterType) As HeaderFooter
            Dim h As HeaderFooter = Nothing
            Return If(_items.TryGetValue(type, h), h, Nothing)
        End Function

        ''' <summary>Adds an (empty) header or footer; False when the section has one already.</summary>
        Public Function Add(type As HeaderFooterType) As Boolean
            If _items.ContainsKey(type) Then Return False
            _items(type) = New HeaderFooter(_tc, type)
            Return True
        End Function

        Friend Sub Clear()
            _items.Clear()
        End Sub
    End Class

    ''' <summary>A header or footer: one text printed at the top or bottom of every page.</summary>
    Public Class HeaderFooter
        Private ReadOnly _tc As TextControl
        Public ReadOnly Property Type As HeaderFooterType
        Friend Property Text As String = ""

        Friend Sub New(tc As TextControl, type As HeaderFooterType)
            _tc = tc
            Me.Type = type
        End Sub

        ''' <summary>Opens the header or footer for editing.</summary>
        Public Sub Activate()
            Using f As New Form With {.Text = If(Type = HeaderFooterType.Header, "Intestazione", "Piè di pagina"), .Width = 520, .Height = 220, .StartPosition = FormStartPosition.CenterParent, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
                Dim box As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .Text = Text.Replace(vbLf, vbCrLf)}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                f.Controls.Add(box)
                f.Controls.Add(ok)
                f.AcceptButton = ok
                If f.ShowDialog(_tc) = DialogResult.OK Then
                    Text = box.Text.Replace(vbCrLf, vbLf)
                    _tc.NotifyFormatChanged()
                End If
            End Using
        End Sub
    End Class

    Public Class TextChar
        Public ReadOnly Property Bounds As Rectangle
        Friend Sub New(b As Rectangle)
            Bounds = b
        End Sub
    End Class

    ''' <summary>The characters of the text, 1-based; each one's bounds are in twips from the document's top.</summary>
    Public Class TextCharCollection
        Private ReadOnly _tc As TextControl
        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _tc.Box.TextLength
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TextChar
            Get
                Dim i = index - 1
                Dim p = _tc.Box.GetPositionFromCharIndex(Math.Max(0, Math.Min(i, Math.Max(0, Count - 1))))
                Dim h = CInt(_tc.Box.Font.GetHeight())
                Return New TextChar(New Rectangle(p.X * 15, _tc.DocY(i) * 15, 8 * 15, h * 15))
            End Get
        End Property
    End Class

    Public Class Line
        Public ReadOnly Property TextBounds As Rectangle
        Friend Sub New(b As Rectangle)
            TextBounds = b
        End Sub
    End Class

    ''' <summary>The lines of the text, 1-based; each one's bounds are in twips from the document's top.</summary>
    Public Class LineCollection
        Private ReadOnly _tc As TextControl
        Friend Sub New(tc As TextControl)
            _tc = tc
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _tc.Box.GetLineFromCharIndex(_tc.Box.TextLength) + 1
            End Get
        End Property

        Default Public ReadOnly Property Item(number As Integer) As Line
            Get
                Dim first = Math.Max(0, _tc.Box.GetFirstCharIndexFromLine(Math.Max(0, number - 1)))
                Return New Line(New Rectangle(0, _tc.DocY(first) * 15, _tc.Box.Width * 15, CInt(_tc.Box.Font.GetHeight()) * 15))
            End Get
        End Property
    End Class

End Namespace
