' Sets up the measurement form, checks and corrects a reading, and saves the user's settings.
' PopolaForm fills the serial-port, baud, data-bit, parity, stop-bit and wait lists, then
' CaricaStrumenti, CaricaStazioni and CaricaImpostazioni pick entries saved in My.Settings, so the
' lists must be filled before those picks run. AccettaMisure takes a validated reading, applies
' the target offsets, hands the results to the form's shared fields and closes the form;
' SalvaImpostazioni writes the controls back to My.Settings. estrai leaves its split fields in the
' shared StrEstr array, which callers read right after the call.
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.IO
Imports NorbeRix.Utility

Partial Public Class MeasurementForm
    Inherits System.Windows.Forms.Form

#Region "Dichiarazione variabili"

#End Region

#Region "Control"
    ''' <summary>
    ''' Turns off the measure, accept, reject and close buttons and the instrument tab, leaving
    ''' BtnStop as the only one of these enabled; AttivaControlli restores exactly the opposite
    ''' state.
    ''' </summary>
    Private Sub DisattivaControlli()
        btn_mis_tot.Enabled = False
        btn_mis_ang.Enabled = False
        BtnAccetta.Enabled = False
        BtnRifiuta.Enabled = False
        BtnClose.Enabled = False

        TabListStrum.Enabled = False

        BtnStop.Enabled = True
    End Sub

    Private Sub AttivaControlli()
        btn_mis_tot.Enabled = True
        btn_mis_ang.Enabled = True
        BtnAccetta.Enabled = True
        BtnRifiuta.Enabled = True
        BtnClose.Enabled = True

        TabListStrum.Enabled = True

        BtnStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs the checks in order (station chosen, all three readings present, valid point name) and
    ''' only then corrects the angles and publishes results; any failed check shows a message and
    ''' leaves the form open without touching the shared fields.
    ''' </summary>
    Private Sub AccettaMisure()
        Dim diff As Double
        Dim _avanti As Single
        Dim _indietro As Single
        Dim _dx As Single
        Dim _sx As Single
        Dim _alto As Single
        Dim _basso As Single
        Dim Val_az As Double
        Dim Val_zent As Double
        Dim Val_dist As Double

        ' The Nothing test comes first so the Trim below is never called on a missing value.
        If IsNothing(ListStaz.Text) Then
            MessageBox.Show("Selezionare il nome della stazione", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If ListStaz.Text.Trim = "" Then
            MessageBox.Show("Selezionare il nome della stazione", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If TxtAzim.Text.Trim = "" Or TxtZenit.Text.Trim = "" Or TxtDist.Text.Trim = "" Then
            MessageBox.Show("Leggere le misure da strumento o inserirle manualmente. Per annullare la misurazione premere 'Rifiuta'", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' VerificaNomePunto also stores the cleaned name in NomePto; when it returns False it has
        ' already shown its own message.
        If VerificaNomePunto() = True Then
            ' Val only reads '.' as a decimal separator and stops at the first other character, so
            ' "12,5" would give 12 without this replacement.
            TxtAzim.Text = TxtAzim.Text.Replace(",", ".")
            TxtZenit.Text = TxtZenit.Text.Replace(",", ".")
            TxtDist.Text = TxtDist.Text.Replace(",", ".")
            H_PrismaPass = Val(TxtHpr.Text.Replace(",", "."))
            H_StazPass = Val(TxtHstaz.Text.Replace(",", "."))
            DescrPto = ListDescriz.Text
            CodePto = ListCode.Text
            NomeStaz = ListStaz.Text

            _avanti = Val(txt_avanti.Text.Replace(",", "."))
            _indietro = Val(txt_indietro.Text.Replace(",", "."))
            _dx = Val(txt_dx.Text.Replace(",", "."))
            _sx = Val(txt_sx.Text.Replace(",", "."))
            _alto = Val(txt_Alto.Text.Replace(",", "."))
            _basso = Val(txt_basso.Text.Replace(",", "."))

            Val_az = Val(TxtAzim.Text)
            Val_zent = Val(TxtZenit.Text)
            Val_dist = Val(TxtDist.Text)

            ' Readings are in gon (400 per circle); dividing by 200 and multiplying by π gives
            ' radians, so 100 gon becomes π/2.
            Val_az = Val_az * Math.PI / 200.0#
            Val_zent = Val_zent * Math.PI / 200.0#
            ' The offsets are divided by the distance, so they are skipped when it is zero or
            ' negative; the distance is then passed on unchanged.
            If Val_dist > 0.0# Then
                ' Forward and back offsets correct the distance first, and the corrected value is
                ' the divisor for the side offsets, each turned into a small angle in radians.
                ' Example: distance 100 and dx 0.1 give 0.001 rad, so an azimuth of 100 gon
                ' becomes about 99.9363 gon.
                Val_dist = Val_dist + _avanti - _indietro
                diff = _dx / Val_dist
                Val_az = Val_az - diff
                diff = _sx / Val_dist
                Val_az = Val_az + diff
                diff = _alto / Val_dist
                Val_zent = Val_zent + diff
                diff = _basso / Val_dist
                Val_zent = Val_zent - diff
            End If

            ' Converted back to gon before being stored in the shared result fields.
            AzimutPass = Val_az * 200.0# / Math.PI
            ZenitPass = Val_zent * 200.0# / Math.PI
            DistPass = Val_dist
            SiImg = OpImg.Checked
            SiPuntoLibPass = OpAggPtoLibMis.Checked


            ' Marks the measurement as accepted before the form closes.
            AnnullaMis = False
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns True only for a non-empty name of at most 30 characters. Example: " pt 1.a " becomes
    ''' "PT_1_A". NomePto is assigned even when the check fails.
    ''' </summary>
    Private Function VerificaNomePunto() As Boolean
        VerificaNomePunto = False
        NomePto = TxtNomePto.Text.Trim.ToUpper
        If NomePto = "" Then
            MessageBox.Show("Nome punto non valido. Cambiare nome!", "Atenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        NomePto = NomePto.Replace(" ", "_")
        If NomePto.Length > 30 Then
            MessageBox.Show("Nome del punto non valido. Lunghezza massima 30 caratteri", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        ' Dots and pipes become underscores; the pipe is the field separator read by estrai.
        NomePto = NomePto.Replace(".", "_").Replace("|", "_")

        VerificaNomePunto = True
    End Function
#End Region

    ''' <summary>
    ''' Items are added in a fixed order, and the saved values chosen later by CaricaImpostazioni
    ''' must match one of these strings.
    ''' </summary>
    Private Sub PopolaForm()
        Dim Porte() As String
        Dim porte_t As String

        Porte = System.IO.Ports.SerialPort.GetPortNames
        lst_porta.Items.Clear()
        For Each porte_t In Porte
            lst_porta.Items.Add(porte_t)
        Next

        lst_baud.Items.Clear()
        lst_baud.Items.Add("300")
        lst_baud.Items.Add("600")
        lst_baud.Items.Add("1200")
        lst_baud.Items.Add("2400")
        lst_baud.Items.Add("4800")
        lst_baud.Items.Add("9600")
        lst_baud.Items.Add("14400")
        lst_baud.Items.Add("19200")
        lst_baud.Items.Add("38400")
        lst_baud.Items.Add("56000")
        lst_baud.Items.Add("115200")
        lst_baud.Items.Add("128000")
        lst_baud.Items.Add("256000")

        lst_dati.Items.Clear()
        lst_dati.Items.Add("4")
        lst_dati.Items.Add("5")
        lst_dati.Items.Add("6")
        lst_dati.Items.Add("7")
        lst_dati.Items.Add("8")

        lst_par.Items.Clear()
        lst_par.Items.Add("E")
        lst_par.Items.Add("M")
        lst_par.Items.Add("N")
        lst_par.Items.Add("O")
        lst_par.Items.Add("S")

        lst_stop.Items.Clear()
        lst_stop.Items.Add("1")
        lst_stop.Items.Add("1.5")
        lst_stop.Items.Add("2")

        LstAttesa.Items.Clear()
        LstAttesa.Items.Add("Nullo")
        LstAttesa.Items.Add("Molto Basso")
        LstAttesa.Items.Add("Basso")
        LstAttesa.Items.Add("Medio")
        LstAttesa.Items.Add("Alto")
        LstAttesa.Items.Add("Molto Alto")
        LstAttesa.Items.Add("Altissimo")

        Timer.Enabled = False
        TimerAtt.Enabled = False

        ' Instruments, stations and then the saved settings are loaded only after every list is
        ' filled.
        CaricaStrumenti()
        CaricaStazioni()
        CaricaImpostazioni()
    End Sub

    ''' <summary>
    ''' Reads the code file line by line and keeps only lines with more than six '|' fields, adding
    ''' field 0 as the code and field 1 as the description, so both lists stay aligned by index.
    ''' Example: "A|B|c|d|e|f|g" has seven fields and is kept. If the file is missing, the lists
    ''' keep their current items.
    ''' </summary>
    Private Sub CaricaListeCodici()
        Dim StriTmp As String

        If System.IO.File.Exists(FileCode) Then
            ListCode.Items.Clear()
            ListDescriz.Items.Clear()

            Using FStream As StreamReader = New StreamReader(FileCode, System.Text.Encoding.Default)
                While Not FStream.EndOfStream
                    StriTmp = FStream.ReadLine
                    If estrai("|", StriTmp) > 6 Then
                        ListDescriz.Items.Add(StrEstr(1))
                        ListCode.Items.Add(StrEstr(0))
                    End If
                End While
                FStream.Close()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The saved StrumCfg is a position in this list, so the order of entries must not change;
    ''' SetIndex values past the end raise an exception on assignment.
    ''' </summary>
    Private Sub CaricaStrumenti()
        ListStrum.Items.Clear()
        ListStrum.Items.Add("Geotronics GEO")
        ListStrum.Items.Add("Geotronics serie 400/500/600")
        ListStrum.Items.Add("Geomax serie ZTS600")
        ListStrum.Items.Add("Sokkia SET C")
        ListStrum.Items.Add("Sokkia serie SET")
        ListStrum.Items.Add("Sokkia serie NET")
        ListStrum.Items.Add("Sokkia PowerSET")
        ListStrum.Items.Add("South NTS 320/660")
        ListStrum.Items.Add("South NTS 350 ver. 1")
        ListStrum.Items.Add("South NTS 350 ver. 2")
        ListStrum.Items.Add("South NTS 350 DEG")
        ListStrum.Items.Add("Spectra Precision Constructor")
        ListStrum.Items.Add("Leica TPS 3xx/4xx/7xx/1xxx")
        ListStrum.Items.Add("Leica TPS TCxxx")
        ListStrum.Items.Add("Leica TCR")
        ListStrum.Items.Add("Foif rts ots")
        ListStrum.Items.Add("Kolida KTS")
        ListStrum.Items.Add("Keytop GTS")
        ListStrum.Items.Add("Hi-Targhet ZTS")
        ListStrum.Items.Add("Nikon DTM xxx")
        ListStrum.Items.Add("Nikon DTM axx")
        ListStrum.Items.Add("Nikon serie NPL")
        ListStrum.Items.Add("Nikon D50/C100")
        ListStrum.Items.Add("Pentax R100/300")
        ListStrum.Items.Add("Pentax PTS/PCS")
        ListStrum.Items.Add("Pentax PTS/PCS - 2")
        ListStrum.Items.Add("Topcon GTS")
        ListStrum.Items.Add("Topcon GTS xxx")
        ListStrum.Items.Add("Topcon GPT xxx")
        ListStrum.Items.Add("Trimble serie 3000")
        ListStrum.Items.Add("Trimble serie 5000")
        ListStrum.Items.Add("Trimble serie 5000 (2)")
        ListStrum.Items.Add("Trimble Sx")
        ListStrum.Items.Add("Zeiss Elta R45/55")
        ListStrum.Items.Add("Zeiss Elta R4/5/6")
        ListStrum.Items.Add("Zeiss Elta 3")


        ListStrum.SelectedIndex = My.Settings.StrumCfg
    End Sub

    ''' <summary>
    ''' When TxtDisable is set, the prism and station heights come from the values already passed in
    ''' rather than from the last saved ones; commas become dots so Val can read them back later.
    ''' </summary>
    Private Sub CaricaImpostazioni()
        lst_porta.Text = My.Settings.COM_Name
        lst_baud.Text = My.Settings.Baud.ToString.Trim
        lst_dati.Text = My.Settings.DataBits.ToString.Trim
        lst_par.Text = My.Settings.Parity
        lst_stop.Text = My.Settings.StopBits

        TxtTimeOut.Text = My.Settings.COMTimeout.ToString.Trim
        LstAttesa.Text = My.Settings.TempoAttesa
        op_xon.Checked = My.Settings.OpXon
        op_rts.Checked = My.Settings.OpRTS
        op_dtr.Checked = My.Settings.OpDTR
        Op_crlf.Checked = My.Settings.CrlfASCII
        op_init_com.Checked = My.Settings.InitCom

        ' Rimetto le impostazioni standard
        If Not TxtDisable Then
            TxtHpr.Text = My.Settings.LastHpri.ToString.Replace(",", ".")
            TxtHstaz.Text = My.Settings.LastH_Staz.ToString.Replace(",", ".")
        Else
            TxtHpr.Text = H_PrismaPass.ToString.Trim.Replace(",", ".")
            TxtHstaz.Text = H_StazPass.ToString.Trim.Replace(",", ".")
        End If

        ListDescriz.Text = My.Settings.LastDescr
        ListCode.Text = My.Settings.LastCode

        OpMisAuto.Checked = My.Settings.AvviaAuto
        OpAggPtoLibMis.Checked = My.Settings.AggPtoLib

    End Sub

    ''' <summary>
    ''' Index 0 of ListaNomiStaz is skipped. If the array is empty past index 0, or reading it
    ''' throws, the list holds only the "Nessuna stazione" placeholder. The saved station is then
    ''' selected if present, otherwise the first entry.
    ''' </summary>
    Private Sub CaricaStazioni()
        Dim i, Ubound As Short

        ListStaz.Items.Clear()

        Try
            Ubound = ListaNomiStaz.GetUpperBound(0)
            For i = 1 To Ubound ' "0" non lo prendo
                ListStaz.Items.Add(ListaNomiStaz(i))
            Next
            If ListStaz.Items.Count = 0 Then ListStaz.Items.Add("Nessuna stazione")
        Catch ex As Exception
            ListStaz.Items.Add("Nessuna stazione")
        End Try


        For i = 0 To ListStaz.Items.Count - 1
            If My.Settings.LastStaz = ListStaz.Items.Item(i).ToString Then
                ListStaz.SelectedIndex = i
                Exit Sub
            End If
        Next

        ListStaz.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 and Convert.ToInt16 throw on non-numeric text in the baud, data-bit and
    ''' timeout fields, and nothing here catches it, so no setting is saved in that case.
    ''' </summary>
    Private Sub SalvaImpostazioni()
        My.Settings.COM_Name = lst_porta.Text
        My.Settings.Baud = Convert.ToInt32(lst_baud.Text)
        My.Settings.DataBits = Convert.ToInt16(lst_dati.Text)
        My.Settings.Parity = lst_par.Text
        My.Settings.StopBits = lst_stop.Text

        My.Settings.COMTimeout = Convert.ToInt16(TxtTimeOut.Text)
        My.Settings.TempoAttesa = LstAttesa.Text
        My.Settings.OpXon = op_xon.Checked
        My.Settings.OpRTS = op_rts.Checked
        My.Settings.OpDTR = op_dtr.Checked
        My.Settings.CrlfASCII = Op_crlf.Checked
        My.Settings.InitCom = op_init_com.Checked


        My.Settings.StrumCfg = ListStrum.SelectedIndex
        My.Settings.LastHpri = Val(TxtHpr.Text.Replace(",", "."))
        My.Settings.LastH_Staz = Val(TxtHstaz.Text.Replace(",", "."))

        ' The placeholder shown when no stations exist is never stored as the last station.
        If ListStaz.Text <> "Nessuna stazione" Then
            My.Settings.LastStaz = ListStaz.Text
        End If
        My.Settings.LastDescr = ListDescriz.Text
        My.Settings.LastCode = ListCode.Text
        My.Settings.AvviaAuto = OpMisAuto.Checked
        My.Settings.AggPtoLib = OpAggPtoLibMis.Checked
        My.Settings.Save()
    End Sub

    Private Sub MostraTastiera()
        Try
            ' Process.Start can return Nothing, hence the ?. before Dispose; disposing releases
            ' only the Process object, not the keyboard window.
            System.Diagnostics.Process.Start("C:\Windows\System32\osk.exe")?.Dispose()
        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Splits on the whole string cr, stores the parts in StrEstr and returns how many there are.
    ''' Example: "a|b|c" gives 3; an empty line gives 1, since Split returns one empty element.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim separator() As String = {cr}
        StrEstr = StriTot.Split(separator, StringSplitOptions.None)
        Try
            Return (StrEstr.GetUpperBound(0) + 1)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Nothing is written if the dialog is cancelled; an existing file is overwritten, not appended
    ''' to, using the system default encoding.
    ''' </summary>
    Private Sub SalvaBufferSuFile(ByVal Buffer As String)
        Using dialog As SaveFileDialog = New SaveFileDialog()
            dialog.FileName = ""
            dialog.Filter = "File di testo (*.txt)|*.txt"
            dialog.FilterIndex = 0

            If dialog.ShowDialog() = DialogResult.OK Then
                Using StreamWriter1 As StreamWriter = New StreamWriter(dialog.FileName, False, System.Text.Encoding.Default)
                    StreamWriter1.Write(Buffer)
                    StreamWriter1.Close()
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reads a packed D.MMSS value: the integer part is degrees, the first two decimals minutes,
    ''' the next two seconds. Example: 45.3015 gives 45 + 30/60 + 15/3600 = 45.50417 degrees, times
    ''' 200/180 = 50.56019 gon. A negative input is converted as positive and its sign restored at
    ''' the end.
    ''' </summary>
    Private Function DegToGrad(ByVal AngDeg As Double) As Double
        Dim Angdec, DegInt, MinInt, SecInt As Double
        Dim SiNeg As Boolean

        Angdec = AngDeg
        If Angdec < 0 Then
            SiNeg = True
            Angdec = Angdec * -1
        End If

        DegInt = Int(Angdec)
        MinInt = Int((Angdec - DegInt) * 100.0#)
        MinInt = MinInt / 60.0#
        SecInt = (Angdec - DegInt) * 100.0#
        Angdec = (SecInt - Int(SecInt)) * 100.0#
        ' Seconds are below 60: a value held just under a whole minute (45.3 as 45.29999...)
        ' gives 29' 99.99", so the minute is carried.
        If Angdec > 99.0# Then
            Angdec = Angdec - 100.0#
            MinInt = MinInt + 1.0# / 60.0#
        End If
        SecInt = Angdec / 3600.0#

        DegToGrad = (DegInt + MinInt + SecInt) * 200.0# / 180.0#
        If SiNeg Then
            DegToGrad = DegToGrad * -1
        End If

    End Function

    ''' <summary>
    ''' Parses a "DDD.MMSS" string into gon; strings under six characters return 0. Example:
    ''' "123.4530" gives 123 + 45/60 + 30/3600 = 123.75833 degrees, which is 137.50926 gon.
    ''' </summary>
    Private Function DEG_to_gon(ByVal ang As String) As Double
        Dim deg As Short
        Dim min, sec As Double

        If ang.Length < 6 Then
            DEG_to_gon = 0.0#
            Exit Function
        End If

        ang = ang.Replace(",", ".")
        ' "123.45" has no seconds digits: zeros are added so minutes and seconds can be read.
        ang = ang.PadRight(ang.IndexOf(".") + 5, "0"c)

        deg = Val(ang.Substring(0, ang.IndexOf(".")))
        min = Val(ang.Substring(ang.IndexOf(".") + 1, 2))
        min = min / 60.0#
        sec = Val(ang.Substring(ang.IndexOf(".") + 3, 2))
        sec = sec / 3600.0#
        DEG_to_gon = (deg + min + sec) * 200.0# / 180.0#
    End Function

    ''' <summary>
    ''' Reads a fixed-width "DDDMMSS" string with no separator; characters past the seventh are
    ''' ignored, and non-digits make Integer.Parse throw. Example: "0903000" gives 90.5 degrees,
    ''' times 10/9 = 100.5556 gon.
    ''' </summary>
    Public Function DEG_to_gon_South(ByVal sessagesimali As String) As Double

        If (sessagesimali.Length < 7) Then
            Return 0.0#
        End If

        Dim gradi As Integer = Integer.Parse(sessagesimali.Substring(0, 3))
        Dim minuti As Integer = Integer.Parse(sessagesimali.Substring(3, 2))
        Dim secondi As Integer = Integer.Parse(sessagesimali.Substring(5, 2))

        Return (gradi + (minuti / 60.0#) + (secondi / 3600.0#)) * (10.0# / 9.0#)

    End Function

    ''' <summary>
    ''' Changes commas to dots and then keeps only the first dot, dropping later ones, and writes
    ''' the result back through ByRef. Example: "12,345.6" becomes "12.3456".
    ''' </summary>
    Private Sub SistemaStringaPentax(ByRef StriMis As String)
        Dim MyChar As String = ""
        Dim StrTmp As String = ""
        Dim i As Short
        Dim SiPos As Boolean = False
        StriMis = StriMis.Replace(",", ".")

        For i = 0 To StriMis.Length - 1
            MyChar = StriMis.Substring(i, 1)
            If MyChar = "." Then
                If Not (SiPos) Then
                    StrTmp &= "."
                    SiPos = True
                End If
            Else
                StrTmp &= MyChar
            End If
        Next i

        StriMis = StrTmp
    End Sub
End Class
