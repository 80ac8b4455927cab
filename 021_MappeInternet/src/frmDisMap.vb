' Shows an online map page inside an embedded WebView2 browser, where the user can search a place,
' centre the view on the survey and export the shapes drawn on the map. The constructor builds the
' browser before the form appears. Load then checks for a connection and navigates to a temp copy
' of an HTML template, with the map key put into that copy. The buttons drive the page by running
' JavaScript functions it defines through ExecuteScriptAsync. Export polls the page until it
' reports completion, splits four lists through estrai and the shared StrEstr array, and writes
' them to dismapgoog.tmp.
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports System.Threading
Imports System.Text
Imports System.Net
Imports System.IO

Public Class frmDisMap
    ''' <summary>
    ''' Survey centre in radians, set by the caller; ZoomSuRilievo converts it to degrees before
    ''' sending it to the page.
    ''' </summary>
    Public LatC, LonC As Double

    Private _webViewGoogle As WebView2
    Private _environmentGoogle As CoreWebView2Environment
    ''' <summary>
    ''' Becomes True when a navigation completes. The close paths dispose the browser only when it
    ''' is True.
    ''' </summary>
    Private WebViewGoogleReady As Boolean = False

    Private ThpResDir As String
    Private ThpTempDir As String
    Private KeyGoog As String
    ''' <summary>
    ''' Read from the user's saved settings with a default of 2, and forced to 1 or 2.
    ''' </summary>
    Private OrigHtm As Int16

    ''' <summary>
    ''' Filled by estrai and read by LeggiEntitaCAD right after each call. Every call overwrites the
    ''' previous split.
    ''' </summary>
    Private StrEstr() As String

    Public Sub New(ByVal ResDir As String, TempDir As String, ByVal KGoog As String)

        ' Questa chiamata è richiesta dalla finestra di progettazione.
        ThpResDir = ResDir
        ThpTempDir = TempDir
        KeyGoog = KGoog

        InitializeComponent()
        ' Must run after InitializeComponent, because it adds the browser to Controls and places
        ' it using BtnReloadGoogle and BtnClose.
        InitializeWebViewGoogle() ' finestra google

        ' Controllare ricordato se servizio mappe a 1 o a 2
        OrigHtm = Convert.ToInt16(GetSetting("DrasanexN", "mappe", "orightm", "2"))
        If Not OrigHtm = 1 And Not OrigHtm = 2 Then OrigHtm = 2
        ' Questa chiamata è richiesta da Progettazione Windows Form.
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    Private Sub frmDisMap_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim myDiffW, myDiffH As Int16

        Cursor.Current = Cursors.WaitCursor
        Me.BackColor = GetColorTheme(1)

        ' The outer size minus the client size gives the border and title bar, so the client area
        ' can end 9 px past BtnClose. For example, Left 700, Width 80 and a 16 px border give a
        ' form width of 805.
        myDiffW = Me.Width - Me.ClientRectangle.Width
        myDiffH = Me.Height - Me.ClientRectangle.Height

        Me.Width = BtnClose.Left + BtnClose.Width + myDiffW + 9
        Me.Height = BtnClose.Top + BtnClose.Height + myDiffH + 9

        ' Navigation happens only when the probe succeeds. Otherwise the browser stays empty and
        ' the buttons act on a blank page.
        If CheckForInternetConnection() = True Then
            CaricaPaginaRilievo()
        Else
            MessageBox.Show("Questa funzione richiede una connessione Internet Attiva", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub frmDisMap_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Using myBrush As New SolidBrush(SystemColors.ControlDarkDark)
            ' Filling a rectangle 3 px larger on each side behind the browser leaves a dark 3 px
            ' frame around it.
            e.Graphics.FillRectangle(myBrush, _webViewGoogle.Left - 3, _webViewGoogle.Top - 3, _webViewGoogle.Width + 6, _webViewGoogle.Height + 6)

        End Using

        Using myPen As Pen = New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(myPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        ' Closing by this button removes any export file. Only the close at the end of
        ' LeggiEntitaCAD leaves the file in place for the caller.
        If File.Exists(ThpTempDir & "\dismapgoog.tmp") = True Then File.Delete(ThpTempDir & "\dismapgoog.tmp")
        _webViewGoogle.Visible = False
        ' Dispose runs only after at least one navigation has completed.
        If WebViewGoogleReady = True Then _webViewGoogle.Dispose()
        Me.Close()
    End Sub

    Private Sub BtnReloadGoogle_Click(sender As Object, e As EventArgs) Handles BtnReloadGoogle.Click
        RicaricaGoogle()
    End Sub

    Private Sub BtnFinLocGoogle_Click(sender As Object, e As EventArgs) Handles BtnFinLocGoogle.Click
        TrovaIndirizzoGoogle()
    End Sub

    Private Sub BtnFindCAD_Click(sender As Object, e As EventArgs) Handles BtnFindCAD.Click
        LeggiEntitaCAD()
    End Sub

    Private Sub BtnZoomRil_Click(sender As Object, e As EventArgs) Handles BtnZoomRil.Click
        ZoomSuRilievo()
    End Sub


#Region "GOOGLE_MAPS"

    ''' <summary>
    ''' Copies the template line by line, trimming each line and replacing the placeholder token
    ''' with KeyGoog. The output goes to thpdrawgoog.html in the temp folder, and the path is
    ''' returned through FileHtmKey. If the template is absent, the fallback page path is returned
    ''' without checking that it exists.
    ''' </summary>
    Private Sub CreaPaginaGoogleConChiave(ByRef FileHtmKey As String)
        Dim StrIni As String, StrTmp As String
        Dim NomFil As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\googlemap_draw.htm"

        If File.Exists(NomFil) = True Then
            ' converte nel file definitivo con chiave
            FileHtmKey = ThpTempDir & "\thpdrawgoog.html"
            Using myStreamRead As New StreamReader(NomFil, System.Text.Encoding.Default)
                Using myStreamWrite = New StreamWriter(FileHtmKey, False, System.Text.Encoding.Default)
                    Do While myStreamRead.EndOfStream = False
                        StrIni = myStreamRead.ReadLine.Trim
                        If StrIni.IndexOf("~*~GoogleMapsKey~*~") >= 0 Then
                            StrTmp = StrIni.Replace("~*~GoogleMapsKey~*~", KeyGoog)
                            myStreamWrite.WriteLine(StrTmp)
                        Else
                            myStreamWrite.WriteLine(StrIni)
                        End If
                    Loop
                End Using
            End Using
        Else
            FileHtmKey = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\no_google.htm"
        End If

    End Sub

    ''' <summary>
    ''' Sends a request with a 5 second timeout. GetResponse throws on error statuses and on
    ''' timeouts, so every failure is caught and returns False.
    ''' </summary>
    Private Function CheckForInternetConnection() As Boolean
        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            request.Timeout = 5000
            request.Credentials = CredentialCache.DefaultCredentials
            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub CaricaPaginaRilievo()
        Dim FileHtmWithKey As String = ""
        CreaPaginaGoogleConChiave(FileHtmWithKey)

        Try
            ' An absolute local path becomes a file URI. A path that cannot form an absolute URI
            ' throws and is reported here.
            _webViewGoogle.Source = New Uri(FileHtmWithKey, UriKind.Absolute)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Errore imprevisto con Google Maps", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

    End Sub

    Private Sub RicaricaGoogle()
        ' Stops any navigation in progress, then reloads the current page.
        _webViewGoogle.Stop()
        _webViewGoogle.Reload()

    End Sub

    Private Sub TrovaIndirizzoGoogle()
        Dim MyLoc$
        MyLoc = TxtLocGoogle.Text.Trim
        ' The hint text counts as empty input, because the box is reset to it after every search.
        If MyLoc = "" Or MyLoc = "Inserire località" Then
            MessageBox.Show("Inserire una località valida", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        TxtLocGoogle.Text = "Inserire località"
        Try
            ' Backslashes are escaped before single quotes, so the backslash added for a quote is
            ' not doubled. For example, O'Brien becomes 'O\'Brien' inside the JavaScript string
            ' literal.
            Dim retVal As String = "findAddress('" & MyLoc.Replace("\", "\\").Replace("'", "\'") & "',17);"
            ' The call is not awaited, so the Try sees only errors raised while starting the
            ' script.
            _webViewGoogle.ExecuteScriptAsync(retVal)
        Catch ex As Exception
            MessageBox.Show("Impossibile visualizzare il ricevitore." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

    End Sub

    Private Sub ZoomSuRilievo()
        Dim myLatC, myLonC As String
        ' Converts radians to degrees and replaces the culture's decimal comma with a dot for
        ' JavaScript. For example, 0.7854 rad gives about 45.0001, and under Italian culture
        ' "45,0001" becomes "45.0001".
        myLatC = (LatC * 180 / Math.PI).ToString.Trim.Replace(",", ".")
        myLonC = (LonC * 180 / Math.PI).ToString.Trim.Replace(",", ".")
        Try
            Dim retVal As String = "zoomToLL('" & myLatC & "','" & myLonC & "',18);"
            _webViewGoogle.ExecuteScriptAsync(retVal)
        Catch ex As Exception
            MessageBox.Show("Impossibile identificare la zona del rilievo." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Splits StriTot on the literal separator cr, keeps the pieces in StrEstr and returns their
    ''' count. Split always returns at least one piece: "" gives 1, and "2|a|b|" gives 4, the last
    ''' one empty.
    ''' </summary>
    Private Function estrai(ByVal cr$, ByVal StriTot$) As Int16
        Dim MySti() As String = {cr$}
        StrEstr = StriTot.Split(MySti, StringSplitOptions.None)
        Try
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch
            estrai = 0
        End Try
    End Function


    ''' <summary>
    ''' Creates the browser environment and the control synchronously, sizes the control against the
    ''' layout at construction time, and starts core initialization.
    ''' </summary>
    Private Sub InitializeWebViewGoogle()
        ' Creazione dell'ambiente CoreWebView2
        Dim PathTmpEd As String = System.IO.Path.GetTempPath & "thptmpedge"
        ' Define the CoreWebView2EnvironmentOptions
        Dim options As CoreWebView2EnvironmentOptions = New CoreWebView2EnvironmentOptions("--incognito ", Nothing, Nothing, False, Nothing)
        ' The environment arrives through this thread's message queue, so messages are pumped until
        ' it exists; the user data folder is thptmpedge under the system temp path.
        Dim env = CoreWebView2Environment.CreateAsync(Nothing, PathTmpEd, options)
        Do Until env.IsCompleted : Application.DoEvents() : Thread.Sleep(10) : Loop
        ' If environment creation failed, Result throws an AggregateException that propagates out
        ' of the constructor.
        _environmentGoogle = env.Result

        ' Creazione di un'istanza di WebView2
        _webViewGoogle = New WebView2()
        _webViewGoogle.Name = "webViewGoogle"
        ' The handlers are attached before the control is added and initialized, so no event fires
        ' before they are in place.
        AddHandler _webViewGoogle.CoreWebView2InitializationCompleted, AddressOf WebViewGoogle_CoreWebView2InitializationCompleted
        AddHandler _webViewGoogle.NavigationCompleted, AddressOf WebViewGoogle_NavigationCompleted

        ' add component
        Me.Controls.Add(_webViewGoogle)
        _webViewGoogle.Parent = Me

        ' set dimensions
        _webViewGoogle.Dock = DockStyle.None
        ' Places the browser 6 px below the reload button and 6 px from the left, down to 3 px
        ' above the bottom edge. It leaves a column for BtnClose plus 12 px on the right. The
        ' sizes are taken before Load resizes the form.
        _webViewGoogle.Top = BtnReloadGoogle.Top + BtnReloadGoogle.Height + 6
        _webViewGoogle.Left = 6
        _webViewGoogle.Height = Me.ClientRectangle.Height - _webViewGoogle.Top - 3
        _webViewGoogle.Width = Me.ClientRectangle.Width - _webViewGoogle.Left - Me.BtnClose.Width - 12

        ' Assicurarsi che il controllo webViewGoogle abbia l'ambiente
        _webViewGoogle.EnsureCoreWebView2Async(_environmentGoogle)

    End Sub

    Private Sub WebViewGoogle_CoreWebView2InitializationCompleted(ByVal sender As Object, ByVal e As CoreWebView2InitializationCompletedEventArgs)
    End Sub

    Private Sub WebViewGoogle_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' Set on every completed navigation, whether or not that navigation succeeded.
        WebViewGoogleReady = True  ' la chiamata è asincrona

        Try
            ' Hides the page body's scrollbars so the map fills the control.
            Dim retVal As String = "document.querySelector('body').style.overflow='hidden'"
            _webViewGoogle.ExecuteScriptAsync(retVal)
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads a saved "R,G,B" string for types 1 to 4 and splits it at the first and last comma. For
    ''' "218,222,230", red is the text before index 3, green is the 3 characters after it, and blue
    ''' is "230". Other types give black, and any parse error gives Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Dim MySetting$
        Dim RedC, GreenC, BlueC As Int16

        Try
            Select Case TypeC
                Case 1
                    MySetting = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    MySetting = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    MySetting = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    MySetting = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    MySetting = "0,0,0"
            End Select
            MySetting = MySetting.Trim
            RedC = CInt(MySetting.Substring(0, MySetting.IndexOf(",")))
            GreenC = CInt(MySetting.Substring(MySetting.IndexOf(",") + 1, MySetting.LastIndexOf(",") - MySetting.IndexOf(",") - 1))
            BlueC = CInt(MySetting.Substring(MySetting.LastIndexOf(",") + 1))
            Return Color.FromArgb(CInt(RedC), CInt(GreenC), CInt(BlueC))
        Catch
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Runs export in three phases: trigger ExportOverlays, poll exportstatus until it reads
    ''' finish, then read four element lists into the temp file. After a successful write it hides
    ''' and disposes the browser and closes the form.
    ''' </summary>
    Private Async Sub LeggiEntitaCAD()
        Dim StrTmp$
        Dim j, StrPunt As Int16

        Try
            Dim retVal As String = "ExportOverlays();"
            Await _webViewGoogle.ExecuteScriptAsync(retVal)
        Catch ex As Exception
            MessageBox.Show("Impossibile leggere le entità disegnate." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        Try
            Do While True
                Dim retVaX As String = "document.getElementById('exportstatus').innerHTML;"
                ' ExecuteScriptAsync returns JSON, so a string result arrives wrapped in double
                ' quotes. Those quotes are stripped before the comparison with finish. The loop
                ' pumps messages and sleeps 50 ms per round.
                StrTmp = Await _webViewGoogle.ExecuteScriptAsync(retVaX)
                Application.DoEvents() : Thread.Sleep(50)
                If IsNothing(StrTmp) Then Continue Do
                StrTmp = StrTmp.Replace("""", "")
                If StrTmp = "finish" Then
                    Exit Do
                Else
                    Continue Do
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show("Impossibile leggere le entità disegnate." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        Try
            'Condizione False quindi legge gli elementi
            Dim TmpFil As String = ThpTempDir & "\dismapgoog.tmp"
            If File.Exists(TmpFil) = True Then File.Delete(TmpFil)
            Using myStreamWrite As StreamWriter = New StreamWriter(TmpFil, False, System.Text.Encoding.Default)
                ' [polyline]
                Dim retVaX As String = "document.getElementById('listpolyline').innerHTML;"
                StrTmp = Await _webViewGoogle.ExecuteScriptAsync(retVaX)
                If Not IsNothing(StrTmp) Then
                    StrTmp = StrTmp.Replace("""", "")
                    ' Each list is "|"-separated with a leading count. Val reads the count, and
                    ' Val of "" is 0, so an empty list writes no section. For example, "2|a|b|"
                    ' splits into 4 pieces, and the file gets [polyline], 2, a and b, with the
                    ' trailing empty piece skipped.
                    StrPunt = estrai("|", StrTmp)
                    If Val(StrEstr(0)) > 0 Then
                        myStreamWrite.WriteLine("[polyline]")
                        myStreamWrite.WriteLine(StrEstr(0))
                        For j = 1 To StrPunt - 2
                            myStreamWrite.WriteLine(StrEstr(j))
                        Next
                    End If
                End If

                ' [polygon]
                Dim retVba As String = "document.getElementById('listpolygon').innerHTML;"
                ' The polygon list is parsed the same way. Its section header lets the file's
                ' reader tell the shape types apart.
                StrTmp = Await _webViewGoogle.ExecuteScriptAsync(retVba)
                If Not IsNothing(StrTmp) Then
                    StrTmp = StrTmp.Replace("""", "")
                    StrPunt = estrai("|", StrTmp)
                    If Val(StrEstr(0)) > 0 Then
                        myStreamWrite.WriteLine("[polygon]")
                        myStreamWrite.WriteLine(StrEstr(0))
                        For j = 1 To StrPunt - 2
                            myStreamWrite.WriteLine(StrEstr(j))
                        Next
                    End If
                End If

                ' [circle]
                Dim retVbb As String = "document.getElementById('listcircle').innerHTML;"
                ' Circles use the same count-and-items format under their own header.
                StrTmp = Await _webViewGoogle.ExecuteScriptAsync(retVbb)
                If Not IsNothing(StrTmp) Then
                    StrTmp = StrTmp.Replace("""", "")
                    StrPunt = estrai("|", StrTmp)
                    If Val(StrEstr(0)) > 0 Then
                        myStreamWrite.WriteLine("[circle]")
                        myStreamWrite.WriteLine(StrEstr(0))
                        For j = 1 To StrPunt - 2
                            myStreamWrite.WriteLine(StrEstr(j))
                        Next
                    End If
                End If

                ' [rectangle]
                Dim retVbc As String = "document.getElementById('listrectangle').innerHTML;"
                ' Rectangles use the same count-and-items format under their own header.
                StrTmp = Await _webViewGoogle.ExecuteScriptAsync(retVbc)
                If Not IsNothing(StrTmp) Then
                    StrTmp = StrTmp.Replace("""", "")
                    StrPunt = estrai("|", StrTmp)
                    If Val(StrEstr(0)) > 0 Then
                        myStreamWrite.WriteLine("[rectangle]")
                        myStreamWrite.WriteLine(StrEstr(0))
                        For j = 1 To StrPunt - 2
                            myStreamWrite.WriteLine(StrEstr(j))
                        Next
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Impossibile leggere le entità disegnate." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        ' This close path leaves dismapgoog.tmp in place, unlike BtnClose_Click.
        _webViewGoogle.Visible = False
        If WebViewGoogleReady = True Then _webViewGoogle.Dispose()
        Me.Close()

    End Sub


End Class
