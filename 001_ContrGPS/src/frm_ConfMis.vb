' Edits measurement settings in a modal Windows Forms dialog. Load copies the properties into the
' controls and writes decimals with a period. BtnConf_Click runs VerificaImpostazioni, and only
' when every check passes does it parse the controls back into the properties and close with
' Annulla False. BtnAnnulla_Click closes with Annulla True and leaves the properties as the caller
' set them. In TabletMode, clicking one of the six text boxes that have Click handlers restarts
' the TabTip touch keyboard.
Imports System.Windows.Forms

''' <summary>
''' Modal settings dialog. The caller fills the properties, shows the form, then reads Annulla and
''' the properties back once it is closed.
''' </summary>
Public Class frm_ConfMis

    ''' <summary>
    ''' When True, Load moves the form to the top of the screen, and clicks on the text boxes that
    ''' have handlers open the touch keyboard.
    ''' </summary>
    Private _TabletMode As Boolean
    Public Property TabletMode() As Boolean
        Get
            TabletMode = _TabletMode
        End Get
        Set(ByVal value As Boolean)
            _TabletMode = value
        End Set
    End Property

    ''' <summary>
    ''' BtnAnnulla_Click sets this to True and a successful BtnConf_Click sets it to False, so the
    ''' caller can tell which button closed the form.
    ''' </summary>
    Private _Annulla As Boolean
    Public Property Annulla() As Boolean
        Get
            Annulla = _Annulla
        End Get
        Set(ByVal value As Boolean)
            _Annulla = value
        End Set
    End Property

    Private _FattIngr As Single
    Public Property FattIngr() As Single
        Get
            FattIngr = _FattIngr
        End Get
        Set(ByVal value As Single)
            _FattIngr = value
        End Set
    End Property

    Private _ContrPrecON As Boolean
    Public Property ContrPrecON() As Boolean
        Get
            ContrPrecON = _ContrPrecON
        End Get
        Set(ByVal value As Boolean)
            _ContrPrecON = value
        End Set
    End Property

    ''' <summary>
    ''' PrecXY and PrecZ are written back only when ContrPrecON is confirmed as True; otherwise they
    ''' keep the values the caller passed in.
    ''' </summary>
    Private _PrecXY As Single
    Public Property PrecXY() As Single
        Get
            PrecXY = _PrecXY
        End Get
        Set(ByVal value As Single)
            _PrecXY = value
        End Set
    End Property

    Private _PrecZ As Single
    Public Property PrecZ() As Single
        Get
            PrecZ = _PrecZ
        End Get
        Set(ByVal value As Single)
            _PrecZ = value
        End Set
    End Property

    Private _InfoVocali As Boolean
    Public Property InfoVocali() As Boolean
        Get
            InfoVocali = _InfoVocali
        End Get
        Set(ByVal value As Boolean)
            _InfoVocali = value
        End Set
    End Property

    ''' <summary>
    ''' After a confirmed close this is at least 1, because VerificaImpostazioni rejects values that
    ''' round to zero or below.
    ''' </summary>
    Private _SecMis As Short
    Public Property SecMis() As Short
        Get
            SecMis = _SecMis
        End Get
        Set(ByVal value As Short)
            _SecMis = value
        End Set
    End Property

    Private _PrecTraccH As Single
    Public Property PrecTraccH() As Single
        Get
            PrecTraccH = _PrecTraccH
        End Get
        Set(ByVal value As Single)
            _PrecTraccH = value
        End Set
    End Property

    Private _PrecTraccV As Single
    Public Property PrecTraccV() As Single
        Get
            PrecTraccV = _PrecTraccV
        End Get
        Set(ByVal value As Single)
            _PrecTraccV = value
        End Set
    End Property

    Private _LimTracc As Single
    Public Property LimTracc() As Single
        Get
            LimTracc = _LimTracc
        End Get
        Set(ByVal value As Single)
            _LimTracc = value
        End Set
    End Property

    Private _DistMinRic As Single
    Public Property DistMinRic() As Single
        Get
            DistMinRic = _DistMinRic
        End Get
        Set(ByVal value As Single)
            _DistMinRic = value
        End Set
    End Property

    ''' <summary>
    ''' After a confirmed close this lies between 10 and 2000 inclusive.
    ''' </summary>
    Private _MaxPtiMisCont As Short
    Public Property MaxPtiMisCont() As Short
        Get
            MaxPtiMisCont = _MaxPtiMisCont
        End Get
        Set(ByVal value As Short)
            _MaxPtiMisCont = value
        End Set
    End Property

    Private Sub frm_ConfMis_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If TabletMode Then
            Me.Top = 0
        End If

        ' These are the border and title-bar thickness. For example, with Width 300, a client
        ' width of 284, and BtnConf at Left 200 with Width 80, wdiff is 16 and the new Width is
        ' 200+80+16+6 = 302, so the client area ends 6 pixels past the button.
        Dim wdiff As Short = Me.Width - Me.ClientRectangle.Width
        Dim hdiff As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnConf.Left + BtnConf.Width + wdiff + 6
        Me.Height = BtnConf.Top + BtnConf.Height + hdiff + 6

        ' Strings.Format follows the current culture and may emit a comma. Replacing it with a
        ' period keeps the text readable by Val, which only takes a period as the decimal
        ' separator.
        ListFattIngr.Text = Strings.Format(Me.FattIngr, "0.00").Replace(",", ".")

        OpContrPrec.Checked = Me.ContrPrecON
        OpInfoVocali.Checked = Me.InfoVocali

        TxtPrecXY.Text = Strings.Format(Me.PrecXY, "0.000").Replace(",", ".")
        TxtPrecZ.Text = Strings.Format(Me.PrecZ, "0.000").Replace(",", ".")

        ' Setting Checked raises CheckedChanged only if the value actually changes, so the boxes
        ' are disabled here as well to cover the case where no event fired.
        If ContrPrecON = False Then
            TxtPrecXY.Enabled = False
            TxtPrecZ.Enabled = False
        End If

        TxtDistMinRic.Text = Strings.Format(Me.DistMinRic, "0.000").Replace(",", ".")
        TxtMaxPtiMisCont.Text = Me.MaxPtiMisCont.ToString.Trim

        TxtSecMis.Text = Me.SecMis.ToString.Trim

        TxtPrecTraccV.Text = Strings.Format(Me.PrecTraccV, "0.000").Replace(",", ".")
        TxtPrecTraccH.Text = Strings.Format(Me.PrecTraccH, "0.000").Replace(",", ".")

        TxtLimPrec.Text = Strings.Format(Me.LimTracc, "0.000").Replace(",", ".")

    End Sub

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ListFattIngr.Items.Add("1.00")
        ListFattIngr.Items.Add("1.05")
        ListFattIngr.Items.Add("1.10")
        ListFattIngr.Items.Add("1.15")
        ListFattIngr.Items.Add("1.20")
        ListFattIngr.Items.Add("1.25")
        ListFattIngr.Items.Add("1.30")
        ListFattIngr.Items.Add("1.35")
        ListFattIngr.Items.Add("1.40")
        ListFattIngr.Items.Add("1.45")
        ListFattIngr.Items.Add("1.50")

        ' This is a default selection only; Load later overwrites the text with the caller's
        ' FattIngr.
        ListFattIngr.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The checks run in order, and the first failure shows its message and returns False, so at
    ''' most one warning appears per click.
    ''' </summary>
    Private Function VerificaImpostazioni() As Boolean

        ' The precision values are checked only while OpContrPrec is ticked, which matches
        ' BtnConf_Click saving them only in that case.
        If (OpContrPrec.Checked = True And ((Val(TxtPrecXY.Text.Replace(",", ".")) <= 0) Or (Val(TxtPrecZ.Text.Replace(",", ".")) <= 0))) Then
            MessageBox.Show("Precisione impostata non corretta", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf Val(TxtSecMis.Text) > Short.MaxValue Then
            MessageBox.Show("Il numero di secondi della misura deve essere al massimo " & Short.MaxValue.ToString, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf Val(TxtSecMis.Text) <= 0 OrElse CInt(Val(TxtSecMis.Text)) <= 0 Then
            MessageBox.Show("Il numero di secondi della misura deve essere maggiore di zero", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (Val(TxtPrecTraccH.Text.Replace(",", ".")) <= 0 Or Val(TxtPrecTraccV.Text.Replace(",", ".")) <= 0) Then
            MessageBox.Show("Precisione di tracciamento impostata non corretta", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (Val(TxtLimPrec.Text.Replace(",", ".")) <= 0) Then
            MessageBox.Show("Limite di tracciamento di precisione non corretto", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (Val(TxtDistMinRic.Text.Replace(",", ".")) <= 0) Then
            MessageBox.Show("Distanza minima per rilievo continuo non corretta", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        ElseIf (Val(TxtMaxPtiMisCont.Text.Replace(",", ".")) < 10 Or Val(TxtMaxPtiMisCont.Text.Replace(",", ".")) > 2000) Then
            MessageBox.Show("Il massimo numero di punti rilevati con rilievo continuo deve essere compreso tra 10 e 2000", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        Annulla = True
        ' Close ends ShowDialog without disposing a modal form, so its properties stay readable by
        ' the caller.
        Me.Close()
    End Sub

    Private Sub BtnConf_Click(sender As Object, e As EventArgs) Handles BtnConf.Click

        If VerificaImpostazioni() = True Then

            ' No comma replacement is done here because every list item already uses a period.
            FattIngr = Val(ListFattIngr.Text)
            ContrPrecON = OpContrPrec.Checked
            If ContrPrecON = True Then
                PrecXY = Val(TxtPrecXY.Text.Replace(",", "."))
                PrecZ = Val(TxtPrecZ.Text.Replace(",", "."))
            End If
            ' SecMis is stored as the rounded integer, which matches the value the validation
            ' tested.
            SecMis = CInt(Val(TxtSecMis.Text))
            InfoVocali = OpInfoVocali.Checked

            DistMinRic = Val(TxtDistMinRic.Text.Replace(",", "."))
            MaxPtiMisCont = CInt(Val(TxtMaxPtiMisCont.Text.Replace(",", ".")))

            PrecTraccH = Val(TxtPrecTraccH.Text.Replace(",", "."))
            PrecTraccV = Val(TxtPrecTraccV.Text.Replace(",", "."))
            LimTracc = Val(TxtLimPrec.Text.Replace(",", "."))

            Annulla = False
            Me.Close()
        End If

    End Sub

    Private Sub OpContrPrec_CheckedChanged(sender As Object, e As EventArgs) Handles OpContrPrec.CheckedChanged
        If OpContrPrec.Checked = False Then
            TxtPrecXY.Enabled = False
            TxtPrecZ.Enabled = False
        Else
            TxtPrecXY.Enabled = True
            TxtPrecZ.Enabled = True
        End If
    End Sub

    Private Sub TxtPrecXY_Click(sender As Object, e As EventArgs) Handles TxtPrecXY.Click
        If TabletMode = True Then
            MostraTastiera()
        End If
    End Sub

    Private Sub TxtPrecZ_Click(sender As Object, e As EventArgs) Handles TxtPrecZ.Click
        If TabletMode = True Then
            MostraTastiera()
        End If
    End Sub

    Private Sub TxtSecMis_Click(sender As Object, e As EventArgs) Handles TxtSecMis.Click
        If TabletMode = True Then
            MostraTastiera()
        End If
    End Sub

    Private Sub TxtPrecTraccH_Click(sender As Object, e As EventArgs) Handles TxtPrecTraccH.Click
        If TabletMode = True Then
            MostraTastiera()
        End If
    End Sub

    Private Sub TxtPrecTraccV_Click(sender As Object, e As EventArgs) Handles TxtPrecTraccV.Click
        If TabletMode = True Then
            MostraTastiera()
        End If
    End Sub

    Private Sub TxtLimPrec_Click(sender As Object, e As EventArgs) Handles TxtLimPrec.Click
        If TabletMode = True Then
            MostraTastiera()
        End If
    End Sub

    ''' <summary>
    ''' Any running keyboard is killed first and then started fresh. Disposing the Process object
    ''' releases only the handle and leaves the keyboard running.
    ''' </summary>
    Private Sub MostraTastiera()
        Try
            killOnScreenKeyboard()
            Using tastiera As Process = Process.Start("TabTip.exe")
            End Using
        Catch ex As Exception
            ' Failures from killOnScreenKeyboard also land here, because that method lets
            ' exceptions propagate after its cleanup.
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ' Check if the keyboard is running and terminate it.
    Private Sub killOnScreenKeyboard()
        Dim tabTips As Process() = Process.GetProcessesByName("TabTip")
        Try
            If tabTips.Count > 0 Then
                ' Only the first TabTip process found is killed.
                tabTips.First().Kill()
            End If
        Finally
            ' The handles are disposed in Finally, so they are released even if Kill throws.
            For Each p As Process In tabTips
                p.Dispose()
            Next
        End Try
    End Sub

End Class
