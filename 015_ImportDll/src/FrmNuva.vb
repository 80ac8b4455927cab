' Runs a step-by-step import of a survey project. The user picks a portable device through the
' MediaDevices library, then one of its drives, then a .tw project file from a configured folder,
' or picks a local .tw file instead. The file is read as an SQLite database, and the rows of its
' TbSurveyPoint table become the shared Libretto record: GPS reference stations with baselines,
' lat/long points and local XYZ points. CreaFileTHR then writes that record as a tagged text file
' at FileTHR. The calls must run in the order ListaDevice, ListaDischi, ListaLavori, ImportaFile,
' the SQLite import, CreaFileTHR. The form hides itself instead of closing, so FileTHR and
' ElabAuto stay readable afterwards.
Imports System.IO
Imports System.Data.SQLite
Imports MediaDevices
Imports ConfigLib


''' <summary>
''' Each import rebuilds the form-level Libretto record, and each later step changes that record in
''' place. The order of the calls therefore matters: grouping by reference, then duplicate removal,
''' then base handling, then the VRS tag, then writing the file.
''' </summary>
Public Class FrmNuva

    'Struttura per il salvataggio del formato
    Private Structure Formati
        Dim NomeFormato As String 'Nome formato
        Dim FileEsempio As String 'Nome del file di esempio
        Dim Filter As String 'Filtro estensioni per il selezionatore
        Dim id As Short 'ID del formato
        Dim DirHelp As String 'Directory della guida in linea per ora non usato
        Dim OpAgg1 As String 'Opzione da passare 1
        Dim OpAgg2 As String 'Opzione da passare 2
        Dim OpAgg3 As String 'Opzione da passare 3
        Dim OpAgg4 As String 'Opzione da passare 4
        Dim OpAgg5 As String 'Opzione da passare 5
        Dim OpAgg6 As String 'Opzione da passare 6
        Dim OpAgg7 As String 'Opzione da passare 7
        Dim OpEsp As Short 'Opzione per creare un file di esempio
        Dim Tipo As Short 'Tipo di programma --> Entrambe (Criptcom e Oscar) = 0; solo criptcom = 1; solo Oscar = 2
    End Structure

    ''' <summary>
    ''' Every array in this record and in its nested structures is used from index 1. Element 0
    ''' stays empty, so an upper bound of 0 means the list is empty, and every loop runs from 1 To
    ''' GetUpperBound(0).
    ''' </summary>
    Private Libretto As LibrettoMisureTot
    Private EntCAD() As EntitaCAD


    ''' <summary>
    ''' Shared output buffer for estrai. Each call replaces its contents, so a caller must read
    ''' StrEstr before calling estrai again.
    ''' </summary>
    Private StrEstr() As String
    ''' <summary>
    ''' Filled by ListaLavori and trimmed to the number of .tw entries kept. When none are found it
    ''' becomes a zero-length array (upper bound -1), so the search loop in ImportaFile does not run
    ''' and the user is told to select a survey.
    ''' </summary>
    Private ListLavoriNuva() As MediaFileInfo


    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure

    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    ''' <summary>
    ''' One total-station setup. The point arrays are parallel: CreaFileTHR reads the name, azimuth,
    ''' zenith, distance, prism height, description and code of a point at the same index j.
    ''' </summary>
    Private Structure LibrettoTPS
        Dim NomeStaz As String
        Dim HStaz As Single
        Dim DescrStaz As String
        Dim NomePtoRil() As String
        Dim AzimPtoRil() As Single
        Dim ZenPtoRil() As Single
        Dim DistPtoRil() As Single
        Dim HPrPtoRil() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    ''' <summary>
    ''' One GPS reference station. Its per-point arrays are parallel and start at index 1. Every
    ''' place that adds a point resizes all fourteen arrays together, because CreaFileTHR reads each
    ''' of them at the same index. If one array were left shorter, writing the file would fail.
    ''' </summary>
    Private Structure LibrettoGPS
        Dim NomeStaz As String
        Dim HBase As Single
        Dim DescrStaz As String
        Dim Geocentriche As Co3D
        Dim DataInizio As String
        Dim OraInizio As String
        Dim DataFine As String
        Dim OraFine As String
        ''' <summary>
        ''' CreaFileTHR writes "BAS" when this is True and "RTK" otherwise. Mono_Doppia likewise
        ''' picks "L1" (True) or "L2" (False).
        ''' </summary>
        Dim Base_RTK As Boolean
        Dim Mono_Doppia As Boolean
        Dim NomePtoRil() As String
        ''' <summary>
        ''' The point's geocentric position minus the station's Geocentriche, stored per component.
        ''' </summary>
        Dim BaselinePtoRil() As Co3D
        Dim HAntenna() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
        ''' <summary>
        ''' Six comma-separated values with dot decimals, normalised by VerificaMatrice.
        ''' </summary>
        Dim Matrice() As String
        Dim Pdop() As Single
        Dim Gdop() As Single
        Dim Hprec() As Single
        Dim Vprec() As Single
        Dim NSat() As Short
        Dim Qual() As Short
        Dim DataRil() As String
        Dim OraRil() As String
    End Structure
    Private Structure LibrettoAllin
        Dim PtoStart As String
        Dim PtoEnd As String
        Dim AngCorr As Single
        Dim DescrAllin As String
        Dim Strumentale As Boolean
        Dim NomePtoRil() As String
        Dim Distanza() As Single
        Dim Squadro() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    ''' <summary>
    ''' Lat and long are held in radians, because the import multiplies the degree values read from
    ''' the table by pi/180. CreaFileTHR writes them in radians as well.
    ''' </summary>
    Private Structure LibrettoLatLong
        Dim NomePtoRil As String
        Dim LatPtoRil As Double
        Dim LongPtoRil As Double
        Dim HEllPtoRil As Single
        Dim HAnt As Single
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
        Dim PDop As Single
        Dim GDop As Single
        Dim HPrec As Single
        Dim VPrec As Single
        Dim Matrice As String
        Dim NSat As Short
        Dim Qual As Short
        Dim DataRil As String
        Dim OraRil As String
    End Structure
    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure
    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure
    ''' <summary>
    ''' The transformation fields from TipoTrasfGPS to FalsaOrigine are written one per line, in a
    ''' fixed order, in the #rifgps# and #falsaorigine# sections. Changing the order of those writes
    ''' changes the file layout.
    ''' </summary>
    Private Structure LibrettoMisureTot
        Dim Titolo As String
        Dim Annotazioni As String
        Dim LibGPS() As LibrettoGPS
        Dim LibStaz() As LibrettoTPS
        Dim LibAllin() As LibrettoAllin
        Dim LibLatLong() As LibrettoLatLong
        Dim LibXYZ() As LibrettoXYZ
        Dim LibLivell() As LibrettoLivell
        Dim Inquadramenti() As LibrettoInquadramenti
        Dim DataOra As String
        Dim TipoTrasfGPS As Short
        Dim Param1 As Double
        Dim Param2 As Double
        Dim Param3 As Double
        Dim Param4 As Double
        Dim Param5 As Double
        Dim Param6 As Double
        Dim Param7 As Double
        Dim FusoUTM As Short
        Dim RifGPS As Short
        Dim TipoAltiGPS As Short
        Dim OndulMedia As Single
        Dim FattScala As Double
        Dim Traslazione As Co3D
        Dim Rotazione As Double
        Dim FalsaOrigine As Co2D
    End Structure

    ''' <summary>
    ''' Working copy of one TbSurveyPoint row. PosLoc holds E, N, H; Lat and Lon are in radians;
    ''' PosBase is the geocentric position of the row's reference base, set only when Reference is
    ''' not empty.
    ''' </summary>
    Private Structure PuntoGPS
        Dim Nome As String
        Dim Lat As Double
        Dim Lon As Double
        Dim H_Ell As Single
        Dim PosLoc As Co3D
        Dim Descr As String
        Dim Code As String
        Dim H_Ant As Single
        ''' <summary>
        ''' Allocated with indices 0 to 6 for each row read. Only elements 1 to 6 are copied into
        ''' the Matrice strings.
        ''' </summary>
        Dim MatrixVarCov() As Single
        Dim Reference As String
        Dim PosBase As Co3D
        Dim V_Prec As Single
        Dim H_Prec As Single
        Dim Pdop As Single
        Dim Gdop As Single
        Dim NSat As Short
        Dim Qual As Short
        Dim DateTime As String
        Dim TipoPunto As Short 'N.B: 0=Stazione occupata; 1=Punto rilevato; 2=Punto nota; 3=Punto teorico rilevato; 4=Punto teorico noto
        Dim PtoId1 As String
        Dim PtoId2 As String
        Dim DataRil As String
        Dim OraRil As String
        Dim Risorsa As String
    End Structure

    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure

    Private Structure EntitaCAD
        Dim Tipo As Short
        Dim idEnt As String
        Dim Numv As Short
        Dim ListPoint() As String
        Dim Flag As Short
        Dim Stri As String
        Dim Layer As String
        Dim Colore As Short
        Dim TipoLinea As Short
        Dim Dato1 As Single
        Dim Dato2 As Single
    End Structure

    Private _FileTHR As String
    ''' <summary>
    ''' Output path written by CreaFileTHR. BtnClose sets it to an empty string, so an empty value
    ''' after the form hides means no file was produced.
    ''' </summary>
    Public Property FileTHR() As String
        Get
            Return _FileTHR
        End Get
        Set(ByVal value As String)
            _FileTHR = value
        End Set
    End Property


    Private _ThpTempDir As String
    ''' <summary>
    ''' Folder that receives the downloaded copy of the project. The copy always gets the same fixed
    ''' name, so each download replaces the previous one.
    ''' </summary>
    Public Property ThpTempDir() As String
        Get
            Return _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property


    Private _ElabAuto As Boolean
    ''' <summary>
    ''' Set from the OpElabLib checkbox only after a successful import and file write. It keeps its
    ''' previous value when the user cancels.
    ''' </summary>
    Public Property ElabAuto() As Boolean
        Get
            Return _ElabAuto
        End Get
        Set(ByVal value As Boolean)
            _ElabAuto = value
        End Set
    End Property

    Private _JobImgFolder As String
    Public Property JobImgFolder() As String
        Get
            Return _JobImgFolder
        End Get
        Set(ByVal value As String)
            _JobImgFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Each list shows large icons from ImageList1, with image 0 for devices, 1 for drives and the
    ''' "rilievo_nuwa" key for projects, and allows one selection because later steps read
    ''' SelectedItems(0).
    ''' </summary>
    Private Sub FrmNuva_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.ListaTablet.View = View.LargeIcon
        Me.ListaTablet.MultiSelect = False
        Me.ListaTablet.LargeImageList = Me.ImageList1

        Me.ListaMemorie.View = View.LargeIcon
        Me.ListaMemorie.MultiSelect = False
        Me.ListaMemorie.LargeImageList = Me.ImageList1

        Me.ListaRilievi.View = View.LargeIcon
        Me.ListaRilievi.MultiSelect = False
        Me.ListaRilievi.LargeImageList = Me.ImageList1

        Me.BackColor = GetColorTheme(1)

        ' Window size minus client size gives the frame and title-bar thickness. This lets the
        ' client area be sized exactly.
        Dim BordoX As Short = Me.Width - Me.ClientRectangle.Width
        Dim BordoY As Short = Me.Height - Me.ClientRectangle.Height

        ' Fits the window to BtnClose's bottom-right corner plus a 6-pixel margin. For example,
        ' with Left 500, Width 100 and a 16-pixel frame, the width becomes 500+100+16+6 = 622.
        Me.Width = Me.BtnClose.Left + Me.BtnClose.Width + BordoX + 6
        Me.Height = Me.BtnClose.Top + Me.BtnClose.Height + BordoY + 6
        ' Restores the three option checkboxes saved by SalvaOpzioni on an earlier use.
        CaricaOpzioni()
    End Sub

    ''' <summary>
    ''' Saves the options every time the form loses activation, including when it hides after an
    ''' import. Each save writes the settings file.
    ''' </summary>
    Private Sub FrmNuva_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        SalvaOpzioni()
    End Sub
    ''' <summary>
    ''' Gestione grafitca e uso del bottone singolo
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmNuva_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        ' Fills a 60-pixel band across the top in theme colour 2. The instruction label gets the
        ' same background and the theme text colour, so it blends into the band.
        Using br As New SolidBrush(GetColorTheme(2))
            e.Graphics.FillRectangle(br, 0, 0, Me.ClientRectangle.Width, 60)
            Me.lbl_istruz.BackColor = br.Color
            Me.lbl_istruz.ForeColor = GetColorTheme(4)
        End Using

        ' Draws the 48x48 resource icon at (10,4), inside the band.
        Using img As Bitmap = My.Resources.nuva_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        Using p As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(p, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' The device list is filled when the form first appears, and again on BtnGetDevice or when
    ''' going back to step 1.
    ''' </summary>
    Private Sub FrmNuva_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ListaDevice()
    End Sub

    Private Sub BtnGetDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGetDevice.Click
        ListaDevice()
    End Sub

    ''' <summary>
    ''' Hides instead of closing, so the form and its settings survive for the next time it is
    ''' shown.
    ''' </summary>
    Private Sub BtnClose_Click_1(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClose.Click
        Me.FileTHR = ""
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The forward and back buttons only call ProceduraGuidata with the target step. That method
    ''' checks that the previous list has a selection before moving on.
    ''' </summary>
    Private Sub BtnPasso1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAvanti1.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnAvanti2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAvanti2.Click
        ProceduraGuidata(3)
    End Sub

    Private Sub BtnIndietro3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIndietro3.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnIndietro2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIndietro2.Click
        ProceduraGuidata(1)
    End Sub

    ''' <summary>
    ''' Download, SQLite import and file writing run in sequence. The form hides only when the first
    ''' two succeed; otherwise it stays open on the survey list. An exception from CreaFileTHR is
    ''' not caught here.
    ''' </summary>
    Private Sub BtnImp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImp.Click
        Dim NomeFilePD As String = ""
        Dim NomeLib As String = ""
        If ImportaFile(NomeFilePD, NomeLib) Then
            If Importa_OscarNuwaDatabase(NomeFilePD) Then
                CreaFileTHR()
                If OpElabLib.Checked Then
                    ElabAuto = True
                Else
                    ElabAuto = False
                End If
                Me.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A local file is passed to the import directly, without the temporary copy used for device
    ''' downloads.
    ''' </summary>
    Private Sub BtnImpFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImpFile.Click
        Dim ofd As New OpenFileDialog With {.FileName = "", .Filter = "File Nuwa (*.tw)|*.tw", .FilterIndex = 0}
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim NomeLib As String = ofd.FileName.Substring(ofd.FileName.LastIndexOf("\") + 1).Replace(".tw", "").Replace(".TW", "")
            ' Success follows the same path as BtnImp: write the file, copy OpElabLib into
            ' ElabAuto, hide. On failure or cancel the dialog is disposed and the form stays open.
            If Importa_OscarNuwaDatabase(ofd.FileName) Then
                CreaFileTHR()
                ofd.Dispose()
                If OpElabLib.Checked Then
                    ElabAuto = True
                Else
                    ElabAuto = False
                End If
                Me.Hide()
            End If
        End If
        ofd.Dispose()
    End Sub

    Private Sub ListaDevice()
        Try
            ' Enumerates every device the MediaDevices library reports and lists each by friendly
            ' name. Any failure is shown as a message, and the close and back buttons are
            ' re-enabled.
            Dim devices As IEnumerable(Of MediaDevice) = MediaDevice.GetDevices
            Me.ListaTablet.Items.Clear()
            For Each xDevice As MediaDevice In devices
                Me.ListaTablet.Items.Add(xDevice.FriendlyName, 0)
            Next
        Catch ex As Exception
            MessageBox.Show("Errore nel caricamento dei dispositivi " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.BtnIndietro3.Enabled = True
            Me.BtnClose.Enabled = True
            Exit Sub
        End Try
    End Sub

    Private Sub ListaDischi()
        Try
            ' The device is found again by matching its friendly name to the selected item. With
            ' two devices of the same name the first one wins. If none matches, First throws and
            ' the catch shows the error. The connection is closed before the Using block disposes
            ' the device.
            Using device As MediaDevice = MediaDevice.GetDevices.First(Function(x) x.FriendlyName = Me.ListaTablet.SelectedItems(0).Text)
                device.Connect()
                Dim drivesInfo As MediaDriveInfo() = device.GetDrives
                Me.ListaMemorie.Items.Clear()
                For Each driveinfo In drivesInfo
                    Me.ListaMemorie.Items.Add(driveinfo.VolumeLabel, 1)
                Next
                device.Disconnect()
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore nel caricamento delle memorie " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.BtnIndietro3.Enabled = True
            Me.BtnClose.Enabled = True
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Lists every .tw file found recursively under the project folder of the chosen drive and
    ''' shows the wait cursor meanwhile. Any exception resets the cursor and shows the error.
    ''' </summary>
    Private Sub ListaLavori()
        Try
            Cursor.Current = Cursors.WaitCursor
            Using device As MediaDevice = MediaDevice.GetDevices.First(Function(x) x.FriendlyName = Me.ListaTablet.SelectedItems(0).Text)
                device.Connect()
                ' The search root is a backslash, the selected drive's volume label, then the
                ' project-folder setting, whose default is a fixed relative path.
                Dim FilesInfo As IEnumerable(Of MediaFileInfo) = device.GetDirectoryInfo("\" & Me.ListaMemorie.SelectedItems(0).Text & ConfigManager.GetSetting("NuwaDirProj", "\TersusSurvey\Projects")).EnumerateFiles("*.tw", SearchOption.AllDirectories)
                Me.ListaRilievi.Items.Clear()
                ' Sized to the full count first, then trimmed. For example, 5 files with 3 matches
                ' gives 0..4 first; i ends at 2, so the array is trimmed to 0..2.
                ReDim ListLavoriNuva(FilesInfo.Count - 1)
                Dim i As Short = -1
                For Each FileIn As MediaFileInfo In FilesInfo
                    ' The case-insensitive test decides which entries are listed and stored, and
                    ' so the final trim size.
                    If FileIn.Name.ToLower.EndsWith(".tw") Then
                        Me.ListaRilievi.Items.Add(FileIn.Name, "rilievo_nuwa")
                        i += 1
                        ' ListLavoriNuva holds the files in the same order as the list items.
                        ' ImportaFile finds the chosen one by comparing names without regard to
                        ' case.
                        ListLavoriNuva(i) = FileIn
                    End If
                Next
                ReDim Preserve ListLavoriNuva(i)
                device.Disconnect()
            End Using
            Cursor.Current = Cursors.Default

            Me.BringToFront()

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show("Errore nel caricamento dei lavori " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.BtnIndietro3.Enabled = True
            Me.BtnClose.Enabled = True
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Gestisce le schermate dell'importazione
    ''' </summary>
    ''' <param name="passo">N.1 = Lista tablet; N.2 = Lista memore; N.3 = Lista rilievi</param>
    ''' <remarks></remarks>
    Private Sub ProceduraGuidata(ByVal passo As Short)
        Select Case passo
            Case 1 'Lista tablet
                Me.Panel1.BringToFront()
                ListaDevice()
                ' ChrW(13) and ChrW(10) form a line break, so the instruction takes two lines.
                Me.lbl_istruz.Text = "Seleziona la periferica (tablet) dove è installato Nuwa" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "o importa direttamente il file"
            Case 2 'Lista memorie disponibili
                If Me.ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show("Selezionare una periferica dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Me.lbl_istruz.Text = "Seleziona la memoria principale della periferica (tablet)"
                Me.Panel2.BringToFront()
                ListaDischi()
            Case 3 'Lista rilievi
                If Me.ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show("Selezionare una memoria dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Me.lbl_istruz.Text = "Seleziona il rilievo da importare" & vbCrLf & "( N.B: Il lavoro NON deve essere aperto su Nuwa )"
                Me.Panel3.BringToFront()
                ListaLavori()
        End Select

    End Sub

    ''' <summary>
    ''' Fills the two ByRef outputs with the local path of the downloaded copy and the project name
    ''' without its extension. It returns True only after the copy has been written. It relies on
    ''' the device and survey selections made in the earlier steps.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String, ByRef NomeLib As String) As Boolean

        If Me.ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare il rilievo da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        Try

            ' The device is looked up again by friendly name, as in ListaDischi. The connection is
            ' made only after the chosen file has been found in the array.
            Using device As MediaDevice = MediaDevice.GetDevices.First(Function(x) x.FriendlyName = Me.ListaTablet.SelectedItems(0).Text)

                Dim xx As Short
                Dim i As Short = -1
                ' The match is by file name only, ignoring case. With a recursive search, two
                ' projects with the same name in different folders resolve to the first one
                ' stored.
                For xx = 0 To Me.ListLavoriNuva.GetUpperBound(0)
                    If Me.ListLavoriNuva(xx).Name.ToLower = Me.ListaRilievi.SelectedItems(0).Text.ToLower Then
                        i = xx
                        Exit For
                    End If
                Next

                If i = -1 Then
                    MessageBox.Show("Selezionare il rilievo da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                device.Connect()

                ' The whole project is held in memory before anything is written to disk.
                Dim ms As New MemoryStream
                device.DownloadFile(Me.ListLavoriNuva(i).FullName, ms)

                ' A copy left by an earlier import is deleted first, so the fixed path holds only
                ' the current project.
                If File.Exists(ThpTempDir & "\nuwa_project.tw") Then
                    File.Delete(ThpTempDir & "\nuwa_project.tw")
                End If

                Using fileStream = New System.IO.FileStream(ThpTempDir & "\nuwa_project.tw", System.IO.FileMode.Create, System.IO.FileAccess.Write)
                    ms.WriteTo(fileStream)
                    NomeFilePD = ThpTempDir & "\nuwa_project.tw"
                    ' The name is the device file name with ".tw" or ".TW" removed.
                    NomeLib = Me.ListLavoriNuva(i).Name.Replace(".tw", "").Replace(".TW", "")

                    device.Disconnect()

                    ms.Close()
                    ms.Dispose()
                    fileStream.Close()
                    fileStream.Dispose()
                End Using
            End Using
            Return True
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show("Errore nel download del lavoro " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ritorna il colore scelto in caso di errore RGB(128,128,128)
    ''' </summary>
    ''' <param name="TypeC"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        ' Reads an "R,G,B" text setting with a built-in default and parses it around the first and
        ' last comma. For "218,222,230": R is the text before index 3, "218"; G starts at index 4
        ' with length 7-3-1 = 3, "222"; B is the text after index 7, "230".
        Try
            Dim ColStr As String
            Select Case TypeC
                Case 1 'Sfondo della finestra
                    ColStr = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2 'Sfondo bottone singolo e barra dei menu
                    ColStr = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3 'Sfondo del Label
                    ColStr = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4 'Testo del Label
                    ColStr = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5 'Colore tema
                    ColStr = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6 'Colore tema scuro
                    ColStr = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7 'Grigio scuro
                    ColStr = ConfigManager.GetSetting("ClrScuro", "24,25,28")

                Case Else
                    ' An unknown TypeC gives black.
                    ColStr = "0,0,0"
            End Select
            ColStr = ColStr.Trim
            Dim R As Short
            Dim G As Short
            Dim B As Short

            ' Any parse failure gives Gray. For "10,20" both commas are at index 2, so the length
            ' for G is -1 and Substring throws. A component outside 0-255 makes FromArgb throw in
            ' the same way.
            R = CInt(ColStr.Substring(0, ColStr.IndexOf(",")))
            G = CInt(ColStr.Substring(ColStr.IndexOf(",") + 1, ColStr.LastIndexOf(",") - ColStr.IndexOf(",") - 1))
            B = CInt(ColStr.Substring(ColStr.LastIndexOf(",") + 1))

            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Reads the project database into Libretto and returns True when at least one station,
    ''' lat/long point or XYZ point was produced. The work is done in stages: read the rows into
    ''' PuntiGPS, group by reference into GPS stations, collect the unreferenced lat/long points,
    ''' optionally copy local XYZ, then remove duplicates, turn lat/long points into baselines and
    ''' add the VRS tag.
    ''' </summary>
    Private Function Importa_OscarNuwaDatabase(ByVal FileStrum As String) As Boolean

        Dim StringaConn As String
        Dim NumMisGps As Short = 0
        Dim i As Short
        Dim j As Short = 0
        Dim NumMisCAD As Short = 0
        Dim NumLatLong As Short = 0
        Dim NumXYZ As Short = 0
        Dim k As Integer
        Dim pp As Co3D
        Dim Nlay As Short = 0
        Dim CalcPGPS1 As New CalcGPS

        ' Every list is reset to a single empty element, so a second import does not keep points
        ' from the first. Later code reads an upper bound of 0 as empty.
        ReDim Me.EntCAD(Nlay)
        ReDim Me.Libretto.LibStaz(0)
        ReDim Me.Libretto.LibGPS(0)
        ReDim Me.Libretto.LibAllin(0)
        ReDim Me.Libretto.LibLatLong(0)
        ReDim Me.Libretto.LibLivell(0)
        ReDim Me.Libretto.LibXYZ(0)
        ReDim Me.Libretto.Inquadramenti(0)
        Dim NumPuntiGPS As Integer = 0
        Dim NumMaxPunti As Integer
        Dim PuntiGPS() As PuntoGPS
        ReDim PuntiGPS(0)
        Dim NomeStrum As String = "Oscar nuwa controller"
        ' The notes hold a fixed text line and the file name taken after the last backslash.
        Libretto.Annotazioni = "Importazione file formato Nuwa controller" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        Me.Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        '--------------------------------------------------------------------------------------
        'LETTURA DATABASE
        '--------------------------------------------------------------------------------------
        StringaConn = ""
        ' GetDatabaseParam fills the connection string and tests that the file exists and opens.
        ' On failure the import stops here.
        Cursor.Current = Cursors.WaitCursor
        If GetDatabaseParam(StringaConn, FileStrum) = False Then
            Return False
        End If

        Dim connect As SQLiteConnection = Nothing
        Dim dr As SQLiteDataReader = Nothing
        connect = New SQLiteConnection(StringaConn)
        Dim sql As String = "SELECT * FROM TbSurveyPoint"
        Dim cmd As SQLiteCommand = Nothing
        Try
            connect.Open()
            cmd = New SQLiteCommand(sql, connect)
            ' The whole table is read, and each column is reached by its name through Item. A
            ' missing column throws inside the read loop below.
            dr = cmd.ExecuteReader()
        Catch ex As Exception
            MessageBox.Show("File non valido, importazione fallita." & vbCrLf & ex.Message, "Importazione file strumentale", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            If cmd IsNot Nothing Then cmd.Dispose()
            connect.Dispose()
            Return False
        End Try
        ' PuntiGPS starts with 500 slots and grows by 500. Unused slots past the last row stay at
        ' their defaults: empty Reference, zero coordinates, Nothing matrix. The later loops run
        ' to GetUpperBound(0), so these slots must fail every test that leads to a copy.
        NumMaxPunti = 500

        ReDim PuntiGPS(NumMaxPunti)

        Try
            While dr.Read()
                NumPuntiGPS = NumPuntiGPS + 1
                ' For example, row 501 makes NumPuntiGPS 501, which is more than 500, so capacity
                ' becomes 1000 and the array 0..1000, keeping the first 500 rows.
                If NumPuntiGPS > NumMaxPunti Then
                    NumMaxPunti += 500
                    ReDim Preserve PuntiGPS(NumMaxPunti)
                End If

                ' Seven zeros with indices 0 to 6. The matrix strings built later read indices 1
                ' to 6, so each becomes "0,0,0,0,0,0".
                PuntiGPS(NumPuntiGPS).MatrixVarCov = New Single(6) {}

                ' Point and reference names are trimmed and upper-cased. The grouping and the
                ' duplicate checks below rely on this.
                PuntiGPS(NumPuntiGPS).Nome = dr.Item("PointName").ToString.Trim.ToUpper
                PuntiGPS(NumPuntiGPS).Descr = dr.Item("Code").ToString.Trim
                ' Decimal commas become dots before Val, which reads only dot decimals. "12,5"
                ' becomes 12.5, and non-numeric text becomes 0.
                PuntiGPS(NumPuntiGPS).PosLoc.x = Val(dr.Item("E").ToString.Replace(",", "."))
                PuntiGPS(NumPuntiGPS).PosLoc.y = Val(dr.Item("N").ToString.Replace(",", "."))
                PuntiGPS(NumPuntiGPS).PosLoc.z = Val(dr.Item("H").ToString.Replace(",", "."))
                ' Degrees to radians. For example, 45 becomes about 0.785398.
                PuntiGPS(NumPuntiGPS).Lat = Val(dr.Item("Lat84").ToString.Replace(",", ".")) * Math.PI / 180
                PuntiGPS(NumPuntiGPS).Lon = Val(dr.Item("Lon84").ToString.Replace(",", ".")) * Math.PI / 180
                PuntiGPS(NumPuntiGPS).H_Ell = CSng(Val(dr.Item("Height").ToString.Replace(",", ".")))
                PuntiGPS(NumPuntiGPS).Reference = dr.Item("RefBaseName").ToString.Trim.ToUpper
                PuntiGPS(NumPuntiGPS).Pdop = CSng(Val(dr.Item("PDOP").ToString.Replace(",", ".")))
                PuntiGPS(NumPuntiGPS).H_Prec = CSng(Val(dr.Item("HRMS").ToString.Replace(",", ".")))
                PuntiGPS(NumPuntiGPS).V_Prec = CSng(Val(dr.Item("VRMS").ToString.Replace(",", ".")))
                PuntiGPS(NumPuntiGPS).NSat = CShort(Val(dr.Item("USEDSAT").ToString.Replace(",", ".")))
                PuntiGPS(NumPuntiGPS).H_Ant = CSng(Val(dr.Item("AntHeight").ToString.Replace(",", ".")))
                ' The survey date and time of each point are set to the moment of import, not read
                ' from the table.
                Dim DatOraAdd As DateTime = Now
                PuntiGPS(NumPuntiGPS).DataRil = Format(DatOraAdd, "dd/MM/yyyy")
                PuntiGPS(NumPuntiGPS).OraRil = Format(DatOraAdd, "HH:mm:ss")

                If PuntiGPS(NumPuntiGPS).Reference <> "" Then
                    ' Only rows that name a reference get a base position. The base's lat/long, in
                    ' radians, and its altitude are converted to geocentric coordinates in pp,
                    ' which is then copied into PosBase.
                    Dim LatBase As Double = Val(dr.Item("RefBaseLat").ToString.Replace(",", ".")) * Math.PI / 180
                    Dim LongBase As Double = Val(dr.Item("RefBaseLon").ToString.Replace(",", ".")) * Math.PI / 180
                    Dim HEllBase As Single = CSng(Val(dr.Item("RefBaseAlt").ToString.Replace(",", ".")))

                    'Determino le coordinate geocentriche della base
                    CalcPGPS1.GeograficheToGeocentriche(LatBase, LongBase, HEllBase, 3, pp.x, pp.y, pp.z)
                    PuntiGPS(NumPuntiGPS).PosBase = pp
                End If
                Dim Solut As String = dr.Item("Solution").ToString.Trim
                ' A solution value of exactly "5" maps to quality 4, and any other value,
                ' including an empty one, maps to 0.
                If Solut = "5" Then
                    PuntiGPS(NumPuntiGPS).Qual = 4
                Else
                    PuntiGPS(NumPuntiGPS).Qual = 0
                End If


                ' An empty code becomes "nn". Code is always the upper-case form of Descr.
                If PuntiGPS(NumPuntiGPS).Descr = "" Then
                    PuntiGPS(NumPuntiGPS).Descr = "nn"
                End If
                PuntiGPS(NumPuntiGPS).Code = PuntiGPS(NumPuntiGPS).Descr.ToUpper()
            End While
        Catch ex As Exception
            ' A read error keeps the rows read so far. After the message the method goes on and
            ' imports them.
            MessageBox.Show("Errore imprevisto" & vbCrLf & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            dr.Close()
            connect.Close()
        End Try

        dr.Close()
        connect.Close()
        cmd.Dispose()
        connect.Dispose()
        '--------------------------------------------------------------------------------------
        'FINE LETTURA DATABASE
        '--------------------------------------------------------------------------------------
        'Memorizza le bose trovate
        Call MemorizzaReferenceObsato(PuntiGPS)
        'Elaborazione dei punti GPS
        For j = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Counts the points of station j from 1. Every row whose Reference equals the station
            ' name is appended, and all fourteen parallel arrays grow by one together.
            i = 0
            For k = 1 To PuntiGPS.GetUpperBound(0)
                If PuntiGPS(k).Reference = Libretto.LibGPS(j).NomeStaz Then
                    i += 1
                    ReDim Preserve Libretto.LibGPS(j).NomePtoRil(i)
                    ReDim Preserve Libretto.LibGPS(j).BaselinePtoRil(i)
                    ReDim Preserve Libretto.LibGPS(j).HAntenna(i)
                    ReDim Preserve Libretto.LibGPS(j).CodePtoRil(i)
                    ReDim Preserve Libretto.LibGPS(j).DescrPtoRil(i)
                    ReDim Preserve Libretto.LibGPS(j).Matrice(i)
                    ReDim Preserve Libretto.LibGPS(j).Pdop(i)
                    ReDim Preserve Libretto.LibGPS(j).Gdop(i)
                    ReDim Preserve Libretto.LibGPS(j).Hprec(i)
                    ReDim Preserve Libretto.LibGPS(j).Vprec(i)
                    ReDim Preserve Libretto.LibGPS(j).NSat(i)
                    ReDim Preserve Libretto.LibGPS(j).Qual(i)
                    ReDim Preserve Libretto.LibGPS(j).DataRil(i)
                    ReDim Preserve Libretto.LibGPS(j).OraRil(i)

                    Libretto.LibGPS(j).NomePtoRil(i) = PuntiGPS(k).Nome
                    ' Built from matrix elements 1 to 6 of the row. With the zero values set
                    ' above, this gives "0,0,0,0,0,0", which VerificaMatrice returns unchanged.
                    Libretto.LibGPS(j).Matrice(i) = PuntiGPS(k).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibGPS(j).Matrice(i))
                    Libretto.LibGPS(j).Pdop(i) = PuntiGPS(k).Pdop
                    Libretto.LibGPS(j).Gdop(i) = PuntiGPS(k).Gdop
                    Libretto.LibGPS(j).DescrPtoRil(i) = PuntiGPS(k).Descr
                    Libretto.LibGPS(j).CodePtoRil(i) = PuntiGPS(k).Code
                    Libretto.LibGPS(j).Hprec(i) = PuntiGPS(k).H_Prec
                    Libretto.LibGPS(j).Vprec(i) = PuntiGPS(k).V_Prec
                    Libretto.LibGPS(j).NSat(i) = PuntiGPS(k).NSat
                    Libretto.LibGPS(j).Qual(i) = PuntiGPS(k).Qual
                    Libretto.LibGPS(j).HAntenna(i) = PuntiGPS(k).H_Ant
                    Libretto.LibGPS(j).DataRil(i) = PuntiGPS(k).DataRil
                    Libretto.LibGPS(j).OraRil(i) = PuntiGPS(k).OraRil

                    'Determino le coordinate geocentriche del punto
                    CalcPGPS1.GeograficheToGeocentriche(PuntiGPS(k).Lat, PuntiGPS(k).Lon, PuntiGPS(k).H_Ell, 3, pp.x, pp.y, pp.z)
                    ' The baseline is the point's geocentric position minus the station's. For
                    ' example, X 4500010 against a station X 4500000 gives a baseline x of 10.
                    Libretto.LibGPS(j).BaselinePtoRil(i).x = pp.x - Libretto.LibGPS(j).Geocentriche.x
                    Libretto.LibGPS(j).BaselinePtoRil(i).y = pp.y - Libretto.LibGPS(j).Geocentriche.y
                    Libretto.LibGPS(j).BaselinePtoRil(i).z = pp.z - Libretto.LibGPS(j).Geocentriche.z

                End If

            Next
        Next

        NumLatLong = 0

        ' Rows without a reference become lat/long points when latitude or longitude is non-zero.
        ' Rows with both at zero, including the unused slots, are skipped here.
        For k = 1 To PuntiGPS.GetUpperBound(0)
            If PuntiGPS(k).Reference = "" And (PuntiGPS(k).Lat <> 0 Or PuntiGPS(k).Lon <> 0) Then
                NumLatLong = NumLatLong + 1
                ReDim Preserve Libretto.LibLatLong(NumLatLong)
                Libretto.LibLatLong(NumLatLong).NomePtoRil = PuntiGPS(k).Nome
                Libretto.LibLatLong(NumLatLong).LatPtoRil = PuntiGPS(k).Lat
                Libretto.LibLatLong(NumLatLong).LongPtoRil = PuntiGPS(k).Lon
                Libretto.LibLatLong(NumLatLong).HEllPtoRil = PuntiGPS(k).H_Ell
                Libretto.LibLatLong(NumLatLong).HAnt = PuntiGPS(k).H_Ant
                Libretto.LibLatLong(NumLatLong).DescrPtoRil = PuntiGPS(k).Descr
                Libretto.LibLatLong(NumLatLong).CodePtoRil = PuntiGPS(k).Code
                Libretto.LibLatLong(NumLatLong).PDop = PuntiGPS(k).Pdop
                Libretto.LibLatLong(NumLatLong).GDop = PuntiGPS(k).Gdop
                Libretto.LibLatLong(NumLatLong).HPrec = PuntiGPS(k).H_Prec
                Libretto.LibLatLong(NumLatLong).VPrec = PuntiGPS(k).V_Prec
                Libretto.LibLatLong(NumLatLong).NSat = PuntiGPS(k).NSat
                Libretto.LibLatLong(NumLatLong).Matrice = PuntiGPS(k).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(k).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                VerificaMatrice(Libretto.LibLatLong(NumLatLong).Matrice)
                Libretto.LibLatLong(NumLatLong).Qual = PuntiGPS(k).Qual
                Libretto.LibLatLong(NumLatLong).DataRil = PuntiGPS(k).DataRil
                Libretto.LibLatLong(NumLatLong).OraRil = PuntiGPS(k).OraRil
            End If
        Next

        NumXYZ = 0
        ' When OpPuntiNuwa is checked, every row with at least one non-zero E, N or H is also
        ' copied as a local XYZ point. A row can therefore appear both as a GPS or lat/long point
        ' and as an XYZ point.
        If OpPuntiNuwa.Checked Then


            For k = 1 To PuntiGPS.GetUpperBound(0)
                If PuntiGPS(k).PosLoc.x <> 0 Or PuntiGPS(k).PosLoc.y <> 0 Or PuntiGPS(k).PosLoc.z <> 0 Then
                    NumXYZ = NumXYZ + 1
                    ReDim Preserve Libretto.LibXYZ(NumXYZ)
                    Libretto.LibXYZ(NumXYZ).NomePtoRil = PuntiGPS(k).Nome
                    Libretto.LibXYZ(NumXYZ).PosPtoRil = PuntiGPS(k).PosLoc
                    Libretto.LibXYZ(NumXYZ).DescrPtoRil = PuntiGPS(k).Descr
                    Libretto.LibXYZ(NumXYZ).CodePtoRil = PuntiGPS(k).Code
                End If
            Next
        End If
            Libretto.Titolo = NomeStrum

            ' Stations are counted by the LibGPS upper bound, which is 0 only when no row named a
            ' reference.
            If NumMisGps = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And NumMisCAD = 0 And NumLatLong = 0 And NumXYZ = 0 Then
                MessageBox.Show("File non valido, importazione fallita.", "Importazione file strumentale", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' Removal comes before the base handling, so the base-selection dialog lists only
            ' lat/long points not already present as stations or baseline points.
            If OpElimDoppie.Checked Then
                EliminaMisureGpsDoppie()
            End If
            ' Controlla se i punti sono in Lat/Long Se sono in Easting
            ' Northing chiede se il rilievo è su base oppure no
            Call SistemaPuntiLatLongSuBase()
            ' Aggiunge il VRS alla prima base trovata
            Call AggiungiVRS()
            ' Returns True even when the read loop stopped early because of an error.
            Return True

    End Function

    ''' <summary>
    ''' Returns the connection string through StringaConn. A missing file returns False with no
    ''' message; a file that fails a trial open shows the error and returns False.
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, ByVal FileDb As String) As Boolean

        ' Apro il database

        If File.Exists(FileDb) = False Then
            Return False
        End If

        ' The string names the file path and selects SQLite format version 3.
        StringaConn = "Data Source=" & FileDb & ";Version=3;"

        Try
            Using conn As New SQLiteConnection(StringaConn)
                conn.Open()
                conn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore accesso al database " & ex.Message, "Apertura file", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Builds one LibGPS station per distinct reference name, in first-seen order. For example,
    ''' references A, B, A give stations A and B. Each station takes its base coordinates and its
    ''' start date and time from the first row that names it; later rows naming the same base do not
    ''' change them. The point arrays are filled later by the grouping loop.
    ''' </summary>
    Private Sub MemorizzaReferenceObsato(ByVal PuntiLetti() As PuntoGPS)

        Dim j As Integer
        Dim k As Short
        Dim BasiTrovate() As String
        ReDim BasiTrovate(0)
        Dim NumBasi As Short = 0
        Dim DatOra As DateTime

        For j = 1 To PuntiLetti.GetUpperBound(0)
            If PuntiLetti(j).Reference <> "" Then
                For k = 1 To BasiTrovate.GetUpperBound(0)
                    ' An already-seen name jumps to ProxPunto, so it is not added twice.
                    If BasiTrovate(k) = PuntiLetti(j).Reference.ToUpper Then GoTo ProxPunto
                Next
                NumBasi += 1
                ReDim Preserve BasiTrovate(NumBasi)
                BasiTrovate(NumBasi) = PuntiLetti(j).Reference.ToUpper
ProxPunto:
            End If
        Next
        'Una volta identificate tutte le basi vado a memorizzare le caratteristiche delle stazioni fittizie
        ' In questa prima fase non inizializzo l'array delle coordinate dei punti e la matrice
        ' di Variance-Covariance poiche' non conosco a priori il numero di punti rilevati in questa stazione.
        ' Lo faccio in fase di lettura dei punti.
        If NumBasi <> 0 Then
            ReDim Libretto.LibGPS(NumBasi)
            For k = 1 To NumBasi
                Libretto.LibGPS(k).NomeStaz = BasiTrovate(k)
                For j = 1 To PuntiLetti.GetUpperBound(0)
                    If PuntiLetti(j).Reference.ToUpper = Libretto.LibGPS(k).NomeStaz Then
                        Libretto.LibGPS(k).Base_RTK = False
                        Libretto.LibGPS(k).HBase = 0
                        Libretto.LibGPS(k).DescrStaz = "Reference"
                        Libretto.LibGPS(k).Geocentriche = PuntiLetti(j).PosBase

                        If PuntiLetti(j).DateTime <> "" Then
                            ' DateTime is split on spaces and padded to at least four parts. Part
                            ' 0 is tried as a date and part 3 as a time. Parts that fail IsDate
                            ' leave the field unset, and a conversion error falls back to the
                            ' current date and time.
                            estrai(" ", PuntiLetti(j).DateTime, 4)
                            Try
                                If IsDate(StrEstr(0)) Then
                                    DatOra = System.Convert.ToDateTime(StrEstr(0))
                                    Libretto.LibGPS(k).DataInizio = Format(DatOra, "dd/MM/yyyy")
                                End If
                                If IsDate(StrEstr(3)) Then
                                    DatOra = System.Convert.ToDateTime(StrEstr(3))
                                    Libretto.LibGPS(k).OraInizio = Format(DatOra, "HH:mm")
                                End If
                            Catch ex As Exception
                                Libretto.LibGPS(k).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(k).OraInizio = Format(Now, "HH:mm")
                            End Try

                        Else
                            Libretto.LibGPS(k).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(k).OraInizio = Format(Now, "HH:mm")
                        End If

                        ' The end date and time come from the last element of PuntiLetti,
                        ' whichever station that element belongs to.
                        If PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime <> "" Then
                            estrai(" ", PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime, 4)
                            Try
                                If IsDate(StrEstr(0)) Then
                                    DatOra = System.Convert.ToDateTime(StrEstr(0))
                                    Libretto.LibGPS(k).DataFine = Format(DatOra, "dd/MM/yyyy")
                                End If
                                If IsDate(StrEstr(3)) Then
                                    DatOra = System.Convert.ToDateTime(StrEstr(3))
                                    Libretto.LibGPS(k).OraFine = Format(DatOra, "HH:mm")
                                End If
                            Catch ex As Exception
                                Libretto.LibGPS(k).DataFine = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(k).OraFine = Format(Now, "HH:mm")
                            End Try
                        Else
                            Libretto.LibGPS(k).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(k).OraFine = Format(Now, "HH:mm")
                        End If

                        ' Only the first matching row sets the station fields.
                        Exit For
                    End If
                Next
            Next
        End If

    End Sub


    ''' <summary>
    ''' Rewrites a comma-separated matrix string in place. "0,0,0,0,0,0" is returned as is. Any
    ''' count other than 6 or 7 becomes six zeros. Seven values have the first six multiplied by the
    ''' seventh, and six values are reformatted. Both cases give nine decimals with dots, for
    ''' example "1,2,3,4,5,6,0.5" becomes "0.500000000,1.000000000,…,3.000000000".
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)
        'N.B: Gestione varianze covarianze del tipo 6 valori unica matrice ed errore H = 10 Verticale = 20
        'Forse non esiste piu'
        Dim Separators As String() = New String() {","}
        ' The values are split on commas, so each value must already use a dot decimal, as the
        ' callers ensure.
        Dim mySplit() As String = Matrice.Split(Separators, StringSplitOptions.None)
        ' Restituiscono un risultato a 0 la matrice ed è la prima
        ' opzione
        Dim Nvalore As Short
        If Matrice = "0,0,0,0,0,0" Then Exit Sub
        Try
            Nvalore = mySplit.GetUpperBound(0) + 1
        Catch
            Nvalore = 0
            Matrice = "0,0,0,0,0,0"
        End Try
        If Nvalore < 6 Or Nvalore > 7 Then
            Matrice = "0,0,0,0,0,0"
            Exit Sub
        End If
        If Nvalore = 7 Then
            ' Convert.ToString follows the current culture, which may write a decimal comma. The
            ' comma is replaced by a dot before Val reads the value again.
            mySplit(0) = Convert.ToString(Val(mySplit(0)) * Val(mySplit(6))).Replace(",", ".")
            mySplit(1) = Convert.ToString(Val(mySplit(1)) * Val(mySplit(6))).Replace(",", ".")
            mySplit(2) = Convert.ToString(Val(mySplit(2)) * Val(mySplit(6))).Replace(",", ".")
            mySplit(3) = Convert.ToString(Val(mySplit(3)) * Val(mySplit(6))).Replace(",", ".")
            mySplit(4) = Convert.ToString(Val(mySplit(4)) * Val(mySplit(6))).Replace(",", ".")
            mySplit(5) = Convert.ToString(Val(mySplit(5)) * Val(mySplit(6))).Replace(",", ".")

            Matrice = Me.MyOutFormat(Val(mySplit(0)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(1)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(2)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(3)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(4)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(5)), "0.000000000")
            Exit Sub
        End If
        If Nvalore = 6 Then
            Dim i As Short
            For i = 0 To 5
                mySplit(i) = mySplit(i).Replace(",", ".")
            Next
            Matrice = Me.MyOutFormat(Val(mySplit(0)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(1)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(2)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(3)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(4)), "0.000000000") & "," & Me.MyOutFormat(Val(mySplit(5)), "0.000000000")
        End If

    End Sub


    ''' <summary>
    ''' Funzione che estrae da una stringa mysplit con separatore cr restituisce come valore della funzione
    ''' in numero di campi estratti e mette le stringhe ottenute nell'array di stringhe mysplit
    ''' </summary>
    ''' <param name="cr">Carattere separatore</param>
    ''' <param name="StriTot">Stringa da splittare</param>
    ''' <param name="ne">Numero di stringhe da restituire</param>
    ''' <returns>Numero di stringhe estratte</returns>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short
        ' Because StrEstr is padded with empty strings up to ne, a caller can index positions 0 to
        ' ne-1 without checking the count first.
        Dim separators() As String = New String() {cr}
        Dim NumVal As Short
        Dim i As Short

        StrEstr = StriTot.Split(separators, StringSplitOptions.None)

        Try
            NumVal = StrEstr.GetUpperBound(0) + 1
            If ne > NumVal Then
                ' ReDim Preserve adds Nothing elements; the loop below turns them into empty
                ' strings. For example, estrai(" ", "a b", 4) gives "a", "b", "", "" and returns
                ' 4. Extra parts beyond ne are all kept, and their real count is returned.
                ReDim Preserve StrEstr(0 To ne - 1)
                estrai = ne
                For i = 0 To ne - 1
                    If IsNothing(StrEstr(i)) Then StrEstr(i) = ""
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If


        Catch
            estrai = 0
        End Try

    End Function

    Private Sub EliminaMisureGpsDoppie()
        'Elimina le misure GPS doppie
        Dim i As Short
        ' Two passes. The first blanks the names of lat/long entries already present as a GPS
        ' station or baseline point. The second moves the remaining entries down and shrinks the
        ' array. For example, A, B, C with B already in a station give A, C with upper bound 2.
        ' Moving entries in place works because j never passes i.
        Dim j As Short

        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If PuntoBaselinePresente(Libretto.LibLatLong(i).NomePtoRil) Then
                Libretto.LibLatLong(i).NomePtoRil = ""
            End If
        Next
        j = 0
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                j = j + 1
                Libretto.LibLatLong(j) = Libretto.LibLatLong(i)
            End If
        Next
        ReDim Preserve Libretto.LibLatLong(j)

    End Sub
    ''' <summary>
    ''' Ritorna true se il punto specificato è già presente tra le stazioni o i punti rilevati GPS
    ''' </summary>
    ''' <param name="NomeP"></param>
    ''' <returns></returns>
    Private Function PuntoBaselinePresente(ByVal NomeP As String) As Boolean
        Dim i As Short
        Dim j As Short
        ' Case-insensitive match against every named station and each of its point names. Stations
        ' with a blank name are skipped. It relies on NomePtoRil being allocated for every named
        ' station; stations built from the table always get at least the row that named them.
        For i = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(i).NomeStaz <> "" Then
                If Libretto.LibGPS(i).NomeStaz.ToUpper = NomeP.ToUpper Then
                    Return True
                Else
                    For j = 1 To Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(i).NomePtoRil(j).ToUpper = NomeP.ToUpper Then
                            Return True
                        End If
                    Next
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Moves lat/long points under a GPS base. It returns at once when there are no stations and no
    ''' lat/long points. Without any station it asks the user, through FrmSelBase, to keep the
    ''' points or pick one as the base. With stations, it uses the first one whose three geocentric
    ''' coordinates are all non-zero.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        Dim j As Short
        Dim i As Short
        Dim IndBase As Short = 0
        Dim NumPunBase As Short = 0
        Dim PtoGeoc As Co3D
        Dim NumPuntoA As Short
        Dim NumNewPunB As Short

        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0 Then Exit Sub
        Dim CalcPGPS1 As New CalcGPS

        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
            Dim FrmBase As New FrmSelBase
            Dim NumLatLong As Short = 0
            FrmBase.ListPuntiLL1.Items.Clear()
            For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(i).NomePtoRil.Trim <> "" Then
                    FrmBase.ListPuntiLL1.Items.Add(Libretto.LibLatLong(i).NomePtoRil)
                    NumLatLong += 1
                End If
            Next
            ' Preselects the first listed point so the dialog opens with a base candidate.
            FrmBase.ListPuntiLL1.SelectedIndex = 0
            FrmBase.ShowDialog()
            If FrmBase.OpPuntiLatLon.Checked Then
                'Non fa nulla importa i punti in latlong
                FrmBase.Close()
                FrmBase.Dispose()
                Exit Sub
            Else
                If FrmBase.OpSelBase.Checked Then
                    Dim PuntoBase As String = FrmBase.ListPuntiLL1.Text
                    ' AggiungiBaseDaLatLong blanks the chosen point's name, so the loop below
                    ' skips it. If the name is not found, nothing moves and the lat/long list
                    ' stays as it was.
                    If AggiungiBaseDaLatLong(PuntoBase) Then
                        NumNewPunB = 0
                        ' Station 1 is used because AggiungiBaseDaLatLong replaces LibGPS with a
                        ' single station at index 1.
                        NumPuntoA = 1
                        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                                CalcPGPS1.GeograficheToGeocentriche(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, Libretto.LibLatLong(i).HEllPtoRil, 3, PtoGeoc.x, PtoGeoc.y, PtoGeoc.z)

                                NumNewPunB += 1

                                ReDim Preserve Libretto.LibGPS(NumPuntoA).NomePtoRil(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).BaselinePtoRil(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).HAntenna(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).CodePtoRil(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).DescrPtoRil(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).Matrice(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).Pdop(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).Gdop(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).Hprec(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).Vprec(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).NSat(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).Qual(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).DataRil(NumNewPunB)
                                ReDim Preserve Libretto.LibGPS(NumPuntoA).OraRil(NumNewPunB)

                                Libretto.LibGPS(NumPuntoA).NomePtoRil(NumNewPunB) = Libretto.LibLatLong(i).NomePtoRil
                                Libretto.LibGPS(NumPuntoA).BaselinePtoRil(NumNewPunB).x = PtoGeoc.x - Libretto.LibGPS(NumPuntoA).Geocentriche.x
                                Libretto.LibGPS(NumPuntoA).BaselinePtoRil(NumNewPunB).y = PtoGeoc.y - Libretto.LibGPS(NumPuntoA).Geocentriche.y
                                Libretto.LibGPS(NumPuntoA).BaselinePtoRil(NumNewPunB).z = PtoGeoc.z - Libretto.LibGPS(NumPuntoA).Geocentriche.z
                                Libretto.LibGPS(NumPuntoA).HAntenna(NumNewPunB) = Libretto.LibLatLong(i).HAnt
                                Libretto.LibGPS(NumPuntoA).CodePtoRil(NumNewPunB) = Libretto.LibLatLong(i).CodePtoRil
                                Libretto.LibGPS(NumPuntoA).DescrPtoRil(NumNewPunB) = Libretto.LibLatLong(i).DescrPtoRil
                                Libretto.LibGPS(NumPuntoA).Matrice(NumNewPunB) = Libretto.LibLatLong(i).Matrice
                                Libretto.LibGPS(NumPuntoA).Pdop(NumNewPunB) = Libretto.LibLatLong(i).PDop
                                Libretto.LibGPS(NumPuntoA).Gdop(NumNewPunB) = Libretto.LibLatLong(i).GDop
                                Libretto.LibGPS(NumPuntoA).Hprec(NumNewPunB) = Libretto.LibLatLong(i).HPrec
                                Libretto.LibGPS(NumPuntoA).Vprec(NumNewPunB) = Libretto.LibLatLong(i).VPrec
                                Libretto.LibGPS(NumPuntoA).NSat(NumNewPunB) = Libretto.LibLatLong(i).NSat
                                Libretto.LibGPS(NumPuntoA).Qual(NumNewPunB) = Libretto.LibLatLong(i).Qual
                                Libretto.LibGPS(NumPuntoA).DataRil(NumNewPunB) = Libretto.LibLatLong(i).DataRil
                                Libretto.LibGPS(NumPuntoA).OraRil(NumNewPunB) = Libretto.LibLatLong(i).OraRil
                            End If
                        Next
                        ' Every named point has moved to the new station, so the lat/long list is
                        ' emptied.
                        ReDim Libretto.LibLatLong(0)
                    End If
                    FrmBase.Close()
                    FrmBase.Dispose()
                    Exit Sub
                End If


            End If
        End If
        'Cerca il punto base tra i punti L-Base-L letti
        For j = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(j).NomeStaz.ToUpper <> "" Then
                ' IndBase is the first station with all three geocentric coordinates non-zero.
                ' NumPunBase counts the named points over all such stations, and decides which
                ' branch below runs.
                If Libretto.LibGPS(j).Geocentriche.x <> 0 And Libretto.LibGPS(j).Geocentriche.y <> 0 And Libretto.LibGPS(j).Geocentriche.z <> 0 Then
                    If IndBase = 0 Then IndBase = j
                    For i = 1 To Libretto.LibGPS(j).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(j).NomePtoRil(i) <> "" Then
                            NumPunBase += 1
                        End If
                    Next
                End If
            End If
        Next
        ' The base station has no points yet, so every named lat/long point is added from index 1
        ' and the list is then emptied.
        If NumPunBase = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And IndBase > 0 Then
            NumNewPunB = 0
            For j = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(j).NomePtoRil <> "" Then

                    CalcPGPS1.GeograficheToGeocentriche(Libretto.LibLatLong(j).LatPtoRil, Libretto.LibLatLong(j).LongPtoRil, Libretto.LibLatLong(j).HEllPtoRil, 3, PtoGeoc.x, PtoGeoc.y, PtoGeoc.z)

                    NumNewPunB += 1

                    ReDim Preserve Libretto.LibGPS(IndBase).NomePtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).HAntenna(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).CodePtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).DescrPtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Matrice(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Pdop(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Gdop(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Hprec(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Vprec(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).NSat(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Qual(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).DataRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).OraRil(NumNewPunB)


                    Libretto.LibGPS(IndBase).NomePtoRil(NumNewPunB) = Libretto.LibLatLong(j).NomePtoRil
                    Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB).x = PtoGeoc.x - Libretto.LibGPS(IndBase).Geocentriche.x
                    Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB).y = PtoGeoc.y - Libretto.LibGPS(IndBase).Geocentriche.y
                    Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB).z = PtoGeoc.z - Libretto.LibGPS(IndBase).Geocentriche.z
                    Libretto.LibGPS(IndBase).HAntenna(NumNewPunB) = Libretto.LibLatLong(j).HAnt
                    Libretto.LibGPS(IndBase).CodePtoRil(NumNewPunB) = Libretto.LibLatLong(j).CodePtoRil
                    Libretto.LibGPS(IndBase).DescrPtoRil(NumNewPunB) = Libretto.LibLatLong(j).DescrPtoRil
                    Libretto.LibGPS(IndBase).Matrice(NumNewPunB) = Libretto.LibLatLong(j).Matrice
                    Libretto.LibGPS(IndBase).Pdop(NumNewPunB) = Libretto.LibLatLong(j).PDop
                    Libretto.LibGPS(IndBase).Gdop(NumNewPunB) = Libretto.LibLatLong(j).GDop
                    Libretto.LibGPS(IndBase).Hprec(NumNewPunB) = Libretto.LibLatLong(j).HPrec
                    Libretto.LibGPS(IndBase).Vprec(NumNewPunB) = Libretto.LibLatLong(j).VPrec
                    Libretto.LibGPS(IndBase).NSat(NumNewPunB) = Libretto.LibLatLong(j).NSat
                    Libretto.LibGPS(IndBase).Qual(NumNewPunB) = Libretto.LibLatLong(j).Qual
                    Libretto.LibGPS(IndBase).DataRil(NumNewPunB) = Libretto.LibLatLong(j).DataRil
                    Libretto.LibGPS(IndBase).OraRil(NumNewPunB) = Libretto.LibLatLong(j).OraRil


                End If
            Next
            ReDim Libretto.LibLatLong(0)
            Exit Sub
        End If

        ' New points are appended after the station's existing ones. Names already present
        ' anywhere are left in the lat/long list; moved entries are blanked and the list
        ' compacted. For example, with 3 baselines, P1 already present and P2 new: P2 becomes
        ' point 4 and only P1 remains as lat/long.
        If NumPunBase > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And IndBase > 0 Then
            NumNewPunB = Libretto.LibGPS(IndBase).NomePtoRil.GetUpperBound(0)
            For j = 1 To Libretto.LibLatLong.GetUpperBound(0)


                If Not PuntoBaselinePresente(Libretto.LibLatLong(j).NomePtoRil) Then
                    CalcPGPS1.GeograficheToGeocentriche(Libretto.LibLatLong(j).LatPtoRil, Libretto.LibLatLong(j).LongPtoRil, Libretto.LibLatLong(j).HEllPtoRil, 3, PtoGeoc.x, PtoGeoc.y, PtoGeoc.z)

                    NumNewPunB += 1

                    ReDim Preserve Libretto.LibGPS(IndBase).NomePtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).HAntenna(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).CodePtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).DescrPtoRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Matrice(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Pdop(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Gdop(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Hprec(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Vprec(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).NSat(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).Qual(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).DataRil(NumNewPunB)
                    ReDim Preserve Libretto.LibGPS(IndBase).OraRil(NumNewPunB)


                    Libretto.LibGPS(IndBase).NomePtoRil(NumNewPunB) = Libretto.LibLatLong(j).NomePtoRil
                    Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB).x = PtoGeoc.x - Libretto.LibGPS(IndBase).Geocentriche.x
                    Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB).y = PtoGeoc.y - Libretto.LibGPS(IndBase).Geocentriche.y
                    Libretto.LibGPS(IndBase).BaselinePtoRil(NumNewPunB).z = PtoGeoc.z - Libretto.LibGPS(IndBase).Geocentriche.z
                    Libretto.LibGPS(IndBase).HAntenna(NumNewPunB) = Libretto.LibLatLong(j).HAnt
                    Libretto.LibGPS(IndBase).CodePtoRil(NumNewPunB) = Libretto.LibLatLong(j).CodePtoRil
                    Libretto.LibGPS(IndBase).DescrPtoRil(NumNewPunB) = Libretto.LibLatLong(j).DescrPtoRil
                    Libretto.LibGPS(IndBase).Matrice(NumNewPunB) = Libretto.LibLatLong(j).Matrice
                    Libretto.LibGPS(IndBase).Pdop(NumNewPunB) = Libretto.LibLatLong(j).PDop
                    Libretto.LibGPS(IndBase).Gdop(NumNewPunB) = Libretto.LibLatLong(j).GDop
                    Libretto.LibGPS(IndBase).Hprec(NumNewPunB) = Libretto.LibLatLong(j).HPrec
                    Libretto.LibGPS(IndBase).Vprec(NumNewPunB) = Libretto.LibLatLong(j).VPrec
                    Libretto.LibGPS(IndBase).NSat(NumNewPunB) = Libretto.LibLatLong(j).NSat
                    Libretto.LibGPS(IndBase).Qual(NumNewPunB) = Libretto.LibLatLong(j).Qual
                    Libretto.LibGPS(IndBase).DataRil(NumNewPunB) = Libretto.LibLatLong(j).DataRil
                    Libretto.LibGPS(IndBase).OraRil(NumNewPunB) = Libretto.LibLatLong(j).OraRil

                    Libretto.LibLatLong(j).NomePtoRil = ""
                End If
            Next
            NumNewPunB = 0
            For j = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(j).NomePtoRil <> "" Then
                    NumNewPunB += 1
                    Libretto.LibLatLong(NumNewPunB) = Libretto.LibLatLong(j)
                End If
            Next
            ReDim Preserve Libretto.LibLatLong(NumNewPunB)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Trasforma il punto Lat/Long con il nome indicato nella stazione di riferimento GPS
    ''' e lo toglie dalla lista dei punti Lat/Long.
    ''' </summary>
    ''' <param name="NomeB"></param>
    ''' <returns></returns>
    Private Function AggiungiBaseDaLatLong(ByVal NomeB As String) As Boolean
        ' Exact-case comparison. Every entry with this name is blanked, and the first one, at
        ' index p, supplies the base data, which is still readable after blanking. Any existing
        ' stations are replaced by the single station 1.
        Dim i As Integer
        Dim PuntoB As Co3D
        Dim p As Integer = 0

        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil = NomeB Then
                If p = 0 Then p = i
                Libretto.LibLatLong(i).NomePtoRil = ""
            End If
        Next
        If p = 0 Then Return False
        ReDim Libretto.LibGPS(1)
        ReDim Libretto.LibGPS(1).NomePtoRil(0)
        Libretto.LibGPS(1).NomeStaz = NomeB
        Libretto.LibGPS(1).Base_RTK = False
        Libretto.LibGPS(1).HBase = 0
        Libretto.LibGPS(1).DescrStaz = "Reference"
        ' The base height is the ellipsoidal height minus the antenna height. For example, 250.0 -
        ' 2.0 = 248.0.
        Dim CalcPGPS1 As New CalcGPS
        'Calcola le coordinate geocentriche del punto di Reference
        CalcPGPS1.GeograficheToGeocentriche(Libretto.LibLatLong(p).LatPtoRil, Libretto.LibLatLong(p).LongPtoRil, Libretto.LibLatLong(p).HEllPtoRil - Libretto.LibLatLong(p).HAnt, 3, PuntoB.x, PuntoB.y, PuntoB.z)
        Libretto.LibGPS(1).Geocentriche = PuntoB

        ' Date and time are copied only when IsDate accepts them; otherwise the current date and
        ' time are used.
        If IsDate(Libretto.LibLatLong(p).DataRil) Then
            Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(p).DataRil
            Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(p).DataRil
        Else
            Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
            Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
        End If
        If IsDate(Libretto.LibLatLong(p).OraRil) Then
            Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(p).OraRil
            Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(p).OraRil
        Else
            Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
            Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
        End If

        Return True
    End Function

    ''' <summary>
    ''' Aggiunge alla descrizione del punto aggiungendo [VRS] tra i questi delle GpsBase
    ''' oppure di quelli in lib GPS
    ''' </summary>
    Private Sub AggiungiVRS()


        ' Unless some point already carries "[VRS]", in any case, the tag is added to exactly one
        ' description: the first named point of the first named station, or, when no station has
        ' one, the first named lat/long point.
        If VerificaPresenzaVRS() Then Exit Sub

        Dim ii As Short
        Dim jj As Short
        For ii = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(ii).NomeStaz.ToUpper <> "" Then
                For jj = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(ii).NomePtoRil(jj) <> "" Then
                        Libretto.LibGPS(ii).DescrPtoRil(jj) = Libretto.LibGPS(ii).DescrPtoRil(jj) & "[VRS]"
                        Exit Sub
                    End If
                Next
            End If
        Next


        For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(ii).NomePtoRil <> "" Then
                Libretto.LibLatLong(ii).DescrPtoRil = Libretto.LibLatLong(ii).DescrPtoRil & "[VRS]"
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Case-insensitive search for "[VRS]" in the descriptions of named station points and named
    ''' lat/long points.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        ' Verifica se è presente un punto rilevato sulla reference
        Dim ii As Short
        Dim jj As Short
        For ii = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(ii).NomeStaz.ToUpper <> "" Then
                For jj = 1 To Libretto.LibGPS(ii).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(ii).NomePtoRil(jj) <> "" Then
                        If Libretto.LibGPS(ii).DescrPtoRil(jj).ToUpper().IndexOf("[VRS]") >= 0 Then Return True
                    End If
                Next
            End If
        Next
        For ii = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(ii).NomePtoRil <> "" Then
                If Libretto.LibLatLong(ii).DescrPtoRil.ToUpper().IndexOf("[VRS]") >= 0 Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Formats with the given pattern, changes commas to dots and pads on the right with spaces up
    ''' to Campo characters. 0 means no padding. For example, 3.14159 with "0.000" gives "3.142", or
    ''' "3.142   " with Campo 8.
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String


        Dim OutValue As String = Format(MyValue, MyDecimal)
        OutValue = OutValue.Replace(",", ".")
        If Campo <> 0 Then
            If OutValue.Length < Campo Then
                OutValue += Space(Campo - OutValue.Length)
            End If
        End If

        Return OutValue

    End Function
    ''' <summary>
    ''' Writes Libretto as tagged sections. Each tag line is followed by its values, and the point
    ''' lines are pipe-separated with a trailing pipe. The section order is fixed: title, header,
    ''' GPS parameters, false origin, TPS stations, GPS stations, alignments, XYZ, lat/long,
    ''' levelling, framing points, origin. Only entries with a non-blank name are written. Numbers
    ''' are written with dot decimals.
    ''' </summary>
    Private Sub CreaFileTHR()
        ' False overwrites any existing file, which is written in the system default code page.
        Dim sw As New StreamWriter(Me.FileTHR, False, System.Text.Encoding.Default)
        Dim k As Short
        Dim j As Short
        Dim sOutput As String

        Try
            sw.WriteLine("#titolo#")
            sw.WriteLine(Me.Libretto.Titolo)

            sw.WriteLine("#loc#")
            sw.WriteLine("Nessuna")
            sw.WriteLine("#tipo#")
            sw.WriteLine("IZ")
            sw.WriteLine("#angoli#")
            sw.WriteLine("CENT")
            sw.WriteLine("#note#")
            ' Line breaks in the notes become character 1, so the notes fit on the single line
            ' that follows the tag.
            sw.WriteLine(Me.Libretto.Annotazioni.Replace(vbCrLf, Microsoft.VisualBasic.ChrW(1)))

            'GPS
            sw.WriteLine("#rifgps#")
            sw.WriteLine(Me.Libretto.TipoTrasfGPS.ToString.Trim)
            sw.WriteLine(Me.Libretto.TipoAltiGPS.ToString.Trim)
            sw.WriteLine(Me.Libretto.RifGPS.ToString.Trim)
            sw.WriteLine(Me.Libretto.FusoUTM.ToString.Trim)
            sw.WriteLine(Me.Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.FattScala.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Rotazione.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param1.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param2.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param3.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param4.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param5.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param6.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.Param7.ToString.Trim.Replace(",", "."))

            'Falsa Origine
            sw.WriteLine("#falsaorigine#")
            sw.WriteLine(Me.Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            sw.WriteLine(Me.Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            'TPS
            For k = 1 To Me.Libretto.LibStaz.GetUpperBound(0)
                If Me.Libretto.LibStaz(k).NomeStaz <> "" Then
                    'Stazione
                    sw.WriteLine("#stazione#")
                    sw.WriteLine(Me.Libretto.LibStaz(k).NomeStaz)
                    sw.WriteLine(Me.Libretto.LibStaz(k).HStaz.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Me.Libretto.LibStaz(k).DescrStaz)
                    'Osservazioni su punti dalla stazione
                    For j = 1 To Me.Libretto.LibStaz(k).NomePtoRil.GetUpperBound(0)
                        If Me.Libretto.LibStaz(k).NomePtoRil(j) <> "" Then
                            sOutput = Libretto.LibStaz(k).NomePtoRil(j) & "|" & Libretto.LibStaz(k).AzimPtoRil(j).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(k).ZenPtoRil(j).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(k).DistPtoRil(j).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(k).HPrPtoRil(j).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(k).DescrPtoRil(j) & "|" & Libretto.LibStaz(k).CodePtoRil(j) & "|"
                            sw.WriteLine(sOutput)
                        End If
                    Next
                End If
            Next 'tps

            'GPS
            For k = 1 To Me.Libretto.LibGPS.GetUpperBound(0)
                ' Each named station block contains the name, X, Y, Z, base height, description,
                ' the BAS/RTK and L1/L2 lines, two fixed lines, the start date and time, the end
                ' date and time, then one line per named point.
                If Me.Libretto.LibGPS(k).NomeStaz <> "" Then
                    'Stazione
                    sw.WriteLine("#stazione_gps#")
                    sw.WriteLine(Me.Libretto.LibGPS(k).NomeStaz)
                    sw.WriteLine(Me.Libretto.LibGPS(k).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Me.Libretto.LibGPS(k).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Me.Libretto.LibGPS(k).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Me.Libretto.LibGPS(k).HBase.ToString.Trim.Replace(",", "."))
                    sw.WriteLine(Me.Libretto.LibGPS(k).DescrStaz)
                    If Me.Libretto.LibGPS(k).Base_RTK Then
                        sw.WriteLine("BAS")
                    Else
                        sw.WriteLine("RTK")
                    End If
                    If Me.Libretto.LibGPS(k).Mono_Doppia Then
                        sw.WriteLine("L1")
                    Else
                        sw.WriteLine("L2")
                    End If
                    sw.WriteLine("PDOP")
                    sw.WriteLine("3.0")
                    sw.WriteLine(Me.Libretto.LibGPS(k).DataInizio)
                    sw.WriteLine(Me.Libretto.LibGPS(k).OraInizio)
                    sw.WriteLine(Me.Libretto.LibGPS(k).DataFine)
                    sw.WriteLine(Me.Libretto.LibGPS(k).OraFine)
                    'Osservazioni su punti dalla stazione
                    For j = 1 To Me.Libretto.LibGPS(k).NomePtoRil.GetUpperBound(0)
                        If Me.Libretto.LibGPS(k).NomePtoRil(j) <> "" Then


                            ' An empty or missing date or time is set to the current one. It is
                            ' written back into Libretto as well as to the file.
                            If IsNothing(Me.Libretto.LibGPS(k).DataRil(j)) Then
                                Me.Libretto.LibGPS(k).DataRil(j) = Format(Now, "dd/MM/yyyy")
                            ElseIf Me.Libretto.LibGPS(k).DataRil(j).Trim = "" Then
                                Me.Libretto.LibGPS(k).DataRil(j) = Format(Now, "dd/MM/yyyy")
                            End If

                            If IsNothing(Me.Libretto.LibGPS(k).OraRil(j)) Then
                                Me.Libretto.LibGPS(k).OraRil(j) = Format(Now, "HH:mm:ss")
                            ElseIf Me.Libretto.LibGPS(k).OraRil(j).Trim = "" Then
                                Me.Libretto.LibGPS(k).OraRil(j) = Format(Now, "HH:mm:ss")
                            End If

                            ' The field order is: name, dx, dy, dz, antenna height, description,
                            ' code, matrix, PDOP, GDOP, horizontal and vertical precision,
                            ' satellites, quality, date, time. The matrix keeps its internal
                            ' commas because the fields are separated by pipes.
                            sOutput = Me.Libretto.LibGPS(k).NomePtoRil(j) & "|" & Me.Libretto.LibGPS(k).BaselinePtoRil(j).x.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibGPS(k).BaselinePtoRil(j).y.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibGPS(k).BaselinePtoRil(j).z.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibGPS(k).HAntenna(j).ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibGPS(k).DescrPtoRil(j) & "|" & Me.Libretto.LibGPS(k).CodePtoRil(j) & "|" & Me.Libretto.LibGPS(k).Matrice(j) & "|" & Me.MyOutFormat(Me.Libretto.LibGPS(k).Pdop(j), "0.000") & "|" & Me.MyOutFormat(Me.Libretto.LibGPS(k).Gdop(j), "0.000") & "|" & Me.MyOutFormat(Me.Libretto.LibGPS(k).Hprec(j), "0.0000") & "|" & Me.MyOutFormat(Me.Libretto.LibGPS(k).Vprec(j), "0.0000") & "|" & Me.MyOutFormat(Me.Libretto.LibGPS(k).NSat(j), "0") & "|" & Me.MyOutFormat(Me.Libretto.LibGPS(k).Qual(j), "0") & "|" & Me.Libretto.LibGPS(k).DataRil(j) & "|" & Me.Libretto.LibGPS(k).OraRil(j) & "|"
                            sw.WriteLine(sOutput)
                        End If
                    Next
                End If
            Next 'gps

            'Allineamento
            For k = 1 To Me.Libretto.LibAllin.GetUpperBound(0)
                If Me.Libretto.LibAllin(k).PtoStart <> "" Then
                    sw.WriteLine("#allineamento#")
                    sw.WriteLine("allin|" & Libretto.LibAllin(k).PtoStart & "|" & Libretto.LibAllin(k).PtoEnd & "|" & Libretto.LibAllin(k).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                    If Me.Libretto.LibAllin(k).Strumentale Then
                        sw.WriteLine("*S*" & Me.Libretto.LibAllin(k).DescrAllin)
                    Else
                        sw.WriteLine(Me.Libretto.LibAllin(k).DescrAllin)
                    End If
                    For j = 1 To Me.Libretto.LibAllin(k).NomePtoRil.GetUpperBound(0)
                        If Me.Libretto.LibAllin(k).NomePtoRil(j) <> "" Then
                            sOutput = Libretto.LibAllin(k).NomePtoRil(j) & "|" & Libretto.LibAllin(k).Distanza(j).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibAllin(k).Squadro(j).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibAllin(k).DescrPtoRil(j) & "|" & Libretto.LibAllin(k).CodePtoRil(j) & "|"
                            sw.WriteLine(sOutput)
                        End If
                    Next
                End If
            Next

            'XYZ
            For k = 1 To Me.Libretto.LibXYZ.GetUpperBound(0)
                If Me.Libretto.LibXYZ(k).NomePtoRil <> "" Then
                    sw.WriteLine("#passnoto#")
                    sOutput = Me.Libretto.LibXYZ(k).NomePtoRil & "|" & Me.Libretto.LibXYZ(k).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibXYZ(k).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibXYZ(k).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibXYZ(k).DescrPtoRil & "|" & Me.Libretto.LibXYZ(k).CodePtoRil & "|"
                    sw.WriteLine(sOutput)
                End If
            Next

            'Lat Long
            For k = 1 To Me.Libretto.LibLatLong.GetUpperBound(0)
                If Me.Libretto.LibLatLong(k).NomePtoRil <> "" Then
                    sw.WriteLine("#passll#")


                    If IsNothing(Me.Libretto.LibLatLong(k).DataRil) Then
                        Me.Libretto.LibLatLong(k).DataRil = Format(Now, "dd/MM/yyyy")
                    ElseIf Me.Libretto.LibLatLong(k).DataRil.Trim = "" Then
                        Me.Libretto.LibLatLong(k).DataRil = Format(Now, "dd/MM/yyyy")
                    End If

                    If IsNothing(Me.Libretto.LibLatLong(k).OraRil) Then
                        Me.Libretto.LibLatLong(k).OraRil = Format(Now, "HH:mm:ss")
                    ElseIf Me.Libretto.LibLatLong(k).OraRil.Trim = "" Then
                        Me.Libretto.LibLatLong(k).OraRil = Format(Now, "HH:mm:ss")
                    End If

                    ' The order differs from the GPS lines: name, lat, lon, height, antenna,
                    ' description, code, PDOP, horizontal precision, vertical precision, GDOP,
                    ' satellites, matrix, quality, date, time. Lat and lon are written in radians,
                    ' as stored.
                    sOutput = Libretto.LibLatLong(k).NomePtoRil & "|" & Libretto.LibLatLong(k).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(k).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(k).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(k).HAnt.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(k).DescrPtoRil & "|" & Libretto.LibLatLong(k).CodePtoRil & "|" & Me.Libretto.LibLatLong(k).PDop.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLatLong(k).HPrec.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLatLong(k).VPrec.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLatLong(k).GDop.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLatLong(k).NSat.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLatLong(k).Matrice & "|" & Me.Libretto.LibLatLong(k).Qual.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLatLong(k).DataRil & "|" & Me.Libretto.LibLatLong(k).OraRil & "|"
                    sw.WriteLine(sOutput)
                End If
            Next

            'Livellazione
            For k = 1 To Me.Libretto.LibLivell.GetUpperBound(0)
                If Me.Libretto.LibLivell(k).NomePtoOss <> "" Then
                    sw.WriteLine("#livello#")
                    sOutput = Me.Libretto.LibLivell(k).NomePtoStaz & "|" & Me.Libretto.LibLivell(k).HLivello.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.LibLivell(k).NomePtoOss & "|" & Me.Libretto.LibLivell(k).Lettura.ToString.Trim.Replace(",", ".") & "|"
                    sw.WriteLine(sOutput)
                End If
            Next

            'Inquadramenti
            For k = 1 To Me.Libretto.Inquadramenti.GetUpperBound(0)
                ' Each framing point produces two blocks: #ptorxy# with X and Y, then #ptorz# with
                ' Z.
                If Me.Libretto.Inquadramenti(k).NomePto <> "" Then
                    'Pto Rxy
                    sw.WriteLine("#ptorxy#")
                    sOutput = Me.Libretto.Inquadramenti(k).NomePto & "|" & Me.Libretto.Inquadramenti(k).PosPto.x.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.Inquadramenti(k).PosPto.y.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.Inquadramenti(k).DescrPto & "|"
                    sw.WriteLine(sOutput)
                    'Pto Rz
                    sw.WriteLine("#ptorz#")
                    sOutput = Me.Libretto.Inquadramenti(k).NomePto & "|" & Me.Libretto.Inquadramenti(k).PosPto.z.ToString.Trim.Replace(",", ".") & "|" & Me.Libretto.Inquadramenti(k).DescrPto & "|"
                    sw.WriteLine(sOutput)
                End If
            Next
            ' The file always ends with the origin section and a fixed zero line.
            sw.WriteLine("#origine#")
            sw.WriteLine("|0|0|0|")
            sw.Close()

        Finally
            ' The writer is disposed even when a write throws. The exception then reaches the
            ' calling button handler, and the wait cursor is not reset.
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Stores the three checkbox states as "True"/"False" text in the in-memory settings, then
    ''' saves the settings file.
    ''' </summary>
    Private Sub SalvaOpzioni()
        ConfigLib.ConfigManager.SetSettingOnMemory("NuwaOpCoord", Me.OpPuntiNuwa.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("NuwaOpDoppie", Me.OpElimDoppie.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("NuwaOpElabAuto", Me.OpElabLib.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SaveFileSetting()
    End Sub

    Private Sub CaricaOpzioni()
        ' The defaults are: local coordinates on, duplicate removal on, automatic processing off.
        ' The stored text is the Boolean text written by SalvaOpzioni.
        Me.OpPuntiNuwa.Checked = ConfigLib.ConfigManager.GetSetting("NuwaOpCoord", "True")
        Me.OpElimDoppie.Checked = ConfigLib.ConfigManager.GetSetting("NuwaOpDoppie", "True")
        Me.OpElabLib.Checked = ConfigLib.ConfigManager.GetSetting("NuwaOpElabAuto", "False")
    End Sub
End Class
