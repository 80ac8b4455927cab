' Drives a wizard form that imports LandStar survey data from a tablet, or from a picked .db file,
' and can also write points back to the tablet. The caller sets Modo before the form loads; Load
' then lays the form out for import (1) or reload (2). Step buttons move the wizard through
' ProceduraGuidata steps 1 to 3, and the device and drive lists are filled through MediaDevice.
' The form hides rather than closes, so the caller reads FileTHR, ElabAuto and the other
' properties afterwards. Check box options are loaded at Load and saved on Deactivate.
Imports MediaDevices
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate
Imports System.Data.SQLite
Imports NorbeRix.MW2TPT
Imports NorbeRix
Imports Newtonsoft.Json
Imports System.IO
Imports System.IO.Ports

Partial Public Class FrmLandStar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Language code, read once from config with "ITA" as default, and passed to every
    ''' TradGlob.Traduci call on this form.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because it needs the controls to exist.
        TraduciInterfaccia()
    End Sub

    ''' <summary>
    ''' BtnClose sets this to an empty string before hiding, so an empty value after the form
    ''' returns means the user closed it.
    ''' </summary>
    Public Property FileTHR As String
        Get
            Return _FileTHR
        End Get
        Set(ByVal value As String)
            _FileTHR = value
        End Set
    End Property

    Public Property ThpTempDir As String
        Get
            Return _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property

    ''' <summary>
    ''' Copied from the OpElabLib check box only after an import fully succeeds.
    ''' </summary>
    Public Property ElabAuto As Boolean
        Get
            Return _ElabAuto
        End Get
        Set(ByVal value As Boolean)
            _ElabAuto = value
        End Set
    End Property

    Public Property JobImgFolder As String
        Get
            Return _JobImgFolder
        End Get
        Set(ByVal value As String)
            _JobImgFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in Load: 1 gives the import layout, 2 the reload layout, and any other value
    ''' leaves the designer layout as it is. Set it before the form is first shown.
    ''' </summary>
    Public Property Modo As Short
        Get
            Return _Modo
        End Get
        Set(ByVal value As Short)
            _Modo = value
        End Set
    End Property

    Public Property FileCoord As String
        Get
            Return _FileCoord
        End Get
        Set(ByVal value As String)
            _FileCoord = value
        End Set
    End Property

    Public Property FileKML As String
        Get
            Return _FileKML
        End Get
        Set(ByVal value As String)
            _FileKML = value
        End Set
    End Property

    Private Sub FrmLandStar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListaTablet.View = View.LargeIcon
        ListaTablet.MultiSelect = False
        ListaTablet.LargeImageList = ImageList1
        ListaMemorie.View = View.LargeIcon
        ListaMemorie.MultiSelect = False
        ListaMemorie.LargeImageList = ImageList1
        ListaRilievi.View = View.LargeIcon
        ListaRilievi.MultiSelect = False
        ListaRilievi.LargeImageList = ImageList1
        Dim offWidth As Short
        Dim offHeight As Short

        Me.BackColor = GetColorTheme(1)

        ' offWidth and offHeight are the border and title bar overhead. The form is sized so its
        ' client area ends 6 px past BtnClose. For example, Width 816 with client width 800 gives
        ' 16; BtnClose at Left 700, Width 90 gives Width = 700 + 90 + 16 + 6 = 812.
        offWidth = Me.Width - Me.ClientRectangle.Width
        offHeight = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + offWidth + 6
        Me.Height = BtnClose.Top + BtnClose.Height + offHeight + 6

        CaricaOpzioni() 'carica/salva lo stato delle checkBox

        ' Import mode shows the import buttons and Panel3 and hides the point list.
        If Modo = 1 Then
            lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato LandStar ¤ o importa direttamente il file", striLingua, "TabMsg")
            BtnImp.Visible = True
            BtnImpFile.Visible = True
            BtnExpKML.Visible = False
            Panel3.Visible = True
            Panel4.Visible = False
            LblOpImpExp.Text = TradGlob.Traduci("Opzioni di importazione", striLingua, "TabMsg")
            ListOutView.Visible = False
        ElseIf Modo = 2 Then
            lbl_istruz.Text = TradGlob.Traduci("Seleziona la periferica (tablet) dove è installato LandStar", striLingua, "TabMsg")
            BtnImp.Visible = False
            BtnImpFile.Visible = False
            BtnExpKML.Visible = True
            Panel3.Visible = False
            Panel4.Visible = True
            LblOpImpExp.Text = TradGlob.Traduci("Lista dei punti da ricaricare", striLingua, "TabMsg")
            ListOutView.View = View.Details
            ListOutView.FullRowSelect = True
            ListOutView.GridLines = True
            ListOutView.MultiSelect = False

            ' Creazione delle colonne
            ListOutView.Columns.Add(TradGlob.Traduci("Punto", striLingua, "TabMsg"), 110, HorizontalAlignment.Left)
            ListOutView.Columns.Add(TradGlob.Traduci("Descrizione", striLingua, "TabMsg"), 155, HorizontalAlignment.Left)

            ' In reload mode the import-only options are hidden and the points to reload are
            ' listed instead.
            OpElabLib.Visible = False
            OpElimDoppie.Visible = False
            OpEntCAD.Visible = False
            OpImpImg.Visible = False
            OpPuntiLandStar.Visible = False
            ListOutView.Visible = True
            CaricaCoordinateDaTracciare()
        End If
    End Sub

    ''' <summary>
    ''' Deactivate also fires when the form is hidden, so option changes are saved on the way out.
    ''' </summary>
    Private Sub FrmLandStar_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        'disattivandosi la form salva lo stato delle opzioni
        SalvaOpzioni()
    End Sub

    Private Sub FrmLandStar_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Using ssBrush As New SolidBrush(GetColorTheme(2))
            ' Paints a 60 px header band across the client width. The instruction label takes the
            ' same colour so it blends into the band.
            e.Graphics.FillRectangle(ssBrush, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_istruz.BackColor = ssBrush.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using

        Using img As Bitmap = My.Resources.landstar_48
            ' Draws the 48x48 icon at (10,4), inside the 60 px band.
            e.Graphics.DrawImage(img, 10, 4, 48, 48)
        End Using

        Using ssPen As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(ssPen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Devices are listed on Shown rather than Load, so the window is already visible while
    ''' enumeration runs.
    ''' </summary>
    Private Sub FrmLandStar_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ListaDevice()
    End Sub

    Private Sub BtnGetDevice_Click(sender As Object, e As EventArgs) Handles BtnGetDevice.Click
        ListaDevice()
    End Sub

    Private Sub BtnClose_Click_1(sender As Object, e As EventArgs) Handles BtnClose.Click
        ' Hide, not Close, keeps the form and its properties available to the caller.
        FileTHR = ""
        'nasconde la form senza scaricare.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Forward and back buttons only pass the target wizard step (1, 2 or 3) to ProceduraGuidata.
    ''' </summary>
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

    Private Sub BtnPasso2Ric_Click(sender As Object, e As EventArgs) Handles BtnPasso2Ric.Click
        ProceduraGuidata(2)
    End Sub

    Private Sub BtnImp_Click(sender As Object, e As EventArgs) Handles BtnImp.Click
        Dim fileLS As String = ""
        Dim tab As String = ""


        ' Each stage runs only if the previous one returned True. The form hides only on full
        ' success; on any failure it stays open for another try.
        If ImportaFile(fileLS, tab) Then
            If Importa_LandStardatabase(fileLS, tab) Then
                VerificaDescrizCode()
                CreaFileTHR()
                ElabAuto = OpElabLib.Checked
                Me.Hide()
            End If
        End If

    End Sub

    Private Sub BtnImpFile_Click(sender As Object, e As EventArgs) Handles BtnImpFile.Click
        Dim FDialog As OpenFileDialog
        Dim tab As String

        ' Only a warning: the file import still goes ahead without images.
        If OpImpImg.Checked Then
            MessageBox.Show(TradGlob.Traduci("Le immagini possono essere importate solo tramite collegamento diretto con tablet.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        FDialog = New OpenFileDialog
        FDialog.FileName = ""
        FDialog.Filter = "File ChcNav LandStar (*.db)|*.db"
        FDialog.FilterIndex = 0

        If FDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The table name is the file name with its folder and ".db"/".DB" removed, e.g.
            ' "C:\dati\Job12.db" gives "Job12".
            tab = FDialog.FileName.Substring(FDialog.FileName.LastIndexOf("\") + 1).Replace(".db", "").Replace(".DB", "")
            If Importa_LandStardatabase(FDialog.FileName, tab) Then
                VerificaDescrizCode()
                CreaFileTHR()
                FDialog.Dispose()
                ElabAuto = OpElabLib.Checked
                Me.Hide()
            End If
        End If
        FDialog.Dispose()

    End Sub

    Private Sub BtnRicarica_Click(sender As Object, e As EventArgs) Handles BtnRicarica.Click
        Dim kmlCreato As Boolean
        Dim sMess As String
        ' CreaFilePerLandstar reports through kmlCreato whether a KML was produced, and the
        ' message lists the .kml file only in that case.
        If CreaFilePerLandstar(kmlCreato) Then
            If RicaricaSuLandStar() Then
                sMess = TradGlob.Traduci("Nella cartella ", striLingua, "TabMsg")
                ' Tablet project folder from config, with "\CHCNAV\Projects" as the default.
                sMess &= ConfigManager.GetSetting("LandStarDirProj", "\CHCNAV\Projects")
                sMess &= TradGlob.Traduci(" del tablet sono stati creati i file:", striLingua, "TabMsg")
                sMess &= vbCrLf & vbCrLf
                sMess &= TxtNomeFileRic.Text & "_cartesiane.txt" & vbCrLf
                sMess &= TradGlob.Traduci("( formato: nome, descrizione, nord, est, quota )", striLingua, "TabMsg") & vbCrLf & vbCrLf
                If kmlCreato Then
                    sMess &= TxtNomeFileRic.Text & ".kml" & vbCrLf
                    sMess &= "( Google KML )" & vbCrLf & vbCrLf
                End If

                sMess &= TradGlob.Traduci("Utilizzare la funzione di importazione di LandStar per caricare le coordinate.", striLingua, "TabMsg")

                LblInfoRic.Text = sMess
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fills ListaTablet with each connected media device's friendly name, using image index 0. The
    ''' list is cleared first, so refreshing does not duplicate entries.
    ''' </summary>
    Private Sub ListaDevice()
        Try
            Dim resp As IEnumerable(Of MediaDevice) = MediaDevice.GetDevices
            ListaTablet.Items.Clear()
            For Each ogg As MediaDevice In resp
                ListaTablet.Items.Add(ogg.FriendlyName, 0)
            Next
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento dei dispositivi ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' After an error, back and close are re-enabled so the user is not stuck in the
            ' wizard.
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub

    Private Sub ListaDischi()
        Try
            ' Takes the first device whose FriendlyName equals the selected item, so devices with
            ' the same name resolve to the first one. No selection, or no match, throws and ends
            ' in the Catch below.
            Using heDev As MediaDevice = MediaDevice.GetDevices.First(Function(d) d.FriendlyName = ListaTablet.SelectedItems(0).Text)
                ' The device must be connected before GetDrives. It is disconnected afterwards,
                ' and Using disposes it even if an exception is thrown.
                heDev.Connect()
                Dim drives As MediaDriveInfo() = heDev.GetDrives
                ListaMemorie.Items.Clear()
                For Each ogg As MediaDriveInfo In drives
                    ' Each drive is listed by VolumeLabel with image index 1.
                    ListaMemorie.Items.Add(ogg.VolumeLabel, 1)
                Next
                heDev.Disconnect()
            End Using
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore nel caricamento delle memorie ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnIndietro3.Enabled = True
            BtnClose.Enabled = True
        End Try
    End Sub

End Class
