' Opens a serial port with the settings chosen in the form's lists and streams a text file to an
' instrument, wrapping the lines in optional start and end byte sequences. PopolaForm fills the
' lists whose item texts TrasmettiSuCOM later tests and parses. CaricaImpostazioni restores the
' selections from ConfigLib.ConfigManager, and SalvaImpostazioni writes the same keys back. During
' a transfer the controls are disabled, and they are re-enabled on normal completion and on caught
' errors.
Imports System.IO
Imports System.IO.Ports
Imports System.Text

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Procedure e funzioni Private"



    ''' <summary>
    ''' Sends FileStrum in three phases once the port is open: the optional start sequence, then
    ''' each line of the file, then the optional end sequence. After each line it waits until the
    ''' output buffer is empty before reading the next one.
    ''' </summary>
    Private Sub TrasmettiSuCOM(ByVal FileStrum As String)
        Dim stringa As String
        Dim CodChr As Short
        Dim cont As Integer
        ' Cleared so that a stop request left over from an earlier run cannot end this one at
        ' once. It is only read inside the buffer-wait loop further down.
        Interrompi = False
        DisattivaControlli()
        ' The bar counts written lines, and its upper bound is nrf plus one.
        ProgBarOut.Maximum = nrf + 1
        ProgBarOut.Minimum = 0

        ' Setup failures such as a bad port name, a busy port or a rejected value are caught here.
        ' The port is then closed, the controls come back and nothing is sent.
        Try
            PortCOM.PortName = lst_porta.Text
            PortCOM.ReadBufferSize = 8192
            PortCOM.WriteBufferSize = 4096
            ' Infinite timeouts apply only during setup. The write timeout is tightened once the
            ' user has readied the instrument.
            PortCOM.WriteTimeout = -1
            PortCOM.ReadTimeout = -1
            PortCOM.DataBits = Convert.ToInt16(Val(lst_dati.Text))
            ' The cases match the texts PopolaForm puts in lst_stop. Any other text leaves
            ' StopBits at its previous value, and the same holds for Parity below.
            Select Case lst_stop.Text
                Case "1"
                    PortCOM.StopBits = StopBits.One
                Case "1.5"
                    PortCOM.StopBits = StopBits.OnePointFive
                Case "2"
                    PortCOM.StopBits = StopBits.Two
            End Select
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
            ' Val returns the leading number of the text, so "9600" gives 9600. Non-numeric text
            ' gives 0, which the BaudRate setter rejects, so control goes to the Catch.
            PortCOM.BaudRate = CInt(Convert.ToInt64(Val(lst_baud.Text)))
            ' The two check boxes map to the four Handshake modes: RTS alone gives hardware flow
            ' control and XON alone gives software flow control. Both together give the combined
            ' mode, and neither gives none.
            If op_rts.Checked = True And op_xon.Checked = False Then PortCOM.Handshake = Handshake.RequestToSend
            If op_rts.Checked = True And op_xon.Checked = True Then PortCOM.Handshake = Handshake.RequestToSendXOnXOff
            If op_rts.Checked = False And op_xon.Checked = False Then PortCOM.Handshake = Handshake.None
            If op_rts.Checked = False And op_xon.Checked = True Then PortCOM.Handshake = Handshake.XOnXOff
            PortCOM.Open()
            ' Discarding both buffers right after Open drops stale bytes, so the instrument
            ' receives only this transfer.
            PortCOM.DiscardInBuffer()
            PortCOM.DiscardOutBuffer()
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") + ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            PortCOM.Close()
            AttivaControlli()
            Exit Sub
        End Try
        ' DTR follows op_dtr and is applied only after the port has opened successfully.
        If op_dtr.Checked = True Then
            PortCOM.DtrEnable = True
        Else
            PortCOM.DtrEnable = False
        End If
        ' This modal prompt holds the run until the user confirms the instrument is receiving.
        ' Nothing is written before OK.
        MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impostare lo strumento in modalità ricezione e poi premere 'OK'", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Trasmetti coordinate", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' From here each Write may block for at most 10000 ms. A longer stall raises a
        ' TimeoutException, which the Catch below handles.
        PortCOM.WriteTimeout = 10000
        Try
            ' Encoding.Default reads the file in the system ANSI code page. Using disposes the
            ' reader on every exit, including the stop jump and an exception.
            Using rd As New StreamReader(FileStrum, Encoding.Default)
                ' Items have the form "label ; code ; code", and the literal "Nothing" means no
                ' start sequence. For "CR LF ; 13 ; 10", if estrai reports 3 fields, k runs from 2
                ' to 3 and reads StrEstr(1) and StrEstr(2), skipping the label slot. That builds
                ' Chr(13) & Chr(10), and Convert.ToInt16 accepts the surrounding spaces.
                stringa = ListStartFile.Text
                If stringa <> "Nothing" Then
                    Dim nInd As Short = estrai(";", stringa, 0)
                    stringa = ""
                    For k As Integer = 2 To nInd
                        CodChr = Convert.ToInt16(StrEstr(k - 1))
                        stringa = stringa & Chr(CodChr)
                    Next
                    ' Start sequence, data lines and end sequence all pass through
                    ' ProcessaStringaOut before being written.
                    ProcessaStringaOut(stringa)
                    PortCOM.Write(stringa)
                End If
                ' Legge riga per riga il file dei dati
                cont = 0
                ' ReadLine strips each line break, and this loop writes no separator of its own
                ' between records.
                Do Until rd.EndOfStream = True
                    stringa = rd.ReadLine()
                    ProcessaStringaOut(stringa)
                    PortCOM.Write(stringa)
                    cont += 1
                    ProgBarOut.Value = cont
                    LblOut.Text = stringa
' Busy-wait point. After each line the code keeps coming back here, pumping window messages with
' DoEvents, until BytesToWrite reaches zero. DoEvents also lets the form handle input while
' waiting, so Interrompi can change during the loop.
GestBuff:
                    Application.DoEvents()
                    ' Attesa fine trasmissione della parte in memoria buffer
                    If PortCOM.BytesToWrite <> 0 Then
                        ' A stop request is acted on only while bytes are still pending. If the
                        ' user answers No, Interrompi stays True and the question returns on the
                        ' next pass as long as bytes remain.
                        If Interrompi = True Then
                            If MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Interrompere la trasmissione dei dati?", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Trasmissione", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                Interrompi = False
                                ' Skips the remaining lines and the end sequence. Afterwards the
                                ' run finishes like a normal completion, closing the port and
                                ' showing the finished message.
                                GoTo FineTrasm
                            End If
                        End If
                        GoTo GestBuff
                    End If
                Loop ' Fine lettura file

                ' Parsed exactly like the start sequence but from ListEndFile, and sent only when
                ' the whole file went through.
                stringa = ListEndFile.Text
                If stringa <> "Nothing" Then
                    Dim nInd As Short = estrai(";", stringa, 0)
                    stringa = ""
                    For k As Integer = 2 To nInd
                        CodChr = Convert.ToInt16(StrEstr(k - 1))
                        stringa = stringa & Chr(CodChr)
                    Next
                    ProcessaStringaOut(stringa)
                    PortCOM.Write(stringa)
                End If
' The label sits inside the Using block, so the reader is still disposed after an interruption.
FineTrasm:
            End Using
        Catch ex As Exception
            ' Write timeouts, file errors and non-numeric sequence codes (a FormatException from
            ' Convert.ToInt16) all end here, with the port closed and the controls restored.
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore in trasmissione ", striLingua, "TabMsg") + ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            PortCOM.Close()
            AttivaControlli()
            Exit Sub
        End Try
        ' Reached both after a full transfer and after a confirmed interruption.
        PortCOM.Close()
        AttivaControlli()
        MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Trasmissione dati terminata", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Trasmissione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Colours the tab control for the theme stored under TemiGraf: "0" gives a dark border with
    ''' white text and "1" a light border with black text. Selected and hover colours are set for
    ''' every theme. Any other stored value leaves the remaining colours as they were.
    ''' </summary>
    Private Sub ImpostaInterfaccia()
        TabImport.SelectedTabBackColor = GetColorTheme(5)
        TabImport.HoverBorderColor = GetColorTheme(6)

        Select Case ConfigLib.ConfigManager.GetSetting("TemiGraf", "0")
            Case "0"
                TabImport.TabBackColor = GetColorTheme(7)
                TabImport.UnselectedTabBackColor = GetColorTheme(7)
                TabImport.BorderColor = Color.FromArgb(34, 35, 38)
                TabImport.SelectedFontColor = Color.White
                TabImport.UnselectedFontColor = Color.White
            Case "1"
                TabImport.TabBackColor = GetColorTheme(1)
                TabImport.UnselectedTabBackColor = GetColorTheme(1)
                TabImport.BorderColor = Color.FromArgb(220, 220, 220)
                TabImport.SelectedFontColor = Color.Black
                TabImport.UnselectedFontColor = Color.Black
        End Select
    End Sub

    ''' <summary>
    ''' Fills the choice lists. The parity letters and stop-bit texts here are exactly the strings
    ''' that TrasmettiSuCOM's Select Case statements test, so a change to one needs the same change
    ''' in the other.
    ''' </summary>
    Private Sub PopolaForm()

        Dim a As String
        ' Lists the ports the system reports at the moment of the call. A port connected later
        ' appears only after this method runs again.
        Dim ArGenerico As String() = SerialPort.GetPortNames()
        lst_porta.Items.Clear()
        For Each a In ArGenerico
            lst_porta.Items.Add(a)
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

        ' Each entry is a label followed by decimal character codes separated by ';'.
        ' TrasmettiSuCOM drops the label and sends the codes as characters, and "Nothing" at index
        ' 0 means send nothing. The same 39 entries are repeated below for ListEndFile and
        ' ListStartFile.
        ListEndRiga.Items.Clear()
        ListEndRiga.Items.Add("Nothing") ' 0
        ListEndRiga.Items.Add("NULL ; 000") ' 1
        ListEndRiga.Items.Add("STX  ; 002") ' 2
        ListEndRiga.Items.Add("ETX ; 003") ' 3
        ListEndRiga.Items.Add("EOT ; 004") ' 4
        ListEndRiga.Items.Add("ENQ ; 005") ' 5
        ListEndRiga.Items.Add("ACK ; 006") ' 6
        ListEndRiga.Items.Add("BELL ; 007") ' 7
        ListEndRiga.Items.Add("BCK ; 008") ' 8
        ListEndRiga.Items.Add("HT ; 009") ' 9
        ListEndRiga.Items.Add("LF ; 010") ' 10
        ListEndRiga.Items.Add("VT ; 011") ' 11
        ListEndRiga.Items.Add("FF ; 012") ' 12
        ListEndRiga.Items.Add("CR ; 013") ' 13
        ListEndRiga.Items.Add("SO ; 014") ' 14
        ListEndRiga.Items.Add("SI ; 015") ' 15
        ListEndRiga.Items.Add("DLE ; 016") ' 16
        ListEndRiga.Items.Add("DC1 ; 017") ' 17
        ListEndRiga.Items.Add("DC2 ; 018") ' 18
        ListEndRiga.Items.Add("DC3 ; 019") ' 19
        ListEndRiga.Items.Add("DC4 ; 020") ' 20
        ListEndRiga.Items.Add("NAC ; 021") ' 21
        ListEndRiga.Items.Add("SYN ; 022") ' 22
        ListEndRiga.Items.Add("FTB ; 023") ' 23
        ListEndRiga.Items.Add("CAN ; 024") ' 24
        ListEndRiga.Items.Add("EM ; 025") ' 25
        ListEndRiga.Items.Add("SUB ; 026") ' 26
        ListEndRiga.Items.Add("ESC ; 027") ' 27
        ListEndRiga.Items.Add("FS ; 028") ' 28
        ListEndRiga.Items.Add("GS ; 029") ' 29
        ListEndRiga.Items.Add("RS ; 030") ' 30
        ListEndRiga.Items.Add("US ; 031") ' 31
        ListEndRiga.Items.Add("DEL ; 127") ' 32
        ' Entries with several codes produce several characters. "END ; 69 ; 78 ; 68", for
        ' example, sends the three characters with codes 69, 78 and 68 in that order.
        ListEndRiga.Items.Add("CR LF ; 13 ; 10") ' 33
        ListEndRiga.Items.Add("< ; 60") ' 34
        ListEndRiga.Items.Add("> ; 62") ' 35
        ListEndRiga.Items.Add("BLANK ; 255") ' 36
        ListEndRiga.Items.Add("END ; 69 ; 78 ; 68") ' 37
        ListEndRiga.Items.Add("EOF ; 69 ; 79 ; 70") ' 38

        ListEndFile.Items.Clear()
        ListEndFile.Items.Add("Nothing") ' 0
        ListEndFile.Items.Add("NULL ; 000") ' 1
        ListEndFile.Items.Add("STX  ; 002") ' 2
        ListEndFile.Items.Add("ETX ; 003") ' 3
        ListEndFile.Items.Add("EOT ; 004") ' 4
        ListEndFile.Items.Add("ENQ ; 005") ' 5
        ListEndFile.Items.Add("ACK ; 006") ' 6
        ListEndFile.Items.Add("BELL ; 007") ' 7
        ListEndFile.Items.Add("BCK ; 008") ' 8
        ListEndFile.Items.Add("HT ; 009") ' 9
        ListEndFile.Items.Add("LF ; 010") ' 10
        ListEndFile.Items.Add("VT ; 011") ' 11
        ListEndFile.Items.Add("FF ; 012") ' 12
        ListEndFile.Items.Add("CR ; 013") ' 13
        ListEndFile.Items.Add("SO ; 014") ' 14
        ListEndFile.Items.Add("SI ; 015") ' 15
        ListEndFile.Items.Add("DLE ; 016") ' 16
        ListEndFile.Items.Add("DC1 ; 017") ' 17
        ListEndFile.Items.Add("DC2 ; 018") ' 18
        ListEndFile.Items.Add("DC3 ; 019") ' 19
        ListEndFile.Items.Add("DC4 ; 020") ' 20
        ListEndFile.Items.Add("NAC ; 021") ' 21
        ListEndFile.Items.Add("SYN ; 022") ' 22
        ListEndFile.Items.Add("FTB ; 023") ' 23
        ListEndFile.Items.Add("CAN ; 024") ' 24
        ListEndFile.Items.Add("EM ; 025") ' 25
        ListEndFile.Items.Add("SUB ; 026") ' 26
        ListEndFile.Items.Add("ESC ; 027") ' 27
        ListEndFile.Items.Add("FS ; 028") ' 28
        ListEndFile.Items.Add("GS ; 029") ' 29
        ListEndFile.Items.Add("RS ; 030") ' 30
        ListEndFile.Items.Add("US ; 031") ' 31
        ListEndFile.Items.Add("DEL ; 127") ' 32
        ListEndFile.Items.Add("CR LF ; 13 ; 10") ' 33
        ListEndFile.Items.Add("< ; 60") ' 34
        ListEndFile.Items.Add("> ; 62") ' 35
        ListEndFile.Items.Add("BLANK ; 255") ' 36
        ListEndFile.Items.Add("END ; 69 ; 78 ; 68") ' 37
        ListEndFile.Items.Add("EOF ; 69 ; 79 ; 70") ' 38

        ListStartFile.Items.Clear()
        ListStartFile.Items.Add("Nothing") ' 0
        ListStartFile.Items.Add("NULL ; 000") ' 1
        ListStartFile.Items.Add("STX  ; 002") ' 2
        ListStartFile.Items.Add("ETX ; 003") ' 3
        ListStartFile.Items.Add("EOT ; 004") ' 4
        ListStartFile.Items.Add("ENQ ; 005") ' 5
        ListStartFile.Items.Add("ACK ; 006") ' 6
        ListStartFile.Items.Add("BELL ; 007") ' 7
        ListStartFile.Items.Add("BCK ; 008") ' 8
        ListStartFile.Items.Add("HT ; 009") ' 9
        ListStartFile.Items.Add("LF ; 010") ' 10
        ListStartFile.Items.Add("VT ; 011") ' 11
        ListStartFile.Items.Add("FF ; 012") ' 12
        ListStartFile.Items.Add("CR ; 013") ' 13
        ListStartFile.Items.Add("SO ; 014") ' 14
        ListStartFile.Items.Add("SI ; 015") ' 15
        ListStartFile.Items.Add("DLE ; 016") ' 16
        ListStartFile.Items.Add("DC1 ; 017") ' 17
        ListStartFile.Items.Add("DC2 ; 018") ' 18
        ListStartFile.Items.Add("DC3 ; 019") ' 19
        ListStartFile.Items.Add("DC4 ; 020") ' 20
        ListStartFile.Items.Add("NAC ; 021") ' 21
        ListStartFile.Items.Add("SYN ; 022") ' 22
        ListStartFile.Items.Add("FTB ; 023") ' 23
        ListStartFile.Items.Add("CAN ; 024") ' 24
        ListStartFile.Items.Add("EM ; 025") ' 25
        ListStartFile.Items.Add("SUB ; 026") ' 26
        ListStartFile.Items.Add("ESC ; 027") ' 27
        ListStartFile.Items.Add("FS ; 028") ' 28
        ListStartFile.Items.Add("GS ; 029") ' 29
        ListStartFile.Items.Add("RS ; 030") ' 30
        ListStartFile.Items.Add("US ; 031") ' 31
        ListStartFile.Items.Add("DEL ; 127") ' 32
        ListStartFile.Items.Add("CR LF ; 13 ; 10") ' 33
        ListStartFile.Items.Add("< ; 60") ' 34
        ListStartFile.Items.Add("> ; 62") ' 35
        ListStartFile.Items.Add("BLANK ; 255") ' 36
        ListStartFile.Items.Add("END ; 69 ; 78 ; 68") ' 37
        ListStartFile.Items.Add("EOF ; 69 ; 79 ; 70") ' 38

        TxtNomeJob.Text = NomeLavoro

        ' Index 0 is the catch-all entry and is selected by default. CaricaImpostazioni later
        ' replaces it with the stored MarcaStrum index.
        ListMarche.Items.Add("Tutte")
        ListMarche.Items.Add("Alpha-Geo")
        ListMarche.Items.Add("Carlson")
        ListMarche.Items.Add("CHCNAV")
        ListMarche.Items.Add("e-Survey")
        ListMarche.Items.Add("Foif")
        ListMarche.Items.Add("Galileo")
        ListMarche.Items.Add("Geomax")
        ListMarche.Items.Add("GEC Software")
        ListMarche.Items.Add("Keytop")
        ListMarche.Items.Add("Kolida")
        ListMarche.Items.Add("Leica")
        ListMarche.Items.Add("Microsurvey")
        ListMarche.Items.Add("Navcom")
        ListMarche.Items.Add("Nikon")
        ListMarche.Items.Add("Pentax")
        ListMarche.Items.Add("Ruide")
        ListMarche.Items.Add("Sanding")
        ListMarche.Items.Add("Sokkia")
        ListMarche.Items.Add("South")
        ListMarche.Items.Add("Obsato")
        ListMarche.Items.Add("Tersus")
        ListMarche.Items.Add("Topcon")
        ListMarche.Items.Add("Trimble")
        ListMarche.Items.Add("Zeiss")

        ListMarche.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Restores the form from ConfigLib.ConfigManager using the keys SalvaImpostazioni writes. The
    ''' lists must already be filled, because several assignments below select by index.
    ''' </summary>
    Private Sub CaricaImpostazioni()

        lst_porta.Text = ConfigLib.ConfigManager.GetSetting("COM_Name", "COM1")
        lst_baud.Text = ConfigLib.ConfigManager.GetSetting("Baud", "9600")
        lst_dati.Text = ConfigLib.ConfigManager.GetSetting("DataBits", "8")
        lst_par.Text = ConfigLib.ConfigManager.GetSetting("Parity", "N")
        lst_stop.Text = ConfigLib.ConfigManager.GetSetting("StopBits", "1")
        TxtTimeOut.Text = ConfigLib.ConfigManager.GetSetting("COMTimeout", "30")
        ' CBool accepts the "True"/"False" text that SalvaImpostazioni produces with
        ' Boolean.ToString. Any other stored text throws InvalidCastException.
        op_xon.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpXon", "False"))
        op_rts.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpRTS", "False"))
        op_dtr.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpDTR", "False"))
        ' The stored number goes through CInt and then CShort, so a value above 32767 overflows.
        FormatoAttivo = CShort(CInt(ConfigLib.ConfigManager.GetSetting("FormatoAttivo", "1")))
        ListEndRiga.Text = ConfigLib.ConfigManager.GetSetting("EndRiga", "CR LF ; 013 ; 010")
        ListEndFile.Text = ConfigLib.ConfigManager.GetSetting("EndFile", "Nothing")
        ListStartFile.Text = ConfigLib.ConfigManager.GetSetting("StartFile", "Nothing")

        OpAgg1.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg1", "True"))
        OpAgg2.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg2", "False"))
        OpAgg3.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg3", "False"))
        OpAgg4.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg4", "False"))
        OpAgg5.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg5", "False"))
        OpAgg6.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg6", "False"))
        OpAgg7.Checked = CBool(ConfigLib.ConfigManager.GetSetting("OpAgg7", "False"))
        OPNoEndLine.Checked = CBool(ConfigLib.ConfigManager.GetSetting("NoFineRiga", "False"))

        ' SelectedIndex throws ArgumentOutOfRangeException when the stored index is outside the
        ' list, so both lists need enough items by this point. ListMarche is set before ListStrum.
        ListMarche.SelectedIndex = CInt(ConfigLib.ConfigManager.GetSetting("MarcaStrum", "0"))

        ListStrum.SelectedIndex = CInt(ConfigLib.ConfigManager.GetSetting("StrumIndex", "1"))

        ' Runs last because it relies on the FormatoAttivo value loaded above.
        SelezionaFormatoAttivo()

    End Sub

    ''' <summary>
    ''' Writes every key that CaricaImpostazioni reads into memory one by one, then persists them
    ''' with a single SaveFileSetting call at the end.
    ''' </summary>
    Private Sub SalvaImpostazioni()
        ConfigLib.ConfigManager.SetSettingOnMemory("COM_Name", lst_porta.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("Baud", lst_baud.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("DataBits", lst_dati.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("Parity", lst_par.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("StopBits", lst_stop.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("COMTimeout", TxtTimeOut.Text)
        ' Boolean.ToString yields "True" or "False", the form CBool expects on reload.
        ConfigLib.ConfigManager.SetSettingOnMemory("OpXon", op_xon.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpRTS", op_rts.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpDTR", op_dtr.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("FormatoAttivo", FormatoAttivo.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("EndRiga", ListEndRiga.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("EndFile", ListEndFile.Text)
        ConfigLib.ConfigManager.SetSettingOnMemory("StartFile", ListStartFile.Text)

        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg1", OpAgg1.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg2", OpAgg2.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg3", OpAgg3.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg4", OpAgg4.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg5", OpAgg5.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg6", OpAgg6.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("OpAgg7", OpAgg7.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("NoFineRiga", OPNoEndLine.Checked.ToString.Trim)

        ' Positions are saved rather than texts, so they restore correctly only while the lists
        ' keep the same order and length.
        ConfigLib.ConfigManager.SetSettingOnMemory("StrumIndex", ListStrum.SelectedIndex.ToString.Trim)

        ConfigLib.ConfigManager.SetSettingOnMemory("MarcaStrum", ListMarche.SelectedIndex.ToString.Trim)

        ConfigLib.ConfigManager.SaveFileSetting()
    End Sub

    ''' <summary>
    ''' Selects the ListFormat entry whose trimmed text equals
    ''' ElencoFormati(FormatoAttivo).NomeFormato. For example, with FormatoAttivo = 2, if that name
    ''' matches the fourth item, SelectedIndex becomes 3.
    ''' </summary>
    Private Sub SelezionaFormatoAttivo()
        Dim cont As Short
        ' An empty list resets FormatoAttivo to 0 and selects nothing.
        If ListFormat.Items.Count = 0 Then
            FormatoAttivo = 0
            Exit Sub
        End If
        For cont = 0 To CShort(ListFormat.Items.Count - 1)
            If ListFormat.Items(cont).ToString.Trim = ElencoFormati(FormatoAttivo).NomeFormato Then
                ListFormat.SelectedIndex = cont
                Exit Sub
            End If
        Next
        ' With no match the first entry is selected, while FormatoAttivo keeps its value.
        ListFormat.SelectedIndex = 0
    End Sub

#End Region

End Class
