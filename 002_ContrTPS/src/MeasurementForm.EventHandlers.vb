Imports System.Threading
Imports System.IO.Ports
Imports System.IO
Imports NorbeRix

Partial Public Class MeasurementForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
    End Sub

#Region "Variabili di progetto"
    Public Property FileCode As String
    Public Property SiImg As Boolean
    Public Property TabletMode As Boolean
    Public Property AnnullaMis As Boolean
    Public Property LockStaz As Boolean
    Public Property LockPunto As Boolean
    Public Property AggPLibVisibile As Boolean
    Public Property NomeLibretto As String
    Public Property TitoloForm As String
    Public Property ImgHide As Boolean
    Public Property TxtDisable As Boolean
    Public Property ThpResDir As String
#End Region

#Region "Variabili Private Form"
    Private PortCOM As New SerialPort
#End Region

#Region "Azioni iniziali form"

    ''' <summary>
    ''' Runs every time the window regains focus. The point name, description and code are reloaded
    ''' from NomePto and the saved settings each time.
    ''' </summary>
    Private Sub MeasurementForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        TxtNomePto.Text = NomePto
        ListDescriz.Text = My.Settings.LastDescr
        ListCode.Text = My.Settings.LastCode
        ListStaz.Enabled = Not LockStaz
        TxtNomePto.Enabled = Not LockPunto
        OpAggPtoLibMis.Visible = AggPLibVisibile
    End Sub

    ''' <summary>
    ''' Settings are saved every time focus leaves the window, not only on close.
    ''' </summary>
    Private Sub MeasurementForm_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        SalvaImpostazioni()
    End Sub

    Private Sub MeasurementForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If TabletMode Then Top = 0
        ' The debug tab is hidden at start. Clicking pic_punto shows it again.
        TabGestStrum.TabPages.Remove(TabDebug)
        ' The border size is the outer size minus the client size. The form is then sized to end 6
        ' px past BtnClose. For example, with a Left of 500, a Width of 80 and a 16 px border, the
        ' width is 602.
        Dim WidthBordo As Short = Me.Width - Me.ClientRectangle.Width
        Dim HighBordo As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + WidthBordo + 6
        Me.Height = BtnClose.Top + BtnClose.Height + HighBordo + 6
        Me.Text = TitoloForm
        CaricaListeCodici()
        If NomeLibretto <> "" Then
            LblNomeLib.Text = "Libretto delle misure attivo:" & vbCrLf & NomeLibretto
        Else
            LblNomeLib.Visible = False
        End If
        If ImgHide Then
            OpImg.Checked = False
            OpImg.Enabled = False
        End If
        If TxtDisable Then
            TxtHpr.Enabled = False
            TxtHstaz.Enabled = False
            ListDescriz.Enabled = False
            ListCode.Enabled = False
        End If
        PopolaForm()
    End Sub

    ''' <summary>
    ''' Runs after the form is visible, so an automatic measurement starts with the window already
    ''' on screen.
    ''' </summary>
    Private Sub MeasurementForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If My.Settings.AvviaAuto Then StartMisura()
    End Sub

    Private Sub TxtTimeOut_Click(sender As Object, e As EventArgs) Handles TxtTimeOut.Click
        If TabletMode Then MostraTastiera()
    End Sub

#End Region

#Region "Routine comuni strumenti"

#Region " Azioni Iniziali "

    Private Sub BtnAccetta_Click(sender As Object, e As EventArgs) Handles BtnAccetta.Click
        AccettaMisure()
    End Sub

    Private Sub BtnRifiuta_Click(sender As Object, e As EventArgs) Handles BtnRifiuta.Click
        ' The caller reads AnnullaMis to know that the reading was discarded.
        AnnullaMis = True
        Me.Close()
    End Sub

    Private Sub btn_mis_tot_Click(sender As Object, e As EventArgs) Handles btn_mis_tot.Click
        ' A reading counts as pending when any of the three values is nonzero. Only then is the
        ' operator asked before it is overwritten. Empty boxes count as 0.
        If Val(TxtAzim.Text.Trim) = 0 And Val(TxtZenit.Text.Trim) = 0 And Val(TxtDist.Text.Trim) = 0 Then
            StartMisura()
        Else
            ' Any answer other than No starts the new measurement.
            If MessageBox.Show("Procedere con una nuova misura senza registrare quella già eseguita?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.No Then StartMisura()
        End If
    End Sub

    Private Sub btn_mis_ang_Click(sender As Object, e As EventArgs) Handles btn_mis_ang.Click
        If Val(TxtAzim.Text.Trim) = 0 And Val(TxtZenit.Text.Trim) = 0 And Val(TxtDist.Text.Trim) = 0 Then
            StartMisuraAngoli()
        Else
            If MessageBox.Show("Procedere con una nuova misura senza registrare quella già eseguita?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.No Then StartMisuraAngoli()
        End If
    End Sub

    Private Sub BtnStop_Click(sender As Object, e As EventArgs) Handles BtnStop.Click
        ' "nn" means no stop command. The command is written only if ComandoStop replaced it.
        Dim ComStop As String = "nn"
        If PortCOM.IsOpen Then
            ComandoStop(ComStop)
            If ComStop <> "nn" Then PortCOM.Write(ComStop)
        End If
        ' Set even when the port is closed, so a wait in progress can still be interrupted.
        Interrompi = True
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        ' Closing with this button is also treated as a discarded reading.
        AnnullaMis = True
        Me.Close()
    End Sub

#End Region

#Region " Gestione Caselle Testo "

    Private Sub TxtHstaz_Click(sender As Object, e As EventArgs) Handles TxtHstaz.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtNomePto_Click(sender As Object, e As EventArgs) Handles TxtNomePto.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtHpr_Click(sender As Object, e As EventArgs) Handles TxtHpr.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub txt_indietro_Click(sender As Object, e As EventArgs) Handles txt_indietro.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub txt_dx_Click(sender As Object, e As EventArgs) Handles txt_dx.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub txt_avanti_Click(sender As Object, e As EventArgs) Handles txt_avanti.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub txt_sx_Click(sender As Object, e As EventArgs) Handles txt_sx.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub txt_Alto_Click(sender As Object, e As EventArgs) Handles txt_Alto.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub txt_basso_Click(sender As Object, e As EventArgs) Handles txt_basso.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub pic_punto_Click(sender As Object, e As EventArgs) Handles pic_punto.Click
        ' Two pages means the debug tab is not present, so it is never added twice.
        If TabGestStrum.TabCount = 2 Then TabGestStrum.TabPages.Add(TabDebug)
    End Sub

    Private Sub TxtAzim_Click(sender As Object, e As EventArgs) Handles TxtAzim.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtZenit_Click(sender As Object, e As EventArgs) Handles TxtZenit.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtDist_Click(sender As Object, e As EventArgs) Handles TxtDist.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As EventArgs) Handles BtnHelp.Click
        ' If the file is missing, the click does nothing.
        Dim FileHelp As String = ThpResDir & "\Strumenti\par_strum.rtf"
        If IO.File.Exists(FileHelp) Then
            'lancio editor con aiuti
            Using VisEd As New ShowEditor
                VisEd.ThpResDir = ThpResDir
                VisEd.VisualizzaEditor(FileHelp, 6)
                Me.Cursor = Cursors.Default
            End Using
        End If
    End Sub

#End Region

#Region " Routine Variabili Private "

#Region " Routine Misura Prismi"

    ''' <summary>
    ''' Full measurement, mode 1. The controls are disabled until the values have been written back.
    ''' </summary>
    Private Sub StartMisura()                                            'Routine per rendere operativo l'apparato
        DisattivaControlli()                                            'Inibisce l'attivazione di altri controlli per altre misure
        'Inizializza la COM
        If op_init_com.Checked = True Then
            InitCom()                                                   'e la reinizializza se richiesto la prima volta e in opzioni
            System.Windows.Forms.Application.DoEvents()                 'e fa apparire la nuova finestra
        End If
        Dim Azimut As Single            'Variabile per registrare l'azimut letto da strumento
        Dim Zenit As Single             'Variabile per registrare lo zenit letto da strumento
        Dim Dist As Single              'Variabile per registrare la distanza letta da strumento
        MisuraDaStrumento(Azimut, Zenit, Dist, 1)                           'Richiama la routine per la lettura dell'apparato
        ' Convert.ToString follows the current culture, so a comma decimal is changed to a dot,
        ' e.g. "123,4567" becomes "123.4567". Val later reads only the dot.
        TxtAzim.Text = Convert.ToString(Azimut).Trim.Replace(",", ".")      'per scrivere il valore letto nell'apposita casella
        TxtZenit.Text = Convert.ToString(Zenit).Trim.Replace(",", ".")      'per scrivere il valore letto nell'apposita casella
        TxtDist.Text = Convert.ToString(Dist).Trim.Replace(",", ".")        'per scrivere il valore letto nell'apposita casella
        AttivaControlli()                                                   'Ripristina i campi usati per compiere misure svariate
    End Sub

    ''' <summary>
    ''' Angle-only measurement, mode 2. It takes azimuth and zenith and keeps any distance already
    ''' entered.
    ''' </summary>
    Private Sub StartMisuraAngoli()                                     'Routine per rendere operativo l'apparato
        DisattivaControlli()                                            'Inibisce l'attivazione di altri controlli per altre misure
        'Inizializza la COM
        If op_init_com.Checked = True Then
            InitCom()                                                   'e la reinizializza se richiesto la prima volta e in opzioni
            System.Windows.Forms.Application.DoEvents()                 'e fa apparire la nuova finestra
        End If
        Dim Azimut As Single            'Variabile per registrare l'azimut letto da strumento
        Dim Zenit As Single             'Variabile per registrare lo zenit letto da strumento
        Dim Dist As Single              'Variabile per registrare la distanza letta da strumento
        MisuraDaStrumento(Azimut, Zenit, Dist, 2)                           'Richiama la routine per la lettura dell'apparato
        TxtAzim.Text = Convert.ToString(Azimut).Trim.Replace(",", ".")      'per scrivere il valore letto nell'apposita casella
        TxtZenit.Text = Convert.ToString(Zenit).Trim.Replace(",", ".")      'per scrivere il valore letto nell'apposita casella
        ' Val stops at a comma, so the comma is replaced first. Val of empty text is 0, so an
        ' empty box gets the distance read now.
        If Val(TxtDist.Text.Replace(",", ".")) = 0 Then                 'Per non sovrascrivere la distanza eventualmente letta meglio fare così
            TxtDist.Text = Convert.ToString(Dist).Trim.Replace(",", ".")    'per scrivere il valore letto nell'apposita casella
        End If
        AttivaControlli()                                                   'Ripristina i campi usati per compiere misure svariate
    End Sub

    ''' <summary>
    ''' Applies the serial settings from the combo boxes, opens the port, sends the reset and clears
    ''' the buffers. It always leaves the port closed.
    ''' </summary>
    Private Sub InitCom()
        Try
            'Porta seriale
            PortCOM.PortName = lst_porta.Text       'Porta COM del PC a cui è collegato lo strumento
            PortCOM.ReadBufferSize = 8192           'impostazione grandezza buffer di lettura (utile a volte impostarlo a metà anche se poi non lo uso)
            PortCOM.WriteBufferSize = 4096          'Dimensione buffer di scrittura (utile a volte impostarlo a metà anche se poi non lo uso)
            'Parametri seriale
            PortCOM.DataBits = Convert.ToInt16(Val(lst_dati.Text))
            ' Text other than these values leaves the stop bits as they were before.
            Select Case lst_stop.Text
                Case "1"
                    PortCOM.StopBits = StopBits.One
                Case "1.5"
                    PortCOM.StopBits = StopBits.OnePointFive
                Case "2"
                    PortCOM.StopBits = StopBits.Two
            End Select
            ' Text other than these letters leaves the parity as it was before.
            Select Case lst_par.Text
                Case "E"
                    PortCOM.Parity = Parity.Even
                Case "M"
                    PortCOM.Parity = Parity.Mark
                Case "N"
                    PortCOM.Parity = Parity.None
                Case "O"
                    PortCOM.Parity = Parity.Odd
                Case "S"
                    PortCOM.Parity = Parity.Space
            End Select
            PortCOM.BaudRate = Convert.ToInt64(Val(lst_baud.Text))
            'Gestione dell'handshake
            If op_rts.Checked = True And op_xon.Checked = False Then PortCOM.Handshake = Handshake.RequestToSend
            If op_rts.Checked = True And op_xon.Checked = True Then PortCOM.Handshake = Handshake.RequestToSendXOnXOff
            If op_rts.Checked = False And op_xon.Checked = False Then PortCOM.Handshake = Handshake.None
            If op_rts.Checked = False And op_xon.Checked = True Then PortCOM.Handshake = Handshake.XOnXOff
            'apre la COM
            PortCOM.Open()
            ' Only reached after a successful Open.
            If op_dtr.Checked = True Then PortCOM.DtrEnable = True Else PortCOM.DtrEnable = False
            'Invia il comando reset
            Dim ComReset As String = vbNullChar
            ' A single null character is sent as the reset command.
            PortCOM.Write(ComReset)
            'e ripulisce la COM
            PortCOM.DiscardInBuffer()
            PortCOM.DiscardOutBuffer()
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            PortCOM.Close()
            Exit Sub
        End Try
        PortCOM.Close()
    End Sub

    ''' <summary>
    ''' Blocks the caller while still pumping messages, so the form stays responsive and the Stop
    ''' button can be pressed. TimerAtt ticks every 100 ms and each tick adds one to TempoAttesa.
    ''' The code selects the tick count, e.g. code 3 waits for 20 ticks, about 2 s. Code 0 returns
    ''' at once. The limits are checked only between DoEvents calls, so the real wait is never
    ''' shorter than the tick count.
    ''' </summary>
    Private Sub Attesa(ByVal TipoAttesa As Short)               'Gestione delle attese compatibili con Async .Net di default.
        If TipoAttesa = 0 Then Exit Sub
        TimerAtt.Interval = 100
        Dim Tend As Integer = 0
        ' Reset before the timer is enabled, so the count always starts from this call.
        TempoAttesa = 0
        TimerAtt.Enabled = True
        Do
            ' Without this the Tick event can never run on the UI thread, so TempoAttesa would
            ' stay at 0.
            Application.DoEvents()
            Select Case TipoAttesa
                Case 1                                          '0,5 secondi
                    If TempoAttesa >= 5 Then Tend = 1
                Case 2                                          '1 secondo
                    If TempoAttesa >= 10 Then Tend = 1
                Case 3                                          '2 secondi
                    If TempoAttesa >= 20 Then Tend = 1
                Case 4                                          '3 secondi
                    If TempoAttesa >= 30 Then Tend = 1
                Case 5                                          '4 secondi
                    If TempoAttesa >= 40 Then Tend = 1
                Case 6                                          '5 secondi
                    If TempoAttesa >= 50 Then Tend = 1
                Case 7                                          '0,2 secondi
                    If TempoAttesa >= 2 Then Tend = 1
            End Select
            If Tend = 1 Then Exit Do
        Loop
        TimerAtt.Enabled = False
        Exit Sub
    End Sub

#End Region

    ''' <summary>
    ''' Counts 100 ms steps for Attesa. It advances only while the UI thread is pumping messages.
    ''' </summary>
    Private Sub TimerAtt_Tick(sender As Object, e As EventArgs) Handles TimerAtt.Tick
        TempoAttesa = TempoAttesa + 1
    End Sub


#End Region

#Region " Funzioni timer "

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        Secondi = Secondi + 1
    End Sub

#End Region

#End Region

End Class
