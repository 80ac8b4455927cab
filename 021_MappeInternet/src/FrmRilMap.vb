' Lets the user pick survey points on two embedded web maps, Google and Bing, each shown in its
' own WebView2 control, and collect them in a grid of name, latitude, longitude, ellipsoidal
' height, sea-level height and description. The constructor stores the folders and the Google key,
' creates both browser controls and builds the grid. Load checks the connection, points the views
' at local HTML pages and loads the EGM2008 grid through CalcGPS. Each position click reads the
' page's DOM by script, works out the heights, appends a grid row, proposes the next name,
' captures a thumbnail and places a marker. Export fills the public 1-based arrays and sets
' Annulla False, while the end buttons set Annulla True; both then hide the form.
Imports System.Net
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.Web
Imports Microsoft.Web.WebView2.Core
Imports System.Threading


Public Class FrmRilMap

    ''' <summary>
    ''' Annulla rilievo
    ''' </summary>
    ''' <remarks></remarks>
    Public Annulla As Boolean
    ''' <summary>
    ''' Nomi dei punti da inserire nei pregeo export
    ''' </summary>
    ''' <remarks>il vettore conterrà il nome del punto dalla posizione 1</remarks>
    Public NomiPti() As String
    ''' <summary>
    ''' Latitudini dei punti da inserire nei pregeo export espresse in gradi sessadecimali e in sistema WGS84
    ''' </summary>
    ''' <remarks>il vettore conterrà il nome del punto dalla posizione 1</remarks>
    Public LatPti() As Double
    ''' <summary>
    ''' Longitudini dei punti da inserire nei pregeo export espresse in gradi sessadecimali e in sitema WGS84
    ''' </summary>
    ''' <remarks>il vettore conterrà il nome del punto dalla posizione 1</remarks>
    Public LonPti() As Double
    ''' <summary>
    ''' Quote dei punti da inserire nei pregeo export
    ''' </summary>
    ''' <remarks>il vettore conterrà il nome del punto dalla posizione 1</remarks>
    Public QtPti() As Single
    ''' <summary>
    ''' Descrizioni dei punti da inserire nei pregeo export
    ''' </summary>
    ''' <remarks>il vettore conterrà il nome del punto dalla posizione 1</remarks>
    Public DescrPti() As String

    ''' <summary>
    ''' Browser Google Maps
    ''' </summary>
    Private _webViewGoogle As WebView2.WinForms.WebView2
    ''' <summary>
    ''' Created and waited for in InitializeWebViewGoogle, then handed to EnsureCoreWebView2Async;
    ''' it is kept for the life of the form.
    ''' </summary>
    Private _environmentGoogle As WebView2.Core.CoreWebView2Environment
    ''' <summary>
    ''' Browser Bing Maps
    ''' </summary>
    Private _webViewBing As WebView2.WinForms.WebView2
    ''' <summary>
    ''' Counterpart of the Google environment for the Bing view, built in InitializeWebViewBing with
    ''' the same folder and options.
    ''' </summary>
    Private _environmentBing As WebView2.Core.CoreWebView2Environment
    ''' <summary>
    ''' Web view google ready
    ''' </summary>
    Private WebViewGoogleReady As Boolean = False
    ''' <summary>
    ''' Web view bing ready
    ''' </summary>
    Private WebViewBingReady As Boolean = False
    ''' <summary>
    ''' Path risorse via applicazione
    ''' </summary>
    Private ThpResDir As String
    ''' <summary>
    ''' Path temporanee via applicazione
    ''' </summary>
    Private ThpTempDir As String
    ''' <summary>
    ''' Key Google
    ''' </summary>
    Private KeyGoog As String

    ''' <summary>
    ''' Variabile di connessione a internet
    ''' </summary>
    Private WithEvents TCP As New WebClient
    ''' <summary>
    ''' Funzione di calcolo della quota da grigliato EGM 2008
    ''' </summary>
    Private fGPS As CalcGPS
    ''' <summary>
    ''' Stringhe di appoggio
    ''' </summary>
    Private StrEstr() As String
    ''' <summary>
    ''' Variabile di caricamento griglia egm2008 attuata
    ''' </summary>
    Private GridLoad As Boolean

    ''' <summary>
    ''' Form creare params
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            ' CS_NOCLOSE is the Win32 class style that disables the window's Close box and menu
            ' item, so the user leaves through the form's own buttons, which ask before discarding
            ' points.
            Const CS_NOCLOSE As Integer = &H200

            ' The base parameters are taken first and the style is ORed in, so every class style
            ' the base form sets is kept.
            Dim Cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            Cp.ClassStyle = Cp.ClassStyle Or CS_NOCLOSE

            Return Cp
        End Get
    End Property

    ''' <summary>
    ''' Estrae gli elementi di una stringa divisa dal carattere separatore
    ''' </summary>
    ''' <param name="cr">carattere separatore</param>
    ''' <param name="StriTot">stringa da dividere</param>
    ''' <returns>numero di elementi divisi nella stringa separatore</returns>
    ''' <remarks></remarks>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Int16

        ' The pieces go into the shared field StrEstr, which TrovaIndirizzoBing and
        ' LeggiPosizioneBing read right after the call. StringSplitOptions.None keeps empty
        ' pieces, so "a,,b" gives 3 and an empty string gives 1. For "45.46,9.19" the count is 2,
        ' with StrEstr(0) = "45.46".
        StrEstr = StriTot.Split(New String() {cr}, System.StringSplitOptions.None)
        Try
            ' The count is the upper bound plus one. CShort throws above 32767 pieces, and the
            ' Catch then returns 0.
            estrai = CShort(StrEstr.GetUpperBound(0) + 1)

        Catch ex As Exception
            estrai = 0

        End Try

    End Function

    ''' <summary>
    ''' Carica la pagina di rilievo
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CaricaPaginaRilievo()

        ' Filled ByRef by CreaPaginaGoogleConChiave with either the temp copy holding the key or
        ' the fallback page used when the template is missing.
        Dim FileRil As String = ""
        CreaPaginaGoogleConChiave(FileRil)
        Try
            ' Setting Source starts navigation to the local file.
            ' WebViewGoogle_NavigationCompleted then sets WebViewGoogleReady, which gates the
            ' reading, layout and disposal code.
            _webViewGoogle.Source = New Uri(FileRil, UriKind.Absolute)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Errore imprevisto con Google Maps", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' The Bing page is used as stored in the common application data folder, with no key
        ' substituted, unlike the Google page, which is rewritten to a temp copy first.
        FileRil = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\bingmap.htm"
        Try
            _webViewBing.Source = New Uri(FileRil, UriKind.Absolute)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Errore imprevisto con Bing Maps", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub

    ''' <summary>
    ''' Genera nome proposto da lastname
    ''' </summary>
    ''' <param name="LastName">Ultimo nome selezionato</param>
    ''' <returns>Stringa nuomvo nomepunto</returns>
    ''' <remarks></remarks>
    Private Function NomePuntoProposto(ByVal LastName As String) As String

        ' Splits the name into non-digit and digit characters, wherever they occur, and rebuilds
        ' it as letters followed by the digit run plus one.
        Dim i As Int16
        Dim to1, to2 As String
        Dim valinti As Int32

        to1 = ""
        to2 = ""
        ' Each character is sorted into to2 if it is a digit and into to1 otherwise. For example,
        ' "P12" gives to1 "P" and to2 "12", and "A1B2" gives "AB" and "12".
        For i = 0 To LastName.Length - 1
            If LastName.Substring(i, 1) = "0" Or LastName.Substring(i, 1) = "1" Or LastName.Substring(i, 1) = "2" _
                Or LastName.Substring(i, 1) = "3" Or LastName.Substring(i, 1) = "4" Or LastName.Substring(i, 1) = "5" Or LastName.Substring(i, 1) = "6" Or LastName.Substring(i, 1) = "7" Or LastName.Substring(i, 1) = "8" Or LastName.Substring(i, 1) = "9" Then
                to2 = to2 & LastName.Substring(i, 1)
            Else
                to1 = to1 & LastName.Substring(i, 1)
            End If

        Next
        ' A name with no digits, or a digit run too large to increment, restarts the number at 1.
        If Int32.TryParse(to2, valinti) AndAlso valinti < Int32.MaxValue Then
            valinti = valinti + 1
        Else
            valinti = 1
        End If
        ' The result is "P13" for "P12", "AB13" for "A1B2", "PT1" for "PT" and "P10" for "P009",
        ' because leading zeros are lost when the digits are parsed.
        NomePuntoProposto = to1 & valinti.ToString.Trim


    End Function


    ''' <summary>
    ''' Popola la griglia latitudine longitudine
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopolaGrigliaLatLong()

        ' Clearing the columns also removes every row, so calling this wipes any surveyed points.
        ' The column keys added below ("nome", "lat", "long", "qell", "qslm", "descr") are the
        ' names that every other method uses to address cells.
        Me.GridMisLatLong.SuspendLayout()
        Me.GridMisLatLong.Rows.Clear()
        Me.GridMisLatLong.Columns.Clear()
        Me.GridMisLatLong.RowHeadersWidth = 55
        Me.GridMisLatLong.MultiSelect = True
        Me.GridMisLatLong.SelectionMode = DataGridViewSelectionMode.CellSelect
        ' Rows come only from LeggiPosizioneGoogle and LeggiPosizioneBing, and they leave only
        ' through CancellaSelezionati, which keeps the header numbering in step.
        Me.GridMisLatLong.AllowUserToAddRows = False
        Me.GridMisLatLong.AllowUserToDeleteRows = False
        Me.GridMisLatLong.DefaultCellStyle.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Regular)

        ' Every column is made not sortable, so row order always matches the header numbers that
        ' the next added row continues from.
        GridMisLatLong.Columns.Add("nome", "Nome punto")
        GridMisLatLong.Columns("nome").Width = 120
        GridMisLatLong.Columns("nome").SortMode = DataGridViewColumnSortMode.NotSortable

        GridMisLatLong.Columns.Add("lat", "Latitudine")
        GridMisLatLong.Columns("lat").Width = 140
        GridMisLatLong.Columns("lat").SortMode = DataGridViewColumnSortMode.NotSortable

        GridMisLatLong.Columns.Add("long", "Longitudine")
        GridMisLatLong.Columns("long").Width = 140
        GridMisLatLong.Columns("long").SortMode = DataGridViewColumnSortMode.NotSortable

        GridMisLatLong.Columns.Add("qell", "Quota ell.")
        GridMisLatLong.Columns("qell").Width = 110
        GridMisLatLong.Columns("qell").SortMode = DataGridViewColumnSortMode.NotSortable

        GridMisLatLong.Columns.Add("qslm", "Quota slm")
        GridMisLatLong.Columns("qslm").Width = 110
        GridMisLatLong.Columns("qslm").SortMode = DataGridViewColumnSortMode.NotSortable

        GridMisLatLong.Columns.Add("descr", "Descrizione")
        GridMisLatLong.Columns("descr").Width = 220
        GridMisLatLong.Columns("descr").SortMode = DataGridViewColumnSortMode.NotSortable

        ' Row headers stay visible because they show the 1-based point number kept by the add and
        ' delete code.
        GridMisLatLong.RowHeadersVisible = True
        Me.GridMisLatLong.ResumeLayout()

    End Sub


    ''' <summary>
    ''' Persiste o meno il ril. della battuta
    ''' </summary>
    ''' <returns>True se accetta. False se non accetta persistenza del ril. della battuta</returns>
    ''' <remarks></remarks>
    Private Function FineRilievo() As Boolean

        ' With an empty grid the method returns True without asking. Otherwise the user must
        ' confirm that the points will be discarded, and the callers set Annulla True and close
        ' only on True.
        If GridMisLatLong.RowCount > 0 Then

            If MessageBox.Show("Terminare il rilievo senza importare i punti rilevati?", "Fine rilievo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                FineRilievo = True
            Else
                FineRilievo = False
            End If

        Else
            FineRilievo = True
        End If

    End Function


    ''' <summary>
    ''' Cancella le righe selezionate dalla lista
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CancellaSelezionati()

        Dim i As Int16
        ' MessageBox.Show returns a DialogResult, and its No value equals vbNo, so the comparison
        ' below works with the Int32 it is stored in.
        Dim elim As Int32 = MessageBox.Show("Eliminare dalla lista i punti selezionati ?", "Elimina punti", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        If elim = vbNo Then
            Exit Sub
        End If

        ' The loop runs backwards so that removing a row doesn't shift the indices still to be
        ' visited. With CellSelect, a row is removed only when its "nome" cell is among the
        ' selected cells, read before any removal (a removal moves the selection to the row above).
        Dim sel = (From r As DataGridViewRow In GridMisLatLong.Rows Select r.Cells("nome").Selected).ToArray()
        ' sel was built from the same row collection, so sel(i) matches row i as long as no row
        ' has been removed above it yet.
        For i = CShort(GridMisLatLong.RowCount - 1) To 0 Step -1

            If sel(i) Then
                Me.GridMisLatLong.Rows.Remove(Me.GridMisLatLong.Rows(i))
            End If
        Next

        'Ricalcola numerazione
        For i = 1 To GridMisLatLong.RowCount
            ' Headers are rewritten as 1..n after removals, so the add methods, which number a new
            ' row as the last header plus one, continue without gaps.
            GridMisLatLong.Rows(i - 1).HeaderCell.Value = i.ToString.Trim
        Next

    End Sub


    ''' <summary>
    ''' Esporta i punti rilevati.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EsportaPuntiRilevati()

        Dim i As Int16

        'Dimensiona variabili per contenere vertici
        If GridMisLatLong.RowCount > 0 Then

            ' ReDim to RowCount gives indices 0..RowCount. Slot 0 stays empty and point k of the
            ' grid goes to index k, which matches the 1-based rule in the field remarks.
            ReDim NomiPti(GridMisLatLong.RowCount)
            ReDim LatPti(GridMisLatLong.RowCount)
            ReDim LonPti(GridMisLatLong.RowCount)
            ReDim QtPti(GridMisLatLong.RowCount)
            ReDim DescrPti(GridMisLatLong.RowCount)

            For i = 1 To GridMisLatLong.RowCount

                ' The name is upper-cased and trimmed, so "p12 " is exported as "P12".
                NomiPti(i) = CStr(GridMisLatLong("nome", i - 1).Value)
                NomiPti(i) = NomiPti(i).ToUpper.Trim

                ' Val reads the dot-decimal text that the add methods write, whatever the current
                ' culture, and the value is multiplied by PI/180. For example, "45" becomes
                ' 0.7854.
                LatPti(i) = Val(GridMisLatLong("lat", i - 1).Value) * Math.PI / 180
                LonPti(i) = Val(GridMisLatLong("long", i - 1).Value) * Math.PI / 180
                ' The OpEll check box chooses which height column is exported: ellipsoidal when
                ' checked, sea level otherwise.
                If OpEll.Checked Then
                    QtPti(i) = Val(GridMisLatLong("qell", i - 1).Value)
                Else
                    QtPti(i) = Val(GridMisLatLong("qslm", i - 1).Value)
                End If

                DescrPti(i) = CStr(GridMisLatLong("descr", i - 1).Value)

            Next

            ' False marks a completed export, as opposed to the True set by the end and close
            ' buttons.
            Annulla = False

            'Chiudi il rilievo
            _webViewGoogle.Visible = False
            ' Each view is hidden unconditionally but disposed only when its ready flag was set.
            ' The form is then hidden rather than closed, so the instance and its public arrays
            ' stay readable.
            If WebViewGoogleReady Then _webViewGoogle.Dispose()
            _webViewBing.Visible = False
            If WebViewBingReady Then _webViewBing.Dispose()
            Me.Hide()

        End If

    End Sub

    ''' <summary>
    ''' Verifica la presenza della connessione internet.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckForInternetConnection() As Boolean
        Try
            ' A GET to a well-known site with a 5-second timeout. GetResponse throws on DNS
            ' failure, timeout or an error status, and the Catch then returns False, so only a
            ' successful response is compared with OK.
            Dim httpwebreq As Net.HttpWebRequest = WebRequest.Create("http://www.google.com")
            httpwebreq.Timeout = 5000
            httpwebreq.Credentials = CredentialCache.DefaultCredentials
            Using httpwebres As Net.HttpWebResponse = httpwebreq.GetResponse

                ' This check runs again on every WMS list change, so a slow network can block the
                ' UI for up to 5 seconds each time.
                CheckForInternetConnection = (httpwebres.StatusCode = _
                    Net.HttpStatusCode.OK)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ricarica pagina carta google.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RicaricaGoogle()

        ' Stop is called before Reload so that a pending load doesn't race the reload.
        _webViewGoogle.Stop()
        ' Reload re-requests the page currently shown, which is the temp copy with the key for
        ' Google, not the template.
        _webViewGoogle.Reload()

    End Sub

    ''' <summary>
    ''' Ricarica pagina carta bing.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RicaricaBing()

        ' Same stop-then-reload order as RicaricaGoogle, applied to the Bing view.
        _webViewBing.Stop()
        _webViewBing.Reload()

    End Sub


    ''' <summary>
    ''' Trova un indirizzo nella pagina Google Maps.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TrovaIndirizzoGoogle()

        Dim indir As String
        indir = TxtLocGoogle.Text.Trim

        ' The placeholder text counts as empty input. After a valid entry the box goes back to the
        ' placeholder, before the search runs.
        If indir = "" Or indir = "Inserire località" Then
            MessageBox.Show("Inserire una località valida", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            TxtLocGoogle.Text = "Inserire località"
        End If

        Try
            ' Backslashes are doubled before quotes are escaped. Doing it the other way round
            ' would double the backslash just added for each quote. For example, O'Hara becomes
            ' findAddress('O\'Hara',17);.
            Dim script As String = "findAddress('" & indir.Replace("\", "\\").Replace("'", "\'") & "',17);"
            ' The returned task isn't awaited, so the method returns before the page runs the
            ' script.
            _webViewGoogle.ExecuteScriptAsync(script)
        Catch ex As Exception
            MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub


    ''' <summary>
    ''' Trova un indirizzo nella pagina Bing Maps.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TrovaIndirizzoBing()

        Dim indir As String
        Dim bingind As String
        Dim jsonind As String
        jsonind = ""
        indir = TxtLocBing.Text.Trim

        If indir = "" Or indir = "Inserire località" Then
            MessageBox.Show("Inserire una località valida", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            TxtLocBing.Text = "Inserire località"
        End If
        Dim numc As Int16

        'Richiede le coordinate del ricevitore al sito http://dev.virtualearth.net/REST
        'mediante la chiave My.Settings.KeyBing        
        Try
            ' Only the locality is sent, URL-escaped, with the country fixed to IT and the key
            ' read from My.Settings.KeyBing. DownloadString is synchronous and holds the UI thread
            ' until the reply arrives.
            bingind = "http://dev.virtualearth.net/REST/v1/Locations?countryRegion=IT&locality=" & Uri.EscapeDataString(indir) & "&key=" & My.Settings.KeyBing
            jsonind = TCP.DownloadString(bingind)

            ' The reply is searched as text rather than parsed as JSON, and only the first
            ' "coordinates" occurrence is used. For example, ..."coordinates":[45.46,9.19]...
            ' becomes "45.46,9.19".
            jsonind = jsonind.Substring(jsonind.IndexOf("coordinates"))
            jsonind = jsonind.Substring(jsonind.IndexOf("[") + 1)
            ' The text between the first "[" after "coordinates" and the next "]" is kept. If
            ' "coordinates" is missing, IndexOf returns -1, Substring throws, and the Catch below
            ' shows the message.
            jsonind = jsonind.Substring(0, jsonind.IndexOf("]"))
            ' estrai leaves the two values in StrEstr for the code below.
            numc = estrai(",", jsonind)

        Catch ex As Exception

            MessageBox.Show("Errore imprevisto nella determinazione dell'indirizzo" & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End Try

        ' The map is moved only when exactly two values were found. Any other count ends the
        ' method with no message.
        If numc = 2 Then
            Dim LatBing As Double
            Dim LonBing As Double
            Dim script As String
            ' Val always reads "." as the decimal separator, so "45.46" gives 45.46 on any
            ' culture.
            LatBing = Val(StrEstr(0))
            LonBing = Val(StrEstr(1))
            Try
                ' ToString follows the current culture, which may print 45.46 as "45,46". The
                ' Replace turns it back into "45.46" for the JavaScript call.
                script = "moveToLL('" & LatBing.ToString.Trim.Replace(",", ".") & "','" & LonBing.ToString.Trim.Replace(",", ".") & "',17);"
                _webViewBing.ExecuteScriptAsync(script)
            Catch ex As Exception
                MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Crea copia di pagina google con chiave API.
    ''' </summary>
    ''' <param name="FileHtmKey">Restituisce il file Html con la chiave google</param>
    ''' <remarks></remarks>
    Private Sub CreaPaginaGoogleConChiave(ByRef FileHtmKey As String)

        Dim RigRif As String
        ' The template page lives in the common application data folder. Its copy is rebuilt in
        ' the temp folder on every call.
        Dim filehtm As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\googlemap.htm"

        ' When the template is missing, FileHtmKey points to a fallback page and nothing is
        ' written or copied.
        If File.Exists(filehtm) = False Then
            FileHtmKey = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\no_google.htm"
            Exit Sub
        End If

        'Modifica la copia della paginta Html senza usare il browser
        FileHtmKey = Me.ThpTempDir & "\thprilgoog.html"
        Using RiFtx As New StreamReader(filehtm, System.Text.Encoding.Default)
            Using RiFts As New StreamWriter(FileHtmKey, False, System.Text.Encoding.Default)
                Do While Not RiFtx.EndOfStream
                    ' Every line is trimmed before it is written, so the copy keeps the content
                    ' but loses the indentation.
                    RigRif = RiFtx.ReadLine.Trim
                    ' Every line that contains the placeholder gets KeyGoog in its place. Lines
                    ' without it are written unchanged.
                    If RigRif.IndexOf("~*~GoogleMapsKey~*~") >= 0 Then
                        RigRif = RigRif.Replace("~*~GoogleMapsKey~*~", KeyGoog)
                        RiFts.WriteLine(RigRif)
                    Else
                        RiFts.WriteLine(RigRif)
                    End If
                Loop
            End Using
        End Using

        ' Each marker image is copied next to the generated page only if it exists, overwriting an
        ' older copy.
        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\gps_ant.png") Then
            File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\gps_ant.png", Me.ThpTempDir & "\gps_ant.png", True)
        End If

        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\picch.png") Then
            File.Copy(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Maps\picch.png", Me.ThpTempDir & "\picch.png", True)
        End If

    End Sub

    ''' <summary>
    ''' Imposta la grafica nel rispetto dei temi grafici adottati
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ImpostaInterfaccia()

        'Imposta colori personalizzati
        Me.TabMappe.SelectedTabBackColor = GetColorTheme(5)
        ' The selected tab and hover colours come from theme codes 5 and 6, whatever the theme.
        ' Only the remaining colours depend on the Select below.
        Me.TabMappe.HoverBorderColor = GetColorTheme(6)


        'Elenco colori
        '1 ClrSfondoWin
        '2 ClrSfondoTb
        '3 ClrSfondoLbl
        '4 ClrTextLbl
        '5 ClrTema
        '6 ClrTemaScuro
        '7 ClrScuro
        'Seleziona tema corrente

        Select Case GetSetting("drasanexN", "temigraf", "Tema", "0")
            ' GetSetting reads the stored theme with "0" as the default. A value other than "0" or
            ' "1" leaves the tab and font colours as the designer set them.
            Case "0"
                'Blu acciaio

                Me.TabMappe.TabBackColor = GetColorTheme(7)
                Me.TabMappe.UnselectedTabBackColor = GetColorTheme(7)
                Me.TabMappe.BorderColor = Color.FromArgb(34, 35, 38)

                Me.TabMappe.SelectedFontColor = Color.White
                Me.TabMappe.UnselectedFontColor = Color.White


            Case "1"
                'Chiaro

                Me.TabMappe.TabBackColor = GetColorTheme(1)
                Me.TabMappe.UnselectedTabBackColor = GetColorTheme(1)
                Me.TabMappe.BorderColor = Color.FromArgb(220, 220, 220)

                Me.TabMappe.SelectedFontColor = Color.Black
                Me.TabMappe.UnselectedFontColor = Color.Black


        End Select


    End Sub

    ''' <summary>
    ''' Costruttore Form
    ''' </summary>
    Public Sub New(ByVal ResDir As String, ByVal TempDir As String, ByVal KGoog As String)

        ' The folders and key are stored first, so that CreaPaginaGoogleConChiave and CalcGPS can
        ' read them later during Load.
        ThpResDir = ResDir
        ThpTempDir = TempDir
        KeyGoog = KGoog

        InitializeComponent()

        ' Initialize WebView
        InitializeWebViewGoogle()
        ' Both calls block, pumping messages, until their environment exists, so the constructor
        ' returns with both controls already placed on their tab pages.
        InitializeWebViewBing()

        ' This runs after InitializeComponent because it sets properties on TabMappe, which the
        ' designer code creates.
        ImpostaInterfaccia()

        'Popola lista latlon
        PopolaGrigliaLatLong()

        ' The info button is shown only when the key passed in equals this literal.
        If KeyGoog = "#1234567890" Then
            BtnInfo.Visible = True
        Else
            BtnInfo.Visible = False
        End If

        ' A one-element array means NomiPti is never Nothing, even when no export has been done.
        ReDim Me.NomiPti(0)

    End Sub

    ''' <summary>
    ''' Al caricamento della Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmRilMap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The wait cursor covers the network check, page loading and grid load below, which can
        ' all take time.
        Cursor.Current = Cursors.WaitCursor

        Me.BackColor = GetColorTheme(1)

        ' dw and dh are the border and caption sizes. Adding them, plus a 3-pixel margin, fits the
        ' window around TabMappe, matching the 3-pixel inset that Resize uses.
        Dim dw As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim dh As Int16 = Me.Height - Me.ClientRectangle.Height

        Me.Width = Me.TabMappe.Left + Me.TabMappe.Width + dw + 3
        Me.Height = Me.TabMappe.Top + Me.TabMappe.Height + dh + 3

        ' Setting SelectedIndex to 0 raises SelectedIndexChanged, which runs a connection check
        ' and a removeWMS script before any page has loaded. That handler's Try blocks absorb the
        ' errors.
        Me.ListaWMS_Google.Items.Add("Nessuno")
        Me.ListaWMS_Google.Items.Add("Ag. Entrate")
        Me.ListaWMS_Google.SelectedIndex = 0

        Me.ListaWMS_Bing.Items.Add("Nessuno")
        Me.ListaWMS_Bing.Items.Add("Ag. Entrate")
        Me.ListaWMS_Bing.SelectedIndex = 0

        ' Without a connection, the pages aren't loaded, fGPS stays Nothing and GridLoad stays
        ' False. The ready flags are never set, so the position buttons do nothing.
        If CheckForInternetConnection() Then

            CaricaPaginaRilievo()

            ' CalcGPS gets the resource folder. GridLoad records whether the EGM2008 grid loaded
            ' and decides later whether the Google heights include the undulation.
            fGPS = New CalcGPS(ThpResDir)

            'carica griglia
            GridLoad = fGPS.CaricaGrigliaEGM2008(True)

        Else

            MessageBox.Show("Questa funzione richiede una connessione Internet Attiva", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Al ridimensionamento della Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmRilMap_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' TabMappe is inset 3 pixels on every side. The map view is then sized from the client
        ' area of whichever tab page is selected.
        Dim h_tab, w_tab As Integer

        Me.TabMappe.Left = 3
        Me.TabMappe.Width = Me.ClientRectangle.Width - 6
        Me.TabMappe.Top = 3
        Me.TabMappe.Height = Me.ClientRectangle.Height - 6

        ' The match is on tab caption text. If none matches, h_tab and w_tab stay 0.
        Select Case Me.TabMappe.SelectedTab.Text
            Case "Google Maps"
                h_tab = Me.TabGoogle.ClientRectangle.Height
                w_tab = Me.TabGoogle.ClientRectangle.Width

            Case "Bing Maps"
                h_tab = Me.TabBing.ClientRectangle.Height
                w_tab = Me.TabBing.ClientRectangle.Width

            Case "Punti rilevati"
                h_tab = Me.TabPunti.ClientRectangle.Height
                w_tab = Me.TabPunti.ClientRectangle.Width

        End Select

        ' The view is laid out here only after it is ready. Until then it keeps the size set in
        ' InitializeWebViewGoogle, which uses the same formulas.
        If WebViewGoogleReady Then
            _webViewGoogle.Top = Me.BtnReloadGoogle.Top + Me.BtnReloadGoogle.Height + 2
            _webViewGoogle.Left = 0
            _webViewGoogle.Height = h_tab - _webViewGoogle.Top - 2
            ' The view leaves room for the PosizGoogle panel plus 4 pixels. With w_tab 1000 and a
            ' panel 200 wide, the view is 796 wide and the panel starts at 796.
            _webViewGoogle.Width = w_tab - _webViewGoogle.Left - Me.PosizGoogle.Width - 4

            ' Every side control is aligned to the panel's left edge, so all of them move together
            ' when the window is resized.
            Me.PosizGoogle.Left = _webViewGoogle.Left + _webViewGoogle.Width

            Me.LblG1.Left = Me.PosizGoogle.Left
            Me.LblG2.Left = Me.PosizGoogle.Left
            Me.LblG3.Left = Me.PosizGoogle.Left
            Me.LblG4.Left = Me.PosizGoogle.Left
            Me.TxtNomeGogle.Left = Me.PosizGoogle.Left
            Me.TxtDescrizGoogle.Left = Me.PosizGoogle.Left
            Me.OpEGM2008.Left = Me.PosizGoogle.Left
            Me.BtnFindRicGoogle.Left = Me.PosizGoogle.Left
            Me.lbl_img_google.Left = Me.PosizGoogle.Left
            Me.ListPtoGoogle.Left = Me.PosizGoogle.Left
            Me.BtnEndGoogle.Left = Me.PosizGoogle.Left

        End If

        ' Same layout as the Google block, applied to the Bing view and its side controls.
        If WebViewBingReady Then
            _webViewBing.Top = Me.BtnReloadBing.Top + Me.BtnReloadBing.Height + 2
            _webViewBing.Left = 0
            _webViewBing.Height = h_tab - _webViewBing.Top - 2
            _webViewBing.Width = w_tab - _webViewBing.Left - Me.PosizBing.Width - 4

            Me.PosizBing.Left = _webViewBing.Left + _webViewBing.Width

            Me.LblB1.Left = Me.PosizBing.Left
            Me.LblB2.Left = Me.PosizBing.Left
            Me.LblB3.Left = Me.PosizBing.Left
            Me.LblB4.Left = Me.PosizBing.Left
            Me.TxtNomeBing.Left = Me.PosizBing.Left
            Me.TxtDescrizBing.Left = Me.PosizBing.Left
            Me.BtnFindRicBing.Left = Me.PosizBing.Left
            Me.lbl_img_bing.Left = Me.PosizBing.Left
            Me.ListPtoBing.Left = Me.PosizBing.Left
            Me.BtnEndBing.Left = Me.PosizBing.Left

        End If

    End Sub


    'Gestione eventi form

    Private Sub BtnElem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PosizGoogle.Click
        ' The capture runs as an Async Sub, so this handler returns before the point is added.
        LeggiPosizioneGoogle()
    End Sub

    Private Sub PosizBing_Click(sender As Object, e As EventArgs) Handles PosizBing.Click
        ' Same as the Google button, but reads the point from the Bing page and asks the elevation
        ' service for its heights.
        LeggiPosizioneBing()
    End Sub


    ''' <summary>
    ''' Same shutdown sequence as the export, but Annulla is set True, and only after FineRilievo
    ''' agrees.
    ''' </summary>
    Private Sub BtnEndGoogle_Click(sender As Object, e As EventArgs) Handles BtnEndGoogle.Click
        'Persiste o meno la battuta
        If FineRilievo() = True Then
            Annulla = True

            'Chiudi il rilievo
            _webViewGoogle.Visible = False
            If WebViewGoogleReady Then _webViewGoogle.Dispose()
            _webViewBing.Visible = False
            If WebViewBingReady Then _webViewBing.Dispose()
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Same as BtnEndGoogle_Click, from the Bing tab.
    ''' </summary>
    Private Sub BtnEndBing_Click(sender As Object, e As EventArgs) Handles BtnEndBing.Click
        'Persiste o meno la battuta
        If FineRilievo() = True Then
            Annulla = True

            'Chiudi il rilievo
            _webViewGoogle.Visible = False
            If WebViewGoogleReady Then _webViewGoogle.Dispose()
            _webViewBing.Visible = False
            If WebViewBingReady Then _webViewBing.Dispose()
            Me.Hide()
        End If
    End Sub

    Private Sub BtnFindRicGoogle_Click(sender As Object, e As EventArgs) Handles BtnFindRicGoogle.Click
        ' Recenters the Google map on the position its page currently reports.
        TrovaRicevitoreGoogle()
    End Sub

    Private Sub BtnFindRicBing_Click(sender As Object, e As EventArgs) Handles BtnFindRicBing.Click
        ' Recenters the Bing map on the position its page currently reports.
        TrovaRicevitoreBing()
    End Sub

    Private Sub BtnFindLocBing_Click(sender As Object, e As EventArgs) Handles BtnFindLocBing.Click
        ' Geocodes the typed locality through the REST service and moves the Bing map there.
        TrovaIndirizzoBing()
    End Sub


    Private Sub BtnReloadBing_Click(sender As Object, e As EventArgs) Handles BtnReloadBing.Click
        ' Stops any pending load and reloads the Bing page.
        RicaricaBing()
    End Sub

    Private Sub BtnReloadGoogle_Click(sender As Object, e As EventArgs) Handles BtnReloadGoogle.Click
        ' Stops any pending load and reloads the Google page.
        RicaricaGoogle()
    End Sub


    Private Sub BtnFinLocGoogle_Click(sender As Object, e As EventArgs) Handles BtnFinLocGoogle.Click
        ' Passes the typed address to the Google page's findAddress function.
        TrovaIndirizzoGoogle()
    End Sub

    ''' <summary>
    ''' Opens a PDF kept beside the executable. If the file is missing, a message is shown.
    ''' </summary>
    Private Sub BtnInfo_Click(sender As Object, e As EventArgs) Handles BtnInfo.Click
        Dim PathMan As String
        PathMan = Application.StartupPath & "\info_google_maps.pdf"
        If File.Exists(PathMan) Then
            System.Diagnostics.Process.Start(PathMan)
        Else
            MessageBox.Show("Non trovo il file della guida in linea", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub
    ''' <summary>
    ''' Index 0 removes the overlay. Index 1 removes it and then adds it again, so selecting it
    ''' twice doesn't stack layers. Script errors are ignored.
    ''' </summary>
    Private Sub ListaWMS_Google_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaWMS_Google.SelectedIndexChanged
        If CheckForInternetConnection() = True Then
            Select Case Me.ListaWMS_Google.SelectedIndex
                Case 0
                    Try
                        Dim script As String = "removeWMS();"
                        _webViewGoogle.ExecuteScriptAsync(script)
                    Catch ex As Exception
                    End Try
                Case 1
                    Try
                        Dim script As String = "removeWMS();"
                        _webViewGoogle.ExecuteScriptAsync(script)
                        script = "addWMS();"
                        _webViewGoogle.ExecuteScriptAsync(script)
                    Catch ex As Exception
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same as the Google list, except that the Bing page adds the layer through insertWMS.
    ''' </summary>
    Private Sub ListaWMS_Bing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaWMS_Bing.SelectedIndexChanged
        If CheckForInternetConnection() = True Then
            Select Case Me.ListaWMS_Bing.SelectedIndex
                Case 0
                    Try
                        Dim script As String = "removeWMS();"
                        _webViewBing.ExecuteScriptAsync(script)
                    Catch ex As Exception
                    End Try
                Case 1
                    Try
                        Dim script As String = "removeWMS();"

                        _webViewBing.ExecuteScriptAsync(script)
                        script = "insertWMS();"
                        _webViewBing.ExecuteScriptAsync(script)
                    Catch ex As Exception
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same confirmation and shutdown as the two end buttons.
    ''' </summary>
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        'Persiste o meno la battuta
        If FineRilievo() = True Then
            Annulla = True

            'Chiudi il rilievo
            _webViewGoogle.Visible = False
            If WebViewGoogleReady Then _webViewGoogle.Dispose()
            _webViewBing.Visible = False
            If WebViewBingReady Then _webViewBing.Dispose()
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected points after a confirmation and renumbers the rest.
    ''' </summary>
    Private Sub BtnCancRow_Click(sender As Object, e As EventArgs) Handles BtnCancRow.Click
        'Cancella i punti selezionati
        CancellaSelezionati()
    End Sub

    ''' <summary>
    ''' Copies the grid into the public arrays and hides the form, but only when there is at least
    ''' one row.
    ''' </summary>
    Private Sub BtnEsp_Click(sender As Object, e As EventArgs) Handles BtnEsp.Click
        'Esporta punti rilevati
        EsportaPuntiRilevati()
    End Sub

    ''' <summary>
    ''' Codes 1 to 7 read an "R,G,B" string from the stored theme settings, each with its own
    ''' default. Any other code gives black, and unreadable text gives gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Int16) As Color

        Dim sCol As String

        Try

            'Legge colore dal set temi
            Select Case TypeC

                Case 1
                    sCol = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    sCol = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    sCol = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    sCol = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case 5
                    sCol = GetSetting("drasanexN", "temigraf", "ClrTema", "67,151,29")
                Case 6
                    sCol = GetSetting("drasanexN", "temigraf", "ClrTemaScuro", "49,111,21")
                Case 7
                    sCol = GetSetting("drasanexN", "temigraf", "ClrScuro", "24,25,28")
                Case Else
                    sCol = "0,0,0"

            End Select

            sCol = sCol.Trim

            ' The string is cut at the first and last comma. For "67,151,29": R = 67, G is the 3
            ' characters after index 2, "151", and B = 29. With only one comma, G's length comes
            ' out as -1, Substring throws and the result is gray. A value above 255 also throws,
            ' in FromArgb.
            Dim R As Int16 = CInt(sCol.Substring(0, sCol.IndexOf(",")))
            Dim G As Int16 = CInt(sCol.Substring(sCol.IndexOf(",") + 1, sCol.LastIndexOf(",") - sCol.IndexOf(",") - 1))
            Dim B As Int16 = CInt(sCol.Substring(sCol.LastIndexOf(",") + 1))

            GetColorTheme = Color.FromArgb(R, G, B)

        Catch ex As Exception

            'Colore di default
            GetColorTheme = Color.Gray

        End Try

    End Function

    Private Sub InitializeWebViewGoogle()

        ' The user data folder sits under the system temp path, and the option string is passed as
        ' extra browser arguments.
        Dim userFolder As String = System.IO.Path.GetTempPath() & "thptmpedge"
        Dim options = New WebView2.Core.CoreWebView2EnvironmentOptions("--incognito ")
        Dim asyncResult = WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, userFolder, options)
        ' The environment arrives through the UI thread's message queue, so messages are pumped
        ' until it exists. Both views use the same user data folder and identical options, which
        ' WebView2 requires for environments that share a folder.
        Do Until asyncResult.IsCompleted : Application.DoEvents() : Thread.Sleep(10) : Loop
        ' Result doesn't block here, because the loop above has already waited for completion.
        _environmentGoogle = asyncResult.Result

        _webViewGoogle = New WebView2.WinForms.WebView2()

        ' Set properties
        _webViewGoogle.Name = "webViewGoogle"

        ' Add event handlers
        AddHandler _webViewGoogle.NavigationCompleted, AddressOf WebViewGoogle_NavigationCompleted

        ' The control is added to the form first and then reparented to TabGoogle, where it stays.
        Me.Controls.Add(_webViewGoogle)

        ' Format
        _webViewGoogle.Parent = TabGoogle
        _webViewGoogle.Dock = DockStyle.None
        ' Initial placement uses the same formulas as FrmRilMap_Resize, so the view is sized
        ' before it becomes ready.
        _webViewGoogle.Top = Me.BtnReloadGoogle.Top + Me.BtnReloadGoogle.Height + 2
        _webViewGoogle.Left = 0
        _webViewGoogle.Height = TabGoogle.ClientRectangle.Height - _webViewGoogle.Top - 2
        _webViewGoogle.Width = TabGoogle.ClientRectangle.Width - _webViewGoogle.Left - Me.PosizGoogle.Width - 4

        ' This call isn't awaited. The Source set later in CaricaPaginaRilievo navigates once the
        ' control has finished initializing with this environment.
        _webViewGoogle.EnsureCoreWebView2Async(_environmentGoogle)

    End Sub

    Private Sub WebViewGoogle_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' A failed navigation leaves the flag False, so reading, layout and disposal of this view
        ' stay disabled.
        If e.IsSuccess Then

            WebViewGoogleReady = True

            'Disable scrollbar
            Try
                ' Hiding body overflow removes the page scrollbars, so the map fills the control.
                Dim script As String = "document.querySelector('body').style.overflow='hidden'"
                _webViewGoogle.ExecuteScriptAsync(script)
            Catch ex As Exception
            End Try

        End If
    End Sub

    Private Sub InitializeWebViewBing()

        ' Same folder and options as the Google view, as required for environments that share a
        ' user data folder.
        Dim userFolder As String = System.IO.Path.GetTempPath() & "thptmpedge"
        Dim options = New WebView2.Core.CoreWebView2EnvironmentOptions("--incognito ")
        Dim asyncResult = WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, userFolder, options)
        Do Until asyncResult.IsCompleted : Application.DoEvents() : Thread.Sleep(10) : Loop
        _environmentBing = asyncResult.Result

        _webViewBing = New WebView2.WinForms.WebView2()

        ' Set properties
        _webViewBing.Name = "webViewBing"

        ' Add event handlers
        AddHandler _webViewBing.CoreWebView2InitializationCompleted, New EventHandler(Of CoreWebView2InitializationCompletedEventArgs)(AddressOf WebViewBing_CoreWebView2InitializationCompleted)
        AddHandler _webViewBing.NavigationCompleted, AddressOf WebViewBing_NavigationCompleted

        ' Added to the form and then reparented to TabBing, in the same way as the Google view.
        Me.Controls.Add(_webViewBing)

        ' Format
        _webViewBing.Parent = TabBing
        _webViewBing.Dock = DockStyle.None
        ' Uses the same placement formulas as the Bing block in FrmRilMap_Resize.
        _webViewBing.Top = Me.BtnReloadBing.Top + Me.BtnReloadBing.Height + 2
        _webViewBing.Left = 0
        _webViewBing.Height = TabBing.ClientRectangle.Height - _webViewBing.Top - 2
        _webViewBing.Width = TabBing.ClientRectangle.Width - _webViewBing.Left - Me.PosizBing.Width - 4

        ' This call isn't awaited. Completion raises CoreWebView2InitializationCompleted, which
        ' sets WebViewBingReady.
        _webViewBing.EnsureCoreWebView2Async(_environmentBing)

    End Sub
    Private Sub WebViewBing_CoreWebView2InitializationCompleted(sender As Object, e As WebView2.Core.CoreWebView2InitializationCompletedEventArgs)
        ' This sets the flag whether initialization succeeded or not, because the event arguments
        ' aren't checked.
        WebViewBingReady = True
    End Sub

    Private Sub WebViewBing_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' Sets the flag again after a successful load and hides the page scrollbars, as the Google
        ' handler does.
        If e.IsSuccess Then

            WebViewBingReady = True
            'Disable scrollbar
            Try
                Dim script As String = "document.querySelector('body').style.overflow='hidden'"
                _webViewBing.ExecuteScriptAsync(script)
            Catch ex As Exception
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Async Sub: each Await hands control back to the UI thread, and the rest runs on that thread
    ''' when the script result arrives.
    ''' </summary>
    Private Async Sub LeggiPosizioneGoogle()

        ' Does nothing until the Google page has finished a successful navigation.
        If WebViewGoogleReady Then

            Dim nomepunto, letto, descrpo As String
            Dim Result As String
            Dim latp As Double = 0
            Dim lonp As Double = 0
            Dim qterreno As Single = 0
            Dim zonaFrancia As Boolean = False

            nomepunto = Me.TxtNomeGogle.Text.Trim
            ' A name is required. An empty description gets a fixed default text instead.
            If nomepunto = "" Then
                MessageBox.Show("Attribuire un nome al punto da rilevare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            descrpo = Me.TxtDescrizGoogle.Text.Trim
            If descrpo = "" Then

                descrpo = "Punto mappa Google"
            End If

            Try
                ' ExecuteScriptAsync returns JSON, so a string comes back wrapped in double
                ' quotes. A script error yields "null", which has no ";", so both coordinates stay
                ' 0.
                Result = Await _webViewGoogle.ExecuteScriptAsync("document.getElementById('position').innerHTML;")

                letto = Result
                If Not IsNothing(letto) Then

                    letto = letto.Replace("""", "")
                    If letto.Trim.IndexOf(";") >= 0 Then

                        ' The text is expected as "lat;lon". For example, "45.5;9.2" gives latp
                        ' 45.5 and lonp 9.2, because Val stops at the ";" and reads "." as the
                        ' decimal point.
                        latp = Val(letto.Substring(0, letto.IndexOf(";")))
                        lonp = Val(letto.Substring(letto.IndexOf(";") + 1))

                    End If
                End If

                ' The altitude text is read as the terrain height. Text that isn't numeric gives
                ' 0.
                Result = Await _webViewGoogle.ExecuteScriptAsync("document.getElementById('altitude').innerHTML;")

                letto = Result
                If Not IsNothing(letto) Then

                    letto = letto.Replace("""", "")
                    qterreno = Val(letto)

                End If

            Catch ex As Exception

                MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            End Try
            Dim i As Int16
            Dim quadrato As Int32

            ' i is the 1-based number of the row about to be added. With 3 rows present, i becomes
            ' 4 and the new row is Rows(3).
            i = Me.GridMisLatLong.Rows.Count
            i = i + 1

            Me.GridMisLatLong.Rows.Add()

            ' The first row is numbered "1". Later rows take the previous row's header plus one,
            ' so headers 1..3 lead to 4.
            If Me.GridMisLatLong.RowCount = 1 Then
                Me.GridMisLatLong.Rows(i - 1).HeaderCell.Value = "1"
            Else
                quadrato = Convert.ToInt16(Me.GridMisLatLong.Rows(i - 2).HeaderCell.Value) + 1
                Me.GridMisLatLong.Rows(i - 1).HeaderCell.Value = quadrato.ToString.Trim
            End If

            Me.GridMisLatLong.Item("nome", i - 1).Value = nomepunto
            ' Each value is stored as invariant dot-decimal text, which is what
            ' EsportaPuntiRilevati later reads back with Val.
            Me.GridMisLatLong.Item("lat", i - 1).Value = latp.ToString.Trim.Replace(",", ".")
            Me.GridMisLatLong.Item("long", i - 1).Value = lonp.ToString.Trim.Replace(",", ".")

            If GridLoad Then
                ' The ellipsoidal height is the terrain height plus the EGM2008 undulation, looked
                ' up with the coordinates converted to radians. For example, 120 plus an
                ' undulation of 47.3 gives 167.3.
                Me.GridMisLatLong.Item("qell", i - 1).Value = (qterreno + fGPS.OndulazioneEGM2008(latp * Math.PI / 180, lonp * Math.PI / 180, zonaFrancia)).ToString.Trim.Replace(",", ".")
            Else
                ' Without the grid, both height columns get the same terrain value.
                Me.GridMisLatLong.Item("qell", i - 1).Value = (qterreno).ToString.Trim.Replace(",", ".")
            End If
            Me.GridMisLatLong.Item("qslm", i - 1).Value = (qterreno).ToString.Trim.Replace(",", ".")
            Me.GridMisLatLong.Item("descr", i - 1).Value = descrpo

            'Imposta nuove label e nome punto proposto
            Me.TxtNomeGogle.Text = NomePuntoProposto(nomepunto)
            Me.TxtNomeBing.Text = NomePuntoProposto(nomepunto)

            Me.ListPtoGoogle.Items.Add(nomepunto)
            Me.ListPtoGoogle.SelectedIndex = Me.ListPtoGoogle.Items.Count - 1

            ' zonaFrancia is passed to OndulazioneEGM2008 and only checked here, after the row has
            ' already been added.
            If zonaFrancia Then
                MessageBox.Show("Quota ellissoidica non calcolata. Punto fuori grigliato.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ' The page's pixel element gives the point's "x;y" inside the view. A 130×130
            ' screenshot is taken with its corner 48 pixels up and left of that point.
            Result = Await _webViewGoogle.ExecuteScriptAsync("document.getElementById('pixel').innerHTML;")

            letto = Result
            If Not IsNothing(letto) Then

                letto = letto.Replace("""", "")
                If letto.Trim.IndexOf(";") >= 0 Then

                    Dim bit As New Bitmap(130, 130)
                    Dim graf As Graphics = Graphics.FromImage(bit)
                    Dim coord As Point

                    coord.X = Val(letto.Substring(0, letto.IndexOf(";")))
                    coord.Y = Val(letto.Substring(letto.IndexOf(";") + 1))

                    Dim pscr As Point = Me.PointToScreen(_webViewGoogle.Location)

                    ' For example, a pixel of "300;200" with a view origin on screen of (100,150)
                    ' gives a capture corner of (352,302).
                    coord.X = coord.X + pscr.X - 48
                    coord.Y = coord.Y + pscr.Y - 48

                    ' CopyFromScreen copies whatever is on screen at those coordinates, including
                    ' any window that overlaps the map.
                    graf.CopyFromScreen(coord.X, coord.Y, 0, 0, bit.Size)
                    graf.Dispose()

                    Me.lbl_img_google.Image = bit

                End If
            End If

            Try
                ' The name is escaped in the same backslash-then-quote order as in
                ' TrovaIndirizzoGoogle, so it can't end the JavaScript string early.
                letto = "placeMarker('" & latp.ToString.Trim.Replace(",", ".") & "','" & lonp.ToString.Trim.Replace(",", ".") & "','" & nomepunto.Replace("\", "\\").Replace("'", "\'") & "');"
                Await _webViewGoogle.ExecuteScriptAsync(letto)
            Catch ex As Exception
                MessageBox.Show("Impossibile aggiungere il picchetto nella grafica." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Follows the Google flow, but takes both heights from the elevation REST service instead of
    ''' the page and the EGM2008 grid.
    ''' </summary>
    Private Async Sub LeggiPosizioneBing()

        ' WebViewBingReady may already be True after initialization alone, before the page has
        ' loaded.
        If WebViewBingReady Then

            Dim nomepunto, letto, descrpo As String
            Dim Result As String
            Dim risposta As String
            Dim latp As Double = 0
            Dim lonp As Double = 0
            Dim qtel As Single = 0
            Dim qslm As Single = 0



            nomepunto = Me.TxtNomeBing.Text.Trim
            If nomepunto = "" Then
                MessageBox.Show("Attribuire un nome al punto da rilevare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            descrpo = Me.TxtDescrizBing.Text.Trim
            If descrpo = "" Then

                descrpo = "Punto mappa Bing"
            End If

            Try
                ' Same JSON-quoted "lat;lon" read as in LeggiPosizioneGoogle. A "null" result
                ' leaves both coordinates at 0.
                Result = Await _webViewBing.ExecuteScriptAsync("document.getElementById('position').innerHTML;")

                letto = Result

                If Not IsNothing(letto) Then

                    letto = letto.Replace("""", "")
                    If letto.Trim.IndexOf(";") >= 0 Then

                        latp = Val(letto.Substring(0, letto.IndexOf(";")))
                        lonp = Val(letto.Substring(letto.IndexOf(";") + 1))

                    End If
                End If
            Catch ex As Exception

                MessageBox.Show("Impossibile ricavare le misure dalla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            End Try


            Try
                ' Two synchronous requests are made for the same point, one for sea-level height
                ' and one for ellipsoidal height. Each holds the UI thread until its reply
                ' arrives.
                letto = "http://dev.virtualearth.net/REST/v1/Elevation/List?points=" & latp.ToString.Trim.Replace(",", ".") & "," & lonp.ToString.Trim.Replace(",", ".") & "&heights=sealevel&key=" & My.Settings.KeyBing
                risposta = TCP.DownloadString(letto)

                ' The reply is split on commas, and the height is taken from the seventh piece,
                ' index 6, after removing its "elevations":[ prefix and the "]". For example,
                ' "elevations":[123] gives 123. Fewer than 7 pieces leave the height at 0.
                If estrai(",", risposta) >= 7 Then
                    StrEstr(6) = StrEstr(6).Replace("""elevations"":[", "").Replace("]", "")
                    qslm = Val(StrEstr(6))
                End If

                letto = "http://dev.virtualearth.net/REST/v1/Elevation/List?points=" & latp.ToString.Trim.Replace(",", ".") & "," & lonp.ToString.Trim.Replace(",", ".") & "&heights=ellipsoid&key=" & My.Settings.KeyBing

                risposta = TCP.DownloadString(letto)

                If estrai(",", risposta) >= 7 Then

                    StrEstr(6) = StrEstr(6).Replace("""elevations"":[", "").Replace("]", "")
                    qtel = Val(StrEstr(6))

                End If


            Catch ex As Exception

                ' After this message the row is still added, using whichever heights were read
                ' before the failure, or 0.
                MessageBox.Show("Errore imprevisto nella determinazione della quota" & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End Try


            Dim i As Int16
            Dim quadrato As Int32

            ' The new row is numbered as in LeggiPosizioneGoogle: its header is the previous row's
            ' header plus one.
            i = Me.GridMisLatLong.Rows.Count
            i = i + 1

            Me.GridMisLatLong.Rows.Add()

            If Me.GridMisLatLong.RowCount = 1 Then
                Me.GridMisLatLong.Rows(i - 1).HeaderCell.Value = "1"
            Else
                quadrato = Convert.ToInt16(Me.GridMisLatLong.Rows(i - 2).HeaderCell.Value) + 1
                Me.GridMisLatLong.Rows(i - 1).HeaderCell.Value = quadrato.ToString.Trim
            End If

            Me.GridMisLatLong.Item("nome", i - 1).Value = nomepunto
            Me.GridMisLatLong.Item("lat", i - 1).Value = latp.ToString.Trim.Replace(",", ".")
            Me.GridMisLatLong.Item("long", i - 1).Value = lonp.ToString.Trim.Replace(",", ".")
            Me.GridMisLatLong.Item("qell", i - 1).Value = qtel.ToString.Trim.Replace(",", ".")
            Me.GridMisLatLong.Item("qslm", i - 1).Value = qslm.ToString.Trim.Replace(",", ".")
            Me.GridMisLatLong.Item("descr", i - 1).Value = descrpo

            'Imposta nuove label e nome punto proposto
            Me.TxtNomeGogle.Text = NomePuntoProposto(nomepunto)
            Me.TxtNomeBing.Text = NomePuntoProposto(nomepunto)

            Me.ListPtoBing.Items.Add(nomepunto)
            Me.ListPtoBing.SelectedIndex = Me.ListPtoBing.Items.Count - 1

            ' The pixcenter text is read as "x;y". The capture corner then adds fixed offsets on
            ' top of the 48-pixel inset.
            Result = Await _webViewBing.ExecuteScriptAsync("document.getElementById('pixcenter').innerHTML;")

            letto = Result
            If Not IsNothing(letto) Then letto = letto.Replace("""", "")
            ' Both null checks are repeated here because letto may be Nothing after the quote
            ' stripping above.
            If Not IsNothing(letto) AndAlso letto.Trim.IndexOf(";") >= 0 Then

                Dim bit As New Bitmap(130, 130)
                Dim graf As Graphics = Graphics.FromImage(bit)
                Dim coord As Point

                coord.X = Val(letto.Substring(0, letto.IndexOf(";")))
                coord.Y = Val(letto.Substring(letto.IndexOf(";") + 1))

                Dim pscr As Point = Me.PointToScreen(_webViewBing.Location)

                ' For example, "10;20" with a view origin on screen of (100,150) gives X =
                ' 10+100−48+460 = 522 and Y = 20+150−48+273 = 395.
                coord.X = coord.X + pscr.X - 48 + 460
                coord.Y = coord.Y + pscr.Y - 48 + 273

                graf.CopyFromScreen(coord.X, coord.Y, 0, 0, bit.Size)
                graf.Dispose()

                Me.lbl_img_bing.Image = bit

            End If

            Try
                ' The marker call uses the same escaping of the name as in the Google version.
                letto = "placePushPin('" & latp.ToString.Trim.Replace(",", ".") & "','" & lonp.ToString.Trim.Replace(",", ".") & "','" & nomepunto.Replace("\", "\\").Replace("'", "\'") & "');"
                Await _webViewBing.ExecuteScriptAsync(letto)
            Catch ex As Exception
                MessageBox.Show("Impossibile aggiungere il picchetto nella grafica." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Reads the position the page reports and sends the map back there with the third argument
    ''' '18'. If the text has no ";", latp and lonp keep 0 and the map moves to 0,0.
    ''' </summary>
    Private Async Sub TrovaRicevitoreGoogle()

        Dim latp, lonp As Double

        Try
            Dim Result As String
            Dim letto As String
            Result = Await _webViewGoogle.ExecuteScriptAsync("document.getElementById('position').innerHTML;")

            letto = Result

            If Not IsNothing(letto) Then

                letto = letto.Replace("""", "")
                If letto.Trim.IndexOf(";") >= 0 Then

                    latp = Val(letto.Substring(0, letto.IndexOf(";")))
                    lonp = Val(letto.Substring(letto.IndexOf(";") + 1))

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Impossibile trovare il ricevitore sulla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        Try
            ' The coordinates are converted to dot-decimal text, as in TrovaIndirizzoBing, before
            ' they are put into the script.
            Dim script As String = "moveToLL('" & latp.ToString.Trim.Replace(",", ".") & "','" & lonp.ToString.Trim.Replace(",", ".") & "','18');"
            Await _webViewGoogle.ExecuteScriptAsync(script)
        Catch ex As Exception
            MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Same as TrovaRicevitoreGoogle, applied to the Bing view. It doesn't check WebViewBingReady
    ''' first.
    ''' </summary>
    Private Async Sub TrovaRicevitoreBing()

        Dim latp, lonp As Double

        Try
            Dim Result As String
            Dim letto As String
            Result = Await _webViewBing.ExecuteScriptAsync("document.getElementById('position').innerHTML;")

            letto = Result

            If Not IsNothing(letto) Then

                letto = letto.Replace("""", "")
                If letto.Trim.IndexOf(";") >= 0 Then

                    latp = Val(letto.Substring(0, letto.IndexOf(";")))
                    lonp = Val(letto.Substring(letto.IndexOf(";") + 1))

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Impossibile trovare il ricevitore sulla mappa.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        Try
            Dim script As String = "moveToLL('" & latp.ToString.Trim.Replace(",", ".") & "','" & lonp.ToString.Trim.Replace(",", ".") & "','18');"
            Await _webViewBing.ExecuteScriptAsync(script)
        Catch ex As Exception
            MessageBox.Show("Impossibile visualizzare il ricevitore." & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub


End Class
