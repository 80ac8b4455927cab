Imports Language.Lingue.ModGlobalTranslate
Imports System.ComponentModel
Imports System.Net
Public Class FrmDownComp
    Public Property CompName As String
    Public Property CompURL As String
    Private DownDir As String
    ''' <summary>
    ''' Declared WithEvents so PrgChngd and PrgComplete can handle its events through Handles; the
    ''' form reuses this one WebClient for every download it starts.
    ''' </summary>
    Private WithEvents TCP As New WebClient
    ''' <summary>
    ''' The language code is read once, when the form is created, with "ITA" as the default, and is
    ''' passed to every Traduci call for message boxes and the button caption.
    ''' </summary>
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        TraduciInterfaccia()
        ' GetTempPath ends with a directory separator, so this names a "thpagg" subfolder of the
        ' temp folder; the installer is always saved there as compagg.exe.
        DownDir = IO.Path.GetTempPath & "thpagg"

    End Sub

    ''' <summary>
    ''' Paints a 60-pixel white band across the top with the 48-pixel component icon inside it.
    ''' </summary>
    Private Sub FrmDownComp_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim MyBrush As New SolidBrush(Color.White)
        e.Graphics.FillRectangle(MyBrush, 0, 0, ClientRectangle.Width, 60)
        e.Graphics.DrawImage(My.Resources.componenti_48, 10, 8)
        'aggiornare lo sfondo delle label per evitare riquadri bianchi
        lbl_istruz.BackColor = MyBrush.Color
        MyBrush.Dispose()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' The button works as a toggle: the first click starts the download, and a click while it runs
    ''' cancels it.
    ''' </summary>
    Private Sub BtnDownload_Click(sender As Object, e As EventArgs) Handles BtnDownload.Click
        Dim Web As New ClsWeb
        If Not Web.CheckForInternetConnection() Then
            MessageBox.Show(TradGlob.Traduci("Connessione Internet necessaria !", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The caption acts as the state flag, so this test only works while the caption strings
        ' set here and in PrgComplete stay identical to this translated text.
        If BtnDownload.Text = TradGlob.Traduci("Scarica ed installa componente", striLingua, "TabMsg") Then
            ' Close stays disabled while the download runs; every path that ends the download
            ' turns it back on.
            BtnClose.Enabled = False
            ' Deletes any earlier copy of the installer before a new download is written to the
            ' same path.
            If IO.File.Exists(DownDir & "\compagg.exe") Then IO.File.Delete(DownDir & "\compagg.exe")
            Try
                IO.Directory.CreateDirectory(DownDir)
                ' Returns at once; progress and the end of the transfer arrive later through
                ' PrgChngd and PrgComplete. An invalid or empty CompURL makes the Uri constructor
                ' throw, which the Catch below reports.
                TCP.DownloadFileAsync(New Uri(CompURL), DownDir & "\compagg.exe")
                BtnDownload.Text = TradGlob.Traduci("Interrompi download", striLingua, "TabMsg")
            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci("Errore! ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Errore", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                BtnClose.Enabled = True
            End Try
        Else
            ' Cancelling raises DownloadFileCompleted with Cancelled set, so PrgComplete still
            ' runs; the caption and Close button are reset here because that handler exits early
            ' on a cancel.
            TCP.CancelAsync()
            BtnDownload.Text = TradGlob.Traduci("Scarica ed installa componente", striLingua, "TabMsg")
            BtnClose.Enabled = True
        End If
    End Sub

    Private Sub PrgChngd(sender As Object, e As DownloadProgressChangedEventArgs) Handles TCP.DownloadProgressChanged

        ProgBar.Value = e.ProgressPercentage
        Dim totbyte As String
        Dim [sbyte] As String
        ' 1073741824 is 1024 × 1024 × 1024. The test is strict, so exactly 1073741824 bytes shows
        ' as "1024 MB", while 2147483648 bytes shows as "2 GB". A total of 5242880 bytes shows as
        ' "5 MB".
        If e.TotalBytesToReceive > 1073741824 Then
            totbyte = Math.Round((e.TotalBytesToReceive / 1024 / 1024) / 1024, 2) & " GB"
        Else
            totbyte = Math.Round((e.TotalBytesToReceive / 1024 / 1024), 2) & " MB"
        End If
        Label3.Text = totbyte

        If e.BytesReceived > 1073741824 Then
            [sbyte] = Math.Round((e.BytesReceived / 1024 / 1024 / 1024), 2) & " GB"
        Else
            [sbyte] = Math.Round((e.BytesReceived / 1024 / 1024), 2) & " MB"
        End If
        Label4.Text = [sbyte]

        Label5.Text = e.ProgressPercentage & "%"
    End Sub

    ''' <summary>
    ''' Runs on every kind of end: cancel, error or success. Only the success path starts the
    ''' installer and clears the byte and percent labels.
    ''' </summary>
    Private Sub PrgComplete(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        If e.Cancelled Then
            MessageBox.Show(TradGlob.Traduci("Errore! Il download non è stato completato!", striLingua, "TabMsg"), TradGlob.Traduci("Errore!", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' On an error the UI is put back to its starting state so another download can be tried.
        If e.Error IsNot Nothing Then
            MessageBox.Show(TradGlob.Traduci("Errore! Il download non è stato completato!", striLingua, "TabMsg"), TradGlob.Traduci("Errore!", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            BtnClose.Enabled = True
            BtnDownload.Text = TradGlob.Traduci("Scarica ed installa componente", striLingua, "TabMsg")
            ProgBar.Value = 0
            Exit Sub
        End If
        MessageBox.Show(TradGlob.Traduci("Il Download è stato completato con successo!", striLingua, "TabMsg"), TradGlob.Traduci("Download Completo", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' The installer is only launched if the file really exists on disk after the download
        ' completes.
        If IO.File.Exists(DownDir & "\compagg.exe") Then
            ProgBar.Value = 0
            LblAvvio.Visible = True
            ' Lets the form repaint so LblAvvio shows before Process.Start runs.
            Application.DoEvents()
            Dim psi As New ProcessStartInfo
            Try
                psi.FileName = DownDir & "\compagg.exe"
                psi.Arguments = ""
                psi.WindowStyle = ProcessWindowStyle.Normal
                Dim piTmp As Process = Process.Start(psi)
                ' Close and Dispose only release this form's handle to the process; the installer
                ' keeps running, and the form does not wait for it to finish.
                piTmp.Close()
                piTmp.Dispose()
            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
        ' Resets the form after a successful download, or after a failed launch, so it is ready
        ' for another download.
        BtnClose.Enabled = True
        BtnDownload.Text = TradGlob.Traduci("Scarica ed installa componente", striLingua, "TabMsg")
        ProgBar.Value = 0
        LblAvvio.Visible = False
        Label3.Text = ""
        Label4.Text = ""
        Label5.Text = ""
    End Sub

    ''' <summary>
    ''' Sizes the window to end 12 pixels past BtnClose. For example, with Width 300 and a client
    ''' width of 284, iBorder is 16; if BtnClose.Left is 200 and its width is 75, Width becomes 200
    ''' + 75 + 16 + 12 = 303.
    ''' </summary>
    Private Sub FrmDownComp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BackColor = GetColorTheme(1)
        Dim iBorder As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim iHeader As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + iBorder + 12
        Me.Height = BtnClose.Top + BtnClose.Height + iHeader + 12
        LblNomeComp.Text = CompName
    End Sub

    ''' <summary>
    ''' Parses an "R,G,B" setting from the first and last commas. For "218,222,230", IndexOf gives 3
    ''' and LastIndexOf gives 7, so R is Substring(0, 3), G is Substring(4, 3) and B is
    ''' Substring(8). A missing comma, a non-numeric part or a value that FromArgb rejects ends in
    ''' Gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Int16) As System.Drawing.Color
        Try
            Dim strCol As String, R, G, B As Int16
            Select Case TypeC
                Case 1
                    strCol = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    strCol = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    strCol = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    strCol = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    strCol = "0,0,0"
            End Select
            strCol = strCol.Trim
            R = CInt(strCol.Substring(0, strCol.IndexOf(",")))
            G = CInt(strCol.Substring(strCol.IndexOf(",") + 1, ((strCol.LastIndexOf(",") - strCol.IndexOf(","))) - 1))
            B = CInt(strCol.Substring(strCol.LastIndexOf(",") + 1))
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Runs from the constructor after InitializeComponent, so it translates the texts the designer
    ''' has already set.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduce il testo del form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Richiama la funzione per tradurre tutti i controlli
        TraduciControlli(Me.Controls)

        If TypeOf Me Is Form Then
            Dim frm As Form = Me
            For Each c As Object In frm.Controls
                If TypeOf c Is ToolStrip Then
                    TraduciToolStrip(DirectCast(c, ToolStrip))
                End If
                If TypeOf c Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(DirectCast(c, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub

    ' Funzione per tradurre tutti i controlli nel form
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        ' Select Case True takes the first matching case. CheckBox and RadioButton do not derive
        ' from Button, so each needs its own case. TabPages are reached through the recursion into
        ' their TabControl.
        For Each ctrl As Control In controls
            ' Controlla il tipo di controllo e traduci di conseguenza
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text) ' Traduci il testo del bottone
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text) ' Traduci il testo della label
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text) ' Traduci il testo della checkbox
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text) ' Traduci il testo del radiobutton
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)     ' Traduci il testo del TabPagePage
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text) ' Traduci il testo del GroupBox
                ' ToolStrip items are not child controls, so they are translated separately;
                ' MenuStrip and StatusStrip derive from ToolStrip and are matched here too.
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(DirectCast(ctrl, ToolStrip))
                Case Else

            End Select

            ' Traduci anche i controlli contenuti in questo controllo (come ad esempio in un pannello)
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ' Funzione per tradurre gli item di tipo ToolStrip
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' ToolStripStatusLabel derives from ToolStripLabel and so takes the first branch. Item
        ' types other than the three tested are left untranslated.
        For Each item As ToolStripItem In toolStrip.Items
            'bottoni
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text) ' Traduci il testo del bottone nella toolbar
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText) ' Traduci il testo del bottone nella toolbar
                'menuitem
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text) ' Traduci il testo del bottone nella toolbar
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
                'dropdown
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text) ' Traduci il testo del bottone nella toolbar
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText) ' Traduci il testo del bottone nella toolbar
                TraduciToolStripDropDownButton(DirectCast(item, ToolStripDropDownButton))
            End If
        Next
    End Sub
    ' Traduci la voce dello ToolStripMenuItem
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Recurses once for each level of submenu, so nested menus are translated at any depth.
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ' Traduci ricorsivamente anche i sottomenu
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Translates a drop-down button's items in the same way as menu items, and hands any submenus
    ''' to TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ' Traduci ricorsivamente anche i sottomenu
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
            End If
        Next
    End Sub


End Class
