' Lets the user point at a WMS server, downloads its GetCapabilities XML into the temp directory,
' and fills the form with the layers, coordinate systems, GetMap address and maximum image height
' found there. Once the choices pass validation, it writes two JavaScript snippets under the
' resource directory: one defines a Google Maps ImageMapType and the other a Bing Maps TileSource
' and TileLayer, and both build WMS GetMap URLs from the same selections. The download runs
' asynchronously on one shared WebClient. A polling loop pumps UI events and reads the flags set
' by the completion handler and by the cancel button. Configuration has to run before saving,
' because LetturaXML fills LblConn, the layer list and StiliLayer, which both writers read.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports NorbeRix
Imports System.Net
Imports System.Collections.Generic

Public Class FrmCfgWMS
    ''' <summary>
    ''' Shared downloader. Its DownloadFileCompleted event runs PrgComplete, which sets DownEnd or
    ''' DownInter; MyDownloadFile polls those flags.
    ''' </summary>
    Private WithEvents TCP As New System.Net.WebClient
    Private DownEnd As Boolean
    Private DownInter As Boolean
    ''' <summary>
    ''' Comma-separated style names. LetturaXML collects every style name here, but each file writer
    ''' overwrites it with the styles of the checked layers only.
    ''' </summary>
    Private Stili As String
    ''' <summary>
    ''' One entry per item added to ListLayer, at the same index, holding the first Style Name read
    ''' after that layer's Name, or "" if there is none. The indexes must stay aligned so
    ''' StiliSelezionati can look styles up through CheckedIndices.
    ''' </summary>
    Private StiliLayer As New List(Of String)
    ''' <summary>
    ''' Set by the cancel button so that a pending wait loop in MyDownloadFile returns False instead
    ''' of spinning on.
    ''' </summary>
    Private Interrompi As Boolean
    Private ThpResDir As String        'directory RES del programma
    Private ThpTempDir As String       'directory Temp del programma

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Public Sub New(ByVal _ThpResDir As String, ByVal _ThpTempDir As String)
        Me.InitializeComponent()
        ThpResDir = _ThpResDir
        ThpTempDir = _ThpTempDir
        Stili = ""
    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Sub FrmCfgWMS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim DeltaW As Int16
        Dim DeltaH As Int16

        Me.BackColor = GetColorTheme(1)

        ' DeltaW and DeltaH are the border and title-bar sizes. The window is sized so the client
        ' area ends 9 pixels past BtnSel; for example, BtnSel at Left 400 with Width 100 and a
        ' 16-pixel border gives Width 525.
        DeltaW = Me.Width - Me.ClientRectangle.Width
        DeltaH = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnSel.Left + BtnSel.Width + DeltaW + 9
        Me.Height = BtnSel.Top + BtnSel.Height + DeltaH + 9

        ListTileSize.Items.Add("128")
        ListTileSize.Items.Add("256")
        ListTileSize.Items.Add("512")
        ListTileSize.Items.Add("1024")
        ListTileSize.Items.Add("2048")
        ListTileSize.Items.Add("4096")
        ' Index 1 preselects a 256-pixel tile.
        ListTileSize.SelectedIndex = 1

        ListTrasp.Items.Add("0.1")
        ListTrasp.Items.Add("0.2")
        ListTrasp.Items.Add("0.3")
        ListTrasp.Items.Add("0.4")
        ListTrasp.Items.Add("0.5")
        ListTrasp.Items.Add("0.6")
        ListTrasp.Items.Add("0.7")
        ListTrasp.Items.Add("0.8")
        ListTrasp.Items.Add("0.9")
        ListTrasp.Items.Add("1.0")
        ' Index 4 preselects opacity "0.5".
        ListTrasp.SelectedIndex = 4

    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Sub FrmCfgWMS_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim rectang As Rectangle

        ' The gradient strip starts 6 pixels above the cancel button and runs to the bottom of the
        ' client area.
        rectang = New Rectangle(0, btn_annulla.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - btn_annulla.Top + 6)
        Using BackBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rectang, MyBase.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(BackBrush, rectang)
        End Using
        Using MyPen As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(MyPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------
    Private Sub btn_annulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        ' The flag is set before Close so that a download wait loop still running in
        ' CaricaImpostazioni stops on its next pass.
        Interrompi = True
        Me.Close()
    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Sub BtnConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnConfig.Click
        CaricaImpostazioni()
    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Sub BtnSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSel.Click
        ' Both files are written from the same selections, and the form closes only when
        ' validation passes.
        If VerificaSelezioni() Then
            CreaFilePerGoogle()
            CreaFilePerBing()
            Me.Close()
        End If
    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Sub CaricaImpostazioni()
        Dim StriFYL As String
        Dim StriSrc As String

        ' Opens an address read from user settings; any failure counts as offline.
        If Not CheckForInternetConnection() Then
            'errore internet non connesso
            MessageBox.Show("Connessione Internet assente. Impossibile collegarsi al server WMS.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        StriFYL = TxtServerWMS.Text.Trim
        If StriFYL = "" Then
            MessageBox.Show("Inserire l'indirizzo del server!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        'inserimento del punto interrogativo, se non presente
        If StriFYL.IndexOf("?") < 0 Then
            ' Appending "?" lets the parameters added below start with "&". For example,
            ' "server/wms" becomes "server/wms?&SERVICE=WMS&REQUEST=GetCapabilities".
            StriFYL = StriFYL + "?"
        End If

        Try
            BtnConfig.Enabled = False

            ' A full GetCapabilities address pasted by the user is used unchanged; the check
            ' ignores case.
            If StriFYL.ToLower.IndexOf("getcapabilities") < 0 Then
                StriSrc = StriFYL + "&SERVICE=WMS&REQUEST=GetCapabilities"
            Else
                StriSrc = StriFYL
            End If

            ' The button stays disabled while downloading, so the request cannot be started twice.
            ' Every path below enables it again.
            If MyDownloadFile(StriSrc, ThpTempDir + "\infowms.xml") Then
                Dim FInf As New IO.FileInfo(ThpTempDir + "\infowms.xml")
                ' A zero-length file means the server sent nothing, so the lists are not parsed
                ' again.
                If FInf.Length > 0 Then
                    ' Optionally shows the raw capabilities XML in an external editor before
                    ' parsing.
                    If OpXML.Checked Then
                        Using MyTed As New NorbeRix.ShowEditor
                            Call MyTed.VisualizzaEditor(ThpTempDir + "\infowms.xml", 4, Nothing, 0, 0)
                        End Using
                    End If
                    If System.IO.File.Exists(ThpTempDir + "\infowms.xml") Then
                        LetturaXML(ThpTempDir + "\infowms.xml")
                        PanelOption.Enabled = True
                        BtnSel.Enabled = True
                        BtnConfig.Enabled = True
                    End If
                Else
                    BtnConfig.Enabled = True
                End If

            Else
                ' Reached on error, on server cancellation or when Interrompi was set; cancels any
                ' transfer still pending on the shared client.
                TCP.CancelAsync()
                BtnConfig.Enabled = True
                Exit Sub
            End If

        Catch ex As Exception
            'vers.1.2.0 ricerca di errori nascosti
            MessageBox.Show("Errore inaspettato : " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            BtnConfig.Enabled = True
        End Try

    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Function MyDownloadFile(ByVal StriUri As String, ByVal FileOut As String) As Boolean
        ' Removes the previous result first so an old capabilities file is not reused. The short
        ' sleep and DoEvents give the file system time before the new write.
        If System.IO.File.Exists(FileOut) Then
            System.IO.File.Delete(FileOut)
            System.Threading.Thread.Sleep(100)
            System.Windows.Forms.Application.DoEvents()
        End If
        DownEnd = False
        DownInter = False
        ' DownloadFileAsync returns at once. The loop pumps messages so PrgComplete can run on the
        ' UI thread, and checks the flags every 100 ms. It has no timeout: it ends only on
        ' completion, failure or Interrompi.
        TCP.DownloadFileAsync(New Uri(StriUri), FileOut)
        Do
            Application.DoEvents()
            If Interrompi Then
                MyDownloadFile = False
                Exit Function
            End If
            If DownEnd Then
                MyDownloadFile = True
                Exit Function
            End If
            If DownInter Then
                MyDownloadFile = False
                Exit Function
            End If
            Threading.Thread.Sleep(100)
        Loop

    End Function

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Sub PrgComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        ' Cancellation is checked before Error. Either failure shows a message and sets DownInter;
        ' only a clean finish sets DownEnd.
        If e.Cancelled Then
            MessageBox.Show("Errore! Il download non è stato completato!", "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownInter = True
        ElseIf e.Error IsNot Nothing Then
            MessageBox.Show("Errore! " & e.Error.Message, "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownInter = True
        Else
            DownEnd = True
        End If
    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Function LetturaXML(ByVal FileXMl As String) As Boolean
        ' Nome works as a stack of open element names with indice as the depth, starting at 1 for
        ' the root, so Nome(indice - 1) is the parent of the current element. Nome(0) is never
        ' filled.
        Dim reader As New XmlTextReader(FileXMl)
        Dim Stringa As String
        Dim Nome(20) As String
        Dim indice As Short
        Dim Flag As Short
        Dim i As Integer

        ' With no resolver, external DTDs and entities referenced by the document are not fetched.
        reader.XmlResolver = Nothing

        For i = 1 To 20
            Nome(i) = ""
        Next
        indice = 0
        ' Clears earlier results so running Configure again replaces the lists instead of
        ' appending to them.
        Stili = ""
        ListLayer.Items.Clear()
        ListEPSG.Items.Clear()
        StiliLayer.Clear()

        Try
            Do While (reader.Read())
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        indice = indice + 1
                        Nome(indice) = reader.Name
                        Select Case reader.Name
                            Case "WMS_Capabilities", "WMT_MS_Capabilities"
                                If indice > 0 Then
                                    If reader.HasAttributes Then
                                        While reader.MoveToNextAttribute()
                                            Select Case reader.Name
                                                Case "version"
                                                    Stringa = reader.Value
                                            End Select
                                        End While
                                    End If
                                End If
                            Case "OnlineResource"
                                If indice > 6 Then
                                    ' Only the OnlineResource under
                                    ' Capability/Request/GetMap/DCPType/HTTP/Get supplies the
                                    ' GetMap base address; OnlineResource elements elsewhere are
                                    ' ignored. The depth test above guarantees that Nome(indice -
                                    ' 6) is a real entry.
                                    If Nome(indice - 1) = "Get" And Nome(indice - 2) = "HTTP" And Nome(indice - 3) = "DCPType" And Nome(indice - 4) = "GetMap" And Nome(indice - 5) = "Request" And Nome(indice - 6) = "Capability" Then
                                        If reader.HasAttributes Then
                                            While reader.MoveToNextAttribute()
                                                Select Case reader.Name
                                                    Case "xlink:href"
                                                        Stringa = reader.Value
                                                        ' Same "?" rule as for the typed address, so the
                                                        ' writers can append "&" parameters.
                                                        If Stringa.IndexOf("?") < 0 Then
                                                            Stringa = Stringa + "?"
                                                        End If
                                                        LblConn.Text = Stringa.Trim
                                                End Select
                                            End While
                                        End If
                                    End If
                                End If
                        End Select
                        ' MoveToElement leaves the attributes, so IsEmptyElement refers to the
                        ' element itself. An empty element such as <Get/> produces no EndElement,
                        ' so its stack entry is popped here.
                        reader.MoveToElement()
                        If reader.IsEmptyElement Then
                            Nome(indice) = ""
                            indice = indice - 1
                        End If
                    Case XmlNodeType.Text
                        If indice >= 1 Then
                            Select Case Nome(indice)
                                Case "Name"
                                    If indice >= 2 Then
                                        ' Only a Name whose parent is Layer adds a layer, so a
                                        ' Layer without its own Name adds nothing. The matching ""
                                        ' in StiliLayer keeps the two lists aligned.
                                        If Nome(indice - 1) = "Layer" Then
                                            'nell' 'area di definizione del layer
                                            Stringa = reader.Value
                                            ListLayer.Items.Add(Stringa)
                                            StiliLayer.Add("")
                                        End If
                                        If Nome(indice - 1) = "Style" Then
                                            'nell' 'area di definizione dello style
                                            Stringa = reader.Value
                                            Stili = Stili + Stringa + ","
                                            ' The style goes to the most recently added layer only
                                            ' while that layer has no style yet, so the first
                                            ' style wins. For example, a layer with styles "s1"
                                            ' and "s2" keeps "s1".
                                            If StiliLayer.Count > 0 AndAlso StiliLayer(StiliLayer.Count - 1) = "" Then StiliLayer(StiliLayer.Count - 1) = Stringa

                                        End If
                                    End If
                                ' The server's MaxHeight goes to LblMaxSize, which
                                ' VerificaSelezioni compares with the chosen tile size.
                                Case "MaxHeight"
                                    If indice >= 2 Then
                                        If Nome(indice - 1) = "Service" Then
                                            Stringa = reader.Value
                                            LblMaxSize.Text = Stringa
                                        End If
                                    End If
                                ' WMS 1.3.0 lists CRS and 1.1.x lists SRS. Codes from every Layer
                                ' are merged into one list, and duplicates are skipped by the
                                ' linear search below.
                                Case "CRS", "SRS"
                                    If indice >= 2 Then
                                        If Nome(indice - 1) = "Layer" Then
                                            Stringa = reader.Value
                                            Flag = 0
                                            For i = 0 To ListEPSG.Items.Count - 1
                                                If ListEPSG.Items(i).ToString = Stringa Then
                                                    Flag = 1
                                                    Exit For
                                                End If
                                            Next
                                            If Flag = 0 Then
                                                ListEPSG.Items.Add(Stringa)
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                    ' Closing tag: pops the current element off the name stack.
                    Case XmlNodeType.EndElement
                        Nome(indice) = ""
                        indice = indice - 1
                End Select
            Loop
        Catch ex As Exception
            ' On a parse error the lists keep whatever was read before the failure, and the
            ' function returns False.
            MessageBox.Show("Errore imprevisto nell'importazione " + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            reader.Close()
            reader.Dispose()
            Return False
        End Try

        reader.Close()
        reader.Dispose()
        Return True
    End Function

    '---------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------
    Private Sub CreaFilePerGoogle()
        Dim PathSrv As String
        Dim Stringa As String
        Dim i As Int16
        Dim MyStreamWriter As StreamWriter
        Dim NomeServerPulito As String

        ' These characters become "_" because the name is used both as a file name and inside
        ' JavaScript variable names. For example, "Carta base.v2" becomes "Carta_base_v2". So do
        ' characters not allowed in file names; all other characters are kept as typed.
        NomeServerPulito = TxtNomeServer.Text.Trim.Replace(" ", "_").Replace(".", "_").Replace(":", "_").Replace(";", "_").Replace("°", "_").Replace("|", "_").Replace("'", "_").Replace("-", "_").Replace("(", "_").Replace(")", "_")
        For Each c As Char In Path.GetInvalidFileNameChars() : NomeServerPulito = NomeServerPulito.Replace(c, "_"c) : Next
        ' Builds one entry per checked layer. For example, checked layers with styles "a" and ""
        ' give "a,,", and trimming the last comma gives "a,", where the empty entry stands for
        ' that layer's default style.
        Stili = StiliSelezionati()
        If Stili.Trim = "" Then
        Else
            ' Drops the trailing comma after the last style, so "a,b," becomes "a,b". The second
            ' file writer rebuilds and trims the list the same way.
            If Stili.EndsWith(",") Then Stili = Stili.Substring(0, Stili.Length - 1)
        End If

        ' CreateDirectory does nothing if the folder already exists. The output file has no
        ' extension, is named after the cleaned connection name, and replaces any earlier file of
        ' that name.
        Directory.CreateDirectory(ThpResDir + "\wmsG")
        PathSrv = ThpResDir + "\wmsG\" + NomeServerPulito
        If File.Exists(PathSrv) Then
            File.Delete(PathSrv)
        End If

        ' Encoding.Default writes in the system ANSI code page.
        MyStreamWriter = New StreamWriter(PathSrv, False, System.Text.Encoding.Default)

        Try
            ' The generated code expects a global map object on the page, because getTileUrl calls
            ' map.getProjection().
            Stringa = "var WMS_" + NomeServerPulito + " = new google.maps.ImageMapType({"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "getTileUrl: function (coord, zoom) {"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "var tileSide = " & ListTileSize.Text & ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "var proj = map.getProjection();"
            MyStreamWriter.WriteLine(Stringa.Trim)
            ' A tile index times tileSide divided by 2^zoom gives world coordinates. For example,
            ' at zoom 2 with 256-pixel tiles, coord.x 1 maps to 64. The top point is the tile's
            ' north-west corner and bot is its south-east corner.
            Stringa = "var zfactor = Math.pow(2, zoom);"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "var top = proj.fromPointToLatLng(new google.maps.Point(coord.x * tileSide / zfactor, coord.y * tileSide / zfactor));"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "var bot = proj.fromPointToLatLng(new google.maps.Point((coord.x + 1) * tileSide / zfactor, (coord.y + 1) * tileSide / zfactor));"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "var deltaX = 0;"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "var deltaY = 0;"
            MyStreamWriter.WriteLine(Stringa.Trim)
            ' The bbox is built as min longitude, min latitude, max longitude, max latitude from
            ' the two corners. deltaX and deltaY are zero and so add nothing.
            Stringa = "var bbox = (top.lng() + deltaX) + " + AddApex(",") + " +"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "(bot.lat() + deltaY) + " + AddApex(",") + " +"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "(bot.lng() + deltaX) + " + AddApex(",") + " +"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "(top.lat() + deltaY);"
            MyStreamWriter.WriteLine(Stringa.Trim)
            'URL server
            Stringa = "var url = " + AddApex(LblConn.Text) + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&REQUEST=GetMap") + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&SERVICE=WMS") + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "&VERSION=" + TxtWMS_ver.Text.Trim
            Stringa = "url += " + AddApex(Stringa) + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "&LAYERS="
            ' Checked layers are joined with commas and the final comma is cut at the next step.
            ' VerificaSelezioni ensures at least one layer is checked before this runs from
            ' BtnSel_Click.
            For i = 1 To ListLayer.CheckedItems.Count
                Stringa = Stringa + ListLayer.CheckedItems.Item(i - 1).ToString + ","
            Next
            Stringa = Stringa.Substring(0, Stringa.Length - 1)
            Stringa = "url += " + AddApex(Stringa) + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&FORMAT=image/png") + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&TRANSPARENT=TRUE") + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            ' The same code is sent as both SRS and CRS, so servers of either WMS version find the
            ' parameter they read.
            Stringa = "url += " + AddApex("&SRS=" + TrovaEPSG()) + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&CRS=" + TrovaEPSG()) + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&STYLES=" + Stili) + ";"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&BBOX=") + " + bbox;"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&WIDTH=") + " + tileSide;"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "url += " + AddApex("&HEIGHT=") + " + tileSide;"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "return url;"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "},"
            MyStreamWriter.WriteLine(Stringa.Trim)
            ' The opacity comes straight from the list text, in the range "0.1" to "1.0". The same
            ' tile size is used for width and height.
            Stringa = "opacity:" + ListTrasp.Text + ","
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "tileSize: new google.maps.Size(" + ListTileSize.Text + "," + ListTileSize.Text + "),"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "isPng: true"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "});"
            MyStreamWriter.WriteLine(Stringa.Trim)

        Finally
            ' The Finally closes the file even when a write throws; the exception still reaches
            ' BtnSel_Click.
            If MyStreamWriter IsNot Nothing Then
                MyStreamWriter.Dispose()
            End If
        End Try

    End Sub

    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    Private Sub CreaFilePerBing()
        Dim PathSrv As String
        Dim Stringa As String
        Dim i As Int16
        Dim MyStreamWriter As StreamWriter
        Dim NomeServerPulito As String

        NomeServerPulito = TxtNomeServer.Text.Trim.Replace(" ", "_").Replace(".", "_").Replace(":", "_").Replace(";", "_").Replace("°", "_").Replace("|", "_").Replace("'", "_").Replace("-", "_").Replace("(", "_").Replace(")", "_")
        For Each c As Char In Path.GetInvalidFileNameChars() : NomeServerPulito = NomeServerPulito.Replace(c, "_"c) : Next
        Stili = StiliSelezionati()
        If Stili.Trim = "" Then
        Else
            If Stili.EndsWith(",") Then Stili = Stili.Substring(0, Stili.Length - 1)
        End If

        Directory.CreateDirectory(ThpResDir + "\wmsB")
        PathSrv = ThpResDir + "\wmsB\" + NomeServerPulito
        If File.Exists(PathSrv) Then
            File.Delete(PathSrv)
        End If

        MyStreamWriter = New StreamWriter(PathSrv, False, System.Text.Encoding.Default)

        Try
            Stringa = "var WMS_Source_" + NomeServerPulito + " = new Microsoft.Maps.TileSource({"
            MyStreamWriter.WriteLine(Stringa.Trim)
            'URL server
            Stringa = "uriConstructor: "
            ' The whole address is one single-quoted JavaScript string with the values escaped by
            ' EscapeJS. "&" is inserted only when the address does not already end in "?"; for
            ' example, "srv?map=x" gets "&REQUEST=..." but "srv?" gets "REQUEST=..." directly.
            Stringa = Stringa & "'" & EscapeJS(LblConn.Text) & If(LblConn.Text.EndsWith("?"), "", "&") & "REQUEST=GetMap&SERVICE=WMS&VERSION=" & EscapeJS(TxtWMS_ver.Text.Trim) & "&LAYERS="
            For i = 1 To ListLayer.CheckedItems.Count
                Stringa = Stringa & EscapeJS(ListLayer.CheckedItems.Item(i - 1).ToString) & ","
            Next
            Stringa = Stringa.Substring(0, Stringa.Length - 1)
            ' {bbox} is left as a literal placeholder that the Bing tile source replaces for each
            ' tile. The EPSG code and tile size come from fixed values, so they are not escaped.
            Stringa = Stringa & "&FORMAT=image/png&TRANSPARENT=TRUE&SRS=" & TrovaEPSG() & "&CRS=" & TrovaEPSG() & "&STYLES=" & EscapeJS(Stili) & "&BBOX={bbox}&WIDTH=" & ListTileSize.Text & "&HEIGHT=" & ListTileSize.Text & "',"
            MyStreamWriter.WriteLine(Stringa)

            ' Tiles are requested from zoom 1 through 21.
            Stringa = "minZoom: 1,"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "maxZoom: 21"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "});"
            MyStreamWriter.WriteLine(Stringa.Trim)

            ' The layer variable is named WMS_<name>, the same as in the Google file, and it wraps
            ' the source defined above as its mercator tile source.
            Stringa = "WMS_" + NomeServerPulito + " = new Microsoft.Maps.TileLayer({"
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "mercator: WMS_Source_" + NomeServerPulito + ","
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "opacity: " & ListTrasp.Text
            MyStreamWriter.WriteLine(Stringa.Trim)
            Stringa = "});"
            MyStreamWriter.WriteLine(Stringa.Trim)

        Finally
            If MyStreamWriter IsNot Nothing Then
                MyStreamWriter.Dispose()
            End If
        End Try

    End Sub

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Function AddApex(ByVal Stri As String) As String
        ' Escapes the text and wraps it in double quotes. For example, a"b becomes "a\"b".
        AddApex = Chr(34) + EscapeJS(Stri) + Chr(34)
    End Function

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Function StiliSelezionati() As String
        ' CheckedIndices and CheckedItems both follow the list's index order, so the Nth style
        ' here lines up with the Nth layer in the LAYERS parameter.
        Dim Risultato As String = ""
        For Each j As Integer In ListLayer.CheckedIndices
            Risultato = Risultato + StiliLayer(j) + ","
        Next
        Return Risultato
    End Function

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Function EscapeJS(ByVal Stri As String) As String
        Dim Sb As New StringBuilder
        If Stri Is Nothing Then Return ""
        For Each C As Char In Stri
            Select Case C
                Case "\"c : Sb.Append("\\")
                Case """"c : Sb.Append("\""")
                Case "'"c : Sb.Append("\'")
                Case "<"c, ">"c, ChrW(&H2028), ChrW(&H2029)
                    Sb.Append("\u" & AscW(C).ToString("x4"))
                Case Else
                    If AscW(C) < 32 Then
                        Sb.Append("\u" & AscW(C).ToString("x4"))
                    Else
                        Sb.Append(C)
                    End If
            End Select
        Next
        Return Sb.ToString
    End Function

    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    Private Function VerificaSelezioni() As Boolean
        Dim DimMax As Int16

        ' The first check that fails shows its message, and the function returns False.
        If TxtNomeServer.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome della connessione", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

        ElseIf TxtWMS_ver.Text.Trim.Length < 4 Then
            MessageBox.Show("Inserire la versione del server WMS (o versione non corretta)", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False

        End If

        ' "..." means no MaxHeight was read. The range test keeps the value inside Int16 before
        ' conversion. For example, a MaxHeight of 2048 rejects a tile size of 4096.
        If LblMaxSize.Text <> "..." And Val(LblMaxSize.Text) > 0 And Val(LblMaxSize.Text) < 32000 Then
            'confronto della dimensione massima
            DimMax = Convert.ToInt16(LblMaxSize.Text)
            If Convert.ToInt16(ListTileSize.Text) > DimMax Then
                MessageBox.Show("Dimensione immagine superiore al consentito", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        If ListLayer.CheckedItems.Count = 0 Then
            MessageBox.Show("Selezionare almeno un layer", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        'TypeC:   1 = Back dei Form
        '         2 = Back della ToolBar
        '         3 = Back delle Label nei Form
        '         4 = colore del testo delle Label
        Dim StriClr As String
        Dim Rosso As Int16
        Dim Verde As Int16
        Dim Blu As Int16

        Try
            'lettura del sistema
            Select Case TypeC
                ' Each colour is read from user settings as "R,G,B" text, with a built-in default;
                ' unknown types give black.
                Case 1 : StriClr = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2 : StriClr = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3 : StriClr = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4 : StriClr = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else : StriClr = "0,0,0"
            End Select

            'decodifica del valore
            StriClr = StriClr.Trim
            ' Splits on the first and last comma. For "218,222,230" the first comma is at 3 and
            ' the last at 7, so red is 218, green is Substring(4, 3) = "222", and blue is 230. Any
            ' parse error or out-of-range component returns Gray.
            Rosso = CInt(StriClr.Substring(0, StriClr.IndexOf(",")))
            Verde = CInt(StriClr.Substring(StriClr.IndexOf(",") + 1, StriClr.LastIndexOf(",") - StriClr.IndexOf(",") - 1))
            Blu = CInt(StriClr.Substring(StriClr.LastIndexOf(",") + 1))

            Return Color.FromArgb(Rosso, Verde, Blu)

        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

    '-------------------------------------------------------------------------
    '-------------------------------------------------------------------------
    Private Function TrovaEPSG() As String
        ' Prefers EPSG:4326 when the server lists it. Otherwise it returns EPSG:4258, whether or
        ' not that code is listed. Listed codes are trimmed before comparison.
        Dim i As Int16
        Dim Stringa As String

        Stringa = "EPSG:4326"
        For i = 1 To ListEPSG.Items.Count
            If ListEPSG.Items.Item(i - 1).ToString.Trim = Stringa Then
                Return Stringa
            End If
        Next
        Stringa = "EPSG:4258"
        For i = 1 To ListEPSG.Items.Count
            If ListEPSG.Items.Item(i - 1).ToString.Trim = Stringa Then
                Return Stringa
            End If
        Next
        Return "EPSG:4258"

    End Function

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------
    Private Function CheckForInternetConnection() As Boolean
        Try
            ' Opening a stream to the address from user settings counts as being connected; the
            ' stream is closed at once, and any exception returns False.
            Using MyTcp = New WebClient()
                Using stream = MyTcp.OpenRead(GetSetting("DrasanexN", "generale", "verifinternet", "http://www.google.com"))
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

End Class
