' Connects the editor form to TX Text Control and to its file, drag-and-drop and translation
' helpers. The constructor links the ruler, button and status bars to `_textControl`, creates the
' file and drag handlers, translates the interface and places the three side panels inside their
' toolbars. Load may open a file, sets the dirty flag, fills the visible side panels and loads
' `OpenFile` if that file exists; closing asks to save while the flag is set. Drag enter, over and
' drop share the state held in `_fileDragDrop`, and Text Control handlers gated by `NoEvents`
' refresh the toolbar or the selected object.
Imports System.IO

Imports TXTextControl

Imports Language
Imports Language.Lingue.ModGlobalTranslate

Imports ConfigLib


Partial Public Class frmEditor

    Inherits System.Windows.Forms.Form

    Private WithEvents mnuCrea_PDF As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Language code read from configuration, with "ITA" when the setting is absent; every
    ''' `TradGlob.Traduci` call here passes it to pick the text of prompts and captions.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")
    '********* gestione dei file **********

    Public Property OpenFile() As String
        Get
            Return _OpenFile
        End Get
        Set(ByVal value As String)
            _OpenFile = value
        End Set
    End Property

    Public Property TypeFile() As Short
        Get
            Return _TypeFile
        End Get
        Set(ByVal value As Short)
            _TypeFile = value
        End Set
    End Property

    Public Property ThpResDir() As String
        Get
            Return _ThpResDir
        End Get
        Set(ByVal value As String)
            _ThpResDir = value
        End Set
    End Property
    '********* end *********************** 


    Private _bLoadFileOnCreate As Boolean = False

    Dim _customColors As New List(Of Integer)

    Dim autoReturnToNormalMode As Boolean = False

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Aggiungere il codice d'inizializzazione dopo la chiamata a InitializeComponent 
        ' Add the initialization code after the call to InitializeComponent

        ' Associazione esterne
        ' External associations
        _textControl.ButtonBar = ButtonBar1
        ' Once linked, the Text Control itself updates these rulers and the status bar as the
        ' document and caret change.
        _textControl.RulerBar = RulerBar1
        _textControl.VerticalRulerBar = RulerBar2
        _textControl.StatusBar = StatusBar1

        ' Oggetto Handler per la gestione dei documenti
        ' Handler object for document handling
        _fileHandler = New FileHandler(Me, _textControl)

        ' Oggetto Handler per il dragging
        ' Handler object for dragging
        _fileDragDrop = New FileDragDropHandler()

        ' Traduzione impostata in base alla Lingua selezionata
        TraduciInterfaccia()


        ' *** PREGEO inizio ***

        TbPregeo.Items.Add(New ToolStripControlHost(PanelPregeo))
        PanelPregeo.Dock = DockStyle.Fill
        ' *** PREGEO fine ***
        ' *** CONFINI inizio ***

        TbConfini.Items.Add(New ToolStripControlHost(PanelConfini))
        PanelConfini.Dock = DockStyle.Fill


        ' *** INDICE inizio ***
        TbIndice.Items.Add(New ToolStripControlHost(PanelIndice))
        PanelIndice.Dock = DockStyle.Fill

        ' *** INDICE fine ***

    End Sub

#Region " properties "

    Public ReadOnly Property CanCopy() As Boolean
        Get
            Return _textControl.CanCopy
        End Get
    End Property

    Public ReadOnly Property CanPaste() As Boolean
        Get
            Return _textControl.CanPaste
        End Get
    End Property

    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return _textControl.CanUndo
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean
        Get
            Return _textControl.CanRedo
        End Get
    End Property
#End Region

#Region " form handling "

    Private Sub frmEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Mono's ToolStripPanel gives every toolbar in it a column, hidden or not: the hidden side
        ' toolbars move onto the form (still hidden), so the shown one takes the first column.
        For Each ts As ToolStrip In {TbPregeo, TbConfini, TbIndice}
            If Not ts.Visible Then Me.Controls.Add(ts)
        Next
        ' If `FileOpen` returns `False`, `Exit Sub` skips the rest of Load: the dirty flag, panel
        ' loading and `CaricaFile` are all left out.
        If _bLoadFileOnCreate Then

            If _fileHandler.FileOpen Then

                ' The caption changes only when the handler holds a file name; otherwise it keeps
                ' its designer text.
                If _fileHandler.DocumentFileName <> "" Then

                    Me.Text = Me.ProductName & " - " & _fileHandler.DocumentTitle

                End If
            Else
                Exit Sub
            End If

        End If

        ' Reached on every load that gets past the check above, so closing asks to save even when
        ' nothing was typed.
        _fileHandler.DocumentDirty = True

        ' Each panel is filled only when it is visible, so a hidden panel costs no loading.
        If PanelPregeo.Visible = True Then
            CaricaBlocchiRelazione()
        End If

        If PanelConfini.Visible = True Then
            CaricaCampiRelazione()
        End If

        ' `File.Exists` gives `False` for an empty or missing path, so with no `OpenFile` set
        ' nothing is loaded.
        If System.IO.File.Exists(OpenFile) Then
            CaricaFile()
        End If

    End Sub

    Private Sub frmEditor_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Mono centres the window on a smaller caller without keeping it on the screen, as Windows
        ' does: the title bar and the menus would lie above and left of the screen.
        Dim area As Rectangle = Screen.FromControl(Me).WorkingArea
        ' Each axis is clamped into the working area. Example: area 0 to 1920, `Width` 800, `Left`
        ' -50, so `Min(-50, 1120)` = -50 and `Max(0, -50)` = 0. A window wider than the area ends
        ' at `area.Left`, because `Max` is applied last.
        Me.Location = New Point(Math.Max(area.Left, Math.Min(Left, area.Right - Width)), Math.Max(area.Top, Math.Min(Top, area.Bottom - Height)))
    End Sub

    Private Sub frmEditor_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The container is laid over the whole client area on every resize, so it follows the
        ' form's size.
        ToolStripContainer1.Left = 0
        ToolStripContainer1.Width = Me.ClientRectangle.Width
        ToolStripContainer1.Top = 0
        ToolStripContainer1.Height = Me.ClientRectangle.Height
    End Sub


    Private Sub frmEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' No prompt while the document is clean; the form then closes directly.
        If _fileHandler.DocumentDirty Then

            ' Prompt the user to save the document or cancel the closing operation
            Dim result As DialogResult = MessageBox.Show(TradGlob.Traduci("Salvare i cambiamenti a ", striLingua, "TabMsg") & _fileHandler.DocumentTitle & "?", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNoCancel)

            If result = Windows.Forms.DialogResult.Yes Then

                ' Make the close cancel if the document
                ' could not be saved
                _fileHandler.FileSave()
                ' An empty file name after `FileSave` means no file was written, so the close is
                ' cancelled and the text stays open. Answering No lets the form close without
                ' saving.
                If _fileHandler.DocumentFileName = "" Then e.Cancel = True

            ElseIf result = Windows.Forms.DialogResult.Cancel Then

                e.Cancel = True

            End If
        End If
    End Sub

    Private Sub frmEditor_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        DragDropFile()
    End Sub

    Private Sub frmEditor_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Resetting first keeps the result of an earlier drag from deciding whether this one may
        ' drop.
        _fileDragDrop.Reset()
        _fileDragDrop.CheckDraggedFiles(e.Data.GetData(DataFormats.FileDrop))

    End Sub

    Private Sub frmEditor_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        ' When `CanDrop` is false the effect is left as it came, so the form shows no drop cursor.
        If _fileDragDrop.CanDrop Then
            e.Effect = _fileDragDrop.GetDragDropEffect(e.AllowedEffect)
        End If
    End Sub


#End Region


#Region " TextControl event handler "

    Private Sub textControl_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textControl.Changed
        ' While `NoEvents` is set, changes neither mark the document dirty nor refresh the
        ' buttons.
        If Not NoEvents Then
            _fileHandler.DocumentDirty = True
            EnableToolbarButtons()
        End If
    End Sub

    Private Sub textControl_InputPositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textControl.InputPositionChanged
        If Not NoEvents Then
            EnableToolbarButtons()
        End If
    End Sub

    Private Sub textControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textControl.GotFocus
        If Not NoEvents Then EnableToolbarButtons()
    End Sub

    Private Sub textControl_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _textControl.DragDrop
        If Not NoEvents Then DragDropFile()
    End Sub

    Private Sub textControl_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _textControl.DragEnter
        ' Same two steps as the form's `DragEnter`, so drops onto the text area are checked the
        ' same way.
        If Not NoEvents Then
            _fileDragDrop.Reset()
            _fileDragDrop.CheckDraggedFiles(e.Data.GetData(DataFormats.FileDrop))
        End If
    End Sub

    Private Sub textControl_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _textControl.DragOver
        If Not NoEvents Then
            If _fileDragDrop.CanDrop Then
                e.Effect = _fileDragDrop.GetDragDropEffect(e.AllowedEffect)
            End If
        End If
    End Sub

    Private Sub TextControl_TextFrameDeactivated(ByVal sender As Object, ByVal e As TextFrameEventArgs)
        If Not NoEvents Then
            GetSelectedObject()
        End If
    End Sub

    Private Sub TextControl_ImageRightClicked(ByVal sender As Object, ByVal e As TXTextControl.ImageEventArgs) Handles _textControl.ImageRightClicked
        ' Unlike the click handlers, the right-click menus open even while `NoEvents` is set.
        _contextMenu_Images.Show(Cursor.Position)
    End Sub

    Private Sub TextControl_TextFrameRightClicked(ByVal sender As Object, ByVal e As TextFrameEventArgs) Handles _textControl.TextFrameRightClicked
        _contextMenu_TextFrames.Show(Cursor.Position)
    End Sub

    Private Sub TextControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _textControl.Click
        If Not NoEvents Then GetSelectedObject()
    End Sub

    Private Sub TextControl_ImageClicked(ByVal sender As Object, ByVal e As TXTextControl.ImageEventArgs) Handles _textControl.ImageClicked
        If Not NoEvents Then GetSelectedObject()
    End Sub

    Private Sub TextControl_ImageDeleted(ByVal sender As Object, ByVal e As TXTextControl.ImageEventArgs) Handles _textControl.ImageDeleted
        If Not NoEvents Then GetSelectedObject()
    End Sub

    Private Sub TextControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Not NoEvents Then

            Select Case e.KeyCode

                Case Keys.O
                    ' Each shortcut here acts only for Ctrl without Alt or Shift.
                    If e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then

                        If _fileHandler.DocumentDirty Then

                            ' Yes saves and then opens, No opens and discards the changes, Cancel
                            ' stops. The save result is not checked here, unlike on closing.
                            Dim result As DialogResult = MessageBox.Show(TradGlob.Traduci("Salvare i cambiamenti a ", striLingua, "TabMsg") & _fileHandler.DocumentTitle & "?", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNoCancel)
                            If result = Windows.Forms.DialogResult.Yes Then
                                _fileHandler.FileSave()
                            ElseIf result = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            End If
                        End If

                        ' The current name is cleared before `FileOpen`, so the handler does not
                        ' start from the open document's name.
                        _fileHandler.DocumentFileName = String.Empty
                        _fileHandler.FileOpen()

                    End If

                Case Keys.S
                    If e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                        ' A failing save is reported in an error box with the exception text
                        ' instead of propagating out of the key handler.
                        Try
                            _fileHandler.FileSave()
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, TradGlob.Traduci("Errore durante il salvataggio", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    End If

                Case Keys.A
                    If e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                        _textControl.SelectAll()
                    End If

                Case Keys.Insert
                    ' Only a bare Insert key toggles the mode: Overwrite becomes Insert, and
                    ' Insert becomes Overwrite.
                    If Not e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
                        _textControl.InsertionMode = If(_textControl.InsertionMode = InsertionMode.Overwrite, InsertionMode.Insert, InsertionMode.Overwrite)
                    End If
            End Select
        End If
    End Sub


#End Region


#Region " menu & toolbar handling "

    Private Sub mnuFile_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_Open.Click
        FileOpen()
    End Sub

    Private Sub mnuFile_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_New.Click
        FileNew()
    End Sub

    Private Sub mnuFile_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_Save.Click
        FileSave()
    End Sub

    Private Sub mnuFile_SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_SaveAs.Click
        FileSaveAs()
    End Sub

    Private Sub mnuFile_PageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_PageSetup.Click
        ' The page setup routine gets both the control and the file handler, not just the control.
        PageSetup.pageSetup_Click(sender, e, _textControl, _fileHandler)
    End Sub

    Private Sub mnuFile_PrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_PrintPreview.Click
        PrintPreview()
    End Sub

    Private Sub mnuFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFile_Print.Click
        Print()
    End Sub

#End Region

End Class
