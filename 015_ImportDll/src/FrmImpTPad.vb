' Steps the user through picking a tablet, one of its storage volumes and a TPad survey folder,
' reached over the MediaDevices library. Mode 1 copies the survey's database, plus one image per
' point folder, into the temp directory. Mode 2 uploads a recharge file and raster files into the
' survey's Recharges folder. The caller sets modo and ThpTempDir, plus NomeJob and FileRaster for
' mode 2, then reads FileImp, FolderImg and NomeJob once the form hides. Every device call looks
' the device up again by the friendly name of the selected list item, connects and disconnects
' inside a Using block. On failure it shows a message and re-enables the back and close buttons.
Imports MediaDevices
Imports System.IO
Imports ConfigLib
Imports System.Windows.Forms

Public Class FrmImpTPad

    ''' <summary>
    ''' Path of the imported .tpddb: the temp copy after a device import, or the picked file after a
    ''' direct import. It is cleared when the user closes or cancels, so the caller can tell that
    ''' nothing was imported.
    ''' </summary>
    Public FileImp As String
    ''' <summary>
    ''' Temp folder holding one image per point subfolder, named after that subfolder. It is empty
    ''' when the survey has no bl_points attachments.
    ''' </summary>
    Public FolderImg As String
    ''' <summary>
    ''' After an import this holds the survey folder name, or "Nuovo libretto" for a direct file
    ''' import. In mode 2 RicaricaSuLibretto opens it as the local file to upload.
    ''' </summary>
    Public NomeJob As String
    ''' <summary>
    ''' Values other than 1 and 2 run neither branch in Load or in step 1, so the buttons keep their
    ''' designer visibility.
    ''' </summary>
    Public modo As Short '1 import 2 ->ricarica
    ''' <summary>
    ''' Only indices 1 to the upper bound are uploaded, so element 0 is never sent. The array must
    ''' be assigned before a mode 2 recharge, because its upper bound is read unconditionally.
    ''' </summary>
    Public FileRaster() As String 'file da ricaricare 
    ''' <summary>
    ''' Paths are built by appending "\name", so this is expected without a trailing backslash.
    ''' </summary>
    Public ThpTempDir As String 'percorso alla directory temp  di Theodim

    Private Sub FrmImpTPad_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' All three lists share ImageList1, and items pick their icon by index: 0 for devices, 1
        ' for volumes, 2 for surveys.
        ListaTablet.View = View.LargeIcon
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1

        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1

        ListaRilievi.View = View.LargeIcon
        ListaRilievi.MultiSelect = False
        ListaRilievi.LargeImageList = ImageList1

        Me.BackColor = GetColorTheme(1)

        Dim DltWidth As Short
        Dim DltHeight As Short

        ' The differences are the border and title bar sizes. For example, a Width of 400 with a
        ' client width of 384 gives 16, so the form ends 6 px past BtnClose's right and bottom
        ' edges inside the client area.
        DltWidth = Me.Width - Me.ClientRectangle.Width
        DltHeight = Me.Height - Me.ClientRectangle.Height

        Me.Width = BtnClose.Left + BtnClose.Width + DltWidth + 6
        Me.Height = BtnClose.Top + BtnClose.Height + DltHeight + 6


        'visualizzazione pulsanti importa in base a come devo importare 
        '-> se import dallo spool importa_tpad
        'ricarica -> su libretto tramite bridge ricaricatore

        If modo = 1 Then
            ' Mode 1 offers both the device import and a direct pick of a local file. Mode 2 hides
            ' those and shows only the recharge button.
            BtnImpFile.Visible = True
            lbl_istruz.Text = "Seleziona la periferica dove è installato TPad" & vbCrLf & _
                            "o importa direttamente il file"
            BtnRicarica.Visible = False
            BtnImp.Visible = True
        ElseIf modo = 2 Then
            BtnImpFile.Visible = False
            lbl_istruz.Text = "Seleziona la periferica dove è installato TPad" & vbCrLf & _
                            "e premi 'Avanti'"
            BtnRicarica.Visible = True
            BtnImp.Visible = False

        End If

    End Sub

    Private Sub FrmImpTPad_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate

    End Sub

    ''' <summary>
    ''' Paints a 60 px header band in theme colour 2 and gives the label the same colours so it
    ''' blends in. A vertical gradient fills from 6 px above BtnClose to the bottom, and a separator
    ''' line runs along the top edge.
    ''' </summary>
    Private Sub FrmImpTPad_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim pntRect As New Rectangle

        'Disegno rettangolo Superiore
        If True Then

            Using Pb As New SolidBrush(GetColorTheme(2))

                e.Graphics.FillRectangle(Pb, 0, 0, Me.ClientRectangle.Width, 60)
                lbl_istruz.BackColor = Pb.Color
                lbl_istruz.ForeColor = GetColorTheme(4)

            End Using


        End If

        pntRect = New Rectangle(0, BtnClose.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - BtnClose.Top + 6)

        'Disegno rettangolo Inferiore
        Using LinearBrush As New System.Drawing.Drawing2D.LinearGradientBrush(pntRect, Me.BackColor, GetColorTheme(2), 90, False)
            e.Graphics.FillRectangle(LinearBrush, pntRect)

        End Using

        ' The resource bitmap is disposed straight after drawing, on every paint.
        Using img As Bitmap = My.Resources.tpad_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        'Linea Separo

        Using Pn As New Pen(Color.DarkGray, 1)

            e.Graphics.DrawLine(Pn, 0, 0, Me.ClientRectangle.Width, 0)

        End Using

    End Sub


#Region "Eventi interfaccia"

    ''' <summary>
    ''' Fills the device list once the form is visible, so panel 1 has content on first display.
    ''' </summary>
    Private Sub FrmImpTpad_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ListaDevice()
    End Sub

    Private Sub BtnGetDevice_Click(sender As Object, e As EventArgs) Handles BtnGetDevice.Click

        ListaDevice()

    End Sub

    Private Sub BtnClose_Click_1(sender As Object, e As EventArgs) Handles BtnClose.Click

        FileImp = ""

        ' Hidden rather than closed, so the caller can still read the public fields.
        Me.Hide()

    End Sub

    Private Sub BtnPasso1_Click(sender As Object, e As EventArgs) Handles BtnAvanti1.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnAvanti2_Click(sender As Object, e As EventArgs) Handles BtnAvanti2.Click

        ProceduraGuidata(3)

    End Sub

    Private Sub BtnIndietro3_Click(sender As Object, e As EventArgs) Handles BtnIndietro3.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnIndietro2_Click(sender As Object, e As EventArgs) Handles BtnIndietro2.Click
        ProceduraGuidata(1)
    End Sub

    Private Sub BtnImp_Click(sender As Object, e As EventArgs) Handles BtnImp.Click

        CopiaFile()

    End Sub

    Private Sub BtnRicarica_Click(sender As Object, e As EventArgs) Handles BtnRicarica.Click

        ' The form only closes after a successful upload. On failure it stays open so the user can
        ' retry.
        If RicaricaSuLibretto() = True Then
            Me.Close()
        End If

    End Sub

