' Builds a GNSS receiver profile from the choices made on this form and saves it as a .prf text
' file under ThpResDir\Controller\Profili. The constructor fills the fixed option lists.
' CaricaDati then lists the GPRS provider (.pro) and Ntrip server (.snt) files found on disk, so
' ThpResDir must be set before it is called. On confirm, CreaProfilo validates the input and
' builds the file path, and CreaFileProfilo picks a writer by the receiver name. Each writer
' writes a key|value header and, for three receivers, a "[start setup]" block of SET/GET command
' lines, copying network details from the provider and server files.
Imports System.IO
Public Class frm_prof
    ''' <summary>
    ''' Root resource folder. Every path here is built from it by plain concatenation, with
    ''' Controller\Ntrip, Controller\GPRSprov and Controller\Profili beneath it. It must be set
    ''' before CaricaDati or any save, or the folder checks fail and warnings are shown.
    ''' </summary>
    Public ThpResDir As String
    ''' <summary>
    ''' Set to True by BtnAnnulla and to False after a successful save. If the form is closed any
    ''' other way, it keeps whatever value it last had, which starts as False.
    ''' </summary>
    Public Property AnnullaProf As Boolean
    ''' <summary>
    ''' When True, clicking a text box opens the on-screen keyboard, and the form is moved to the
    ''' top of the screen on load.
    ''' </summary>
    Public Property TabletMode As Boolean

    Public Sub New()

        ' Chiamata necessaria per la finestra di progettazione.
        InitializeComponent()
        ' Only the fixed lists are filled here. The folder-based lists need ThpResDir, which a
        ' caller can only set after New returns, so they wait for CaricaDati.
        CaricaImpostazioni()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Call this after setting ThpResDir and before showing the form; each call rebuilds both file
    ''' lists.
    ''' </summary>
    Public Sub CaricaDati()
        CaricaServerGPRS()
        CaricaServerNtrip()
    End Sub

    Private Sub CaricaImpostazioni()

        ' The item texts are compared literally in CreaFileProfilo and in the writers, so any
        ' rename must be made in all those places too.
        ListGPS.Items.Add("Nessuno")
        ListGPS.Items.Add("Geomax Zenit 10/20")
        ListGPS.Items.Add("Obsato S8")
        ListGPS.Items.Add("Obsato S9")
        ListGPS.Items.Add("EMLID Reach RS")
        ListGPS.Items.Add("NMEA generico")
        ListGPS.SelectedIndex = 0

        ListModo.Items.Add("GPS Rover")
        ListModo.Items.Add("GPS Base")
        ListModo.SelectedIndex = 0

        ' Index 1 ("GPRS Interno") is tested by index in CreaProfilo and by text in the writers
        ' and in ListRTK_TextChanged.
        ListRTK.Items.Add("Nessuna")
        ListRTK.Items.Add("GPRS Interno")
        ListRTK.SelectedIndex = 0

        ListFreqAgg.Items.Add("5 volte al secondo")
        ListFreqAgg.Items.Add("1 volta al secondo")
        ListFreqAgg.SelectedIndex = 0

        ' The chosen network type is only stored in the header as tiporete; none of the shown
        ' writers turns it into a command.
        ListTipoRete.Items.Add("Nearest")
        ListTipoRete.Items.Add("i-MAX")
        ListTipoRete.Items.Add("MAX")
        ListTipoRete.Items.Add("VRS")
        ListTipoRete.Items.Add("FKP")
        ListTipoRete.SelectedIndex = 0

    End Sub

    Private Sub CaricaServerNtrip()
        ' If the folder is missing, a warning is shown and the current list items are left
        ' untouched.
        If Not Directory.Exists(ThpResDir & "\Controller\Ntrip") Then
            MessageBox.Show("Percorso server Ntrip non trovato, ripetere l'installazione del programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim baseDIR As New IO.DirectoryInfo(ThpResDir & "\Controller\Ntrip")
        ' Items keep their .snt extension, because the name is reused unchanged to open the server
        ' file and to derive the .mou file name.
        Dim FileInDir() As FileInfo = baseDIR.GetFiles("*.snt")
        Dim IndexF As Short
        ' The list is cleared first so that calling CaricaDati again does not add duplicate
        ' entries.
        ListNtrip.Items.Clear()
        For Each FileInDir1 As FileInfo In FileInDir
            IndexF = IndexF + 1
            ListNtrip.Items.Add(FileInDir1.Name)
        Next
    End Sub

    Private Sub CaricaServerGPRS()
        If Not Directory.Exists(ThpResDir & "\Controller\GPRSprov") Then
            MessageBox.Show("Percorso providers GPRS non trovato, ripetere l'installazione del programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim baseDIR As New IO.DirectoryInfo(ThpResDir & "\Controller\GPRSprov")
        ' Same pattern as CaricaServerNtrip, but for .pro provider files. The provider file name
        ' is later opened directly under GPRSprov.
        Dim FileInDir() As FileInfo = baseDIR.GetFiles("*.pro")
        Dim IndexF As Short
        ListProvider.Items.Clear()
        For Each FileInDir1 As FileInfo In FileInDir
            IndexF = IndexF + 1
            ListProvider.Items.Add(FileInDir1.Name)
        Next
    End Sub

    Private Sub SelezionaMountPoint()
        ' A .mou file can only be located once a server is chosen, because its name comes from the
        ' server entry.
        If ListNtrip.SelectedIndex = -1 Then
            MessageBox.Show("Selezionare un server Ntrip dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Example: selecting "srv.snt" gives ThpResDir\Controller\Ntrip\srv.mou. Replace changes
        ' every ".snt" in the name, not just the extension.
        Dim FileMou As String = ThpResDir & "\Controller\Ntrip\" & ListNtrip.Text.Replace(".snt", ".mou")
        If Not File.Exists(FileMou) Then
            MessageBox.Show("Lista dei mountpoints non presente (non scaricata)", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The dialog gets the list path and the server label before it is shown modally. Its
        ' MountPoint and DiffType are read after it closes.
        Dim FormMou As New frm_selmou
        FormMou.FileMou = FileMou
        FormMou.LblServer.Text = "Server Ntrip = " & ListNtrip.Text
        FormMou.ShowDialog()
        ' An empty MountPoint keeps the earlier labels, so cancelling the choice does not erase a
        ' previous selection.
        If FormMou.MountPoint <> "" Then
            LblMount.Text = FormMou.MountPoint
            LblFormato.Text = FormMou.DiffType
        End If
        ' The dialog is disposed only after its results have been copied into LblMount and
        ' LblFormato.
        FormMou.Dispose()
    End Sub

    ''' <summary>
    ''' modo 0 saves a new profile and refuses an existing name. modo 1 overwrites the file of the
    ''' same name. Any other value returns False without writing. Checks run in order, and the first
    ''' failure shows a message and returns False, which keeps the form open.
    ''' </summary>
    Private Function CreaProfilo(ByVal modo As Short) As Boolean
        If Not Directory.Exists(ThpResDir & "\Controller\Profili") Then
            MessageBox.Show("Percorso profili non trovato, ripetere l'installazione del programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The name is trimmed here and again when the path is built, so " A " and "A" map to the
        ' same file.
        If TxtProfilo.Text.Trim = "" Then
            MessageBox.Show("Inserire un nome per il profilo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Only emptiness is checked; the text goes into the profile and the elevation commands as
        ' typed.
        If TxtHMinSat.Text.Trim = "" Then
            MessageBox.Show("Inserire l'altezza minima dei satelliti in gradi sessagesimali", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Provider, server and mountpoint are required only with internal GPRS, since those are
        ' the only paths that open the provider and server files.
        If ListRTK.SelectedIndex = 1 Then
            If ListProvider.SelectedIndex = -1 Then
                MessageBox.Show("Selezionare un provider GPRS", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If ListNtrip.SelectedIndex = -1 Then
                MessageBox.Show("Selezionare un server Ntrip", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' This compares against the label's placeholder text, so the literal must match the
            ' text LblMount starts with.
            If LblMount.Text = "(Seleziona mountpoint)" Then
                MessageBox.Show("Selezionare un mountpoint", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        ' Example: name "Campo1" becomes ThpResDir\Controller\Profili\Campo1.prf.
        Dim NomeProf As String = TxtProfilo.Text.Trim & ".prf"

        NomeProf = ThpResDir & "\Controller\Profili\" & NomeProf

        If modo = 0 Then
            If File.Exists(NomeProf) Then
                MessageBox.Show("Profilo già esistente, cambiare nome!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Else
                Return CreaFileProfilo(NomeProf)
            End If
        ElseIf modo = 1 Then
            Return CreaFileProfilo(NomeProf)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Dispatches on the exact list text. "Nessuno" is rejected with False. Every other listed
    ''' receiver gets its writer and True, and exceptions thrown by a writer reach the caller
    ''' unhandled.
    ''' </summary>
    Private Function CreaFileProfilo(ByVal NomeProf As String) As Boolean
        Select Case ListGPS.Text
            Case "Nessuno"
                MessageBox.Show("Selezionare un ricevitore GPS", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Case "Geomax Zenit 10/20"
                CreaProfiloGeomaxZenit20(NomeProf)
            Case "Obsato S8"
                CreaProfiloObsatoS8(NomeProf)
            Case "Obsato S9"
                CreaProfiloObsatoS9(NomeProf)
            Case "EMLID Reach RS"
                CreaProfiloEMLID_Reach(NomeProf)
            Case "NMEA generico"
                CreaProfiloNMEA_Generico(NomeProf)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Writes the header lines, then the start-up command block. With internal GPRS, it adds the
    ''' APN, Ntrip caster and mountpoint commands and ends with an RTK reset.
    ''' </summary>
    Private Sub CreaProfiloGeomaxZenit20(ByVal NomeProf As String)
        Dim LineIn, TypeDif As String

        ' Append is False, so an existing file with this name is replaced. Encoding.Default writes
        ' with the system's ANSI code page.
        Using sw As StreamWriter = New StreamWriter(NomeProf, False, System.Text.Encoding.Default)
            ' The first line is the receiver name, followed by key|value pairs that can be split
            ' at the first "|".
            sw.WriteLine("Geomax Zenit 10/20")
            sw.WriteLine("gps|" & ListGPS.Text)
            sw.WriteLine("modo|" & ListModo.Text)
            sw.WriteLine("rtk|" & ListRTK.Text)
            sw.WriteLine("provider|" & ListProvider.Text)
            sw.WriteLine("ntrip|" & ListNtrip.Text)
            sw.WriteLine("mountpoint|" & LblMount.Text)
            sw.WriteLine("formato|" & LblFormato.Text)
            sw.WriteLine("tiporete|" & ListTipoRete.Text)
            sw.WriteLine("freqagg|" & ListFreqAgg.Text)
            sw.WriteLine("hminsat|" & TxtHMinSat.Text)
            sw.WriteLine("glonass|" & OpGlonass.Checked.ToString)
            ' restart|False here, while the S9 writer writes restart|True.
            sw.WriteLine("restart|False")

            '<start setup>
            sw.WriteLine("[start setup]")
            sw.WriteLine("GET,DEVICE.INFO.SERIAL")
            sw.WriteLine("GET,DEVICE.INFO.FIRMWARE_VER")
            sw.WriteLine("SET,DEVICE.CUR_LANGUAGE,ENGLISH")
            sw.WriteLine("SET,DEVICE.STOPBASE")
            sw.WriteLine("SET,GPS.BASE.AUTO_BASE,NO")
            sw.WriteLine("SET,NETWORK.AUTO_CONNECT,NO")
            sw.WriteLine("SET,DEVICE.CUR_DATALINK,NO_DATALINK")
            sw.WriteLine("SET,DEVICE.RECORD.PDOP_THRESHOLD,99.0")
            sw.WriteLine("SET,GPS.RTKTIMEOUT,60")
            sw.WriteLine("SET,NETWORK.UPLOADGGA, 0")
            sw.WriteLine("SET,NETWORK.RESET")
            ' The elevation mask is trimmed here, but the hminsat header line keeps the untrimmed
            ' text.
            sw.WriteLine("SET,GPS.ELE_MASK," & TxtHMinSat.Text.Trim)
            sw.WriteLine("SET,DEVICE.RECORD.CUTANGLE," & TxtHMinSat.Text.Trim)
            If OpGlonass.Checked Then
                sw.WriteLine("SET,GPS.GLONASS,ENABLE")
            Else
                sw.WriteLine("SET,GPS.GLONASS,DISABLE")
            End If
            ' The Beidou choice appears only as this command; the header records only glonass.
            If OpBeidou.Checked Then
                sw.WriteLine("SET,GPS.BEIDOU,ENABLE")
            Else
                sw.WriteLine("SET,GPS.BEIDOU,DISABLE")
            End If
            sw.WriteLine("SET,GPS.SBAS,DISABLE")
            sw.WriteLine("SET,DEVICE.ANT_HEIGHT,0")
            sw.WriteLine("SET,DEVICE.RTK.RECORD_RAW,NO")

            ' Base mode also sets the base PDOP threshold before switching the system mode.
            If ListModo.Text = "GPS Rover" Then
                sw.WriteLine("SET,DEVICE.SYS_MODE,ROVER")
            Else
                sw.WriteLine("SET,GPS.BASE.PDOP_THRESHOLD,99.0")
                sw.WriteLine("SET,DEVICE.SYS_MODE,BASE")
            End If

            ' The early RTK reset is sent only for a rover; base mode skips it.
            If ListModo.Text = "GPS Rover" Then
                sw.WriteLine("SET,GPS.RTKRESET")
            End If

            '<GPRS Interno>
            If ListRTK.Text = "GPRS Interno" Then
                TypeDif = LblFormato.Text
                ' Cuts the format at its last dot. For example, "A.B.C" becomes "A.B", and a
                ' format without a dot is left unchanged.
                If TypeDif.IndexOf(".") >= 0 Then TypeDif = TypeDif.Substring(0, TypeDif.LastIndexOf("."))
                sw.WriteLine("SET,GPS.BASE.DIFF_TYPE," & TypeDif)
                Using srProv As System.IO.StreamReader = New System.IO.StreamReader(ThpResDir & "\Controller\GPRSprov\" & ListProvider.Text, System.Text.Encoding.Default)
                    LineIn = srProv.ReadLine()
                    sw.WriteLine("SET,NETWORK.APN," & srProv.ReadLine)
                    sw.WriteLine("SET,NETWORK.APNUSER," & srProv.ReadLine)
                    sw.WriteLine("SET,NETWORK.APNPASS," & srProv.ReadLine)
                    srProv.Close()
                End Using
                sw.WriteLine("SET,NETWORK.MODE,NTRIP")
                sw.WriteLine("SET,NETWORK.ATTNET,ENABLE")
                sw.WriteLine("SET,NETWORK.RESET")
                ' For a rover, the network is made its data link before the caster settings
                ' follow.
                If ListModo.Text = "GPS Rover" Then
                    sw.WriteLine("SET,DEVICE.CUR_DATALINK,NETWORK")
                    sw.WriteLine("GET,NETWORK.STATUS")
                End If
                'segue <Server Ntrip>
                Using srNtrip As System.IO.StreamReader = New System.IO.StreamReader(ThpResDir & "\Controller\Ntrip\" & ListNtrip.Text, System.Text.Encoding.Default)
                    LineIn = srNtrip.ReadLine()
                    sw.WriteLine("SET,NETWORK.ADDR," & srNtrip.ReadLine)
                    sw.WriteLine("SET,NETWORK.PORT," & srNtrip.ReadLine)
                    If ListModo.Text = "GPS Rover" Then
                        sw.WriteLine("SET,NETWORK.AUTO_CONNECT,YES")
                    Else
                        sw.WriteLine("SET,NETWORK.AUTO_CONNECT,NO")
                    End If
                    sw.WriteLine("SET,NETWORK.MOUNTPOINT," & LblMount.Text)
                    LineIn = srNtrip.ReadLine()
                    ' User and password are joined with "|". For example, lines "u1" and "p1"
                    ' produce MOUNTPOINTUSERPASS,u1|p1.
                    sw.WriteLine("SET,NETWORK.MOUNTPOINTUSERPASS," & LineIn & "|" & srNtrip.ReadLine)
                    srNtrip.Close()
                End Using
                'end <Server Ntrip>
                sw.WriteLine("SET,NETWORK.UPLOADGGA,5")
                ' The rover reconnects and then re-sends the correction format and mode once the
                ' caster is configured.
                If ListModo.Text = "GPS Rover" Then
                    sw.WriteLine("GET,NETWORK.STATUS")
                    sw.WriteLine("SET,NETWORK.RECONNECT")
                    sw.WriteLine("SET,GPS.BASE.DIFF_TYPE," & TypeDif)
                    sw.WriteLine("SET,DEVICE.SYS_MODE,ROVER")
                Else
                    sw.WriteLine("SET,DEVICE.SYS_MODE,BASE")
                End If

                ' With GPRS, an RTK reset is written in both modes; a rover therefore gets a
                ' second reset after the one above.
                sw.WriteLine("SET,GPS.RTKRESET")

            End If

        End Using

        ' The success message shows after the Using block has closed and flushed the file.
        MessageBox.Show("Profilo creato con successo", "Nuovo profilo", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Same structure as the first writer, but with restart|True. It writes no RTK timeout, no
    ''' Beidou command and no RTK reset, and it passes the format text without cutting it.
    ''' </summary>
    Private Sub CreaProfiloObsatoS9(ByVal NomeProf As String)
        Dim LineIn As String

        Using sw As StreamWriter = New StreamWriter(NomeProf, False, System.Text.Encoding.Default)
            sw.WriteLine("Obsato S9")
            sw.WriteLine("gps|" & ListGPS.Text)
            sw.WriteLine("modo|" & ListModo.Text)
            sw.WriteLine("rtk|" & ListRTK.Text)
            sw.WriteLine("provider|" & ListProvider.Text)
            sw.WriteLine("ntrip|" & ListNtrip.Text)
            sw.WriteLine("mountpoint|" & LblMount.Text)
            sw.WriteLine("formato|" & LblFormato.Text)
            sw.WriteLine("tiporete|" & ListTipoRete.Text)
            sw.WriteLine("freqagg|" & ListFreqAgg.Text)
            sw.WriteLine("hminsat|" & TxtHMinSat.Text)
            sw.WriteLine("glonass|" & OpGlonass.Checked.ToString)
            sw.WriteLine("restart|True")

            '<start setup>
            sw.WriteLine("[start setup]")
            sw.WriteLine("GET,DEVICE.INFO.SERIAL")
            sw.WriteLine("GET,DEVICE.INFO.FIRMWARE_VER")
            sw.WriteLine("SET,DEVICE.CUR_LANGUAGE,ENGLISH")
            sw.WriteLine("SET,DEVICE.STOPBASE")
            sw.WriteLine("SET,GPS.BASE.AUTO_BASE,NO")
            sw.WriteLine("SET,NETWORK.AUTO_CONNECT,NO")
            sw.WriteLine("SET,DEVICE.CUR_DATALINK,NO_DATALINK")
            sw.WriteLine("SET,DEVICE.RECORD.PDOP_THRESHOLD,99.0")
            sw.WriteLine("SET,NETWORK.UPLOADGGA, 0")
            sw.WriteLine("SET,NETWORK.RESET")
            sw.WriteLine("SET,GPS.ELE_MASK," & TxtHMinSat.Text.Trim)
            sw.WriteLine("SET,DEVICE.RECORD.CUTANGLE," & TxtHMinSat.Text.Trim)

            If OpGlonass.Checked Then
                sw.WriteLine("SET,GPS.GLONASS,ENABLE")
            Else
                sw.WriteLine("SET,GPS.GLONASS,DISABLE")
            End If

            sw.WriteLine("SET,GPS.SBAS,DISABLE")
            sw.WriteLine("SET,DEVICE.ANT_HEIGHT,0")
            sw.WriteLine("SET,DEVICE.RTK.RECORD_RAW,NO")
            If ListModo.Text = "GPS Rover" Then
                sw.WriteLine("SET,DEVICE.SYS_MODE,ROVER")
            Else
                sw.WriteLine("SET,GPS.BASE.PDOP_THRESHOLD,99.0")
                sw.WriteLine("SET,DEVICE.SYS_MODE,BASE")
            End If

            '<GPRS Interno>
            If ListRTK.Text = "GPRS Interno" Then
                ' The full label text is used as the correction type; unlike the first writer, it
                ' is not cut at the last dot.
                sw.WriteLine("SET,GPS.BASE.DIFF_TYPE," & LblFormato.Text)
                Using srProv As System.IO.StreamReader = New System.IO.StreamReader(ThpResDir & "\Controller\GPRSprov\" & ListProvider.Text, System.Text.Encoding.Default)
                    LineIn = srProv.ReadLine()
                    sw.WriteLine("SET,NETWORK.APN," & srProv.ReadLine)
                    sw.WriteLine("SET,NETWORK.APNUSER," & srProv.ReadLine)
                    sw.WriteLine("SET,NETWORK.APNPASS," & srProv.ReadLine)
                    srProv.Close()
                End Using
                sw.WriteLine("SET,NETWORK.MODE,NTRIP")
                sw.WriteLine("SET,NETWORK.ATTNET,ENABLE")
                sw.WriteLine("SET,NETWORK.RESET")
                If ListModo.Text = "GPS Rover" Then
                    sw.WriteLine("SET,DEVICE.CUR_DATALINK,NETWORK")
                    sw.WriteLine("GET,NETWORK.STATUS")
                End If
                'segue <Server Ntrip>
                Using srNtrip As System.IO.StreamReader = New System.IO.StreamReader(ThpResDir & "\Controller\Ntrip\" & ListNtrip.Text, System.Text.Encoding.Default)
                    LineIn = srNtrip.ReadLine()
                    sw.WriteLine("SET,NETWORK.ADDR," & srNtrip.ReadLine)
                    sw.WriteLine("SET,NETWORK.PORT," & srNtrip.ReadLine)
                    If ListModo.Text = "GPS Rover" Then
                        sw.WriteLine("SET,NETWORK.AUTO_CONNECT,YES")
                    Else
                        sw.WriteLine("SET,NETWORK.AUTO_CONNECT,NO")
                    End If
                    sw.WriteLine("SET,NETWORK.MOUNTPOINT," & LblMount.Text)
                    LineIn = srNtrip.ReadLine()
                    sw.WriteLine("SET,NETWORK.MOUNTPOINTUSERPASS," & LineIn & "|" & srNtrip.ReadLine)
                    srNtrip.Close()
                End Using
                'end <Server Ntrip>
                sw.WriteLine("SET,NETWORK.UPLOADGGA,5")
                If ListModo.Text = "GPS Rover" Then
                    sw.WriteLine("GET,NETWORK.STATUS")
                    sw.WriteLine("SET,NETWORK.RECONNECT")
                    sw.WriteLine("SET,GPS.BASE.DIFF_TYPE," & LblFormato.Text)
                    sw.WriteLine("SET,DEVICE.SYS_MODE,ROVER")
                Else
                    sw.WriteLine("SET,DEVICE.SYS_MODE,BASE")
                End If
            End If
        End Using

        MessageBox.Show("Profilo creato con successo", "Nuovo profilo", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Same command sequence as the first writer, including the RTK timeout, Beidou and both RTK
    ''' resets, except that the correction type is the full LblFormato text.
    ''' </summary>
    Private Sub CreaProfiloObsatoS8(ByVal NomeProf As String)
        Dim LineIn As String

        Using sw As StreamWriter = New StreamWriter(NomeProf, False, System.Text.Encoding.Default)
            sw.WriteLine("Obsato S8")
            sw.WriteLine("gps|" & ListGPS.Text)
            sw.WriteLine("modo|" & ListModo.Text)
            sw.WriteLine("rtk|" & ListRTK.Text)
            sw.WriteLine("provider|" & ListProvider.Text)
            sw.WriteLine("ntrip|" & ListNtrip.Text)
            sw.WriteLine("mountpoint|" & LblMount.Text)
            sw.WriteLine("formato|" & LblFormato.Text)
            sw.WriteLine("tiporete|" & ListTipoRete.Text)
            sw.WriteLine("freqagg|" & ListFreqAgg.Text)
            sw.WriteLine("hminsat|" & TxtHMinSat.Text)
            sw.WriteLine("glonass|" & OpGlonass.Checked.ToString)
            sw.WriteLine("restart|False")

            '<start setup>
            sw.WriteLine("[start setup]")
            sw.WriteLine("GET,DEVICE.INFO.SERIAL")
            sw.WriteLine("GET,DEVICE.INFO.FIRMWARE_VER")
            sw.WriteLine("SET,DEVICE.CUR_LANGUAGE,ENGLISH")
            sw.WriteLine("SET,DEVICE.STOPBASE")
            sw.WriteLine("SET,GPS.BASE.AUTO_BASE,NO")
            sw.WriteLine("SET,NETWORK.AUTO_CONNECT,NO")
            sw.WriteLine("SET,DEVICE.CUR_DATALINK,NO_DATALINK")
            sw.WriteLine("SET,DEVICE.RECORD.PDOP_THRESHOLD,99.0")
            sw.WriteLine("SET,GPS.RTKTIMEOUT,60")
            sw.WriteLine("SET,NETWORK.UPLOADGGA, 0")
            sw.WriteLine("SET,NETWORK.RESET")
            sw.WriteLine("SET,GPS.ELE_MASK," & TxtHMinSat.Text.Trim)
            sw.WriteLine("SET,DEVICE.RECORD.CUTANGLE," & TxtHMinSat.Text.Trim)
            If OpGlonass.Checked Then
                sw.WriteLine("SET,GPS.GLONASS,ENABLE")
            Else
                sw.WriteLine("SET,GPS.GLONASS,DISABLE")
            End If
            If OpBeidou.Checked Then
                sw.WriteLine("SET,GPS.BEIDOU,ENABLE")
            Else
                sw.WriteLine("SET,GPS.BEIDOU,DISABLE")
            End If
            sw.WriteLine("SET,GPS.SBAS,DISABLE")
            sw.WriteLine("SET,DEVICE.ANT_HEIGHT,0")
            sw.WriteLine("SET,DEVICE.RTK.RECORD_RAW,NO")

            If ListModo.Text = "GPS Rover" Then
                sw.WriteLine("SET,DEVICE.SYS_MODE,ROVER")
            Else
                sw.WriteLine("SET,GPS.BASE.PDOP_THRESHOLD,99.0")
                sw.WriteLine("SET,DEVICE.SYS_MODE,BASE")
            End If

            If ListModo.Text = "GPS Rover" Then
                sw.WriteLine("SET,GPS.RTKRESET")
            End If

            '<GPRS Interno>
            If ListRTK.Text = "GPRS Interno" Then
                sw.WriteLine("SET,GPS.BASE.DIFF_TYPE," & LblFormato.Text)
                Using srProv As System.IO.StreamReader = New System.IO.StreamReader(ThpResDir & "\Controller\GPRSprov\" & ListProvider.Text, System.Text.Encoding.Default)
                    LineIn = srProv.ReadLine()
                    sw.WriteLine("SET,NETWORK.APN," & srProv.ReadLine)
                    sw.WriteLine("SET,NETWORK.APNUSER," & srProv.ReadLine)
                    sw.WriteLine("SET,NETWORK.APNPASS," & srProv.ReadLine)
                    srProv.Close()
                End Using
                sw.WriteLine("SET,NETWORK.MODE,NTRIP")
                sw.WriteLine("SET,NETWORK.ATTNET,ENABLE")
                sw.WriteLine("SET,NETWORK.RESET")
                If ListModo.Text = "GPS Rover" Then
                    sw.WriteLine("SET,DEVICE.CUR_DATALINK,NETWORK")
                    sw.WriteLine("GET,NETWORK.STATUS")
                End If
                'segue <Server Ntrip>
                Using srNtrip As System.IO.StreamReader = New System.IO.StreamReader(ThpResDir & "\Controller\Ntrip\" & ListNtrip.Text, System.Text.Encoding.Default)
                    LineIn = srNtrip.ReadLine()
                    sw.WriteLine("SET,NETWORK.ADDR," & srNtrip.ReadLine)
                    sw.WriteLine("SET,NETWORK.PORT," & srNtrip.ReadLine)
                    If ListModo.Text = "GPS Rover" Then
                        sw.WriteLine("SET,NETWORK.AUTO_CONNECT,YES")
                    Else
                        sw.WriteLine("SET,NETWORK.AUTO_CONNECT,NO")
                    End If
                    sw.WriteLine("SET,NETWORK.MOUNTPOINT," & LblMount.Text)
                    LineIn = srNtrip.ReadLine()
                    sw.WriteLine("SET,NETWORK.MOUNTPOINTUSERPASS," & LineIn & "|" & srNtrip.ReadLine)
                    srNtrip.Close()
                End Using
                'end <Server Ntrip>
                sw.WriteLine("SET,NETWORK.UPLOADGGA,5")
                If ListModo.Text = "GPS Rover" Then
                    sw.WriteLine("GET,NETWORK.STATUS")
                    sw.WriteLine("SET,NETWORK.RECONNECT")
                    sw.WriteLine("SET,GPS.BASE.DIFF_TYPE," & LblFormato.Text)
                    sw.WriteLine("SET,DEVICE.SYS_MODE,ROVER")
                Else
                    sw.WriteLine("SET,DEVICE.SYS_MODE,BASE")
                End If

                sw.WriteLine("SET,GPS.RTKRESET")

            End If

        End Using

        MessageBox.Show("Profilo creato con successo", "Nuovo profilo", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Writes only the key|value header: no restart line and no command block. The network values
    ''' are still recorded as they stand on the form.
    ''' </summary>
    Private Sub CreaProfiloNMEA_Generico(ByVal NomeProf As String)
        Using sw As StreamWriter = New StreamWriter(NomeProf, False, System.Text.Encoding.Default)
            sw.WriteLine("NMEA generico")
            sw.WriteLine("gps|" & ListGPS.Text)
            sw.WriteLine("modo|" & ListModo.Text)
            sw.WriteLine("rtk|" & ListRTK.Text)
            sw.WriteLine("provider|" & ListProvider.Text)
            sw.WriteLine("ntrip|" & ListNtrip.Text)
            sw.WriteLine("mountpoint|" & LblMount.Text)
            sw.WriteLine("formato|" & LblFormato.Text)
            sw.WriteLine("tiporete|" & ListTipoRete.Text)
            sw.WriteLine("freqagg|" & ListFreqAgg.Text)
            sw.WriteLine("hminsat|" & TxtHMinSat.Text)
            sw.WriteLine("glonass|" & OpGlonass.Checked.ToString)
        End Using
        MessageBox.Show("Profilo creato con successo", "Nuovo profilo", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Like the generic NMEA writer, this writes only the header lines.
    ''' </summary>
    Private Sub CreaProfiloEMLID_Reach(ByVal NomeProf As String)
        Using sw As StreamWriter = New StreamWriter(NomeProf, False, System.Text.Encoding.Default)
            sw.WriteLine("EMLID Reach RS")
            sw.WriteLine("gps|" & ListGPS.Text)
            sw.WriteLine("modo|" & ListModo.Text)
            sw.WriteLine("rtk|" & ListRTK.Text)
            sw.WriteLine("provider|" & ListProvider.Text)
            sw.WriteLine("ntrip|" & ListNtrip.Text)
            sw.WriteLine("mountpoint|" & LblMount.Text)
            sw.WriteLine("formato|" & LblFormato.Text)
            sw.WriteLine("tiporete|" & ListTipoRete.Text)
            sw.WriteLine("freqagg|" & ListFreqAgg.Text)
            sw.WriteLine("hminsat|" & TxtHMinSat.Text)
            sw.WriteLine("glonass|" & OpGlonass.Checked.ToString)
        End Using
        MessageBox.Show("Profilo creato con successo", "Nuovo profilo", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


    ''' <summary>
    ''' Any running keyboard process is ended first, then a new one is started, so each click opens
    ''' a fresh instance. Errors from either step end in the message below.
    ''' </summary>
    Private Sub MostraTastiera()
        Try
            killOnScreenKeyboard()
            ' Disposing the Process object only releases the handle; the keyboard keeps running.
            Using tastiera As Process = Process.Start("TabTip.exe")
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub killOnScreenKeyboard()
        ' If TabTip exits before Kill, Kill throws and the Catch in MostraTastiera reports it.
        Dim tabTips As Process() = Process.GetProcessesByName("TabTip")
        ' Only the first matching process is killed, but every returned Process object is
        ' disposed.
        If tabTips.Count > 0 Then tabTips.First.Kill()
        For Each p As Process In tabTips : p.Dispose() : Next
    End Sub

    ''' <summary>
    ''' Sizes the window so that the client area ends 6 pixels past the right and bottom edges of
    ''' BtnModifProf. Example: border width 16, button left 500 and width 100 give a window width of
    ''' 622.
    ''' </summary>
    Private Sub frm_prof_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim BorderWidth As Int16 = Me.Width - Me.ClientRectangle.Width
        ' The difference includes the title bar and the bottom border, so the client area gets the
        ' full button height plus 6.
        Dim TitlebarHeight As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnModifProf.Left + BtnModifProf.Width + BorderWidth + 6
        Me.Height = BtnModifProf.Top + BtnModifProf.Height + TitlebarHeight + 6
        If TabletMode = True Then Me.Top = 0
    End Sub

    Private Sub BtnSelMount_Click(sender As Object, e As EventArgs) Handles BtnSelMount.Click
        SelezionaMountPoint()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        ' Closing a modal dialog does not dispose it, so AnnullaProf can still be read after the
        ' dialog returns.
        AnnullaProf = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' A new profile is saved with modo 0; the form closes only if CreaProfilo returns True.
    ''' </summary>
    Private Sub BtnConf_Click(sender As Object, e As EventArgs) Handles BtnConf.Click
        If CreaProfilo(0) = False Then Exit Sub
        AnnullaProf = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves with modo 1, which overwrites a profile of the same name.
    ''' </summary>
    Private Sub BtnModifProf_Click(sender As Object, e As EventArgs) Handles BtnModifProf.Click
        If CreaProfilo(1) = False Then Exit Sub
        AnnullaProf = False
        Me.Close()
    End Sub

    Private Sub ListRTK_TextChanged(sender As Object, e As EventArgs) Handles ListRTK.TextChanged
        ' The network controls are only usable when a correction link is chosen. This matches
        ' CreaProfilo, which checks them only with GPRS.
        If ListRTK.Text = "Nessuna" Then
            ListProvider.Enabled = False
            ListNtrip.Enabled = False
            BtnSelMount.Enabled = False
            ListTipoRete.Enabled = False
        Else
            ListProvider.Enabled = True
            ListNtrip.Enabled = True
            BtnSelMount.Enabled = True
            ListTipoRete.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The keyboard opens only in tablet mode.
    ''' </summary>
    Private Sub TxtProfilo_Click(sender As Object, e As EventArgs) Handles TxtProfilo.Click
        If TabletMode = True Then MostraTastiera()
    End Sub

    Private Sub TxtHMinSat_Click(sender As Object, e As EventArgs) Handles TxtHMinSat.Click
        If TabletMode = True Then MostraTastiera()
    End Sub
End Class
