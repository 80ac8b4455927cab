' Walks the user through uploading a local flight mission file to a phone or tablet connected over
' USB, using the MediaDevices library to reach the device's storage. When the form is shown it
' lists the connected devices on Panel1. "Avanti" checks that a device is selected, brings Panel2
' forward and lists that device's storage volumes. "Carica" copies NomeFileMiss into the chosen
' volume, under a folder that depends on TipoApp, and closes the form only when the upload
' succeeds. No device object is kept between steps: each step finds the device again by the
' FriendlyName shown in ListaTablet, so the lists are the only state the steps share.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports MediaDevices

Public Class FrmExpMiss
    ''' <summary>
    ''' Full local path of the mission file. Its last segment, with its leading backslash, becomes
    ''' the file name on the device.
    ''' </summary>
    Public NomeFileMiss As String
    ''' <summary>
    ''' Chooses the target folder setting in RicaricaSuTablet and BtnCfg_Click. Only 1 and 2 have a
    ''' configurable folder; any other value gets no destination folder.
    ''' </summary>
    Public TipoApp As Short '0=DJI 1=Litchi 2=Autel
    Public ThpTempDir As String
    ''' <summary>
    ''' Language code, read once when the form is created and passed to every Traduci call in the
    ''' form.
    ''' </summary>
    Dim striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    ''' <summary>
    ''' Translation runs right after InitializeComponent, so every designer control exists and the
    ''' texts are translated before Load runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeComponent()
        Call TraduciInterfaccia()
    End Sub

    ''' <summary>
    ''' Load overrides the designer text for TipoApp 1 and 2 only. For other values the label keeps
    ''' its designer text.
    ''' </summary>
    Private Sub FrmExpMiss_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListaTablet.View = View.LargeIcon
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1
        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1
        Me.BackColor = GetColorTheme(1)
        'imposto la grandezza della maschera
        Dim inBordo As Short = Me.Width - Me.ClientRectangle.Width
        ' inBordo and inAlto are the window frame sizes. Adding them lets the client area end 6 px
        ' past BtnClose. For example, Width 400 with ClientRectangle.Width 384 gives inBordo 16;
        ' with BtnClose.Left 300 and Width 80 the form becomes 300+80+16+6 = 402 wide.
        Dim inAlto As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = Me.BtnClose.Left + Me.BtnClose.Width + inBordo + 6
        Me.Height = Me.BtnClose.Top + Me.BtnClose.Height + inAlto + 6
        If TipoApp = 1 Then 'Litchi
            lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la periferica dove è installato Litchie ¤ premi 'Avanti'", striLingua, "TabMsg")
        ElseIf TipoApp = 2 Then
            lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la periferica dove è installato Autel Explorer ¤ e premi 'Avanti'", striLingua, "TabMsg")
        End If
    End Sub

    ''' <summary>
    ''' Paints a 60 px header band in theme colour 2, then a vertical gradient footer starting 6 px
    ''' above BtnClose. The label takes the band colour here so it always matches what was just
    ''' painted.
    ''' </summary>
    Private Sub FrmExpMiss_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Using oBrush As New SolidBrush(GetColorTheme(2))
            e.Graphics.FillRectangle(oBrush, 0, 0, Me.ClientRectangle.Width, 60)
            'coloro anche la label
            Me.lbl_istruz.BackColor = oBrush.Color
            Me.lbl_istruz.ForeColor = GetColorTheme(4)
        End Using
        Dim rect As New Rectangle(0, Me.BtnClose.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - Me.BtnClose.Top + 6)
        Using oBrush As New LinearGradientBrush(rect, Me.BackColor, GetColorTheme(2), 90)
            e.Graphics.FillRectangle(oBrush, rect)
        End Using
        ' The Using block disposes the bitmap once it has been drawn on each repaint.
        Using img As Bitmap = My.Resources.drone_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using
        'disegno linea superiore
        Using oPen As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(oPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Devices are listed on Shown rather than Load, so any error message box appears over a form
    ''' that is already visible.
    ''' </summary>
    Private Sub FrmExpMiss_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ListaDevice()
    End Sub

    Private Sub BtnGetDevice_Click(sender As Object, e As EventArgs) Handles BtnGetDevice.Click
        'riaggiorno la lista delle perferiche collegate
        ListaDevice()
    End Sub

    Private Sub BtnPasso1_Click(sender As Object, e As EventArgs) Handles BtnAvanti1.Click
        'passo successivo = caricamento memoria
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnIndietro2_Click(sender As Object, e As EventArgs) Handles BtnIndietro2.Click
        ProceduraGuidata(1)
    End Sub

    ''' <summary>
    ''' Closes only when RicaricaSuTablet returns True. On any failure the form stays open so the
    ''' user can retry.
    ''' </summary>
    Private Sub BtnCarica_Click(sender As Object, e As EventArgs) Handles BtnCarica.Click
        If RicaricaSuTablet() Then
            Me.Close()
        End If
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores a user override of the device folder for TipoApp 1 or 2. An empty reply leaves the
    ''' setting unchanged. A missing leading backslash is added, because RicaricaSuTablet appends
    ''' the value directly after the volume label: "Android\x" is saved as "\Android\x".
    ''' </summary>
    Private Sub BtnCfg_Click(sender As Object, e As EventArgs) Handles BtnCfg.Click
        'posso modificare il percorso principle del tablet
        Dim strPercorso As String
        Select Case Me.TipoApp
            Case 1 'litchi
                strPercorso = EvreRia.ThpInputBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Percorso del tablet dove Litchi memorizza le missioni di volo. Non modificare tale valore se non si è sicuri.", Me.striLingua, "TabMsg"),
                                                        Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Percorso tablet", Me.striLingua, "TabMsg"),
                                                        ConfigLib.ConfigManager.GetSetting("LitchiDirMiss", "\Android\data\com.aryuthere.visionplus\files\missions"), -1, -1)
                If strPercorso <> "" Then
                    If Not strPercorso.StartsWith("\") Then strPercorso = "\" & strPercorso
                    ConfigLib.ConfigManager.SetSetting("LitchiDirMiss", strPercorso)
                End If
            Case 2 'Autel
                strPercorso = EvreRia.ThpInputBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Percorso del tablet dove Autel Explorer memorizza le missioni di volo. Non modificare tale valore se non si è sicuri.", Me.striLingua, "TabMsg"),
                                                        Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Percorso tablet", Me.striLingua, "TabMsg"),
                                                        ConfigLib.ConfigManager.GetSetting("AutelDirMiss", "\Android\data\com.autelrobotics.explorer\files"), -1, -1)
                If strPercorso <> "" Then
                    If Not strPercorso.StartsWith("\") Then strPercorso = "\" & strPercorso
                    ConfigLib.ConfigManager.SetSetting("AutelDirMiss", strPercorso)
                End If
            ' No folder setting exists for other TipoApp values, so the button does nothing for
            ' them.
            Case Else
                'DJI o tipo missione non importato
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds ListaTablet from the devices currently enumerated, using image index 0. Each device
    ''' is disposed straight away and only its FriendlyName is kept; later steps look the device up
    ''' again by that name. On failure the list stays cleared (or partial), and BtnClose is
    ''' re-enabled.
    ''' </summary>
    Private Sub ListaDevice()
        Try

            Dim devices As IEnumerable(Of MediaDevice) = MediaDevices.MediaDevice.GetDevices()

            ListaTablet.Items.Clear()

            For Each device In devices
                ListaTablet.Items.Add(device.FriendlyName, 0)
                device.Dispose()
            Next
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento dei dispositivi. Verificare che il tablet sia collegato e di aver attivato il tasferimento dei file via USB. (", Me.striLingua, "TabMsg") & ex.Message & ")", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnClose.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Needs a selected item in ListaTablet; ProceduraGuidata step 2 checks for one before calling.
    ''' First takes the first device with a matching name, so two devices with the same name cannot
    ''' be told apart. If the device has gone away, First throws and the error box is shown.
    ''' </summary>
    Private Sub ListaDischi()
        'ricavo la lista delle memorie del dispositivo scelto
        Try
            Using device As MediaDevice = MediaDevices.MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                ' The device must be connected before GetDrives can read its volumes.
                device.Connect()

                Dim drives As MediaDriveInfo() = device.GetDrives()

                ListaMemorie.Items.Clear()

                For Each d As MediaDriveInfo In drives
                    ' Volume labels are shown with image index 1. RicaricaSuTablet later uses the
                    ' selected label text as the root of the target path.
                    ListaMemorie.Items.Add(d.VolumeLabel, 1)
                Next

                device.Disconnect()
            End Using

        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento delle memorie. Verificare che il tablet non sia in Standby e che sia attivato il trasferimento dei file via USB (", Me.striLingua, "TabMsg") & ex.Message & ")", Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnClose.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Step 1 shows Panel1 and refreshes the device list. Step 2 stays on the current panel until a
    ''' device is selected, then shows Panel2 and loads its volumes. Any other step number does
    ''' nothing.
    ''' </summary>
    Private Sub ProceduraGuidata(passo As Short)
        'questa procedura mi gestisce i vari passoaggi della procedura guidata
        Select Case passo
            Case 1
                Panel1.BringToFront()
                ListaDevice()
                'testo istruzioni
                If TipoApp = 1 Then 'Litchi
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la periferica dove è installato LitchiEnabled ¤  premi 'Avanti'", Me.striLingua, "TabMsg")
                ElseIf TipoApp = 2 Then
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la periferica dove è installato Autel Explorer ¤ e premi 'Avanti'", Me.striLingua, "TabMsg")
                End If
            Case 2
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare una periferica dalla lista", Me.striLingua, "TabMsg"),
                                    Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    'testo istruzioni
                    lbl_istruz.Text = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Seleziona la memoria principale e poi primi 'Carica'", Me.striLingua, "TabMsg")
                    Panel2.BringToFront()
                    ListaDischi()
                End If
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Turns an "R,G,B" setting into a Color by splitting at the first and last comma. For
    ''' "47,57,71": IndexOf is 2 and LastIndexOf is 5, so Qt1 = "47", Qt2 = Substring(3, 5-2-1) =
    ''' "57" and Qt3 = Substring(6) = "71". Any malformed string, such as one with a single comma
    ''' (giving a negative length), or a component outside 0-255 (rejected by FromArgb), throws and
    ''' yields Gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        'conversione colori stringa in parametro colore
        Try
            Dim oCol As String
            Dim Qt1, Qt2, Qt3 As Short
            Select Case TypeC
                Case 1 'ClrSfondoWin
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'ClrSfondoTb
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'ClrSfondoLbl
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'ClrTextLbl
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5 'ClrTema
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6 'ClrTemaScuro
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7 'ClrScuro
                    oCol = ConfigLib.ConfigManager.GetSetting("ClrScuro", "24,25,28")
                ' Unknown colour codes fall back to black.
                Case Else
                    oCol = "0,0,0"
            End Select
            oCol = oCol.Trim
            Qt1 = CInt(oCol.Substring(0, oCol.IndexOf(",")))
            Qt2 = CInt(oCol.Substring(oCol.IndexOf(",") + 1, oCol.LastIndexOf(",") - oCol.IndexOf(",") - 1))
            Qt3 = CInt(oCol.Substring(oCol.LastIndexOf(",") + 1))
            Return Color.FromArgb(Qt1, Qt2, Qt3)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Returns True only after the file has been written to the device. The target is a backslash,
    ''' then the selected volume label, then the configured folder, then the file name. For example,
    ''' label "Internal storage", folder "\A\B" and NomeFileMiss "C:\m\x.csv" give "\Internal
    ''' storage\A\B\x.csv". An existing target file is never overwritten.
    ''' </summary>
    Private Function RicaricaSuTablet() As Boolean
        Dim result As Boolean = False

        If ListaMemorie.SelectedItems.Count = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare la memoria principale del tablet/smartphone", Me.striLingua, "TabMsg"),
                            Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If

        Cursor.Current = Cursors.WaitCursor
        ' BtnClose stays disabled during the upload. Every failure path re-enables it; on success
        ' the form closes instead.
        BtnClose.Enabled = False

        Dim sourceFile As String = NomeFileMiss
        ' Expects a path that contains a backslash. Substring keeps the backslash, so the result
        ' joins directly onto the folder path.
        Dim pathMemoria As String = NomeFileMiss.Substring(NomeFileMiss.LastIndexOf("\"))

        Try
            ' Finds the device again by the name selected in step 1, as ListaDischi does.
            Using device As MediaDevice = MediaDevices.MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                device.Connect()
                'copio il file
                Dim TargetFile As String
                If TipoApp = 1 Then 'litchi
                    TargetFile = "\" & ListaMemorie.SelectedItems(0).Text & ConfigLib.ConfigManager.GetSetting("LitchiDirMiss", "\Android\data\com.aryuthere.visionplus\files\missions") & pathMemoria
                ElseIf TipoApp = 2 Then
                    TargetFile = "\" & ListaMemorie.SelectedItems(0).Text & ConfigLib.ConfigManager.GetSetting("AutelDirMiss", "\Android\data\com.autelrobotics.explorer\files") & pathMemoria
                Else
                    'In caso di attvita non gestita
                    TargetFile = "\" & ListaMemorie.SelectedItems(0).Text & "no_dir_set"
                End If
                'controllo se il file esiste già
                If device.FileExists(TargetFile) Then
                    MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File della missione già esistente, cambiare nome ", Me.striLingua, "TabMsg"),
                        Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    BtnClose.Enabled = True
                    device.Disconnect()
                    Return result
                End If
                'carico file
                Using fs As New IO.FileStream(sourceFile, IO.FileMode.Open)
                    device.UploadFile(fs, TargetFile)
                End Using
                device.Disconnect()
            End Using
            ' The wait cursor is reset on both the success path and the error path.
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Missione di volo caricata con successo", Me.striLingua, "TabMsg"),
                            Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Ricarico missione", Me.striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel caricamento della missione ", Me.striLingua, "TabMsg") & ex.Message,
                            Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", Me.striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnClose.Enabled = True

            Return result
        End Try

        result = True
        Return result
    End Function

    ''' <summary>
    ''' Translates the form title, then every control the recursive TraduciControlli reaches. The
    ''' loop that follows also handles ToolStrips placed directly on the form.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        'gestione traduzioni
        'Questa parte traduce i controlli presenti sulla form
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)
        Me.TraduciControlli(Me.Controls)

        If TypeOf Me Is Form Then
            For Each c In Me.Controls
                If TypeOf c Is ToolStrip Then TraduciToolStrip(CType(c, ToolStrip))
                If TypeOf c Is ToolStripMenuItem Then TraduciToolStripMenuItems(CType(c, ToolStripMenuItem))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Select Case True runs only the first branch whose type test matches. Text of the listed
    ''' control types goes through TraduciDaMemoria. The recursion into any control with children
    ''' reaches labels and buttons inside Panel1 and Panel2. ListView items are not changed.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)

        ' Itera attraverso tutti i controlli nella raccolta controls
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else

            End Select
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Button and label items get their text and tooltip translated. Menu items get their text,
    ''' then their submenus. Drop-down buttons get their text and tooltip, then their drop-down
    ''' items. Item types outside these branches are left unchanged.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)

        ' Itera attraverso gli elementi del ToolStrip
        For Each item As ToolStripItem In toolStrip.Items
            ' Se l'elemento è un ToolStripButton o un ToolStripLabel, imposta il testo
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                ' Se l'elemento è un ToolStripMenuItem, imposta il testo dell'elemento principale e chiama la funzione per traduci gli elementi secondari
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                ' Se l'elemento è un ToolStripDropDownButton, traduce gli elementi secondari
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Translates the text and tooltip of every drop-down item, then recurses into submenu items.
    ''' The depth therefore follows the nesting of the menu.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)

        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                ' Se l'elemento secondario è un ToolStripMenuItem, imposta il testo dell'elemento e richiama la funzione ricorsivamente

                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same pass as TraduciToolStripMenuItems, applied to a drop-down button's items, and it hands
    ''' nested menus to that method.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)

        ' Itera attraverso gli elementi secondari del ToolStripDropDownButton
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            ' Imposta il testo dell'elemento secondario
            subItem.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                ' Se l'elemento secondario è un ToolStripMenuItem, imposta il testo dell'elemento e richiama la funzione ricorsivamente
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next

    End Sub

End Class
