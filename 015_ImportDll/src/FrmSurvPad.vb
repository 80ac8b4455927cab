' Imports a survey project stored as a SQLite database with the .pd extension and writes it as a
' tagged text file at FileTHR. The project is either copied from a portable media device chosen
' through a three-panel wizard or opened directly from disk. ImportaFile copies the database and
' any -journal, -shm and -wal companions into ThpTempDir. Importa_KolidaSurvXdatabase reads the
' points into a PuntoGPS array, groups them by base station into the shared Libretto record and
' reconciles points that have no base, and CreaFileTHR then serialises Libretto. Callers set
' FileTHR and ThpTempDir before showing the form and read FileTHR, ElabAuto and JobImgFolder after
' it hides.
Imports System.IO
Imports ConfigLib.ConfigManager
Imports Language.Lingue.ModGlobalTranslate
Imports MediaDevices


''' <summary>
''' The import paths and the Close button all hide the form instead of closing it, so the same
''' instance can be shown again. The option checkboxes are restored from settings on Load and
''' written back on every Deactivate.
''' </summary>
Public Class FrmSurvPad
    ''' <summary>
    ''' In-memory survey record shared by the import steps and CreaFileTHR. Every array in it is
    ''' used from index 1, and slot 0 stays empty. The import shrinks each array back to that single
    ''' slot before reading. Scalar fields such as TipoTrasfGPS or FattScala are assigned only when
    ''' the reference-system query succeeds; otherwise they keep whatever an earlier import on this
    ''' form left.
    ''' </summary>
    Dim Libretto As LibrettoMisureTot
    ''' <summary>
    ''' Entities handled by MemorizzaFileCAD, used from index 1. The import resets this array to the
    ''' single empty slot 0, so the count line that MemorizzaFileCAD writes is zero until entities
    ''' are added.
    ''' </summary>
    Dim EntCAD() As EntitaCAD
    ''' <summary>
    ''' Output buffer of estrai. Each call replaces it with the parts of the string just split, so
    ''' its contents must be read before the next call.
    ''' </summary>
    Dim StrEstr() As String
    ''' <summary>
    ''' Device files found by ListaLavori, in the same order as their names were added to
    ''' ListaRilievi. ImportaFile looks an entry up again by comparing names, not list positions.
    ''' </summary>
    Dim ListLavoriSurvPad() As MediaFileInfo
    ''' <summary>
    ''' Path of the text file that CreaFileTHR writes, so it must be set before an import runs. The
    ''' Close button empties it so that the caller can tell a cancelled session from a completed
    ''' one.
    ''' </summary>
    Public Property FileTHR As String
    ''' <summary>
    ''' Folder that receives the device copy under a fixed file name, plus its companion files.
    ''' Earlier copies with those names are deleted first, so each device import replaces the
    ''' previous one.
    ''' </summary>
    Public Property ThpTempDir As String
    ''' <summary>
    ''' Copied from the OpElabLib checkbox only after a successful import, so it keeps its previous
    ''' value when the user closes the form.
    ''' </summary>
    Public Property ElabAuto As Boolean
    ''' <summary>
    ''' Folder chosen for point images. It is set to empty when the folder dialog is cancelled, and
    ''' an empty value makes the import skip the image table.
    ''' </summary>
    Public Property JobImgFolder As String

    ''' <summary>
    ''' Translation walks the control tree that InitializeComponent builds, so it must run after it.
    ''' striLingua is a field initialiser, so it is already set at this point.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        TraduciInterfaccia()
    End Sub

    ''' <summary>
    ''' Plane offset, used only by FalsaOrigine; CreaFileTHR writes x, then y.
    ''' </summary>
    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure

    ''' <summary>
    ''' Holds geocentric positions and, in PosLoc and LibrettoXYZ, the local East, North and Height
    ''' read from the database, in x, y, z order.
    ''' </summary>
    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure
    ''' <summary>
    ''' One drawing entity. ListPoint holds Numv vertex strings starting at index 1. A Tipo of 0
    ''' marks an entity that MemorizzaFileCAD leaves out of its output.
    ''' </summary>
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
    Private Structure Formati
        Dim NomeFormato As String
        Dim FileEsempio As String
        Dim Filter As String
        Dim id As Short
        Dim DirHelp As String
        Dim OpAgg1 As String
        Dim OpAgg2 As String
        Dim OpAgg3 As String
        Dim OpAgg4 As String
        Dim OpAgg5 As String
        Dim OpAgg6 As String
        Dim OpAgg7 As String
        Dim OpEsp As Short
        Dim Tipo As Short
    End Structure
    ''' <summary>
    ''' One alignment. The point arrays are parallel and indexed from 1, and CreaFileTHR reads each
    ''' of them at the same index as NomePtoRil.
    ''' </summary>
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
    ''' One base station with its rover points. The per-point arrays are parallel from index 1, and
    ''' every fill site grows all fourteen of them together with ReDim Preserve. BaselinePtoRil
    ''' holds each point's geocentric position minus Geocentriche. Matrice holds six comma-separated
    ''' covariance values.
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
        Dim Base_RTK As Boolean
        Dim Mono_Doppia As Boolean
        Dim NomePtoRil() As String
        Dim BaselinePtoRil() As Co3D
        Dim HAntenna() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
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
    ''' <summary>
    ''' A point with a known 3D position. CreaFileTHR writes it twice: the planimetric x,y under one
    ''' tag and z under another.
    ''' </summary>
    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure
    ''' <summary>
    ''' A levelling reading. CreaFileTHR writes an entry only when NomePtoOss is not empty.
    ''' </summary>
    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure
    ''' <summary>
    ''' Whole record written by CreaFileTHR; its arrays are used from index 1. The import fills
    ''' LibGPS, LibLatLong, LibXYZ, Titolo, Annotazioni and DataOra. With the reference-system
    ''' option it also fills TipoTrasfGPS, FattScala and TipoAltiGPS. The remaining fields keep
    ''' their defaults and are written as they are.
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
    ''' A GPS point not tied to a base. LatPtoRil and LongPtoRil are in radians, converted from
    ''' degrees when read. HEllPtoRil is the ellipsoidal height as read.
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

    ''' <summary>
    ''' A classic station whose observation arrays are parallel from index 1. The import in this
    ''' form only resets the list, so CreaFileTHR finds no such stations to write.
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
    ''' A point with local coordinates: x, y, z carry East, North and Height from the database.
    ''' </summary>
    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure
    ''' <summary>
    ''' Working copy of one database point. Lat and Lon are in radians. PtoId1 comes from column
    ''' GPSID and is matched against ID in GPSCoordinate and Covariance. PtoId2 comes from column ID
    ''' and is matched against PointID in ImageRemark. Reference holds the upper-cased base id, or
    ''' is empty. MatrixVarCov uses indexes 1 to 6.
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
        Dim MatrixVarCov() As Single 'Matrice var-cov locale
        Dim Reference As String
        Dim PosBase As Co3D
        Dim V_Prec As Single
        Dim H_Prec As Single
        Dim Pdop As Single
        Dim Gdop As Single
        Dim NSat As Short
        Dim Qual As Short
        Dim [DateTime] As String
        Dim TipoPunto As Short
        Dim PtoId1 As String
        Dim PtoId2 As String
        Dim DataRil As String
        Dim OraRil As String
        Dim Risorsa As String
    End Structure

    ''' <summary>
    ''' Sets the three lists to large icons sharing ImageList1. Devices are added with image 0 and
    ''' drives with image 1.
    ''' </summary>
    Private Sub FrmSurvPad_Load(sender As Object, e As EventArgs) Handles MyBase.Load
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

        ' Non-client size, computed as outer size minus client size. For example, with a width of
        ' 816 and a client width of 800, BordoX is 16, and it is added back below.
        Dim BordoX As Short = Me.Width - Me.ClientRectangle.Width
        Dim BordoY As Short = Me.Height - Me.ClientRectangle.Height

        ' Sizes the window so that its client area ends 6 pixels past the right and bottom edges
        ' of BtnClose.
        Me.Width = BtnClose.Left + BtnClose.Width + BordoX + 6
        Me.Height = BtnClose.Top + BtnClose.Height + BordoY + 6

        ' Options are loaded after layout, so the checkboxes show the saved settings before the
        ' user sees the form.
        CaricaOpzioni()
    End Sub

    ''' <summary>
    ''' Saves on each loss of activation, so option changes are stored without waiting for the form
    ''' to close, which the form never does itself.
    ''' </summary>
    Private Sub FrmSurvPad_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        SalvaOpzioni()
    End Sub

    ''' <summary>
    ''' Paints a 60-pixel header band in theme colour 2. lbl_istruz takes the band colour as its
    ''' background and theme colour 4 as its text, so it reads as part of the band.
    ''' </summary>
    Private Sub FrmSurvPad_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' utilizzo la classe SolidBrush 
        Using pennello As New SolidBrush(GetColorTheme(2))
            ' creo un rettangolo
            e.Graphics.FillRectangle(pennello, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = pennello.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using
        ' Draws the 48-pixel icon inside the band, 4 pixels from its top and 10 from its left.
        Using img As Bitmap = My.Resources.dorvevel_48
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using
        ' utilizzo la classe Pen 
        Using pennino = New Pen(Color.DarkGray, 1)
            ' disegno una linea 
            e.Graphics.DrawLine(pennino, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' The device query runs on Shown rather than Load, so the window is already on screen while
    ''' enumeration runs.
    ''' </summary>
    Private Sub FrmSurvPad_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ListaDevice() 'Riempio la lista delle periferiche

    End Sub

    ''' <summary>
    ''' Lets the user enumerate again after plugging in a device. Clearing the list also discards
    ''' the current selection.
    ''' </summary>
    Private Sub BtnGetDevice_Click(sender As Object, e As EventArgs) Handles BtnGetDevice.Click

        ListaDevice()

    End Sub

    ''' <summary>
    ''' Emptying FileTHR tells the caller that no file was produced. Hide keeps the instance and its
    ''' option state for the next use.
    ''' </summary>
    Private Sub BtnClose_Click_1(sender As Object, e As EventArgs) Handles BtnClose.Click

        FileTHR = ""
        Hide()

    End Sub

    ''' <summary>
    ''' Moves to step 2, which refuses to proceed without a selected device.
    ''' </summary>
    Private Sub BtnPasso1_Click(sender As Object, e As EventArgs) Handles BtnAvanti1.Click

        ProceduraGuidata(2)

    End Sub

    ''' <summary>
    ''' Moves to step 3, which refuses to proceed without a selected memory.
    ''' </summary>
    Private Sub BtnAvanti2_Click(sender As Object, e As EventArgs) Handles BtnAvanti2.Click

        ProceduraGuidata(3)

    End Sub

    ''' <summary>
    ''' Returns to step 2, which reads the drive list of the selected device again.
    ''' </summary>
    Private Sub BtnIndietro3_Click(sender As Object, e As EventArgs) Handles BtnIndietro3.Click

        ProceduraGuidata(2)

    End Sub

    ''' <summary>
    ''' Returns to step 1, which reads the device list again.
    ''' </summary>
    Private Sub BtnIndietro2_Click(sender As Object, e As EventArgs) Handles BtnIndietro2.Click

        ProceduraGuidata(1)

    End Sub

    ''' <summary>
    ''' Device path: ImportaFile copies the selected project and returns the local path and the job
    ''' name without its extension. The record is read and the text file written only when both
    ''' steps succeed; otherwise the form stays visible for another attempt.
    ''' </summary>
    Private Sub BtnImp_Click(sender As Object, e As EventArgs) Handles BtnImp.Click

        Dim Pdanomefile As String = ""
        Dim PdaNomeLav As String = ""

        If ImportaFile(Pdanomefile, PdaNomeLav) Then

            If Importa_KolidaSurvXdatabase(Pdanomefile, PdaNomeLav) Then

                CreaFileTHR()

                ElabAuto = OpElabLib.Checked

                Me.Hide()

            End If


        End If

    End Sub

    ''' <summary>
    ''' Disk path: the chosen file is read where it lies, without the copy into ThpTempDir, so any
    ''' companion files used are the ones beside it.
    ''' </summary>
    Private Sub BtnImpFile_Click(sender As Object, e As EventArgs) Handles BtnImpFile.Click

        Dim objReader As New OpenFileDialog()
        Dim PDAnomelav As String = ""

        objReader.FileName = ""
        objReader.Filter = "File SurPad (*.pd)|*.pd"
        objReader.FilterIndex = 0

        If objReader.ShowDialog() = DialogResult.OK Then

            PDAnomelav = objReader.FileName

            ' Keeps the text after the last backslash and removes ".pd" or ".PD": C:\Jobs\Site1.pd
            ' gives Site1. A mixed-case extension such as .Pd stays in the name.
            PDAnomelav = PDAnomelav.Substring(PDAnomelav.LastIndexOf("\") + 1).Replace(".pd", "").Replace(".PD", "")

            If Importa_KolidaSurvXdatabase(objReader.FileName, PDAnomelav) Then

                CreaFileTHR()

                objReader.Dispose()

                ElabAuto = OpElabLib.Checked

                Me.Hide()

            End If


        End If


        objReader.Dispose()

    End Sub

    'Leggo le unita' presenti e riempio la lista
    Private Sub ListaDevice()
        ' Fills ListaTablet with the friendly name of each media device. Later steps find the
        ' device again by that name, so when two devices share a name the first one enumerated is
        ' used.
        Dim devices As IEnumerable(Of MediaDevice)

        Try

            devices = MediaDevice.GetDevices()

            ListaTablet.Items.Clear()

            For Each d As MediaDevice In devices

                ListaTablet.Items.Add(d.FriendlyName, 0)

            Next
        Catch ex As Exception

            ' On failure the back and close buttons are re-enabled, so the wizard can still be
            ' left.
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

            Return

        End Try

    End Sub

    'Lista delle memorie
    Private Sub ListaDischi()

        ' Requires a selected device, which ProceduraGuidata checks before calling. The device is
        ' connected only for the drive query and disconnected before the Using block disposes of
        ' it.
        Try

            Using device As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)

                device.Connect()

                Dim drives = device.GetDrives()

                ListaMemorie.Items.Clear()

                For Each mydrive As MediaDriveInfo In drives

                    ' Lists drives by volume label. ListaLavori later builds the project path from
                    ' the selected label.
                    ListaMemorie.Items.Add(mydrive.VolumeLabel, 1)

                Next

                device.Disconnect()

            End Using

        Catch ex As Exception

            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento delle memorie ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

            Return

        End Try

    End Sub
    'Lista dei lavori su una memoria
    Private Sub ListaLavori()
        ' Searches the project folder on the selected drive, and all its subfolders, for .pd
        ' files. The folder comes from setting SurvPadDirProj or its default. Each match is
        ' recorded both in ListaRilievi and in ListLavoriSurvPad.
        Dim Files As IEnumerable(Of MediaFileInfo)

        Try

            Cursor.Current = Cursors.WaitCursor

            Using device As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)

                device.Connect()

                ' The path is a backslash, the volume label, then the configured folder: label Mem
                ' with setting \Work gives \Mem\Work.
                Files = device.GetDirectoryInfo("\" + ListaMemorie.SelectedItems(0).Text + GetSetting("SurvPadDirProj", "\SurPad\Project")).EnumerateFiles("*.pd", SearchOption.AllDirectories)

                ListaRilievi.Items.Clear()

                ' Sized to the enumerated count, then trimmed below to the entries actually kept.
                ' With 5 files found and 4 ending in .pd, the bounds end as 0 to 3. With none
                ' kept, kK stays -1 and the array ends up empty.
                ReDim ListLavoriSurvPad(Files.Count - 1)

                Dim kK As Short = -1

                For Each fiCube As MediaFileInfo In Files

                    ' Checks the extension again without regard to case, so only names ending in
                    ' .pd are kept.
                    If fiCube.Name.ToLower.EndsWith(".pd") Then

                        ListaRilievi.Items.Add(fiCube.Name, "rilievo_surv_pad")

                        kK += 1

                        ListLavoriSurvPad(kK) = fiCube

                    End If

                Next

                ReDim Preserve ListLavoriSurvPad(kK)

                device.Disconnect()  'Disconnette il device

            End Using

            Cursor.Current = Cursors.Default

            ' Raises the form again after the device work so the list stays in front.
            Me.BringToFront()
        Catch ex As Exception

            Cursor.Current = Cursors.Default

            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei lavori ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True

            Return

        End Try

    End Sub

    ''' <summary>
    ''' Wizard navigation: each step shows its panel, sets the instruction text and reloads that
    ''' step's list. Steps 2 and 3 need a selection in the previous list; when it is missing they
    ''' return without changing panel, so the user stays where they are.
    ''' </summary>
    Private Sub ProceduraGuidata(passo As Short)

        Select Case passo

            Case 1
                Panel1.BringToFront()
                ListaDevice()
                lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato SurPadObject ¤ importa direttamente il file", striLingua, "TabMsg")

            Case 2

                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                lbl_istruz.Text = TradGlob.Traduci("Seleziona la memoria principale della periferica (tablet)", striLingua, "TabMsg")
                Panel2.BringToFront()
                ListaDischi()


            Case 3

                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una memoria dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                lbl_istruz.Text = TradGlob.Traduci("Seleziona il rilievo da importare ¤ ( N.B: Il lavoro NON deve essere aperto su SurPad )", striLingua, "TabMsg")

                Panel3.BringToFront()

                ListaLavori()

        End Select
    End Sub

    ''' <summary>
    ''' Copies the selected device project into ThpTempDir and returns, through its ByRef arguments,
    ''' the local path and the job name without extension. It returns False with a message when
    ''' nothing is selected, when the name is not found, or when any device or file step throws.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String, ByRef NomeLib As String) As Boolean

        If ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor

        Try

            Dim iPos As Short

            Using device As MediaDevice = MediaDevice.GetDevices().First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)

                Dim kK As Short = -1

                For iPos = 0 To ListLavoriSurvPad.GetUpperBound(0)

                    ' Matches names without regard to case and takes the first hit. Because the
                    ' search covers subfolders, two projects with the same name in different
                    ' folders resolve to whichever was listed first.
                    If ListLavoriSurvPad(iPos).Name.ToLower = ListaRilievi.SelectedItems(0).Text.ToLower Then kK = iPos : Exit For

                Next

                If kK = -1 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                device.Connect()   'Connette il device

                ' The device copy passes through memory before being written to disk, so the whole
                ' database is held in RAM during the transfer.
                Dim DevFileS As New MemoryStream

                device.DownloadFile(ListLavoriSurvPad(kK).FullName, DevFileS)

                If File.Exists(ThpTempDir + "\survpad_project.pd") Then

                    File.Delete(ThpTempDir + "\survpad_project.pd")

                End If

                Dim newFileS As New FileStream(ThpTempDir + "\survpad_project.pd", FileMode.Create, FileAccess.Write)

                DevFileS.WriteTo(newFileS)

                newFileS.Close()

                NomeFilePD = ThpTempDir + "\survpad_project.pd"

                ' Job name from the device file name: Site1.pd gives Site1.
                NomeLib = ListLavoriSurvPad(kK).Name.Replace(".pd", "").Replace(".PD", "")

                ' SQLite keeps recent changes in a rollback journal, or in -wal and -shm files
                ' beside the database. Each companion is deleted locally first and copied only if
                ' it exists on the device, so a leftover from an earlier import is never paired
                ' with the new database.
                If File.Exists(ThpTempDir + "\survpad_project.pd-journal") Then

                    File.Delete(ThpTempDir + "\survpad_project.pd-journal")

                End If

                ' Each companion's device path is the project path with the suffix appended,
                ' following SQLite's naming of these files.
                If device.FileExists(ListLavoriSurvPad(kK).FullName + "-journal") Then

                    Dim DevFileSJ As New MemoryStream

                    device.DownloadFile(ListLavoriSurvPad(kK).FullName + "-journal", DevFileSJ)

                    Dim newFileSJ As New FileStream(ThpTempDir + "\survpad_project.pd-journal", FileMode.Create, FileAccess.Write)

                    DevFileSJ.WriteTo(newFileSJ)

                    newFileSJ.Close()
                    newFileSJ.Dispose()

                End If

                If File.Exists(ThpTempDir + "\survpad_project.pd-shm") Then

                    File.Delete(ThpTempDir + "\survpad_project.pd-shm")

                End If

                If device.FileExists(ListLavoriSurvPad(kK).FullName + "-shm") Then

                    Dim DevFileSJ As New MemoryStream

                    device.DownloadFile(ListLavoriSurvPad(kK).FullName + "-shm", DevFileSJ)

                    Dim newFileSJ As New FileStream(ThpTempDir + "\survpad_project.pd-shm", FileMode.Create, FileAccess.Write)

                    DevFileSJ.WriteTo(newFileSJ)

                    newFileSJ.Close()
                    newFileSJ.Dispose()

                End If

                If File.Exists(ThpTempDir + "\survpad_project.pd-wal") Then

                    File.Delete(ThpTempDir + "\survpad_project.pd-wal")

                End If

                If device.FileExists(ListLavoriSurvPad(kK).FullName + "-wal") Then

                    Dim DevFileSJ As New MemoryStream

                    device.DownloadFile(ListLavoriSurvPad(kK).FullName + "-wal", DevFileSJ)

                    Dim newFileSJ As New FileStream(ThpTempDir + "\survpad_project.pd-wal", FileMode.Create, FileAccess.Write)

                    DevFileSJ.WriteTo(newFileSJ)

                    newFileSJ.Close()
                    newFileSJ.Dispose()

                End If


                ' Disconnecting only after all four transfers keeps a single session for the whole
                ' copy.
                device.Disconnect()   'Disconnette il device

                DevFileS.Close()
                DevFileS.Dispose()
                newFileS.Close()
                newFileS.Dispose()

            End Using

            Return True

        Catch ex As Exception

            Cursor.Current = Cursors.Default


            MessageBox.Show(TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads an R,G,B triple from settings for the requested role; any value outside 1 to 7 gives
    ''' black. For "47,57,71" the first comma is at 2 and the last at 5, so Red is "47", Green is
    ''' the two characters from position 3, "57", and Blue is "71". A string with one comma such as
    ''' "1,2" yields a negative length, and that, a non-number, or a component above 255 throws and
    ''' returns gray.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color

        Try

            Dim StriColor As String
            Dim Red As Short
            Dim Green As Short
            Dim Blue As Short

            Select Case TypeC
                Case 1
                    StriColor = GetSetting("ClrSfondoWin", "218,222,230")   'Sfondo form
                Case 2
                    StriColor = GetSetting("ClrSfondoTb", "47,57,71")       'Sfondo toolbar
                Case 3
                    StriColor = GetSetting("ClrSfondoLbl", "47,57,71")      'Sfondo etichette gruppi form
                Case 4
                    StriColor = GetSetting("ClrTextLbl", "255,255,255")      'Colore testo etichette gruppi
                Case 5
                    StriColor = GetSetting("ClrTema", "67,151,29")
                Case 6
                    StriColor = GetSetting("ClrTemaScuro", "49,111,21")
                Case 7
                    StriColor = GetSetting("ClrScuro", "24,25,28")
                Case Else
                    StriColor = "0,0,0"
            End Select

            StriColor = StriColor.Trim

            Red = CInt(StriColor.Substring(0, StriColor.IndexOf(",")))
            Green = CInt(StriColor.Substring(StriColor.IndexOf(",") + 1, StriColor.LastIndexOf(",") - StriColor.IndexOf(",") - 1))
            Blue = CInt(StriColor.Substring(StriColor.LastIndexOf(",") + 1))


            Return Color.FromArgb(Red, Green, Blue)

        Catch ex As Exception

            Return Color.Gray

        End Try

    End Function


    ''' <summary>
    ''' Reads the SQLite project at FileStrum into Libretto. Returns True when the import produced
    ''' base stations, lat-long points or local points. Points come from table Point, enriched by
    ''' GPSCoordinate and Covariance, or from GPSCoordinate alone when Point gives no rows. Images
    ''' and the reference system are read when their options are set. Points are then grouped by
    ''' base, and the base-less ones are reconciled. A "no such table" error for Point, ImageRemark
    ''' or CoordinateSystemDetail is passed over without a message.
    ''' </summary>
    Private Function Importa_KolidaSurvXdatabase(FileStrum As String, NomeLib As String) As Boolean

        Dim CalcCoo As New CalcGPS
        Dim iPto As Integer
        Dim iBase As Short
        Dim PuntiGPS() As PuntoGPS
        Dim Kk As Integer
        Dim NumeroPti As Integer
        Dim geocentr As Co3D
        Dim Datax As Date
        Dim StriCoord As String
        Dim StriTemp As String
        Dim CurrentFileName As String
        Dim IdP As String = ""
        Dim kX As Short
        Dim kL As Short
        Dim kLibGps As Short
        Dim kLibLatLong As Short
        Dim kXYZ As Short
        Dim Indi As Short
        Dim Newx As Single
        Dim Newy As Single

        'Inizializza le variabili Libretto
        kX = 0
        ' kX and kL are not changed anywhere below, so the final validity test rests on the base
        ' count, kLibLatLong and kXYZ.
        iBase = 0
        kL = 0
        kLibLatLong = 0
        kXYZ = 0
        Indi = 0

        ' Each list shrinks to the empty slot 0, so the 1-based loops below and in CreaFileTHR
        ' start from nothing instead of from the previous import.
        ReDim EntCAD(Indi)
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ReDim PuntiGPS(0)
        Kk = 0

        CurrentFileName = NomeLib
        ' CreaFileTHR turns the newline in this note into Chr(1), which keeps the note on one
        ' output line.
        Libretto.Annotazioni = "SurPad file format" + vbCrLf + FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        'Estraggo le informazioni dal file
        StriCoord = ""

        ' The image folder is asked for before reading starts, so the dialog does not interrupt
        ' the database pass. Cancelling leaves JobImgFolder empty, and the image table is then
        ' skipped.
        If OpImpImg.Checked Then
            Dim FolderImg As New FolderBrowserDialog

            FolderImg.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")

            If FolderImg.ShowDialog = DialogResult.OK Then
                JobImgFolder = FolderImg.SelectedPath
            Else
                JobImgFolder = ""
            End If

            FolderImg.Dispose()

        End If

        Cursor.Current = Cursors.WaitCursor

        ' GetDatabaseParam builds the connection string into StriCoord and test-opens it. A
        ' missing file or a failed open makes the whole import return False at the end.
        If GetDatabaseParam(StriCoord, FileStrum) Then

            Dim connection As System.Data.SQLite.SQLiteConnection = Nothing
            Dim reader As System.Data.SQLite.SQLiteDataReader = Nothing
            Dim cmd As System.Data.SQLite.SQLiteCommand = Nothing
            Dim sql As String

            Try

                connection = New System.Data.SQLite.SQLiteConnection(StriCoord)
                connection.Open()
            Catch ex As Exception

                Cursor.Current = Cursors.Default

                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Return False

            End Try

            'LEGGO I PUNTI GPS

            Try

                sql = "SELECT * FROM Point"
                cmd = New System.Data.SQLite.SQLiteCommand(sql, connection)
                reader = cmd.ExecuteReader()

                ' Capacity grows in steps of 500 while Kk counts rows from 1: the 501st row raises
                ' NumeroPti to 1000. The array is trimmed to Kk afterwards, and slot 0 stays
                ' empty.
                NumeroPti = 500

                ReDim PuntiGPS(NumeroPti)

                While reader.Read()

                    Kk += 1

                    If Kk > NumeroPti Then NumeroPti += 500 : ReDim Preserve PuntiGPS(NumeroPti)


                    ' Names are trimmed and upper-cased here because the base grouping and the
                    ' duplicate checks later compare upper-case names.
                    PuntiGPS(Kk).Nome = reader("NAME").ToString.Trim.ToUpper
                    PuntiGPS(Kk).PtoId1 = reader("GPSID").ToString.Trim    'Attenzione KKolida non necessariamente ha id in sequenza e univoco)
                    PuntiGPS(Kk).PtoId2 = reader("ID").ToString.Trim    'Attenzione KKolida non necessariamente ha id in sequenza e univoco)
                    PuntiGPS(Kk).Descr = reader("CODE").ToString.Trim
                    ' Val accepts only a period as decimal separator, so commas are swapped first:
                    ' "12,5" reads as 12.5, while an empty field or plain text reads as 0.
                    PuntiGPS(Kk).PosLoc.x = Val(reader("East").ToString.Replace(",", "."))
                    PuntiGPS(Kk).PosLoc.y = Val(reader("North").ToString.Replace(",", "."))
                    PuntiGPS(Kk).PosLoc.z = Val(reader("Height").ToString.Replace(",", "."))

                    ' Converts degrees to radians: 45 becomes about 0.7854. Every later use of Lat
                    ' and Lon, including GeograficheToGeocentriche, takes radians.
                    PuntiGPS(Kk).Lat = Val(reader("Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                    PuntiGPS(Kk).Lon = Val(reader("Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                    PuntiGPS(Kk).H_Ell = Val(reader("Altitude").ToString.Replace(",", "."))

                    ' With no Reference, a point from this table counts as base-less unless the
                    ' GPSCoordinate pass below assigns one.
                    PuntiGPS(Kk).Reference = ""

                    ' Placeholder quality, kept only for points the GPSCoordinate pass does not
                    ' match; matched points get their value from Pos_State.
                    PuntiGPS(Kk).Qual = 7    'Non c'e' nessuna indicazione relativamente alla qualita' del punto



                    ' Antenna height starts at 0 and is replaced only when a matched GPSCoordinate
                    ' row supplies one.
                    PuntiGPS(Kk).H_Ant = 0


                    ' Seven slots, of which 1 to 6 are used, in the order xx, xy, xz, yy, yz, zz.
                    ' Left at zero they produce "0,0,0,0,0,0", which VerificaMatrice returns
                    ' unchanged.
                    ReDim PuntiGPS(Kk).MatrixVarCov(6)   'Matrice var/cov del punto

                    ' An empty code becomes nn, so every point carries a description; Code is its
                    ' upper-case copy.
                    If PuntiGPS(Kk).Descr = "" Then PuntiGPS(Kk).Descr = "nn"

                    PuntiGPS(Kk).Code = PuntiGPS(Kk).Descr.ToUpper

                End While

                reader.Close()

            Catch ex As Exception

                ' A missing Point table is expected and handled silently: Kk stays 0 and
                ' GPSCoordinate becomes the only source below.
                If ex.Message.ToLower.IndexOf("no such table") < 0 Then

                    MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If

                If Not IsNothing(reader) Then reader.Close()

            End Try

            ' Kk decides the mode. At 0, GPSCoordinate supplies every point; otherwise its rows
            ' only add GPS detail to the points already read from Point.
            If Kk = 0 Then

                Try

                    sql = "select * from GPSCoordinate"
                    cmd = New System.Data.SQLite.SQLiteCommand(sql, connection)
                    reader = cmd.ExecuteReader()

                    While reader.Read()

                        Kk += 1


                        ' NumeroPti can still be 0 here if the Point query failed before the array
                        ' was sized; in that case the first row raises it to 500.
                        If Kk > NumeroPti Then NumeroPti += 500 : ReDim Preserve PuntiGPS(NumeroPti)


                        PuntiGPS(Kk).Nome = reader("NAME").ToString.Trim.ToUpper
                        PuntiGPS(Kk).PtoId1 = reader("GPSID").ToString.Trim    'Attenzione KKolida non necessariamente ha id in sequenza e univoco)
                        PuntiGPS(Kk).PtoId2 = reader("ID").ToString.Trim    'Attenzione KKolida non necessariamente ha id in sequenza e univoco)
                        PuntiGPS(Kk).Descr = reader("CODE").ToString.Trim
                        PuntiGPS(Kk).PosLoc.x = Val(reader("East").ToString.Replace(",", "."))
                        PuntiGPS(Kk).PosLoc.y = Val(reader("North").ToString.Replace(",", "."))
                        PuntiGPS(Kk).PosLoc.z = Val(reader("Height").ToString.Replace(",", "."))

                        If PuntiGPS(Kk).Descr = "" Then PuntiGPS(Kk).Descr = "nn"

                        PuntiGPS(Kk).Code = PuntiGPS(Kk).Descr.ToUpper

                        ' RecordExist tests whether the column exists in the result, not what it
                        ' holds. With Latitude present, the processed position is used and the
                        ' antenna height is set to 0. Otherwise the raw WGS84 position is used
                        ' together with the recorded antenna height.
                        If RecordExist(reader, "Latitude") Then

                            'Legge le coordinte elaborate da SurPad
                            PuntiGPS(Kk).Lat = Val(reader("Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                            PuntiGPS(Kk).Lon = Val(reader("Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                            PuntiGPS(Kk).H_Ell = Val(reader("Altitude").ToString.Replace(",", "."))
                            PuntiGPS(Kk).H_Ant = 0


                        Else

                            'Legge le coordinte ricevute dal GPS
                            PuntiGPS(Kk).Lat = Val(reader("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                            PuntiGPS(Kk).Lon = Val(reader("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                            PuntiGPS(Kk).H_Ell = Val(reader("WGS84Altitude").ToString.Replace(",", "."))
                            PuntiGPS(Kk).H_Ant = Val(reader("Antenna_AntennaHeight").ToString.Replace(",", "."))

                        End If

                        ' Gdop is not read from any table, so it stays 0 for every point.
                        PuntiGPS(Kk).Pdop = Val(reader("PDOP").ToString.Replace(",", "."))
                        PuntiGPS(Kk).H_Prec = Val(reader("HRMS").ToString.Replace(",", "."))
                        PuntiGPS(Kk).V_Prec = Val(reader("VRMS").ToString.Replace(",", "."))
                        PuntiGPS(Kk).NSat = CShort(Val(reader("Satellite_Locked").ToString.Replace(",", ".")))

                        ' Base_ID is upper-cased and trimmed so that identical ids collapse into
                        ' one base in MemorizzaReferenceObsato.
                        PuntiGPS(Kk).Reference = reader("Base_ID").ToString.ToUpper.Trim    'Relativo alla numerazione interna di Kolida non all'ID

                        Try

                            PuntiGPS(Kk).DataRil = reader("LocalDate").ToString.Trim
                            PuntiGPS(Kk).OraRil = reader("LocalTime").ToString.Trim

                            ' Only values that IsDate accepts are reformatted; other text is kept
                            ' as read. If reading these columns throws, date, time and DateTime
                            ' are all replaced with the current moment.
                            If IsDate(PuntiGPS(Kk).DataRil) Then
                                Datax = Convert.ToDateTime(PuntiGPS(Kk).DataRil)
                                PuntiGPS(Kk).DataRil = Format(Datax, "dd/MM/yyyy")
                            End If

                            If IsDate(PuntiGPS(Kk).OraRil) Then
                                Datax = Convert.ToDateTime(PuntiGPS(Kk).OraRil)
                                PuntiGPS(Kk).OraRil = Format(Datax, "HH:mm:ss")
                            End If

                            ' DateTime is set only in this branch. MemorizzaReferenceObsato reads
                            ' it for base start and end times and falls back to the current time
                            ' when it is empty.
                            PuntiGPS(Kk).DateTime = reader("LocalDate").ToString.Trim + " " + reader("LocalTime").ToString.Trim

                        Catch ex As Exception

                            PuntiGPS(Kk).DataRil = Format$(Now, "dd/MM/yyyy")
                            PuntiGPS(Kk).OraRil = Format$(Now, "HH:mm:ss")
                            PuntiGPS(Kk).DateTime = Format$(Now, "dd/MM/yyyy") + " " + Format$(Now, "HH:mm:ss")

                        End Try

                        ReDim PuntiGPS(Kk).MatrixVarCov(6)   'Matrice var/cov del punto

                        ' A base is kept only when its latitude, longitude and altitude are all
                        ' non-zero. Otherwise Reference is cleared and the point falls into the
                        ' lat-long list, so a base at altitude exactly 0 counts as missing.
                        If PuntiGPS(Kk).Reference <> "" Then

                            Dim LatBase As Double
                            Dim LonBase As Double
                            Dim AltBase As Single

                            LatBase = Val(reader("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                            LonBase = Val(reader("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                            AltBase = Val(reader("Base_Altitude").ToString.Replace(",", "."))

                            If LatBase <> 0 And LonBase <> 0 And AltBase <> 0 Then  'Se la base è ferma e con coordinate valide

                                ' Converts the base position, given in radians plus height, to
                                ' geocentric XYZ. The baselines later subtract this value from
                                ' each point's geocentric position.
                                Call CalcCoo.GeograficheToGeocentriche(LatBase, LonBase, AltBase, 3, geocentr.x, geocentr.y, geocentr.z)

                                PuntiGPS(Kk).PosBase = geocentr

                            Else

                                PuntiGPS(Kk).PosBase.x = 0
                                PuntiGPS(Kk).PosBase.y = 0
                                PuntiGPS(Kk).PosBase.z = 0
                                PuntiGPS(Kk).Reference = ""

                            End If

                        End If

                        ' Status text is compared upper-cased. Values outside the listed set fall
                        ' to Case Else and get 0, the same as PPP.
                        StriTemp = reader("Pos_State").ToString.Trim.ToUpper

                        Select Case StriTemp

                            Case "FIXED", "FISSATO"

                                PuntiGPS(Kk).Qual = 4

                            Case "FLOAT"

                                PuntiGPS(Kk).Qual = 5

                            Case "DGNSS"

                                PuntiGPS(Kk).Qual = 2

                            Case "SINGLE"

                                PuntiGPS(Kk).Qual = 1

                            Case "PPP"

                                PuntiGPS(Kk).Qual = 0

                            Case Else

                                PuntiGPS(Kk).Qual = 0

                        End Select

                    End While

                    reader.Close()

                Catch ex As Exception


                    MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    If Not IsNothing(reader) Then reader.Close()

                End Try

                ' Trims the spare capacity so that GetUpperBound(0) below equals the number of
                ' points read.
                ReDim Preserve PuntiGPS(Kk)

            Else

                Try

                    ' The number of Point rows is fixed by now; this pass only updates matched
                    ' entries in place.
                    ReDim Preserve PuntiGPS(Kk)

                    sql = "select * from GPSCoordinate"
                    cmd = New System.Data.SQLite.SQLiteCommand(sql, connection)
                    reader = cmd.ExecuteReader()

                    While reader.Read()

                        ' Each row's ID is compared with the GPSID of every point in turn, and
                        ' only the first match is updated. n rows against m points therefore cost
                        ' up to n times m comparisons, and rows with no match are ignored.
                        IdP = reader("ID").ToString.Trim

                        For iPto = 1 To Kk

                            If PuntiGPS(iPto).PtoId1 = IdP Then

                                'Valuto se caricare le coordinate corrette
                                If RecordOK(reader, "CorrectX") And RecordOK(reader, "CorrectY") And RecordOK(reader, "CorrectH") Then

                                    ' When all three Correct columns exist and all are 0, the raw
                                    ' WGS84 position and antenna height replace the values from
                                    ' Point. When any of them is non-zero, the Point position is
                                    ' kept and the antenna height is set to 0. When the columns
                                    ' are absent, the raw WGS84 values are used.
                                    If Val(reader("CorrectX").ToString.Replace(",", ".")) = 0 And Val(reader("CorrectY").ToString.Replace(",", ".")) = 0 And Val(reader("CorrectH").ToString.Replace(",", ".")) = 0 Then

                                        PuntiGPS(iPto).Lat = Val(reader("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                        PuntiGPS(iPto).Lon = Val(reader("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                        PuntiGPS(iPto).H_Ell = Val(reader("WGS84Altitude").ToString.Replace(",", "."))
                                        PuntiGPS(iPto).H_Ant = Val(reader("Antenna_AntennaHeight").ToString.Replace(",", "."))

                                    Else

                                        PuntiGPS(iPto).H_Ant = 0 'Altezza antenna già data in Correct

                                    End If

                                Else

                                    'Legge le coordinte ricevute dal GPS
                                    PuntiGPS(iPto).Lat = Val(reader("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    PuntiGPS(iPto).Lon = Val(reader("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    PuntiGPS(iPto).H_Ell = Val(reader("WGS84Altitude").ToString.Replace(",", "."))
                                    PuntiGPS(iPto).H_Ant = Val(reader("Antenna_AntennaHeight").ToString.Replace(",", "."))

                                End If

                                ' Precision, satellite count and base id overwrite the Point
                                ' values for the matched entry, read the same way as in the
                                ' GPSCoordinate-only branch.
                                PuntiGPS(iPto).Pdop = Val(reader("PDOP").ToString.Replace(",", "."))

                                PuntiGPS(iPto).H_Prec = Val(reader("HRMS").ToString.Replace(",", "."))
                                PuntiGPS(iPto).V_Prec = Val(reader("VRMS").ToString.Replace(",", "."))
                                PuntiGPS(iPto).NSat = CShort(Val(reader("Satellite_Locked").ToString.Replace(",", ".")))

                                PuntiGPS(iPto).Reference = reader("Base_ID").ToString.ToUpper.Trim    'Relativo alla numerazione interna di Kolida non all'ID

                                'Correggo le date e ore se non sono traducibili in date valide
                                If RecordOK(reader, "LocalDate") Then PuntiGPS(iPto).DataRil = reader("LocalDate").ToString.Trim Else PuntiGPS(iPto).DataRil = Format(Datax, "dd/MM/yyyy")
                                If RecordOK(reader, "LocalTime") Then PuntiGPS(iPto).OraRil = reader("LocalTime").ToString.Trim Else PuntiGPS(iPto).OraRil = Format(Datax, "HH:mm:ss")

                                If IsDate(PuntiGPS(iPto).DataRil) Then
                                    Datax = Convert.ToDateTime(PuntiGPS(iPto).DataRil)
                                    PuntiGPS(iPto).DataRil = Format(Datax, "dd/MM/yyyy")
                                End If

                                If IsDate(PuntiGPS(iPto).OraRil) Then
                                    Datax = Convert.ToDateTime(PuntiGPS(iPto).OraRil)
                                    PuntiGPS(iPto).OraRil = Format(Datax, "HH:mm:ss")
                                End If

                                ' Same base rule as in the GPSCoordinate-only branch: all three
                                ' base values must be non-zero, or the point loses its base.
                                If PuntiGPS(iPto).Reference <> "" Then

                                    Dim LatBase As Double
                                    Dim LonBase As Double
                                    Dim AltBase As Single

                                    LatBase = Val(reader("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    LonBase = Val(reader("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                    AltBase = Val(reader("Base_Altitude").ToString.Replace(",", "."))

                                    If LatBase <> 0 And LonBase <> 0 And AltBase <> 0 Then  'Se la base è ferma e con coordinate valide

                                        Call CalcCoo.GeograficheToGeocentriche(LatBase, LonBase, AltBase, 3, geocentr.x, geocentr.y, geocentr.z)

                                        PuntiGPS(iPto).PosBase = geocentr

                                    Else

                                        PuntiGPS(iPto).PosBase.x = 0
                                        PuntiGPS(iPto).PosBase.y = 0
                                        PuntiGPS(iPto).PosBase.z = 0
                                        PuntiGPS(iPto).Reference = ""

                                    End If

                                End If

                                StriTemp = reader("Pos_State").ToString.Trim.ToUpper

                                Select Case StriTemp

                                    Case "FIXED", "FISSATO"

                                        PuntiGPS(iPto).Qual = 4

                                    Case "FLOAT"

                                        PuntiGPS(iPto).Qual = 5

                                    Case "DGNSS"

                                        PuntiGPS(iPto).Qual = 2

                                    Case "SINGLE"

                                        PuntiGPS(iPto).Qual = 1

                                    Case "PPP"

                                        PuntiGPS(iPto).Qual = 0

                                    Case Else

                                        PuntiGPS(iPto).Qual = 0

                                End Select

                                ' Builds the covariance from the RMS values, tripling the diagonal
                                ' terms. ERMS 0.01, NRMS 0.02 and VRMS 0.03 give 0.0003, 0.0002,
                                ' 0.0003, 0.0012, 0.0006 and 0.0027. A Covariance row for the same
                                ' point, read next, replaces these values.
                                Newy = Val(reader("NRMS").ToString.Replace(",", "."))
                                Newx = Val(reader("ERMS").ToString.Replace(",", "."))

                                PuntiGPS(iPto).MatrixVarCov(1) = Newx * Newx * 3 '3 sigma come indicato nel manuale utente tablet)
                                PuntiGPS(iPto).MatrixVarCov(2) = Newx * Newy
                                PuntiGPS(iPto).MatrixVarCov(3) = Newx * PuntiGPS(iPto).V_Prec
                                PuntiGPS(iPto).MatrixVarCov(4) = Newy * Newy * 3 '3 sigma come indicato nel manuale utente tablet)
                                PuntiGPS(iPto).MatrixVarCov(5) = Newy * PuntiGPS(iPto).V_Prec
                                PuntiGPS(iPto).MatrixVarCov(6) = PuntiGPS(iPto).V_Prec * PuntiGPS(iPto).V_Prec * 3 '3 sigma come indicato nel manuale utente tablet)

                                Exit For

                            End If

                        Next

                    End While

                    reader.Close()

                Catch ex As Exception


                    MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    If Not IsNothing(reader) Then reader.Close()

                End Try
            End If

            'Legge le matrici di covarianza dei punti
            Try

                ' TableOK checks sqlite_master first, so a project without this table skips the
                ' pass instead of raising an error. Values read here overwrite whatever earlier
                ' passes put in MatrixVarCov for points matched on GPSID.
                If TableOK(connection, "Covariance") Then
                    sql = "select * from Covariance"
                    cmd = New System.Data.SQLite.SQLiteCommand(sql, connection)
                    reader = cmd.ExecuteReader()

                    While reader.Read()

                        IdP = reader("ID").ToString.Trim

                        For iPto = 1 To Kk

                            If PuntiGPS(iPto).PtoId1 = IdP Then

                                ' Columns map to slots 1 to 6 in the order xx, xy, xz, yy, yz, zz,
                                ' trimmed and comma-converted like the other numeric fields.
                                PuntiGPS(iPto).MatrixVarCov(1) = Val(reader("Covxx").ToString.Trim.Replace(",", "."))
                                PuntiGPS(iPto).MatrixVarCov(2) = Val(reader("Covxy").ToString.Trim.Replace(",", "."))
                                PuntiGPS(iPto).MatrixVarCov(3) = Val(reader("Covxz").ToString.Trim.Replace(",", "."))
                                PuntiGPS(iPto).MatrixVarCov(4) = Val(reader("Covyy").ToString.Trim.Replace(",", "."))
                                PuntiGPS(iPto).MatrixVarCov(5) = Val(reader("Covyz").ToString.Trim.Replace(",", "."))
                                PuntiGPS(iPto).MatrixVarCov(6) = Val(reader("Covzz").ToString.Trim.Replace(",", "."))

                                Exit For

                            End If

                        Next

                    End While

                    reader.Close()

                End If

            Catch ex As Exception


                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                If Not IsNothing(reader) Then reader.Close()

            End Try

            'Legge le immagini associate ai punti
            If OpImpImg.Checked And JobImgFolder <> "" Then

                ' Each ImageRemark row is written as a .jpg file in JobImgFolder for the first
                ' point whose ID column matches PointID. Two points with the same name write the
                ' same file, and the later row wins because FileMode.Create overwrites.
                Try

                    sql = "select * from ImageRemark"
                    cmd = New System.Data.SQLite.SQLiteCommand(sql, connection)
                    reader = cmd.ExecuteReader()

                    While reader.Read()

                        IdP = reader("PointID").ToString.Trim

                        Dim ImgBin As Object = reader("ImageRemark")

                        For iPto = 1 To Kk

                            If PuntiGPS(iPto).PtoId2 = IdP Then

                                ' The file name is the upper-cased point name with .jpg appended.
                                Dim ImgFile As String = JobImgFolder + "\" + PuntiGPS(iPto).Nome + ".jpg"

                                ' PercorsoInCartella resolves the full path and accepts only files
                                ' inside JobImgFolder. A point name containing "..\" or a drive
                                ' letter that leads outside the folder gets no image.
                                If PercorsoInCartella(JobImgFolder, ImgFile) Then

                                    Using writer As New BinaryWriter(File.Open(ImgFile, FileMode.Create))
                                        Try

                                            writer.Write(ImgBin)

                                        Finally

                                            writer.Close()

                                        End Try
                                    End Using

                                End If

                                ' Stops at the first matching point, so each image row is saved
                                ' once.
                                Exit For

                            End If

                        Next

                    End While

                    reader.Close()

                Catch ex As Exception

                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then

                        MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    End If

                    If Not IsNothing(reader) Then reader.Close()

                End Try

            End If


            If OpSistRif.Checked Then
                'Letto sistema di riferimento
                Dim elli As String = ""
                ' Scans every CoordinateSystemDetail row and keeps the last value found for each
                ' of the two titles. Titles are compared exactly, so a different spelling or
                ' language leaves elli or proj empty, and TipoTrasfGPS then becomes 0.
                Dim proj As String = ""
                Dim StriField As String
                Dim StriValue As String

                Try
                    sql = "select * from CoordinateSystemDetail"
                    cmd = New System.Data.SQLite.SQLiteCommand(sql, connection)
                    reader = cmd.ExecuteReader()

                    While reader.Read()

                        StriField = reader("Title")
                        StriValue = reader("Value")

                        If StriField = "Nome ellissoide" Then elli = StriValue
                        If StriField = "Modalità Proiezioni" Then proj = StriValue

                    End While

                    ' Maps the ellipsoid and projection names to a TipoTrasfGPS code. Names are
                    ' matched literally, including the two different projection spellings in the
                    ' WGS-84 and International 1924 branches, and any pair not listed gives 0.
                    Select Case elli
                        Case "WGS-84", "GRS80"

                            Select Case proj

                                Case "UTM"

                                    Libretto.TipoTrasfGPS = 2

                                Case "Mercatore Trasversa"

                                    Libretto.TipoTrasfGPS = 2

                                Case Else

                                    Libretto.TipoTrasfGPS = 0

                            End Select
                        Case "International 1924"

                            Select Case proj

                                Case "UTM"

                                    Libretto.TipoTrasfGPS = 3

                                Case "Mercatore Trasversale"

                                    Libretto.TipoTrasfGPS = 3

                                Case "Italy/ETRF2000-UTM-ED50 Fuso 32", "Italy/ETRF2000-UTM-ED50 Fuso 33"

                                    Libretto.TipoTrasfGPS = 4

                                Case "Italy/ETRF2000-Gauss Boaga Fuso Est", "Italy/ETRF2000-Gauss Boaga Fuso Ovest"

                                    Libretto.TipoTrasfGPS = 3

                                Case Else

                                    Libretto.TipoTrasfGPS = 0
                            End Select

                        Case "Bessel-1841"

                            Select Case proj

                                Case "Cassini Soldner"

                                    Libretto.TipoTrasfGPS = 9

                                Case Else

                                    Libretto.TipoTrasfGPS = 0

                            End Select

                        Case Else
                            Libretto.TipoTrasfGPS = 0
                    End Select

                    ' Scale factor and height mode are reset only when the table was read to the
                    ' end; if the read fails they keep their earlier values.
                    Libretto.FattScala = 0.0#
                    Libretto.TipoAltiGPS = 0

                Catch ex As Exception


                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then

                        MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    End If

                    If Not IsNothing(reader) Then reader.Close()

                End Try

                ' Closes the reader left open on the successful path; on failure the Catch has
                ' already closed it.
                If Not IsNothing(reader) Then reader.Close()
            End If

            ' All queries are finished here; cmd still refers to the last command created.
            connection.Close()

            cmd.Dispose()
            connection.Dispose()

            'Aggiungo le eventuali base rGPS
            MemorizzaReferenceObsato(PuntiGPS)

            'Inserisco i punti GPS nel libretto
            For iBase = 1 To Libretto.LibGPS.GetUpperBound(0)

                ' MemorizzaReferenceObsato has just rebuilt LibGPS with one entry per distinct
                ' base id. This loop attaches the points: each base scans the whole point list,
                ' takes those whose Reference equals its name, and grows all fourteen arrays by
                ' one per point.
                kLibGps = 0

                For iPto = 1 To PuntiGPS.GetUpperBound(0)

                    ' Both sides are upper-case: Reference from the reader, and NomeStaz from
                    ' MemorizzaReferenceObsato.
                    If PuntiGPS(iPto).Reference = Libretto.LibGPS(iBase).NomeStaz Then

                        kLibGps += 1

                        ReDim Preserve Libretto.LibGPS(iBase).NomePtoRil(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).BaselinePtoRil(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).HAntenna(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).CodePtoRil(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).DescrPtoRil(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).Matrice(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).Pdop(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).Gdop(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).Hprec(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).Vprec(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).NSat(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).Qual(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).DataRil(kLibGps)
                        ReDim Preserve Libretto.LibGPS(iBase).OraRil(kLibGps)

                        Libretto.LibGPS(iBase).NomePtoRil(kLibGps) = PuntiGPS(iPto).Nome
                        ' Joins slots 1 to 6 with commas after turning any locale comma into a
                        ' period. VerificaMatrice then reformats the six values to nine decimals.
                        Libretto.LibGPS(iBase).Matrice(kLibGps) = PuntiGPS(iPto).MatrixVarCov(1).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(2).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(3).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(4).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(5).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                        VerificaMatrice(Libretto.LibGPS(iBase).Matrice(kLibGps))
                        Libretto.LibGPS(iBase).Pdop(kLibGps) = PuntiGPS(iPto).Pdop
                        Libretto.LibGPS(iBase).Gdop(kLibGps) = PuntiGPS(iPto).Gdop
                        Libretto.LibGPS(iBase).DescrPtoRil(kLibGps) = PuntiGPS(iPto).Descr
                        Libretto.LibGPS(iBase).CodePtoRil(kLibGps) = PuntiGPS(iPto).Code
                        Libretto.LibGPS(iBase).Hprec(kLibGps) = PuntiGPS(iPto).H_Prec
                        Libretto.LibGPS(iBase).Vprec(kLibGps) = PuntiGPS(iPto).V_Prec
                        Libretto.LibGPS(iBase).NSat(kLibGps) = PuntiGPS(iPto).NSat
                        Libretto.LibGPS(iBase).Qual(kLibGps) = PuntiGPS(iPto).Qual
                        Libretto.LibGPS(iBase).HAntenna(kLibGps) = PuntiGPS(iPto).H_Ant
                        Libretto.LibGPS(iBase).DataRil(kLibGps) = PuntiGPS(iPto).DataRil
                        Libretto.LibGPS(iBase).OraRil(kLibGps) = PuntiGPS(iPto).OraRil

                        ' The baseline is point minus base in geocentric XYZ: a point at x
                        ' 4,512,310.5 with the base at x 4,512,300.0 gives 10.5, and y and z work
                        ' the same way.
                        Call CalcCoo.GeograficheToGeocentriche(PuntiGPS(iPto).Lat, PuntiGPS(iPto).Lon, PuntiGPS(iPto).H_Ell, 3, geocentr.x, geocentr.y, geocentr.z)

                        Libretto.LibGPS(iBase).BaselinePtoRil(kLibGps).x = geocentr.x - Libretto.LibGPS(iBase).Geocentriche.x
                        Libretto.LibGPS(iBase).BaselinePtoRil(kLibGps).y = geocentr.y - Libretto.LibGPS(iBase).Geocentriche.y
                        Libretto.LibGPS(iBase).BaselinePtoRil(kLibGps).z = geocentr.z - Libretto.LibGPS(iBase).Geocentriche.z

                    End If

                Next

            Next

            kLibLatLong = 0

            'Inserisce i punti LatLong nel libretto
            For iPto = 1 To PuntiGPS.GetUpperBound(0)

                ' A base-less point joins the lat-long list only if its latitude or longitude is
                ' non-zero. Rows without a GPS position, such as points with local coordinates
                ' only, are left out here.
                If PuntiGPS(iPto).Reference = "" And (PuntiGPS(iPto).Lat <> 0 Or PuntiGPS(iPto).Lon <> 0) Then

                    kLibLatLong += 1

                    ReDim Preserve Libretto.LibLatLong(kLibLatLong)

                    Libretto.LibLatLong(kLibLatLong).NomePtoRil = PuntiGPS(iPto).Nome
                    Libretto.LibLatLong(kLibLatLong).LatPtoRil = PuntiGPS(iPto).Lat
                    Libretto.LibLatLong(kLibLatLong).LongPtoRil = PuntiGPS(iPto).Lon
                    Libretto.LibLatLong(kLibLatLong).HEllPtoRil = PuntiGPS(iPto).H_Ell
                    Libretto.LibLatLong(kLibLatLong).HAnt = PuntiGPS(iPto).H_Ant
                    Libretto.LibLatLong(kLibLatLong).DescrPtoRil = PuntiGPS(iPto).Descr
                    Libretto.LibLatLong(kLibLatLong).CodePtoRil = PuntiGPS(iPto).Code
                    Libretto.LibLatLong(kLibLatLong).PDop = PuntiGPS(iPto).Pdop
                    Libretto.LibLatLong(kLibLatLong).GDop = PuntiGPS(iPto).Gdop
                    Libretto.LibLatLong(kLibLatLong).HPrec = PuntiGPS(iPto).H_Prec
                    Libretto.LibLatLong(kLibLatLong).VPrec = PuntiGPS(iPto).V_Prec
                    Libretto.LibLatLong(kLibLatLong).NSat = PuntiGPS(iPto).NSat
                    Libretto.LibLatLong(kLibLatLong).Matrice = PuntiGPS(iPto).MatrixVarCov(1).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(2).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(3).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(4).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(5).ToString.Trim.Replace(",", ".") + "," + PuntiGPS(iPto).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibLatLong(kLibLatLong).Matrice)
                    Libretto.LibLatLong(kLibLatLong).Qual = PuntiGPS(iPto).Qual
                    Libretto.LibLatLong(kLibLatLong).DataRil = PuntiGPS(iPto).DataRil
                    Libretto.LibLatLong(kLibLatLong).OraRil = PuntiGPS(iPto).OraRil

                End If

            Next

            kXYZ = 0

            'Inserisce i punti da traslare nel libretto
            If OpPuntiSurvX.Checked Then

                ' With the option set, every point with any non-zero local East, North or Height
                ' is also written as a known-coordinate point, independent of its GPS lists.
                For iPto = 1 To PuntiGPS.GetUpperBound(0)

                    If PuntiGPS(iPto).PosLoc.x <> 0 Or PuntiGPS(iPto).PosLoc.y <> 0 Or PuntiGPS(iPto).PosLoc.z <> 0 Then

                        kXYZ += 1

                        ReDim Preserve Libretto.LibXYZ(kXYZ)

                        Libretto.LibXYZ(kXYZ).NomePtoRil = PuntiGPS(iPto).Nome
                        Libretto.LibXYZ(kXYZ).PosPtoRil = PuntiGPS(iPto).PosLoc
                        Libretto.LibXYZ(kXYZ).DescrPtoRil = PuntiGPS(iPto).Descr
                        Libretto.LibXYZ(kXYZ).CodePtoRil = PuntiGPS(iPto).Code

                    End If

                Next

            End If

            Libretto.Titolo = CurrentFileName

            ' The import fails when nothing usable was produced: no base station, no lat-long
            ' point and no local point.
            If kX = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And kL = 0 And kLibLatLong = 0 And kXYZ = 0 Then

                MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' The order matters. Duplicates are removed before SistemaPuntiLatLongSuBase moves
            ' lat-long points under a base. AggiungiVRS runs last, after the lists have their
            ' final content, so the point it marks is one that remains.
            If OpElimDoppie.Checked Then EliminaMisureGpsDoppie()
            'Converte eventuali Lat-Long senza base in punti rispetto ad una base
            SistemaPuntiLatLongSuBase()

            'Controllo se è già presente la stringa [VRS] in uno dei punti, in ogni caso se nessun punto ha il [VRS] aggiungo sempre il [VRS] per indicare a Topograph
            'che il tipo strumento utilizzato è un VRS (altrimenti Topography stampa libretto non corretto, ha delle problematiche)
            AggiungiVRS()

            Return True

        Else

            ' Reached when the file is missing or cannot be opened; GetDatabaseParam has already
            ' shown any open error.
            Return False 'Restituisce se le misure sono state caricate o meno

        End If

    End Function


    ''' <summary>
    ''' Builds a SQLite connection string for file format version 3, then opens and closes a
    ''' connection to prove the file is readable. A missing file returns False without a message. An
    ''' open failure shows the error and returns False, with StringaConn already set.
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, FileDb As String) As Boolean
        If Not System.IO.File.Exists(FileDb) Then
            Return False 'File non esistente
        End If

        StringaConn = "Data Source=" + FileDb + ";Version=3;"

        Try

            Using connection As New System.Data.SQLite.SQLiteConnection(StringaConn)

                connection.Open()

                connection.Close()

            End Using

            Return True

        Catch ex As Exception

            MessageBox.Show(TradGlob.Traduci("Errore accesso al database ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Apertura file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Creates one LibGPS entry per distinct non-empty Reference, in order of first appearance, and
    ''' fills in its position and time span. References B1, B2, B1 give kArr entries B1 and B2 and a
    ''' LibGPS upper bound of 2. Any previous LibGPS contents are discarded; with no references,
    ''' LibGPS is left as it was.
    ''' </summary>
    Private Sub MemorizzaReferenceObsato(PuntiLetti() As PuntoGPS)

        Dim Pos As Integer
        Dim KGps As Short
        Dim kArr() As String
        ReDim kArr(0)

        Dim TotKgps As Short = 0


        For Pos = 1 To PuntiLetti.GetUpperBound(0)

            If PuntiLetti(Pos).Reference <> "" Then

                For KGps = 1 To kArr.GetUpperBound(0)

                    ' Already listed: the GoTo jumps to the end of the outer loop body, so the
                    ' reference is not added twice.
                    If kArr(KGps) = PuntiLetti(Pos).Reference.ToUpper Then GoTo Sciroto

                Next

                TotKgps += 1

                ReDim Preserve kArr(TotKgps)

                kArr(TotKgps) = PuntiLetti(Pos).Reference.ToUpper

            End If

Sciroto:

        Next

        If TotKgps <> 0 Then

            ReDim Libretto.LibGPS(TotKgps)

            For KGps = 1 To TotKgps

                Libretto.LibGPS(KGps).NomeStaz = kArr(KGps)

                For Pos = 1 To PuntiLetti.GetUpperBound(0)

                    ' Only the first point of each base sets the base's data before Exit For, so
                    ' later points of the same base do not change its position or start time.
                    If PuntiLetti(Pos).Reference.ToUpper = Libretto.LibGPS(KGps).NomeStaz Then
                        Libretto.LibGPS(KGps).Base_RTK = False
                        Libretto.LibGPS(KGps).HBase = 0.0#
                        Libretto.LibGPS(KGps).DescrStaz = "Reference"
                        Libretto.LibGPS(KGps).Geocentriche = PuntiLetti(Pos).PosBase
                        If PuntiLetti(Pos).DateTime <> "" Then
                            ' estrai splits "date time" on spaces and pads the result to four
                            ' parts; the first part is read as the start date.
                            Call estrai(" ", PuntiLetti(Pos).DateTime, 4)
                            Dim Datap As Date
                            Try
                                If IsDate(StrEstr(0)) Then Datap = Convert.ToDateTime(StrEstr(0)) : Libretto.LibGPS(KGps).DataInizio = Format(Datap, "dd/MM/yyyy")
                                If IsDate(StrEstr(3)) Then Datap = Convert.ToDateTime(StrEstr(3)) : Libretto.LibGPS(KGps).OraInizio = Format(Datap, "HH:mm")
                            Catch ex As Exception
                                Libretto.LibGPS(KGps).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(KGps).OraInizio = Format(Now, "HH:mm")
                            End Try
                        Else
                            Libretto.LibGPS(KGps).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(KGps).OraInizio = Format(Now, "HH:mm")
                        End If
                        ' End date and time come from the last point in the whole array, not the
                        ' last point of this base. Every base therefore gets the same end when
                        ' that point has a DateTime.
                        If PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime <> "" Then
                            Call estrai(" ", PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime, 4)
                            Dim Datap As Date
                            Try
                                If IsDate(StrEstr(0)) Then Datap = Convert.ToDateTime(StrEstr(0)) : Libretto.LibGPS(KGps).DataFine = Format(Datap, "dd/MM/yyyy")
                                If IsDate(StrEstr(3)) Then Datap = Convert.ToDateTime(StrEstr(3)) : Libretto.LibGPS(KGps).OraFine = Format(Datap, "HH:mm")
                            Catch ex As Exception
                                Libretto.LibGPS(KGps).DataFine = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(KGps).OraFine = Format(Now, "HH:mm")
                            End Try
                        Else
                            Libretto.LibGPS(KGps).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(KGps).OraFine = Format(Now, "HH:mm")
                        End If
                        Exit For
                    End If

                Next

            Next

        End If

    End Sub


    ''' <summary>
    ''' Normalises a covariance string in place. Six values are reformatted to nine decimals. Seven
    ''' values are read as six plus a scale, and each of the first six is multiplied by the seventh:
    ''' "1,2,3,4,5,6,0.5" becomes 0.500000000 through 3.000000000. Any other count becomes six
    ''' zeros, and the literal "0,0,0,0,0,0" is returned unchanged.
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)
        Dim arr() As String
        Dim a As Short

        Dim Virg() As String = {","}

        arr = Matrice.Split(Virg, StringSplitOptions.None)

        If Matrice <> "0,0,0,0,0,0" Then

            Try
                a = arr.GetUpperBound(0) + 1
            Catch ex As Exception

                a = 0
                Matrice = "0,0,0,0,0,0"
                Return

            End Try

            If a < 6 Or a > 7 Then

                Matrice = "0,0,0,0,0,0"
                Return

            Else

                If a = 7 Then

                    arr(0) = Convert.ToString(Val(arr(0)) * Val(arr(6))).Replace(",", ".")
                    arr(1) = Convert.ToString(Val(arr(1)) * Val(arr(6))).Replace(",", ".")
                    arr(2) = Convert.ToString(Val(arr(2)) * Val(arr(6))).Replace(",", ".")
                    arr(3) = Convert.ToString(Val(arr(3)) * Val(arr(6))).Replace(",", ".")
                    arr(4) = Convert.ToString(Val(arr(4)) * Val(arr(6))).Replace(",", ".")
                    arr(5) = Convert.ToString(Val(arr(5)) * Val(arr(6))).Replace(",", ".")
                    Matrice = MyOutFormat(Val(arr(0)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(1)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(2)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(3)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(4)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(5)), "0.000000000")

                ElseIf a = 6 Then

                    For m As Short = 0 To 5

                        arr(m) = arr(m).Replace(",", ".")

                    Next

                    Matrice = MyOutFormat(Val(arr(0)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(1)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(2)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(3)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(4)), "0.000000000") + "," + _
                                    MyOutFormat(Val(arr(5)), "0.000000000")

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Splits StriTot on cr into the shared StrEstr and returns the number of parts, padding with
    ''' empty strings up to ne. estrai(" ", "A B", 4) gives A, B, empty, empty and returns 4. "A B C
    ''' D E" with ne 4 keeps all five parts and returns 5.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short
        Dim Separat() As String = {cr}
        Dim a As Short

        StrEstr = StriTot.Split(Separat, StringSplitOptions.None)

        Try
            a = StrEstr.GetUpperBound(0) + 1

            If ne > a Then
                'Riparametro il numero delle stringhe in base a ne
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne
                For ri As Short = 0 To ne - 1
                    If IsNothing(StrEstr(ri)) Then StrEstr(ri) = ""
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If

        Catch ex As Exception

            estrai = 0

        End Try

        Return estrai

    End Function

    ''' <summary>
    ''' Removes from LibLatLong every point whose name is already a base or a rover in LibGPS, then
    ''' compacts the list in its original order. P1, P2, P3 with P2 as a rover become P1, P3.
    ''' </summary>
    Private Sub EliminaMisureGpsDoppie()
        Dim iPto As Short, iPtoOK As Short

        'Elimina dalla lista dei punti RTK eventuali punti che sono registrati come Baseline
        For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

            ' Blanking the name marks the entry; the compaction pass below keeps only named
            ' entries.
            If PuntoBaselinePresente(Libretto.LibLatLong(iPto).NomePtoRil) Then

                Libretto.LibLatLong(iPto).NomePtoRil = ""

            End If

        Next

        'Compatta la lista dei punti RTK rimasti
        iPtoOK = 0

        For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

            If Libretto.LibLatLong(iPto).NomePtoRil <> "" Then

                iPtoOK += 1

                Libretto.LibLatLong(iPtoOK) = Libretto.LibLatLong(iPto)

            End If
        Next

        ReDim Preserve Libretto.LibLatLong(iPtoOK)
    End Sub

    ''' <summary>
    ''' True when NomeP matches, ignoring case, the name of any named base or of any of its rover
    ''' points.
    ''' </summary>
    Private Function PuntoBaselinePresente(NomeP As String) As Boolean
        Dim iBase As Short, iPto As Short

        For iBase = 1 To Libretto.LibGPS.GetUpperBound(0)

            If Libretto.LibGPS(iBase).NomeStaz <> "" Then

                If Libretto.LibGPS(iBase).NomeStaz.ToUpper = NomeP.ToUpper Then

                    Return True

                End If

                For iPto = 1 To Libretto.LibGPS(iBase).NomePtoRil.GetUpperBound(0)

                    If Libretto.LibGPS(iBase).NomePtoRil(iPto).ToUpper = NomeP.ToUpper Then

                        Return True

                    End If

                Next
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Gives lat-long points a base where possible. With no base at all, the user either keeps them
    ''' as lat-long or picks one of them as the base, and the rest become its baselines. Otherwise
    ''' the first base whose three geocentric values are all non-zero receives them. It takes every
    ''' one if valid bases hold no points, or only those not yet under any base, with the rest
    ''' compacted. If no valid base exists, the points stay lat-long.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        Dim iPto As Short, iBaseX As Short = 0, iBaseZ As Short = 0, kPtiX As Short = 0
        Dim CalcCoo As CalcGPS, geocentr As Co3D

        ' Nothing to reconcile when both lists are empty.
        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0 Then Exit Sub

        CalcCoo = New CalcGPS

        If Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 Then
            'Non ci sono punti rTK
            Dim FrmSelBase As New FrmSelBase
            ' kPtiL counts the names offered. The first entry is preselected, so confirming the
            ' dialog yields a name.
            Dim kPtiLL As Short = 0
            'Riempio la lista dei punti
            FrmSelBase.ListPuntiLL1.Items.Clear()

            For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

                If Libretto.LibLatLong(iPto).NomePtoRil.Trim <> "" Then
                    FrmSelBase.ListPuntiLL1.Items.Add(Libretto.LibLatLong(iPto).NomePtoRil)
                    kPtiLL += 1
                End If

            Next

            FrmSelBase.ListPuntiLL1.SelectedIndex = 0
            FrmSelBase.ShowDialog()

            ' The user chose to keep the points as lat-long, so nothing changes.
            If FrmSelBase.OpPuntiLatLon.Checked Then
                FrmSelBase.Close()       'A questo punto chiudo la form
                FrmSelBase.Dispose()
                Exit Sub
            End If

            If FrmSelBase.OpSelBase.Checked Then

                Dim NomeBase As String

                NomeBase = FrmSelBase.ListPuntiLL1.Text

                ' AggiungiBaseDaLatLong rebuilds LibGPS with the chosen point as the only base, at
                ' index 1, and blanks that point's lat-long entries, so the loop below skips it.
                If AggiungiBaseDaLatLong(NomeBase) Then


                    iBaseX = 1
                    iBaseZ = 0

                    'Riporto tutti i punti all'interno della base
                    For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

                        ' Each remaining named point becomes a baseline of base 1, copied field by
                        ' field. LibLatLong is then emptied because every point now sits under the
                        ' base.
                        If Libretto.LibLatLong(iPto).NomePtoRil <> "" Then
                            Call CalcCoo.GeograficheToGeocentriche(Libretto.LibLatLong(iPto).LatPtoRil, Libretto.LibLatLong(iPto).LongPtoRil, Libretto.LibLatLong(iPto).HEllPtoRil, 3, geocentr.x, geocentr.y, geocentr.z)
                            iBaseZ += 1
                            ReDim Preserve Libretto.LibGPS(iBaseX).NomePtoRil(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).HAntenna(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).CodePtoRil(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).DescrPtoRil(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).Matrice(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).Pdop(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).Gdop(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).Hprec(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).Vprec(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).NSat(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).Qual(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).DataRil(iBaseZ)
                            ReDim Preserve Libretto.LibGPS(iBaseX).OraRil(iBaseZ)

                            Libretto.LibGPS(iBaseX).NomePtoRil(iBaseZ) = Libretto.LibLatLong(iPto).NomePtoRil
                            Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).x = geocentr.x - Libretto.LibGPS(iBaseX).Geocentriche.x
                            Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).y = geocentr.y - Libretto.LibGPS(iBaseX).Geocentriche.y
                            Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).z = geocentr.z - Libretto.LibGPS(iBaseX).Geocentriche.z
                            Libretto.LibGPS(iBaseX).HAntenna(iBaseZ) = Libretto.LibLatLong(iPto).HAnt
                            Libretto.LibGPS(iBaseX).CodePtoRil(iBaseZ) = Libretto.LibLatLong(iPto).CodePtoRil
                            Libretto.LibGPS(iBaseX).DescrPtoRil(iBaseZ) = Libretto.LibLatLong(iPto).DescrPtoRil
                            Libretto.LibGPS(iBaseX).Matrice(iBaseZ) = Libretto.LibLatLong(iPto).Matrice
                            Libretto.LibGPS(iBaseX).Pdop(iBaseZ) = Libretto.LibLatLong(iPto).PDop
                            Libretto.LibGPS(iBaseX).Gdop(iBaseZ) = Libretto.LibLatLong(iPto).GDop
                            Libretto.LibGPS(iBaseX).Hprec(iBaseZ) = Libretto.LibLatLong(iPto).HPrec
                            Libretto.LibGPS(iBaseX).Vprec(iBaseZ) = Libretto.LibLatLong(iPto).VPrec
                            Libretto.LibGPS(iBaseX).NSat(iBaseZ) = Libretto.LibLatLong(iPto).NSat
                            Libretto.LibGPS(iBaseX).Qual(iBaseZ) = Libretto.LibLatLong(iPto).Qual
                            Libretto.LibGPS(iBaseX).DataRil(iBaseZ) = Libretto.LibLatLong(iPto).DataRil
                            Libretto.LibGPS(iBaseX).OraRil(iBaseZ) = Libretto.LibLatLong(iPto).OraRil
                        End If
                    Next

                    ReDim Libretto.LibLatLong(0)

                End If

                FrmSelBase.Close()       'A questo punto chiudo la form
                FrmSelBase.Dispose()
                Exit Sub

            End If

        End If
        'Conta le basi valide

        For iPto = 1 To Libretto.LibGPS.GetUpperBound(0)

            ' A base counts as valid only when all three geocentric values are non-zero. iBaseX
            ' keeps the first valid base, and kPtiX counts named rover points across all valid
            ' bases.
            If Libretto.LibGPS(iPto).NomeStaz.ToUpper <> "" Then

                If Libretto.LibGPS(iPto).Geocentriche.x <> 0 And Libretto.LibGPS(iPto).Geocentriche.y <> 0 And Libretto.LibGPS(iPto).Geocentriche.z <> 0 Then

                    If iBaseX = 0 Then iBaseX = iPto
                    For iPtoX As Short = 1 To Libretto.LibGPS(iPto).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(iPto).NomePtoRil(iPtoX) <> "" Then kPtiX += 1
                    Next

                End If

            End If

        Next

        'Aggiungo ad eventuale base locale i punti rilevati lat-long se presente
        If kPtiX = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And iBaseX > 0 Then
            'Riporto tutti i punti all'interno della base
            For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

                ' When the valid bases hold no rover points, every named lat-long point is
                ' appended to the first valid base from index 1, and the lat-long list is emptied.
                If Libretto.LibLatLong(iPto).NomePtoRil <> "" Then
                    Call CalcCoo.GeograficheToGeocentriche(Libretto.LibLatLong(iPto).LatPtoRil, Libretto.LibLatLong(iPto).LongPtoRil, Libretto.LibLatLong(iPto).HEllPtoRil, 3, geocentr.x, geocentr.y, geocentr.z)
                    iBaseZ += 1
                    ReDim Preserve Libretto.LibGPS(iBaseX).NomePtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).HAntenna(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).CodePtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).DescrPtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Matrice(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Pdop(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Gdop(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Hprec(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Vprec(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).NSat(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Qual(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).DataRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).OraRil(iBaseZ)

                    Libretto.LibGPS(iBaseX).NomePtoRil(iBaseZ) = Libretto.LibLatLong(iPto).NomePtoRil
                    Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).x = geocentr.x - Libretto.LibGPS(iBaseX).Geocentriche.x
                    Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).y = geocentr.y - Libretto.LibGPS(iBaseX).Geocentriche.y
                    Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).z = geocentr.z - Libretto.LibGPS(iBaseX).Geocentriche.z
                    Libretto.LibGPS(iBaseX).HAntenna(iBaseZ) = Libretto.LibLatLong(iPto).HAnt
                    Libretto.LibGPS(iBaseX).CodePtoRil(iBaseZ) = Libretto.LibLatLong(iPto).CodePtoRil
                    Libretto.LibGPS(iBaseX).DescrPtoRil(iBaseZ) = Libretto.LibLatLong(iPto).DescrPtoRil
                    Libretto.LibGPS(iBaseX).Matrice(iBaseZ) = Libretto.LibLatLong(iPto).Matrice
                    Libretto.LibGPS(iBaseX).Pdop(iBaseZ) = Libretto.LibLatLong(iPto).PDop
                    Libretto.LibGPS(iBaseX).Gdop(iBaseZ) = Libretto.LibLatLong(iPto).GDop
                    Libretto.LibGPS(iBaseX).Hprec(iBaseZ) = Libretto.LibLatLong(iPto).HPrec
                    Libretto.LibGPS(iBaseX).Vprec(iBaseZ) = Libretto.LibLatLong(iPto).VPrec
                    Libretto.LibGPS(iBaseX).NSat(iBaseZ) = Libretto.LibLatLong(iPto).NSat
                    Libretto.LibGPS(iBaseX).Qual(iBaseZ) = Libretto.LibLatLong(iPto).Qual
                    Libretto.LibGPS(iBaseX).DataRil(iBaseZ) = Libretto.LibLatLong(iPto).DataRil
                    Libretto.LibGPS(iBaseX).OraRil(iBaseZ) = Libretto.LibLatLong(iPto).OraRil
                End If
            Next
            ReDim Libretto.LibLatLong(0)
        ElseIf kPtiX > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And iBaseX > 0 Then
            'Ci sono basi valide con punti al loro interno: i punti lat-long non ancora presenti
            'vengono associati alla prima base valida
            iBaseZ = Libretto.LibGPS(iBaseX).NomePtoRil.GetUpperBound(0)
            'Riporto tutti i punti all'interno della base
            For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

                ' Appends only points not yet under a base. The check also sees points appended in
                ' earlier iterations, so a second lat-long point with the same name as one just
                ' moved stays in the lat-long list. Moved entries are blanked for the compaction
                ' that follows.
                If Not PuntoBaselinePresente(Libretto.LibLatLong(iPto).NomePtoRil) Then
                    Call CalcCoo.GeograficheToGeocentriche(Libretto.LibLatLong(iPto).LatPtoRil, Libretto.LibLatLong(iPto).LongPtoRil, Libretto.LibLatLong(iPto).HEllPtoRil, 3, geocentr.x, geocentr.y, geocentr.z)
                    iBaseZ += 1

                    ReDim Preserve Libretto.LibGPS(iBaseX).NomePtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).HAntenna(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).CodePtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).DescrPtoRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Matrice(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Pdop(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Gdop(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Hprec(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Vprec(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).NSat(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).Qual(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).DataRil(iBaseZ)
                    ReDim Preserve Libretto.LibGPS(iBaseX).OraRil(iBaseZ)

                    Libretto.LibGPS(iBaseX).NomePtoRil(iBaseZ) = Libretto.LibLatLong(iPto).NomePtoRil
                    Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).x = geocentr.x - Libretto.LibGPS(iBaseX).Geocentriche.x
                    Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).y = geocentr.y - Libretto.LibGPS(iBaseX).Geocentriche.y
                    Libretto.LibGPS(iBaseX).BaselinePtoRil(iBaseZ).z = geocentr.z - Libretto.LibGPS(iBaseX).Geocentriche.z
                    Libretto.LibGPS(iBaseX).HAntenna(iBaseZ) = Libretto.LibLatLong(iPto).HAnt
                    Libretto.LibGPS(iBaseX).CodePtoRil(iBaseZ) = Libretto.LibLatLong(iPto).CodePtoRil
                    Libretto.LibGPS(iBaseX).DescrPtoRil(iBaseZ) = Libretto.LibLatLong(iPto).DescrPtoRil
                    Libretto.LibGPS(iBaseX).Matrice(iBaseZ) = Libretto.LibLatLong(iPto).Matrice
                    Libretto.LibGPS(iBaseX).Pdop(iBaseZ) = Libretto.LibLatLong(iPto).PDop
                    Libretto.LibGPS(iBaseX).Gdop(iBaseZ) = Libretto.LibLatLong(iPto).GDop
                    Libretto.LibGPS(iBaseX).Hprec(iBaseZ) = Libretto.LibLatLong(iPto).HPrec
                    Libretto.LibGPS(iBaseX).Vprec(iBaseZ) = Libretto.LibLatLong(iPto).VPrec
                    Libretto.LibGPS(iBaseX).NSat(iBaseZ) = Libretto.LibLatLong(iPto).NSat
                    Libretto.LibGPS(iBaseX).Qual(iBaseZ) = Libretto.LibLatLong(iPto).Qual
                    Libretto.LibGPS(iBaseX).DataRil(iBaseZ) = Libretto.LibLatLong(iPto).DataRil
                    Libretto.LibGPS(iBaseX).OraRil(iBaseZ) = Libretto.LibLatLong(iPto).OraRil
                    Libretto.LibLatLong(iPto).NomePtoRil = ""

                End If
            Next

            kPtiX = 0

            ' Keeps only the lat-long entries that still have a name, in their order, and trims
            ' the array to that count.
            For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

                If Libretto.LibLatLong(iPto).NomePtoRil <> "" Then

                    kPtiX += 1

                    Libretto.LibLatLong(kPtiX) = Libretto.LibLatLong(iPto)

                End If
            Next

            ReDim Preserve Libretto.LibLatLong(kPtiX)

        End If

    End Sub

    ''' <summary>
    ''' Turns the lat-long point named NomeB into the single base at LibGPS index 1 and blanks every
    ''' lat-long entry with that name. Returns False, changing nothing, when the name is absent. The
    ''' base position comes from the first matching entry. Its date and time become both start and
    ''' end when they parse; otherwise the current moment is used.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(NomeB As String) As Boolean
        'Aggiunge il punto nome come base
        Dim iPto As Integer, iBase As Integer, CoordG As Co3D

        For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

            If Libretto.LibLatLong(iPto).NomePtoRil = NomeB Then

                If iBase = 0 Then iBase = iPto

                Libretto.LibLatLong(iPto).NomePtoRil = ""

            End If
        Next

        If iBase = 0 Then Return False

        ReDim Libretto.LibGPS(1)

        Libretto.LibGPS(1).NomeStaz = NomeB
        Libretto.LibGPS(1).Base_RTK = False
        Libretto.LibGPS(1).HBase = 0.0#
        Libretto.LibGPS(1).DescrStaz = "Reference"
        Dim CalcCoo As New CalcGPS

        ' The base height is the ellipsoidal height minus the antenna height: 101.5 with a 1.8
        ' antenna gives 99.7.
        Call CalcCoo.GeograficheToGeocentriche(Libretto.LibLatLong(iBase).LatPtoRil, Libretto.LibLatLong(iBase).LongPtoRil, Libretto.LibLatLong(iBase).HEllPtoRil - Libretto.LibLatLong(iBase).HAnt, 3, CoordG.x, CoordG.y, CoordG.z)

        Libretto.LibGPS(1).Geocentriche = CoordG
        If IsDate(Libretto.LibLatLong(iBase).DataRil) Then
            Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(iBase).DataRil
            Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(iBase).DataRil
        Else
            Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
            Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
        End If
        If IsDate(Libretto.LibLatLong(iBase).OraRil) Then
            Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(iBase).OraRil
            Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(iBase).OraRil
        Else
            Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
            Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
        End If

        Return True

    End Function

    ''' <summary>
    ''' When no point carries [VRS] yet, appends it to the description of the first named rover of
    ''' the first named base, or failing that to the first named lat-long point. With neither,
    ''' nothing is marked.
    ''' </summary>
    Private Sub AggiungiVRS()
        'Questa procedura aggiunge la stringa [VRS] al primo punto valido per identificare lo strumento come
        'un VRS e non come RTK
        Dim iPto As Short
        Dim iPtoRil As Short


        If Not VerificaPresenzaVRS() Then

            'Non è presente [VRS] in alcun punto allora lo aggiungo al primo punto

            'Cerco prima un punto rtk riferito ad una base, altrimenti un punto senza base

            For iPto = 1 To Libretto.LibGPS.GetUpperBound(0)

                If Libretto.LibGPS(iPto).NomeStaz.ToUpper <> "" Then

                    For iPtoRil = 1 To Libretto.LibGPS(iPto).NomePtoRil.GetUpperBound(0)

                        If Libretto.LibGPS(iPto).NomePtoRil(iPtoRil) <> "" Then

                            Libretto.LibGPS(iPto).DescrPtoRil(iPtoRil) = Libretto.LibGPS(iPto).DescrPtoRil(iPtoRil) + "[VRS]"

                            Exit Sub

                        End If

                    Next

                End If

            Next

            For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

                If Libretto.LibLatLong(iPto).NomePtoRil <> "" Then

                    Libretto.LibLatLong(iPto).DescrPtoRil = Libretto.LibLatLong(iPto).DescrPtoRil + "[VRS]"

                    Exit Sub

                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' Searches, ignoring case, the descriptions of named rover points under named bases, then
    ''' those of named lat-long points. Entries with blank names are not checked, which matches the
    ''' entries AggiungiVRS could mark.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        'Verifica se è presente [VRS] in qualche punto
        Dim iPto As Short
        Dim iPtoRil As Short


        For iPto = 1 To Libretto.LibGPS.GetUpperBound(0)

            If Libretto.LibGPS(iPto).NomeStaz.ToUpper <> "" Then

                For iPtoRil = 1 To Libretto.LibGPS(iPto).NomePtoRil.GetUpperBound(0)

                    If Libretto.LibGPS(iPto).NomePtoRil(iPtoRil) <> "" Then

                        If Libretto.LibGPS(iPto).DescrPtoRil(iPtoRil).ToUpper.IndexOf("[VRS]") >= 0 Then

                            Return True

                        End If

                    End If

                Next

            End If

        Next

        For iPto = 1 To Libretto.LibLatLong.GetUpperBound(0)

            If Libretto.LibLatLong(iPto).NomePtoRil <> "" Then

                If Libretto.LibLatLong(iPto).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then

                    Return True

                End If

            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Compacts the entity list and writes it to FileCAD. Blank vertices are squeezed out, and each
    ''' entity is checked against a minimum vertex count for its Tipo and set to 0 when short. A
    ''' Tipo 4 with 6, 9, 12 or 15 vertices is split into three-vertex entities. The file holds the
    ''' count of non-zero entities, then, per entity, a header line with fields separated by Chr(1)
    ''' and one line per vertex.
    ''' </summary>
    Private Sub MemorizzaFileCAD(FileCAD As String)
        Dim KentCAD As Short
        Dim Kpt As Short
        Dim EntCopia() As String
        Dim NewEntCount As Integer
        Dim ii As Short

        NewEntCount = EntCAD.GetUpperBound(0)

        ' The For bound is evaluated once, so entities appended by the splitting below are not
        ' visited again in this loop; they already have three vertices.
        For KentCAD = 1 To EntCAD.GetUpperBound(0)

            Dim CorrVertx As Short = 0
            ' EntCopia gathers the non-empty vertices from index 1: vertices A, empty, B out of 3
            ' give CorrVertx 2 and the list A, B.
            ReDim EntCopia(EntCAD(KentCAD).Numv)

            For Kpt = 1 To EntCAD(KentCAD).Numv

                If Not IsNothing(EntCAD(KentCAD).ListPoint(Kpt)) Then

                    If EntCAD(KentCAD).ListPoint(Kpt).Trim <> "" Then

                        CorrVertx += 1

                        EntCopia(CorrVertx) = EntCAD(KentCAD).ListPoint(Kpt)

                    End If

                End If

            Next

            ' ListPoint is rewritten only when blanks were found; Numv then equals the count of
            ' real vertices.
            If CorrVertx <> EntCAD(KentCAD).Numv Then

                ReDim EntCAD(KentCAD).ListPoint(CorrVertx)

                EntCAD(KentCAD).Numv = CorrVertx

                For Kpt = 1 To CorrVertx

                    EntCAD(KentCAD).ListPoint(Kpt) = EntCopia(Kpt)

                Next

            End If

            Select Case EntCAD(KentCAD).Tipo
                Case 1
                    'Linea deve avere almeno due vertici
                    If EntCAD(KentCAD).Numv < 2 Then EntCAD(KentCAD).Tipo = 0
                Case 3
                    'Punto deve almeno avere 1 vertice
                    If EntCAD(KentCAD).Numv = 0 Then EntCAD(KentCAD).Tipo = 0
                Case 4
                    'Trinagolo deve avere almeno tre vertici
                    If EntCAD(KentCAD).Numv < 3 Then
                        EntCAD(KentCAD).Tipo = 0
                    ElseIf EntCAD(KentCAD).Numv > 3 Then
                        ' Each group of three vertices after the first becomes a new entity. With
                        ' 9 vertices, the source entity keeps 1 to 3 and new entities get 4 to 6
                        ' and 7 to 9. Counts above 3 other than 6, 9, 12 or 15 simply lose the
                        ' extra vertices.
                        Select Case EntCAD(KentCAD).Numv
                            Case 6
                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                ' Assigning the structure copies the reference to the same
                                ' ListPoint array. The ReDim that follows gives the copy its own
                                ' array before its vertices are written; without it, the copy
                                ' would overwrite the source entity's list.
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(3 + ii)
                                Next

                            Case 9
                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(3 + ii)
                                Next

                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(6 + ii)
                                Next
                            Case 12
                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(3 + ii)
                                Next
                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(6 + ii)
                                Next

                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(9 + ii)
                                Next

                            Case 15
                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(3 + ii)
                                Next
                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(6 + ii)
                                Next

                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(9 + ii)
                                Next

                                NewEntCount += 1
                                ReDim Preserve EntCAD(NewEntCount)
                                EntCAD(NewEntCount) = EntCAD(KentCAD)
                                EntCAD(NewEntCount).Numv = 3
                                ReDim EntCAD(NewEntCount).ListPoint(3)
                                For ii = 1 To 3
                                    EntCAD(NewEntCount).ListPoint(ii) = EntCAD(KentCAD).ListPoint(12 + ii)
                                Next

                        End Select
                        ' After any split, the source entity keeps its first three vertices.
                        EntCAD(KentCAD).Numv = 3
                        ReDim Preserve EntCAD(KentCAD).ListPoint(3)

                    End If
                Case 8
                    'Polilinea chiusa deve avere almeno due vertici
                    If EntCAD(KentCAD).Numv = 2 Then EntCAD(KentCAD).Tipo = 1
                    ' A Tipo 8 with exactly two vertices is downgraded to Tipo 1 instead of being
                    ' dropped; fewer than two drops it.
                    If EntCAD(KentCAD).Numv < 2 Then EntCAD(KentCAD).Tipo = 0
                Case 10
                    'Punto deve avere almeno un vertice
                    If EntCAD(KentCAD).Numv = 0 Then EntCAD(KentCAD).Tipo = 0
                Case 51
                    'Piano deve avere almeno due vertici
                    If EntCAD(KentCAD).Numv < 2 Then EntCAD(KentCAD).Tipo = 0
                Case 52
                    'Rettangolo deve avere almeno due vertici
                    If EntCAD(KentCAD).Numv < 2 Then EntCAD(KentCAD).Tipo = 0

                Case 53
                    'Arco deve avere almeno tre vertici
                    If EntCAD(KentCAD).Numv < 3 Then EntCAD(KentCAD).Tipo = 0

            End Select

        Next

        ' Counting first lets the header line give the exact number of entities that follow.
        Dim Contat As Short = 0


        For KentCAD = 1 To EntCAD.GetUpperBound(0)

            If EntCAD(KentCAD).Tipo <> 0 Then Contat += 1

        Next

        Using writ As New IO.StreamWriter(FileCAD, False, System.Text.Encoding.Default)

            writ.WriteLine(Contat.ToString.Trim)

            For KentCAD = 1 To EntCAD.GetUpperBound(0)
                If EntCAD(KentCAD).Tipo <> 0 Then

                    ' Header fields in order: ec, Tipo, idEnt, Layer, Stri, Colore, TipoLinea,
                    ' Flag, Dato1, Dato2, Numv. They are separated by Chr(1), so text fields may
                    ' contain commas or pipes, and decimals use a period.
                    writ.WriteLine("ec" + Chr(1) + _
                                    EntCAD(KentCAD).Tipo.ToString.Trim + Chr(1) + _
                                    EntCAD(KentCAD).idEnt + Chr(1) + _
                                    EntCAD(KentCAD).Layer + Chr(1) + _
                                    EntCAD(KentCAD).Stri + Chr(1) + _
                                    EntCAD(KentCAD).Colore.ToString.Trim + Chr(1) + _
                                    EntCAD(KentCAD).TipoLinea.ToString.Trim + Chr(1) + _
                                    EntCAD(KentCAD).Flag.ToString.Trim + Chr(1) + _
                                    EntCAD(KentCAD).Dato1.ToString.Trim.Replace(",", ".") + Chr(1) + _
                                    EntCAD(KentCAD).Dato2.ToString.Trim.Replace(",", ".") + Chr(1) + _
                                    EntCAD(KentCAD).Numv.ToString.Trim _
                                    )


                    For Kpt = 1 To EntCAD(KentCAD).Numv
                        writ.WriteLine(EntCAD(KentCAD).ListPoint(Kpt))
                    Next

                End If

            Next

            writ.Close()

        End Using


    End Sub

    ''' <summary>
    ''' Formats MyValue with a Format$ pattern, forces a period as the decimal separator, and pads
    ''' with trailing spaces to Campo when Campo is non-zero. 1.5 with "0.000" and Campo 8 gives
    ''' "1.500" plus three spaces. Longer results are not cut.
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional Campo As Integer = 0) As String
        Dim MyString As String
        MyString = Format$(MyValue, MyDecimal) 'Assegna il formato alla variabile numerica
        MyString = MyString.Replace(",", ".")
        If Campo <> 0 Then
            'Completa con spazi fino alla lunghezza del campo
            If MyString.Length < Campo Then MyString = MyString + Space(Campo - MyString.Length)
        End If
        Return MyString
    End Function

    ''' <summary>
    ''' Serialises Libretto as tagged sections, each introduced by a #name# line, in a fixed order.
    ''' The sections are: header tags, GPS reference parameters, false origin, classic stations, GPS
    ''' stations, alignments, known points, lat-long points, levelling, control points and a closing
    ''' origin line. Entries with an empty name are skipped, and decimals are written with a period
    ''' whatever the locale. Empty observation dates and times are filled with the current moment,
    ''' in Libretto as well as in the file.
    ''' </summary>
    Private Sub CreaFileTHR()
        Dim iPto As Short, StriOut As String

        ' Overwrites FileTHR, so it must hold a writable path when an import succeeds.
        Using writ As New IO.StreamWriter(FileTHR, False, System.Text.Encoding.Default)

            writ.WriteLine("#titolo#")
            writ.WriteLine(Libretto.Titolo)

            writ.WriteLine("#loc#")
            writ.WriteLine("Nessuna")

            writ.WriteLine("#tipo#")
            'Forzato bidimensionale
            writ.WriteLine("IZ")

            writ.WriteLine("#angoli#")
            'Forzato centisessimali
            writ.WriteLine("CENT")

            writ.WriteLine("#note#")
            ' Line breaks in the note become Chr(1), so the note occupies a single line after its
            ' tag.
            writ.WriteLine(Libretto.Annotazioni.Replace(vbCrLf, "" + Chr(1)))

            writ.WriteLine("#rifgps#")

            ' Seventeen values in a fixed order that the reader depends on: TipoTrasfGPS,
            ' TipoAltiGPS, RifGPS, FusoUTM, OndulMedia, FattScala, the three Traslazione
            ' components, Rotazione, then Param1 to Param7.
            writ.WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
            writ.WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
            writ.WriteLine(Libretto.RifGPS.ToString.Trim)
            writ.WriteLine(Libretto.FusoUTM.ToString.Trim)
            writ.WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))


            writ.WriteLine("#falsaorigine#")

            writ.WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            writ.WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            'Scrivo le stazioni classiche
            For iStaz As Short = 1 To Libretto.LibStaz.GetUpperBound(0)
                ' Classic stations: a header block of name, height and description, then one
                ' pipe-terminated line per named point.
                If Libretto.LibStaz(iStaz).NomeStaz <> "" Then
                    writ.WriteLine("#stazione#")
                    writ.WriteLine(Libretto.LibStaz(iStaz).NomeStaz)
                    writ.WriteLine(Libretto.LibStaz(iStaz).HStaz.ToString.Trim.Replace(",", "."))
                    writ.WriteLine(Libretto.LibStaz(iStaz).DescrStaz)
                    For iPto = 1 To Libretto.LibStaz(iStaz).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibStaz(iStaz).NomePtoRil(iPto) <> "" Then
                            StriOut = Libretto.LibStaz(iStaz).NomePtoRil(iPto) + "|" + _
                     Libretto.LibStaz(iStaz).AzimPtoRil(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                     Libretto.LibStaz(iStaz).ZenPtoRil(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                     Libretto.LibStaz(iStaz).DistPtoRil(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                     Libretto.LibStaz(iStaz).HPrPtoRil(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                     Libretto.LibStaz(iStaz).DescrPtoRil(iPto) + "|" + _
                     Libretto.LibStaz(iStaz).CodePtoRil(iPto) + "|"
                            writ.WriteLine(StriOut)
                        End If
                    Next
                End If
            Next

            'Scrivo le stazioni GPS
            For iStaz As Short = 1 To Libretto.LibGPS.GetUpperBound(0)
                ' GPS stations: name, geocentric x, y and z, base height and description, followed
                ' by the BAS or RTK flag and the L1 or L2 flag. The import sets Base_RTK to False
                ' and never sets Mono_Doppia, so its bases are written as RTK and L2.
                If Libretto.LibGPS(iStaz).NomeStaz <> "" Then
                    writ.WriteLine("#stazione_gps#")
                    writ.WriteLine(Libretto.LibGPS(iStaz).NomeStaz)
                    writ.WriteLine(Libretto.LibGPS(iStaz).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    writ.WriteLine(Libretto.LibGPS(iStaz).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    writ.WriteLine(Libretto.LibGPS(iStaz).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    writ.WriteLine(Libretto.LibGPS(iStaz).HBase.ToString.Trim.Replace(",", "."))
                    writ.WriteLine(Libretto.LibGPS(iStaz).DescrStaz)
                    If Libretto.LibGPS(iStaz).Base_RTK Then
                        writ.WriteLine("BAS")
                    Else
                        writ.WriteLine("RTK")
                    End If
                    If Libretto.LibGPS(iStaz).Mono_Doppia Then
                        writ.WriteLine("L1")
                    Else
                        writ.WriteLine("L2")
                    End If

                    'Inserito il valore del Pdop per evitare Errori in testura
                    writ.WriteLine("PDOP")
                    ' A fixed PDOP value of 3.0 is written for every station, whatever its points'
                    ' values.
                    writ.WriteLine("3.0")

                    writ.WriteLine(Libretto.LibGPS(iStaz).DataInizio)
                    writ.WriteLine(Libretto.LibGPS(iStaz).OraInizio)
                    writ.WriteLine(Libretto.LibGPS(iStaz).DataFine)
                    writ.WriteLine(Libretto.LibGPS(iStaz).OraFine)
                    For iPto = 1 To Libretto.LibGPS(iStaz).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(iStaz).NomePtoRil(iPto) <> "" Then

                            ' A missing date or time is replaced in Libretto itself before
                            ' writing, so the record and the file agree.
                            If IsNothing(Libretto.LibGPS(iStaz).DataRil(iPto)) Then
                                Libretto.LibGPS(iStaz).DataRil(iPto) = Format(Now, "dd/MM/yyyy")
                            ElseIf Libretto.LibGPS(iStaz).DataRil(iPto).Trim = "" Then
                                Libretto.LibGPS(iStaz).DataRil(iPto) = Format(Now, "dd/MM/yyyy")
                            End If

                            If IsNothing(Libretto.LibGPS(iStaz).OraRil(iPto)) Then
                                Libretto.LibGPS(iStaz).OraRil(iPto) = Format(Now, "HH:mm:ss")
                            ElseIf Libretto.LibGPS(iStaz).OraRil(iPto).Trim = "" Then
                                Libretto.LibGPS(iStaz).OraRil(iPto) = Format(Now, "HH:mm:ss")
                            End If


                            ' Rover line with sixteen pipe-terminated fields: name, baseline x, y,
                            ' z, antenna height, description, code, covariance string, PDOP, GDOP,
                            ' horizontal and vertical precision, satellites, quality, date and
                            ' time.
                            StriOut = Libretto.LibGPS(iStaz).NomePtoRil(iPto) + "|" + _
                         Libretto.LibGPS(iStaz).BaselinePtoRil(iPto).x.ToString.Trim.Replace(",", ".") + "|" + _
                         Libretto.LibGPS(iStaz).BaselinePtoRil(iPto).y.ToString.Trim.Replace(",", ".") + "|" + _
                         Libretto.LibGPS(iStaz).BaselinePtoRil(iPto).z.ToString.Trim.Replace(",", ".") + "|" + _
                         Libretto.LibGPS(iStaz).HAntenna(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                         Libretto.LibGPS(iStaz).DescrPtoRil(iPto) + "|" + _
                         Libretto.LibGPS(iStaz).CodePtoRil(iPto) + "|" + _
                         Libretto.LibGPS(iStaz).Matrice(iPto) + "|" + _
                         MyOutFormat(Libretto.LibGPS(iStaz).Pdop(iPto), "0.000", 0) + "|" + _
                         MyOutFormat(Libretto.LibGPS(iStaz).Gdop(iPto), "0.000", 0) + "|" + _
                         MyOutFormat(Libretto.LibGPS(iStaz).Hprec(iPto), "0.0000", 0) + "|" + _
                         MyOutFormat(Libretto.LibGPS(iStaz).Vprec(iPto), "0.0000", 0) + "|" + _
                         MyOutFormat(Libretto.LibGPS(iStaz).NSat(iPto), "0", 0) + "|" + _
                         MyOutFormat(Libretto.LibGPS(iStaz).Qual(iPto), "0", 0) + "|" + _
                         Libretto.LibGPS(iStaz).DataRil(iPto) + "|" + _
                         Libretto.LibGPS(iStaz).OraRil(iPto) + "|"


                            writ.WriteLine(StriOut)
                        End If
                    Next
                End If
            Next

            'Scrivo gli allineamenti
            For iAllin As Short = 1 To Libretto.LibAllin.GetUpperBound(0)
                ' The alignment header carries start point, end point and correction angle; a *S*
                ' prefix on the description marks Strumentale.
                If Libretto.LibAllin(iAllin).PtoStart <> "" Then
                    writ.WriteLine("#allineamento#")
                    writ.WriteLine("allin" + "|" + _
                                    Libretto.LibAllin(iAllin).PtoStart + "|" + _
                                    Libretto.LibAllin(iAllin).PtoEnd + "|" + _
                                    Libretto.LibAllin(iAllin).AngCorr.ToString.Trim.Replace(",", ".") + "|")

                    If Libretto.LibAllin(iAllin).Strumentale Then
                        writ.WriteLine("*S*" + Libretto.LibAllin(iAllin).DescrAllin)
                    Else
                        writ.WriteLine(Libretto.LibAllin(iAllin).DescrAllin)
                    End If

                    For iPto = 1 To Libretto.LibAllin(iAllin).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibAllin(iAllin).NomePtoRil(iPto) <> "" Then
                            StriOut = Libretto.LibAllin(iAllin).NomePtoRil(iPto) + "|" + _
                             Libretto.LibAllin(iAllin).Distanza(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibAllin(iAllin).Squadro(iPto).ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibAllin(iAllin).DescrPtoRil(iPto) + "|" + _
                             Libretto.LibAllin(iAllin).CodePtoRil(iPto) + "|"
                            writ.WriteLine(StriOut)
                        End If
                    Next
                End If
            Next

            'Scrivo i punti con coordinate note
            For iPtoLL As Short = 1 To Libretto.LibXYZ.GetUpperBound(0)
                ' Each known point gets its own #passnoto# tag, followed by name, x, y, z,
                ' description and code.
                If Libretto.LibXYZ(iPtoLL).NomePtoRil <> "" Then
                    writ.WriteLine("#passnoto#")
                    StriOut = Libretto.LibXYZ(iPtoLL).NomePtoRil + "|" + _
                             Libretto.LibXYZ(iPtoLL).PosPtoRil.x.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibXYZ(iPtoLL).PosPtoRil.y.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibXYZ(iPtoLL).PosPtoRil.z.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibXYZ(iPtoLL).DescrPtoRil + "|" + _
                             Libretto.LibXYZ(iPtoLL).CodePtoRil + "|"
                    writ.WriteLine(StriOut)
                End If
            Next

            'Scrivo le misure lat long
            For iPtoLL As Short = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(iPtoLL).NomePtoRil <> "" Then
                    writ.WriteLine("#passll#")

                    If IsNothing(Libretto.LibLatLong(iPtoLL).DataRil) Then
                        Libretto.LibLatLong(iPtoLL).DataRil = Format(Now, "dd/MM/yyyy")
                    ElseIf Libretto.LibLatLong(iPtoLL).DataRil.Trim = "" Then
                        Libretto.LibLatLong(iPtoLL).DataRil = Format(Now, "dd/MM/yyyy")
                    End If

                    If IsNothing(Libretto.LibLatLong(iPtoLL).OraRil) Then
                        Libretto.LibLatLong(iPtoLL).OraRil = Format(Now, "HH:mm:ss")
                    ElseIf Libretto.LibLatLong(iPtoLL).OraRil.Trim = "" Then
                        Libretto.LibLatLong(iPtoLL).OraRil = Format(Now, "HH:mm:ss")
                    End If

                    ' Lat-long line: latitude and longitude in radians as stored, then heights,
                    ' description and code. The precision fields follow in the order PDOP, HPrec,
                    ' VPrec, GDOP, which differs from the rover line. Satellites, covariance,
                    ' quality, date and time come last.
                    StriOut = Libretto.LibLatLong(iPtoLL).NomePtoRil + "|" + _
                             Libretto.LibLatLong(iPtoLL).LatPtoRil.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).LongPtoRil.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).HEllPtoRil.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).HAnt.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).DescrPtoRil + "|" + _
                             Libretto.LibLatLong(iPtoLL).CodePtoRil + "|" + _
                             Libretto.LibLatLong(iPtoLL).PDop.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).HPrec.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).VPrec.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).GDop.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).NSat.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).Matrice + "|" + _
                             Libretto.LibLatLong(iPtoLL).Qual.ToString.Trim.Replace(",", ".") + "|" + _
                             Libretto.LibLatLong(iPtoLL).DataRil + "|" + _
                             Libretto.LibLatLong(iPtoLL).OraRil + "|"

                    writ.WriteLine(StriOut)
                End If
            Next

            'Scrivo i punti di livellazione
            For iPtoLivell As Short = 1 To Libretto.LibLivell.GetUpperBound(0)
                ' Levelling entries are written only when the observed point has a name.
                If Libretto.LibLivell(iPtoLivell).NomePtoOss <> "" Then
                    writ.WriteLine("#livello#")
                    StriOut = Libretto.LibLivell(iPtoLivell).NomePtoStaz + "|" + _
                              Libretto.LibLivell(iPtoLivell).HLivello.ToString.Trim.Replace(",", ".") + "|" + _
                              Libretto.LibLivell(iPtoLivell).NomePtoOss + "|" + _
                              Libretto.LibLivell(iPtoLivell).Lettura.ToString.Trim.Replace(",", ".") + "|"
                    writ.WriteLine(StriOut)
                End If
            Next

            'Scrivo i punti di inquadramento
            For iPtoX As Short = 1 To Libretto.Inquadramenti.GetUpperBound(0)
                ' Each control point is written twice: planimetric coordinates under #ptorxy# and
                ' height under #ptorz#.
                If Libretto.Inquadramenti(iPtoX).NomePto <> "" Then
                    writ.WriteLine("#ptorxy#")
                    StriOut = Libretto.Inquadramenti(iPtoX).NomePto + "|" + _
                              Libretto.Inquadramenti(iPtoX).PosPto.x.ToString.Trim.Replace(",", ".") + "|" + _
                              Libretto.Inquadramenti(iPtoX).PosPto.y.ToString.Trim.Replace(",", ".") + "|" + _
                              Libretto.Inquadramenti(iPtoX).DescrPto + "|"
                    writ.WriteLine(StriOut)
                    writ.WriteLine("#ptorz#")
                    StriOut = Libretto.Inquadramenti(iPtoX).NomePto + "|" + _
                              Libretto.Inquadramenti(iPtoX).PosPto.z.ToString.Trim.Replace(",", ".") + "|" + _
                              Libretto.Inquadramenti(iPtoX).DescrPto + "|"
                    writ.WriteLine(StriOut)

                End If
            Next

            ' Closing origin line with an empty name and zero coordinates.
            writ.WriteLine("#origine#")
            writ.WriteLine("|0|0|0|")

            writ.Close()

        End Using

        ' Restores the cursor that the import steps left as a wait cursor.
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Stores each checkbox as True or False text in the in-memory settings, then saves the whole
    ''' settings file.
    ''' </summary>
    Private Sub SalvaOpzioni()

        SetSettingOnMemory("SurvPadOpCoord", OpPuntiSurvX.Checked.ToString.Trim)
        SetSettingOnMemory("SurvPadOpDoppie", OpElimDoppie.Checked.ToString.Trim)
        SetSettingOnMemory("SurvPadOpSR", OpSistRif.Checked.ToString.Trim)
        SetSettingOnMemory("SurvPadOpImg", OpImpImg.Checked.ToString.Trim)
        SetSettingOnMemory("SurvPadOpElabAuto", OpElabLib.Checked.ToString.Trim)

        SaveFileSetting()   'Salva le impostazioni nel file

    End Sub

    ''' <summary>
    ''' Settings come back as text and convert to Boolean on assignment. All options default to True
    ''' except automatic processing, which defaults to False; text that does not convert throws
    ''' here.
    ''' </summary>
    Private Sub CaricaOpzioni()

        OpPuntiSurvX.Checked = GetSetting("SurvPadOpCoord", "True")
        OpElimDoppie.Checked = GetSetting("SurvPadOpDoppie", "True")
        OpSistRif.Checked = GetSetting("SurvPadOpSR", "True")
        OpImpImg.Checked = GetSetting("SurvPadOpImg", "True")
        OpElabLib.Checked = GetSetting("SurvPadOpElabAuto", "False")

    End Sub

    ''' <summary>
    ''' Reports whether the current result has a column named MyRec: looking up a missing column
    ''' throws, and that returns False. A present column returns True even when its value is null.
    ''' </summary>
    Private Function RecordExist(ByVal dr As System.Data.SQLite.SQLiteDataReader, ByVal MyRec As String) As Boolean
        Try
            Dim df As Object = dr.Item(MyRec)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up tableName in sqlite_master through a bound parameter; any returned row means the
    ''' table exists. A closed connection raises ArgumentException, which the import's surrounding
    ''' Try turns into a message.
    ''' </summary>
    Private Function TableOK(ByVal openConnection As System.Data.SQLite.SQLiteConnection, ByVal tableName As String) As Boolean
        Dim sql As String = "SELECT name FROM sqlite_master WHERE type='table' AND name=@tableName;"
        If openConnection.State = Data.ConnectionState.Open Then
            Using cmd As New System.Data.SQLite.SQLiteCommand(sql, openConnection)
                cmd.Parameters.AddWithValue("@tableName", tableName)
                Using rdr As System.Data.SQLite.SQLiteDataReader = cmd.ExecuteReader()
                    If rdr.HasRows Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        Else
            Throw New ArgumentException("Data.ConnectionState must be open")
        End If
    End Function

    ''' <summary>
    ''' Both paths are made absolute, and the folder gets exactly one trailing separator before the
    ''' prefix test. So C:\Img accepts C:\Img\P1.jpg but rejects C:\Img2\P1.jpg and
    ''' C:\Img\..\P1.jpg. The comparison ignores case.
    ''' </summary>
    Private Function PercorsoInCartella(ByVal Cartella As String, ByVal NomeFile As String) As Boolean
        Dim CartellaFull As String = Path.GetFullPath(Cartella).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar
        Dim FileFull As String = Path.GetFullPath(NomeFile)
        Return FileFull.StartsWith(CartellaFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Same column-existence test as RecordExist, used here for the optional columns of
    ''' GPSCoordinate.
    ''' </summary>
    Private Function RecordOK(ByVal dr As System.Data.SQLite.SQLiteDataReader, ByVal StriRec As String) As Boolean
        Try
            Dim df As Object = dr.Item(StriRec)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


#Region "Traduzione"

    ''' <summary>
    ''' Language code read once when the form is created, defaulting to ITA. Every TradGlob.Traduci
    ''' call in this form passes it.
    ''' </summary>
    Private striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")    'Imposta la lingua iniziale
    ''' <summary>
    ''' Translates the title, then every nested control through TraduciControlli. It then passes
    ''' over the form's own top-level controls again to look for tool strips and menu items.
    ''' </summary>
    Private Sub TraduciInterfaccia()

        ' 1. Traduzione del titolo e dei controlli del form principale
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)  ' Traduce il titolo del form principale
        TraduciControlli(Me.Controls)  ' Traduce i controlli del form

        ' 2. Traduzione dei controlli di primo livello del form
        Dim frm As Form = Me
        If frm IsNot Nothing Then
            For Each ctlItem As Object In frm.Controls
                ' 2. Traduzione dei ToolStrip nel form
                If TypeOf ctlItem Is ToolStrip Then
                    TraduciToolStrip(DirectCast(ctlItem, ToolStrip))
                End If

                ' 3. Traduzione dei ToolStripMenuItem (ToolStripMenuItem)
                If TypeOf ctlItem Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(DirectCast(ctlItem, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub


    ' Funzione per tradurre i controlli di una form
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        ' Select Case True runs the first branch whose TypeOf test holds: text controls are
        ' translated in place, and tool strips go to TraduciToolStrip. Children are visited
        ' recursively, so controls inside panels and group boxes are reached too.
        For Each ctrl As Control In controls

            ' Traduce il testo del controllo se presente
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
            End Select

            ' Chiamata ricorsiva per i controlli all'interno del controllo corrente
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub


    ' Funzione per tradurre i controlli di un ToolStrip
    Private Sub TraduciToolStrip(strip As ToolStrip)
        ' Buttons and labels get their text and tooltip translated. Menu items and drop-down
        ' buttons also have their sub-items translated recursively. Other item types, such as
        ' separators or text boxes, are left as they are.
        For Each item As ToolStripItem In strip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                ' Traduce il testo dei pulsanti e delle etichette del ToolStrip
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                ' Traduce il testo dei menu a tendina del ToolStrip (ToolStripMenuItem)
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                ' Aggiunto per tradurre anche gli elementi interni dei ToolStripMenuItem
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                ' Traduce il testo dei menu a tendina all'interno di un pulsante del ToolStrip
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ' Funzione per tradurre gli elementi all'interno di un ToolStripMenuItem
    Private Sub TraduciToolStripMenuItems(mnuItem As ToolStripMenuItem)
        ' Translates the text and tooltip of every drop-down entry and recurses into nested menu
        ' items to any depth.
        For Each item As ToolStripItem In mnuItem.DropDownItems
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                ' Chiamata ricorsiva per traducere i sottomenu
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives a drop-down button's entries the same treatment, passing nested menu items to
    ''' TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            ' Traduce il testo degli elementi all'interno del menu a tendina del pulsante
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                ' Chiamata ricorsiva per tradurre eventuali sottomenu all'interno del pulsante
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

#End Region

End Class
