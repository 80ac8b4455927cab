' Connects the editor form's toolbar buttons and context-menu items to the shared _textControl for
' inserting images, text frames, tables, headers and footers, for font and colour dialogs, and for
' clipboard actions. Editing actions set _fileHandler.DocumentDirty only after an insertion runs
' or a dialog returns OK, so the file handler knows there are unsaved changes. Both colour buttons
' feed one _customColors list, stored in the BGR integer layout that ColorDialog expects.
' GetSelectedObject fills _objSel from the control's current frame, and the insertion-mode helpers
' read and rewrite its mode by keeping the wrapping bits separate from the
' MoveWithText/FixedOnPage positioning bits. DragDropFile offers to save unsaved changes before it
' opens a dropped file.
Imports ConfigLib
Imports Language.Lingue
Imports System.Runtime.InteropServices
Imports TXTextControl
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.Resources
Imports System.ComponentModel.Design
Imports NorbeRix.TabHandlers

Partial Public Class frmEditor
    Inherits System.Windows.Forms.Form

    ' Variabile per memorizzare l'oggetto attualmente selezionato (immagine o formattazione)

    Private Sub BtnInsImg_Click(sender As Object, e As EventArgs) Handles BtnInsImg.Click
        ' The Image is created with no properties set and added at left alignment with
        ' DisplaceText wrapping; this handler does not touch the dirty flag.
        Dim image As New TXTextControl.Image()
        _textControl.Images.Add(image, TXTextControl.HorizontalAlignment.Left, -1, ImageInsertionMode.DisplaceText)
    End Sub

    ''' <summary>
    ''' Opens the current section's header for editing and creates the header first if the section
    ''' has none.
    ''' </summary>
    Private Sub BtnIntest_Click(sender As Object, e As EventArgs) Handles BtnIntest.Click
        Try
            ' Switches to page view so the header area is shown on the page, and turns on frame
            ' marker lines.
            _textControl.ViewMode = ViewMode.PageView
            _textControl.TextFrameMarkerLines = True

            ' GetItem() with no arguments returns the section at the current input position.
            Dim section As TXTextControl.Section = _textControl.Sections.GetItem()

            If section IsNot Nothing Then
                ' A Nothing result means the section has no header yet, which leads to the Add
                ' branch.
                Dim header As TXTextControl.HeaderFooter = section.HeadersAndFooters.GetItem(HeaderFooterType.Header)

                If header IsNot Nothing Then
                    ' Activate moves the input position into the header, so typing edits the
                    ' header instead of the body text.
                    header.Activate()
                Else
                    ' Aggiungi l'intestazione se non esiste
                    If section.HeadersAndFooters.Add(HeaderFooterType.Header) Then
                        ' Se l'aggiunta dell'intestazione ha avuto successo
                        Dim newHeader As TXTextControl.HeaderFooter = section.HeadersAndFooters.GetItem(HeaderFooterType.Header)
                        ' Add returns only a Boolean, so the new header has to be fetched again
                        ' before it can be activated.
                        If newHeader IsNot Nothing Then
                            newHeader.Activate() ' Attiva la nuova intestazione
                        End If
                    End If
                End If
            End If

            ' Trasferisce il focus al controllo TextControl
            _textControl.Focus()

            ' Imposta il flag DocumentDirty su true per indicare che il documento è stato modificato
            _fileHandler.DocumentDirty = True
        Catch ex As Exception
            ' Mostra un messaggio di errore se si verifica un'eccezione
            MessageBox.Show(ex.Message, Me.ProductName)
        End Try
    End Sub


    ''' <summary>
    ''' Works like the header handler but on HeaderFooterType.Footer, with the same page-view
    ''' switch, the same create-if-missing branch and the dirty flag set.
    ''' </summary>
    Private Sub BtnPiePg_Click(sender As Object, e As EventArgs) Handles BtnPiePg.Click
        Try
            _textControl.ViewMode = ViewMode.PageView
            _textControl.TextFrameMarkerLines = True

            Dim section As TXTextControl.Section = _textControl.Sections.GetItem()

            If section IsNot Nothing Then
                Dim footer As TXTextControl.HeaderFooter = section.HeadersAndFooters.GetItem(HeaderFooterType.Footer)

                If footer IsNot Nothing Then
                    footer.Activate()
                Else
                    ' Aggiungi il piè di pagina se non esiste
                    If section.HeadersAndFooters.Add(HeaderFooterType.Footer) Then
                        ' Se l'aggiunta è riuscita, ottieni il piè di pagina e attivalo
                        Dim newFooter As TXTextControl.HeaderFooter = section.HeadersAndFooters.GetItem(HeaderFooterType.Footer)
                        If newFooter IsNot Nothing Then
                            newFooter.Activate()  ' Attiva il piè di pagina appena aggiunto
                        End If
                    End If
                End If
            End If

            ' Trasferisce il focus al controllo di testo
            _textControl.Focus()

            ' Imposta il flag DocumentDirty su true per indicare che il documento è stato modificato
            _fileHandler.DocumentDirty = True
        Catch ex As Exception
            ' Mostra il messaggio di errore in caso di eccezione
            MessageBox.Show(ex.Message, Me.ProductName)
        End Try
    End Sub


    ''' <summary>
    ''' The text-frame button only delegates, so the frame's size, colour and error message are all
    ''' set in InserisciTextFrame.
    ''' </summary>
    Private Sub BtnCasTxt_Click(sender As Object, e As EventArgs) Handles BtnCasTxt.Click
        InserisciTextFrame()
    End Sub

    Private Sub BtnFontFormat_Click(sender As Object, e As EventArgs) Handles BtnFontFormat.Click
        ' The document is marked dirty only when the font dialog is confirmed; Cancel leaves the
        ' flag as it was.
        If _textControl.FontDialog() = DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If
    End Sub
    Private Sub BtnFontColor_Click(sender As Object, e As EventArgs) Handles BtnFontColor.Click
        ' A new ColorDialog replaces ColorDialog1 on every click, so the dialog's custom colours
        ' come only from _customColors.
        ColorDialog1 = New ColorDialog

        ' The list gains the current selection colour once per click until it holds 16 entries,
        ' the number of custom slots the Windows colour dialog has. After that nothing is added,
        ' and clicking twice on the same colour stores it twice.
        If _customColors.Count < 16 Then
            _customColors.Add(ColorToBGR(_textControl.Selection.ForeColor))
        End If

        ColorDialog1.CustomColors = _customColors.ToArray()
        ' The dialog opens preselected on the selection's current text colour.
        ColorDialog1.Color = _textControl.Selection.ForeColor

        If ColorDialog1.ShowDialog() = DialogResult.OK Then
            _textControl.Selection.ForeColor = ColorDialog1.Color
        End If
    End Sub
    ''' <summary>
    ''' Works like the text colour button but on TextBackColor, and adds to the same _customColors
    ''' list, so both buttons fill the shared 16 slots.
    ''' </summary>
    Private Sub BtnFontSfondo_Click(sender As Object, e As EventArgs) Handles BtnFontSfondo.Click
        ColorDialog1 = New ColorDialog

        If _customColors.Count < 16 Then
            _customColors.Add(ColorToBGR(_textControl.Selection.TextBackColor))
        End If

        ColorDialog1.CustomColors = _customColors.ToArray()
        ColorDialog1.Color = _textControl.Selection.TextBackColor

        If ColorDialog1.ShowDialog() = DialogResult.OK Then
            _textControl.Selection.TextBackColor = ColorDialog1.Color
        End If
    End Sub

    ' ************ context menu items for textframes
    Private Sub ContextMenu_TextFrames_Cut_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_TextFrames_Cut.Click
        ' All three context menus (frames, images, text) call the same control-level Cut, Copy and
        ' Paste, which act on whatever is currently selected.
        _textControl.Cut()
    End Sub

    Private Sub ContextMenu_TextFrames_Copy_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_TextFrames_Copy.Click
        _textControl.Copy()
    End Sub

    Private Sub ContextMenu_TextFrames_Paste_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_TextFrames_Paste.Click
        _textControl.Paste()
    End Sub

    ' ************ context menu items for images
    Private Sub ContextMenu_Images_Cut_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Images_Cut.Click
        _textControl.Cut()
    End Sub

    Private Sub ContextMenu_Images_Copy_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Images_Copy.Click
        _textControl.Copy()
    End Sub

    Private Sub ContextMenu_Images_Paste_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Images_Paste.Click
        _textControl.Paste()
    End Sub

    Private Sub ContextMenu_Images_FormatImage_Click(sender As Object, e As EventArgs) Handles ContextMenu_Images_FormatImage.Click
        ' The image is marked dirty only when the attributes dialog is confirmed.
        If _textControl.ImageAttributesDialog() = DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If
    End Sub

    ' ************ context menu items for text
    Private Sub ContextMenu_Text_Cut_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Text_Cut.Click
        _textControl.Cut()
    End Sub

    Private Sub ContextMenu_Text_Copy_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Text_Copy.Click
        _textControl.Copy()
    End Sub

    Private Sub ContextMenu_Text_Paste_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Text_Paste.Click
        _textControl.Paste()
    End Sub

    Private Sub ContextMenu_Text_Character_Click(sender As Object, e As EventArgs) Handles ContextMenu_Text_Character.Click
        ' Unlike the toolbar font button, this menu item ignores the dialog result and leaves the
        ' dirty flag unchanged.
        _textControl.FontDialog()
    End Sub

    Private Sub ContextMenu_Text_Paragraph_Click(sender As Object, e As EventArgs) Handles ContextMenu_Text_Paragraph.Click
        _textControl.ParagraphFormatDialog()
    End Sub

    Private Sub ContextMenu_Text_BulletsAndNumbering_Click(sender As Object, e As EventArgs) Handles ContextMenu_Text_BulletsAndNumbering.Click
        _textControl.ListFormatDialog()
    End Sub

    Private Sub ContextMenu_Text_MergeCells_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Text_MergeCells.Click
        ' Tables.GetItem() returns the table at the input position, so this expects the caret to
        ' be inside a table, and MergeCells then works on the selected cells.
        _textControl.Tables.GetItem().MergeCells()
    End Sub

    Private Sub ContextMenu_Text_SplitCells_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Text_SplitCells.Click
        _textControl.Tables.GetItem().SplitCells()
    End Sub

    Private Sub ContextMenu_Text_InsertTable_Click(sender As Object, e As EventArgs) Handles ContextMenu_Text_InsertTable.Click
        ' Delegates to InsertTable, which owns the dialog and the dirty flag.
        InsertTable()
    End Sub

    Private Sub ContextMenu_Text_TableProperties_Click(sender As Object, e As EventArgs) Handles _mnuItem_contextMenu_Text_TableProperties.Click
        _textControl.TableFormatDialog()
    End Sub

    ''' <summary>
    ''' Packs red into the low byte, green into the next byte and blue into the third byte, and
    ''' drops alpha. For example R=&amp;H12, G=&amp;H34, B=&amp;H56 gives &amp;H563412, and pure red
    ''' gives 255.
    ''' </summary>
    Private Function ColorToBGR(color As Color) As Integer
        Return (CInt(color.B) << 16) Or
               (CInt(color.G) << 8) Or
               color.R
    End Function

    Private Sub DragDropFile()
        ' Nothing happens unless the drag-drop helper reports a droppable file.
        If _fileDragDrop.CanDrop Then
            If _fileHandler.DocumentDirty Then
                ' Yes saves and then opens the dropped file, No discards the changes and opens it,
                ' and Cancel stops without opening. The prompt and title text come from
                ' TradGlob.Traduci using striLingua and the "TabMsg" group.
                Dim ret = MessageBox.Show(TradGlob.Traduci("Salvare i cambiamenti a ", striLingua, "TabMsg") & _fileHandler.DocumentTitle & "?", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNoCancel)

                If ret = DialogResult.Yes Then
                    _fileHandler.FileSave()
                ElseIf ret = DialogResult.Cancel Then
                    Exit Sub
                End If
            End If

            ' The file name is assigned before FileOpen is called, so the dropped file is the one
            ' that gets opened.
            _fileHandler.DocumentFileName = _fileDragDrop.FileName
            _fileHandler.FileOpen()
        End If
    End Sub

    ''' <summary>
    ''' Legge la modalità di inserimento attuale di _objSel
    ''' </summary>
    Private Function GetSelectedObjInsMode() As FrameInsertionMode

        ' With no selected frame, AsCharacter is reported as the mode. Otherwise the positioning
        ' bits are masked off, so a wrapping value W combined with MoveWithText is returned as
        ' plain W.
        If _objSel Is Nothing Then
            Return FrameInsertionMode.AsCharacter
        Else
            ' Legge la modalità di inserimento dall'oggetto selezionato (_objSel) rimuovendo i bit della modalità di posizionamento
            Return _objSel.InsertionMode And Not (FrameInsertionMode.MoveWithText Or FrameInsertionMode.FixedOnPage)
        End If
    End Function

    ''' <summary>
    ''' Returns early when the sender is not a ToolStripMenuItem, when the item is already checked
    ''' (the mode is already active) or when no frame is selected. It checks the clicked item
    ''' afterwards and leaves sibling items unchanged.
    ''' </summary>
    Private Sub SetSelectedObjectInsertionMode(mnuItem As Object, insMode As FrameInsertionMode)
        Dim menuItem = TryCast(mnuItem, ToolStripMenuItem)
        If menuItem Is Nothing OrElse menuItem.Checked OrElse _objSel Is Nothing Then
            Exit Sub
        End If

        SetObjectInsertionMode(_objSel, insMode)

        menuItem.Checked = True
    End Sub

    Private Sub SetObjectInsertionMode(obj As FrameBase, insMode As FrameInsertionMode)
        If obj Is Nothing Then
            Exit Sub
        End If

        ' AsCharacter is written on its own, which clears any positioning bits.
        If insMode = FrameInsertionMode.AsCharacter Then
            obj.InsertionMode = insMode
        Else
            ' Estrae i bit che indicano la modalità di posizionamento dell'oggetto
            Dim insertionMode = (obj.InsertionMode And (FrameInsertionMode.MoveWithText Or FrameInsertionMode.FixedOnPage))

            ' An object with no positioning bit, for example one that was AsCharacter, is given
            ' MoveWithText. So AsCharacter plus W becomes MoveWithText Or W, while FixedOnPage Or
            ' X plus W becomes FixedOnPage Or W.
            If insertionMode = 0 Then
                ' Modalità di posizionamento predefinita
                insertionMode = FrameInsertionMode.MoveWithText
            End If

            ' Combina la modalità di inserimento con la modalità di posizionamento
            obj.InsertionMode = insertionMode Or insMode

        End If
    End Sub


    ''' <summary>
    ''' An exception is swallowed without assigning, so _objSel keeps whatever value it had before.
    ''' </summary>
    Private Sub GetSelectedObject()
        Try
            ' Ottiene l'oggetto selezionato (immagine, tabella, TextFrame, ecc.)
            _objSel = _textControl.Frames.GetItem()
        Catch ex As Exception
            ' In caso di errore, non fa nulla
        End Try
    End Sub

    Private Sub InsertTable()
        Dim dlg As New frmInsertTable
        ' The dialog receives the control and creates the table itself; this method only marks the
        ' document dirty when the dialog returns OK.
        dlg.TextControl = _textControl

        If dlg.ShowDialog() = DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If
    End Sub

    Private Sub InserisciTextFrame()
        Try
            ' Imposta la modalità di visualizzazione su PageView e mostra le linee di marcatura
            _textControl.ViewMode = ViewMode.PageView
            ' Frames are inserted in page view with marker lines on, the same as the header and
            ' footer handlers.
            _textControl.TextFrameMarkerLines = True

            ' Crea un nuovo TextFrame con dimensioni predefinite
            Dim newTextFrame As New TextFrame(New Size(3000, 2000))

            ' Imposta il colore di sfondo
            newTextFrame.BackColor = Color.LightYellow

            ' Aggiunge il TextFrame al TextControl
            _textControl.TextFrames.Add(newTextFrame, -1)

            ' Imposta il documento come modificato
            _fileHandler.DocumentDirty = True
        Catch ex As Exception
            ' Any failure is shown to the user, and the dirty flag is left unchanged because
            ' setting it is the last step in the Try.
            MessageBox.Show("Errore durante l'inserimento del TextFrame: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Applies fixed values (light blue background and a 4000 by 3000 size) to the text frame
    ''' selected in the control.
    ''' </summary>
    Private Sub ModificaProprietaTextFrame()
        Try
            ' Ottiene il TextFrame selezionato
            Dim textFrame As TextFrame = _textControl.TextFrames.GetItem()

            ' TextFrames.GetItem() returns Nothing when no text frame is selected, and that case
            ' shows a warning instead of changing anything.
            If textFrame IsNot Nothing Then
                ' Modifica il colore di sfondo e le dimensioni
                textFrame.BackColor = Color.LightBlue
                textFrame.Size = New Size(4000, 3000) ' Cambia le dimensioni
                _fileHandler.DocumentDirty = True     ' Il documento è stato modificato
            Else
                MessageBox.Show("Nessun TextFrame selezionato. Clicca prima su una casella di testo.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("Errore durante la modifica: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
