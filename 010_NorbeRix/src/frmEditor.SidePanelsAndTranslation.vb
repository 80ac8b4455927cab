' Holds the editor form's side-panel logic, picture preparation, PDF export and interface
' translation, all working on the shared `_textControl` and on the file in `OpenFile`. Pictures
' pass through `ElaboraImmagine`: metafiles are rasterised on white, other formats are loaded and
' turned upright, and then everything is stretched to the requested size. The Pregeo panel saves
' the report as plain text and keeps reusable text blocks as `.brt` files under
' `ThpResDir\Relazioni`; listing, selecting, adding, editing and deleting a block all reload the
' list from disk. The boundary-report panel pastes placeholder fields and saves the document as
' RTF, while the index panel builds a tree from `IndiceDoc` and scrolls the editor to the clicked
' paragraph. The translation routines walk controls, tool strips and context menus recursively.
Imports TXTextControl
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing.Drawing2D
Imports Language
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class frmEditor
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form "

    'Richiesta da Progettazione Windows Form

#End Region

#Region " Codice utilizzato per la gestione della linguas "

#End Region

#Region "Proprietà"
#End Region

#Region "Procedure"
    ''' <summary>
    ''' Counts the lines of `OpenFile` by reading it once to the end with the system default
    ''' encoding, and returns the count through the ByRef argument.
    ''' </summary>
    Private Sub CalcolaRigheTot(ByRef RigheTot As Integer)

        'Righe totali
        RigheTot = 0
        Using sr As New StreamReader(OpenFile, System.Text.Encoding.Default)
            ' A final line terminator does not add an empty line: both "a CRLF b" and "a CRLF b
            ' CRLF" give 2, because `ReadLine` consumes the terminator and `EndOfStream` is then
            ' True.
            While sr.EndOfStream = False
                sr.ReadLine()
                RigheTot = RigheTot + 1
            End While

            sr.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Converts a picture file into a `TXTextControl.Image` of exactly `Base` x `Altezza` pixels.
    ''' It returns False and leaves `MyImage` untouched if the metafile cannot be drawn or the
    ''' resize fails.
    ''' </summary>
    Private Function ElaboraImmagine(FileImg As String, Base As Short, Altezza As Short, ByRef MyImage As TXTextControl.Image) As Boolean

        'Dichiarazione variabili
        Dim ImmagineNoSfondo As System.Drawing.Image
        Dim MetaFileImg As Imaging.Metafile

        ' The test only looks at the last three letters in lower case, so "PIANTA.WMF" and "x.emf"
        ' both take the metafile branch.
        If FileImg.ToLower.EndsWith("wmf") = True Or FileImg.ToLower.EndsWith("emf") = True Then
            'Immagini wmf  non supportate dal control

            'Creazione oggetto metafile
            MetaFileImg = New System.Drawing.Imaging.Metafile(FileImg)

            'Redimensionamento
            'Calcolo Base e altezza dell'immagine
            Try
                Dim imageGraphic As Graphics
                ' The metafile is drawn onto a bitmap of its own size over a white background, so
                ' that the later resize always receives a raster image.
                ImmagineNoSfondo = New Bitmap(MetaFileImg.Width, MetaFileImg.Height)
                imageGraphic = Graphics.FromImage(ImmagineNoSfondo)
                imageGraphic.Clear(Color.White)
                imageGraphic.DrawImage(MetaFileImg, 0, 0, MetaFileImg.Width, MetaFileImg.Height)
            Catch ex As Exception
                Return False
            End Try

        Else

            'Leggo l'immagine jpg
            ImmagineNoSfondo = New Bitmap(FileImg)

            'Correggo rotazioni se necessario
            OrientateImage(ImmagineNoSfondo)
        End If

        'Ristringo l'immagine
        If RidimensionaImmagine(ImmagineNoSfondo, Base, Altezza) = True Then
            ' By now `ImmagineNoSfondo` refers to the resized copy, because `RidimensionaImmagine`
            ' replaced it through ByRef; that copy is released once it has been wrapped.
            MyImage = New TXTextControl.Image(ImmagineNoSfondo)
            ImmagineNoSfondo.Dispose()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Replaces `bmp` with a `Base` x `Altezza` copy on a white background. The original bitmap is
    ''' disposed, so the caller must not use any other reference to it afterwards. The target bitmap
    ''' is created before the `Try`, so a size the `Bitmap` constructor rejects raises to the caller
    ''' instead of returning False.
    ''' </summary>
    Private Function RidimensionaImmagine(ByRef bmp As System.Drawing.Image, Base As Short, Altezza As Short) As Boolean

        'Dichiarazione variabili
        Dim NewImage As Bitmap
        Dim recDestinazione As System.Drawing.Rectangle
        Dim recSorgente As System.Drawing.Rectangle
        Dim GrDestinazione As Graphics

        'Creo l'immagine di destinazione
        NewImage = New Bitmap(Base, Altezza)

        Try

            'Reperisco un oggetto grafico dall'immagine
            GrDestinazione = Graphics.FromImage(NewImage)

            'Sfondo della nuova immagine
            GrDestinazione.Clear(Color.White)

            'Ridimensionamento immagine
            With recSorgente
                .X = 0
                .Y = 0
                .Width = bmp.Width
                .Height = bmp.Height
            End With
            With recDestinazione
                .X = 0
                .Y = 0
                .Width = Base
                .Height = Altezza
            End With
            ' The whole source rectangle is mapped onto the whole target rectangle with no
            ' aspect-ratio correction: a 400x200 source drawn into 100x100 is shrunk 4 times
            ' horizontally and 2 times vertically.
            GrDestinazione.DrawImage(bmp, recDestinazione, recSorgente, GraphicsUnit.Pixel)

            'Rilascio la risorsa grafica
            GrDestinazione.Dispose()

            'Dispose bmp
            bmp.Dispose()

            'Restituisco l'immagine
            bmp = NewImage.Clone

        Catch ex As Exception
            ' On failure only the new bitmap is released and the method reports False.
            NewImage.Dispose()
            Return False
        End Try

        NewImage.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Asks for a target name and exports the current editor content as PDF. If the dialog is
    ''' cancelled, nothing is written; an export error is reported with the exception text instead
    ''' of propagating.
    ''' </summary>
    Private Sub CreaPDF()

        'Reperimento nome file
        Dim SaveFilePDF As New SaveFileDialog

        'Impostazione proprietà
        With SaveFilePDF
            .Filter = "File PDF (*.pdf)|*.pdf"
        End With

        'Reperimento nome file
        If SaveFilePDF.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        'Generazione PDF
        Try
            'Salvataggio PDF
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' `StreamType.AdobePDF` makes the control write the whole document in PDF format to
            ' the chosen path, replacing any file already there.
            _textControl.Save(SaveFilePDF.FileName, StreamType.AdobePDF)
            Windows.Forms.Cursor.Current = Cursors.Default

            MessageBox.Show(TradGlob.Traduci("PDF creato con successo", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub

    ''' <summary>
    ''' Turns an image upright in place according to its orientation property. It returns True only
    ''' when a rotation was applied; a missing property, any other value or any exception leaves the
    ''' image as it is and returns False.
    ''' </summary>
    Private Function OrientateImage(ByRef img As System.Drawing.Image) As Boolean

        Try
            ' Get the value of the orientation property.
            Dim propertyItems() As PropertyItem = img.PropertyItems
            ' Property id 274 is the orientation entry that the comment above refers to;
            ' `FirstOrDefault` yields Nothing when the image has no such entry.
            Dim xx As PropertyItem = propertyItems.FirstOrDefault(Function(x) x.Id = 274)

            ' Rotate the image to upright; 
            If xx IsNot Nothing Then
                ' Only the first two bytes of the value are read, in the machine's byte order. The
                ' values 3, 6 and 8 select a 180, 90 or 270 degree clockwise rotation
                ' respectively.
                Select Case BitConverter.ToInt16(xx.Value, 0)
                    Case 3
                        img.RotateFlip(RotateFlipType.Rotate180FlipNone)
                        Return True
                    Case 6
                        img.RotateFlip(RotateFlipType.Rotate90FlipNone)
                        Return True
                    Case 8
                        img.RotateFlip(RotateFlipType.Rotate270FlipNone)
                        Return True
                    Case Else
                        Return False
                End Select
            End If
            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "Eventi"
    ''' <summary>
    ''' Paints a 16-pixel title strip across the full panel width, with a one-pixel border and the
    ''' translated panel title drawn 3 pixels from the left.
    ''' </summary>
    Private Sub PanelPregeo_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelPregeo.Paint
        'Dichiaro l'oggetto rettangolo che definisce la testata
        Dim ret_PanelPregeo As Rectangle

        'Definizione delle misure del rettangolo
        With ret_PanelPregeo
            .Height = 16
            .Width = PanelPregeo.Width
            .X = 0
            .Y = 0
        End With

        'Coloro lo sfondo della testata
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(255, 49, 111, 21)), ret_PanelPregeo)

        'Coloro i bordi della testata
        Dim pnCornice As New Pen(SystemColors.ActiveBorder)
        pnCornice.Width = 1.0F
        e.Graphics.DrawRectangle(pnCornice, ret_PanelPregeo)

        'Scrivo nella testata
        e.Graphics.DrawString(TradGlob.Traduci("Relazione Tecnica per Pregeo", striLingua, "TabMsg"), New Font("Microsoft Sans Serif", 9, FontStyle.Regular), New SolidBrush(SystemColors.ControlLightLight), 3, 0)

        pnCornice.Dispose()
    End Sub

    ''' <summary>
    ''' An editor that is empty or holds only blanks saves nothing and leaves the form open.
    ''' </summary>
    Private Sub BtnConfRel_Click(sender As Object, e As System.EventArgs) Handles BtnConfRel.Click
        If _textControl.Text.Trim = "" Then Exit Sub

        ' Overwrites `OpenFile` with the trimmed plain text, with no formatting, in the system
        ' default encoding; `WriteLine` adds one trailing line break.
        Using sw As New StreamWriter(OpenFile, False, System.Text.Encoding.Default)
            sw.WriteLine(_textControl.Text.Trim)
        End Using

        ' The dirty flag is reset before `Close`, so it already reads False while the form is
        ' closing.
        _fileHandler.DocumentDirty = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Deletes the report file after a Yes confirmation and then closes the form. If the file is
    ''' already gone, the form stays open.
    ''' </summary>
    Private Sub BtnElimRel_Click(sender As Object, e As System.EventArgs) Handles BtnElimRel.Click
        If MessageBox.Show(TradGlob.Traduci("Eliminare la relazione tecnica per Pregeo?", striLingua, "TabMsg"),
                           TradGlob.Traduci("Elimina relazione", striLingua, "TabMsg"),
                           MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' The existence check keeps `File.Delete` away from a path with no file behind it and
        ' skips the closing steps.
        If File.Exists(OpenFile) = False Then Exit Sub

        'Cancello il file
        File.Delete(OpenFile)

        _fileHandler.DocumentDirty = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills `ListBlocchi` with the names of the `.brt` files in the blocks folder. If the folder
    ''' does not exist, the method returns before the list is cleared, so the previous entries stay.
    ''' </summary>
    Private Sub CaricaBlocchiRelazione()

        Dim DirBlocchi As String = ThpResDir & "\Relazioni"
        If Directory.Exists(DirBlocchi) = False Then
            Exit Sub
        End If

        Dim DirBlocchiInfo As New DirectoryInfo(DirBlocchi)
        Dim Files() As FileInfo = DirBlocchiInfo.GetFiles("*.brt")

        ListBlocchi.Items.Clear()
        ' With `Sorted` set, the names appear in alphabetical order whatever order `GetFiles`
        ' returns them in.
        ListBlocchi.Sorted = True

        For Each f As FileInfo In Files
            ListBlocchi.Items.Add(f.Name.Replace(".brt", ""))
        Next

        ' After `Clear` the selected index is -1, so selecting item 0 raises
        ' `SelectedIndexChanged`, which loads the first block's text into `TxtBlocco`.
        If ListBlocchi.Items.Count > 0 Then ListBlocchi.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Loads the selected block file into `TxtBlocco`, rejoining its lines with CRLF.
    ''' </summary>
    Private Sub ListBlocchi_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ListBlocchi.SelectedIndexChanged
        Dim FileBlocco As String = ThpResDir & "\Relazioni\" & ListBlocchi.Text & ".brt"

        If File.Exists(FileBlocco) = False Then Exit Sub

        Dim sr As New StreamReader(FileBlocco, System.Text.Encoding.Default)
        Dim Buff As String = ""
        While sr.EndOfStream = False
            Buff = Buff & sr.ReadLine & vbCrLf
        End While
        sr.Close()
        sr.Dispose()
        ' Removes the CRLF added after the last line. A file written by `WriteLine("A")` reads
        ' back as "A CRLF" and ends up as "A", so saving and loading keep the text unchanged.
        Buff = Buff.Substring(0, Buff.Length - 2)
        TxtBlocco.Text = Buff
    End Sub

    ''' <summary>
    ''' Inserts the block text at the caret by way of the clipboard. The clipboard is emptied before
    ''' and after, so whatever the user had copied is lost.
    ''' </summary>
    Private Sub BtnInsertBlocco_Click(sender As Object, e As System.EventArgs) Handles BtnInsertBlocco.Click
        If TxtBlocco.Text.Trim = "" Then Exit Sub

        'Svuoto gli appunti
        Clipboard.Clear()

        'Memorizzo il paragrafo da inserire
        Clipboard.SetText(TxtBlocco.Text.Trim)

        'Inserisco il testo nel campo testo
        _textControl.Focus()
        _textControl.Paste()

        'Ripulisco gli appunti
        Clipboard.Clear()

    End Sub

    ''' <summary>
    ''' Opens the add-block dialog pre-filled with the current block text and, unless it is
    ''' cancelled, saves the edited content under the given title. The list is reloaded in every
    ''' case, which resets the selection to the first block.
    ''' </summary>
    Private Sub AggiungiBloccoRel()
        Using FormAggBloccoRel As New FormBloccoRel
            FormAggBloccoRel.TxtContBloccoRel.Text = TxtBlocco.Text
            FormAggBloccoRel.ShowDialog()

            If FormAggBloccoRel.Annulla = False Then

                Dim NomeBlocco As String = FormAggBloccoRel.TxtTitolo.Text.Trim
                ' Characters not allowed in Windows file names, and the dot, become underscores;
                ' "Nota: a/b" becomes "Nota_ a_b". A title made only of such characters still
                ' passes the empty check below.
                NomeBlocco = NomeBlocco.Replace(":", "_").Replace("/", "_").Replace("\", "_").Replace(".", "_").Replace(";", "_").Replace("?", "_").Replace("*", "_").Replace("""", "_").Replace("<", "_").Replace(">", "_").Replace("|", "_")

                If NomeBlocco.Trim = "" Then
                    MessageBox.Show(TradGlob.Traduci("Inserire il titolo del blocco", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    ' An existing block with the same name is overwritten without asking.
                    Using sw As New StreamWriter(ThpResDir & "\Relazioni\" & NomeBlocco & ".brt", False, System.Text.Encoding.Default)
                        sw.WriteLine(FormAggBloccoRel.TxtContBloccoRel.Text)
                    End Using
                End If

            End If

            ' Reloading also refreshes `TxtBlocco` through the selection change on item 0.
            CaricaBlocchiRelazione()
        End Using
    End Sub

    Private Sub BtnAggBlocco_Click(sender As Object, e As System.EventArgs) Handles BtnAggBlocco.Click
        AggiungiBloccoRel()
    End Sub

    ''' <summary>
    ''' Deletes the selected block after a confirmation that shows its name. If the file is missing,
    ''' the list is not reloaded.
    ''' </summary>
    Private Sub EliminaBloccoRel()
        If MessageBox.Show(TradGlob.Traduci("Eliminare il blocco relazione", striLingua, "TabMsg") & vbCrLf & ListBlocchi.Text & " ?",
                           TradGlob.Traduci("Elimina blocco relazione", striLingua, "TabMsg"),
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' The path is rebuilt from the list text, which matches the file name because
        ' `CaricaBlocchiRelazione` only removed the extension.
        Dim FileBlocco As String = ThpResDir & "\Relazioni\" & ListBlocchi.Text & ".brt"
        If File.Exists(FileBlocco) = False Then Exit Sub

        'Elimino il file
        File.Delete(FileBlocco)

        'Ricarico i blocchi
        CaricaBlocchiRelazione()

    End Sub

    Private Sub BtnElimBlocco_Click(sender As Object, e As System.EventArgs) Handles BtnElimBlocco.Click
        EliminaBloccoRel()
    End Sub

    ''' <summary>
    ''' Overwrites the selected block's file with the current contents of `TxtBlocco`. It only works
    ''' on an existing file; new blocks go through `AggiungiBloccoRel`.
    ''' </summary>
    Private Sub ModificaBloccoRel()
        If MessageBox.Show(TradGlob.Traduci("Modificare il blocco relazione", striLingua, "TabMsg") & vbCrLf & ListBlocchi.Text & " ?",
                           TradGlob.Traduci("Modifica blocco relazione", striLingua, "TabMsg"),
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' If the file no longer exists, the method stops here: nothing is deleted, written or
        ' reloaded.
        Dim FileBlocco As String = ThpResDir & "\Relazioni\" & ListBlocchi.Text & ".brt"
        If File.Exists(FileBlocco) = False Then Exit Sub

        'Elimino il file
        File.Delete(FileBlocco)

        'Scrivo il file     
        Using sr As New StreamWriter(FileBlocco, False, System.Text.Encoding.Default)
            ' Writing with `WriteLine` adds the trailing CRLF that the list's selection handler
            ' strips again on load.
            sr.WriteLine(TxtBlocco.Text)
        End Using

        'Ricarico i blocchi
        CaricaBlocchiRelazione()

    End Sub

    Private Sub BtnModifBlocco_Click(sender As Object, e As System.EventArgs) Handles BtnModifBlocco.Click
        ModificaBloccoRel()
    End Sub

    ''' <summary>
    ''' Draws the same kind of title strip as the Pregeo panel, here with the boundary-report title.
    ''' </summary>
    Private Sub PanelConfini_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelConfini.Paint
        'Dichiaro l'oggetto rettangolo che definisce la testata
        Dim RetTxtID As Rectangle

        'Definizione delle misure del rettangolo
        With RetTxtID
            .Height = 16
            .Width = PanelConfini.Width
            .X = 0
            .Y = 0
        End With

        'Coloro lo sfondo della testata
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(255, 49, 111, 21)), RetTxtID)

        'Coloro i bordi della testata
        Dim pnCornice As New Pen(SystemColors.ActiveBorder)
        pnCornice.Width = 1.0F
        e.Graphics.DrawRectangle(pnCornice, RetTxtID)

        'Scrivo nella testata
        e.Graphics.DrawString(TradGlob.Traduci("Relazione di riconfinamanto", striLingua, "TabMsg"), New Font("Microsoft Sans Serif", 9, FontStyle.Regular), New SolidBrush(SystemColors.ControlLightLight), 3, 0)

        pnCornice.Dispose()
    End Sub

    ''' <summary>
    ''' Appends the placeholder fields that can be inserted into the boundary report. The list is
    ''' not cleared first, so each call adds another full set.
    ''' </summary>
    Private Sub CaricaCampiRelazione()
        ListaCampiRel.Items.Add("{calcolo_georef1}")
        ListaCampiRel.Items.Add("{mappa_georef1}")
        ListaCampiRel.Items.Add("{mappa_georef1_scala}")
        ListaCampiRel.Items.Add("{calcolo_georef2}")
        ListaCampiRel.Items.Add("{mappa_georef2}")
        ListaCampiRel.Items.Add("{mappa_georef2_scala}")
        ListaCampiRel.Items.Add("{tabella_appoggi}")
        ListaCampiRel.Items.Add("{libretto_misure}")
        ListaCampiRel.Items.Add("{libretto_misure_2/88}")
        ListaCampiRel.Items.Add("{rapporto_elab_libretto}")
        ListaCampiRel.Items.Add("{rapporto_elab_libretto_2/88}")
        ListaCampiRel.Items.Add("{schema_rilievo}")
        ListaCampiRel.Items.Add("{schema_rilievo_scala}")
        ListaCampiRel.Items.Add("{tabella_picchetti}")
        ListaCampiRel.Items.Add("{mappa_dxf_cxf}")
        ListaCampiRel.Items.Add("{verifica_tolleranze}")

        ' Selecting the first field raises the selection event, which shows that field's
        ' instructions in `LblInfoCampo`.
        ListaCampiRel.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Pastes the selected placeholder at the caret and colours it red, using the clipboard as for
    ''' text blocks.
    ''' </summary>
    Private Sub BtnInsertCampo_Click(sender As Object, e As System.EventArgs) Handles BtnInsertCampo.Click
        If ListaCampiRel.Text = "" Then Exit Sub

        'Svuoto gli appunti
        Clipboard.Clear()

        'Memorizzo il paragrafo da inserire
        Clipboard.SetText(ListaCampiRel.Text)

        'Inserisco il testo nel campo testo
        _textControl.Focus()
        _textControl.Paste()

        ' This relies on the caret being just after the pasted text. With the caret at 100,
        ' "{tabella_appoggi}" (17 characters) ends at 117, so the selection is set back to 100
        ' with length 17 and recoloured before it is collapsed.
        _textControl.Selection.Start = _textControl.Selection.Start - ListaCampiRel.Text.Length
        _textControl.Selection.Length = ListaCampiRel.Text.Length
        _textControl.Selection.ForeColor = Color.Red
        _textControl.Selection.Length = 0

        'Ripulisco gli appunti
        Clipboard.Clear()
    End Sub

    ''' <summary>
    ''' Saves the boundary report only if the editor is not blank and the user confirms, then closes
    ''' the form.
    ''' </summary>
    Private Sub BtnConfRelConfini_Click(sender As Object, e As System.EventArgs) Handles BtnConfRelConfini.Click

        If _textControl.Text.Trim = "" Then Exit Sub
        If MessageBox.Show(TradGlob.Traduci("Confermi le modifiche alla relazione tecnica ?", striLingua, "TabMsg"),
                           TradGlob.Traduci("Modifica relazione", striLingua, "TabMsg"),
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' Unlike the Pregeo report, this document is stored as RTF, so the red placeholders and
        ' other formatting are kept.
        _textControl.Save(OpenFile, StreamType.RichTextFormat)
        _fileHandler.DocumentDirty = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Discards the edits: clearing the undo buffer before the content keeps `Clear` from being
    ''' undone, and nothing is written to `OpenFile`.
    ''' </summary>
    Private Sub BtnAnnulla_Click(sender As Object, e As System.EventArgs) Handles BtnAnnulla.Click

        'Cancella tutti i paragrafi nella finestra di editing
        _textControl.ClearUndo()
        _textControl.Clear()

        'Attenzione... il text control va eliminato perchè il component non viene automaticamente eliminato
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the instruction text for the field that has just been selected.
    ''' </summary>
    Private Sub ListaCampiRel_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ListaCampiRel.SelectedIndexChanged
        LblInfoCampo.Text = IstruzioniCampo(ListaCampiRel.Text)
    End Sub

    ''' <summary>
    ''' Looks up a field in `campi_confini.txt` next to the executable. The file holds a line with
    ''' the field name followed by a line with its instructions. The name comparison ignores case
    ''' and surrounding blanks, and the first match wins.
    ''' </summary>
    Private Function IstruzioniCampo(Campo As String) As String
        Dim FileIstr As String = Application.StartupPath & "\campi_confini.txt"

        If File.Exists(FileIstr) = False Then
            Return TradGlob.Traduci("File istruzioni non trovato", striLingua, "TabMsg")
        End If

        Using sr As New StreamReader(FileIstr)
            Try
                While Not sr.EndOfStream
                    ' Each iteration consumes one line, so the search runs line by line and an
                    ' instruction line that equals the field name would also count as a match.
                    If sr.ReadLine.Trim.ToLower = Campo.Trim.ToLower Then
                        ' The line after the match is returned as is. If the match is the file's
                        ' last line, `ReadLine` returns Nothing and the label ends up empty.
                        Return sr.ReadLine
                    End If
                End While
            Catch ex As Exception
                Return TradGlob.Traduci("Istruzioni non trovate", striLingua, "TabMsg")
            End Try
        End Using
        Return TradGlob.Traduci("Istruzioni non trovate", striLingua, "TabMsg")

    End Function

    ''' <summary>
    ''' Scrolls to the first index entry whose `IdxPar` equals the requested paragraph; nothing
    ''' happens if no entry matches.
    ''' </summary>
    Private Sub VaiAlParagrafo(IdxPar As Integer)
        Try
            ' Entries start at index 1, and element 0 of `IndiceDoc` is never read.
            For Idx1 As Short = 1 To IndiceDoc.GetUpperBound(0)
                If IndiceDoc(Idx1).IdxPar = IdxPar Then
                    scrollToTextPosition(IndiceDoc(Idx1).TxtPos)
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Scrolls vertically so that the given text position sits at the top of the view; the
    ''' horizontal scroll is always reset to 0.
    ''' </summary>
    Private Sub scrollToTextPosition(ByVal textPosition As Integer)
        Dim newScrollLocation As System.Drawing.Point = _textControl.ScrollLocation

        ' The control's collections are indexed from 1 here: a 0-based position p maps to
        ' character p + 1, so a position of `TextChars.Count` or more falls through to the branch
        ' below.
        If (textPosition + 1) <= _textControl.TextChars.Count Then
            newScrollLocation = New System.Drawing.Point(0, _textControl.TextChars(textPosition + 1).Bounds.Y)
        Else
            ' `Lines(Lines.Count)` is the last line, so a position beyond the end scrolls to the
            ' bottom of the document.
            newScrollLocation = New System.Drawing.Point(0, _textControl.Lines(_textControl.Lines.Count).TextBounds.Y)
        End If

        _textControl.ScrollLocation = newScrollLocation

    End Sub

    ''' <summary>
    ''' Draws the same title strip for the index panel.
    ''' </summary>
    Private Sub PanelIndice_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelIndice.Paint
        'Dichiaro l'oggetto rettangolo che definisce la testata
        Dim RetTxtID As Rectangle

        'Definizione delle misure del rettangolo
        With RetTxtID
            .Height = 16
            .Width = PanelIndice.Width
            .X = 0
            .Y = 0
        End With

        'Coloro lo sfondo della testata
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(255, 49, 111, 21)), RetTxtID)

        'Coloro i bordi della testata
        Dim pnCornice As New Pen(SystemColors.ActiveBorder)
        pnCornice.Width = 1.0F
        e.Graphics.DrawRectangle(pnCornice, RetTxtID)

        'Scrivo nella testata
        e.Graphics.DrawString(TradGlob.Traduci("Indice rapporto di elaborazione", striLingua, "TabMsg"), New Font("Microsoft Sans Serif", 9, FontStyle.Regular), New SolidBrush(SystemColors.ControlLightLight), 3, 0)

        pnCornice.Dispose()
    End Sub

    ''' <summary>
    ''' Rebuilds the index tree from `IndiceDoc`, with `Liv` 0, 1 and 2 giving chapter, section and
    ''' subsection nodes. Entries must be in document order, each section after its chapter and each
    ''' subsection after its section, because children are added under the most recent parent keys.
    ''' Any other `Liv` is skipped.
    ''' </summary>
    Private Sub CostruisciIndice()
        Dim FontTreeView As New Drawing.Font("Arial", 9.75, FontStyle.Regular)

        TreeIndice.BeginUpdate()
        'Cancello gli elementi precedentemente presenti
        TreeIndice.Nodes.Clear()

        'Assegno l'elenco delle icone
        TreeIndice.ImageList = ImgListIndice
        TreeIndice.Font = FontTreeView

        Dim LivChap, LivSec, LivSSec, NomeIcona As String
        LivChap = ""
        LivSec = ""
        LivSSec = ""

        'Riempio il treeview
        For Idx1 As Integer = 1 To IndiceDoc.GetUpperBound(0)
            ' The icon key is "icn" followed by the entry's `Icon` value, so `ImgListIndice` must
            ' contain images under those keys.
            NomeIcona = "icn" & IndiceDoc(Idx1).Icon.ToString.Trim
            ' Entries flagged with `Problema` get a highlighted background at any of the three
            ' levels.
            Select Case IndiceDoc(Idx1).Liv
                Case 0
                    LivChap = IndiceDoc(Idx1).IdxPar.ToString.Trim
                    TreeIndice.Nodes.Add(LivChap, IndiceDoc(Idx1).Titolo, NomeIcona, NomeIcona)
                    If IndiceDoc(Idx1).Problema = True Then
                        TreeIndice.Nodes(LivChap).BackColor = Color.FromArgb(255, 75, 79)
                    End If

                Case 1
                    ' Node keys build a path of paragraph indexes: chapter 12, section 15 and
                    ' subsection 18 give "12", "12;15" and "12;15;18". The click handler relies on
                    ' this layout.
                    LivSec = LivChap & ";" & IndiceDoc(Idx1).IdxPar.ToString.Trim
                    TreeIndice.Nodes(LivChap).Nodes.Add(LivSec, IndiceDoc(Idx1).Titolo, NomeIcona, NomeIcona)
                    If IndiceDoc(Idx1).Problema = True Then
                        TreeIndice.Nodes(LivChap).Nodes(LivSec).BackColor = Color.FromArgb(255, 75, 79)
                    End If

                Case 2
                    'Diverso... sottosezione
                    LivSSec = LivSec & ";" & IndiceDoc(Idx1).IdxPar.ToString.Trim
                    ' A level-2 entry before any level-1 entry finds no node under the empty
                    ' section key, and the chain lookup fails.
                    TreeIndice.Nodes(LivChap).Nodes(LivSec).Nodes.Add(LivSSec, IndiceDoc(Idx1).Titolo, NomeIcona, NomeIcona)
                    If IndiceDoc(Idx1).Problema = True Then
                        TreeIndice.Nodes(LivChap).Nodes(LivSec).Nodes(LivSSec).BackColor = Color.FromArgb(255, 75, 79)
                    End If

            End Select
        Next

        TreeIndice.EndUpdate()
        ' The font stays with the tree, which draws its nodes with it: it is not disposed here.
    End Sub

    ''' <summary>
    ''' Turns the clicked node's key back into a paragraph index and scrolls the editor to it.
    ''' </summary>
    Private Sub TreeIndice_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeIndice.NodeMouseClick
        'Recupero il nodo cliccato
        'Recupero l'indice del capitolo/sezione/sottosezione

        Dim IdxSep As Short
        Dim IdxPar As Integer
        ' Only the last segment matters: "12;15;18" gives 18 and "12" gives 12. `Convert.ToInt16`
        ' limits the index to the Short range.
        IdxSep = e.Node.Name.LastIndexOf(";")
        If IdxSep < 0 Then
            IdxPar = Convert.ToInt16(e.Node.Name)
            VaiAlParagrafo(IdxPar)
        Else
            IdxPar = Convert.ToInt16(e.Node.Name.Substring(IdxSep + 1))
            VaiAlParagrafo(IdxPar)
        End If

    End Sub

#End Region

#Region "Gestione finestra evoluta"

    ''' <summary>
    ''' Esegue la traduzione dell'interfaccia.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TraduciInterfaccia()
        ' Starts the recursive walk from the form's own controls and from its component container,
        ' which holds context menus that are not part of `Controls`.
        TraduciControlli(Me.Controls, Me.components)
    End Sub

    ''' <summary>
    ''' Esegue la traduzione di tutti i controlli in collection.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Windows.Forms.Control.ControlCollection,
                                 ByVal components As System.ComponentModel.IContainer)
        ' `Select Case True` runs only the first case that matches. Controls of other types keep
        ' their text but are still searched for children.
        For Each c As Control In controls
            Select Case True
                Case TypeOf c Is Windows.Forms.Button OrElse
                TypeOf c Is Windows.Forms.Label OrElse
                TypeOf c Is Windows.Forms.CheckBox OrElse
                TypeOf c Is Windows.Forms.RadioButton OrElse
                TypeOf c Is Windows.Forms.TabPage OrElse
                TypeOf c Is Windows.Forms.GroupBox
                    c.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is Windows.Forms.ToolStrip
                    TraduciToolStrip(c)
            End Select

            ' Children are handled after the control itself, so nested panels, tab pages and group
            ' boxes are translated at every depth.
            If c.HasChildren Then
                TraduciControlli(c.Controls, components)
            End If
        Next

        'nel caso in cui vi siano menu contestuali anche questi vanno tradotti
        If Not components Is Nothing Then

            ' Components other than `ContextMenuStrip` are ignored. When `components` is Nothing,
            ' which is possible on a form without designer components, this step is skipped.
            For Each iComp As Object In components.Components
                Select Case True
                    Case TypeOf iComp Is Windows.Forms.ContextMenuStrip
                        TraduciContextMenuStrip(iComp)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Esegue la traduzione di tutti i controlli della toolstrip.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' Split buttons, combo boxes and other item types match no case and keep their text.
        For Each tsi As ToolStripItem In toolStrip.Items
            Select Case True
                Case TypeOf tsi Is ToolStripButton OrElse
                TypeOf tsi Is ToolStripLabel
                    tsi.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsi.Text)
                    tsi.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsi.ToolTipText)
                ' Top-level menu items only get their text translated here; their dropdown
                ' entries, tooltips included, are handled by the recursive call.
                Case TypeOf tsi Is ToolStripMenuItem

                    tsi.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsi.Text)
                    TraduciToolStripMenuItems(tsi)

                Case TypeOf tsi Is ToolStripDropDownButton
                    tsi.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsi.Text)
                    tsi.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsi.ToolTipText)

                    TraduciToolStripDropDownButton(tsi)

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Esegue la traduzione di tutte le voci ricorsivamente.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Every dropdown entry is translated, separators included, and only menu items are
        ' descended into further.
        For Each tsmi As ToolStripItem In menuItem.DropDownItems
            tsmi.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsmi.Text)
            tsmi.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsmi.ToolTipText)
            If TypeOf tsmi Is ToolStripMenuItem Then TraduciToolStripMenuItems(tsmi)
        Next
    End Sub

    ''' <summary>
    ''' Esegue la traduzione di tutti i controlli dell'oggetto specificato.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Handles the first level of a dropdown button's entries and hands submenus over to the
        ' menu-item recursion.
        For Each tsmi As ToolStripItem In dropDownButton.DropDownItems
            tsmi.Text = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsmi.Text)
            tsmi.ToolTipText = Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(tsmi.ToolTipText)
            If TypeOf tsmi Is ToolStripMenuItem Then TraduciToolStripMenuItems(tsmi)
        Next
    End Sub

    ''' <summary>
    ''' Esegue la traduzione di tutti i controlli dell'oggetto specificato.
    ''' </summary>
    Private Sub TraduciContextMenuStrip(ByVal contextMenu As ContextMenuStrip)
        ' Each item of the context menu is passed on in turn to `TraduciToolStripMenuItem`.
        If Not contextMenu Is Nothing Then
            For Each tsmi As ToolStripItem In contextMenu.Items
                TraduciToolStripMenuItem(tsmi)
            Next
        End If
    End Sub

#End Region

End Class
