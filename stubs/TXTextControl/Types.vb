' Stand-in for TX Text Control: the enumerations, settings and small value classes that
' 010_NorbeRix uses (stream types, units, page size and margins, input position, event arguments,
' paragraph/list/section formats). Only the members the editor calls exist.
Namespace TXTextControl

    <Flags>
    Public Enum StreamType
        RichTextFormat = 1
        HTMLFormat = 2
        PlainText = 4
        PlainAnsiText = 8
        AdobePDF = 16
    End Enum

    Public Enum CssSaveMode
        None = 0
        CreateFile = 1
        OverwriteFile = 2
    End Enum

    Public Enum MeasuringUnit
        Twips = 0
        Millimeter = 1
        Centimeter = 2
        Inch = 3
    End Enum

    <Flags>
    Public Enum FrameInsertionMode
        AsCharacter = 1
        DisplaceText = 2
        DisplaceCompleteLines = 4
        BelowTheText = 8
        AboveTheText = 16
        MoveWithText = 32
        FixedOnPage = 64
    End Enum

    <Flags>
    Public Enum ImageInsertionMode
        AsCharacter = 1
        DisplaceText = 2
        DisplaceCompleteLines = 4
        InsertWithoutLineSpacing = 8
        MoveWithText = 32
        FixedOnPage = 64
    End Enum

    Public Enum InsertionMode
        Insert = 0
        Overwrite = 1
    End Enum

    Public Enum ViewMode
        PageView = 0
        Draft = 1
        PageLayout = 2
    End Enum

    Public Enum HeaderFooterType
        Header = 1
        Footer = 2
    End Enum

    Public Enum FontUnderlineStyle
        None = 0
        [Single] = 1
        Doubled = 2
    End Enum

    Public Enum HorizontalAlignment
        Left = 0
        Right = 1
        Center = 2
        Justify = 3
    End Enum

    Public Enum ListType
        None = 0
        Bulleted = 1
        Numbered = 2
    End Enum

    Public Enum NumberFormat
        ArabicNumbers = 0
        CapitalLetters = 1
        Letters = 2
        RomanNumbers = 3
        SmallRomanNumbers = 4
    End Enum

    Public Enum TableAddPosition
        Before = 0
        After = 1
        Below = 2
    End Enum

    <Flags>
    Public Enum FindOptions
        None = 0
        MatchCase = 1
        Reverse = 2
    End Enum

    <Flags>
    Public Enum StatusBarBorderStyle
        None = 0
        Raised = 4
        Sunken = 1024
    End Enum

    <Flags>
    Public Enum RulerBarAlignment
        Top = 0
        Left = 131072
    End Enum

    ''' <summary>Filled by the Load overloads with the file read and its type ("" when the dialog is cancelled).</summary>
    Public Class LoadSettings
        Public Property LoadedFile As String = ""
        Public Property LoadedStreamType As StreamType
        Public Property CssFileName As String = ""
    End Class

    ''' <summary>Filled by the Save overloads with the file written and its type ("" when cancelled).</summary>
    Public Class SaveSettings
        Public Property SavedFile As String = ""
        Public Property SavedStreamType As StreamType
        Public Property CssFileName As String = ""
        Public Property CssSaveMode As CssSaveMode
    End Class

    ''' <summary>Page size in the control's PageUnit. The control's own instance writes through to the document.</summary>
    Public Class PageSize
        Friend Owner As TextControl
        Private _w, _h As Single

        Public Sub New(width As Single, height As Single)
            _w = width
            _h = height
        End Sub

        Friend Sub New(owner As TextControl)
            Me.Owner = owner
        End Sub

        Public Property Width As Single
            Get
                Return If(Owner Is Nothing, _w, Owner.FromMm(Owner.PageWidthMm))
            End Get
            Set(value As Single)
                If Owner Is Nothing Then _w = value Else Owner.PageWidthMm = Owner.ToMm(value)
            End Set
        End Property

        Public Property Height As Single
            Get
                Return If(Owner Is Nothing, _h, Owner.FromMm(Owner.PageHeightMm))
            End Get
            Set(value As Single)
                If Owner Is Nothing Then _h = value Else Owner.PageHeightMm = Owner.ToMm(value)
            End Set
        End Property
    End Class

    ''' <summary>Page margins in the control's PageUnit, written through to the document.</summary>
    Public Class PageMargins
        Private ReadOnly _owner As TextControl

        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        Public Property Top As Single
            Get
                Return _owner.FromMm(_owner.MarginsMm(0))
            End Get
            Set(value As Single)
                _owner.MarginsMm(0) = _owner.ToMm(value)
            End Set
        End Property

        Public Property Bottom As Single
            Get
                Return _owner.FromMm(_owner.MarginsMm(1))
            End Get
            Set(value As Single)
                _owner.MarginsMm(1) = _owner.ToMm(value)
            End Set
        End Property

        Public Property Left As Single
            Get
                Return _owner.FromMm(_owner.MarginsMm(2))
            End Get
            Set(value As Single)
                _owner.MarginsMm(2) = _owner.ToMm(value)
            End Set
        End Property

        Public Property Right As Single
            Get
                Return _owner.FromMm(_owner.MarginsMm(3))
            End Get
            Set(value As Single)
                _owner.MarginsMm(3) = _owner.ToMm(value)
            End Set
        End Property
    End Class

    ''' <summary>A position as page, line (1-based) and column (0-based); TextPosition is the 0-based character index and Location its point in twips from the document's top.</summary>
    Public Class InputPosition
        Public ReadOnly Property Page As Integer
        Public ReadOnly Property Line As Integer
        Public ReadOnly Property Column As Integer
        Public Property TextPosition As Integer = -1
        Public Property Location As Point

        Public Sub New(page As Integer, line As Integer, column As Integer)
            Me.Page = page
            Me.Line = line
            Me.Column = column
        End Sub

        Public Sub New(textPosition As Integer)
            Me.TextPosition = textPosition
        End Sub
    End Class

    Public Class ImageEventArgs
        Inherits EventArgs
        Public ReadOnly Property Image As Image
        Public Sub New(image As Image)
            Me.Image = image
        End Sub
    End Class

    Public Class TextFrameEventArgs
        Inherits EventArgs
        Public ReadOnly Property TextFrame As TextFrame
        Public Sub New(frame As TextFrame)
            TextFrame = frame
        End Sub
    End Class

    ''' <summary>Paragraph formatting of the selection (or of the paragraph at the input position).</summary>
    Public Class ParagraphFormat
        Private ReadOnly _owner As TextControl
        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        Public Property Alignment As HorizontalAlignment
            Get
                Return _owner.Selection.GetAlignment()
            End Get
            Set(value As HorizontalAlignment)
                _owner.Selection.SetAlignment(value)
            End Set
        End Property

        ''' <summary>Left indent in twips.</summary>
        Public Property LeftIndent As Integer
            Get
                Return _owner.Selection.GetIndent() * 15
            End Get
            Set(value As Integer)
                ' The twips value is integer-divided by 15 before it reaches the selection, so 100
                ' twips is passed on as 6 and the getter multiplies by 15 again; unlike TX Text
                ' Control's ParagraphFormat.LeftIndent, which takes the indent directly in twips,
                ' this stub keeps only steps of 15 twips and drops any remainder.
                _owner.Selection.SetIndent(value \ 15)
            End Set
        End Property
    End Class

    ''' <summary>Bullets and numbering of the selected paragraphs. The list marks are written into the text.</summary>
    Public Class ListFormat
        Private ReadOnly _owner As TextControl
        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        Public Property Type As ListType
            Get
                Return _owner.Selection.ListInfo().Type
            End Get
            Set(value As ListType)
                _owner.Selection.ApplyList(value, NumberFormat, Level)
            End Set
        End Property

        Public Property NumberFormat As NumberFormat
            Get
                Return _owner.Selection.ListInfo().Format
            End Get
            Set(value As NumberFormat)
                _owner.Selection.ApplyList(Type, value, Level)
            End Set
        End Property

        Public Property Level As Integer
            Get
                Return _owner.Selection.ListInfo().Level
            End Get
            Set(value As Integer)
                _owner.Selection.ApplyList(Type, NumberFormat, Math.Max(1, Math.Min(10, value)))
            End Set
        End Property

        ''' <summary>Indent of the list paragraphs in twips.</summary>
        Public Property LeftIndent As Integer
            Get
                Return _owner.Selection.GetIndent() * 15
            End Get
            Set(value As Integer)
                _owner.Selection.SetIndent(Math.Max(0, value \ 15))
            End Set
        End Property

        ''' <summary>Indent step of one list level, in twips.</summary>
        Public Property HangingIndent As Integer = 360
    End Class

    ''' <summary>Page format of the (single) section.</summary>
    Public Class SectionFormat
        Private ReadOnly _owner As TextControl
        Friend Sub New(owner As TextControl)
            _owner = owner
        End Sub

        Public ReadOnly Property PageMargins As PageMargins
            Get
                Return _owner.PageMargins
            End Get
        End Property

        Public ReadOnly Property PageSize As PageSize
            Get
                Return _owner.PageSize
            End Get
        End Property

        Public Property Landscape As Boolean
            Get
                Return _owner.Landscape
            End Get
            Set(value As Boolean)
                _owner.Landscape = value
            End Set
        End Property
    End Class

End Namespace
