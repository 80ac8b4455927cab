' Configures a WMS map connection. The user enters a server address, the form downloads the
' server's GetCapabilities XML, lets the user pick layers and a tile size, and writes the choices
' to a text file. BtnConfig runs CaricaImpostazioni, which downloads through MyDownloadFile. That
' method polls flags set by PrgComplete and by the cancel button, then hands the file to
' LetturaXML to fill the form. BtnSel runs VerificaSelezioni and then CreaFileConnessione. That
' last step also reads Stili and TipoSR, which only the parser fills, so the parse has to come
' before the save.
Imports System.IO
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.ComponentModel
Public Class FrmCfgWmsMap
    ''' <summary>
    ''' Shared client for the asynchronous download. Its DownloadFileCompleted event drives
    ''' PrgComplete.
    ''' </summary>
    Private WithEvents TCP As New WebClient
    ''' <summary>
    ''' DownEnd marks a successful download and DownInter a cancelled or failed one. MyDownloadFile
    ''' clears both before each request and then polls them.
    ''' </summary>
    Private DownEnd As Boolean
    Private DownInter As Boolean
    Private Stili As String
    Private TipoSR As String
    ''' <summary>
    ''' Set by the cancel button so the polling loop in MyDownloadFile returns False.
    ''' </summary>
    Private Interrompi As Boolean
#Region "Variabili per la gestione del tema grafico e altro"
    Private ThpResDir As String
    Private ThpTempDir As String
    ''' <summary>
    ''' The resource folder receives the wmsM connection files. The temp folder receives the
    ''' downloaded infowms.xml.
    ''' </summary>
    Public Sub New(_ThpResDir As String, _ThpTempDir As String)
        InitializeComponent()
        ThpResDir = _ThpResDir : ThpTempDir = _ThpTempDir
    End Sub
    Private Sub FrmCfgWMSMap_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = GetColorTheme(1)
        ' [OF] and OH are the border and title-bar sizes, taken as outer size minus client size.
        ' With them the client area ends 9 pixels past BtnSel's bottom-right corner. For example,
        ' width 300 with client width 284 gives OF=16, and BtnSel at Left 200 and Width 80 gives
        ' Width=200+80+16+9=305.
        Dim [OF] As Short = Width - ClientRectangle.Width
        Dim OH As Short = Height - ClientRectangle.Height
        Me.Width = BtnSel.Left + BtnSel.Width + [OF] + 9
        Me.Height = BtnSel.Top + BtnSel.Height + OH + 9

        ' Index 1 selects 256 as the default. LetturaXML may change the selection when the server
        ' reports a MaxHeight.
        ListTileSize.Items.Add("128")
        ListTileSize.Items.Add("256")
        ListTileSize.Items.Add("512")
        ListTileSize.Items.Add("1024")
        ListTileSize.Items.Add("2048")
        ListTileSize.Items.Add("4096")
        ListTileSize.SelectedIndex = 1
    End Sub
    Private Sub FrmCfgWMS_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Paints a vertical gradient from 6 pixels above the cancel button to the bottom edge,
        ' from the back color to theme color 2. It then draws a gray line along the top edge.
        Dim FRct As New Rectangle(0, btn_annulla.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - btn_annulla.Top + 6)
        Using Pn As New LinearGradientBrush(FRct, Me.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(Pn, FRct)
        End Using
        Using P As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(P, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

#End Region

    Private Sub btn_annulla_Click(sender As System.Object, e As System.EventArgs) Handles btn_annulla.Click
        ' The flag is set before closing so a download loop still pumping messages inside
        ' MyDownloadFile stops and returns False.
        Interrompi = True
        Me.Close()
    End Sub

    Private Sub BtnConfig_Click(sender As Object, e As EventArgs) Handles BtnConfig.Click
        CaricaImpostazioni()
    End Sub
    Private Sub BtnSel_Click(sender As Object, e As EventArgs) Handles BtnSel.Click
        If VerificaSelezioni() Then
            CreaFileConnessione()
            Me.Close()
        End If
    End Sub
    Private Sub CaricaImpostazioni()
        If Not CheckForInternetConnection() Then
            MessageBox.Show("Connessione Internet assente. Impossibile collegarsi al server WMS.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim pppathserv As String
        Dim ConnServer As String = TxtServerWMS.Text.Trim
        If ConnServer = "" Then MessageBox.Show("Inserire l'indirizzo del server!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        ' The "?" lets the parameters appended with "&" form a query string. For example,
        ' "host/wms" becomes "host/wms?&SERVICE=WMS&REQUEST=GetCapabilities".
        If ConnServer.IndexOf("?") < 0 Then ConnServer = ConnServer & "?" ' se non ha ? lo mette
        Try
            BtnConfig.Enabled = False
            ' The check ignores case. An address that already contains a GetCapabilities request
            ' is used unchanged.
            If ConnServer.ToLower.IndexOf("getcapabilities") < 0 Then
                pppathserv = ConnServer & "&SERVICE=WMS&REQUEST=GetCapabilities"
            Else
                pppathserv = ConnServer
            End If
            ' Swaps every "wfs" or "WFS" anywhere in the address, host and path included. Other
            ' casings such as "Wfs" are kept.
            pppathserv = pppathserv.Replace("wfs", "wms").Replace("WFS", "WMS")
            ' Blocks until the download ends. On a non-empty file it can first show the XML in an
            ' editor when OpXML is checked, then parses it. After the parse it enables the option
            ' panel and the save button.
            If MyDownloadFile(pppathserv, ThpTempDir & "\infowms.xml") Then
                Dim InfoF As New FileInfo(ThpTempDir & "\infowms.xml")
                If InfoF.Length > 0 Then
                    If OpXML.Checked Then
                        Using EditSt As New NorbeRix.ShowEditor
                            EditSt.VisualizzaEditor(ThpTempDir & "\infowms.xml", 4, New Point, 0, 0)
                        End Using
                    End If
                    If File.Exists(ThpTempDir & "\infowms.xml") Then
                        LetturaXML(ThpTempDir & "\infowms.xml")
                        PanelOption.Enabled = True : BtnSel.Enabled = True
                        BtnConfig.Enabled = True
                    End If
                Else
                    BtnConfig.Enabled = True
                End If
            Else
                ' A failed or interrupted download cancels any pending asynchronous operation and
                ' re-enables the button so the user can retry.
                TCP.CancelAsync() : BtnConfig.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato : " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            BtnConfig.Enabled = True
        End Try
    End Sub
    Private Function MyDownloadFile(StriUri As String, FileOut As String) As Boolean
        ' Removing the old file keeps a stale capabilities document from an earlier request from
        ' being read.
        If File.Exists(FileOut) Then File.Delete(FileOut) : Threading.Thread.Sleep(100) : Application.DoEvents()
        DownEnd = False : DownInter = False
        ' Starts the asynchronous download, then polls every 100 ms while pumping messages so the
        ' completion event and button clicks can run. Interrompi is tested first, so a cancel wins
        ' even if the download has just finished.
        TCP.DownloadFileAsync(New Uri(StriUri), FileOut)
        While True
            Application.DoEvents()
            If Interrompi Then Return False
            If DownEnd = True Then Return True
            If DownInter = True Then Return False
            Threading.Thread.Sleep(100)
        End While
    End Function
    Private Sub PrgComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        ' The error message is shown here. Callers only see False and show nothing more.
        If e.Cancelled = True OrElse e.Error IsNot Nothing Then
            MessageBox.Show("Errore! Il download non è stato completato!", "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownInter = True : Exit Sub
        Else
            DownEnd = True : Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Keeps a stack of open element names in out, indexed by depth Tipo starting at 1. An element
    ''' pushes, EndElement pops, and each text node is judged by its innermost element out(Tipo) and
    ''' that element's parent out(Tipo-1). Nesting deeper than 20 overflows the array and ends in
    ''' the Catch with False.
    ''' </summary>
    Private Function LetturaXML(FileXMl As String) As Boolean
        Dim CurValue As String
        Dim out(20) As String
        Dim Tipo As Short = 0
        Dim CurValue2 As Short
        ' With no resolver, external DTDs and entities referenced by the document are not fetched.
        Dim xmlRdr As XmlTextReader = New XmlTextReader(FileXMl)
        xmlRdr.XmlResolver = Nothing
        For CurValue2 = 1 To 20 : out(CurValue2) = "" : Next
        Tipo = 0 : ListLayer.Items.Clear() : ListEPSG.Items.Clear() : Stili = ""
        Try
            While xmlRdr.Read() = True
                Select Case xmlRdr.NodeType
                    Case XmlNodeType.Element
                        Tipo = (Tipo + 1)
                        out(Tipo) = xmlRdr.Name
                        Select Case xmlRdr.Name
                            ' The root element's version attribute fills TxtWMS_ver, which
                            ' VerificaSelezioni later requires.
                            Case "WMT_MS_Capabilities", "WMS_Capabilities"
                                If Tipo > 0 Then
                                    If xmlRdr.HasAttributes Then
                                        While xmlRdr.MoveToNextAttribute()
                                            Select Case xmlRdr.Name
                                                Case "version"
                                                    CurValue = xmlRdr.Value
                                                    TxtWMS_ver.Text = CurValue
                                            End Select
                                        End While
                                    End If
                                End If
                            Case "OnlineResource"
                                If Tipo > 6 Then
                                    If out(Tipo - 1) = "Get" And out(Tipo - 2) = "HTTP" And out(Tipo - 3) = "DCPType" And out(Tipo - 4) = "GetMap" And out(Tipo - 5) = "Request" And out(Tipo - 6) = "Capability" Then
                                        If xmlRdr.HasAttributes Then
                                            While xmlRdr.MoveToNextAttribute()
                                                Select Case xmlRdr.Name
                                                    Case "xlink:href"
                                                        CurValue = xmlRdr.Value
                                                        If CurValue.IndexOf("?") < 0 Then CurValue = CurValue & "?"
                                                        LblConn.Text = CurValue.Trim
                                                End Select
                                            End While
                                        End If
                                    End If
                                End If
                        End Select
                        ' Moves from the attributes back to the element so IsEmptyElement reads
                        ' the element itself. Self-closed elements such as an OnlineResource with
                        ' only attributes raise no EndElement, so they are popped right away.
                        xmlRdr.MoveToElement()
                        If xmlRdr.IsEmptyElement Then out(Tipo) = "" : Tipo = (Tipo - 1)
                    Case XmlNodeType.Text
                        If Tipo >= 1 Then
                            Select Case out(Tipo)
                                ' A Layer name becomes an item that starts checked, so every layer
                                ' is selected by default. A Style name is appended to Stili.
                                Case "Name"
                                    If Tipo >= 2 Then
                                        If out(Tipo - 1) = "Layer" Then
                                            CurValue = xmlRdr.Value
                                            ListLayer.Items.Add(CurValue, True)
                                        End If
                                        If out(Tipo - 1) = "Style" Then
                                            CurValue = xmlRdr.Value
                                            Stili = Stili & CurValue & Chr(1)
                                        End If
                                    End If
                                ' A Service MaxHeight selects the tile size whose text matches
                                ' exactly. For example, "2048" selects index 4, while "4000"
                                ' leaves the current selection unchanged.
                                Case "MaxHeight"
                                    If Tipo >= 2 Then
                                        If out(Tipo - 1) = "Service" Then
                                            CurValue = xmlRdr.Value
                                            LblMaxSize.Text = CurValue
                                            For CurValue2 = 1 To ListTileSize.Items.Count
                                                If ListTileSize.Items(CurValue2 - 1).ToString = CurValue Then
                                                    ListTileSize.SelectedIndex = CurValue2 - 1 : Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                ' A CRS or SRS code under a Layer is added only once, because the
                                ' GoTo skips codes already in the list. TipoSR is updated for any
                                ' CRS or SRS text, whatever its parent.
                                Case "CRS", "SRS"
                                    If Tipo >= 2 Then
                                        If out(Tipo - 1) = "Layer" Then
                                            CurValue = xmlRdr.Value
                                            For CurValue2 = 0 To ListEPSG.Items.Count - 1
                                                If ListEPSG.Items(CurValue2).ToString = CurValue Then
                                                    GoTo NextStep
                                                End If
                                            Next
                                            ListEPSG.Items.Add(CurValue)
NextStep:
                                        End If
                                    End If
                                    TipoSR = out(Tipo)
                            End Select
                        End If
                    Case XmlNodeType.EndElement
                        out(Tipo) = "" : Tipo = (Tipo - 1)
                End Select
            End While
        Catch ex As Exception
            ' Malformed XML or a nesting overflow lands here. The lists keep whatever was added
            ' before the error.
            MessageBox.Show("Errore imprevisto nell'importazione " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            xmlRdr.Close() : xmlRdr.Dispose() : Return False
        End Try
        xmlRdr.Close() : xmlRdr.Dispose()
        Return True
    End Function
    Private Sub CreaFileConnessione()
        Dim CurFile As StreamWriter
        Dim FileConn As String
        Dim CurValue As String
        Dim CurValue2 As Short
        ' The connection name becomes a file name with no extension. Spaces, the listed
        ' punctuation and then every invalid file-name character turn into "_". For example, "My
        ' Server 1.3" becomes "My_Server_1_3".
        Dim NomeServer As String = TxtNomeServer.Text.Trim.Replace(" ", "_").Replace(".", "_").Replace(":", "_").Replace(";", "_").Replace("°", "_").Replace("|", "_").Replace("'", "_")
        Directory.CreateDirectory(ThpResDir & "\wmsM")
        For Each c As Char In Path.GetInvalidFileNameChars() : NomeServer = NomeServer.Replace(c, "_"c) : Next
        FileConn = ThpResDir & "\wmsM\" & NomeServer
        If File.Exists(FileConn) Then File.Delete(FileConn)
        ' An existing file with the same name is replaced. The text is written in
        ' Encoding.Default, one value per line, in the numbered order the readers of this file
        ' rely on.
        CurFile = New StreamWriter(FileConn, False, System.Text.Encoding.Default)
        Try
            CurFile.WriteLine(LblConn.Text) ' Indirizzo del server = 1
            ' The one tile size is written as both width and height.
            CurFile.WriteLine(ListTileSize.Text) 'X_Size = 2
            CurFile.WriteLine(ListTileSize.Text) 'Y_Size = 3
            CurFile.WriteLine(TxtWMS_ver.Text.Trim) 'WMS_Ver = 4
            CurFile.WriteLine(TipoSR)  'Tipo di punto = 5
            CurValue = "upgrade"
            CurFile.WriteLine(CurValue) 'GaussBoaga = 6
            CurFile.WriteLine(CurValue) 'UTM = 7
            CurValue = ""
            For CurValue2 = 1 To ListLayer.CheckedItems.Count
                CurValue = CurValue & ListLayer.CheckedItems(CurValue2 - 1).ToString & Chr(1)
            Next
            CurFile.WriteLine(CurValue) 'Icone = 8
            CurValue = ""
            For CurValue2 = 1 To ListEPSG.Items.Count
                CurValue = CurValue & ListEPSG.Items(CurValue2 - 1).ToString & Chr(1)
            Next
            CurFile.WriteLine(CurValue) '9
            CurFile.WriteLine(Stili) '10
        Finally
            If Not CurFile Is Nothing Then CurFile.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Wraps the text in double quotes.
    ''' </summary>
    Private Function AddApex(Stri As String) As String
        Return Chr(34) & Stri & Chr(34)
    End Function
    Private Function VerificaSelezioni() As Boolean
        If TxtNomeServer.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome della connessione", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' The version must be at least 4 characters. For example, "1.3.0" passes and "1.3" fails.
        If TxtWMS_ver.Text.Trim.Length < 4 Then
            MessageBox.Show("Inserire la versione del server WMS (o versione non corretta)", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' The limit is applied only when the label holds a number strictly between 0 and 32000.
        ' The upper bound keeps Convert.ToInt16 in range, and "..." gives Val 0 and skips the
        ' check. For example, a maximum of 2048 with 4096 selected is rejected.
        If LblMaxSize.Text <> "..." And Val(LblMaxSize.Text) > 0 And Val(LblMaxSize.Text) < 32000 Then
            Dim KMaxDim As Short = Convert.ToInt16(LblMaxSize.Text)
            If Convert.ToInt16(ListTileSize.Text) > KMaxDim Then
                MessageBox.Show("Dimensione immagine superiore al consentito", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return False
            End If
        End If
        If ListLayer.CheckedItems.Count = 0 Then
            MessageBox.Show("Selezionare almeno un layer", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reads an "R,G,B" string from the user settings, with a built-in default for each TypeC. It
    ''' splits the string at the first and last comma. For example, "218,222,230" gives 218, 222 and
    ''' 230. A missing comma, text that is not a number, or a component outside 0–255 throws and
    ''' returns Gray instead.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Drawing.Color
        Try
            Dim ValC As String
            Select Case TypeC
                Case 1
                    ValC = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    ValC = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    ValC = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    ValC = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    ValC = "0,0,0"
            End Select
            ValC = ValC.Trim
            Dim Rosso As Short = CInt(ValC.Substring(0, ValC.IndexOf(",")))
            Dim Verde As Short = CInt(ValC.Substring(ValC.IndexOf(",") + 1, ValC.LastIndexOf(",") - ValC.IndexOf(",") - 1))
            Dim Blu As Short = CInt(ValC.Substring(ValC.LastIndexOf(",") + 1))
            Return System.Drawing.Color.FromArgb(Rosso, Verde, Blu)
        Catch ex As Exception
            Return Drawing.Color.Gray
        End Try
    End Function
    ''' <summary>
    ''' Treats the connection as present when the configured address, from user settings or the
    ''' default, can be opened. Any exception counts as no connection.
    ''' </summary>
    Private Function CheckForInternetConnection() As Boolean
        Try
            Using client = New WebClient()
                Using stream = client.OpenRead(GetSetting("DrasanexN", "generale", "verifinternet", "http://www.google.com"))
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function
End Class
