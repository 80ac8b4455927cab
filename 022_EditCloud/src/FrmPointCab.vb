' Converts a LAS point cloud into a project file by running an external command-line tool, then
' opens the result in a second program. Callers set FileLasInput, FilePointCab, LSDSDKExe and
' PointCabExe before the user presses the send button. InviaNuvola builds the arguments from those
' fields, the chosen scan type and a key read from a file. It waits for the tool to end and
' launches the viewer only when the exit code is 0 and the output file exists. The remaining
' helpers colour the form, size it, and translate every caption recursively.
Imports System.Drawing

Imports ConfigLib

Imports Language.Lingue

Public Class FrmPointCab
    Public FileLasInput As String
    Public PointCabExe As String
    Public LSDSDKExe As String

    Public FilePointCab As String

    ''' <summary>
    ''' Read once, when the form is created, and passed as the language to every message
    ''' translation; it falls back to "ITA" when the setting is missing.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Runs after InitializeComponent so that the designer captions already exist to be
        ' translated.
        TraduciInterfaccia()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub BtnInvia_Click(sender As Object, e As EventArgs) Handles BtnInvia.Click
        Call InviaNuvola()
    End Sub

    Private Sub FrmPointCab_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = GetColorTheme(1)

        ' Border and title bar sizes, which are the gap between the outer size and the client
        ' area.
        Dim iDiffX As Short = Me.Width - Me.ClientRectangle.Width
        Dim iDiffY As Short = Me.Height - Me.ClientRectangle.Height

        ' Shrinks the form so it ends 6 pixels past the cancel button, for example Left 300 +
        ' Width 90 + border 16 + 6 = 412.
        Me.Width = btn_annulla.Left + btn_annulla.Width + iDiffX + 6
        Me.Height = btn_annulla.Top + btn_annulla.Height + iDiffY + 6
    End Sub

    Private Sub btn_annulla_Click(sender As Object, e As EventArgs) Handles btn_annulla.Click
        Me.Close()
    End Sub

    Private Sub InviaNuvola()
        Dim NewProcess As Process = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor

            Dim NewProcessInfo As New System.Diagnostics.ProcessStartInfo

            ' Both paths are stored back with forward slashes, so the later File.Exists check and
            ' the viewer's --open argument use this form too.
            FileLasInput = FileLasInput.Replace("\", "/")
            FilePointCab = FilePointCab.Replace("\", "/")

            Dim striCmd As String

            ' The three choices differ only in the letter after -t; when none is checked, the
            ' arguments hold nothing but the key read below.
            If OpSlam.Checked = True Then
                striCmd = " -i " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -o " & Convert.ToChar(34) & FilePointCab & Convert.ToChar(34) & " -c --com " & Convert.ToChar(34) & "Selmetor srl" & Convert.ToChar(34) & " -t s --lic "
            ElseIf OpTerrestre.Checked = True Then
                striCmd = " -i " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -o " & Convert.ToChar(34) & FilePointCab & Convert.ToChar(34) & " -c --com " & Convert.ToChar(34) & "Selmetor srl" & Convert.ToChar(34) & " -t t --lic "
            ElseIf OpMobile.Checked = True Then
                striCmd = " -i " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -o " & Convert.ToChar(34) & FilePointCab & Convert.ToChar(34) & " -c --com " & Convert.ToChar(34) & "Selmetor srl" & Convert.ToChar(34) & " -t m --lic "
            Else
                striCmd = ""
            End If

            Dim file_driver As String
            ' The key file sits under the common application data folder; without it the method
            ' stops before launching anything.
            file_driver = (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\ovr_pc.dat")
            If Not (System.IO.File.Exists(file_driver)) Then
                Cursor.Current = Cursors.Default
                MessageBox.Show(TradGlob.Traduci("Chiave di licenza non trovata", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim MyFileChiavae As String
            ' Trimmed so that a trailing newline in the file does not end up in the argument after
            ' --lic.
            MyFileChiavae = System.IO.File.ReadAllText(file_driver)
            MyFileChiavae = MyFileChiavae.Trim

            striCmd = striCmd & MyFileChiavae

            NewProcessInfo.FileName = LSDSDKExe
            NewProcessInfo.Arguments = striCmd
            NewProcessInfo.WindowStyle = ProcessWindowStyle.Normal

            NewProcess = Process.Start(NewProcessInfo)

            ' Blocks the UI thread until the tool ends, so HasExited is true from here on.
            NewProcess.WaitForExit()
            If NewProcess.HasExited Then
                If NewProcess.ExitCode = 0 Then
                    If System.IO.File.Exists(FilePointCab) = True Then
                        Dim MyPointCab As Process
                        Dim MyPointCabProcessInfo As New System.Diagnostics.ProcessStartInfo
                        MyPointCabProcessInfo.FileName = PointCabExe
                        ' The viewer is started through the shell and not waited for; its handle
                        ' is released at once and this form closes, leaving the viewer running.
                        MyPointCabProcessInfo.UseShellExecute = True
                        MyPointCabProcessInfo.Arguments = " --open " & Convert.ToChar(34) & FilePointCab & Convert.ToChar(34)
                        MyPointCabProcessInfo.WindowStyle = ProcessWindowStyle.Normal
                        MyPointCab = Process.Start(MyPointCabProcessInfo)
                        MyPointCab.Close()
                        MyPointCab.Dispose()
                        Me.Close()
                    Else
                        MessageBox.Show(TradGlob.Traduci("Errore nella creazione del progetto PointCab", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Cursor.Current = Cursors.Default
                    End If
                Else
                    ' A nonzero exit code is shown as a raw number with an untranslated caption.
                    MessageBox.Show("Exit code = " & NewProcess.ExitCode.ToString, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Cursor.Current = Cursors.Default
                End If
            End If
            NewProcess.Close()
            NewProcess.Dispose()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ' Failures in reading the key or starting either process, such as an empty executable
            ' path, end up here with the exception text appended.
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally also runs after the early Exit Sub, when NewProcess is still Nothing, hence
            ' the check.
            If NewProcess IsNot Nothing Then NewProcess.Dispose()
        End Try
    End Sub

#Region "Colori e traduzione"

    ''' <summary>
    ''' Codes 1 to 4 select a configured "R,G,B" setting and any other code gives black. For example
    ''' "218,222,230" yields Color.FromArgb(218,222,230). Any text that does not parse, such as a
    ''' missing comma or a non-number, returns Gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
#Region "Commento"
        '1 sfondo Form
        '2. sfondo Toolbar
        '3. sfondo Label
        '4. testo Label
#End Region

        Try
            Dim strColore As String
            Select Case TypeC
                Case 1
                    strColore = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    strColore = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    strColore = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    strColore = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    strColore = "0,0,0"
            End Select
            strColore = strColore.Trim
            Dim NumR As Short
            Dim NumG As Short
            Dim NumB As Short

            ' With "218,222,230" the first comma is at 3 and the last at 7, so R = chars 0-2, G =
            ' Substring(4, 7-3-1) = "222", and B = everything after position 7.
            NumR = CType(strColore.Substring(0, strColore.IndexOf(",")), Integer)
            NumG = CType(strColore.Substring(strColore.IndexOf(",") + 1, strColore.LastIndexOf(",") - strColore.IndexOf(",") - 1), Integer)
            NumB = CType(strColore.Substring(strColore.LastIndexOf(",") + 1), Integer)

            Return Color.FromArgb(NumR, NumG, NumB)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    Private Sub TraduciInterfaccia()

        ' The form title is translated separately because it is not a child control.
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduzioni per form
        TraduciControlli(Me.Controls)

        If TypeOf Me Is Form Then
            For Each ctrl In Me.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next ctrl
        End If

    End Sub

    ''' <summary>
    ''' Select Case True takes the first type that matches; only these control types get their Text
    ''' translated, and the HasChildren recursion reaches controls nested in group boxes, tab pages
    ''' and panels at any depth.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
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
    ''' Only buttons, labels, menu items and drop-down buttons are translated; menu items and
    ''' drop-down buttons also descend into their drop-down lists, and other item types are left as
    ''' they are.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next item
    End Sub

    ''' <summary>
    ''' Recurses once per nesting level, so submenus of any depth get both their text and their
    ''' tooltip translated.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next subItem
    End Sub

    ''' <summary>
    ''' Same walk as for menu items, but starting from a drop-down button's list; nested menu items
    ''' are handed to TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

#End Region

End Class
