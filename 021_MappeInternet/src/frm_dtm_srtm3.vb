' Builds the name of an elevation tile from a latitude and longitude, downloads that zipped tile
' in the background from the server picked in a list, unpacks it into a temporary folder, and then
' hides itself so the caller can read the result. FileDownload derives both the zip name and the
' FileHGT name from LatStri and LonStri, and it is called again at each step that needs either
' name. ScaricaDEM starts or cancels the transfer, using the button caption as its state. The
' WebClient events drive the progress display and the completion step, which extracts the archive,
' checks the DTM step values and sets Annulla before hiding.
Imports System.Net.WebClient
''' <summary>
''' Dialog that downloads the tile for LatStri/LonStri into DrasanexTempDir. Set those before showing
''' it. After it hides, read Annulla, FileHGT, PassoX and PassoY.
''' </summary>
Public Class frm_dtm_srtm3
    Public Property DrasanexTempDir As String
    Public Property FileHGT As String
    Public Property LatStri As String
    Public Property LonStri As String
    Public Property PassoX As Single
    Public Property PassoY As Single
    Public Property Annulla As Boolean
    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses on PrgChngd and PrgComplete are bound to
    ''' this client's progress and completion events.
    ''' </summary>
    Private WithEvents TCP As New Net.WebClient

    Private Sub frm_dtm_srtm3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' imposto il colore di sfondo
        Me.BackColor = GetColorTheme(1)
        ' calcolo e adatto il form
        Dim BW As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim BH As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = Me.btnClose.Left + Me.btnClose.Width + BW + 12
        Me.Height = Me.btnClose.Top + Me.btnClose.Height + BH + 12
        ' carico la lista dei server per scaricare dem
        Me.ListServer.Items.Add("1) firmware.ardupilot.org")
        Me.ListServer.Items.Add("2) files.itinero.tech")
        Me.ListServer.Items.Add("3) bailu.ch")
        Me.ListServer.Items.Add("4) www.iea-software.com")
        Me.ListServer.Items.Add("5) tile.mtbmap.cz")
        ' Index 2 is the third entry in the list, so ScaricaDEM uses that server unless the user
        ' picks another one.
        Me.ListServer.SelectedIndex = 2
        ' Besides filling the label, this call sets FileHGT, which PrgComplete later checks for on
        ' disk.
        Me.LblFileHGT.Text = FileDownload()
    End Sub

    Private Sub PrgChngd(sender As Object, e As Net.DownloadProgressChangedEventArgs) Handles TCP.DownloadProgressChanged
        Me.ProgBar.Value = e.ProgressPercentage
        Dim TrBS As String
        ' 1073741824 is 1024^3, so totals above one GiB are shown in GB and all others in MB,
        ' rounded to two decimals; for example, 2883584 bytes is shown as 2.75 MB.
        If e.TotalBytesToReceive > 1073741824 Then
            TrBS = Math.Round((((e.TotalBytesToReceive / 1024) / 1024) / 1024), 2) & " GB"
        Else
            TrBS = Math.Round((((e.TotalBytesToReceive / 1024) / 1024)), 2) & " MB"
        End If
        Me.Label3.Text = TrBS
        Dim SoFar As String
        If e.BytesReceived > 1073741824 Then
            SoFar = Math.Round((((e.BytesReceived / 1024) / 1024) / 1024), 2) & " GB"
        Else
            SoFar = Math.Round((((e.BytesReceived / 1024) / 1024)), 2) & " MB"
        End If
        Me.Label4.Text = SoFar
        Me.Label5.Text = e.ProgressPercentage & "%"
    End Sub

    Private Sub PrgComplete(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        ' Cancelling through ScaricaDEM also raises this event, with Cancelled set, so a cancelled
        ' download shows the same error message.
        If e.Cancelled OrElse e.Error IsNot Nothing Then
            MessageBox.Show("Errore! Il download non è stato completato!", "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Il Download è stato completato con successo!", "Download Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If System.IO.File.Exists(Me.DrasanexTempDir & "\" & FileDownload()) Then
                Cursor.Current = Cursors.WaitCursor
                ' Passing True deletes the zip, but only if extraction finished without an
                ' exception; otherwise ExtractZip returns early and the archive stays in place.
                ExtractZip(Me.DrasanexTempDir & "\" & FileDownload(), Me.DrasanexTempDir, True)
                Cursor.Current = Cursors.Default
            End If
        End If
        ' The button caption is reset here because ScaricaDEM compares against this exact text to
        ' decide whether to start or cancel.
        Me.btnDownload.Enabled = True
        Me.btnDownload.Text = "&Scarica DEM e genera DTM"
        Me.ProgBar.Value = 0
        Me.Label3.Text = ""
        Me.Label4.Text = ""
        Me.Label5.Text = ""
        ' The check is made even after an error or a cancel, so a .hgt file already in the folder
        ' from an earlier run still lets the dialog finish.
        If System.IO.File.Exists(Me.DrasanexTempDir & "\" & Me.FileHGT) Then
            ' Val reads only a leading number, so empty or non-numeric text gives 0 and leads to
            ' the warning below.
            Me.PassoX = Val(TxtPassoX.Text)
            Me.PassoY = Val(TxtPassoY.Text)
            If Me.PassoX <= 0 Or Me.PassoY <= 0 Then
                MessageBox.Show("Inserire dei valori maggiori di zero per il passo del DTM", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Returning here leaves the dialog visible with Annulla unchanged, so the user can
                ' correct the steps and start the download again.
                Exit Sub
            End If
            Me.Annulla = False
            Me.Hide()
        End If
    End Sub
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' nascondo il form 
        Me.Annulla = True
        Me.Hide()
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        ScaricaDEM()
    End Sub

    Private Sub frm_dtm_srtm3_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' il disegno del logo
        e.Graphics.DrawImage(My.Resources.shuttle_80, 10, 200, 80, 72)
        ' definisco un oggetto penna
        Using myPen As New Drawing.Pen(Drawing.Color.DarkGray, 1)
            ' Linea superiore
            e.Graphics.DrawLine(myPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' The numeric sign decides N/S and E/W, and the string length decides the zero padding. For
    ''' example, LatStri "45" and LonStri "9" give N45E009, while "-5" and "-73" give S05W073. A
    ''' length outside the handled cases adds no part for that axis. As a side effect, FileHGT is
    ''' set to the .hgt name.
    ''' </summary>
    Private Function FileDownload() As String
        ' Il file .zip da scaricare è nel formato NxxEyyy.hgt.zip
        Dim FileHGT As String = ""
        If Val(Me.LatStri) >= 0 Then
            If Me.LatStri.Length = 1 Then
                FileHGT = "N0" & Me.LatStri
            ElseIf Me.LatStri.Length = 2 Then
                FileHGT = "N" & Me.LatStri
            End If
        Else
            If Me.LatStri.Length = 2 Then
                FileHGT = "S0" & Me.LatStri.Replace("-", "")
            ElseIf Me.LatStri.Length = 3 Then
                FileHGT = "S" & Me.LatStri.Replace("-", "")
            End If
        End If
        If Val(Me.LonStri) >= 0 Then
            If Me.LonStri.Length = 1 Then
                FileHGT = FileHGT & "E00" & Me.LonStri
            ElseIf Me.LonStri.Length = 2 Then
                FileHGT = FileHGT & "E0" & Me.LonStri
            ElseIf Me.LonStri.Length = 3 Then
                FileHGT = FileHGT & "E" & Me.LonStri
            End If
        Else
            If Me.LonStri.Length = 2 Then
                FileHGT = FileHGT & "W00" & Me.LonStri.Replace("-", "")
            ElseIf Me.LonStri.Length = 3 Then
                FileHGT = FileHGT & "W0" & Me.LonStri.Replace("-", "")
            ElseIf Me.LonStri.Length = 4 Then
                FileHGT = FileHGT & "W" & Me.LonStri.Replace("-", "")
            End If
        End If
        Me.FileHGT = FileHGT & ".hgt"
        Return FileHGT & ".hgt.zip"
    End Function

    Private Sub ScaricaDEM()
        ' Il file .zip da scaricare è nel formato NxxEyyy.hgt.zip
        If Me.btnDownload.Text = "&Scarica DEM e genera DTM" Then
            Dim DWSource As String = ""
            Select Case Me.ListServer.SelectedIndex
                Case 0
                    DWSource = "http://firmware.ardupilot.org/SRTM/Eurasia/" & FileDownload()
                    Exit Select
                Case 1
                    DWSource = "http://files.itinero.tech/data/srtm/" & FileDownload()
                    Exit Select

                Case 2
                    ' This server groups tiles by latitude, so the first three characters (for
                    ' example N45) form the folder name.
                    DWSource = "https://bailu.ch/dem3/" & FileDownload.Substring(0, 3) & "/" & FileDownload()
                    Exit Select
                Case 3
                    DWSource = "https://www.iea-software.com/ftp/Emeraldv6/Geography/Eurasia/Elevations/SRTM3/" & FileDownload()
                    Exit Select
                Case 4
                    DWSource = "http://tile.mtbmap.cz/Data/shadingdata/SRTMv2/" & FileDownload()
                    Exit Select
            End Select
            Try
                ' il download è asincrono: la procedura continua senza aspettare il "DownloadFileCompleted"
                ' (vedi PrgComplete)
                TCP.DownloadFileAsync(New Uri(DWSource), DrasanexTempDir & "\" & FileDownload())
                Me.btnDownload.Text = "Interrompi download"
            Catch ex As Exception
                MessageBox.Show("Errore! " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' CancelAsync raises DownloadFileCompleted with Cancelled set, and PrgComplete then
            ' resets the progress controls.
            TCP.CancelAsync()
            Me.btnDownload.Text = "&Scarica DEM e genera DTM"
        End If
    End Sub

    Private Sub ExtractZip(ByVal SourceFileName As String, ByVal DestinationFolderName As String, Optional ByVal DeleteZip As Boolean = False)
        ' decomprimo il file
        Try
            ' Entries are read one after another from the stream; the data of each entry is read
            ' right after GetNextEntry returns it.
            Using s As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(System.IO.File.OpenRead(SourceFileName))

                Dim theEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
                Do
                    theEntry = s.GetNextEntry()
                    If IsNothing(theEntry) Then
                        Exit Do
                    End If

                    ' Entries whose resolved path falls outside the destination folder are skipped
                    ' without being written.
                    If Not IsInsideFolder(DestinationFolderName, DestinationFolderName & "\" & theEntry.Name) Then
                        Continue Do
                    End If

                    Dim directoryName As String = IO.Path.GetDirectoryName(theEntry.Name)
                    Dim fileName As String = IO.Path.GetFileName(theEntry.Name)

                    If directoryName.Length > 0 Then
                        IO.Directory.CreateDirectory(DestinationFolderName & "\" & directoryName)
                    End If

                    ' Directory entries have an empty file name, so only their folder is created
                    ' above.
                    If Not fileName = String.Empty Then
                        Using streamwriter As System.IO.FileStream = System.IO.File.Create(DestinationFolderName & "\" & theEntry.Name)
                            Dim size As Integer = 2048
                            Dim data(size) As Byte
                            ' Read returns the number of bytes for the current entry and 0 at its
                            ' end, which ends the copy of this entry.
                            Do
                                size = s.Read(data, 0, data.Length)
                                If size > 0 Then
                                    streamwriter.Write(data, 0, size)
                                Else
                                    Exit Do
                                End If
                            Loop
                        End Using
                    End If
                Loop
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato! " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Leaving here skips the deletion, so the zip is kept whenever any entry fails to
            ' extract.
            Exit Sub
        End Try
        ' elimino il file .zip se richiesto
        If DeleteZip = True Then
            System.IO.File.Delete(SourceFileName)
        End If
    End Sub

    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal targetPath As String) As Boolean
        ' The base path gets a trailing separator before the prefix test, so a sibling such as
        ' Temp2 does not count as being inside Temp.
        Dim basePath As String = IO.Path.GetFullPath(baseFolder & "\")
        Dim fullPath As String = IO.Path.GetFullPath(targetPath)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Reads an "R,G,B" string from the registry settings used by VB's GetSetting, using the given
    ''' default when the value is absent. For example, "218,222,230" gives R from the text before
    ''' the first comma, G from the three characters between the commas (index 3 to 7), and B from
    ''' the text after the last comma. Any parse or range failure returns Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As Drawing.Color
        Try
            Dim ClrAsStr As String
            Select Case TypeC
                Case 1 ' sfondo win
                    ClrAsStr = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2 ' sfondo tb
                    ClrAsStr = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3 ' sfondo lbl 
                    ClrAsStr = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4 ' Test lbl
                    ClrAsStr = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    ClrAsStr = "0,0,0"
            End Select
            ClrAsStr = ClrAsStr.Trim
            Dim R As Int16 = CType(ClrAsStr.Substring(0, ClrAsStr.IndexOf(",")), Integer)
            Dim G As Int16 = CType(ClrAsStr.Substring(ClrAsStr.IndexOf(",") + 1, ClrAsStr.LastIndexOf(",") - ClrAsStr.IndexOf(",") - 1), Integer)
            Dim B As Int16 = CType(ClrAsStr.Substring(ClrAsStr.LastIndexOf(",") + 1), Integer)
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function
End Class
