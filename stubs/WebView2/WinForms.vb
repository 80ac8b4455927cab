' Stand-in for Microsoft.Web.WebView2.WinForms.WebView2, the Edge browser control, which cannot run
' under Mono. It loads the page named by Source (a local file or an http address), shows it as
' formatted text (title, headings, paragraphs, table rows; scripts and styles left out) and keeps
' the page's elements by id, so that ExecuteScriptAsync can answer
' "document.getElementById('id').innerHTML;" with the JSON-quoted value. A page holding an element
' with id "map" is shown as a map instead (MapPage.vb), whose page functions run natively.
' Any other script gives "null".
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports Microsoft.Web.WebView2.Core

Namespace Microsoft.Web.WebView2.WinForms

    Partial Public Class WebView2
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _view As New RichTextBox With {.ReadOnly = True, .Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None, .BackColor = Color.White}
        Private ReadOnly _elements As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Private _source As Uri
        Private _initPending As Boolean
        Private _zoom As Double = 1.0

        Public Event CoreWebView2InitializationCompleted As EventHandler(Of CoreWebView2InitializationCompletedEventArgs)
        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)

        Public Sub New()
            Controls.Add(_view)
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property AllowExternalDrop As Boolean = True
        Public Property CreationProperties As CoreWebView2CreationProperties

        Public Property DefaultBackgroundColor As Color
            Get
                Return _view.BackColor
            End Get
            Set(value As Color)
                _view.BackColor = value
            End Set
        End Property

        Public Property ZoomFactor As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                _zoom = value
                If value > 0 Then _view.ZoomFactor = CSng(value)
            End Set
        End Property

        ''' <summary>Setting it loads the page and then raises NavigationCompleted (IsSuccess = the page could be read).</summary>
        Public Property Source As Uri
            Get
                Return _source
            End Get
            Set(value As Uri)
                _source = value
                Dim ok As Boolean = False
                Try
                    Dim html As String
                    If value.IsFile Then
                        html = IO.File.ReadAllText(value.LocalPath, System.Text.Encoding.Default)
                    Else
                        Using wc As New Net.WebClient()
                            html = wc.DownloadString(value)
                        End Using
                    End If
                    ShowHtml(html)
                    ok = True
                    OpenMap(html)
                Catch ex As Exception
                    _elements.Clear()
                    _view.Text = ex.Message
                    OpenMap("")
                End Try
                Post(Sub() RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs(ok)))
            End Set
        End Property

        Public Function EnsureCoreWebView2Async(Optional environment As CoreWebView2Environment = Nothing) As Task
            If IsHandleCreated Then
                Post(Sub() RaiseEvent CoreWebView2InitializationCompleted(Me, New CoreWebView2InitializationCompletedEventArgs(True, Nothing)))
            Else
                _initPending = True
            End If
            Return Task.FromResult(True)
        End Function

        Public Function ExecuteScriptAsync(javaScript As String) As Task(Of String)
            Dim m = Regex.Match(javaScript, "^\s*document\.getElementById\(\s*['""]([^'""]+)['""]\s*\)\.innerHTML\s*;?\s*$")
            Dim answer As String = "null"
            If m.Success AndAlso _elements.ContainsKey(m.Groups(1).Value) Then answer = JsonQuote(_elements(m.Groups(1).Value))
            If Not m.Success Then RunPageFunction(javaScript)
            Return Task.FromResult(answer)
        End Function

        ''' <summary>Stops loading: pages load at once here, so nothing is left to stop.</summary>
        Public Sub [Stop]()
        End Sub

        ''' <summary>Loads the page named by Source again, as setting Source does (a map page starts from its own view).</summary>
        Public Sub Reload()
            If _source IsNot Nothing Then Source = _source
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If _initPending Then
                _initPending = False
                Post(Sub() RaiseEvent CoreWebView2InitializationCompleted(Me, New CoreWebView2InitializationCompletedEventArgs(True, Nothing)))
            End If
        End Sub

        Private Sub Post(action As Action)
            If IsHandleCreated Then BeginInvoke(action) Else action()
        End Sub

        ''' <summary>Lays the page out as text: title in bold, one line per block element, cells split by tabs.</summary>
        Private Sub ShowHtml(html As String)
            _elements.Clear()
            For Each m As Match In Regex.Matches(html, "<(\w+)[^>]*\bid\s*=\s*['""]([^'""]+)['""][^>]*>(?=(.*?)</\1>)", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                _elements(m.Groups(2).Value) = m.Groups(3).Value
            Next
            Dim title = Regex.Match(html, "<title[^>]*>(.*?)</title>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim body = Regex.Replace(html, "<(head|script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "\s+", " ")
            body = Regex.Replace(body, "<br\s*/?>|</(p|div|tr|h\d|li|table|caption)>", vbLf, RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "</t[dh]>", vbTab, RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "<img[^>]*\balt\s*=\s*['""]([^'""]*)['""][^>]*>", "[$1]", RegexOptions.IgnoreCase)
            body = Regex.Replace(body, "<[^>]+>", "")
            body = Net.WebUtility.HtmlDecode(body)
            body = Regex.Replace(body, "[ \t]*\n[ \t]*", vbLf)
            body = Regex.Replace(body, "\n{3,}", vbLf & vbLf).Trim()
            _view.Clear()
            Dim baseFont = _view.Font
            If title.Success Then
                _view.SelectionFont = New Font(baseFont.FontFamily, baseFont.Size * 1.4F, FontStyle.Bold)
                _view.AppendText(Net.WebUtility.HtmlDecode(title.Groups(1).Value.Trim()) & vbLf & vbLf)
                _view.SelectionFont = baseFont
            End If
            _view.AppendText(body)
            _view.Select(0, 0)
        End Sub

        Private Shared Function JsonQuote(s As String) As String
            Dim sb As New System.Text.StringBuilder("""")
            For Each c As Char In s
                Select Case c
                    Case """"c : sb.Append("\""")
                    Case "\"c : sb.Append("\\")
                    Case ControlChars.Lf : sb.Append("\n")
                    Case ControlChars.Cr : sb.Append("\r")
                    Case ControlChars.Tab : sb.Append("\t")
                    Case Else
                        If AscW(c) < 32 Then sb.Append("\u" & AscW(c).ToString("x4")) Else sb.Append(c)
                End Select
            Next
            Return sb.Append("""").ToString()
        End Function
    End Class

End Namespace
