' Edits the map server (WMS) settings: server address, protocol version, image size and the layer
' names. Stored settings fill the text boxes on load and are validated and saved by the select
' button. The config button downloads the server's GetCapabilities document into ThpTempDir
' through the shared WebClient, shows it in an editor, and can copy the version and maximum image
' size from it into the boxes. The download runs asynchronously, but the form waits in a
' message-pumping loop until the completion handler sets one of two flags.
Imports NorbeRix
Imports System.Net
Imports System.Drawing.Drawing2D

Public Class frm_CfgMapCat
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Untyped, so it holds an Object. Its value is joined with "\infowms.xml" to build the
    ''' download target path.
    ''' </summary>
    Public Property ThpTempDir

    ''' <summary>
    ''' WithEvents lets PrgComplete handle DownloadFileCompleted. One instance is reused for every
    ''' download and disposed when the form closes.
    ''' </summary>
    Private WithEvents TCP As New WebClient
    ''' <summary>
    ''' DownEnd is set on a successful completion and DownInter on cancel or error. MyDownloadFile
    ''' resets both before each download and polls them until one turns True.
    ''' </summary>
    Private DownEnd As Boolean
    Private DownInter As Boolean

    Private Sub frm_CfgMapCat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = GetColorTheme(1)

        ' The border and title bar sizes are the difference between the outer size and the client
        ' area.
        Dim wAdd As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim hAdd As Int16 = Me.Height - Me.ClientRectangle.Height

        ' Sizes the form so BtnSel ends 6 pixels inside the client area. For example, BtnSel at
        ' left 300 with width 80 and wAdd 16 gives a width of 402.
        Me.Width = Me.BtnSel.Left + Me.BtnSel.Width + wAdd + 6
        Me.Height = Me.BtnSel.Top + Me.BtnSel.Height + hAdd + 6

        Call CaricaImpostazioni()
    End Sub

    Private Sub frm_CfgMapCat_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        TCP.Dispose()
    End Sub

    Private Sub BtnSel_Click(sender As Object, e As EventArgs) Handles BtnSel.Click
        ' The form closes only when every check passed and the settings were saved; otherwise it
        ' stays open behind the warning.
        If SalvaImpostazioni() Then Me.Close()
    End Sub

    Private Sub frm_CfgMapCat_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' The band starts 6 pixels above btn_annulla and reaches the bottom of the client area.
        ' With client height 300 and button top 260 it gives y 254 and height 46. The 90 degree
        ' angle runs the gradient from the back color at the top to theme color 2 at the bottom.
        Dim mRect As Rectangle = New Rectangle(0, Me.btn_annulla.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - Me.btn_annulla.Top + 6)
        Using myBrush As New LinearGradientBrush(mRect, Me.BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(myBrush, mRect)
        End Using
        Using penCurr As Pen = New Pen(Color.DarkGray, 1)
            ' Draws a 1-pixel gray line along the top edge of the client area.
            e.Graphics.DrawLine(penCurr, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub


    Private Sub btn_annulla_Click(sender As Object, e As EventArgs) Handles btn_annulla.Click
        Me.Close()
    End Sub

    Private Sub BtnConfig_Click(sender As Object, e As EventArgs) Handles BtnConfig.Click
        Call ScaricaXML_Config()
    End Sub

    ''' <summary>
    ''' Copies the stored settings into the text boxes, trimming the strings and turning width and
    ''' height into text. The layer numbers box is backed by the LayerMapp setting.
    ''' </summary>
    Private Sub CaricaImpostazioni()

        Me.TxtServerWMS.Text = My.Settings.ServerWMS.Trim
        Me.TxtVerServer.Text = My.Settings.VerServerWMS.Trim

        Me.TxtWidth.Text = My.Settings.WMSWidth.ToString
        Me.TxtHeight.Text = My.Settings.WMSHeight.ToString

        Me.TxtLayerParticelle.Text = My.Settings.LayerParticelle.Trim
        Me.TxtLayerFabbricati.Text = My.Settings.LayerFabbricati.Trim
        Me.TxtLayerStrade.Text = My.Settings.LayerStrade.Trim
        Me.TxtLayerAcque.Text = My.Settings.LayerAcque.Trim
        Me.TxtLayerProvince.Text = My.Settings.LayerProvince.Trim

        Me.TxtLayerFogli.Text = My.Settings.LayerFogli.Trim
        Me.TxtLayerGraffe.Text = My.Settings.LayerGraffe.Trim

        Me.TxtLayerNumeri.Text = My.Settings.LayerMapp.Trim

    End Sub

    ''' <summary>
    ''' The checks run in a fixed order, and the first empty field shows its warning and returns
    ''' False before any setting is written. Settings change only when every check passes.
    ''' </summary>
    Private Function SalvaImpostazioni() As Boolean

        If Me.TxtServerWMS.Text.Trim = "" Then
            MessageBox.Show("Inserire l'indirizzo del server WMS", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.TxtVerServer.Text.Trim = "" Then
            MessageBox.Show("Inserire la versione del server WMS", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.TxtWidth.Text.Trim = "" Then
            MessageBox.Show("Inserire dimensione (base) dell'immagine", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.TxtHeight.Text.Trim = "" Then
            MessageBox.Show("Inserire dimensione (altezza) dell'immagine", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.TxtLayerParticelle.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer delle particelle", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerFabbricati.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer dei fabbricati", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerStrade.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer delle strade", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerAcque.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer delle acque", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerProvince.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer delle Province", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerFogli.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer dei limiti dei fogli", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerGraffe.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer delle graffe dei fabbricati", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If Me.TxtLayerNumeri.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del layer dei numeri delle particelle", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Int16 accepts -32768 to 32767, so "5000" passes while "40000" or "12a" fails. Zero and
        ' negative values are not rejected here.
        Dim mW As Int16
        Dim mH As Int16
        If Not Int16.TryParse(Me.TxtWidth.Text.Trim, mW) OrElse Not Int16.TryParse(Me.TxtHeight.Text.Trim, mH) Then
            MessageBox.Show("Inserire valori numerici per le dimensioni dell'immagine", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        My.Settings.WMSWidth = mW
        My.Settings.WMSHeight = mH

        My.Settings.ServerWMS = Me.TxtServerWMS.Text.Trim
        My.Settings.VerServerWMS = Me.TxtVerServer.Text.Trim

        My.Settings.LayerParticelle = Me.TxtLayerParticelle.Text.Trim
        My.Settings.LayerFabbricati = Me.TxtLayerFabbricati.Text.Trim
        My.Settings.LayerStrade = Me.TxtLayerStrade.Text.Trim
        My.Settings.LayerAcque = Me.TxtLayerAcque.Text.Trim
        My.Settings.LayerProvince = Me.TxtLayerProvince.Text.Trim

        My.Settings.LayerFogli = Me.TxtLayerFogli.Text.Trim
        My.Settings.LayerGraffe = Me.TxtLayerGraffe.Text.Trim

        My.Settings.LayerMapp = Me.TxtLayerNumeri.Text.Trim

        ' Without Save the new values would last only for the current session.
        My.Settings.Save()

        Return True

    End Function

    ''' <summary>
    ''' The query string is appended to the trimmed server text as it is, so the address must be
    ''' given without its own query part.
    ''' </summary>
    Private Sub ScaricaXML_Config()
        Dim FileWMS As String

        Dim mTxt As String = Me.TxtServerWMS.Text.Trim
        If mTxt = "" Then
            MessageBox.Show("Inserire l'indirizzo del server!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Try
            FileWMS = mTxt & "?SERVICE=WMS&REQUEST=GetCapabilities"

            If MyDownloadFile(FileWMS, ThpTempDir & "\infowms.xml") Then
                Dim CurrFileInfo As System.IO.FileInfo = New IO.FileInfo(ThpTempDir & "\infowms.xml")
                ' A zero-length download skips both the editor and the parsing.
                If CurrFileInfo.Length > 0 Then
                    ' Using disposes the editor once VisualizzaEditor returns.
                    Using frmNewDoc As ShowEditor = New ShowEditor
                        frmNewDoc.VisualizzaEditor(ThpTempDir & "\infowms.xml", 4)
                    End Using

                    ' The file is checked again after the editor returns, and parsing is offered
                    ' only if it is still present.
                    If System.IO.File.Exists(ThpTempDir & "\infowms.xml") Then
                        Dim mResp = MessageBox.Show("Impostare automaticamente la configurazione ?", "Legge configurazione", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If mResp = Windows.Forms.DialogResult.Yes Then
                            Call LeggeImpostazioniXML(ThpTempDir & "\infowms.xml")
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            ' This also catches exceptions from building the Uri and from reading the file
            ' information.
            MessageBox.Show("Errore inaspettato : " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes any old target, resets both flags and starts the download. It then blocks the
    ''' caller, pumping messages and sleeping 100 ms per pass until PrgComplete sets a flag. It
    ''' returns True on success and False on error or cancel, and the loop has no timeout.
    ''' </summary>
    Private Function MyDownloadFile(ByVal StriUri As String, ByVal FileOut As String) As Boolean

        If System.IO.File.Exists(FileOut) Then
            System.IO.File.Delete(FileOut)
            ' Pauses briefly and pumps messages after the delete, before the new download starts.
            System.Threading.Thread.Sleep(100)
            Application.DoEvents()
        End If

        DownEnd = False
        DownInter = False

        ' New Uri throws on a malformed address, and the exception reaches the Catch in
        ' ScaricaXML_Config.
        TCP.DownloadFileAsync(New Uri(StriUri), FileOut)

        ' The completion event of a WebClient created on the UI thread is raised through the
        ' message loop. Without DoEvents neither flag would ever be set and the loop would never
        ' end.
        Do
            Application.DoEvents()
            If DownEnd Then
                MyDownloadFile = True
                Exit Function
            ElseIf DownInter Then
                MyDownloadFile = False
                Exit Function
            Else
                Threading.Thread.Sleep(100)
            End If
        Loop

    End Function

    ''' <summary>
    ''' Runs once per download on the UI thread and reports a failure before setting DownInter.
    ''' </summary>
    Private Sub PrgComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted

        ' Only a completion that is neither cancelled nor ended with an error sets DownEnd.
        If e.Cancelled OrElse e.Error IsNot Nothing Then
            ' The error text is appended only when an exception is present, so a plain cancel
            ' shows just the base message.
            MessageBox.Show("Errore! Il download non è stato completato!" & If(e.Error IsNot Nothing, " " & e.Error.Message, ""), "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DownInter = True
        Else
            DownEnd = True
        End If

    End Sub

    ''' <summary>
    ''' Streams the capabilities XML. Slot 0 of myElementName records being inside the root
    ''' WMS_Capabilities, and slot 1 records Service or Capability. NCheck marks whether the next
    ''' text node is MaxWidth (1) or MaxHeight (2). On a parse error it returns False and changes no
    ''' text box; the caller ignores the result.
    ''' </summary>
    Private Function LeggeImpostazioniXML(ByVal FileXML As String) As Boolean

        Dim xmlFile As System.Xml.XmlTextReader

        Dim myVers As String = ""
        Dim myWidth As String = ""
        Dim myHeight As String = ""

        ' Has slots 0 to 2, but only 0 and 1 are used.
        Dim myElementName(2) As String
        Dim NCheck As Int16

        xmlFile = New System.Xml.XmlTextReader(FileXML)
        ' With no resolver, external DTDs and entities are not fetched.
        xmlFile.XmlResolver = Nothing

        Try

            Do While xmlFile.Read
                Select Case xmlFile.NodeType
                    Case Xml.XmlNodeType.Element
                        Select Case xmlFile.Name

                            Case "WMS_Capabilities"
                                myElementName(0) = "WMS_Capabilities"

                                If Not xmlFile.HasAttributes Then
                                    Exit Select
                                End If

                                ' Only the root's version attribute is kept. The next Read moves
                                ' on from the attributes.
                                Do While xmlFile.MoveToNextAttribute
                                    Select Case xmlFile.Name
                                        Case "version"
                                            myVers = xmlFile.Value.Trim
                                    End Select
                                Loop

                            Case "Service"
                                ' Service is tracked only inside the root element.
                                If myElementName(0) <> "WMS_Capabilities" Then Exit Select
                                myElementName(1) = "Service"

                            Case "MaxWidth"
                                ' MaxWidth counts only while slot 1 is "Service". A MaxWidth under
                                ' Capability, where slot 1 is "Capability", is ignored.
                                If myElementName(0) = "WMS_Capabilities" And myElementName(1) = "Service" Then
                                    NCheck = 1
                                End If

                            Case "MaxHeight"
                                If myElementName(0) = "WMS_Capabilities" And myElementName(1) = "Service" Then
                                    NCheck = 2
                                End If

                            Case "Capability"
                                If myElementName(0) = "WMS_Capabilities" Then
                                    myElementName(1) = "Capability"
                                End If

                        End Select

                    Case Xml.XmlNodeType.Text

                        ' The raw text is stored untrimmed, and a later matching text node
                        ' overwrites an earlier one. SalvaImpostazioni trims it when saving.
                        Select Case NCheck
                            Case Is = 1
                                myWidth = xmlFile.Value
                            Case Is = 2
                                myHeight = xmlFile.Value
                        End Select

                    ' End tags clear the tracked state, so later elements with the same names
                    ' outside these sections are not matched.
                    Case Xml.XmlNodeType.EndElement

                        Select Case xmlFile.Name
                            Case "WMS_Capabilities"
                                myElementName(0) = ""

                            Case "Service"
                                myElementName(1) = ""


                            Case "MaxWidth"
                                NCheck = 0

                            Case "MaxHeight"
                                NCheck = 0

                            Case "Capability"
                                myElementName(1) = ""

                        End Select
                End Select
            Loop
        Catch ex As Exception
            ' The reader is closed before the message, and the text boxes keep their current
            ' values.
            xmlFile.Close()
            MessageBox.Show("Errore imprevisto nell'importazione " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        xmlFile.Close()
        xmlFile.Dispose()

        ' Only non-empty values replace the boxes, and nothing is saved until BtnSel is pressed.
        If myVers <> "" Then
            Me.TxtVerServer.Text = myVers
        End If
        If myWidth <> "" Then
            Me.TxtWidth.Text = myWidth
        End If
        If myHeight <> "" Then
            Me.TxtHeight.Text = myHeight
        End If

        Return True

    End Function

    ''' <summary>
    ''' Reads an "R,G,B" string with GetSetting, falling back to the given default, and splits it at
    ''' the first and last comma. "218,222,230" gives 218, 222 and 230. "10,20" makes the middle
    ''' length -1 and throws. Any parse failure, or a component that Color.FromArgb rejects, returns
    ''' Gray. An unknown TypeC gives black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As System.Drawing.Color

        Try
            Dim mColor As String
            Dim R, g, B As Int16
            '1 - sfondo finestra
            '2 - sfondo barra titolo finestra
            '3 - sfondo etichette
            '4 - testo etichette
            Select Case TypeC
                Case Is = 1
                    mColor = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case Is = 2
                    mColor = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case Is = 3
                    mColor = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case Is = 4
                    mColor = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    mColor = "0,0,0"
            End Select
            mColor = mColor.Trim
            R = CInt(mColor.Substring(0, mColor.IndexOf(",")))
            g = CInt(mColor.Substring(mColor.IndexOf(",") + 1, mColor.LastIndexOf(",") - mColor.IndexOf(",") - 1))
            B = CInt(mColor.Substring(mColor.LastIndexOf(",") + 1))

            Return Color.FromArgb(R, g, B)

        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

End Class
