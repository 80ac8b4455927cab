' Lets the user pick a point on a Google or a Bing map, each shown in its own WebView2 control on
' a tab, and returns that point's latitude, longitude and height through public fields. The
' constructor builds both browser environments and the theme, and Load sizes the form, checks the
' connection, opens both pages and parses the geoid grid. A reading asks the active page for its
' values by script. On the Google tab the height comes from the page altitude plus an undulation
' interpolated from the grid; on the Bing tab it comes from the elevation web service. The two
' ready flags are set only after a successful navigation, and they gate resizing and disposal. The
' caller learns the outcome from Annulla and from the three result fields once the form hides.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Microsoft.Web.WebView2.Core

Public Class frm_CoordMap

    ''' <summary>
    ''' Adds CS_NOCLOSE to the window class, which disables the title-bar close box, so the user can
    ''' leave only through BtnEsp or BtnClose. Both of those set Annulla and tear down the web
    ''' views.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            Const CS_NOCLOSE As Integer = &H200
            cp.ClassStyle = cp.ClassStyle Or CS_NOCLOSE
            Return cp
        End Get
    End Property

    ' Dichiarazioni del form

    Public Annulla As Boolean
    ''' <summary>
    ''' Path of the grid file read in Load, so the caller must set it after construction and before
    ''' the form is shown.
    ''' </summary>
    Public FileGridEGM As String
    ''' <summary>
    ''' Result latitude in degrees as read from the page; it is written only by a reading and is
    ''' saved to settings by BtnEsp.
    ''' </summary>
    Public LatPtoEsp As Double
    Public LonPtoEsp As Double
    ''' <summary>
    ''' On Google, this is the page altitude plus the grid undulation, or the bare altitude when the
    ''' point is off the grid. On Bing, it is the service's ellipsoid height.
    ''' </summary>
    Public QtPtoEsp As Single

    Private _webViewGoogle As Microsoft.Web.WebView2.WinForms.WebView2
    Private _environmentGoogle As CoreWebView2Environment

    Private _webViewBing As Microsoft.Web.WebView2.WinForms.WebView2
    Private _environmentBing As CoreWebView2Environment

    ''' <summary>
    ''' Both flags become True only in the NavigationCompleted handlers after a successful load.
    ''' Until then Resize leaves the view's size alone and the closing buttons skip Dispose.
    ''' </summary>
    Private WebViewGoogleReady As Boolean = False
    Private WebViewBingReady As Boolean = False

    Private ThpResDir As String
    ''' <summary>
    ''' Folder that receives the keyed copy of the Google page and the two pushpin images.
    ''' </summary>
    Private ThpTempDir As String

    ''' <summary>
    ''' Substituted into the Google page template, and also compared in the constructor to decide
    ''' whether the help button is visible.
    ''' </summary>
    Private KeyGoog As String

    ' Punto di contatto esterno
    Private WithEvents TCP As New WebClient

    ' Variabili principali per l'ellittico

    Private StrEstr() As String ' Array che conterrà la stringa estratta

    ''' <summary>
    ''' Rows follow latitude and columns follow longitude, with both indexed from 1. The ReDim also
    ''' allocates row 0 and column 0, which stay at zero because every loop starts at 1.
    ''' </summary>
    Private GridEGM2008(,) As Single
    ''' <summary>
    ''' Grid origin in radians, since OndulazioneEGM2008 compares it directly with radian inputs.
    ''' </summary>
    Private OrigLatEGM2008 As Double
    Private OrigLongEGM2008 As Double
    ''' <summary>
    ''' True only when CaricaGrigliaEGM2008 read every value. While it is False, Google readings
    ''' skip the undulation and show the off-grid warning.
    ''' </summary>
    Private GridLoad As Boolean


    ''' <summary>
    ''' The key and folders are stored before anything else because the page built later in Load
    ''' depends on them.
    ''' </summary>
    Public Sub New(ResDir As String, TempDir As String, KGoog As String)

        ThpResDir = ResDir
        ThpTempDir = TempDir

        KeyGoog = KGoog

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Both views pump messages until CreateAsync's environment, which arrives through the UI
        ' thread's message queue, exists. They share one user data folder, which WebView2 accepts
        ' only when the options match, so the two option sets must stay identical.
        InitializeWebViewGoogle()
        InitializeWebViewBing()

        ' Imposta il tema e la lingua
        Call ImpostaInterfaccia()

        ' Mostra o no il pulsante info/aiuto
        If KeyGoog = "#1234567890" Then
            ' The help button shows only when the key equals this exact literal; any other key
            ' hides it.
            BtnInfoGoog.Visible = True
        Else
            BtnInfoGoog.Visible = False
        End If

    End Sub

    Private Sub frm_CoordMap_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim CampoX As Int16, CampoY As Int16

        Cursor.Current = Cursors.WaitCursor

        Me.BackColor = GetColorTheme(1)

        ' CampoX and CampoY are the border and title thickness, so the form's client area ends 3
        ' px past BtnClose's right and bottom edges. The Resize handler then lays out the rest.
        CampoX = Me.Width - Me.ClientRectangle.Width
        CampoY = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + CampoX + 3
        Me.Height = BtnClose.Top + BtnClose.Height + CampoY + 3

        ' Setting SelectedIndex raises SelectedIndexChanged even now. That handler runs a
        ' connection check, which is a web request with a 5 s timeout, and then sends removeWMS to
        ' a page that may not be loaded yet; exceptions thrown by the call are caught there.
        ListaWMS.Items.Add("Nessuno")
        ListaWMS.Items.Add("Ag. Entrate")
        ListaWMS.SelectedIndex = 0

        ListaWMS_Bing.Items.Add("Nessuno")
        ListaWMS_Bing.Items.Add("Ag. Entrate")
        ListaWMS_Bing.SelectedIndex = 0

        ' With no connection, neither the pages nor the grid are loaded. GridLoad then stays
        ' False, so every Google reading reports its point as outside the grid.
        If CheckForInternetConnection() = True Then
            Call CaricaPaginaRilievo()
            ' The grid is parsed after navigation has been started, so the pages load while the
            ' file is being read.
            GridLoad = CaricaGrigliaEGM2008(FileGridEGM)
        Else
            MessageBox.Show("Questa funzione richiede una connessione Internet Attiva", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub frm_CoordMap_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        Dim HTab As Integer, LTab As Integer

        ' TabMappe fills everything except a right-hand column as wide as PosizGoogle, with 3 px
        ' gaps. All the side controls are then aligned to that column's left edge.
        TabMappe.Left = 3
        TabMappe.Width = Me.ClientRectangle.Width - PosizGoogle.Width - 9
        TabMappe.Top = 3
        TabMappe.Height = Me.ClientRectangle.Height - 6

        PosizGoogle.Left = TabMappe.Left + TabMappe.Width + 3

        LblIstruz.Left = PosizGoogle.Left

        LblLat.Left = PosizGoogle.Left
        LblLon.Left = PosizGoogle.Left
        LblQt.Left = PosizGoogle.Left

        LblM1.Left = PosizGoogle.Left
        LblM2.Left = PosizGoogle.Left
        LblM3.Left = PosizGoogle.Left
        LblM4.Left = PosizGoogle.Left

        BtnEsp.Left = PosizGoogle.Left
        BtnLastPos.Left = PosizGoogle.Left
        lbl_img_pto.Left = PosizGoogle.Left
        BtnClose.Left = PosizGoogle.Left

        ' Only the selected tab page is measured, and its client size is applied to both views.
        Select Case TabMappe.SelectedTab.Text

            Case "Google Maps"
                HTab = TabGoogle.ClientRectangle.Height
                LTab = TabGoogle.ClientRectangle.Width
            Case "Bing Maps"
                HTab = TabBing.ClientRectangle.Height
                LTab = TabBing.ClientRectangle.Width
        End Select

        ' A view that has not finished its first successful navigation keeps the size set by its
        ' Initialize method.
        If WebViewGoogleReady = True Then
            _webViewGoogle.Top = BtnReloadGoogle.Top + BtnReloadGoogle.Height + 2
            _webViewGoogle.Left = 0
            _webViewGoogle.Height = HTab - _webViewGoogle.Top - 2
            _webViewGoogle.Width = LTab - _webViewGoogle.Left - 2
        End If

        If WebViewBingReady = True Then
            _webViewBing.Top = BtnReloadBing.Top + BtnReloadBing.Height + 2
            _webViewBing.Left = 0
            _webViewBing.Height = HTab - _webViewBing.Top - 2
            _webViewBing.Width = LTab - _webViewBing.Left - 2
        End If

    End Sub

    Private Sub PosizGoogle_Click(sender As Object, e As EventArgs) Handles PosizGoogle.Click

        ' Index 0 is taken as the Google tab and any other index as Bing, so the tab order must
        ' stay this way.
        If TabMappe.SelectedIndex = 0 Then
            Call LeggiPosizioneGoogle()
        Else
            Call LeggiPosizioneBing()
        End If

    End Sub

    Private Sub BtnEsp_Click(sender As Object, e As EventArgs) Handles BtnEsp.Click

        ' LblLat is filled only by a successful reading, so an empty label means no point has been
        ' chosen.
        If LblLat.Text.Trim = "" Then
            MessageBox.Show("Rilevare prima le coordinate", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The saved point is what BtnLastPos later zooms to in either map.
        My.Settings.LastLat = LatPtoEsp
        My.Settings.LastLon = LonPtoEsp
        My.Settings.Save()

        Annulla = False
        ' Each view is hidden first and disposed only if its ready flag is set. The form is then
        ' hidden rather than closed, so the caller can still read Annulla and the result fields.
        _webViewGoogle.Visible = False
        If WebViewGoogleReady = True Then _webViewGoogle.Dispose()
        _webViewBing.Visible = False
        If WebViewBingReady = True Then _webViewBing.Dispose()
        Me.Hide()

    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click

        ' Same teardown as BtnEsp, but with Annulla True and without saving the last position.
        Annulla = True
        _webViewGoogle.Visible = False
        If WebViewGoogleReady = True Then _webViewGoogle.Dispose()
        _webViewBing.Visible = False
        If WebViewBingReady = True Then _webViewBing.Dispose()
        Me.Hide()

    End Sub

    Private Sub BtnLastPos_Click(sender As Object, e As EventArgs) Handles BtnLastPos.Click

        If TabMappe.SelectedIndex = 0 Then
            Call ZoomLastPosGoogle()
        Else
            Call ZoomLastPosBing()
        End If

    End Sub

    Private Sub BtnReloadGoogle_Click(sender As Object, e As EventArgs) Handles BtnReloadGoogle.Click

        Call RicaricaGoogle()

    End Sub

    Private Sub BtnFinLocGoogle_Click(sender As Object, e As EventArgs) Handles BtnFinLocGoogle.Click

        Call TrovaIndirizzoGoogle()

    End Sub

    Private Sub BtnReloadBing_Click(sender As Object, e As EventArgs) Handles BtnReloadBing.Click

        Call RicaricaBing()

    End Sub

    Private Sub BtnFindLocBing_Click(sender As Object, e As EventArgs) Handles BtnFindLocBing.Click

        Call TrovaIndirizzoBing()

    End Sub

    Private Sub BtnInfoGoog_Click(sender As Object, e As EventArgs) Handles BtnInfoGoog.Click

        ' The PDF is expected next to the executable and is opened by the program associated with
        ' its file type.
        If System.IO.File.Exists(Application.StartupPath & "\info_google_maps.pdf") Then

            System.Diagnostics.Process.Start(Application.StartupPath & "\info_google_maps.pdf")

        Else

            MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If


    End Sub

    Private Sub ListaWMS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaWMS.SelectedIndexChanged

        If CheckForInternetConnection() = False Then Exit Sub

        Dim command As String

        ' Index 0 calls the page's removeWMS. Index 1 calls removeWMS and then addWMS, so the
        ' overlay is removed before it is added again.
        Select Case ListaWMS.SelectedIndex

            Case 0

                Try
                    command = "removeWMS();"
                    ' ExecuteScriptAsync is not awaited here, so the Try only catches exceptions
                    ' raised while the call starts.
                    _webViewGoogle.ExecuteScriptAsync(command)
                Catch ex As Exception

                End Try

            Case 1

                Try
                    command = "removeWMS();"
                    _webViewGoogle.ExecuteScriptAsync(command)
                    command = "addWMS();"
                    _webViewGoogle.ExecuteScriptAsync(command)
                Catch ex As Exception

                End Try

            Case Else

                Exit Sub

        End Select

    End Sub

    Private Sub ListaWMS_Bing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaWMS_Bing.SelectedIndexChanged

        If CheckForInternetConnection() = False Then Exit Sub

        Dim command As String

        ' Mirrors the Google handler, except that the Bing page's add function is named insertWMS.
        Select Case ListaWMS_Bing.SelectedIndex

            Case 0

                Try
                    command = "removeWMS();"
                    _webViewBing.ExecuteScriptAsync(command)
                Catch ex As Exception

                End Try

            Case 1

                Try
                    command = "removeWMS();"
                    _webViewBing.ExecuteScriptAsync(command)
                    command = "insertWMS();"
                    _webViewBing.ExecuteScriptAsync(command)
                Catch ex As Exception

                End Try

            Case Else

                Exit Sub

        End Select

    End Sub

    Private Sub ImpostaInterfaccia()

        Dim Tema As String

        ' Colori per la barra/tabulatore

        TabMappe.SelectedTabBackColor = GetColorTheme(5)
        TabMappe.HoverBorderColor = GetColorTheme(6)

        ' Tema "0" gives a dark tab strip with white text and "1" gives a light strip with black
        ' text. Any other value keeps only the two theme colours set above.
        Tema = GetSetting("drasanexN", "temigraf", "Tema", "0")
        Select Case Tema

            Case "0"

                TabMappe.TabBackColor = GetColorTheme(7)
                TabMappe.UnselectedTabBackColor = GetColorTheme(7)
                TabMappe.BorderColor = Color.FromArgb(34, 35, 38)
                TabMappe.SelectedFontColor = Color.White
                TabMappe.UnselectedFontColor = Color.White

            Case "1"

                TabMappe.TabBackColor = GetColorTheme(1)
                TabMappe.UnselectedTabBackColor = GetColorTheme(1)
                TabMappe.BorderColor = Color.FromArgb(220, 220, 220)
                TabMappe.SelectedFontColor = Color.Black
                TabMappe.UnselectedFontColor = Color.Black

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Splits StriTot at every occurrence of the whole string cr, stores the pieces in the shared
    ''' StrEstr field and returns how many there are. Callers read StrEstr right afterwards.
    ''' Example: "45.46,9.19" split on "," gives {"45.46","9.19"} and returns 2. An empty input
    ''' gives one empty piece, and adjacent delimiters give empty pieces because
    ''' StringSplitOptions.None is used.
    ''' </summary>
    Private Function estrai(cr As String, StriTot As String) As Int16

        ' Separa gli elementi di una stringa lunga

        Dim delimStr As String() = {cr}

        StrEstr = StriTot.Split(delimStr, StringSplitOptions.None)

        Try
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            estrai = 0
        End Try

        Return estrai

    End Function

    ''' <summary>
    ''' The Google page is a keyed copy generated in the temp folder, while the Bing page is opened
    ''' directly from the common application data folder.
    ''' </summary>
    Private Sub CaricaPaginaRilievo()

        Dim FileHtmlDef As String = ""

        ' Carica la pagina rilievo nel widget del tab

        ' Apre la pagina html con la chiave personalizzata (se c'è)

        Call CreaPaginaGoogleConChiave(FileHtmlDef)

        ' Comando di apertura pagina
        Try
            ' A Uri built from an absolute local path becomes a file URI. Each map's failure is
            ' reported separately, so one bad page does not stop the other.
            _webViewGoogle.Source = New Uri(FileHtmlDef, UriKind.Absolute)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Errore imprevisto con Google Maps", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Apre la pagina Bing Maps
        FileHtmlDef = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\bingmap.htm"
        Try
            _webViewBing.Source = New Uri(FileHtmlDef, UriKind.Absolute)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Errore imprevisto con Bing Maps", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the page path through ByRef. If the template is missing, the result is the
    ''' no_google.htm page and no files are written or copied.
    ''' </summary>
    Private Sub CreaPaginaGoogleConChiave(ByRef FileHtmKey As String)

        Dim FileHtml As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\googlemap.htm"

        If System.IO.File.Exists(FileHtml) = True Then

            FileHtmKey = ThpTempDir & "\thprilgoog.html"

            Dim StrRead As String

            ' Crea la pagina html personalizzata con la chiave di accesso
            Using LetFile As New StreamReader(FileHtml, Encoding.Default)

                ' Append is False, so the temp page is rewritten on every load. Each line is
                ' trimmed, and every occurrence of the placeholder on a line is replaced with
                ' KeyGoog.
                Using ScriveFile As New StreamWriter(FileHtmKey, False, Encoding.Default)

                    Do While LetFile.EndOfStream = False

                        StrRead = LetFile.ReadLine.Trim

                        If StrRead.IndexOf("~*~GoogleMapsKey~*~") >= 0 Then
                            StrRead = StrRead.Replace("~*~GoogleMapsKey~*~", KeyGoog)
                            ScriveFile.WriteLine(StrRead)
                        Else
                            ScriveFile.WriteLine(StrRead)
                        End If

                    Loop

                End Using

            End Using

            ' Copia in temp anche i pushpin utilizzati
            If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\gps_ant.png") Then
                ' The pushpin images are copied into the same temp folder as the generated page,
                ' overwriting any older copies.
                System.IO.File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\gps_ant.png", ThpTempDir & "\gps_ant.png", True)
            End If
            If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\picch.png") Then
                System.IO.File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\picch.png", ThpTempDir & "\picch.png", True)
            End If

        Else

            FileHtmKey = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\no_google.htm"

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when a GET to the Google home page answers 200 OK within 5 s. Any
    ''' exception, such as a timeout, DNS failure or error status, gives False. Load calls it once,
    ''' and each WMS list change calls it again.
    ''' </summary>
    Private Function CheckForInternetConnection() As Boolean

        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            request.Timeout = 5000
            request.Credentials = CredentialCache.DefaultCredentials
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' File layout, one value per line: row upper bound, column upper bound, origin latitude,
    ''' origin longitude, then every value row by row. Example: bounds 3 and 4 give ReDim(3,4), and
    ''' the loop then reads 3×4 = 12 values into rows 1–3 and columns 1–4.
    ''' </summary>
    Private Function CaricaGrigliaEGM2008(FileGridEGM As String) As Boolean

        Dim i As Int16, j As Int16

        Using FiLetGrid As New StreamReader(FileGridEGM, Encoding.Default)
            ' These two reads are outside the Try, so a file that cannot be opened, or bounds that
            ' are not integers, raise the exception to Load.
            i = Convert.ToInt16(FiLetGrid.ReadLine)
            j = Convert.ToInt16(FiLetGrid.ReadLine)
            ReDim GridEGM2008(i, j)
            ' Val always uses a dot as the decimal separator, whatever the culture, and returns 0
            ' for text that is not numeric.
            OrigLatEGM2008 = Val(FiLetGrid.ReadLine)
            OrigLongEGM2008 = Val(FiLetGrid.ReadLine)
            Try
                For i = 1 To GridEGM2008.GetUpperBound(0)
                    For j = 1 To GridEGM2008.GetUpperBound(1)
                        GridEGM2008(i, j) = Val(FiLetGrid.ReadLine)
                    Next j
                Next i
            Catch ex As Exception
                MessageBox.Show("La griglia del modello EGM2008 è corrotta o modificata, ripetere l'installazione del programma o dell'aggiornamento. " &
                                "Le quote dei punti saranno riferite al livello del mare.",
                                "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                FiLetGrid.Dispose()
                Return False
            End Try
        End Using

        Return True

    End Function

    ''' <summary>
    ''' Bilinear interpolation of the grid at a point given in radians. It finds the cell whose
    ''' lower corner is at or below the point, then combines the cell's four corner values. When
    ''' either axis falls outside the grid it returns 0 and sets OutGrid to True; it never sets
    ''' OutGrid to False, so the caller's initial False stands for inside.
    ''' </summary>
    Private Function OndulazioneEGM2008(LatRad As Double, LongRad As Double, ByRef OutGrid As Boolean) As Single

        'I valori delle date griglie devono essere multipli esatti del passo di campionatura

        Const EGM2008_sampling As Double = 0.0005817764173314432

        Dim Hor_int_orig As Int16 = -1, Vert_int_orig As Int16 = -1, i As Int16
        Dim HorInt As Double, VertInt As Double, HorVertInt As Double, QtOrig_d As Double

        ' The search stops at upper bound minus 1 so that the row i+1 and column j+1 read below
        ' always exist. A point inside the last row or column band therefore counts as outside.
        For i = 1 To GridEGM2008.GetUpperBound(0) - 1 Step 1
            If LatRad >= OrigLatEGM2008 + (i - 1) * EGM2008_sampling And LatRad < OrigLatEGM2008 + (i) * EGM2008_sampling Then
                Hor_int_orig = i
                Exit For
            End If
        Next i

        For i = 1 To GridEGM2008.GetUpperBound(1) - 1 Step 1
            If LongRad >= OrigLongEGM2008 + (i - 1) * EGM2008_sampling And LongRad < OrigLongEGM2008 + (i) * EGM2008_sampling Then
                Vert_int_orig = i
                Exit For
            End If
        Next i


        If Hor_int_orig = -1 Or Vert_int_orig = -1 Then
            OndulazioneEGM2008 = 0.0!
            OutGrid = True
            Exit Function
        End If

        ' HorInt is the slope along longitude (the next column) and VertInt is the slope along
        ' latitude (the next row). HorVertInt is the cross term.
        HorInt = ((GridEGM2008(Hor_int_orig, Vert_int_orig + 1) - GridEGM2008(Hor_int_orig, Vert_int_orig))) / EGM2008_sampling
        VertInt = ((GridEGM2008(Hor_int_orig + 1, Vert_int_orig) - GridEGM2008(Hor_int_orig, Vert_int_orig))) / EGM2008_sampling

        HorVertInt = (GridEGM2008(Hor_int_orig + 1, Vert_int_orig + 1) - GridEGM2008(Hor_int_orig + 1, Vert_int_orig) -
                GridEGM2008(Hor_int_orig, Vert_int_orig + 1) + GridEGM2008(Hor_int_orig, Vert_int_orig)) / EGM2008_sampling ^ 2.0

        QtOrig_d = GridEGM2008(Hor_int_orig, Vert_int_orig)

        ' Result = Q00 + HorInt·dLon + VertInt·dLat + HorVertInt·dLon·dLat, where dLon and dLat
        ' are measured from the cell's lower corner. Example: with corners Q00=10, Q01=12, Q10=14
        ' and Q11=20, a point at half a step on both axes gives 10 + 1 + 2 + 1 = 14, which is the
        ' average of the four corners.
        OndulazioneEGM2008 = HorInt * (LongRad - (OrigLongEGM2008 + (Vert_int_orig - 1) * EGM2008_sampling)) +
                                 VertInt * (LatRad - (OrigLatEGM2008 + (Hor_int_orig - 1) * EGM2008_sampling)) +
                                 HorVertInt * (LongRad - (OrigLongEGM2008 + (Vert_int_orig - 1) * EGM2008_sampling)) *
                                 (LatRad - (OrigLatEGM2008 + (Hor_int_orig - 1) * EGM2008_sampling)) + QtOrig_d

    End Function

    ''' <summary>
    ''' Formats with a VB pattern, then turns commas into dots so the text uses a dot whatever the
    ''' culture. When Campo is non-zero, the text is padded on the right with spaces to that width.
    ''' Example: 45.123456789 with "0.00000000" under an Italian culture gives "45,12345679", which
    ''' becomes "45.12345679".
    ''' </summary>
    Private Function MyOutFormat(MyValue As Object, MyDecimal As String, Optional Campo As Integer = 0) As String
        MyOutFormat = Format(MyValue, MyDecimal)
        MyOutFormat = MyOutFormat.Replace(",", ".")
        If Campo <> 0 Then
            If MyOutFormat.Length < Campo Then
                MyOutFormat = MyOutFormat & Space(Campo - MyOutFormat.Length)
            End If
        End If
    End Function

    Private Sub ZoomLastPosGoogle()

        Try

            Dim command As String

            ' The page's moveToLL receives the latitude, longitude and zoom as quoted strings.
            ' Culture commas become dots so the script sees ordinary decimal numbers.
            command = "moveToLL('" & My.Settings.LastLat.ToString.Trim.Replace(",", ".") & "','" &
                      My.Settings.LastLon.ToString.Trim.Replace(",", ".") & "','18');"
            _webViewGoogle.ExecuteScriptAsync(command)

        Catch ex As Exception

            MessageBox.Show("Impossibile visualizzare l'ultima posizione." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    Private Sub ZoomLastPosBing()

        Try

            Dim command As String

            command = "moveToLL('" & My.Settings.LastLat.ToString.Trim.Replace(",", ".") & "','" &
                      My.Settings.LastLon.ToString.Trim.Replace(",", ".") & "','18');"
            _webViewBing.ExecuteScriptAsync(command)

        Catch ex As Exception

            MessageBox.Show("Impossibile visualizzare l'ultima posizione." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    Private Sub RicaricaGoogle()

        ' Any navigation in progress is stopped first, then the current page is reloaded. The
        ' ready flag stays as it was.
        _webViewGoogle.Stop()
        _webViewGoogle.Reload()

    End Sub

    Private Sub RicaricaBing()

        _webViewBing.Stop()
        _webViewBing.Reload()

    End Sub

    Private Sub TrovaIndirizzoGoogle()

        Dim LocSearch, command As String

        LocSearch = TxtLocGoogle.Text.Trim

        ' The prompt text counts as empty input. Once a search is accepted, the box is reset to
        ' that prompt.
        If LocSearch = "" Or LocSearch = "Inserire località" Then
            MessageBox.Show("Inserire una località valida", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            TxtLocGoogle.Text = "Inserire località"
        End If

        Try

            ' Cerca la località in Google Maps

            command = "findAddress('" & LocSearch.Replace("\", "\\").Replace("'", "\'") & "',17);"
            _webViewGoogle.ExecuteScriptAsync(command)

        Catch ex As Exception

            MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    Private Sub TrovaIndirizzoBing()

        Dim command As String, LocSearch As String, LocB As String = ""
        Dim VerificaQuanteCoord As Int16

        ' Cerca la località su Bing

        LocSearch = TxtLocBing.Text.Trim

        If LocSearch = "" Or LocSearch = "Inserire località" Then
            MessageBox.Show("Inserire una località valida", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            TxtLocBing.Text = "Inserire località"
        End If


        Try

            ' Cerca la località su Bing

            command = "http://dev.virtualearth.net/REST/v1/Locations?countryRegion=IT&locality=" & Uri.EscapeDataString(LocSearch) & "&key=" & My.Settings.KeyBing

            ' DownloadString is synchronous, so the UI thread waits for the reply.
            LocB = TCP.DownloadString(command)

            ' The reply is read as plain text: after the first "coordinates", the text between the
            ' next "[" and "]" is kept. Example: …"coordinates":[45.46,9.19]… gives "45.46,9.19".
            ' If "coordinates" is absent, IndexOf returns -1, Substring throws, and the Catch
            ' shows the message.
            LocB = LocB.Substring(LocB.IndexOf("coordinates"))
            LocB = LocB.Substring(LocB.IndexOf("[") + 1)
            LocB = LocB.Substring(0, LocB.IndexOf("]"))

            VerificaQuanteCoord = estrai(",", LocB)

        Catch ex As Exception

            MessageBox.Show("Errore imprevisto nella determinazione dell'indirizzo" & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End Try

        ' The map moves only when exactly two numbers are found; any other count leaves the map
        ' unchanged without a message.
        If VerificaQuanteCoord = 2 Then

            Dim LatLoc As Double, LonLoc As Double

            LatLoc = Val(StrEstr(0))
            LonLoc = Val(StrEstr(1))

            Try

                command = "moveToLL('" & LatLoc.ToString.Trim.Replace(",", ".") & "','" & LonLoc.ToString.Trim.Replace(",", ".") & "',17);"
                _webViewBing.ExecuteScriptAsync(command)

            Catch ex As Exception

                MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End Try

        Else

            ' Niente

        End If

    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" string from the drasanexN settings, splitting at the first and last comma.
    ''' Any parse error, or a component outside 0–255, returns gray; an unknown TypeC gives black.
    ''' Example: "67,151,29" gives R 67, G 151, B 29.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Int16) As Color

        Dim StrColor As String

        ' 1 = ClrSfondoWin	'Colore sfondo finestra secondaria
        ' 2 = ClrSfondoTb	'Colore sfondo toolbar e tabelle
        ' 3 = ClrSfondoLbl	'Colore sfondo Label titoli
        ' 4 = ClrTextLbl	'Colore testo Label
        ' 5 = ClrTema	'Colore architrave o finestra utente principale
        ' 6 = ClrTemaScuro	'Colore colore architrave mouse-on
        ' 7 = ClrScuro	'Colore spalla o sfondo finestra utente principale

        Try

            Select Case TypeC
                Case 1
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case 5
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrTema", "67,151,29")
                Case 6
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrTemaScuro", "49,111,21")
                Case 7
                    StrColor = GetSetting("drasanexN", "temigraf", "ClrScuro", "24,25,28")
                Case Else
                    StrColor = "0,0,0"
            End Select

            StrColor = StrColor.Trim

            Dim VrR, VrG, VrB As Int16

            VrR = CInt(StrColor.Substring(0, StrColor.IndexOf(",")))
            VrG = CInt(StrColor.Substring(StrColor.IndexOf(",") + 1, StrColor.LastIndexOf(",") - StrColor.IndexOf(",") - 1))
            VrB = CInt(StrColor.Substring(StrColor.LastIndexOf(",") + 1))

            Return Color.FromArgb(VrR, VrG, VrB)

        Catch ex As Exception

            Return Color.Gray

        End Try

    End Function


    Private Sub InitializeWebViewGoogle()

        ' Inizializza l'engine webview 2

        ' Imposta un profilo temporaneo

        Dim UserDataFolder As String = System.IO.Path.GetTempPath & "thptmpedge"

        ' The same user data folder and the same "--incognito " argument are used as for Bing.
        Dim options As CoreWebView2EnvironmentOptions = New CoreWebView2EnvironmentOptions("--incognito ", Nothing, Nothing, False, Nothing)

        Dim environmentAsync = CoreWebView2Environment.CreateAsync(Nothing, UserDataFolder, options)
        Do Until environmentAsync.IsCompleted : Application.DoEvents() : Threading.Thread.Sleep(10) : Loop
        _environmentGoogle = environmentAsync.Result

        _webViewGoogle = New Microsoft.Web.WebView2.WinForms.WebView2
        _webViewGoogle.Name = "webViewGoogle"
        AddHandler _webViewGoogle.CoreWebView2InitializationCompleted, New System.EventHandler(Of CoreWebView2InitializationCompletedEventArgs)(AddressOf WebViewGoogle_CoreWebView2InitializationCompleted)
        AddHandler _webViewGoogle.NavigationCompleted, New System.EventHandler(Of CoreWebView2NavigationCompletedEventArgs)(AddressOf WebViewGoogle_NavigationCompleted)

        ' The control is added to the form and then reparented to TabGoogle, so its Top and Left
        ' are relative to the tab page. Its size is taken from the tab page before Load has
        ' resized the form, and Resize corrects it once the view is ready.
        Me.Controls.Add(_webViewGoogle)

        _webViewGoogle.Parent = TabGoogle

        _webViewGoogle.Dock = DockStyle.None
        _webViewGoogle.Top = BtnReloadGoogle.Top + BtnReloadGoogle.Height + 2
        _webViewGoogle.Left = 0
        _webViewGoogle.Height = TabGoogle.ClientRectangle.Height - _webViewGoogle.Top - 2
        _webViewGoogle.Width = TabGoogle.ClientRectangle.Width - _webViewGoogle.Left - 2

        ' Not awaited: CoreWebView2 initialisation finishes later on the UI thread, while Load has
        ' already set Source.
        _webViewGoogle.EnsureCoreWebView2Async(_environmentGoogle)

    End Sub

    Private Sub WebViewGoogle_CoreWebView2InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs)


    End Sub

    ''' <summary>
    ''' Every successful navigation, including reloads, marks the view ready and hides the page
    ''' body's scrollbars. Failed navigations leave the flag as it was.
    ''' </summary>
    Private Sub WebViewGoogle_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)

        If e.IsSuccess Then

            WebViewGoogleReady = True

            Try
                Dim command As String

                command = "document.querySelector('body').style.overflow='hidden'"

                _webViewGoogle.ExecuteScriptAsync(command)

            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub InitializeWebViewBing()

        ' Inizializza l'engine webview 2

        ' Imposta un profilo temporaneo

        Dim UserDataFolder As String = System.IO.Path.GetTempPath & "thptmpedge"

        Dim options As CoreWebView2EnvironmentOptions = New CoreWebView2EnvironmentOptions("--incognito ", Nothing, Nothing, False, Nothing)

        Dim environmentAsync = CoreWebView2Environment.CreateAsync(Nothing, UserDataFolder, options)
        Do Until environmentAsync.IsCompleted : Application.DoEvents() : Threading.Thread.Sleep(10) : Loop
        _environmentBing = environmentAsync.Result

        _webViewBing = New Microsoft.Web.WebView2.WinForms.WebView2
        _webViewBing.Name = "webViewBing"
        AddHandler _webViewBing.CoreWebView2InitializationCompleted, New System.EventHandler(Of CoreWebView2InitializationCompletedEventArgs)(AddressOf WebViewBing_CoreWebView2InitializationCompleted)
        AddHandler _webViewBing.NavigationCompleted, New System.EventHandler(Of CoreWebView2NavigationCompletedEventArgs)(AddressOf WebViewBing_NavigationCompleted)

        Me.Controls.Add(_webViewBing)

        _webViewBing.Parent = TabBing

        _webViewBing.Dock = DockStyle.None
        _webViewBing.Top = BtnReloadBing.Top + BtnReloadBing.Height + 2
        _webViewBing.Left = 0
        _webViewBing.Height = TabBing.ClientRectangle.Height - _webViewBing.Top - 2
        _webViewBing.Width = TabBing.ClientRectangle.Width - _webViewBing.Left - 2

        _webViewBing.EnsureCoreWebView2Async(_environmentBing)

    End Sub

    Private Sub WebViewBing_CoreWebView2InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs)


    End Sub

    ''' <summary>
    ''' Same role as the Google handler; WebViewBingReady gates Bing's resizing and disposal.
    ''' </summary>
    Private Sub WebViewBing_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)

        If e.IsSuccess Then

            WebViewBingReady = True

            Try
                Dim command As String

                command = "document.querySelector('body').style.overflow='hidden'"

                _webViewBing.ExecuteScriptAsync(command)

            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Async Sub, so the Click handler returns at the first Await while the reading goes on. The
    ''' page keeps its values in elements with ids position ("lat;lon"), altitude and pixel ("x;y").
    ''' ExecuteScriptAsync returns JSON, so string results arrive wrapped in double quotes, which
    ''' are removed before parsing.
    ''' </summary>
    Private Async Sub LeggiPosizioneGoogle()

        Const CORREZIONE As Int16 = 48
        Dim LatRad, LongRad As Double
        Dim Quota As Single, OndulazioneGeoid As Single, InternoGriglia As Boolean
        Dim MyPoint As System.Drawing.Point
        Dim command As String
        Dim data As String

        Try

            command = "document.getElementById('position').innerHTML;"
            data = Await _webViewGoogle.ExecuteScriptAsync(command)

            If Not IsNothing(data) Then

                data = data.Replace("""", "")

                ' Without a ';' the latitude and longitude stay 0, and 0 is what the rest of the
                ' method uses.
                If data.Trim.IndexOf(";") >= 0 Then

                    LatRad = Val(data.Substring(0, data.IndexOf(";")))
                    LongRad = Val(data.Substring(data.IndexOf(";") + 1))

                End If

            End If

            command = "document.getElementById('altitude').innerHTML;"
            data = Await _webViewGoogle.ExecuteScriptAsync(command)

            If Not IsNothing(data) Then

                data = data.Replace("""", "")
                Quota = Val(data)

            End If

        Catch ex As Exception

            MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End Try

        If GridLoad Then
            ' The degrees read from the page are converted to radians for the grid. The sum of the
            ' page altitude and the interpolated undulation is a height above the ellipsoid, which
            ' is what the off-grid warning says was not computed.
            OndulazioneGeoid = Quota + OndulazioneEGM2008(LatRad * Math.PI / 180.0, LongRad * Math.PI / 180.0, InternoGriglia)
        Else
            ' Without a grid the point is treated as off-grid, so the warning appears and the bare
            ' page altitude is used.
            InternoGriglia = True
        End If

        If InternoGriglia Then
            MessageBox.Show("Quota ellissoidica non calcolata. Punto fuori grigliato.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            QtPtoEsp = Quota
        Else
            QtPtoEsp = OndulazioneGeoid
        End If

        command = "document.getElementById('pixel').innerHTML;"
        data = Await _webViewGoogle.ExecuteScriptAsync(command)

        If Not IsNothing(data) Then

            data = data.Replace("""", "")

            If data.Trim.IndexOf(";") >= 0 Then

                Dim bmp1 As New Bitmap(130, 130)
                Dim gr2 As Graphics = Graphics.FromImage(bmp1)

                ' The page pixel is shifted to screen coordinates and back by 48 on each axis,
                ' then a 130×130 patch of the screen is copied. Example: pixel (200,150) with
                ' ScreenPt (500,300) copies from (652,402).
                MyPoint.X = Val(data.Substring(0, data.IndexOf(";")))
                MyPoint.Y = Val(data.Substring(data.IndexOf(";") + 1))
                Dim ScreenPt As Point
                ScreenPt = Me.PointToScreen(_webViewGoogle.Location)
                MyPoint.X = MyPoint.X + ScreenPt.X - CORREZIONE
                MyPoint.Y = MyPoint.Y + ScreenPt.Y - CORREZIONE
                gr2.CopyFromScreen(MyPoint.X, MyPoint.Y, 0, 0, bmp1.Size)
                gr2.Dispose()
                lbl_img_pto.Image = bmp1

            End If

        End If

        Try

            ' Drops a marker labelled 'P' on the map at the point that was read.
            command = "placeMarker('" & LatRad.ToString.Trim.Replace(",", ".") & "','" & LongRad.ToString.Trim.Replace(",", ".") & "','P');"
            Await _webViewGoogle.ExecuteScriptAsync(command)

        Catch ex As Exception

            MessageBox.Show("Impossibile aggiungere il picchetto nella grafica." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        ' The public results and the labels are updated last. A non-empty LblLat is what later
        ' lets BtnEsp accept the point.
        LatPtoEsp = LatRad
        LonPtoEsp = LongRad

        LblLat.Text = MyOutFormat(LatPtoEsp, "0.00000000")
        LblLon.Text = MyOutFormat(LonPtoEsp, "0.00000000")
        LblQt.Text = MyOutFormat(QtPtoEsp, "0.000")

    End Sub

    ''' <summary>
    ''' Same flow as LeggiPosizioneGoogle, but the heights come from two synchronous Bing Elevation
    ''' requests, one for sea level and one for the ellipsoid, instead of the grid. If a request
    ''' fails, the message is shown and the method goes on with a height of 0.
    ''' </summary>
    Private Async Sub LeggiPosizioneBing()

        Const CORREZIONE As Int16 = 48
        Dim LatRad, LongRad As Double
        Dim Quota, OndulazioneGeoid As Single
        Dim MyPoint As System.Drawing.Point
        Dim command As String
        Dim data As String

        Try

            command = "document.getElementById('position').innerHTML;"
            data = Await _webViewBing.ExecuteScriptAsync(command)

            If Not IsNothing(data) Then

                data = data.Replace("""", "")

                If data.Trim.IndexOf(";") >= 0 Then

                    LatRad = Val(data.Substring(0, data.IndexOf(";")))
                    LongRad = Val(data.Substring(data.IndexOf(";") + 1))

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End Try

        Try

            command = "http://dev.virtualearth.net/REST/v1/Elevation/List?points=" & LatRad.ToString.Trim.Replace(",", ".") & "," & LongRad.ToString.Trim.Replace(",", ".") &
            "&heights=sealevel&key=" & My.Settings.KeyBing

            data = TCP.DownloadString(command)
            ' The whole JSON reply is split at every comma, and the seventh piece is expected to
            ' hold "elevations":[value]. Its prefix and closing bracket are removed before Val. A
            ' reply with fewer than seven pieces leaves the height at 0.
            If estrai(",", data) >= 7 Then
                StrEstr(6) = StrEstr(6).Replace("""elevations"":[", "").Replace("]", "")
                Quota = Val(StrEstr(6))
            End If

            ' Ricava la Quota ellipsoidica

            command = "http://dev.virtualearth.net/REST/v1/Elevation/List?points=" & LatRad.ToString.Trim.Replace(",", ".") & "," & LongRad.ToString.Trim.Replace(",", ".") &
            "&heights=ellipsoid&key=" & My.Settings.KeyBing

            data = TCP.DownloadString(command)
            If estrai(",", data) >= 7 Then
                StrEstr(6) = StrEstr(6).Replace("""elevations"":[", "").Replace("]", "")
                OndulazioneGeoid = Val(StrEstr(6))
            End If

        Catch ex As Exception

            MessageBox.Show("Errore imprevisto nella determinazione della quota" & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        command = "document.getElementById('pixcenter').innerHTML;"
        data = Await _webViewBing.ExecuteScriptAsync(command)

        If Not IsNothing(data) Then

            data = data.Replace("""", "")

            If data.Trim.IndexOf(";") >= 0 Then

                Dim bmp1 As New Bitmap(130, 130)
                Dim gr2 As Graphics = Graphics.FromImage(bmp1)

                MyPoint.X = Val(data.Substring(0, data.IndexOf(";")))
                MyPoint.Y = Val(data.Substring(data.IndexOf(";") + 1))

                Dim ScreenPt As Point
                ScreenPt = Me.PointToScreen(_webViewBing.Location)
                ' Same screen arithmetic as the Google path, using pixcenter plus fixed shifts of
                ' 460 and 273. Example: pixcenter (10,20) with ScreenPt (500,300) copies from
                ' (922,545).
                MyPoint.X = MyPoint.X + ScreenPt.X - CORREZIONE + 460
                MyPoint.Y = MyPoint.Y + ScreenPt.Y - CORREZIONE + 273


                gr2.CopyFromScreen(MyPoint.X, MyPoint.Y, 0, 0, bmp1.Size)
                gr2.Dispose()
                lbl_img_pto.Image = bmp1

            End If

        End If

        Try

            command = "placePushPin('" & LatRad.ToString.Trim.Replace(",", ".") & "','" & LongRad.ToString.Trim.Replace(",", ".") & "','P');"
            Await _webViewBing.ExecuteScriptAsync(command)

        Catch ex As Exception

            MessageBox.Show("Impossibile aggiungere il picchetto nella grafica." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        LatPtoEsp = LatRad
        LonPtoEsp = LongRad
        ' Only the ellipsoid value is stored as the point's height.
        QtPtoEsp = OndulazioneGeoid

        LblLat.Text = MyOutFormat(LatPtoEsp, "0.00000000")
        LblLon.Text = MyOutFormat(LonPtoEsp, "0.00000000")
        LblQt.Text = MyOutFormat(QtPtoEsp, "0.000")

    End Sub

End Class
