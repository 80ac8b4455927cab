Imports System.IO
Imports System.Runtime.CompilerServices
Imports TXTextControl
Imports System.Drawing.Printing
Imports Language

Partial Public Class frmEditor
    Inherits System.Windows.Forms.Form

    '
    ' Crea PDF
    '
    Private Sub mnuCrea_PDF_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuCrea_PDF.Click

        ' The menu item and the toolbar button both go through CreaPDF.
        CreaPDF()

    End Sub

    '
    ' Gestione del menu File
    '
    Private Sub mnuFile_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuFile_Exit.Click

        'pulisco il text control
        _textControl.ClearUndo()
        _textControl.Clear()

        ' esce dal programma
        Me.Close()
        MyBase.Dispose()
    End Sub

    '
    ' Gestione del menu Edit
    '
    Private Sub mnuEdit_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit.DropDownOpening

        ' menu enabled properties
        mnuEdit_Undo.Enabled = _textControl.CanUndo
        ' Cut is tied to CanCopy, like Copy, because both need a selection.
        mnuEdit_Redo.Enabled = _textControl.CanRedo
        mnuEdit_Cut.Enabled = _textControl.CanCopy
        mnuEdit_Copy.Enabled = _textControl.CanCopy
        mnuEdit_Paste.Enabled = _textControl.CanPaste

        ' menu text properties
        Me.mnuEdit_Undo.Text = "&Annulla " & _textControl.UndoActionName
        ' The captions are rebuilt each time the menu opens so they name the action that will be
        ' undone or redone. The leading & marks the access key.
        Me.mnuEdit_Redo.Text = "&Ripeti " & _textControl.RedoActionName

    End Sub

    '
    ' EDIT -> Annulla
    '
    Private Sub mnuEdit_Undo_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Undo.Click

        _textControl.Undo()

    End Sub

    '
    ' EDIT -> Ripeti
    '
    Private Sub mnuEdit_Redo_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Redo.Click

        _textControl.Redo()

    End Sub

    '
    ' EDIT -> Taglia
    '
    Private Sub mnuEdit_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Cut.Click

        _textControl.Cut()

    End Sub

    '
    ' EDIT -> Copia
    '
    Private Sub mnuEdit_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Copy.Click

        _textControl.Copy()

    End Sub

    '
    ' EDIT -> Incolla
    '
    Private Sub mnuEdit_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Paste.Click

        _textControl.Paste()

    End Sub

    '
    ' EDIT -> Cancella
    '
    Private Sub mnuEdit_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Delete.Click

        ' Clear removes the current selection, the same call the toolbar Delete button makes.
        _textControl.Clear()

    End Sub

    '
    ' EDIT -> Seleziona Tutto
    '
    Private Sub mnuEdit_SelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_SelectAll.Click

        _textControl.SelectAll()

    End Sub

    '
    ' EDIT -> Trova
    '
    Private Sub mnuEdit_Find_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Find.Click

        _textControl.Find()

    End Sub

    '
    ' EDIT -> Sostituisci
    '
    Private Sub mnuEdit_Replace_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuEdit_Replace.Click

        _textControl.Replace()

    End Sub


    '
    ' Gestione del menu View
    '
    Private Sub mnuView_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView.DropDownOpening

        ' ViewMode is compared only against Draft and PageLayout, so in any other view mode
        ' neither item is checked.
        mnuView_Draft.Checked = _textControl.ViewMode = TXTextControl.ViewMode.Draft
        mnuView_PageLayout.Checked = _textControl.ViewMode = TXTextControl.ViewMode.PageLayout

        mnuView_Toolbar.Checked = _toolStrip.Visible
        mnuView_ButtonBar.Checked = ButtonBar1.Visible
        mnuView_StatusBar.Checked = StatusBar1.Visible
        mnuView_HorizontalRuler.Checked = RulerBar1.Visible
        mnuView_VerticalRuler.Checked = RulerBar2.Visible


    End Sub

    '
    ' Vista normale
    '
    Private Sub mnuView_Normal_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Draft.Click

        _textControl.ViewMode = TXTextControl.ViewMode.Draft

    End Sub

    '
    ' VIEW -> Layout di pagina
    '
    Private Sub mnuView_PageLayout_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_PageLayout.Click

        _textControl.ViewMode = TXTextControl.ViewMode.PageLayout

    End Sub

    '
    ' VIEW -> Barre degli strumenti
    '
    Private Sub mnuView_Toolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Toolbar.Click

        _toolStrip.Visible = Not _toolStrip.Visible

    End Sub

    '
    ' VIEW -> Barre dei pulsanti
    '
    Private Sub mnuView_ButtonBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_ButtonBar.Click

        ButtonBar1.Visible = Not ButtonBar1.Visible

    End Sub

    '
    ' VIEW -> Barra di stato
    '
    Private Sub mnuView_StatusBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_StatusBar.Click

        StatusBar1.Visible = Not StatusBar1.Visible

    End Sub

    '
    ' VIEW -> Righello orizzontale
    '
    Private Sub mnuView_HorizontalRuler_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_HorizontalRuler.Click

        RulerBar1.Visible = Not RulerBar1.Visible

    End Sub

    '
    ' VIEW -> Righello verticale
    '
    Private Sub mnuView_VerticalRuler_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_VerticalRuler.Click

        RulerBar2.Visible = Not RulerBar2.Visible

    End Sub

    '
    ' View -> Zoom
    '
    Private Sub mnuView_Zoom_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' An item is checked only on an exact match. A zoom factor set elsewhere, such as 120,
        ' leaves every zoom item unchecked.
        mnuView_Zoom_25.Checked = _textControl.ZoomFactor = 25
        mnuView_Zoom_50.Checked = _textControl.ZoomFactor = 50
        mnuView_Zoom_75.Checked = _textControl.ZoomFactor = 75
        mnuView_Zoom_100.Checked = _textControl.ZoomFactor = 100
        mnuView_Zoom_150.Checked = _textControl.ZoomFactor = 150
        mnuView_Zoom_200.Checked = _textControl.ZoomFactor = 200
        mnuView_Zoom_300.Checked = _textControl.ZoomFactor = 300

    End Sub

    '
    ' View -> Zoom 25%
    '
    Private Sub mnuView_Zoom_25_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_25.Click

        _textControl.ZoomFactor = 25

    End Sub
    '
    ' View -> Zoom 50%
    '
    Private Sub mnuView_Zoom_50_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_50.Click

        _textControl.ZoomFactor = 50

    End Sub
    '
    ' View -> Zoom 75%
    '
    Private Sub mnuView_Zoom_75_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_75.Click

        _textControl.ZoomFactor = 75

    End Sub
    '
    ' View -> Zoom 100%
    '
    Private Sub mnuView_Zoom_100_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_100.Click

        _textControl.ZoomFactor = 100

    End Sub

    '
    ' View -> Zoom 150%
    '
    Private Sub mnuView_Zoom_150_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_150.Click

        _textControl.ZoomFactor = 150

    End Sub
    '
    ' View -> Zoom 200%
    '
    Private Sub mnuView_Zoom_200_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_200.Click

        _textControl.ZoomFactor = 200

    End Sub
    '
    ' View -> Zoom 300%
    '
    Private Sub mnuView_Zoom_300_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuView_Zoom_300.Click

        _textControl.ZoomFactor = 300

    End Sub



    '
    ' Gestione del menu Inserisci
    '
    Private Sub mnuInsert_File_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuInsert_File.Click
        ' Errors from inserting a file are shown in a message box titled with the product name
        ' instead of leaving the handler.
        Try

            ' inerisce un file alla posizione del cursore
            _fileHandler.Insert()

        Catch ex As Exception

            ' report any errors
            MessageBox.Show(ex.Message, Me.ProductName)

        End Try

    End Sub

    '
    ' Gestione del menu Inserisci
    '
    Private Sub mnuInsert_Image_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuInsert_Image.Click

        ' create a new image object
        Dim newImage As New TXTextControl.Image()

        ' add the image at the current input position
        _textControl.Images.Add(newImage, TXTextControl.HorizontalAlignment.Left, -1, CType(8, TXTextControl.ImageInsertionMode))

    End Sub

    '
    ' Gestione del menu Inserisci
    '
    Private Sub mnuInsert_imgAsChar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuInsert_imgAsChar.Click
        Dim newImage As New TXTextControl.Image()

        ' set insertion mode - as character
        newImage.InsertionMode = TXTextControl.ImageInsertionMode.AsCharacter

        ' add the image as character at the 
        ' current input position
        _textControl.Images.Add(newImage, -1)

    End Sub


    ''' <summary>
    ''' Code point 11 is the vertical tab (U+000B). Assigning Selection.Text replaces any selected
    ''' text with that single character at the input position.
    ''' </summary>
    Private Sub mnuInsert_txtWrpBrk_Click(sender As Object, e As EventArgs) _
            Handles mnuInsert_txtWrpBrk.Click

        ' insert the following character into the text document
        _textControl.Selection.Text = Char.ConvertFromUtf32(11)

    End Sub


    ''' <summary>
    ''' Works on the section returned by Sections.GetItem(), and other sections keep their own
    ''' headers. The view is switched to page layout and frame marker lines are turned on before
    ''' activation, so the header area being edited is visible on the page. Any exception inside is
    ''' shown in a message box and not rethrown.
    ''' </summary>
    Private Sub mnuInsert_intestazione_Click(sender As Object, e As EventArgs) _
            Handles mnuInsert_intestazione.Click
        Try
            ' Switch to page layout mode
            _textControl.ViewMode = TXTextControl.ViewMode.PageLayout

            ' Show text frame border lines
            _textControl.TextFrameMarkerLines = True

            ' get first section object
            Dim section As TXTextControl.Section = _textControl.Sections.GetItem()

            ' make sure that the section object is valid
            If (section IsNot Nothing) Then
                ' get first header
                Dim headerFooter As TXTextControl.HeaderFooter
                ' GetItem returns Nothing when the section has no header yet. Add only reports
                ' success as a Boolean, so the new header is fetched again with GetItem before it
                ' is activated.
                headerFooter = section.HeadersAndFooters.GetItem(TXTextControl.HeaderFooterType.Header)

                If (headerFooter IsNot Nothing) Then
                    ' header is available
                    ' activate for editing
                    headerFooter.Activate()
                Else
                    ' header isn't available
                    ' -> create new one
                    If (section.HeadersAndFooters.Add(TXTextControl.HeaderFooterType.Header)) Then
                        ' get new created object
                        headerFooter = section.HeadersAndFooters.GetItem(TXTextControl.HeaderFooterType.Header)

                        If (headerFooter IsNot Nothing) Then
                            ' activate for editing
                            headerFooter.Activate()
                        End If
                    End If
                End If
            End If

            ' put focus onto TXTextControl
            _textControl.Focus()

            ' DocumentDirty is set whenever no exception occurs. This includes when the header
            ' already existed and when Add returned False and nothing was activated.
            _fileHandler.DocumentDirty = True

        Catch ex As Exception
            ' show exception message        
            MessageBox.Show(ex.Message, Me.ProductName)
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of the header handler, using HeaderFooterType.Footer. A change to one of the two
    ''' usually belongs in both.
    ''' </summary>
    Private Sub mnuInsert_piepagina_Click(sender As Object, e As EventArgs) _
            Handles mnuInsert_piepagina.Click
        Try
            ' Switch to page layout mode
            _textControl.ViewMode = TXTextControl.ViewMode.PageLayout

            ' Show text frame border lines
            _textControl.TextFrameMarkerLines = True

            ' get first section object
            Dim section As TXTextControl.Section = _textControl.Sections.GetItem()

            ' make sure that the section object is valid
            If (section IsNot Nothing) Then
                ' get first footer
                Dim headerFooter As TXTextControl.HeaderFooter
                headerFooter = section.HeadersAndFooters.GetItem(TXTextControl.HeaderFooterType.Footer)

                If (headerFooter IsNot Nothing) Then
                    ' Footer is available
                    ' activate for editing
                    headerFooter.Activate()
                Else
                    ' footer isn't available
                    ' -> create new one
                    If (section.HeadersAndFooters.Add(TXTextControl.HeaderFooterType.Footer)) Then
                        ' get new created object
                        headerFooter = section.HeadersAndFooters.GetItem(TXTextControl.HeaderFooterType.Footer)

                        If (headerFooter IsNot Nothing) Then
                            ' activate for editing
                            headerFooter.Activate()
                        End If
                    End If
                End If
            End If

            ' put focus onto TXTextControl
            _textControl.Focus()

            ' As with the header, the document is marked dirty even if the footer already existed
            ' or could not be created.
            _fileHandler.DocumentDirty = True

        Catch ex As Exception
            ' show exception message        
            MessageBox.Show(ex.Message, Me.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' twipsPerPixel converts screen pixels to twips. An inch is 1440 twips, so at 96 DPI this is
    ''' 1440 / 96 = 15 and at 144 DPI it is 10. CInt rounds values such as 1440 / 110 ≈ 13.09 down
    ''' to 13. Code point 12 is the form feed character, which is what the selection text is set to
    ''' for the break. The scroll target keeps the current horizontal position. It moves up from the
    ''' input position by the section's top page margin times twipsPerPixel, so the page that now
    ''' starts at the break is shown from its top margin.
    ''' </summary>
    Private Sub mnuInsert_pgBrk_Click(sender As Object, e As EventArgs) _
            Handles pageBreakToolStripMenuItem.Click

        ' twips per pixel
        Dim twipsPerPixel As Int32
        Using g As System.Drawing.Graphics = _textControl.CreateGraphics()
            twipsPerPixel = CInt(1440.0F / g.DpiX)
        End Using

        ' insert page break
        _textControl.Selection.Text = Char.ConvertFromUtf32(12)

        ' scroll to the input position
        _textControl.ScrollLocation = New Point(_textControl.ScrollLocation.X, CInt(_textControl.InputPosition.Location.Y - _textControl.Selection.SectionFormat.PageMargins.Top * twipsPerPixel))

    End Sub

    '
    ' Inserisci -> Casella di testo
    '
    Private Sub mnuInsert_casellatesto_Click(sender As Object, e As EventArgs) _
            Handles mnuInsert_casellatesto.Click

        InserisciTextFrame()

    End Sub

    '
    ' Barra del menu formato
    '
    Private Sub mnuFormat_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuFormat.DropDownOpening

        ' Picture formatting is offered only while Images.GetItem() finds an image.
        mnuFormat_Image.Enabled = _textControl.Images.GetItem() IsNot Nothing

    End Sub

    '
    ' FORMAT -> Character...
    '
    Private Sub mnuFormat_Character_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_Character.Click

        ' Show font dialog
        If _textControl.FontDialog() = System.Windows.Forms.DialogResult.OK Then
            ' DocumentDirty is set only when the dialog returns OK, and a cancelled dialog leaves
            ' the flag as it was. The same rule applies to the other format dialogs below.
            _fileHandler.DocumentDirty = True
        End If

    End Sub

    '
    ' FORMAT -> Paragrafo...
    '
    Private Sub mnuFormat_Paragraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_Paragraph.Click

        If _textControl.ParagraphFormatDialog() = System.Windows.Forms.DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If

    End Sub

    '
    ' FORMAT -> Tabs...
    '
    Private Sub mnuFormat_Tabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_Tabs.Click

        ' show tab dialog 
        If _textControl.TabDialog() = System.Windows.Forms.DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If

    End Sub

    '
    ' FORMAT -> Styles
    '
    Private Sub mnuFormat_Styles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_Styles.Click

        ' show formatting styles dialog
        If _textControl.FormattingStylesDialog() = System.Windows.Forms.DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If

    End Sub

    '
    ' FORMAT -> Headers and Footers...
    '
    Private Sub mnuFormat_HeadersFooters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' This handler and the Top-Bottom one open the same section format dialog with the same
        ' argument. Any exception from the dialog is shown, not rethrown.
        Try

            ' Section format dialog successfully executed?
            If _textControl.SectionFormatDialog(1) = System.Windows.Forms.DialogResult.OK Then
                _fileHandler.DocumentDirty = True
            End If

        Catch ex As Exception

            ' show error message
            MessageBox.Show(ex.Message, Me.ProductName)

        End Try

    End Sub

    '
    ' FORMAT -> Picture...
    '
    Private Sub mnuFormat_Image_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_Image.Click

        ' format selected image
        If _textControl.ImageAttributesDialog() = System.Windows.Forms.DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If

    End Sub

    '
    ' FORMAT -> Top-Bottom...
    '
    Private Sub mnuFormat_TopBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_TopBottom.Click

        Try

            ' Section format dialog successfully executed?
            If _textControl.SectionFormatDialog(1) = System.Windows.Forms.DialogResult.OK Then
                _fileHandler.DocumentDirty = True
            End If

        Catch ex As Exception

            ' show error message
            MessageBox.Show(ex.Message, Me.ProductName)

        End Try
    End Sub

    '
    ' FORMAT -> Properta Text Frame (T.T.F)..
    '
    Private Sub mnuFormat_DocumentTargetMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ModificaProprietaTextFrame()

    End Sub

    '
    ' FORMAT -> Text color...
    '
    Private Sub mnuFormat_TextColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_TextColor.Click

        ' A fresh dialog is created on every click, so custom colours carry over between clicks
        ' only through _customColors.
        ColorDialog1 = New ColorDialog()

        ' Windows colour dialogs hold 16 custom colour slots, so the current colour is only added
        ' while fewer than 16 are stored. After that the list stops growing and the current colour
        ' is no longer appended. Duplicates are not filtered, so opening the dialog repeatedly on
        ' the same colour fills several slots with it. The list is shared by the text, text
        ' background and document background dialogs.
        If (_customColors.Count < 16) Then
            _customColors.Add(ColorToBGR(_textControl.Selection.ForeColor))
        End If

        ' CustomColors reads each integer laid out as 0x00BBGGRR, with blue in the high byte and
        ' red in the low one. Pure red (255, 0, 0) is therefore 0x000000FF, not the Color.ToArgb
        ' value.
        ColorDialog1.CustomColors = _customColors.ToArray()
        ColorDialog1.Color = _textControl.Selection.ForeColor

        ' show Color Dialog
        If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ' set as foreground color
            _textControl.Selection.ForeColor = ColorDialog1.Color
        End If

    End Sub

    '
    ' FORMAT -> Textbackground color...
    '
    Private Sub mnuFormat_TextbackgroundColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_TextbackgroundColor.Click

        ColorDialog1 = New ColorDialog()

        If (_customColors.Count < 16) Then
            _customColors.Add(ColorToBGR(_textControl.Selection.TextBackColor))
        End If

        ColorDialog1.CustomColors = _customColors.ToArray()
        ColorDialog1.Color = _textControl.Selection.TextBackColor

        ' show Color Dialog
        If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ' set as text background color
            _textControl.Selection.TextBackColor = ColorDialog1.Color
        End If

    End Sub

    '
    ' FORMAT -> Document background color...
    '
    Private Sub mnuFormat_DocumentBackgroundColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_DocumentBackgroundColor.Click

        ColorDialog1 = New ColorDialog()

        If (_customColors.Count < 16) Then
            _customColors.Add(ColorToBGR(_textControl.BackColor))
        End If

        ColorDialog1.CustomColors = _customColors.ToArray()
        ColorDialog1.Color = _textControl.BackColor

        ' show Color Dialog
        If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ' set as document background color
            _textControl.BackColor = ColorDialog1.Color
        End If

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Dropdown Opening
    '
    Private Sub mnuFormat_BulletsAndNumbering_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) _
            Handles mnuFormat_BulletsAndNumbering.DropDownOpening

        ' List levels are kept between 1 and 10. Raising is offered only below level 10 and
        ' lowering only above level 1, and both need the selection to be in a list.
        mnuFormat_BulletsAndNumbering_IncreaseLevel.Enabled = _
            _textControl.Selection.ListFormat.Type <> TXTextControl.ListType.None _
            AndAlso _textControl.Selection.ListFormat.Level < 10

        mnuFormat_BulletsAndNumbering_DecreaseLevel.Enabled = _
            _textControl.Selection.ListFormat.Type <> TXTextControl.ListType.None _
            AndAlso _textControl.Selection.ListFormat.Level > 1

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Attributes...
    '
    Private Sub mnuFormat_BulletsAndNumbering_Attributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_Attributes.Click

        ' show list format dialog
        If _textControl.ListFormatDialog() = System.Windows.Forms.DialogResult.OK Then
            _fileHandler.DocumentDirty = True
        End If

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Increase Level
    '
    Private Sub mnuFormat_BulletsAndNumbering_IncreaseLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_IncreaseLevel.Click

        ' Level and indent move together, one HangingIndent per level. With a hanging indent of
        ' 360, a paragraph at LeftIndent 360 moves to 720 on level 2. Changing one without the
        ' other leaves the indentation out of step with the level.
        _textControl.Selection.ListFormat.Level += 1
        _textControl.Selection.ListFormat.LeftIndent += _textControl.Selection.ListFormat.HangingIndent

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Decrease Level
    '
    Private Sub mnuFormat_BulletsAndNumbering_DecreaseLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_DecreaseLevel.Click

        ' Repeats the lower bound of the menu enable rule, so the level never drops below 1 and
        ' the indent is not reduced for a paragraph already at level 1.
        If _textControl.Selection.ListFormat.Level >= 2 Then
            _textControl.Selection.ListFormat.Level -= 1
            _textControl.Selection.ListFormat.LeftIndent -= _textControl.Selection.ListFormat.HangingIndent
        End If

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Arabic numbers
    '
    Private Sub mnuFormat_BulletsAndNumbering_ArabicNumbers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_ArabicNumbers.Click

        ' Each numbering item sets Type as well as NumberFormat, so it also converts bulleted
        ' paragraphs and paragraphs not yet in a list.
        _textControl.Selection.ListFormat.Type = TXTextControl.ListType.Numbered
        _textControl.Selection.ListFormat.NumberFormat = TXTextControl.NumberFormat.ArabicNumbers

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Capital letters
    '
    Private Sub mnuFormat_BulletsAndNumbering_CapitalLetters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_CapitalLetters.Click

        _textControl.Selection.ListFormat.Type = TXTextControl.ListType.Numbered
        _textControl.Selection.ListFormat.NumberFormat = TXTextControl.NumberFormat.CapitalLetters

    End Sub

    '
    ' FORMAT -> bullets and numbering -> Letters
    '
    Private Sub mnuFormat_BulletsAndNumbering_Letters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_Letters.Click

        _textControl.Selection.ListFormat.Type = TXTextControl.ListType.Numbered
        _textControl.Selection.ListFormat.NumberFormat = TXTextControl.NumberFormat.Letters

    End Sub

    '
    ' FORMAT -> Bullets and Numbering -> Roman Numbers
    '
    Private Sub mnuFormat_BulletsAndNumbering_RomanNumbers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_RomanNumbers.Click

        _textControl.Selection.ListFormat.Type = TXTextControl.ListType.Numbered
        _textControl.Selection.ListFormat.NumberFormat = TXTextControl.NumberFormat.RomanNumbers

    End Sub

    '
    ' FORMAT -> bullets and numbering -> Small Roman Numbers
    '
    Private Sub mnuFormat_BulletsAndNumbering_SmallRomanNumbers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_SmallRomanNumbers.Click

        _textControl.Selection.ListFormat.Type = TXTextControl.ListType.Numbered
        _textControl.Selection.ListFormat.NumberFormat = TXTextControl.NumberFormat.SmallRomanNumbers

    End Sub

    '
    ' FORMAT -> bullets and numbering -> Bullets
    '
    Private Sub mnuFormat_BulletsAndNumbering_Bullets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuFormat_BulletsAndNumbering_Bullets.Click

        ' Only the list type changes, and the NumberFormat chosen earlier stays on the paragraph.
        _textControl.Selection.ListFormat.Type = TXTextControl.ListType.Bulleted

    End Sub

    ' 
    ' Gestione del menu Tabella
    '
    Private Sub mnuTable_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuTable.DropDownOpening

        ' Get selected table
        Dim table As TXTextControl.Table
        ' Tables.GetItem() returns the table at the input position, or Nothing when there is none.
        ' Every table item enabled below depends on this result.
        table = _textControl.Tables.GetItem()

        ' Table properties are only available if the 
        ' table object is valid
        mnuTable_Properties.Enabled = table IsNot Nothing

        ' Bind the GridLines property of TextControl to the
        ' Checked state of the GridLines menu
        mnuTable_GridLines.Checked = _textControl.Tables.GridLines

        If (table IsNot Nothing) Then

            ' Item delete enabled
            mnuTable_Delete.Enabled = True

            ' Item split enabled
            mnuTable_Split.Enabled = table.CanSplit

            ' Menu merge/split cells enabled
            mnuTable_Merge_Cells.Enabled = table.CanMergeCells
            mnuTable_Split_Cells.Enabled = table.CanSplitCells

            ' Item select enabled
            mnuTable_Select.Enabled = True

        Else
            ' Without a table every dependent table action is disabled.
            mnuTable_Split.Enabled = False
            mnuTable_Delete.Enabled = False
            mnuTable_Merge_Cells.Enabled = False
            mnuTable_Split_Cells.Enabled = False
            mnuTable_Select.Enabled = False

        End If
    End Sub

    '
    ' Gestione del menu Tabella -> inserisci tabella
    '
    Private Sub mnuTable_Insert_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Insert.DropDownOpening

        ' Insert table enabled?
        mnuTable_Insert_Table.Enabled = _textControl.Tables.CanAdd

        ' Get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' Left and right column items share one CanAdd value, and so do the above and below row
        ' items, so each pair is always enabled together.
        If (table Is Nothing) Then

            ' disable menu items
            mnuTable_Insert_ColumnToTheLeft.Enabled = False
            mnuTable_Insert_ColumnToTheRight.Enabled = False
            mnuTable_Insert_RowAbove.Enabled = False
            mnuTable_Insert_RowBelow.Enabled = False
        Else

            ' enable or disable the menu items
            mnuTable_Insert_ColumnToTheLeft.Enabled = table.Columns.CanAdd
            mnuTable_Insert_ColumnToTheRight.Enabled = table.Columns.CanAdd
            mnuTable_Insert_RowAbove.Enabled = table.Rows.CanAdd
            mnuTable_Insert_RowBelow.Enabled = table.Rows.CanAdd
        End If

    End Sub

    '
    ' Gestione del menu Tabella -> inserisci tabella -> Tabella
    '
    Private Sub mnuTable_Insert_Table_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Insert_Table.Click

        InsertTable()

    End Sub

    '
    ' Gestione del menu Tabella -> inserisci tabella -> Colonna a sinistra
    '
    Private Sub mnuTable_Insert_ColumnToTheLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Insert_ColumnToTheLeft.Click

        ' get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' add columns
        table.Columns.Add(TXTextControl.TableAddPosition.Before)

    End Sub

    '
    ' Gestione del menu Tabella -> inserisci tabella -> Colonna a destra
    '
    Private Sub mnuTable_Insert_ColumnToTheRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Insert_ColumnToTheRight.Click

        ' get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' add columns
        table.Columns.Add(TXTextControl.TableAddPosition.After)

    End Sub

    '
    ' Gestione del menu Tabella -> inserisci tabella -> Riga sopra
    '
    Private Sub mnuTable_Insert_RowAbove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Insert_RowAbove.Click

        ' get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' add rows
        table.Rows.Add(TXTextControl.TableAddPosition.Before, 1)

    End Sub

    '
    ' Gestione del menu Tabella -> inserisci tabella -> Riga sotto
    '
    Private Sub mnuTable_Insert_RowBelow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Insert_RowBelow.Click

        ' get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' add rows
        table.Rows.Add(TXTextControl.TableAddPosition.After, 1)

    End Sub

    '
    ' Gestione del menu Tabella -> cancella
    '
    Private Sub mnuTable_Delete_Popup(ByVal sender As Object, ByVal e As EventArgs) _
            Handles mnuTable_Delete.DropDownOpening

        ' get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' The click handlers for these items call GetItem() without a Nothing check. They rely on
        ' this state being refreshed each time the dropdown opens.
        If (table Is Nothing) Then

            ' disable menu items
            mnuTable_Delete_Table.Enabled = False
            mnuTable_Delete_Column.Enabled = False
            mnuTable_Delete_Rows.Enabled = False
            mnuTable_Delete_Cells.Enabled = False

        Else

            ' enable or disable the menu items
            mnuTable_Delete_Table.Enabled = table.Columns.CanRemove
            mnuTable_Delete_Column.Enabled = table.Columns.CanRemove
            mnuTable_Delete_Rows.Enabled = table.Rows.CanRemove
            mnuTable_Delete_Cells.Enabled = table.Cells.CanRemove

            mnuTable_Delete_Cells_entireColumn.Enabled = table.Columns.CanRemove
            mnuTable_Delete_Cells_entireRow.Enabled = table.Rows.CanRemove

        End If

    End Sub


    Private Sub mnuTable_Delete_Table_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Delete_Table.Click

        ' Remove the table
        _textControl.Tables.Remove()

    End Sub

    ''' <summary>
    ''' Reached through the menu only while the item is enabled, which needs a table at the input
    ''' position with removable columns.
    ''' </summary>
    Private Sub mnuTable_Delete_Column_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Delete_Column.Click

        ' Remove columns
        _textControl.Tables.GetItem().Columns.Remove()

    End Sub

    Private Sub mnuTable_Delete_Rows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Delete_Rows.Click

        ' Remove rows
        _textControl.Tables.GetItem().Rows.Remove()

    End Sub

    Private Sub mnuTable_Delete_Cells_shiftLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTable_Delete_Cells_shiftLeft.Click

        ' Remove cell
        _textControl.Tables.GetItem().Cells.Remove()

    End Sub

    Private Sub mnuTable_Delete_Cells_entireRow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTable_Delete_Cells_entireRow.Click

        ' Remove entire row
        _textControl.Tables.GetItem().Rows.Remove()

    End Sub

    Private Sub mnuTable_Delete_Cells_entireColumn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTable_Delete_Cells_entireColumn.Click

        ' Remove entire column
        _textControl.Tables.GetItem().Columns.Remove()
    End Sub

    Private Sub mnuTable_Merge_Cells_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Merge_Cells.Click

        ' Merge cells
        _textControl.Tables.GetItem().MergeCells()

    End Sub

    Private Sub mnuTable_Split_Cells_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Split_Cells.Click

        ' split cells
        _textControl.Tables.GetItem().SplitCells()

    End Sub

    '
    ' Gestione del menu Tabella -> split di tabella
    '
    Private Sub mnuTable_Split_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) _
            Handles mnuTable_Split.DropDownOpening

        ' get selected table
        Dim table As TXTextControl.Table = _textControl.Tables.GetItem()

        ' The split items are enabled whenever a table is present, without consulting CanSplit.
        ' The Split menu itself is gated by CanSplit when the Table menu opens.
        If (table Is Nothing) Then

            ' disable menu items
            mnuTable_Split_Above.Enabled = False
            mnuTable_Split_Below.Enabled = False

        Else

            ' enable or disable the menu items
            mnuTable_Split_Above.Enabled = True
            mnuTable_Split_Below.Enabled = True

        End If

    End Sub

    '
    ' Gestione del menu Tabella -> split di tabella -> Sopra
    '
    Private Sub mnuTable_Split_Above_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles mnuTable_Split_Above.Click

        ' select the table object at the input position 
        ' and split at the input position
        _textControl.Tables.GetItem().Split(TXTextControl.TableAddPosition.Before)

    End Sub

    '
    ' Gestione del menu Tabella -> split di tabella -> Sotto
    '
    Private Sub mnuTable_Split_Below_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles mnuTable_Split_Below.Click

        ' select the table object at the input position 
        ' and split at the input position
        _textControl.Tables.GetItem().Split(TXTextControl.TableAddPosition.After)

    End Sub

    '
    ' Gestione del menu Tabella -> seleziona
    '
    Private Sub mnuTable_Select_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Select.DropDownOpening

        ' declare table objects
        Dim table As TXTextControl.Table = Nothing
        ' All three start as Nothing, so with no table every select item is disabled.
        Dim row As TXTextControl.TableRow = Nothing
        Dim cell As TXTextControl.TableCell = Nothing
        Dim column As TXTextControl.TableColumn = Nothing

        ' get selected table
        table = _textControl.Tables.GetItem()

        ' get selected row
        If (table IsNot Nothing) Then
            row = table.Rows.GetItem()
            cell = table.Cells.GetItem()
            column = table.Columns.GetItem()
        End If

        ' enable the menu entries
        mnuTable_Select_Table.Enabled = (table IsNot Nothing)
        mnuTable_Select_Row.Enabled = (row IsNot Nothing)
        mnuTable_Select_Cell.Enabled = (cell IsNot Nothing)
        mnuTable_Select_Column.Enabled = (column IsNot Nothing)

    End Sub

    '
    ' Gestione del menu Tabella -> seleziona -> Seleziona tabella
    '
    Private Sub mnuTable_Select_Table_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Select_Table.Click

        ' select table
        _textControl.Tables.GetItem().Select()

    End Sub

    '
    ' Gestione del menu Tabella -> seleziona -> Seleziona riga
    '
    Private Sub mnuTable_Select_Row_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Select_Row.Click

        ' select row
        _textControl.Tables.GetItem() _
            .Rows.GetItem().Select()

    End Sub

    Private Sub mnuTable_Select_Column_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTable_Select_Column.Click

        ' select column
        _textControl.Tables.GetItem().Columns.GetItem().Select()

    End Sub

    '
    ' Gestione del menu Tabella -> seleziona -> Seleziona cella
    '
    Private Sub mnuTable_Select_Cell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Select_Cell.Click

        ' select cell
        _textControl.Tables.GetItem() _
            .Cells.GetItem().Select()

    End Sub

    '
    ' Gestione del menu Tabella -> Griglia
    '
    Private Sub mnuTable_GridLines_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_GridLines.Click

        _textControl.Tables.GridLines = Not _textControl.Tables.GridLines

    End Sub

    '
    ' Gestione del menu Tabella -> proprieta
    '
    Private Sub mnuTable_Properties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuTable_Properties.Click

        ' show table format dialog
        _textControl.TableFormatDialog()

    End Sub

