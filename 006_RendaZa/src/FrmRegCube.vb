' Shows a registration dialog for a purchase code and contact details (name, surname, company, two
' address lines, country, email, phone), prefilled from stored settings. The constructor
' translates the visible texts, and Load sizes the window, fills the province list and reloads the
' saved values. On confirm the fields are validated, trimmed, copied into the public properties
' and written back under the same setting keys, and the form closes with Annulla False. The cancel
' button sets Annulla True and closes without saving. The Paint handler draws a themed header band
' and a gradient behind the buttons, using colours parsed from settings.
Imports ConfigLib.ConfigManager
Imports System.Drawing.Drawing2D
Imports Language.Lingue.ModGlobalTranslate

Public Class FrmRegCube

    ''' <summary>
    ''' ConfermaAttivazione fills these properties with trimmed text, and only after every field
    ''' passes validation, so a caller should read them only when Annulla is False.
    ''' </summary>
    Public Property purchaseCode As String
    Public Property nameUTE As String
    Public Property surnameUTE As String
    Public Property companyNameUTE As String
    Public Property address1 As String
    Public Property address2 As String
    Public Property country As String
    Public Property emailUTE As String
    Public Property phoneUTE As String

    ''' <summary>
    ''' The cancel button sets this True, and a successful confirm sets it False just before
    ''' closing.
    ''' </summary>
    Public Property Annulla() As Boolean
    ''' <summary>
    ''' Read when the form is constructed and used only to translate the validation message boxes;
    ''' "ITA" is the default when no language is stored.
    ''' </summary>
    Private striLingua As String = GetSetting("Language", "ITA")

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so the controls exist, and before Load, so the texts are
        ' translated before the form is first shown.
        TraduciInterfaccia()
    End Sub

    Private Sub FrmRegCube_Load(sender As Object, e As EventArgs) Handles Me.Load

        '------- dimensionamento della finestra
        Dim WSpaziBordi As Int16 = Me.Width - Me.ClientRectangle.Width
        ' Window size minus client size gives the non-client overhead: borders for width, borders
        ' plus title bar for height.
        Dim HSpaziTitleBar As Int16 = Me.Height - Me.ClientRectangle.Height
        ' The client area ends 12 pixels past BtnRegistra's right edge. Example: Left 300, Width
        ' 100, overhead 16 gives Width 428.
        Me.Width = BtnRegistra.Left + BtnRegistra.Width + WSpaziBordi + 12
        Me.Height = BtnRegistra.Top + BtnRegistra.Height + HSpaziTitleBar + 12
        '-------------------------------
        CaricaProvince()
        ' Runs after the province list is loaded. Each key matches the one written in
        ' ConfermaAttivazione, so a previous registration reappears.
        RecuperaDatiRegistrazione()
    End Sub

    Private Sub RecuperaDatiRegistrazione()
        Try
            ' The empty default leaves a field blank on first use, when nothing has been saved
            ' yet.
            Me.TxtCode.Text = GetSetting("cube_desk_pp", "")
            Me.TxtNome.Text = GetSetting("cube_desk_nameute", "")
            Me.TxtCognome.Text = GetSetting("cube_desk_surnameute", "")
            Me.TxtSocieta.Text = GetSetting("cube_desk_companynameute", "")
            Me.TxtIndirizzo1.Text = GetSetting("cube_desk_address1", "")
            Me.TxtIndirizzo2.Text = GetSetting("cube_desk_address2", "")
            Me.TxtCountry.Text = GetSetting("cube_desk_country", "")
            Me.TxtEmail.Text = GetSetting("cube_desk_emailute", "")
            Me.TxtTelefono.Text = GetSetting("cube_desk_phoneute", "")
        Catch ex As Exception
            MessageBox.Show("Errore nel caricamento dei dati " & ex.Message)
        End Try
    End Sub

    Private Sub ConfermaAttivazione()
        ' Validation runs before any assignment, so on failure the properties and stored settings
        ' stay unchanged and the form stays open.
        If Not VerificaDatiInseriti() Then Exit Sub
        purchaseCode = TxtCode.Text.Trim()
        nameUTE = TxtNome.Text.Trim()
        surnameUTE = TxtCognome.Text.Trim()
        companyNameUTE = TxtSocieta.Text.Trim()
        address1 = TxtIndirizzo1.Text.Trim()
        address2 = TxtIndirizzo2.Text.Trim()
        country = TxtCountry.Text.Trim()
        emailUTE = TxtEmail.Text.Trim()
        phoneUTE = TxtTelefono.Text.Trim()
        '--- Salva info in storage
        SetSettingOnMemory("cube_desk_pp", purchaseCode)
        SetSettingOnMemory("cube_desk_nameute", nameUTE)
        SetSettingOnMemory("cube_desk_surnameute", surnameUTE)
        SetSettingOnMemory("cube_desk_companynameute", companyNameUTE)
        SetSettingOnMemory("cube_desk_address1", address1)
        SetSettingOnMemory("cube_desk_address2", address2)
        SetSettingOnMemory("cube_desk_emailute", emailUTE)
        SetSettingOnMemory("cube_desk_phoneute", phoneUTE)
        SetSettingOnMemory("cube_desk_country", country)
        ' Persists the settings once, after all nine values have been set in memory.
        SaveFileSetting()
        ' Set only after a successful save, so a caller that sees False can rely on the properties
        ' being filled.
        Annulla = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure with one translated
    ''' warning. Trim makes whitespace-only input count as empty. The code field is shown first but
    ''' checked last.
    ''' </summary>
    Private Function VerificaDatiInseriti() As Boolean
        If TxtNome.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire il nome", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtCognome.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire il cognome", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtSocieta.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire la Ditta / Società", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtIndirizzo1.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire città o comune", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtIndirizzo2.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire l'indirizzo", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtCountry.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire la nazione", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtTelefono.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire il telefono", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtEmail.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire indirizzo e-mail", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Only requires an '@' somewhere, so "a@" passes; emptiness was already rejected by the
        ' previous check.
        If TxtEmail.Text.Trim().IndexOf("@") < 0 Then
            MessageBox.Show(Traduci("Inserire un indirizzo e-mail corretto", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If TxtCode.Text.Trim() = "" Then
            MessageBox.Show(Traduci("Inserire il codice di attivazione", striLingua, "TabMsg"), Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    Private Sub FrmRegCube_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Exceptions are swallowed so a drawing error never interrupts painting with a dialog.
        Try
            ''----------- BARRA STRUMENTI DEI BOTTONI
            Using SolidBrushFondoTitolo As SolidBrush = New SolidBrush(GetColorTheme(2))
                Dim WDpi As Short = CShort(e.Graphics.DpiX / 96 * 100)
                ' Paints a 60-pixel band across the top in theme colour 2, then gives lbl_istruz
                ' the same background and the text colour of theme 4 so it blends into the band.
                e.Graphics.FillRectangle(SolidBrushFondoTitolo, 0, 0, Me.ClientRectangle.Width, 60)
                lbl_istruz.BackColor = SolidBrushFondoTitolo.Color
                lbl_istruz.ForeColor = GetColorTheme(4)
                ' The 48×48 icon sits at (10,4), inside the 60-pixel band.
                e.Graphics.DrawImage(My.Resources.chiave_piu_48, 10, 4, 48, 48)
            End Using
            '----- sfumatura dietro i bottoni
            Dim Rett As Rectangle = New Rectangle(0, BtnAnnulla.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnAnnulla.Top + 6)
            ' The rectangle runs from 6 pixels above BtnAnnulla to the bottom of the client area.
            ' At 90 degrees the gradient is vertical, going from the form's BackColor at the top
            ' to theme colour 2 at the bottom.
            Using LinearGradientBrush As LinearGradientBrush = New LinearGradientBrush(Rett, BackColor, GetColorTheme(2), 90.0, False)
                e.Graphics.FillRectangle(LinearGradientBrush, Rett)
            End Using
            '------------
            Using Pen = New Pen(Color.DarkGray, 1)
                ' A one-pixel dark grey line along the top edge of the client area.
                e.Graphics.DrawLine(Pen, 0, 0, Me.ClientRectangle.Width, 0)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns an "R,G,B" setting into a Color. TypeC 1 to 4 pick the key and its default, and any
    ''' other value gives black. The text is split at the first and last commas. Example: in
    ''' "47,57,71" the first comma is at 2 and the last at 5, so green is Substring(3, 2) = "57".
    ''' </summary>
    Private Function GetColorTheme(TypeC As Int16) As Color
        Try
            Dim DatoGrezzo As String
            Select Case TypeC
                Case 1 : DatoGrezzo = GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 : DatoGrezzo = GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 : DatoGrezzo = GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 : DatoGrezzo = GetSetting("ClrTextLbl", "255,255,255")
                Case Else : DatoGrezzo = "0,0,0"
            End Select
            DatoGrezzo = DatoGrezzo.Trim()
            ' With no comma IndexOf returns -1, Substring throws, and the catch returns gray.
            ' Non-numeric parts and components above 255 (rejected by FromArgb) also return gray.
            Dim RossoC As Int16 = CInt(DatoGrezzo.Substring(0, DatoGrezzo.IndexOf(",")))
            Dim VerdeC As Int16 = CInt(DatoGrezzo.Substring(DatoGrezzo.IndexOf(",") + 1, DatoGrezzo.LastIndexOf(",") - DatoGrezzo.IndexOf(",") - 1))
            Dim BluC As Int16 = CInt(DatoGrezzo.Substring(DatoGrezzo.LastIndexOf(",") + 1))
            Return Color.FromArgb(RossoC, VerdeC, BluC)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    Private Sub BtnRegistra_Click(sender As Object, e As EventArgs) Handles BtnRegistra.Click
        ConfermaAttivazione()
    End Sub

    ''' <summary>
    ''' Closes without touching the stored settings or the public properties.
    ''' </summary>
    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        Annulla = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads each line of prov_ita.txt from the startup folder as one ListProv item and selects the
    ''' first. If the file is absent the list is left as designed, with no message. An empty file
    ''' makes SelectedIndex = 0 throw, and the catch reports it.
    ''' </summary>
    Private Sub CaricaProvince()
        Try
            If IO.File.Exists(Application.StartupPath & "\prov_ita.txt") Then
                ListProv.Items.Clear()
                Using file As New IO.StreamReader(Application.StartupPath & "\prov_ita.txt")
                    Do Until file.EndOfStream
                        ListProv.Items.Add(file.ReadLine())
                    Loop
                End Using
                ListProv.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show("Lista province non trovata" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Translates the form title, then every control recursively, then makes a second pass over the
    ''' form's top-level ToolStrip controls.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Controllo i componenti della GUI senza cambiare il design.
        Me.Text = TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)
        If TypeOf Me Is Form Then
            Dim Frm As Form = CType(Me, Form)
            For Each ctrl As Object In Frm.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True applies the first matching type test, so only the Text of the listed
    ''' control types is translated. Recursion into children happens for every control, so labels
    ''' inside panels or tab pages are also reached.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else
            End Select

            ' Ricorsione per controlli annidati
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buttons and labels get their text and tooltip translated. Menu items get their text, then
    ''' their submenus. Drop-down buttons get text, tooltip and their item list. Other item types
    ''' are left unchanged.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TraduciDaMemoria(item.Text)
                item.ToolTipText = TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TraduciDaMemoria(item.Text)
                item.ToolTipText = TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks nested drop-downs depth first, translating the text and tooltip of every item whatever
    ''' its type, and descending only into items that are menu items.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each dropDownItem As ToolStripItem In menuItem.DropDownItems
            dropDownItem.Text = TraduciDaMemoria(dropDownItem.Text)
            dropDownItem.ToolTipText = TraduciDaMemoria(dropDownItem.ToolTipText)
            If TypeOf dropDownItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(dropDownItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles a drop-down button's items the same way and hands nested menu items to
    ''' TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TraduciDaMemoria(item.Text)
            item.ToolTipText = TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
