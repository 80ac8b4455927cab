' Lets the user give a title and notes to a calculation, either archiving it or editing the data
' of one already archived, in a themed, translated dialog. The caller sets TipoForm, and FileCalc,
' ThpTempDir and Categoria when archiving, before showing it; Load uses TipoForm to pick the
' title, instructions and which of the two confirm buttons is shown. In mode 0, SalvaElaborazione
' appends a record to memelab.tdl in ThpTempDir and closes the form. In mode 1,
' ModificaElaborazione writes nothing and ends the dialog with OK, leaving the edited values in
' the text boxes and AnnullaSel for the caller to read.
Imports System.IO
Imports ConfigLib
Imports System.Drawing.Drawing2D
Imports Language.Lingue

Public Class FrmMemElab
    ''' <summary>
    ''' Read once when the form is created, with "ITA" when the setting is missing, and passed to
    ''' every Traduci call.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")
    Public Property FileCalc As String
    Public Property Categoria As String
    Public Property ThpTempDir As String
    Public Property TabletMode As Boolean
    ''' <summary>
    ''' 0 selects the archive layout and SalvaElaborazione; 1 selects the edit layout and
    ''' ModificaElaborazione. Any other value leaves the designer texts and buttons and makes
    ''' Annulla do nothing.
    ''' </summary>
    Public Property TipoForm As Short

    Public Property AnnullaSel As Boolean

    ''' <summary>
    ''' Costruttore di classe
    ''' </summary>
    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        TraduciInterfaccia()

    End Sub

    Private Sub FrmMemElab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Theme colours come from GetColorTheme, which falls back to gray if the setting cannot be
        ' parsed.
        Me.BackColor = GetColorTheme(1)

        ' These are the frame sizes: total width minus client width, and total height minus client
        ' height. The form is then sized so that the client area ends 6 pixels past btn_sel, in
        ' both modes, even though btn_sel is hidden in mode 1.
        Dim BordoSX As Short = Me.Width - Me.ClientRectangle.Width
        Dim BordoDX As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = Me.btn_sel.Left + Me.btn_sel.Width + BordoSX + 6
        Me.Height = Me.btn_sel.Top + Me.btn_sel.Height + BordoDX + 6

        If TabletMode Then
            Me.Top = 0
        End If

        ' Runs after the constructor's TraduciInterfaccia, so these mode-specific texts replace
        ' whatever the generic translation put in the caption and instructions.
        Select Case TipoForm
            Case 0
                Me.Text = TradGlob.Traduci("Archivia elaborazione", striLingua, "TabMsg")
                btn_sel.Visible = True
                BtnModif.Visible = False
                lbl_istruz.Text = TradGlob.Traduci("Inserire titolo ed eventuali annotazioni relative al calcolo.¤Premere 'Annulla' per non archiviare.", striLingua, "TabMsg")

            Case 1
                Me.Text = TradGlob.Traduci("Modifica dati elaborazione", striLingua, "TabMsg")
                btn_sel.Visible = False
                BtnModif.Visible = True
                lbl_istruz.Text = TradGlob.Traduci("Modificare titolo ed eventuali annotazioni relative al calcolo.¤Premere 'Annulla' per non modificare.", striLingua, "TabMsg")

        End Select

    End Sub

    Private Sub FrmMemElab_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using mypenBr As SolidBrush = New SolidBrush(GetColorTheme(2))
            ' A 60-pixel band across the top holds the instructions and the icon; the label's
            ' background is set to the same colour so it does not stand out from the band.
            e.Graphics.FillRectangle(mypenBr, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = mypenBr.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using

        Dim R As System.Drawing.Rectangle
        ' The rectangle starts 6 pixels above BtnModif and runs to the bottom of the client area.
        ' With an angle of 90 the gradient runs top to bottom, from the form colour into theme
        ' colour 2, behind the buttons.
        R = New Drawing.Rectangle(0, BtnModif.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnModif.Top + 6)
        Using myPen As LinearGradientBrush = New LinearGradientBrush(R, Me.BackColor, GetColorTheme(2), 90, False)
            e.Graphics.FillRectangle(myPen, R)
        End Using
        Using imgSave As Bitmap = My.Resources.save_elab_48
            e.Graphics.DrawImage(imgSave, 10, 4, 48, 48)
        End Using

        Using disPen As Pen = New Pen(Color.DarkGray, 1)

            e.Graphics.DrawLine(disPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using

    End Sub

    Private Sub BtnModif_Click(sender As Object, e As EventArgs) Handles BtnModif.Click
        ModificaElaborazione()
    End Sub

    Private Sub btn_sel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_sel.Click
        SalvaElaborazione()
    End Sub

    ''' <summary>
    ''' In mode 0 the dialog closes and nothing is written. In mode 1 it ends the dialog and sets AnnullaSel,
    ''' so the caller can tell a cancelled edit from a confirmed one.
    ''' </summary>
    Private Sub btn_annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        Select Case TipoForm
            Case 0
                Me.Close()
            Case 1
                AnnullaSel = True
                Me.DialogResult = DialogResult.Cancel
        End Select
    End Sub

    Private Sub SalvaElaborazione()
        ' Only the trimmed title is checked: a title made only of spaces is rejected like an empty
        ' one, and nothing is written.
        Dim strTitolo As String = TxtTitolo.Text.Trim
        If strTitolo = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il titolo dell'elaborazione", striLingua, "TabMsg"),
                            TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim strNote As String = TxtNote.Text.Trim
        ' Empty notes are replaced by the translated word for "none", so the header's notes field
        ' is never blank.
        If strNote = "" Then
            strNote = TradGlob.Traduci("Nessuna", striLingua, "TabMsg")
        End If

        Dim myStreamW As StreamWriter
        ' The calculation file is opened before memelab.tdl, so a missing or unreadable FileCalc
        ' throws before the archive is touched.
        Using sR As StreamReader = New StreamReader(FileCalc)
            ' An existing archive is appended to; otherwise a new file is created, so records
            ' build up one after another.
            If File.Exists(ThpTempDir & "\memelab.tdl") = True Then
                myStreamW = New StreamWriter(ThpTempDir & "\memelab.tdl", True)
            Else
                myStreamW = New StreamWriter(ThpTempDir & "\memelab.tdl", False)
            End If

            Try
                Dim strElBase As String = ""
                ' The header is a single line: title, category, date as dd/MM/yyyy, time as HH:mm
                ' and notes, each followed by Chr(1). For example, title " Trave 1 " with empty
                ' notes becomes "Trave 1", Chr(1), category, Chr(1), date, Chr(1), time, Chr(1),
                ' the translated "none", Chr(1).
                strElBase = strTitolo & Chr(1) & Me.Categoria & Chr(1) & Format(Now, "dd/MM/yyyy") & Chr(1) & Format(Now, "HH:mm") & Chr(1) & strNote & Chr(1)
                myStreamW.WriteLine(strElBase)

                'Scrivo il body del file...
                ' The calculation file is copied line by line, unchanged, between the header and the
                ' closing line.
                While Not sR.EndOfStream
                    myStreamW.WriteLine(sR.ReadLine)
                End While

                ' A line holding only Chr(1) marks the end of the record. If reading fails
                ' partway, the Finally still closes the writer, so the lines already written stay
                ' in the file without this closing line.
                myStreamW.WriteLine(Chr(1))
            Finally
                myStreamW.Close()
                myStreamW.Dispose()
            End Try
        End Using

        ' Reached only when the whole record was written; an exception skips the close and leaves
        ' the dialog open.
        Me.Close()

    End Sub

    Private Sub ModificaElaborazione()
        Dim strTitolo As String = TxtTitolo.Text.Trim
        If strTitolo = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il titolo dell'elaborazione", striLingua, "TabMsg"),
                            TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim strNote As String = TxtNote.Text.Trim
        If strNote = "" Then
            strNote = TradGlob.Traduci("Nessuna", striLingua, "TabMsg")
        End If
        ' Writes the normalized notes back into the box, so the caller sees the "none" word rather
        ' than an empty field. The title passes the same check but is left in TxtTitolo exactly as
        ' typed.
        TxtNote.Text = strNote

        ' Ending the dialog through DialogResult hides it without disposing it, so the caller can
        ' still read TxtTitolo, TxtNote and AnnullaSel after an edit (Mono leaves the caller
        ' disabled after a modal form is only hidden).
        AnnullaSel = False

        Me.DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' Turns an "R,G,B" setting into a Color, using the first and last comma as separators. For
    ''' "47,57,71" the commas are at 2 and 5, giving "47", "57" (length 5-2-1=2 from index 3) and
    ''' "71". A missing comma, a non-number or a value outside 0–255 raises an exception and gives
    ''' Color.Gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Try
            Dim stringCl As String
            Select Case TypeC
                Case 1
                    stringCl = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    stringCl = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    stringCl = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    stringCl = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")

                Case Else
                    ' An unknown type gives black.
                    stringCl = "0,0,0"
            End Select
            stringCl = stringCl.Trim

            Dim R As Short = CShort(CInt(stringCl.Substring(0, stringCl.IndexOf(","))))
            Dim G As Short = CShort(CInt(stringCl.Substring(stringCl.IndexOf(",") + 1, stringCl.LastIndexOf(",") - stringCl.IndexOf(",") - 1)))
            Dim B As Short = CShort(CInt(stringCl.Substring(stringCl.LastIndexOf(",") + 1)))

            Return Color.FromArgb(R, G, B)

        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Traduce i vari oggetti della Form (Form stessa - Toolstrip - Contextmenu - Tutti iControlli)
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Called from the constructor, right after InitializeComponent, so the designer texts
        ' already exist. The texts are used as lookup keys for the in-memory translation.
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Prima -> Traduco tutti i tipi di Controlli che MENO mi interessano
        TraduciControlli(Controls)

        ' Poi -> Traduco i singoli Controlli che più mi interessano
        If TypeOf Me Is Form Then
            ' Scorro tutti i Controlli della Form
            For Each ctrl As Object In Me.Controls
                ' Traduzione dei controlli ToolStrip/ToolStripButtonStrip/ToolStripContainerStrip
                If TypeOf ctrl Is ToolStrip Then
                    ' Top-level ToolStrips have already been handled inside TraduciControlli, so
                    ' their items are passed through the translation a second time here.
                    TraduciToolStrip(ctrl)
                End If

                ' Traduzione delle contextmenustrip
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(ctrl)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Traduce tutti i Controlli passatigli.
    ''' </summary>
    ''' <param name="controls"></param>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        ' CheckBox
        ' Button
        ' GroupBox
        ' Label
        ' RadioButton
        ' TabPage
        ' ToolStrip
        For Each control As Control In controls
            ' Select Case True takes the first branch whose test is True. The types listed each
            ' get their Text translated; other controls are left alone but still have their
            ' children walked.
            Select Case True
                Case TypeOf control Is Button
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is Label
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is CheckBox
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is RadioButton
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is TabPage
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is GroupBox
                    control.Text = TradGlob.TraduciDaMemoria(control.Text)
                Case TypeOf control Is ToolStrip
                    TraduciToolStrip(control)
                Case Else
            End Select

            ' Chiamata Ricorsiva al methodo TraduciControlli
            If control.HasChildren Then
                ' The recursion reaches controls nested at any depth inside panels, group boxes
                ' and tab pages.
                TraduciControlli(control.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce gli elementi del ToolStrip passatogli
    ''' </summary>
    ''' <param name="toolStrip"></param>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            Select Case True
                ' Buttons and labels get both text and tooltip translated. Menu items get their
                ' text translated and then their sub-items. Drop-down buttons get text and
                ' tooltip, then their items. Separators and other item types are skipped.
                Case TypeOf item Is ToolStripButton, TypeOf item Is ToolStripLabel
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                Case TypeOf item Is ToolStripMenuItem
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    TraduciToolStripMenuItems(item)
                Case TypeOf item Is ToolStripDropDownButton
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                    TraduciToolStripDropDownButton(item)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Traduce tutti i ToolStripMenuItem passatigli
    ''' </summary>
    ''' <param name="menuItem"></param>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Every sub-item has its text and tooltip translated. Only sub-items that are themselves
        ' menu items are recursed into, so nested menus of any depth are covered.
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce oggetti ToolStripDropDownButton
    ''' </summary>
    ''' <param name="dropDownButton"></param>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Same walk as TraduciToolStripMenuItems, applied to a drop-down button's own list; nested
        ' menus go through TraduciToolStripMenuItems.
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(item)
            End If
        Next
    End Sub
End Class