#Region "New File"

    '
    ' Nuovo file
    '
    Public Sub FileNew()

        If _fileHandler.DocumentDirty Then

            ' Manual prompt
            Select Case MessageBox.Show(Lingue.TradGlob.Traduci("Salvare i cambiamenti a ", striLingua, "TabMsg") &
                            _fileHandler.DocumentTitle & "?", Lingue.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNoCancel)
                Case System.Windows.Forms.DialogResult.Cancel
                    Exit Sub
                Case System.Windows.Forms.DialogResult.Yes
                    ' An empty DocumentFileName after FileSave is taken to mean the document was
                    ' not saved. The method then stops without resetting the contents.
                    _fileHandler.FileSave()

                    ' Exit operation if the user didn't save the document
                    If _fileHandler.DocumentFileName = "" Then Exit Sub
                Case System.Windows.Forms.DialogResult.No
                    ' nothing to do
            End Select

        End If

        ' The name is cleared before ResetContents so the title built below describes an untitled
        ' document. DocumentDirty is set to False only after the reset, so the empty document
        ' starts unmodified.
        _fileHandler.DocumentFileName = ""

        ' reset TextControl
        _textControl.ResetContents()

        ' Update document title
        Me.Text = Me.ProductName & " - " & _fileHandler.DocumentTitle

        ' No document changes
        _fileHandler.DocumentDirty = False

    End Sub

    ''' <summary>
    ''' The dirty prompt is the only check done here. The window title and DocumentDirty are left to
    ''' _fileHandler.FileOpen, unlike FileNew, which sets both itself.
    ''' </summary>
    Public Sub FileOpen()

        ' if the current document has been modified, 
        ' inform the user.
        If (_fileHandler.DocumentDirty) Then

            ' Manual prompt
            Select Case MessageBox.Show(Lingue.TradGlob.Traduci("Salvare i cambiamenti a ", striLingua, "TabMsg") &
                            _fileHandler.DocumentTitle & "?", Lingue.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.YesNoCancel)
                Case System.Windows.Forms.DialogResult.Yes
                    ' Same rule as in FileNew: an empty DocumentFileName after saving stops the
                    ' open, and the current text is kept.
                    _fileHandler.FileSave()

                    ' Exit operation if the user didn't save the document
                    If _fileHandler.DocumentFileName = "" Then Exit Sub
                Case System.Windows.Forms.DialogResult.Cancel
                    Exit Sub
                Case System.Windows.Forms.DialogResult.No
                    ' nothing to do
            End Select

        End If

        ' reset file name
        _fileHandler.DocumentFileName = ""

        ' load new file
        _fileHandler.FileOpen()

    End Sub

    Public Sub FileSave()

        ' Save errors are shown with a translated caption and an error icon, and the exception is
        ' not rethrown.
        Try

            ' Save to current file
            _fileHandler.FileSave()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Lingue.TradGlob.Traduci("Errore durante il salvataggio", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub FileSaveAs()

        Try

            ' Save as ...
            _fileHandler.FileSaveAs()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Lingue.TradGlob.Traduci("Errore durante il salvataggio", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    '
    ' Stampa
    '
    Public Sub Print()

        ' The document title is passed as the name of the print job.
        _textControl.Print(_fileHandler.DocumentTitle)

    End Sub

    '
    ' Anteprima di stampa
    '
    Public Sub PrintPreview()

        _textControl.PrintPreview(_fileHandler.DocumentTitle)

    End Sub

    ''' <summary>
    ''' Counts only the pages whose section number matches the section at the input position, not
    ''' the whole document. With five pages where section 2 covers pages 3 to 5 and the cursor is in
    ''' section 2, the result is 3. GetPages() is indexed here from 1 to Pages. Any exception ends
    ''' the loop silently and returns the count reached so far, so a result of 0 can also mean a
    ''' failure on the first page.
    ''' </summary>
    Public Function GetNumberOfPages() As Integer
        Dim ret As Integer = 0
        Try
            For intPage As Integer = 1 To _textControl.Pages
                If _textControl.GetPages()(intPage).Section = _textControl.Sections.GetItem().Number Then
                    ret = ret + 1
                End If

            Next
        Catch
        End Try
        Return ret
    End Function

    Public Sub UpdateSaveStatus()
        ' Save is only enabled while the document has unsaved changes.
        _toolStrip.Items.Item("toolStripSave").Enabled = _fileHandler.DocumentDirty
        mnuFile.DropDownItems(3).Enabled = _fileHandler.DocumentDirty
    End Sub

    ''' <summary>
    ''' CanCopy also drives Cut and Delete, since all three act on a selection.
    ''' </summary>
    Public Sub EnableToolbarButtons()
        _toolStrip.Items.Item("toolStripCut").Enabled = CanCopy
        _toolStrip.Items.Item("toolStripCopy").Enabled = CanCopy
        _toolStrip.Items.Item("toolStripPaste").Enabled = CanPaste
        _toolStrip.Items.Item("toolStripDelete").Enabled = CanCopy
        _toolStrip.Items.Item("toolStripUndo").Enabled = CanUndo
        _toolStrip.Items.Item("toolStripRedo").Enabled = CanRedo
    End Sub


#End Region

#Region "Toolbar"

    '
    ' Nuovo file
    '
    Private Sub toolStripNewFile_Click(sender As Object, e As EventArgs) Handles toolStripNewFile.Click

        ' create a new document
        FileNew()

    End Sub

    '
    ' Apri
    '
    Private Sub toolStripOpenFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripOpenFile.Click

        ' load a new document into the application
        FileOpen()

    End Sub

    '
    ' Salva
    '
    Private Sub toolStripSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripSave.Click

        ' save the document
        FileSave()

    End Sub

    '
    ' Stampa
    '
    Private Sub toolStripPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripPrint.Click

        ' Start printing
        Print()

    End Sub

    '
    ' Anteprima di stampa
    '
    Private Sub toolStripPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripPrintPreview.Click

        ' Show print preview
        PrintPreview()

    End Sub

    '
    ' Crea PDF
    '
    Private Sub toolStripCreaPDF_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripCreaPDF.Click

        CreaPDF()

    End Sub


    '
    ' Taglia
    '
    Private Sub toolStripCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripCut.Click

        ' Cut selected text
        _textControl.Cut()

    End Sub

    '
    ' Copia
    '
    Private Sub toolStripCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripCopy.Click

        ' Copy selected text
        _textControl.Copy()

    End Sub

    '
    ' Incolla
    '
    Private Sub toolStripPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripPaste.Click

        ' Paste the text contained in the clipboard 
        ' to the current input position.
        _textControl.Paste()

    End Sub

    '
    ' Cancella
    '
    Private Sub toolStripDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripDelete.Click

        ' Delete selected text
        _textControl.Clear()

    End Sub

    '
    ' Annulla
    '
    Private Sub toolStripUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripUndo.Click

        _textControl.Undo()

    End Sub

    '
    ' Ripeti
    '
    Private Sub toolStripRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripRedo.Click

        ' Redo previous action
        _textControl.Redo()

    End Sub

    '
    ' Trova
    '
    Private Sub toolStripFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles toolStripFind.Click

        ' Display find dialog
        _textControl.Find()

    End Sub

#End Region

#Region "Bottoni Barra inferiore"

    '
    ' Uscita
    '
    Private Sub btnUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles btnUscita.Click

        Me.Close()
        MyBase.Dispose()
    End Sub

    '
    ' inserisce una nuova tabella nel documento attivo
    '
    Private Sub btnTabella_Click(sender As Object, e As EventArgs) Handles btnTabella.Click

        InsertTable()

    End Sub

    '
    ' Gestione pulsante inserisci file
    '
    Private Sub BtnInsFile_Click(sender As Object, e As EventArgs) Handles BtnInsFile.Click
        ' Same call and error handling as the Insert > File menu item.
        Try

            ' inerisce un file alla posizione del cursore
            _fileHandler.Insert()

        Catch ex As Exception

            ' report any errors
            MessageBox.Show(ex.Message, Me.ProductName)

        End Try
    End Sub

#End Region

End Class
