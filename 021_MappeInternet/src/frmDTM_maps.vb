' Shows a map page in an embedded WebView2 browser and samples elevations over the visible map
' area into a regular grid. The constructor builds the WebView2 environment and the grid-size
' combos. Load writes the page from a template with the API key filled in, navigates to it and
' loads the EGM2008 geoid grid through CalcGPS. GeneraDTM reads the map's NE and SW corner text,
' walks the grid point by point, asks the page for each elevation and polls the 'altitude' element
' until new text appears. Results go into the public LatRad, LonRad and QtSLM arrays. The form
' then hides, so those arrays stay reachable together with DTM_ok and SistRif.
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports System.Net
Imports System.IO
Public Class frmDTM_maps
    ''' <summary>
    ''' Latitudes in radians filled by GeneraDTM, indexed from 1 in both dimensions, so row 0 and
    ''' column 0 stay zero. Rows run from the south edge northward and columns from the west edge
    ''' eastward.
    ''' </summary>
    Public LatRad(,) As Double
    Public LonRad(,) As Double
    ''' <summary>
    ''' Elevation text parsed with Val. 9999 marks a point whose value never changed within 100
    ''' polls. When the ellipsoidal option is checked and the geoid grid loaded, the EGM2008
    ''' undulation is added.
    ''' </summary>
    Public QtSLM(,) As Single
    ''' <summary>
    ''' Becomes True only at the end of a fully completed scan. The constructor and the close button
    ''' set it False.
    ''' </summary>
    Public DTM_ok As Boolean ' Il rilievo è avvenuto con successo
    ''' <summary>
    ''' GeneraDTM writes 1 or 2 from the radio buttons. Load enables the second option only when the
    ''' value read there is 3.
    ''' </summary>
    Public SistRif As Short ' 1 = UTM, 2= Sistema Libretto Attivo
    ''' <summary>
    ''' Read from the combo each time GeneraDTM or DimensioniGriglia runs. The scan produces
    ''' PassoN+1 rows and PassoE+1 columns.
    ''' </summary>
    Public PassoN As Short ' Passo di definito dall'utente
    Public PassoE As Short ' Passo di definito dall'utente
    ' DICHIARAZIONI PER WEBVIEW2
    Private _webViewGoogle As WebView2
    Private _environmentGoogle As CoreWebView2Environment
    ''' <summary>
    ''' Set on the first successful navigation. Closed disposes the browser only when it is True.
    ''' </summary>
    Private WebViewGoogleReady As Boolean = False
    ' DIRECTORY DEL PROGRAMMA
    Private ThpResDir As String
    Private ThpTempDir As String
    ''' <summary>
    ''' Substituted into the page template. One specific literal value also shows the info button.
    ''' </summary>
    Private KeyGoog As String
    ' COORDINATE DEL CENTRO DEL RILIEVO
    Private LatCentro As Double
    Private LonCentro As Double
    '
    Private fGPS As CalcGPS
    ''' <summary>
    ''' Result of loading the EGM2008 grid. It stays False without an Internet connection, which
    ''' disables the undulation correction.
    ''' </summary>
    Private GridLoad As Boolean
    '
    Private OrigHtm As Short
    '
    Private Interrompi As Boolean

    ''' <summary>
    ''' The paths, key and centre are stored before InitializeComponent. InitializeWebViewGoogle
    ''' must run after it because it positions the browser from BtnReloadGoogle and BtnClose.
    ''' </summary>
    Sub New(ByVal ResDir As String, ByVal TempDir As String, ByVal KGoog As String, ByVal LatC As Double, ByVal LonC As Double)

        ' Chiamata richiesta da Progettazione Windows Form.
        ThpResDir = ResDir
        ThpTempDir = TempDir
        KeyGoog = KGoog
        LatCentro = LatC
        LonCentro = LonC
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        InitializeComponent()
        ' INSERISCI IL CONTROL WEBVIEW2 POPOLANDO LE PROPRIETà TOP, LEFT, H E D 
        InitializeWebViewGoogle()
        ' GetSetting reads the VB per-user registry store. Any stored value other than 1 or 2 is
        ' replaced by 2.
        OrigHtm = Convert.ToInt16(GetSetting("DrasanexN", "mappe", "orightm", "2"))
        If OrigHtm <> 1 And OrigHtm <> 2 Then OrigHtm = 2
        DTM_ok = False
        ' Popola le combo per la scelta della griglia di campionamento
        Dim ind As Short
        ' East-west choices run 5..100 (20 items) and north-south 5..70 (14 items). Index 9
        ' selects "50" and index 6 selects "35".
        For ind = 5 To 100 Step 5
            GridEstOvest.Items.Add(ind.ToString.Trim)
        Next
        For ind = 5 To 70 Step 5
            GridNordSud.Items.Add(ind.ToString.Trim)
        Next
        GridEstOvest.SelectedIndex = 9
        GridNordSud.SelectedIndex = 6
        If KeyGoog = "#1234567890" Then
            BtnInfoGoog.Visible = True
        Else
            BtnInfoGoog.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' The page file is built first and its absolute path becomes the browser source. If the
    ''' template is missing, the fallback page path is used instead.
    ''' </summary>
    Private Sub CaricaPaginaRilievo()
        Dim FileHTM As String = ""
        CreaPaginaGoogleConChiave(FileHTM)
        Try
            _webViewGoogle.Source = New Uri(FileHTM, UriKind.Absolute)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Errore imprevisto con Google Maps", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the template line by line, trimming each line, into a file in the temp folder,
    ''' overwriting any previous one. Lines containing the placeholder get the key. Both sides use
    ''' Encoding.Default, so text round-trips in the system code page.
    ''' </summary>
    Private Sub CreaPaginaGoogleConChiave(ByRef FileHtmKey As String)
        ' Copia il file htm sostituendo la dicitura "~*~GoogleMapsKey~*~" con KeyGoog
        ' Apre il file predefinito
        Dim fileOrigHtm As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\googlemapdtm.htm"
        ' Verifica che esista nella directory Maps
        If File.Exists(fileOrigHtm) Then
            ' Lo crea in <%>temp
            FileHtmKey = ThpTempDir & "\thprilgoog.html"
            Dim tmpstr As String
            ' Accoda nel file di destinazione le informazioni predefinite del file di origine
            Using tfIN As New StreamReader(fileOrigHtm, System.Text.Encoding.Default)
                Using tfOUT As New StreamWriter(FileHtmKey, False, System.Text.Encoding.Default)
                    Do While tfIN.EndOfStream = False
                        tmpstr = tfIN.ReadLine.Trim
                        If tmpstr.IndexOf("~*~GoogleMapsKey~*~") >= 0 Then
                            tmpstr = tmpstr.Replace("~*~GoogleMapsKey~*~", KeyGoog)
                            tfOUT.WriteLine(tmpstr)
                        Else
                            tfOUT.WriteLine(tmpstr)
                        End If
                    Loop
                End Using
            End Using
            ' The image is copied next to the generated page, overwriting an earlier copy.
            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\cross.png") Then
                File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\cross.png", ThpTempDir & "\cross.png", True)
            End If
        Else
            ' With no template, the caller navigates to this fallback page and no temp files are
            ' written.
            FileHtmKey = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\no_google.htm"
        End If
    End Sub

    ''' <summary>
    ''' Reload re-fetches the current page only. The temp file is not regenerated, so key or
    ''' template changes need a new CaricaPaginaRilievo.
    ''' </summary>
    Private Sub RicaricaGoogle()
        _webViewGoogle.Stop()
        _webViewGoogle.Reload()
    End Sub

    ''' <summary>
    ''' Rejects an empty box or the prompt text, then resets the box to the prompt before searching.
    ''' </summary>
    Private Sub TrovaIndirizzoGoogle()
        Dim txtLoc As String = TxtLocGoogle.Text.Trim
        If txtLoc = "" Or txtLoc = "Inserire località" Then
            MessageBox.Show("Inserire una località valida", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        TxtLocGoogle.Text = "Inserire località"
        Try
            ' Richiama la funzione javascript per la ricerca dell'indirizzo
            Dim StrFunct As String = "findAddress('" & txtLoc.Replace("\", "\\").Replace("'", "\'") & "',17);"
            ' The call isn't awaited, so the Catch sees only exceptions thrown before the task is
            ' returned.
            _webViewGoogle.ExecuteScriptAsync(StrFunct)
        Catch ex As Exception
            MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception, including the 5-second timeout, or a status other than 200 counts as offline.
    ''' </summary>
    Private Function CheckForInternetConnection() As Boolean
        Try
            Dim request As HttpWebRequest = WebRequest.Create("http://www.google.com")
            request.Timeout = 5000
            request.Credentials = CredentialCache.DefaultCredentials
            Using response As HttpWebResponse = request.GetResponse()
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats with the given pattern, then swaps commas for dots so the decimal mark is a dot
    ''' whatever the locale. If the result is shorter than Campo, it is padded on the right.
    ''' Example: 12.5 with "0.00" under an Italian locale gives "12,50", then "12.50", and with
    ''' Campo 8 becomes "12.50   ".
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String
        MyOutFormat = Format(MyValue, MyDecimal)
        MyOutFormat = MyOutFormat.Replace(",", ".")
        If Campo <> 0 Then
            If MyOutFormat.Length < Campo Then
                MyOutFormat = MyOutFormat & Space(Campo - MyOutFormat.Length)
            End If
        End If
        Return MyOutFormat
    End Function

    Private Sub ZoomSuRilievo()
        If LatCentro = 0 And LonCentro = 0 Then
            MessageBox.Show("Impossibile identificare la zona del rilievo.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            ' Richiama la funzione javascript per lo zoom sul centro del rilievo
            Dim StrFunct As String = "zoomToLL('" & (LatCentro * 180 / Math.PI).ToString.Trim.Replace(",", ".") & "','" & (LonCentro * 180 / Math.PI).ToString.Trim.Replace(",", ".") & "',18);"
            _webViewGoogle.ExecuteScriptAsync(StrFunct)
        Catch ex As Exception
            MessageBox.Show("Impossibile identificare la zona del rilievo." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Border sizes are the gap between the window and its client area. They let the window just
    ''' enclose BtnClose with a 6-pixel margin.
    ''' </summary>
    Private Sub frmDTM_maps_Load(sender As Object, e As EventArgs) Handles Me.Load
        Cursor.Current = Cursors.WaitCursor
        ' CAMBIA SFONDO DEL FORM
        Me.BackColor = GetColorTheme(1)
        ' ADATTA LE DIMENSIONI ESTERNE
        Dim BrdW As Short = Me.Width - Me.ClientRectangle.Width
        Dim BrdH As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + BrdW + 6
        Me.Height = BtnClose.Top + BtnClose.Height + BrdH + 6
        ' The page, fGPS and GridLoad are set only when the connectivity check passes.
        If CheckForInternetConnection() Then
            CaricaPaginaRilievo()
            fGPS = New CalcGPS(ThpResDir)
            GridLoad = fGPS.CaricaGrigliaEGM2008(True)
        Else
            MessageBox.Show("Questa funzione richiede una connessione Internet Attiva", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ' A value of 3 offers both reference options with the second preselected. Any other value
        ' allows UTM only.
        If SistRif = 3 Then
            OpSisUTM.Enabled = True
            OpSisLib.Enabled = True
            OpSisLib.Checked = True
        Else
            OpSisUTM.Enabled = True
            OpSisLib.Enabled = False
            OpSisUTM.Checked = True
        End If
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub BtnFinLocGoogle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnFinLocGoogle.Click
        TrovaIndirizzoGoogle()
    End Sub

    Private Sub BtnReloadGoogle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnReloadGoogle.Click
        RicaricaGoogle()
    End Sub

    ''' <summary>
    ''' Hides instead of closing, so the form and its arrays survive. Clearing DTM_ok marks the
    ''' dialog as cancelled.
    ''' </summary>
    Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClose.Click
        DTM_ok = False
        _webViewGoogle.Visible = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' This handler can run during a scan only because the scan loop pumps messages with
    ''' Application.DoEvents.
    ''' </summary>
    Private Sub BtnInter_Click(sender As Object, e As EventArgs) Handles BtnInter.Click
        Interrompi = True
    End Sub

    Private Sub BtnDTM_Click(sender As Object, e As EventArgs) Handles BtnDTM.Click
        GeneraDTM()
    End Sub

    Private Sub BtnInfo_Click(sender As Object, e As EventArgs) Handles BtnInfo.Click
        DimensioniGriglia()
    End Sub

    Private Sub BtnZoomRil_Click(sender As Object, e As EventArgs) Handles BtnZoomRil.Click
        ZoomSuRilievo()
    End Sub

    Private Sub BtnInfoGoog_Click(sender As Object, e As EventArgs) Handles BtnInfoGoog.Click
        If File.Exists(Application.StartupPath & "\info_google_maps.pdf") Then
            Process.Start(Application.StartupPath & "\info_google_maps.pdf")
        Else
            MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Draws a dark 3-pixel frame around the browser and a grey line across the top edge of the
    ''' client area.
    ''' </summary>
    Private Sub frmDTM_maps_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Using mybrush As New SolidBrush(SystemColors.ControlDarkDark)
            e.Graphics.FillRectangle(mybrush, _webViewGoogle.Left - 3, _webViewGoogle.Top - 3, _webViewGoogle.Width + 6, _webViewGoogle.Height + 6)
        End Using
        Using mypen As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(mypen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    ''' <summary>
    ''' The browser is disposed only if a navigation ever succeeded.
    ''' </summary>
    Private Sub frmDTM_maps_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        fGPS = Nothing
        ' Libera le risorse del WebView2
        If WebViewGoogleReady Then _webViewGoogle.Dispose()

    End Sub

    ''' <summary>
    ''' Picks a stored "R,G,B" string by theme number; any other number gives black. Any parse error
    ''' or component outside 0..255 (FromArgb throws) gives grey.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Dim ColorRGB As String
        Try
            Select Case TypeC
                Case 1 ' TEMA DI SFONDO FORM
                    ColorRGB = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2 ' TEMA BARRA STRUMENTI
                    ColorRGB = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3 ' TEMA SFONDO LABEL
                    ColorRGB = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4 ' TEMA LABEL TEXT
                    ColorRGB = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    ColorRGB = "0,0,0"
            End Select
            ColorRGB = ColorRGB.Trim
            ' Components are split at the first and last commas. For "218,222,230" the commas are
            ' at 3 and 7: R = Substring(0,3) = 218, G = Substring(4,3) = 222, B = Substring(8) =
            ' 230.
            Dim ColR As Short = CInt(ColorRGB.Substring(0, ColorRGB.IndexOf(",")))
            Dim ColG As Short = CInt(ColorRGB.Substring(ColorRGB.IndexOf(",") + 1, ColorRGB.LastIndexOf(",") - ColorRGB.IndexOf(",") - 1))
            Dim ColB As Short = CInt(ColorRGB.Substring(ColorRGB.LastIndexOf(",") + 1))
            GetColorTheme = Color.FromArgb(ColR, ColG, ColB)
        Catch ex As Exception
            GetColorTheme = Color.Gray
        End Try
        Return GetColorTheme
    End Function

#Region "Inizializzazione WebViewGoogle"
    ''' <summary>
    ''' The environment uses a fixed user-data folder under the system temp path and passes the
    ''' incognito switch as a browser argument.
    ''' </summary>
    Private Sub InitializeWebViewGoogle()
        Dim userDataFolder As String = System.IO.Path.GetTempPath() & "thptmpedge"
        ' Opzioni per la modalitàIncognito
        Dim options As New CoreWebView2EnvironmentOptions("--incognito ")
        ' Crea l'ambiente WebView2 asincrono
        Dim environmentTask = CoreWebView2Environment.CreateAsync(Nothing, userDataFolder, options)
        ' The environment arrives through the UI thread's message queue, so the constructor pumps
        ' messages until it exists.
        Do Until environmentTask.IsCompleted : Application.DoEvents() : Threading.Thread.Sleep(10) : Loop
        _environmentGoogle = environmentTask.Result
        '* Crea e inizializza il WebView2 Control
        _webViewGoogle = New WebView2()
        _webViewGoogle.Name = "webViewGoogle"
        ' Gestione dell'evento di inizializzazione completata
        AddHandler _webViewGoogle.CoreWebView2InitializationCompleted, AddressOf WebViewGoogle_CoreWebView2InitializationCompleted
        ' Gestione dell'evento NavigationCompleted insieme all'evento CoreWebView2InitializationCompleted
        AddHandler _webViewGoogle.NavigationCompleted, AddressOf WebViewGoogle_NavigationCompleted
        ' Aggiunge il WebView2 Control al controls collection del Form
        Me.Controls.Add(_webViewGoogle)
        ' Ridimensiona e posiziona il Webview2 
        _webViewGoogle.Parent = Me
        _webViewGoogle.Dock = DockStyle.None
        ' The browser sits 6 pixels below the reload button and 6 from the left. It fills the
        ' remaining height and leaves room on the right for the BtnClose column plus 18 pixels.
        _webViewGoogle.Top = BtnReloadGoogle.Top + BtnReloadGoogle.Height + 6
        _webViewGoogle.Left = 6
        _webViewGoogle.Height = Me.ClientRectangle.Height - _webViewGoogle.Top - 6
        _webViewGoogle.Width = Me.ClientRectangle.Width - _webViewGoogle.Left - BtnClose.Width - 18
        ' Inizializza il Webview2 nell'ambiente predefinito
        _webViewGoogle.EnsureCoreWebView2Async(_environmentGoogle)
    End Sub

    ''' <summary>
    ''' Left empty; readiness is tracked in NavigationCompleted instead.
    ''' </summary>
    Private Sub WebViewGoogle_CoreWebView2InitializationCompleted(ByVal sender As Object, ByVal e As CoreWebView2InitializationCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' After each successful navigation, marks the browser ready and hides the page scrollbars. A
    ''' failed navigation changes nothing.
    ''' </summary>
    Private Sub WebViewGoogle_NavigationCompleted(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs)
        If e.IsSuccess Then
            WebViewGoogleReady = True
            Try
                Dim StrFunct As String = "document.querySelector('body').style.overflow='hidden'"
                _webViewGoogle.ExecuteScriptAsync(StrFunct)
            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Reads the visible bounds, scans a (PassoN+1)×(PassoE+1) grid from the SW corner to the NE
    ''' corner, and fills the public arrays. Every early exit restores the controls and returns
    ''' without touching DTM_ok or SistRif. Only a full pass sets them and hides the form.
    ''' </summary>
    Private Async Sub GeneraDTM()
        Dim JavScr As String
        Dim TsL As String
        Dim ValJav As String
        Dim NewVal As String
        Dim CurLatG, CurLonG, FinLatG, FinLonG, LatStep, LonStep, LatG, [LonG] As Double
        Dim IndLat, IndLon As Short
        Dim QtOldCurr, QtLastRef As String
        Dim DegNoSouth As Boolean
        Dim QtRefErr As Short
        Dim QtLastRefErrExec As Short
        PassoN = Convert.ToInt16(GridNordSud.Text)
        PassoE = Convert.ToInt16(GridEstOvest.Text)
        Try
            'Questa funzione ottiene le coordinate geografiche 
            JavScr = "document.getElementById('boundsne').innerHTML;"
            ValJav = Await _webViewGoogle.ExecuteScriptAsync(JavScr)
            If IsNothing(ValJav) = False Then
                ' ExecuteScriptAsync returns JSON, so the string arrives quoted. After stripping
                ' the quotes, the text is split at ';' into latitude and longitude.
                NewVal = ValJav.Replace("""", "")
                ' Example: "45.12;9.34" gives CurLatG 45.12 and CurLonG 9.34. Val stops at the
                ' first character it cannot read and expects a dot decimal.
                CurLatG = Val(NewVal.Substring(0, NewVal.IndexOf(";")))
                CurLonG = Val(NewVal.Substring(NewVal.IndexOf(";") + 1))
            End If
            JavScr = "document.getElementById('boundssw').innerHTML;"
            ValJav = Await _webViewGoogle.ExecuteScriptAsync(JavScr)
            If IsNothing(ValJav) = False Then
                NewVal = ValJav.Replace("""", "")
                FinLatG = Val(NewVal.Substring(0, NewVal.IndexOf(";")))
                FinLonG = Val(NewVal.Substring(NewVal.IndexOf(";") + 1))
            End If
        Catch ex As Exception
            MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        ' Step sizes come from the NE minus SW span. For example, a 45.00 to 45.02 span with
        ' PassoN 35 gives a latitude step of about 0.000571 degrees.
        LatStep = (CurLatG - FinLatG) / PassoN
        LonStep = (CurLonG - FinLonG) / PassoE
        ' INIZIALIZZA GLI ARRAY DEI DATI LAT LON QT
        QtOldCurr = ""
        ' Upper bound PassoN+1 fits the 1-based row indices produced by the loop.
        ReDim LatRad(PassoN + 1, PassoE + 1)
        ReDim LonRad(PassoN + 1, PassoE + 1)
        ReDim QtSLM(PassoN + 1, PassoE + 1)
        ' Milliseconds slept between polls. With the 100-poll limit, a point waits roughly 2
        ' seconds plus script time before being given 9999.
        QtRefErr = 20
        Try
            ' LEGGE LA QUOTA ATTUALMENTE VISUALIZZATA
            JavScr = "document.getElementById('altitude').innerHTML;"
            ValJav = Await _webViewGoogle.ExecuteScriptAsync(JavScr)
            If IsNothing(ValJav) = False Then
                QtOldCurr = ValJav.Replace("""", "")
            End If
        Catch ex As Exception
            MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        ' Controls that could change the map or the dialog are disabled during the scan. Each exit
        ' path re-enables them.
        BtnDTM.Enabled = False
        BtnReloadGoogle.Enabled = False
        BtnFinLocGoogle.Enabled = False
        ProgBar.Visible = True
        BtnClose.Enabled = False
        BtnInfo.Enabled = False
        BtnInter.Visible = True
        OpQtELL.Enabled = False
        OpQtSLM.Enabled = False
        BtnZoomRil.Enabled = False
        LblIstruz.Text = "Scansione mappa in corso" & Chr(13) + Chr(10) & "Attendere ..."
        Interrompi = False
        IndLat = 0
        ' Adding half a step to the end bound absorbs floating-point drift, so the NE edge row is
        ' still visited and the count stays PassoN+1.
        For LatG = FinLatG To CurLatG + LatStep / 2 Step LatStep
            IndLat = IndLat + 1
            IndLon = 0
            ' Example: PassoN 35, row 18 gives Int(1800 / 36) = 50 percent.
            ProgBar.Value = Int(IndLat * 100 / (PassoN + 1))
            For [LonG] = FinLonG To CurLonG + LonStep / 2 Step LonStep
                IndLon = IndLon + 1
                Try
                    ' Clearing the element and QtOldCurr makes the first read return an empty
                    ' string equal to QtOldCurr. Polling therefore continues until the page writes
                    ' this point's value.
                    TsL = "document.getElementById('altitude').innerHTML='';"
                    Await _webViewGoogle.ExecuteScriptAsync(TsL)
                    QtOldCurr = ""
                    ' The elevation is requested first, then the label and marker move.
                    ' Coordinates are written with a dot decimal mark.
                    TsL = "findElevationLL('" & LatG.ToString.Trim.Replace(",", ".") & "','" & [LonG].ToString.Trim.Replace(",", ".") & "');"
                    Await _webViewGoogle.ExecuteScriptAsync(TsL)
                    TsL = "updatePositionLabel('" & LatG.ToString.Trim.Replace(",", ".") & "','" & [LonG].ToString.Trim.Replace(",", ".") & "');"
                    Await _webViewGoogle.ExecuteScriptAsync(TsL)
                    TsL = "moveMarkerToLL('" & LatG.ToString.Trim.Replace(",", ".") & "','" & [LonG].ToString.Trim.Replace(",", ".") & "');"
                    Await _webViewGoogle.ExecuteScriptAsync(TsL)
                Catch ex As Exception
                    MessageBox.Show("Impossibile ricavare la quota del punto." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    BtnDTM.Enabled = True
                    BtnReloadGoogle.Enabled = True
                    BtnFinLocGoogle.Enabled = True
                    BtnClose.Enabled = True
                    BtnInfo.Enabled = True
                    OpQtELL.Enabled = True
                    OpQtSLM.Enabled = True
                    BtnZoomRil.Enabled = True
                    ProgBar.Value = 0
                    ProgBar.Visible = False
                    LblIstruz.Text = "Inquadra la zona e premi il" & Chr(13) + Chr(10) & "pulsante 'Genera DTM' ..."
                    BtnInter.Visible = False
                    Interrompi = False
                    Exit Sub
                End Try
                ' Lets the page run its script callbacks and lets the stop button be handled
                ' before polling starts.
                Application.DoEvents()
                Try
                    QtLastRefErrExec = 0
                    Do
                        ' VERIFICA DI ACCESSO AL VALORE CORRETTO 
                        JavScr = "document.getElementById('altitude').innerHTML;"
                        ValJav = Await _webViewGoogle.ExecuteScriptAsync(JavScr)
                        If IsNothing(ValJav) = False Then
                            QtLastRef = ValJav.Replace("""", "")
                            ' The element is cleared before each lookup, so any new text counts
                            ' as the update for this point.
                            If QtOldCurr <> QtLastRef Then
                                QtOldCurr = QtLastRef
                                LatRad(IndLat, IndLon) = LatG * Math.PI / 180
                                LonRad(IndLat, IndLon) = [LonG] * Math.PI / 180
                                QtSLM(IndLat, IndLon) = Val(QtOldCurr.Replace(",", "."))
                                ' Adds the geoid undulation at this point to the elevation, only
                                ' when the grid loaded and the ellipsoidal option is checked.
                                If GridLoad AndAlso OpQtELL.Checked Then
                                    QtSLM(IndLat, IndLon) = QtSLM(IndLat, IndLon) + fGPS.OndulazioneEGM2008(LatRad(IndLat, IndLon), LonRad(IndLat, IndLon), DegNoSouth)
                                End If
                                Exit Do
                            End If
                        End If
                        QtLastRefErrExec = QtLastRefErrExec + 1
                        ' After 100 unchanged reads the point keeps its coordinates and gets the
                        ' marker value 9999, and the scan moves on.
                        If QtLastRefErrExec >= 100 Then
                            LatRad(IndLat, IndLon) = LatG * Math.PI / 180
                            LonRad(IndLat, IndLon) = [LonG] * Math.PI / 180
                            QtSLM(IndLat, IndLon) = 9999
                            Exit Do
                        End If
                        ' Stopping leaves the arrays partly filled and returns to the idle state.
                        If Interrompi Then
                            BtnDTM.Enabled = True
                            BtnReloadGoogle.Enabled = True
                            BtnFinLocGoogle.Enabled = True
                            BtnClose.Enabled = True
                            BtnInfo.Enabled = True
                            OpQtELL.Enabled = True
                            OpQtSLM.Enabled = True
                            BtnZoomRil.Enabled = True
                            ProgBar.Value = 0
                            ProgBar.Visible = False
                            LblIstruz.Text = "Inquadra la zona e premi il" & Chr(13) + Chr(10) & "pulsante 'Genera DTM' ..."
                            BtnInter.Visible = False
                            Interrompi = False
                            Exit Sub
                        End If
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(QtRefErr)
                    Loop
                Catch ex As Exception
                    MessageBox.Show("Impossibile ricavare la quota del punto." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    BtnDTM.Enabled = True
                    BtnReloadGoogle.Enabled = True
                    BtnFinLocGoogle.Enabled = True
                    BtnClose.Enabled = True
                    BtnInfo.Enabled = True
                    OpQtELL.Enabled = True
                    OpQtSLM.Enabled = True
                    BtnZoomRil.Enabled = True
                    ProgBar.Value = 0
                    ProgBar.Visible = False
                    LblIstruz.Text = "Inquadra la zona e premi il" & Chr(13) + Chr(10) & "pulsante 'Genera DTM' ..."
                    BtnInter.Visible = False
                    Interrompi = False
                    Exit Sub
                End Try
            Next
        Next
        ProgBar.Value = 0
        ' The reference system follows the radio button checked at the end of the scan.
        If OpSisUTM.Checked Then
            SistRif = 1
        Else
            SistRif = 2
        End If
        DTM_ok = True
        ' Hiding instead of closing keeps the arrays, DTM_ok and SistRif readable on this
        ' instance.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Reads the same map bounds as GeneraDTM, projects both corners to UTM and reports the area
    ''' size and the size of one grid cell.
    ''' </summary>
    Private Async Sub DimensioniGriglia()
        Dim JavScr As String
        Dim ValJav As String
        Dim NewVal As String
        Dim CurLatG, CurLonG, FinLatG, FinLonG As Double
        ' OTTIENI I PARAMETRI DI BLOCCO DALLO STATO DEL CONTROL
        PassoN = Convert.ToInt16(GridNordSud.Text)
        PassoE = Convert.ToInt16(GridEstOvest.Text)
        Try
            ' !!! Queste istruzioni ottengono lat e lon geografiche NO PROIEZIONI
            JavScr = "document.getElementById('boundsne').innerHTML;"
            ValJav = Await _webViewGoogle.ExecuteScriptAsync(JavScr)
            If IsNothing(ValJav) = False Then
                NewVal = ValJav.Replace("""", "")
                CurLatG = Val(NewVal.Substring(0, NewVal.IndexOf(";")))
                CurLonG = Val(NewVal.Substring(NewVal.IndexOf(";") + 1))
            End If
            JavScr = "document.getElementById('boundssw').innerHTML;"
            ValJav = Await _webViewGoogle.ExecuteScriptAsync(JavScr)
            If IsNothing(ValJav) = False Then
                NewVal = ValJav.Replace("""", "")
                FinLatG = Val(NewVal.Substring(0, NewVal.IndexOf(";")))
                FinLonG = Val(NewVal.Substring(NewVal.IndexOf(";") + 1))
            End If
        Catch ex As Exception
            MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        Dim CurLatRad, CurLonRad, FinLatRad, FinLonRad As Double
        CurLatRad = CurLatG * Math.PI / 180
        FinLatRad = FinLatG * Math.PI / 180
        CurLonRad = CurLonG * Math.PI / 180
        FinLonRad = FinLonG * Math.PI / 180
        ' The zone is chosen from the mid-longitude so both corners project in the same zone and
        ' their differences are comparable.
        Dim UTMfuso As Short = fGPS.DeterminaFuso((CurLonRad + FinLonRad) / 2)
        Dim CurLatUTM, CurLonUTM, FinLatUTM, FinLonUTM As Double
        ' Outputs are easting then northing, stored in the Lon and Lat UTM variables.
        fGPS.GeograficheToUTM(CurLatRad, CurLonRad, CurLonUTM, CurLatUTM, 3, UTMfuso)
        fGPS.GeograficheToUTM(FinLatRad, FinLonRad, FinLonUTM, FinLatUTM, 3, UTMfuso)
        ' Cell sizes divide the spans by the interval counts. For example, a 1000 m base with
        ' PassoE 50 gives 20.00 per cell.
        MessageBox.Show("Dimensioni area mappa :" & Chr(13) + Chr(10) & "Base = " & MyOutFormat(CurLonUTM - FinLonUTM, "0.00", 0) & Chr(13) + Chr(10) &
                        "Altezza = " & MyOutFormat(CurLatUTM - FinLatUTM, "0.00", 0) & Chr(13) + Chr(10) &
                        "Dimensioni griglia:" & Chr(13) + Chr(10) &
                        "Base = " & MyOutFormat((CurLonUTM - FinLonUTM) / PassoE, "0.00", 0) & Chr(13) + Chr(10) &
                        "Altezza = " & MyOutFormat((CurLatUTM - FinLatUTM) / PassoN, "0.00", 0), "Informazioni griglia", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

End Class
