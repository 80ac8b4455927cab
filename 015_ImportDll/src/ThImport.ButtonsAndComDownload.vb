' Handles the buttons, tab painting and format list drawing of the import form, and receives
' instrument data over a serial port. The instrument button copies one instrument's stored serial
' settings and markers into the form's controls, and the download button reads those controls back
' into PortCOM. ImportaDaCOM then loops, pumping window messages, until an end marker, a timeout
' or an interrupt stops it. ImportaDaCOM passes each received chunk or line through
' ProcessaStringaIn or ProcessaStringaDiretta, which test it against the end-of-file marker and
' the line-end setting. Received text is written to a temporary file and handed to
' ImportaFileStrumentale. Form fields such as Secondi, Interrompi, FormatoAttivo and the
' ElencoFormati and ElencoStrumenti arrays are shared with the rest of the partial class.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Text
Imports System.Threading
Imports Language.Lingue
Imports Newtonsoft.Json

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Variabili Private"

#End Region

#Region "Controlli"

#End Region

#Region "Control Events"

    Private Sub BtnEsempio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEsempio.Click
        ' The sample file name comes from the active format's entry, under the machine-wide common
        ' application data folder, so one sample set serves all users.
        Dim FileEsempio As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Strumenti\Esempi\" & ElencoFormati(FormatoAttivo).FileEsempio
        If File.Exists(FileEsempio) Then
            ' The Using block disposes the editor once it returns, and a missing file only shows a
            ' warning.
            Using Editor As New NorbeRix.ShowEditor()
                Editor.VisualizzaEditor(FileEsempio, 4, New Point(), 0, 0)
            End Using
        Else
            MessageBox.Show(TradGlob.Traduci("File di esempio non trovato o non disponibile", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub BtnImpStrum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnImpStrum.Click
        Dim IdStrum As Short, ip As Short

        If MessageBox.Show(TradGlob.Traduci("Impostare i parametri di comunicazione e il formato di default per la strumentazione selezionata?", striLingua, "TabMsg"), TradGlob.Traduci("Importa parametri", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' carica l'elenco dei formati
            PopolaListaFormati("tutte")

            ' ElencoStrumenti is read from index 1 upward, so the zero-based list position is
            ' shifted by one.
            IdStrum = ListStrum.SelectedIndex + 1

            ' modifica i parametri di comunicazione
            lst_baud.Text = ElencoStrumenti(IdStrum).Baud.ToString.Trim()
            ' Every field is copied as text into the list controls, so ImportaDaCOM later rebuilds
            ' the port settings from these same controls rather than from the instrument record.
            lst_dati.Text = ElencoStrumenti(IdStrum).BitDati.ToString.Trim()
            ' Fractional stop-bit values are shown with a decimal point, as the list holds them.
            lst_stop.Text = ElencoStrumenti(IdStrum).BitStop.ToString.Trim.Replace(",", ".")
            lst_par.Text = ElencoStrumenti(IdStrum).Parity.ToString.Trim
            op_dtr.Checked = ElencoStrumenti(IdStrum).DTR_DSR
            op_rts.Checked = ElencoStrumenti(IdStrum).RTS_CTS
            op_xon.Checked = ElencoStrumenti(IdStrum).Xon_Xoff

            ' carica i dati per la procedura di acquisizione
            ListEndRiga.Text = ElencoStrumenti(IdStrum).EndRiga
            ListStartFile.Text = ElencoStrumenti(IdStrum).StartFile
            ListEndFile.Text = ElencoStrumenti(IdStrum).EndFile

            ' imposta il formato se è già indicato
            If ElencoStrumenti(IdStrum).idFormato > 0 Then
                ' The search maps array position ip to list position ip - 1, which only holds when
                ' the list shows every format in array order, so the full list is loaded first; an
                ' id with no match leaves the selection unchanged.
                For ip = 1 To ElencoFormati.GetUpperBound(0)
                    If ElencoFormati(ip).id = ElencoStrumenti(IdStrum).idFormato Then
                        ListFormat.SelectedIndex = ip - 1
                        Exit For
                    End If
                Next ip
            End If

            ' The port name is never copied, so lst_porta keeps whatever the user chose before.
            MessageBox.Show(TradGlob.Traduci("Parametri dello strumento impostati con successo. L'eventuale porta COM dovrà essere selezionata manualmente.", striLingua, "TabMsg"), TradGlob.Traduci("Imposta parametri", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

    Private Sub BtnCfgDir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCfgDir.Click
        Dim FrmDir As New FrmCfgDir()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly after the modal dialog returns.
        FrmDir.ShowDialog()
        FrmDir.Dispose()
    End Sub

    Private Sub BtnProcGuid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnProcGuid.Click
        ProceduraGuidataImportazione()
    End Sub

    Private Sub BtnScarico_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnScarico.Click

        ' Formats of type 2 cannot be fed from the serial port, so the download stops here before
        ' the port is touched.
        If ElencoFormati(FormatoAttivo).Tipo = 2 Then
            MessageBox.Show(TradGlob.Traduci("Operazione di scarico dati non supportata per il formato dati configurato (", striLingua, "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The message box blocks until OK, giving the user time to ready the instrument before the
        ' port opens and the timeout starts counting.
        MessageBox.Show(TradGlob.Traduci("Dopo aver premuto 'OK' avviare la procedura di scarico dallo strumento.", striLingua, "TabMsg"), TradGlob.Traduci("Ricevi dati da strumento", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        ImportaDaCOM()

    End Sub

    Private Sub TabFormato_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabFormato.Paint
        ' The Using block disposes the bitmap once it has been drawn, and the picture is placed
        ' relative to ListFormat so it follows any layout change.
        Using img As Bitmap = My.Resources.setup_formato
            e.Graphics.DrawImage(img, ListFormat.Left + ListFormat.Width + 110, ListFormat.Top - 20, 64, 64)
        End Using
    End Sub

    Private Sub TabStrum_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabStrum.Paint
        Using img As Bitmap = My.Resources.setup_strum
            ' Placed just below and to the right of the instrument button, so it moves with that
            ' button.
            e.Graphics.DrawImage(img, BtnImpStrum.Left + 55, BtnImpStrum.Top + BtnImpStrum.Height + 30, 64, 64)
        End Using
    End Sub

    Private Sub TabProfili_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabProfili.Paint
        Using img As Bitmap = My.Resources.prof_strum
            ' Drawn to the right of the notes box, with the same 64 by 64 size as the other tab
            ' pictures.
            e.Graphics.DrawImage(img, TxtNoteProf.Left + TxtNoteProf.Width + 120, TxtNoteProf.Top - 10, 64, 64)
        End Using
    End Sub

    Private Sub BtnSaveProf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSaveProf.Click
        SalvaProfilo()
    End Sub

    Private Sub BtnCancProf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancProf.Click
        CancellaProfilo()
    End Sub

    Private Sub ListProfili_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListProfili.MouseClick
        SelezionaProfilo()
    End Sub

    Private Sub BtnImpProf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnImpProf.Click
        AttivaProfilo()
    End Sub

    Private Sub ListFormat_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListFormat.DrawItem
        ' An index of -1 arrives when the list has no item to draw, and there is no text to fetch
        ' then.
        If e.Index = -1 Then
            Exit Sub
        End If
        Dim isSelected As Boolean = (e.State And DrawItemState.Selected) <> 0
        Dim sb As New SolidBrush(Color.White)
        Dim r As Rectangle = e.Bounds

        ' The shrunk rectangle keeps the selection border one pixel inside the item bounds so
        ' neighbouring items do not overwrite it.
        r.Inflate(-1, -1)
        ' The full item area is cleared first so that the icon, text and highlight of an earlier
        ' draw leave no trace.
        e.Graphics.FillRectangle(SystemBrushes.Window, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
        Dim selectedInfo As String = ListFormat.Items(e.Index).ToString()

        ' Prefixes are tested in order and the first match wins, several prefixes share one icon,
        ' and any item with no listed prefix gets the default icon.
        If selectedInfo.StartsWith("Carlson") Then
            e.Graphics.DrawImage(My.Resources.clr_carlson, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Foif") Then
            e.Graphics.DrawImage(My.Resources.clr_leica, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Ruide") Then
            e.Graphics.DrawImage(My.Resources.clr_nikon, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Geomax") Then
            e.Graphics.DrawImage(My.Resources.clr_geomax, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("HI Tar") Then
            e.Graphics.DrawImage(My.Resources.clr_hi_t, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Keytop") Then
            e.Graphics.DrawImage(My.Resources.clr_keytop, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Kolida") Then
            e.Graphics.DrawImage(My.Resources.clr_kolida, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Leica") Then
            e.Graphics.DrawImage(My.Resources.clr_leica, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Navcom") Then
            e.Graphics.DrawImage(My.Resources.clr_navcom, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Nikon") Then
            e.Graphics.DrawImage(My.Resources.clr_nikon, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Pentax") Then
            e.Graphics.DrawImage(My.Resources.clr_pentax, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Promark") Then
            e.Graphics.DrawImage(My.Resources.clr_carlson, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Sanding") Then
            e.Graphics.DrawImage(My.Resources.clr_leica, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Sokkia") Then
            e.Graphics.DrawImage(My.Resources.clr_sokkia, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Obsato") Then
            e.Graphics.DrawImage(My.Resources.clr_obsato, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Tersus") Then
            e.Graphics.DrawImage(My.Resources.clr_kolida, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Topcon") Then
            e.Graphics.DrawImage(My.Resources.clr_topcon, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("South") Then
            e.Graphics.DrawImage(My.Resources.clr_topcon, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Trimble") Then
            e.Graphics.DrawImage(My.Resources.clr_trimble, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Tripod") Then
            e.Graphics.DrawImage(My.Resources.clr_altro, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("Zeiss") Then
            e.Graphics.DrawImage(My.Resources.clr_zeiss, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("CHCNAV") Then
            e.Graphics.DrawImage(My.Resources.clr_topcon, e.Bounds.Left, e.Bounds.Top, 16, 16)
        ElseIf selectedInfo.StartsWith("e-Survey") Then
            e.Graphics.DrawImage(My.Resources.clr_hi_t, e.Bounds.Left, e.Bounds.Top, 16, 16)
        Else
            e.Graphics.DrawImage(My.Resources.clr_altro, e.Bounds.Left, e.Bounds.Top, 16, 16)
        End If
        ' The text starts 16 pixels to the right, just past the 16 by 16 icon at the item's left
        ' edge.
        e.Graphics.DrawString(ListFormat.Items(e.Index).ToString(), e.Font, Brushes.Black, New RectangleF(e.Bounds.X + 16, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height), StringFormat.GenericDefault)
        If (isSelected) Then
            ' The highlight is painted after the text with alpha 32 out of 255, so the text stays
            ' readable under the tint.
            Using selBrush As New SolidBrush(Color.FromArgb(32, 0, 125, 255))
                e.Graphics.FillRectangle(selBrush, r)
            End Using
            e.Graphics.DrawRectangle(Pens.Blue, r)
        End If
        ' DrawFocusRectangle only draws when the item state includes focus.
        e.DrawFocusRectangle()
        sb.Dispose()
    End Sub

    Private Sub ListMarche_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListMarche.SelectedIndexChanged
        ' OnLoadForm suppresses this during form setup, when setting the list would otherwise
        ' rebuild the formats early; afterwards the lowercased maker text filters the format list.
        If OnLoadForm = False Then PopolaListaFormati(ListMarche.Text.ToLower())
    End Sub

#End Region

#Region "Other Private Sub"

    Private Sub ImportaDaCOM()
        Dim Input As String, DatiSeriali As String, ss As Integer, ErSeriale As String, Riga As String
        Dim EndFile As Boolean, x As Short
        Input = ""
        Riga = ""
        ' Interrompi is cleared before the loop so a stop request left from an earlier run does
        ' not end this one at once.
        Interrompi = False
        EndFile = False

        TxtDatiCOM.Text = ""

        ' disabilita i controlli  nel form
        DisattivaControlli()

        Try

            PortCOM.PortName = lst_porta.Text
            ' Timeouts of -1 are infinite, so reads and writes never throw for slowness; the
            ' loop's own Secondi counter handles waiting.
            PortCOM.ReadBufferSize = 8192
            PortCOM.WriteBufferSize = 4096
            PortCOM.WriteTimeout = -1
            PortCOM.ReadTimeout = -1
            PortCOM.DataBits = Convert.ToInt16(Val(lst_dati.Text))

            ' Text outside the listed values leaves the port's previous setting in place, as does
            ' the parity select below.
            Select Case lst_stop.Text
                Case "1"
                    PortCOM.StopBits = IO.Ports.StopBits.One
                Case "1.5"
                    PortCOM.StopBits = IO.Ports.StopBits.OnePointFive
                Case "2"
                    PortCOM.StopBits = IO.Ports.StopBits.Two
            End Select

            Select Case lst_par.Text
                Case "E"
                    PortCOM.Parity = IO.Ports.Parity.Even
                Case "M"
                    PortCOM.Parity = IO.Ports.Parity.Mark
                Case "N"
                    PortCOM.Parity = IO.Ports.Parity.None
                Case "O"
                    PortCOM.Parity = IO.Ports.Parity.Odd
                Case "S"
                    PortCOM.Parity = IO.Ports.Parity.Space
            End Select

            PortCOM.BaudRate = Convert.ToInt64(Val(lst_baud.Text))

            ' The four checks cover every combination of the RTS and Xon boxes, so exactly one
            ' handshake is set.
            If op_rts.Checked = True And op_xon.Checked = False Then
                PortCOM.Handshake = IO.Ports.Handshake.RequestToSend
            End If

            If op_rts.Checked = True And op_xon.Checked = True Then
                PortCOM.Handshake = IO.Ports.Handshake.RequestToSendXOnXOff
            End If

            If op_rts.Checked = False And op_xon.Checked = False Then
                PortCOM.Handshake = IO.Ports.Handshake.None
            End If

            If op_rts.Checked = False And op_xon.Checked = True Then
                PortCOM.Handshake = IO.Ports.Handshake.XOnXOff
            End If

            PortCOM.Open()
            ' Both buffers are discarded right after opening, so bytes left from before the
            ' download are not taken as data.
            PortCOM.DiscardInBuffer()
            PortCOM.DiscardOutBuffer()

        Catch Ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & Ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' On a failure to configure or open, the port is closed and controls restored before
            ' leaving, since the Finally further down only covers the second Try.
            PortCOM.Close()
            ' riattiva i controlli  nel form
            AttivaControlli()
            Exit Sub
        End Try

        Try
        'imposta il flag USO DTR/DSR
        If op_dtr.Checked = True Then
            ' DTR is set after the port is open, separately from the handshake.
            PortCOM.DtrEnable = True
        Else
            PortCOM.DtrEnable = False
        End If

        ' legge e trasmette un'eventuale stringa di inizializzazione
        Select Case ListStartFile.Text
            ' The list's "Nothing" entry is the only text that means no start string; any other text is
            ' parsed as character codes.
            Case "Nothing"
            Case Else
                ' The count from Estrai drives reads of StrEstr(1) to StrEstr(ns - 1); for example
                ' a count of 3 reads StrEstr(1) and StrEstr(2), and codes 13 and 10 would give
                ' vbCr & vbLf.
                Dim ns As Integer, j As Integer
                ns = Estrai(";", ListStartFile.Text, 0)
                For j = 2 To ns
                    x = Convert.ToInt16(StrEstr(j - 1))
                    Input = Input & Chr(x)
                Next
                ' Passing the start string through ProcessaStringaIn appends the configured line
                ' end, but if the string equals the end-of-file marker it is sent unchanged and
                ' EndFile is set.
                ProcessaStringaIn(Input, EndFile)
                PortCOM.Write(Input)
                ' EndFile is cleared after sending so that a start string matching the end marker
                ' does not stop reception before any data comes.
                EndFile = False
        End Select

        ErSeriale = ""
        DatiSeriali = ""
        Timer.Interval = 1000
        ' Secondi is reset here and on every received chunk, so it measures idle time rather than
        ' total time.
        Secondi = 0

        ' Val gives 0 for text that is not a number, in which case any Secondi above 0 counts as a
        ' timeout.
        ss = CInt(Val(TxtTimeOut.Text))
        Timer.Enabled = True

        While True

            ' DoEvents keeps the form responsive and lets the timer and any stop control run while
            ' the loop spins.
            System.Windows.Forms.Application.DoEvents()

            ' A last line that came without its line end is taken once the line has been idle
            ' for the timeout.
            If Secondi > ss AndAlso Riga <> "" Then
                ' For example with a timeout of 5, a Riga of "P9" still waiting when Secondi
                ' reaches 6 is processed as a final line, which makes DatiSeriali non-empty and
                ' lets the next exit test end the loop.
                ErSeriale = Riga.Replace(vbCr, "")
                Riga = ""
                ProcessaStringaIn(ErSeriale, EndFile)
                DatiSeriali = DatiSeriali & ErSeriale
            End If

            ' A timeout with nothing received is the only exit that shows a warning, and the
            ' import question later is skipped because DatiSeriali stays empty.
            If Secondi > ss AndAlso DatiSeriali = "" Then
                MessageBox.Show(TradGlob.Traduci("E' stato superato il timeout senza ricevere alcun dato. Ricezione dati interrotta!", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit While
            End If

            If Secondi > ss And DatiSeriali <> "" Then Exit While

            ' Interrompi is reset on exit so the next download does not stop at once; whatever was
            ' received so far is still offered for import.
            If Interrompi = True Then
                Interrompi = False
                Exit While
            End If

            If PortCOM.BytesToRead > 0 Then

                If OPNoEndLine.Checked = True Then
                    ' What has come is kept in Riga until its line end arrives, so a line still
                    ' incomplete holds up neither the timeout nor Interrompi.
                    Riga = Riga & PortCOM.ReadExisting()
                    ' Complete lines are cut at each LF, for example Riga "P1" & vbCrLf & "P2"
                    ' yields "P1" and leaves "P2" waiting; once the end marker is found the loop
                    ' stops and the rest of Riga is dropped.
                    Do While Riga.Contains(vbLf) And EndFile = False
                        ErSeriale = Riga.Substring(0, Riga.IndexOf(vbLf))
                        Riga = Riga.Substring(Riga.IndexOf(vbLf) + 1)
                        ' All CR and LF are stripped so that the exact match against the end
                        ' marker in ProcessaStringaIn is not spoiled by line-end characters.
                        ErSeriale = ErSeriale.Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")
                        ProcessaStringaIn(ErSeriale, EndFile)
                        DatiSeriali = DatiSeriali & ErSeriale
                    Loop
                Else
                    ' In this mode each chunk is taken as it comes; ProcessaStringaDiretta
                    ' rewrites its line-end string to CRLF, changing ErSeriale in place, before it
                    ' is added to the data.
                    ErSeriale = PortCOM.ReadExisting()
                    ProcessaStringaDiretta(ErSeriale, EndFile)
                    DatiSeriali = DatiSeriali & ErSeriale
                End If

                If DatiSeriali.Length > 1 Then
                    TxtDatiCOM.Text = DatiSeriali
                    ' The caret is placed at the last character and scrolled into view so the box
                    ' keeps showing the newest data.
                    TxtDatiCOM.SelectionStart = DatiSeriali.Length - 1
                    TxtDatiCOM.ScrollToCaret()
                End If

                Secondi = 0

                ' The end-marker exit is tested only after the chunk has been stored and shown, so
                ' data up to the marker is kept.
                If EndFile = True Then Exit While

            End If

        End While

        ' The buffers are cleared before closing so nothing left over is read on the next open.
        PortCOM.DiscardInBuffer()
        PortCOM.DiscardOutBuffer()

        Catch Ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & Ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Finally
            ' ferma il timer
            Timer.Enabled = False
            PortCOM.Close()
            ' riattiva i controlli  nel form
            AttivaControlli()
        End Try

        If DatiSeriali <> "" Then

            If MessageBox.Show(TradGlob.Traduci("Importare nel libretto i dati ricevuti dallo strumento ?", striLingua, "TabMsg"), TradGlob.Traduci("Importa da strumento", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                ' The data is always written to this temporary file first, with the system default
                ' encoding, because ImportaFileStrumentale takes a file path.
                Using sw As New StreamWriter(ThpTempDir & "\datistrum.dat", False, System.Text.Encoding.Default)
                    sw.Write(DatiSeriali)
                End Using

                'operazione di scarico da COM
                If OpScaricoFile.Checked = True Then
                    ' The optional copy is asked for after the temporary file is written, and
                    ' cancelling the dialog still lets the import go on.
                    Using sf As New SaveFileDialog()
                        sf.FileName = ""
                        sf.Filter = "File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
                        sf.FilterIndex = 0
                        If sf.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Using sw As New StreamWriter(sf.FileName, False, System.Text.Encoding.Default)
                                sw.Write(DatiSeriali)
                            End Using
                        End If
                    End Using
                End If

                ' The import reads the temporary file, so it must follow the write above.
                ImportaFileStrumentale(ThpTempDir & "\datistrum.dat")

            End If

        End If

    End Sub

    Private Sub ProcessaStringaDiretta(ByRef inp As String, ByRef EndFile As Boolean)
        Dim strfnd As String, j As Short, chrx As Short, LngStrfnd As Integer, costcr As String, costcf As String
        costcr = ""
        costcf = ""

        ' sostituisce vr_lf alle diciture nella combo di selezione
        strfnd = ListEndRiga.Text

        Select Case strfnd
            Case "Nothing"
            Case Else
                ' The configured line-end string is built from StrEstr codes in the same way as
                ' the start string, and each of its occurrences in the chunk becomes vbCrLf.
                LngStrfnd = Estrai(";", strfnd, 0)
                For j = 2 To LngStrfnd
                    chrx = Convert.ToInt16(StrEstr(j - 1))
                    costcr = costcr & Chr(chrx)
                Next
                ' Because inp is ByRef, the caller's chunk is changed and later stored with CRLF
                ' line ends.
                inp = inp.Replace(costcr, vbCrLf)
        End Select

        ' cerca se la stringa di ricezione termina con la stringa EndFile
        strfnd = ListEndFile.Text
        Select Case strfnd
            Case "Nothing"
            Case Else
                LngStrfnd = Estrai(";", strfnd, 0)
                For j = 2 To LngStrfnd
                    chrx = Convert.ToInt16(StrEstr(j - 1))
                    costcf = costcf & Chr(chrx)
                Next
                ' The marker is only found when the chunk ends with it followed by CRLF, which is
                ' why the line-end rewrite has to run first.
                If inp.EndsWith(costcf & vbCrLf) Then EndFile = True
        End Select

    End Sub

    Private Sub ProcessaStringaIn(ByRef inp As String, ByRef EndFile As Boolean)
        Dim strfnd As String, j As Short, chrx As Short, LngStrfnd As Integer, costcf As String
        costcf = ""

        ' cerca se la stringa di ricezione corrisponde alla stringa EndFile
        strfnd = ListEndFile.Text

        ' The text "Nothing" turns off the marker test, and then this routine never sets EndFile.
        Select Case strfnd
            Case "Nothing"
            Case Else
                LngStrfnd = Estrai(";", strfnd, 0)
                For j = 2 To LngStrfnd
                    chrx = Convert.ToInt16(StrEstr(j - 1))
                    costcf = costcf & Chr(chrx)
                Next
                ' The match must be exact on the whole line, with CR and LF already stripped by
                ' the caller, and a matching line is returned without the line end appended.
                If inp = costcf Then
                    EndFile = True
                    Exit Sub
                End If
        End Select

        ' aggiunge i caratteri di fine riga indicati nella combo di selezione
        strfnd = ListEndRiga.Text

        ' Every other line gets the configured line-end codes appended, so lines that were split
        ' on LF are joined again with the user's chosen ending.
        Select Case strfnd
            Case "Nothing"
            Case Else
                LngStrfnd = Estrai(";", strfnd, 0)
                For j = 2 To LngStrfnd
                    chrx = Convert.ToInt16(StrEstr(j - 1))
                    inp = inp & Chr(chrx)
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Appends the configured end-of-line characters to outgoing text, and "Nothing" leaves the
    ''' text unchanged.
    ''' </summary>
    Private Sub ProcessaStringaOut(ByRef inp As String)
        Dim strfnd As String, j As Short, chrx As Short, LngStrfnd As Integer

        ' aggiunge i caratteri di fine riga indicati nella combo di selezione
        strfnd = ListEndRiga.Text

        Select Case strfnd
            Case "Nothing"
            Case Else
                ' The codes come from StrEstr in the same way as in ProcessaStringaIn, so the same
                ' ListEndRiga text gives the same appended characters on the way in and out.
                LngStrfnd = Estrai(";", strfnd, 0)
                For j = 2 To LngStrfnd
                    chrx = Convert.ToInt16(StrEstr(j - 1))
                    inp = inp & Chr(chrx)
                Next
        End Select

    End Sub

#End Region

End Class
