' Manages the editor's document file: opening, saving, save-as and inserting files through a TX
' Text Control, keeping the file name, stream type and dirty flag in step with the main form's
' title. FileOpen and FileSave pick the stream type from the known file name or let the user
' choose one of AllowedFormats. Each successful load or save stores the chosen file and stream
' type and clears the dirty flag. Later saves reuse that stored file and type. The title is
' rebuilt from PrintDocumentName after each successful operation, and setDocumentDirty adds or
' strips a trailing "*" on it.
Imports TXTextControl

Public Class FileHandler
    ''' <summary>
    ''' The four stream types are combined with Or into one flag value, so the dialog-based Load and
    ''' Save overloads can offer every one of these formats at once.
    ''' </summary>
    Private Const AllowedFormats As StreamType = StreamType.RichTextFormat Or
                                                StreamType.HTMLFormat Or
                                                StreamType.PlainText Or
                                                StreamType.AdobePDF

    ''' <summary>
    ''' Stream type of the last file loaded or saved; FileSave reuses it when a file name is known,
    ''' and FileSaveAs compares against it to detect a format change.
    ''' </summary>
    Private _documentStreamType As StreamType
    Private _clientMenu As System.Windows.Forms.ToolStripMenuItem
    Private _bDocumentDirty As Boolean
    Private _bCanUndo As Boolean

    Property MainForm As frmEditor
    Property TextControl As TextControl
    Property DocumentFileName As String
    ''' <summary>
    ''' Falls back to a fixed placeholder while no file has been loaded or saved, since
    ''' DocumentFileName starts as "".
    ''' </summary>
    ReadOnly Property DocumentTitle As String
        Get
            If DocumentFileName <> "" Then
                DocumentTitle = DocumentFileName
            Else
                DocumentTitle = "[untitled]"
            End If
        End Get
    End Property
    WriteOnly Property RecentFilesMenuItem As ToolStripMenuItem
        Set(value As ToolStripMenuItem)
            _clientMenu = value
        End Set
    End Property

    Property DocumentDirty As Boolean
        Get
            DocumentDirty = _bDocumentDirty
        End Get
        Set(value As Boolean)
            setDocumentDirty(value)
        End Set
    End Property

    Property CSSFileName As String
    Property CSSSaveMode As CssSaveMode

    ''' <summary>
    ''' Window title text, e.g. product name "Editor" and file "C:\a.rtf" give "Editor – C:\a.rtf";
    ''' assigning it to the form also drops any dirty "*".
    ''' </summary>
    ReadOnly Property PrintDocumentName As String
        Get
            Return MainForm.ProductName & " – " & DocumentTitle
        End Get
    End Property

    WriteOnly Property CanUndo As Boolean
        Set(ByVal value As Boolean)
            _bCanUndo = value
        End Set
    End Property

    ''' <summary>
    ''' The dirty state depends on the control's undo stack: with nothing to undo the document is
    ''' forced clean whatever isDirty says. Otherwise isDirty decides, and only a dirty state
    ''' appends "*", so "Editor – a.rtf" becomes "Editor – a.rtf*" once and not twice.
    ''' </summary>
    Private Sub setDocumentDirty(ByVal isDirty As Boolean)
        If TextControl.CanUndo = False Then
            _bDocumentDirty = False
            If MainForm.Text.EndsWith("*") Then
                ' Strips just the final character, which the check above guarantees is the "*".
                MainForm.Text = MainForm.Text.Remove(MainForm.Text.Length - 1, 1)
            End If
        Else
            If isDirty Then
                _bDocumentDirty = True
                If MainForm.Text.EndsWith("*") = False Then
                    MainForm.Text = MainForm.Text & "*"
                End If
            Else
                _bDocumentDirty = False
            End If
        End If

        ' Runs on every call so the form's save controls follow the flag.
        MainForm.UpdateSaveStatus()
    End Sub

    Public Sub New(mainForm__1 As frmEditor, textControl__2 As TextControl)
        MainForm = mainForm__1
        TextControl = textControl__2
        DocumentFileName = ""
        CSSFileName = ""
    End Sub

    Public Function FileOpen() As Boolean
        Dim result As Boolean = False

        Dim loadSettings As New LoadSettings

        Try
            If DocumentFileName = "" Then
                ' no file name yet, so let the user
                ' pick a file in one of the allowed formats
                TextControl.Load(AllowedFormats, loadSettings)
            Else
                ' a file name is known, so the
                ' stream type is taken from its extension
                Dim sExtension As String = IO.Path.GetExtension(DocumentFileName).ToLower()
                ' The extension is lower-cased first, so "Doc.HTML" matches ".html"; an extension
                ' outside these cases loads nothing here.
                Select Case sExtension
                    Case ".rtf"
                        TextControl.Load(DocumentFileName, StreamType.RichTextFormat, loadSettings)
                    Case ".htm", ".html"
                        TextControl.Load(DocumentFileName, StreamType.HTMLFormat, loadSettings)
                    Case ".pdf"
                        TextControl.Load(DocumentFileName, StreamType.AdobePDF, loadSettings)
                    Case ".txt"
                        TextControl.Load(DocumentFileName, StreamType.PlainText, loadSettings)
                End Select
            End If

            ' check if user selected a file
            If loadSettings.LoadedFile <> "" Then
                ' Records what was really loaded, file and detected type, so a later FileSave
                ' writes back to the same file in the same format.
                DocumentFileName = loadSettings.LoadedFile
                _documentStreamType = loadSettings.LoadedStreamType
                ' Set directly rather than through DocumentDirty, so no "*" handling runs; the
                ' title reset below replaces the text anyway.
                _bDocumentDirty = False

                CSSFileName = loadSettings.CssFileName
                ' A freshly opened document starts with no CSS saving until CSSSaveMode is set
                ' again.
                CSSSaveMode = CssSaveMode.None

                result = True
                MainForm.Text = PrintDocumentName
            End If
        Catch ex As Exception
            ' Any load failure is reported to the user and turns into a False result instead of
            ' propagating.
            MessageBox.Show(ex.Message, "Errore durante il caricamento.", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result

    End Function
    Public Sub FileSave()

        ' CSS settings are carried over so HTML saves keep the same stylesheet handling as on
        ' load.
        Dim saveSettings As New SaveSettings
        saveSettings.CssFileName = CSSFileName
        saveSettings.CssSaveMode = CSSSaveMode

        ' A known file name means a silent save in the stored format; with none, the user chooses
        ' the file and format, as in FileSaveAs.
        If (DocumentFileName Is Nothing) = False AndAlso DocumentFileName <> "" Then
            TextControl.Save(DocumentFileName, _documentStreamType, saveSettings)
        Else
            TextControl.Save(AllowedFormats, saveSettings)
        End If

        ' check if user selected a file
        If saveSettings.SavedFile <> "" Then
            DocumentFileName = saveSettings.SavedFile
            _documentStreamType = saveSettings.SavedStreamType
            _bDocumentDirty = False

            MainForm.Text = PrintDocumentName
        End If

    End Sub
    Public Sub FileSaveAs()

        Dim saveSettings As New SaveSettings
        saveSettings.CssFileName = CSSFileName
        saveSettings.CssSaveMode = CSSSaveMode

        ' Always shows the dialog, even when a file name is known.
        TextControl.Save(AllowedFormats, saveSettings)

        ' check if user selected a file
        If saveSettings.SavedFile <> "" Then
            DocumentFileName = saveSettings.SavedFile

            ' Only a format change needs handling; saving again in the same type just updates the
            ' name and title.
            If _documentStreamType <> saveSettings.SavedStreamType Then
                ' Show warning for incompatible stream types
                Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK

                ' Only these text-only targets warn; for other types the result stays OK, so the
                ' reload below still runs.
                If saveSettings.SavedStreamType = StreamType.HTMLFormat OrElse
                   saveSettings.SavedStreamType = StreamType.PlainText OrElse
                   saveSettings.SavedStreamType = StreamType.PlainAnsiText Then

                    result = MessageBox.Show(
                        "Alcune caratteristiche di formattazione non sono supportate dal formato scelto." & vbLf &
                        "Riaprendo il documento queste caratteristiche potrebbere risultare perse." & vbLf &
                        "OK per procedere" & vbLf &
                        "Altrimenti annulla e cambiare formato di salvataggio.", "Attenzione",
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                End If

                ' Reloading from the saved file makes the editor show what the new format kept,
                ' e.g. an RTF saved as .txt reopens without its formatting.
                If result = System.Windows.Forms.DialogResult.OK Then
                    ' Reload document for different stream type
                    TextControl.ResetContents() ' avoid double content
                    TextControl.Load(saveSettings.SavedFile, saveSettings.SavedStreamType)
                End If

                ' Updated even when the user cancels the reload, so later FileSave calls write in
                ' the newly chosen type.
                _documentStreamType = saveSettings.SavedStreamType
            End If

            _bDocumentDirty = False

            MainForm.Text = PrintDocumentName
        End If

    End Sub
    Public Sub Insert()
        Dim loadSettings As New LoadSettings
        ' Loads into the current selection, merging the file into the open document instead of
        ' replacing it.
        TextControl.Selection.Load(AllowedFormats, loadSettings)

        ' check if user selected a file
        If loadSettings Is Nothing = False Then
            If loadSettings.LoadedFile <> "" Then
                _bDocumentDirty = True
            End If
        End If

    End Sub

    Public Sub UpdateMenu()

        ' count backwards through the collection and remove each ToolStripMenuItem at the current index.
        For i As Integer = _clientMenu.DropDownItems.Count - 1 To 0 Step -1
            _clientMenu.DropDownItems.RemoveAt(i)
        Next

        If _clientMenu.DropDownItems.Count >= 1 Then
            _clientMenu.Enabled = True

            _clientMenu.DropDownItems.Add("-")

            Dim clearListItm As New ToolStripMenuItem("Clear list")
            _clientMenu.DropDownItems.Add(clearListItm)

            AddHandler clearListItm.Click, AddressOf clearListItm_Click
        Else
            _clientMenu.Enabled = False
        End If

    End Sub

    Private Sub clearListItm_Click(ByVal sender As Object, ByVal e As EventArgs)
        UpdateMenu()
    End Sub

    Private Sub mnuItm_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Asks only when the document is dirty; only Yes saves, while No and Cancel both leave it
        ' unsaved.
        If _bDocumentDirty AndAlso MessageBox.Show("Salvare i cambiamenti a " + DocumentFileName + "?", "Domanda", MessageBoxButtons.YesNoCancel) = System.Windows.Forms.DialogResult.Yes Then
            FileSave()
        End If
        Dim clickedItm As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
    End Sub

End Class