#End Region

#Region "Gestione periferica"

    ''' <summary>
    ''' Only friendly names are listed, and later steps resolve the device with First on a name
    ''' match. Two devices with the same name therefore always resolve to the first one enumerated.
    ''' If enumeration throws, the list is not cleared and keeps its old items.
    ''' </summary>
    Private Sub ListaDevice()
        Dim Devices As IEnumerable(Of MediaDevice)

        Try
            Devices = MediaDevice.GetDevices
            ListaTablet.Items.Clear()

            For Each Device In Devices

                ListaTablet.Items.Add(Device.FriendlyName, 0)

            Next

        Catch ex As Exception

            MessageBox.Show("Errore nel caricamento dei dispositivi. Verificare che il tablet sia collegato e di aver attivato il tasferimento dei file via USB. (" & ex.Message & ")", _
                            "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

        End Try


    End Sub

    Private Sub ListaDischi()

        Try

            ' First throws when the selected device is no longer enumerated. The Catch below
            ' reports it as a volume loading error.
            Using DevTab As MediaDevice = (From devi In MediaDevice.GetDevices Where devi.FriendlyName = ListaTablet.SelectedItems(0).Text).First

                ' collego e ottengo la lista dei file collegati 
                DevTab.Connect()

                'seleziono le periferiche
                Dim Volumi() As MediaDriveInfo
                Volumi = DevTab.GetDrives

                ListaMemorie.Items.Clear()

                For Each Volume In Volumi
                    ' The volume label is later used as the root folder of every device path, as
                    ' "\" followed by the label.
                    ListaMemorie.Items.Add(Volume.VolumeLabel, 1)
                Next

                DevTab.Disconnect()

            End Using

        Catch ex As Exception

            MessageBox.Show("Errore nel caricamento delle memorie. Verificare che il tablet non sia in Standby e che sia attivato " & _
                            "il trasferimento dei file via USB (" & ex.Message & ")", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True


        End Try

    End Sub

    ''' <summary>
    ''' Lists the subfolders of the configured TPad projects folder on the chosen volume. A
    ''' subfolder appears only if it directly contains at least one .tpddb file.
    ''' </summary>
    Private Sub ListaLavori()

        Dim Jobs As IEnumerable(Of MediaDirectoryInfo)

        Try
            Using DevTab As MediaDevice = (From devi In MediaDevice.GetDevices Where devi.FriendlyName = ListaTablet.SelectedItems(0).Text).First

                ' collego e ottengo la lista dei file collegati 
                DevTab.Connect()

                Jobs = DevTab.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & _
                                                ConfigManager.GetSetting("TPadProj", "\Android\data\it.garmelor.tpad\Books")).EnumerateDirectories("*.*", _
                                                 SearchOption.TopDirectoryOnly)

                ListaRilievi.Items.Clear()

                For Each Job As MediaDirectoryInfo In Jobs

                    Dim Jtd As IEnumerable(Of MediaFileInfo)

                    Jtd = DevTab.GetDirectoryInfo(Job.FullName).EnumerateFiles("*.tpddb", SearchOption.TopDirectoryOnly)


                    Try

                        ' Count is evaluated inside its own Try, so a folder that fails to
                        ' enumerate is skipped silently while the rest of the list still loads.
                        If Jtd.Count > 0 Then

                            ListaRilievi.Items.Add(Job.Name, 2)

                        End If

                    Catch ex As Exception

                    End Try


                Next


                DevTab.Disconnect()

            End Using


        Catch ex As Exception

            MessageBox.Show("Errore nel caricamento dei lavori " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Step 1 shows the device panel, step 2 the volume panel and step 3 the survey panel. Steps 2
    ''' and 3 first require a selection in the previous list and otherwise stay on the current
    ''' panel. Each step reloads its list from the device, so returning to a step refreshes it.
    ''' </summary>
    Private Sub ProceduraGuidata(ByVal passo As Short)

        Select Case passo

            Case 1

                Panel1.BringToFront()

                ListaDevice()


                If modo = 1 Then

                    lbl_istruz.Text = "Seleziona la periferica dove è installato TPad" & vbCrLf & _
                            "o importa direttamente il file"

                ElseIf modo = 2 Then

                    lbl_istruz.Text = "Seleziona la periferica dove è installato TPad" & vbCrLf & _
                            "e premi 'Avanti'"

                End If


            Case 2

                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show("Selezionare una periferica dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    lbl_istruz.Text = "Seleziona la memoria principale"


                End If

                Panel2.BringToFront()

                'carico le memorie collegate sul Tablet
                ListaDischi()


            Case 3

                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show("Selezionare una memoria dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else

                    If modo = 1 Then

                        lbl_istruz.Text = "Seleziona il rilievo da importare" & vbCrLf & _
                    "( N.B: Il rilievo NON deve essere aperto su TPad )"
                    ElseIf modo = 2 Then

                        lbl_istruz.Text = "Seleziona il rilievo dove ricaricare le entità selezionate"

                    End If

                End If

                Panel3.BringToFront()

                'carico i rilievi in memoria
                ListaLavori()


        End Select

    End Sub

#End Region

#Region "Copia file"

    ''' <summary>
    ''' Needs a survey selected. Back and close are disabled for the transfer and re-enabled on
    ''' every path that does not hide the form.
    ''' </summary>
    Private Sub CopiaFile()

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare il rilievo da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        BtnIndietro3.Enabled = False
        BtnClose.Enabled = False

        Try

            Using DevTab As MediaDevice = (From devi In MediaDevice.GetDevices Where devi.FriendlyName = ListaTablet.SelectedItems(0).Text).First

                DevTab.Connect()

                Dim TpaDir As MediaDirectoryInfo
                ' The folder is "\" + volume label + TPadProj setting + "\" + survey name. The
                ' setting's default starts with a backslash, so the pieces join without doubling.
                TpaDir = DevTab.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & _
                                                 ConfigManager.GetSetting("TPadProj", "\Android\data\it.garmelor.tpad\Books") & "\" & _
                                                 ListaRilievi.SelectedItems(0).Text)

                'controllo esistenza file _.tpddb

                If DevTab.FileExists(TpaDir.FullName & "\" & "_.tpddb") Then

                    'controllo se il file è bloccato dall'editing su tablet

                    If DevTab.FileExists(TpaDir.FullName & "\" & "_.tpddb.busy") Then
                        ' A "_.tpddb.busy" file beside the database means the survey is open on
                        ' the tablet, and the import is refused.
                        MessageBox.Show("Il lavoro selezionato risulta aperto su TPad. " & _
                                        "Chiudere il lavoro su TPad per procedere con l'importazione", _
                                        "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        DevTab.Disconnect()
                        BtnIndietro3.Enabled = True
                        BtnClose.Enabled = True
                        Exit Sub
                    Else

                        'download file 

                        Dim FileStr As New MemoryStream

                        ' The whole database is read into memory before anything is written
                        ' locally.
                        DevTab.DownloadFile(TpaDir.FullName & "\" & "_.tpddb", FileStr)

                        'creo il nuovo file 

                        If System.IO.File.Exists(ThpTempDir & "\tpad_project.tpddb") = True Then
                            ' The temp file has a fixed name, so each import replaces the previous
                            ' copy.
                            System.IO.File.Delete(ThpTempDir & "\tpad_project.tpddb")
                        End If

                        Dim NewFileDwg As New FileStream(ThpTempDir & "\tpad_project.tpddb", FileMode.Create, IO.FileAccess.Write)

                        FileStr.WriteTo(NewFileDwg)
                        FileStr.Close()
                        FileStr.Dispose()

                        NewFileDwg.Close()
                        NewFileDwg.Dispose()


                        DevTab.Disconnect()

                        ' Set only after the file has been fully written, and just before the
                        ' images are fetched.
                        FileImp = ThpTempDir & "\tpad_project.tpddb"

                        NomeJob = ListaRilievi.SelectedItems(0).Text

                        'gestione immagini tpad 
                        CopiaCartellaImmagini()

                        Cursor.Current = Cursors.Default

                        ' CopiaCartellaImmagini handles its own errors, so an image failure still
                        ' ends here with FileImp set and FolderImg empty.
                        Me.Hide()

                    End If

                Else

                    ' When the folder has no "_.tpddb" file, the form just returns to the survey
                    ' list, with no message.
                    DevTab.Disconnect()
                    Cursor.Current = Cursors.Default
                    BtnIndietro3.Enabled = True
                    BtnClose.Enabled = True

                End If

            End Using


        Catch ex As Exception

            Cursor.Current = Cursors.Default

            MessageBox.Show("Errore nel download del lavoro " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

        End Try

    End Sub


    ''' <summary>
    ''' Walks every subfolder of the survey's Attachments\bl_points recursively. From each one it
    ''' downloads only the first .jpg found and saves it as imgtpad\&lt;subfolder&gt;.jpg. For
    ''' example, P12 holding a.jpg and b.jpg yields imgtpad\P12.jpg from whichever file is
    ''' enumerated first. Subfolders with the same name at different depths overwrite each other's
    ''' image.
    ''' </summary>
    Private Sub CopiaCartellaImmagini()

        Dim Jbf As IEnumerable(Of MediaDirectoryInfo)

        Try
            ' Cleared first, so any early exit or exception leaves the caller with no image
            ' folder.
            FolderImg = ""

            Using DevTab As MediaDevice = (From devi In MediaDevice.GetDevices Where devi.FriendlyName = ListaTablet.SelectedItems(0).Text).First

                DevTab.Connect()

                'Existed
                If Not DevTab.DirectoryExists("\" & ListaMemorie.SelectedItems(0).Text & _
                                                 ConfigManager.GetSetting("TPadProj", "\Android\data\it.garmelor.tpad\Books") & _
                                                 "\" & ListaRilievi.SelectedItems(0).Text & "\Attachments\bl_points") Then
                    ' With no attachment folder the import continues without images.
                    FolderImg = "" : DevTab.Disconnect() : DevTab.Dispose() : Exit Sub
                End If

                Jbf = DevTab.GetDirectoryInfo("\" & ListaMemorie.SelectedItems(0).Text & _
                                                 ConfigManager.GetSetting("TPadProj", "\Android\data\it.garmelor.tpad\Books") & _
                                                 "\" & ListaRilievi.SelectedItems(0).Text & "\Attachments\bl_points").EnumerateDirectories("*.*", _
                                                 SearchOption.AllDirectories)

                'not will exist
                If IsNothing(Jbf) Then FolderImg = "" : DevTab.Disconnect() : DevTab.Dispose() : Exit Sub
                'not images
                If Jbf.Count <= 0 Then FolderImg = "" : DevTab.Disconnect() : DevTab.Dispose() : Exit Sub

                'copia immagini su directory temp 

                If System.IO.Directory.Exists(ThpTempDir & "\imgtpad") = True Then

                    ' The previous run's images are deleted, so the folder only ever reflects the
                    ' current survey.
                    System.IO.Directory.Delete(ThpTempDir & "\imgtpad", True)

                End If

                System.IO.Directory.CreateDirectory(ThpTempDir & "\imgtpad")

                For Each Jb As MediaDirectoryInfo In Jbf

                    Dim Jjg As IEnumerable(Of MediaFileInfo)

                    ' Files are enumerated from the subfolder object itself, and only its top
                    ' level is searched.
                    Jjg = Jb.EnumerateFiles("*.jpg", SearchOption.TopDirectoryOnly)

                    For Each Ji As MediaFileInfo In Jjg

                        Dim Filedown As New MemoryStream
                        Dim NewPath As String

                        DevTab.DownloadFile(Ji.FullName, Filedown)

                        'creo il nuovo file 

                        NewPath = ThpTempDir & "\imgtpad\" & Jb.Name & ".jpg"

                        If System.IO.File.Exists(NewPath) = True Then
                            System.IO.File.Delete(NewPath)
                        End If

                        Dim NewDwg As New FileStream(NewPath, FileMode.Create, IO.FileAccess.Write)

                        Filedown.WriteTo(NewDwg)
                        Filedown.Close()

                        Filedown.Dispose()
                        NewDwg.Close()
                        NewDwg.Dispose()

                        'copia solo la prima 
                        Exit For
                    Next

                Next

                DevTab.Disconnect()

                'cartella con immagini 
                FolderImg = ThpTempDir & "\imgtpad"

            End Using

        Catch ex As Exception

            MessageBox.Show("Errore nel download delle immagini " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

        End Try



    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" setting chosen by index 1 to 7, and any other index gives black. For
    ''' "47,57,71", IndexOf gives 2 and LastIndexOf gives 5, so R = "47", G = Substring(3, 2) = "57"
    ''' and B = "71". Text that is not numeric, has too few commas, or gives a component outside 0
    ''' to 255 ends in the Catch and returns Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Try
            Dim currString As String

            Select Case TypeC

                Case 1
                    currString = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")

                Case 2
                    currString = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")

                Case 3
                    currString = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")

                Case 4
                    currString = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")

                Case 5
                    currString = ConfigLib.ConfigManager.GetSetting("ClrTema", "67,151,29")

                Case 6
                    currString = ConfigLib.ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")

                Case 7
                    currString = ConfigLib.ConfigManager.GetSetting("ClrScuro", "24,25,28")

                Case Else
                    currString = "0,0,0"

            End Select


            currString = currString.Trim
            Dim currR, currG, currB As Short

            currR = CType(currString.Substring(0, currString.IndexOf(",")), Integer)
            currG = CType(currString.Substring(currString.IndexOf(",") + 1, currString.LastIndexOf(",") - currString.IndexOf(",") - 1), Integer)
            currB = CType(currString.Substring(currString.LastIndexOf(",") + 1), Integer)

            Return Color.FromArgb(currR, currG, currB)
        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

#End Region

#Region "Import da file"

    ''' <summary>
    ''' Imports a .tpddb file picked from disk. It looks for images in Attachments\bl_points next to
    ''' that file and copies the first file of each top-level subfolder, whatever its extension,
    ''' into imgtpad as &lt;subfolder&gt;.jpg.
    ''' </summary>
    Private Sub BtnImpFile_Click(sender As Object, e As EventArgs) Handles BtnImpFile.Click

        Dim OpenFileDialog As New System.Windows.Forms.OpenFileDialog


        OpenFileDialog.FileName = ""

        OpenFileDialog.Filter = "File TPad (*.tpddb)|*.tpddb"
        ' With a single filter the dialog reports index 1 after a selection, which is the case
        ' handled below.
        OpenFileDialog.FilterIndex = 0


        If OpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Select Case OpenFileDialog.FilterIndex
                Case 1
                    FileImp = OpenFileDialog.FileName
            End Select

            'cercare nella cartella Attachments/bL_points le immagini e freezarne una 

            FolderImg = FileImp.Substring(0, FileImp.LastIndexOf("\")) & "\Attachments\bl_points"

            If Not System.IO.Directory.Exists(FolderImg) Then
                FolderImg = ""
            Else

                Dim subDirectory() As String
                subDirectory = System.IO.Directory.GetDirectories(FolderImg, "*", IO.SearchOption.TopDirectoryOnly)

                ' Directory.GetDirectories returns an empty array, not Nothing, when there are no
                ' subfolders. In that case the loop does nothing and FolderImg ends up pointing at
                ' an empty imgtpad folder.
                If IsNothing(subDirectory) Then
                    FolderImg = ""
                Else

                    'crea cartella temp con le immagini trovate

                    If System.IO.Directory.Exists(ThpTempDir & "\imgtpad") = True Then

                        System.IO.Directory.Delete(ThpTempDir & "\imgtpad", True)

                    End If

                    System.IO.Directory.CreateDirectory(ThpTempDir & "\imgtpad")


                    For g As Short = 1 To subDirectory.Length

                        Dim ImgFileTP() As String
                        Dim NewPath As String

                        ' Files are sorted by nothing, so "first" means the first in the order the
                        ' file system returns them.
                        ImgFileTP = System.IO.Directory.GetFiles(subDirectory(g - 1), "*.*", IO.SearchOption.TopDirectoryOnly)

                        ' An upper bound of -1 means the subfolder has no files, and it is
                        ' skipped.
                        If ImgFileTP.GetUpperBound(0) >= 0 Then

                            ' The image takes the subfolder's own name, for example
                            ' ...\bl_points\P7 becomes imgtpad\P7.jpg.
                            NewPath = ThpTempDir & "\imgtpad\" & subDirectory(g - 1).Substring(subDirectory(g - 1).LastIndexOf("\") + 1) & ".jpg"

                            If System.IO.File.Exists(NewPath) = True Then
                                System.IO.File.Delete(NewPath)
                            End If

                            System.IO.File.Copy(ImgFileTP(0), NewPath)

                        End If


                    Next

                End If

                'cartella con immagini 
                FolderImg = ThpTempDir & "\imgtpad"

            End If

            NomeJob = "Nuovo libretto"


            OpenFileDialog.Dispose()

            Me.Hide()

        Else

            ' Cancelling clears all three outputs and leaves the form open on the device panel.
            FileImp = ""
            FolderImg = ""
            NomeJob = ""

        End If

        OpenFileDialog.Dispose()


    End Sub

#End Region

#Region "Ricarica su libretto"

    ''' <summary>
    ''' Uploads the NomeJob file as recharge.tpr into &lt;survey&gt;\Bridges\Topografo\Recharges,
    ''' then uploads the FileRaster entries into the same folder under their own file names. Each
    ''' existing target is deleted first, so the new files replace it. Returns True only when every
    ''' upload finishes.
    ''' </summary>
    Private Function RicaricaSuLibretto() As Boolean

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare il rilievo dove ricaricare le misure", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False

        End If

        Cursor.Current = Cursors.WaitCursor

        BtnIndietro3.Enabled = False
        BtnClose.Enabled = False

        Try

            Using DevTab As MediaDevice = (From devi In MediaDevice.GetDevices Where devi.FriendlyName = ListaTablet.SelectedItems(0).Text).First

                DevTab.Connect()

                'cartella dove inserire file di ricarica 
                Dim CartellaRicaricaTpad As String

                CartellaRicaricaTpad = "\" & ListaMemorie.SelectedItems(0).Text & _
                                                ConfigManager.GetSetting("TPadProj", "\Android\data\it.garmelor.tpad\Books") & "\" & _
                                                 ListaRilievi.SelectedItems(0).Text & "\Bridges\Topografo\Recharges\recharge.tpr"

                'cancella file esistenti
                If DevTab.FileExists(CartellaRicaricaTpad) Then
                    DevTab.DeleteFile(CartellaRicaricaTpad)
                End If

                'upload file di testo 
                ' In recharge mode NomeJob carries a file path, not a job name. The file must
                ' already exist, because FileMode.Open throws otherwise and the catch returns
                ' False.
                Using FileToRC As New FileStream(NomeJob, FileMode.Open)
                    DevTab.UploadFile(FileToRC, CartellaRicaricaTpad)
                End Using


                ' An upper bound of 0 means only element 0 exists, so no rasters are sent. For
                ' FileRaster = {x, "C:\r\a.tif", "C:\r\b.tif"}, the loop uploads Recharges\a.tif
                ' and Recharges\b.tif.
                If FileRaster.GetUpperBound(0) > 0 Then

                    'ricarica su tPad di immagini collegate 
                    For y As Short = 1 To FileRaster.GetUpperBound(0)

                        Dim Path As String

                        Path = "\" & ListaMemorie.SelectedItems(0).Text & _
                                                ConfigManager.GetSetting("TPadProj", "\Android\data\it.garmelor.tpad\Books") & "\" & _
                                                 ListaRilievi.SelectedItems(0).Text & "\Bridges\Topografo\Recharges\" & FileRaster(y).Substring(FileRaster(y).LastIndexOf("\") + 1)

                        'cancella file esistenti
                        If DevTab.FileExists(Path) Then
                            DevTab.DeleteFile(Path)
                        End If

                        'upload di immagine 
                        Using ImgToRC As FileStream = New FileStream(FileRaster(y), FileMode.Open)

                            DevTab.UploadFile(ImgToRC, Path)


                        End Using

                    Next

                End If


                DevTab.Disconnect()

            End Using


        Catch ex As Exception

            ' Any failure, such as a local file that cannot be opened, lands here. Files uploaded
            ' before the failure stay on the tablet.
            Cursor.Current = Cursors.Default

            MessageBox.Show("Errore nel download del lavoro " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

            Return False


        End Try

        ' Reached only after all uploads and the disconnect. The caller then closes the form.
        Return True 'posso chiudere 
    End Function

#End Region



End Class
