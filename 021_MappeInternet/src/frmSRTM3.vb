' Builds an SRTM3 tile name from LatStri and LonStri, downloads the zipped tile asynchronously
' from the chosen mirror into DrasanexTempDir, shows progress, then unzips it there. The caller
' must set LatStri, LonStri and DrasanexTempDir before the form loads, because Load already
' derives the file name. FileDownload also sets FileHGT as a side effect, and PrgComplete hides
' the form only once that .hgt file exists. Closing with the button leaves FileHGT empty.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip
Public Class frmSRTM3

    ''' <summary>
    ''' Folder used both as the download target and as the extraction destination; paths are built
    ''' by appending "\" and a file name.
    ''' </summary>
    Public Property DrasanexTempDir As String
    ''' <summary>
    ''' Set only as a side effect of FileDownload, for example "N45E007.hgt", and emptied by
    ''' btnClose_Click.
    ''' </summary>
    Public Property FileHGT As String 'File HGT
    ''' <summary>
    ''' Integer degrees as text with an optional leading minus sign; FileDownload chooses the zero
    ''' padding from the string length, including the sign.
    ''' </summary>
    Public Property LatStri As String 'Latitudine
    Public Property LonStri As String 'Longitudine
    Public Property NomeDEM As String 'Nome del file DEM
    ''' <summary>
    ''' WithEvents routes this client's progress and completion events to PrgChngd and PrgComplete;
    ''' the same instance serves every download.
    ''' </summary>
    Private WithEvents TCP As New WebClient 'Per effettuare il download

    Private Sub frmSRTM3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Dimensione dei bordi della finestra.
        Dim wBordo As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim hBordo As Int16 = Me.Height - Me.ClientRectangle.Height

        Me.BackColor = GetColorTheme(1)

        ' Shrinks the form so the close button's lower-right corner sits 12 pixels inside the
        ' client area.
        Me.Width = btnClose.Left + btnClose.Width + wBordo + 12
        Me.Height = btnClose.Top + btnClose.Height + hBordo + 12
        'Aggiungi i site server
        ListServer.Items.Add("1) firmware.ardupilot.org")
        ListServer.Items.Add("2) files.itinero.tech")
        ListServer.Items.Add("3) bailu.ch")
        ListServer.Items.Add("4) www.iea-software.com")
        ListServer.Items.Add("5) tile.mtbmap.cz")
        ' Index 2 selects the third entry, the bailu.ch mirror, which btnDownload_Click maps to
        ' Case 2.
        ListServer.SelectedIndex = 2
        LblFileHGT.Text = FileDownload()

    End Sub
    ''' <summary>
    ''' Pads latitude to two digits and longitude to three, with N/S and E/W taken from the sign.
    ''' For example, "45" and "7" give "N45E007.hgt.zip", and "-5" and "-12" give "S05W012.hgt.zip".
    ''' </summary>
    Private Function FileDownload() As String
        Dim NomeFile As String = ""
        If Val(LatStri) >= 0 Then
            If LatStri.Length = 1 Then
                NomeFile = "N0" & LatStri
            ElseIf LatStri.Length = 2 Then
                NomeFile = "N" + LatStri
            End If
        Else
            If LatStri.Length = 2 Then
                NomeFile = "S0" & LatStri.Replace("-", "")
            ElseIf LatStri.Length = 3 Then
                NomeFile = "S" & LatStri.Replace("-", "")
            End If
        End If

        If Val(LonStri) >= 0 Then
            If LonStri.Length = 1 Then
                NomeFile = NomeFile + "E00" + LonStri
            ElseIf LonStri.Length = 2 Then
                NomeFile = NomeFile + "E0" + LonStri
            ElseIf LonStri.Length = 3 Then
                NomeFile = NomeFile + "E" + LonStri
            End If
        Else
            If LonStri.Length = 2 Then
                NomeFile = NomeFile + "W00" + LonStri.Replace("-", "")
            ElseIf LonStri.Length = 3 Then
                NomeFile = NomeFile + "W0" + LonStri.Replace("-", "")
            ElseIf LonStri.Length = 4 Then
                NomeFile = NomeFile + "W" + LonStri.Replace("-", "")
            End If
        End If
        FileHGT = NomeFile + ".hgt"
        Return NomeFile + ".hgt.zip"
    End Function

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        ' The button caption doubles as the start/stop state, so this literal must stay identical
        ' to the ones set after a cancel or a completed download.
        If btnDownload.Text = "&Scarica e importa file SRTM3" Then
            ' Colons are replaced by underscores, and a name that is empty after trimming stops
            ' the download before it starts.
            NomeDEM = TxtNomeDEM.Text.Trim().Replace(":", "_")
            If NomeDEM = "" Then
                MessageBox.Show("Nome del DEM non valido. Inserire un nome da attribuire al DEM",
                                "Importa DEM SRTM3", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Dim LnkDownload As String = ""
            Select Case ListServer.SelectedIndex
                Case 0
                    LnkDownload = "http://firmware.ardupilot.org/SRTM/Eurasia/" + FileDownload()
                Case 1
                    LnkDownload = "http://files.itinero.tech/data/srtm/" + FileDownload()
                Case 2
                    ' This mirror groups files in a folder named after the latitude part, e.g.
                    ' "N45/N45E007.hgt.zip".
                    LnkDownload = "https://bailu.ch/dem3/" + FileDownload().Substring(0, 3) + "/" + FileDownload()
                Case 3
                    LnkDownload = "https://www.iea-software.com/ftp/Emeraldv6/Geography/Eurasia/Elevations/SRTM3/" + FileDownload()
                Case 4
                    LnkDownload = "http://tile.mtbmap.cz/Data/shadingdata/SRTMv2/" + FileDownload()
            End Select
            Try
                ' Returns at once, and PrgComplete handles the result. Only errors raised while
                ' starting, such as a malformed URI, reach the Catch; network failures arrive
                ' later in e.Error.
                TCP.DownloadFileAsync(New Uri(LnkDownload), DrasanexTempDir & "\" & FileDownload)
                btnDownload.Text = "Interrompi download"
            Catch ex As Exception
                MessageBox.Show("Errore! " + ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            '------Cancella il download-------
            TCP.CancelAsync()
            btnDownload.Text = "&Scarica e importa file SRTM3"
            '-----------------------------------
        End If

    End Sub

    Private Sub PrgChngd(sender As Object, e As DownloadProgressChangedEventArgs) Handles TCP.DownloadProgressChanged
        ProgBar.Value = e.ProgressPercentage
        Dim Dim01 As String
        ' 1073741824 is 1024³ bytes. Below it sizes are shown in MB, so 1572864 bytes displays as
        ' "1.5 MB".
        If e.TotalBytesToReceive > 1073741824 Then
            Dim01 = Math.Round(e.TotalBytesToReceive / 1024 / 1024 / 1024, 2) & " GB"
        Else
            Dim01 = Math.Round(e.TotalBytesToReceive / 1024 / 1024, 2) & " MB"
        End If

        Label3.Text = Dim01 'I Dim totali
        Dim Dim02 As String
        If e.BytesReceived > 1073741824 Then
            Dim02 = Math.Round(e.BytesReceived / 1024 / 1024 / 1024, 2) & " GB"
        Else
            Dim02 = Math.Round(e.BytesReceived / 1024 / 1024, 2) & " MB"
        End If
        Label4.Text = Dim02 'I Dim scaricate
        Label5.Text = e.ProgressPercentage & "%" 'Percentuale competata
    End Sub

    Private Sub PrgComplete(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles TCP.DownloadFileCompleted
        ' A cancelled download and a failed one produce the same message, and neither is
        ' extracted.
        If e.Cancelled OrElse e.Error IsNot Nothing Then
            MessageBox.Show("Errore! Il download non è stato completato!", "Errore!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Il Download è stato completato con successo!", "Download Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            '-------Estrai il file zip-------
            If File.Exists(DrasanexTempDir & "\" & FileDownload()) Then

                Cursor.Current = Cursors.WaitCursor
                ' DeleteZip is True, so the archive is removed after a successful extraction.
                ExtractZip(DrasanexTempDir & "\" & FileDownload(), DrasanexTempDir, True)
                Cursor.Current = Cursors.Default
                '----------------------------------
            End If
        End If
        btnDownload.Enabled = True
        btnDownload.Text = "&Scarica e importa file SRTM3"
        ProgBar.Value = 0
        Label3.Text = ""
        Label4.Text = ""
        Label5.Text = ""
        ' If the extracted .hgt is absent, the form stays open so another mirror can be tried.
        If IO.File.Exists(DrasanexTempDir & "\" & FileHGT) Then Me.Hide()
    End Sub
    ''' <summary>
    ''' Extracts files from a compressed .Zip file to a specified location.
    ''' </summary>
    ''' <param name="SourceFileName">The full path, including file name, of the .Zip file to extract. Must be a .Zip or exception will be thrown</param>
    ''' <param name="DestinationFolderName">The full path to the destination of the extract.</param>
    ''' <param name="DeleteZip">If true, will delete the .Zip upon completion of extract, optional, Default false.</param>

    Private Sub ExtractZip(SourceFileName As String, DestinationFolderName As String, Optional DeleteZip As Boolean = False)
        ' Any exception while reading or writing shows a message and returns before the delete
        ' step, so the zip is kept.
        Try
            Using ObjZipStream = New ZipInputStream(File.OpenRead(SourceFileName)) 'ZipInputStream class representing input stream of Zip file
                Dim ObjEntry As ZipEntry = ObjZipStream.GetNextEntry()
                Do Until IsNothing(ObjEntry)
                    ' Entries whose resolved path leaves the destination folder, such as
                    ' "..\x.hgt", are skipped without being written.
                    If Not IsInsideFolder(DestinationFolderName, DestinationFolderName + "\" + ObjEntry.Name) Then
                        ObjEntry = ObjZipStream.GetNextEntry()
                        Continue Do
                    End If
                    Dim DirectoryName As String = Path.GetDirectoryName(ObjEntry.Name)
                    Dim FileName As String = Path.GetFileName(ObjEntry.Name)

                    ' Subfolders recorded in the entry name are created first so File.Create can
                    ' succeed.
                    If DirectoryName.Length > 0 Then Directory.CreateDirectory(DestinationFolderName + "\" + DirectoryName)

                    If FileName <> String.Empty Then
                        Using ObjStreamWriter As FileStream = File.Create(DestinationFolderName + "\" + ObjEntry.Name)
                            Dim size As Integer = 2048
                            ' The upper bound 2048 allocates 2049 bytes; Read returns the bytes
                            ' copied from the current entry and returns 0 at the entry's end,
                            ' which ends the loop.
                            Dim data(size) As Byte

                            Do While True
                                size = ObjZipStream.Read(data, 0, data.Length)
                                If size > 0 Then
                                    ObjStreamWriter.Write(data, 0, size)
                                Else : Exit Do
                                End If
                            Loop
                        End Using
                    End If
                    ObjEntry = ObjZipStream.GetNextEntry()
                Loop
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato! " + ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        If DeleteZip Then File.Delete(SourceFileName) 'If instructed to, delete the .Zip file
    End Sub

    Private Function IsInsideFolder(BaseFolder As String, TargetPath As String) As Boolean
        ' Both paths are normalized by GetFullPath, and the base gets a trailing separator so that
        ' "C:\Temp" does not accept "C:\Temp2\file". The comparison ignores case.
        Dim BaseFull As String = Path.GetFullPath(BaseFolder + "\")
        If Not BaseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then BaseFull += Path.DirectorySeparatorChar
        Return Path.GetFullPath(TargetPath).StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        ' Leaves FileHGT empty after the form closes through this button.
        FileHGT = "" 'Annullato
        Close()
    End Sub

    Private Sub frmSRTM3_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = e.Graphics
        ' The image and the separator line are drawn at fixed coordinates on every repaint.
        g.DrawImage(My.Resources.shuttle_80, 10, 175, 80, 72)
        Using myPen As System.Drawing.Pen = New System.Drawing.Pen(Color.DarkGray, 1)
            Dim formGraphics As Graphics = e.Graphics
            formGraphics.DrawLine(myPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" string from the application's stored settings, with a default for each
    ''' type, and returns Color.Gray on any failure.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Int16) As Color
        Dim Colore As Color
        Try
            Dim StrColore As String
            Dim Verde As Int16, Blu As Int16
            Select Case TypeC
                Case 1
                    StrColore = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    StrColore = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    StrColore = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    StrColore = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    StrColore = "0,0,0"
            End Select
            StrColore = StrColore.Trim()
            ' Red is the text before the first comma, green is the text between the first and last
            ' commas, and blue is the rest. For "218,222,230" the commas are at 3 and 7, so green
            ' is Substring(4, 3), which is "222".
            Dim Rosso As Int16 = CInt(StrColore.Substring(0, StrColore.IndexOf(",")))
            Verde = CInt(StrColore.Substring(StrColore.IndexOf(",") + 1, StrColore.LastIndexOf(",") - StrColore.IndexOf(",") - 1))
            Blu = CInt(StrColore.Substring(StrColore.LastIndexOf(",") + 1))
            ' A component outside 0–255 makes FromArgb throw, and the Catch turns that into gray.
            Colore = Color.FromArgb(Rosso, Verde, Blu)
        Catch ex As Exception
            Colore = Color.Gray
        End Try
        Return Colore
    End Function

End Class
