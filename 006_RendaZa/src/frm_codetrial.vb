' Shows a small dialog that asks for a registration code, translates its captions into the
' configured language, and reports back through the Annulla property whether the user confirmed or
' cancelled. The caller sets VerPers before the form is shown, and the Load handler uses it to
' pick which help text goes into LblInfo. The constructor runs the translation routines once. They
' walk the control tree and any tool strip and menu items recursively, passing every caption
' through TradGlob.TraduciDaMemoria.
Imports Newtonsoft.Json
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports Language.Lingue.ModGlobalTranslate
Imports ConfigLib
Public Class frm_codetrial

    ''' <summary>
    ''' Starts False. Only the two button handlers set it, so a caller reading it after the dialog
    ''' is hidden learns which button was pressed.
    ''' </summary>
    Private _Annulla As Boolean

    Public Property Annulla() As Boolean
        Get
            Return _Annulla
        End Get

        Set(ByVal Value As Boolean)
            _Annulla = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form first loads, because the Load handler reads it once to
    ''' choose the help text.
    ''' </summary>
    Private _VerPers As Short

    Public Property VerPers() As Short
        Get
            Return _VerPers
        End Get

        Set(ByVal Value As Short)
            _VerPers = Value
        End Set
    End Property

    ''' <summary>
    ''' A field initializer, so it is read once per instance, before the constructor body and
    ''' TraduciInterfaccia run, and reused for every Traduci call on this form.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    Public Sub New()
        InitializeComponent()

        TraduciInterfaccia()
    End Sub

    Private Sub BtnRegistra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRegistra.Click
        ' The length test uses the untrimmed text, while the Trim test rejects whitespace-only
        ' input. For example, "abc" fails on length (3), six spaces fail on Trim, and "  ab  "
        ' passes both checks.
        If TxtCode.Text.Trim = "" Or TxtCode.Text.Length < 6 Then
            MessageBox.Show(TradGlob.Traduci("Inserire il codice corretto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Annulla = False
        ' Hide leaves the form undisposed, so Annulla and the entered code can still be read from
        ' the instance afterwards.
        Me.Hide()
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        ' Cancelling skips validation entirely, so an empty or short code is accepted here.
        Annulla = True
        Me.Hide()
    End Sub

    Private Sub frm_codetrial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Values 0 and 2 share one message, as do 1 and 3. Values 4 and 5 each get their own. Any
        ' other value leaves LblInfo with its designer text.
        If VerPers = 0 Or VerPers = 2 Then
            ' Each sentence fragment is translated separately against the TabMsg table and joined
            ' with line breaks, so the translated lines keep the same split.
            LblInfo.Text = TradGlob.Traduci("ATTENZIONE: Se non avete ricevuto alcuna mail contenente il", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("codice di registrazione è necessario chiedere l'attivazione", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("manuale all'indirizzo e-mail 'info@assistenza.example' indicando nella", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("mail l'indirizzo e-mail utilizzato per la registrazione.", striLingua, "TabMsg")
        ElseIf VerPers = 1 Or VerPers = 3 Then
            LblInfo.Text = TradGlob.Traduci("ATTENZIONE: Se non avete ricevuto alcuna mail contenente il", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("codice di registrazione è necessario chiedere l'attivazione", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("manuale all'indirizzo e-mail 'attivazioni@rivenditore-a.example' indicando", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("nella mail l'indirizzo e-mail utilizzato per la registrazione.", striLingua, "TabMsg")
        ElseIf VerPers = 4 Then
            LblInfo.Text = TradGlob.Traduci("ATTENZIONE: Se non avete ricevuto alcuna mail contenente il", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("codice di registrazione è necessario chiedere l'attivazione", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("manuale all'indirizzo e-mail 'info@rivenditore-b.example' indicando", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("nella mail l'indirizzo e-mail utilizzato per la registrazione.", striLingua, "TabMsg")
        ElseIf VerPers = 5 Then
            LblInfo.Text = TradGlob.Traduci("ATTENZIONE: Se non avete ricevuto alcuna mail contenente il", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("codice di registrazione è necessario chiedere l'attivazione", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("manuale all'indirizzo e-mail 'info@rivenditore-c.example' indicando", striLingua, "TabMsg") & vbCrLf & _
                                            TradGlob.Traduci("nella mail l'indirizzo e-mail utilizzato per la registrazione.", striLingua, "TabMsg")
        End If
    End Sub

    Private Sub TraduciInterfaccia()
        ' The window title is translated through the in-memory lookup, not the Traduci call with
        ' language and table that the messages use.
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        ' Handles all nested controls first; the loop below then looks again at the form's
        ' top-level entries for tool strips and menu items.
        TraduciControlli(Me.Controls)
        If TypeOf Me Is Form Then
            Dim frm As Form = CType(Me, Form)
            For Each ctrl As Object In frm.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Select Case True runs only the first case whose TypeOf test matches, so each
            ' control's Text is translated at most once here.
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
                ' Other control types, such as text boxes, keep their text unchanged, which leaves
                ' user-entered values such as TxtCode untouched.
                Case Else
                    'non fare nulla
            End Select
            ' Recursion happens whatever the control's type, so labels and buttons inside group
            ' boxes, tab pages or panels are reached too.
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            ' Buttons and labels also have their tooltip translated. Other item types not listed
            ' in this chain, such as separators, are skipped.
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                ' For a menu item only the caption is translated here. Its dropdown children,
                ' captions and tooltips, are handled by the recursive call.
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                ' The dropdown's own caption and tooltip are done above; the helper then covers
                ' every entry in its list.
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Every entry is translated, whatever its type, including separators. Recursion depth
        ' follows the menu's nesting depth.
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            ' Check if the subItem is a ToolStripMenuItem and call the function recursively
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Works the same way as the menu-item walk, but starts from a dropdown button's item list.
        ' Nested menu items are passed on to TraduciToolStripMenuItems.
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            ' Check if the subItem is a ToolStripMenuItem and call the function recursively
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
