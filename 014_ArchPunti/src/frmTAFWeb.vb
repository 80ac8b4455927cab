' Lets the user download a zipped TAF archive from a URL picked in a list, extract it into the Taf
' resource folder, and then import, delete, edit or pick a .taf file together with a municipality
' code. The constructor stores the resource and temp folders, and every later path is built from
' them, so they must be set before Load runs. Load fills ListProv and ListURL from urltaf.dat at
' matching indexes. The WebClient raises progress and completion events that drive extraction and
' refresh ListDis. The caller reads FileTAF, CodeCom and PregeoRTAA once the form has closed.
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip
Imports ConfigLib.ConfigManager
Public Class frmTAFWeb
    ''' <summary>
    ''' Full path of the chosen .taf archive. Load clears it, and only the confirm button fills it,
    ''' in non-RTAA mode, so it stays "" when the form is closed any other way.
    ''' </summary>
    Property FileTAF As String
    ''' <summary>
    ''' Municipality code typed by the user, trimmed and upper-cased on confirm, or "" when the form
    ''' is closed without confirming.
    ''' </summary>
    Property CodeCom As String
    Property PregeoRTAA As Boolean
    ''' <summary>
    ''' Declared WithEvents so its progress and completion events reach PrgChngd and PrgComplete. A
    ''' single instance lets CancelAsync stop the download that is running.
    ''' </summary>
    Private WithEvents TCP As New WebClient
    Private DrasanexResDir As String
    Private DrasanexTempDir As String
    ''' <summary>
    ''' Both folders are later joined with "\" to build the Taf, Misurate and temp zip paths.
    ''' </summary>
    Public Sub New(ByVal _DrasanexResDir As String, ByVal _DrasanexTempDir As String)
        InitializeComponent()

        ' Aggiungi le eventuali istruzioni di costruzione dopo la chiamata InitializeComponent().
        DrasanexResDir = _DrasanexResDir
        DrasanexTempDir = _DrasanexTempDir
    End Sub
    Private Sub frmTAFWeb_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        ' The button caption doubles as the download state. While it reads "&Scarica file TAF" a
        ' click starts a download, and any other caption makes the click cancel it. The comparison
        ' only works while the captions set after cancel and completion stay identical to this
        ' literal.
        If btnDownload.Text = "&Scarica file TAF" Then
            Try
                ' DownloadFileAsync returns at once. If SelectedItem is Nothing or the WebClient
                ' is already busy, the exception lands in the Catch, and the caption is left
                ' unchanged.
                TCP.DownloadFileAsync(New Uri(ListURL.SelectedItem.ToString), DrasanexTempDir & "\filetaf.zip")
                btnDownload.Text = "Interrompi download"
            Catch ex As Exception
                MessageBox.Show("Errore! " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' Cancelling still raises DownloadFileCompleted with Cancelled set, so PrgComplete
            ' shows the failure message and resets the caption, bar and labels.
            TCP.CancelAsync()
            btnDownload.Text = "&Scarica file TAF"
        End If
    End Sub

    ''' <summary>
    ''' Sizes above 1 GiB (1073741824 bytes) are shown in GB and smaller ones in MB, rounded to two
    ''' decimals. For example, 1610612736 bytes shows as 1.5 GB, and 5242880 bytes as 5 MB.
    ''' </summary>
    Private Sub PrgChngd(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles TCP.DownloadProgressChanged
        ProgBar.Value = e.ProgressPercentage
        Dim TotalBytes As String
        Dim BytesRcvt As String
        If e.TotalBytesToReceive > 1073741824 Then
            TotalBytes = Math.Round(e.TotalBytesToReceive / 1024 / 1024 / 1024, 2) & " GB"
        Else
            TotalBytes = Math.Round(e.TotalBytesToReceive / 1024 / 1024, 2) & " MB"
        End If
        Me.Label3.Text = TotalBytes
        If e.BytesReceived > 1073741824 Then
            BytesRcvt = Math.Round(e.BytesReceived / 1024 / 1024 / 1024, 2) & " GB"
        Else
            BytesRcvt = Math.Round(e.BytesReceived / 1024 / 1024, 2) & " MB"
        End If
        Me.Label4.Text = BytesRcvt
        Me.Label5.Text = e.ProgressPercentage & "%"
    End Sub

    ''' <summary>
    ''' Runs for success, error and cancellation alike. Only a clean finish extracts the zip, and
    ''' every path ends by resetting the button, progress bar and labels.
    ''' </summary>
    Private Sub PrgComplete(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        If e.Cancelled OrElse e.Error IsNot Nothing Then
            MessageBox.Show("Errore! Il download non è stato completato!", "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Il Download è stato completato con successo!", "Download Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Extraction goes into DrasanexResDir\Taf and deletes the zip afterwards. The list is
            ' refreshed so new .taf files appear at once.
            If IO.File.Exists(DrasanexTempDir & "\filetaf.zip") Then
                Cursor.Current = Cursors.WaitCursor
                ' Passing True deletes the zip, but only when extraction finished without an
                ' exception.
                ExtractZip(DrasanexTempDir & "\filetaf.zip", DrasanexResDir & "\Taf", True)
                VisualizzaArchiviTAF()
                Cursor.Current = Cursors.Default
            End If
        End If
        btnDownload.Enabled = True
        btnDownload.Text = "&Scarica file TAF"
        ProgBar.Value = 0
        Me.Label3.Text = ""
        Me.Label4.Text = ""
        Me.Label5.Text = ""
    End Sub

    Private Sub ListProv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListProv.SelectedIndexChanged
        ' ListURL was filled in the same order as ListProv, so copying the index keeps the URL
        ' matched to the chosen province.
        ListURL.SelectedIndex = ListProv.SelectedIndex
    End Sub
    Private Sub ExtractZip(ByVal SourceFileName As String, ByVal DestinationFolderName As String, Optional ByVal DeleteZip As Boolean = False)
        Try
            ' Builds the resolved destination path with exactly one trailing separator. The prefix
            ' test below then rejects a sibling folder such as "Taf2" as well as entries like
            ' "..\x.taf" that resolve outside the folder.
            Dim baseFull As String = IO.Path.GetFullPath(DestinationFolderName).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            Using zipIn As New ZipInputStream(IO.File.OpenRead(SourceFileName))
                Dim EntryOfFile As ZipEntry = zipIn.GetNextEntry()
                While Not IsNothing(EntryOfFile)
                    Dim targetFull As String = IO.Path.GetFullPath(DestinationFolderName & "\" & EntryOfFile.Name)
                    ' An entry whose resolved path lies outside the destination is skipped, and
                    ' the loop moves straight to the next entry.
                    If Not targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                        EntryOfFile = zipIn.GetNextEntry()
                        Continue While
                    End If
                    Dim currDir As String = IO.Path.GetDirectoryName(EntryOfFile.Name)
                    Dim currFile As String = IO.Path.GetFileName(EntryOfFile.Name)
                    ' Entries with a relative folder get that folder created first. A folder-only
                    ' entry has an empty file name, so it creates nothing else.
                    If currDir.Length > 0 Then
                        IO.Directory.CreateDirectory(DestinationFolderName & "\" & currDir)
                    End If
                    If Not currFile = String.Empty Then
                        Using fileOut As IO.FileStream = IO.File.Create(targetFull)
                            Dim sizeFile As Integer = 2048
                            Dim buffer(sizeFile) As Byte
                            Do
                                ' Copies the current entry in chunks until Read returns 0, which
                                ' marks the end of that entry's data.
                                sizeFile = zipIn.Read(buffer, 0, buffer.Length)
                                If sizeFile <= 0 Then Exit Do
                                fileOut.Write(buffer, 0, sizeFile)
                            Loop
                        End Using
                    End If
                    EntryOfFile = zipIn.GetNextEntry()
                End While
            End Using
        Catch genExc As Exception
            ' On any failure the sub returns before the delete step, so the zip stays in the temp
            ' folder, and files already written remain in the destination.
            MessageBox.Show("Errore inaspettato! " & genExc.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        If DeleteZip Then
            IO.File.Delete(SourceFileName)
        End If
    End Sub

    Private Sub VisualizzaArchiviTAF()
        ' GetFiles throws when the Taf folder does not exist, so that folder must be present
        ' before this runs.
        Dim DirInfo As New System.IO.DirectoryInfo(DrasanexResDir & "\Taf")
        Dim Files() As System.IO.FileInfo = DirInfo.GetFiles("*.taf")
        Dim FileDis As System.IO.FileInfo
        Dim i As Short
        ListDis.Items.Clear()
        i = 0
        For Each FileDis In Files
            ' The counter i tracks the index of the item just added, so the creation time is
            ' attached to that row as its second column.
            i += 1
            ListDis.Items.Add(FileDis.Name)
            ListDis.Items(i - 1).SubItems.Add(FileDis.CreationTime)
        Next
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btn_importa_Click(sender As Object, e As EventArgs) Handles btn_importa.Click
        Dim opnFile As New OpenFileDialog
        Dim strFileTAF As String
        opnFile.FileName = "*.taf"
        opnFile.Filter = "File degli archivi TAF (*.taf)|*.taf"
        If opnFile.ShowDialog() = DialogResult.OK Then
            strFileTAF = opnFile.FileName
            If IO.File.Exists(strFileTAF) Then
                ' Copies the file into the Taf folder under its own name and overwrites any
                ' archive with the same name.
                IO.File.Copy(strFileTAF, DrasanexResDir & "\Taf\" & IO.Path.GetFileName(opnFile.FileName), True)
                VisualizzaArchiviTAF()
            End If
        End If
    End Sub

    Private Sub btn_elimina_Click(sender As Object, e As EventArgs) Handles btn_elimina.Click
        Dim StrFil As String
        Dim i As Int16

        ' Load sets MultiSelect to False, so at most one item is examined. The loop stops after
        ' the first confirmed deletion and refreshes the list.
        For i = 0 To ListDis.SelectedItems.Count() - 1
            StrFil = ListDis.SelectedItems(i).Text
            If System.IO.File.Exists(DrasanexResDir & "\Taf\" & StrFil) Then
                If MessageBox.Show("Eliminare l'archivio selezionato?", "Elimina archivio", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    System.IO.File.Delete(DrasanexResDir & "\Taf\" & StrFil)
                    VisualizzaArchiviTAF()
                    Exit For
                End If
            End If
        Next i
    End Sub

    Private Sub btn_edita_Click(sender As Object, e As EventArgs) Handles btn_edita.Click
        Dim StrFil As String
        Dim i As Int16
        For i = 0 To ListDis.SelectedItems.Count() - 1
            StrFil = ListDis.SelectedItems(i).Text
            If System.IO.File.Exists(DrasanexResDir & "\Taf\" & StrFil) Then
                ' Opens the first selected archive that exists on disk in the external editor,
                ' then stops looking.
                Dim mdShwEdt As New NorbeRix.ShowEditor
                mdShwEdt.VisualizzaEditor(DrasanexResDir & "\Taf\" & StrFil, 4, Nothing, 0, 0)
                Exit For
            End If
        Next i
    End Sub

    Private Sub frmTAFWeb_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Wd, Hg As Short
        Dim StrNm As String
        Dim InpFl As IO.StreamReader
        Dim StrRd As String

        Me.BackColor = GetColorTheme(1)
        ' Wd and Hg are the border and caption sizes. The form is resized to end 6 px past
        ' btnClose. For example, Width 816 with client width 800 gives Wd 16, and with btnClose at
        ' Left 700 and Width 90 the new Width is 812.
        Wd = Me.Width - Me.ClientRectangle.Width
        Hg = Me.Height - Me.ClientRectangle.Height
        Me.Width = btnClose.Left + btnClose.Width + Wd + 6
        Me.Height = btnClose.Top + btnClose.Height + Hg + 6
        ' Cleared so that a caller sees empty results unless the user confirms.
        CodeCom = ""
        FileTAF = ""

        ' Without urltaf.dat no URLs can be listed, so the form closes right after showing the
        ' message.
        If Not System.IO.File.Exists(DrasanexResDir & "\Taf\urltaf.dat") Then
            MessageBox.Show("Non trovo il file degli indirizzi Internet, impossibile scaricare gli archivi TAF", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If
        ListDis.View = View.Details
        ListDis.FullRowSelect = True
        ListDis.GridLines = True
        ListDis.MultiSelect = False
        ListDis.Columns.Add("Archivio", 140, HorizontalAlignment.Left)
        ListDis.Columns.Add("Data e Ora", 150, HorizontalAlignment.Left)
        InpFl = New IO.StreamReader(DrasanexResDir & "\Taf\urltaf.dat", System.Text.Encoding.Default)
        ListProv.Items.Clear()
        ListURL.Items.Clear()
        ' Removes any zip left over from an earlier session, so a later completion event cannot
        ' extract a stale archive.
        If IO.File.Exists(DrasanexTempDir & "\filetaf.zip") Then
            IO.File.Delete(DrasanexTempDir & "\filetaf.zip")
        End If
        ' Each line is split on ";". The first part goes to ListProv and the second to ListURL,
        ' keeping both lists index-aligned.
        While Not InpFl.EndOfStream
            StrRd = InpFl.ReadLine
            estrai(";", StrRd)
            ListProv.Items.Add(StrEstr(0))
            ListURL.Items.Add(StrEstr(1))
        End While
        InpFl.Close()
        InpFl.Dispose()
        VisualizzaArchiviTAF()
        ' Assumes urltaf.dat holds at least one line, because setting index 0 on an empty list
        ' throws.
        ListProv.SelectedIndex = 0
        ListURL.SelectedIndex = 0
    End Sub

    Private Sub BtnImpComune_Click(sender As Object, e As EventArgs) Handles BtnImpComune.Click
        If TxtCodeCom.Text.Trim = "" Then
            MessageBox.Show("Inserire il codice Comune dei PF da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' In TAF mode the first selected archive that exists is returned and the form closes.
            ' If there is none, a warning is shown and the form stays open. RTAA mode returns only
            ' the code, and FileTAF stays "".
            If Not OpTafRTAA.Checked Then
                Dim StrFil As String
                Dim i As Int16
                PregeoRTAA = False
                For i = 0 To ListDis.SelectedItems.Count() - 1
                    StrFil = ListDis.SelectedItems(i).Text
                    If System.IO.File.Exists(DrasanexResDir & "\Taf\" & StrFil) Then
                        FileTAF = DrasanexResDir & "\Taf\" & StrFil
                        CodeCom = TxtCodeCom.Text.Trim().ToUpper
                        Me.Close()
                        Exit Sub
                    End If
                Next i
                MessageBox.Show("Selezionare un archivio TAF", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                PregeoRTAA = True
                CodeCom = TxtCodeCom.Text.Trim().ToUpper
                Me.Close()
            End If
        End If
    End Sub

    Private Sub OpTafRTAA_CheckedChanged(sender As Object, e As EventArgs) Handles OpTafRTAA.CheckedChanged
        ' In RTAA mode no local archive is used, so the list and every archive button are disabled
        ' together.
        If OpTafRTAA.Checked Then
            ListDis.Enabled = False
            btn_importa.Enabled = False
            btn_elimina.Enabled = False
            btn_edita.Enabled = False
        Else
            ListDis.Enabled = True
            btn_importa.Enabled = True
            btn_elimina.Enabled = True
            btn_edita.Enabled = True
        End If
    End Sub

    Private Sub BtnCodeCom_Click(sender As Object, e As EventArgs)
        ' Opens the municipality list that matches the current mode: comuni.dat for TAF,
        ' PregeoRTAAComuni.dat for RTAA.
        If Not OpTafRTAA.Checked Then
            If IO.File.Exists(DrasanexResDir & "\Misurate\comuni.dat") Then
                Dim mdShwEdt As New NorbeRix.ShowEditor
                mdShwEdt.VisualizzaEditor(DrasanexResDir & "\Misurate\comuni.dat", 1, Nothing, 0, 0)
            End If
        Else
            If IO.File.Exists(DrasanexResDir & "\Misurate\PregeoRTAAComuni.dat") Then
                Dim mdShwEdt As New NorbeRix.ShowEditor
                mdShwEdt.VisualizzaEditor(DrasanexResDir & "\Misurate\PregeoRTAAComuni.dat", 1, Nothing, 0, 0)
            End If
        End If
    End Sub

    Private Sub frmTAFWeb_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim Rct As Rectangle

        ' The strip runs from 6 px above btnClose to the bottom of the client area. It is filled
        ' with a vertical (90 degree) gradient from the form colour to the toolbar colour, and a
        ' dark grey line is drawn along the top edge.
        Rct = New Rectangle(0, btnClose.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - btnClose.Top + 6)
        Using BGradient As New Drawing2D.LinearGradientBrush(Rct, Me.BackColor, GetColorTheme(2), 90S, False)
            e.Graphics.FillRectangle(BGradient, Rct)
        End Using
        Using PnLn As New Pen(Drawing.Color.DarkGray, 1S)
            e.Graphics.DrawLine(PnLn, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub
    Private Sub SelezioneComuneDaImportare()
        ' Listing codes needs a local archive, so the function is refused in RTAA mode and works
        ' on the first selected archive that exists.
        If Not OpTafRTAA.Checked Then
            Dim StrFil As String
            Dim i As Int16
            PregeoRTAA = False
            For i = 0 To ListDis.SelectedItems.Count() - 1
                StrFil = ListDis.SelectedItems(i).Text
                If System.IO.File.Exists(DrasanexResDir & "\Taf\" & StrFil) Then
                    StrFil = DrasanexResDir & "\Taf\" & StrFil
                    ListaCodiciComune(StrFil)
                    Exit Sub
                End If
            Next i
            MessageBox.Show("Selezionare un archivio TAF", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show("Funzione non disponibile per la TAF del Trentino Alto Adige", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' MatCod and MatDescr are used from index 1 to nd, and slot 0 stays unused. The first pass
    ''' collects each new code from columns 1 to 4 of every archive line. The second pass looks up
    ''' names in comuni.dat and leaves "Non trovato" for codes it cannot match.
    ''' </summary>
    Private Sub ListaCodiciComune(FileArch As String)
        Dim MatCod() As String
        Dim MatDescr() As String
        Dim CdC As String
        Dim nd As Short
        Dim i As Short
        Dim StrLeg As String
        Dim SelCod As FrmSelComune

        'Elenco comuni presenti nella TAF
        nd = 0
        ReDim MatCod(nd)
        ReDim MatDescr(nd)
        Cursor.Current = Cursors.WaitCursor
        Using ReadA As New IO.StreamReader(FileArch, System.Text.Encoding.Default)
            While Not ReadA.EndOfStream
                StrLeg = ReadA.ReadLine
                CdC = Trim(Mid(StrLeg, 1, 4))
                ' A code is stored only when it is not already in MatCod. For example, two lines
                ' both starting "A123" add a single entry.
                If CodiceComuneEsistente(CdC, MatCod, nd) = False Then
                    nd += 1
                    ReDim Preserve MatCod(nd)
                    MatCod(nd) = CdC.ToUpper
                End If
            End While
        End Using
        ReDim MatDescr(nd)
        For i = 1 To nd
            MatDescr(i) = "Non trovato"
        Next i
        If IO.File.Exists(DrasanexResDir & "\Misurate\comuni.dat") Then
            Using ReadA As New IO.StreamReader(DrasanexResDir & "\Misurate\comuni.dat", System.Text.Encoding.Default)
                While Not ReadA.EndOfStream
                    StrLeg = ReadA.ReadLine
                    ' In comuni.dat the code is read from columns 56 to 65 and the name from
                    ' columns 7 to 51, counted from 1 as Mid does.
                    CdC = Trim(Mid(StrLeg, 56, 10)).ToUpper
                    For i = 1 To nd
                        If MatCod(i) = CdC Then
                            MatDescr(i) = Trim(Mid(StrLeg, 7, 45))
                        End If
                    Next i
                End While
            End Using
        End If
        'Visualizzazione elenco
        SelCod = New FrmSelComune
        For i = 1 To nd
            SelCod.ListComuni.Items.Add(MatDescr(i))
            ' The ListView is 0-based while the arrays start at 1, so row i-1 receives entry i.
            SelCod.ListComuni.Items(i - 1).SubItems.Add(MatCod(i))
        Next i
        Cursor.Current = Cursors.Default
        SelCod.ShowDialog()
        ' The text box is overwritten only when the selection dialog returned a non-empty code.
        If SelCod.CodeComSel <> "" Then TxtCodeCom.Text = SelCod.CodeComSel
        SelCod.Dispose()
    End Sub

    ''' <summary>
    ''' Linear search over slots 1 to nd of the array. The return type is undeclared, so the Boolean
    ''' result comes back as Object.
    ''' </summary>
    Private Function CodiceComuneEsistente(CodeSel As String, CodeCom() As String, nd As Short)
        Dim i As Short

        For i = 1 To nd
            If CodeCom(i) = CodeSel Then
                Return True
            End If
        Next i
        Return False
    End Function

    Private Sub BtnSelCode_Click(sender As Object, e As EventArgs) Handles BtnSelCode.Click
        SelezioneComuneDaImportare()
    End Sub

    ''' <summary>
    ''' Turns an "R,G,B" setting into a colour. For "218,222,230" the first comma is at index 3, so
    ''' R is "218", G is Substring(4, 7-3-1) = "222", and B starts at 8, giving "230". A malformed
    ''' string or a value outside 0 to 255 throws, and the Catch returns Gray. An unknown TypeC
    ''' gives black.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Dim TxtColor As String
        Dim ClrR, ClrG, ClrB As Short

        Try
            Select Case TypeC
                Case 1 'Form
                    TxtColor = GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'Toolbar Form
                    TxtColor = GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'Sfondo Label
                    TxtColor = GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'Caratteri Label
                    TxtColor = GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    TxtColor = "0,0,0"
            End Select
            TxtColor = TxtColor.Trim
            ClrR = CInt(TxtColor.Substring(0, TxtColor.IndexOf(",")))
            ClrG = CInt(TxtColor.Substring(TxtColor.IndexOf(",") + 1, TxtColor.LastIndexOf(",") - TxtColor.IndexOf(",") - 1))
            ClrB = CInt(TxtColor.Substring(TxtColor.LastIndexOf(",") + 1))
            Return Color.FromArgb(ClrR, ClrG, ClrB)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function
End Class
