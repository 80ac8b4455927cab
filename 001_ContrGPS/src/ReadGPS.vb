Imports System.IO.Ports
Imports System.IO
Imports System.Threading
Imports System.Net.Sockets
Imports System.ComponentModel

''' <summary>
''' Talks to one GNSS receiver over a serial port (TipoConn 0) or a TCP socket. Serial data is
''' parsed in the SerialPort DataReceived event and TCP data in a BackgroundWorker. Both write the
''' public position, precision and DOP fields, which the measure loops read on the UI thread. Geomax
''' and Obsato receivers are configured by command, and only over serial.
''' </summary>
Public Class ReadGPS
    Implements IDisposable
    '-variabili globali della classe-
    '------------------------------------------------------------------------------------------------------------------------
    Public Property COM_Open As Boolean
    Public Property idxLib As Short
    Public Property LogON As Boolean
    Private InData As String 'GPS Buffer data
    Private ErrCom As Boolean 'Segnala un errore inviato dalla seriale
    Private StriRec As String 'stringa in ricezione dal GPS
    ''' <summary>
    ''' Filled by estrai and read by its callers; each call replaces the array.
    ''' </summary>
    Private StrEstr() As String 'tabella delle stringhe estratte dalla seriale tramite la funzione SPLIT
    Private PortCOM As SerialPort = New SerialPort() 'porta Com in uso
    Private TimerStatus As New System.Windows.Forms.Timer()
    Private TimerVerConn As New System.Windows.Forms.Timer()
    Public LatRad As Double 'Latitudine corrente
    Public LonRad As Double 'Longitudine corrente
    Public QtEll As Double 'Quota ellissoidica corrente
    Public PrecXY As Single 'precisione XY corrente
    Public PrecZ As Single 'precisiona Z corrente
    Public ChargeBatt As String 'stato di carica batteria
    Public SatGPS As Short 'satelliti GPS
    Public SatGlonass As Short 'Satelliti GLONASS
    Public SatSbass As Short 'Satelliti SBAS
    ''' <summary>
    ''' NMEA GGA quality 0 to 5 as sent by the receiver. 6 is set by this class on a communication
    ''' or parse error.
    ''' </summary>
    Public Fix As Short 'stato di Fix
    Public PDop As Single 'PDOP correnta
    Public GDop As Single  'GDOP attuale
    Public ConnActive As Boolean 'connessione attiva
    Private idBase As String 'base attiva
    Private HDop As Single 'HDOP calcolato
    Private VDop As Single 'VDop calcolato
    Private LatBase As Double 'latitudine della base in radianti
    Private LonBase As Double 'longitudine della base in radianti
    Private QtEllBase As Double 'Quota ellissoidica della base
    ''' <summary>
    ''' Seven elements, 0 to 6; the parsers fill 1 to 6.
    ''' </summary>
    Private MatrixVarCov(6) As Single 'Matrice varianza covarianza
    Private FileLogGPS As StreamWriter 'File su cui scrivere lo stream di log comunicazione
    Private ThpTempDir As String 'directory dei files temporanei
    Private NMEA_Async As BackgroundWorker = New BackgroundWorker 'routine asincorna per la ricerca delle stringhe in streaming NMEA
    Private IpAntPub As String 'indirizzo Ip dell'antenna pubblicato
    Private PortaPub As Integer  'Porta tcp della comunicazione
    Private ErrLog As Boolean 'errore sul File di log
    ''' <summary>
    ''' Counters for RiceviNMEAGenerico; each is held at NumCicli once it reaches it.
    ''' </summary>
    Private NumNoPos As Short
    Private NumSiPos As Short
    ''' <summary>
    ''' Serves both as samples per second in the measure loops and as the count of GGA or GSV lines
    ''' needed to accept or drop a position in RiceviNMEAGenerico.
    ''' </summary>
    Private Const NumCicli As Short = 10
    '-costruttore-
    '---------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    '''Costruttore della classe
    ''' </summary>
    ''' <param name="TempDir">percorso della cartella dei files temporanei di programma</param>
    ''' <remarks></remarks>
    Public Sub New(TempDir As String)
        'setta le comunicazioni 
        AddHandler PortCOM.DataReceived, AddressOf PortCOM_DataReceived
        AddHandler PortCOM.ErrorReceived, AddressOf PortCOM_ErrorReceived
        AddHandler TimerStatus.Tick, AddressOf TimerStatus_Tick
        AddHandler TimerVerConn.Tick, AddressOf TimerVerConn_Tick
        'setta a true la possibilità di cancellare asincronamente la routine di ricerca delle stringhe NMEA
        NMEA_Async.WorkerSupportsCancellation = True
        'setta l'evento DoWork sulla classe di background
        AddHandler NMEA_Async.DoWork, AddressOf NMEA_Async_DoWork
        InData = "" 'GPS Buffer data
        StriRec = "" 'azzera la stringa di ricezione buffer
        ChargeBatt = ""
        ThpTempDir = TempDir
        ' 180000 ms is 3 minutes between battery requests. StartMeasure enables the timer only
        ' after the receiver is set up.
        TimerStatus.Interval = 180000 '3 minuti
        TimerStatus.Enabled = False 'istanzia il timer di controllo
        ' Every 10 s ConnActive is cleared, and incoming data sets it again.
        TimerVerConn.Interval = 10000
        TimerVerConn.Enabled = False
        COM_Open = False
        LogON = False
        ' The log goes to a fixed name in TempDir and is truncated at each construction. A second
        ' instance on the same folder cannot delete or reopen the file while the first holds it,
        ' so it runs with logging off. Encoding.Default is the system ANSI code page.
        Try
            'apre un file di log della comunicazione
            If System.IO.File.Exists(ThpTempDir + "\loggnss.tmp") = True Then IO.File.Delete(ThpTempDir + "\loggnss.tmp")
            'inizializza la variabile di scrittura
            FileLogGPS = New IO.StreamWriter(ThpTempDir + "\loggnss.tmp", False, System.Text.Encoding.Default)
            ErrLog = False
        Catch ex As Exception
            ' ErrLog True turns off every later log write, close and save in this class.
            ErrLog = True
        End Try
    End Sub


    '-Routine e funzioni della classe -
    'eventi di scatenamento delle comunicazioni in buffer
    '---------------------------------------------------------------------------------------------------------------------------
    Private Sub PortCOM_DataReceived(ByVal Sender As Object, ByVal e As SerialDataReceivedEventArgs)
        ' Runs on a thread-pool thread, not the UI thread. InData keeps any trailing partial line
        ' between events. Each CRLF-terminated line is cut off and parsed in arrival order.
        Dim Posiz As Short

        'assegna la stringa nel buffer alla variabile privata 
        InData &= PortCOM.ReadExisting

        'cerca il primo inizio stringa utile nel buffer
        Posiz = InData.IndexOf(vbCrLf)
        ' Any received data marks the link alive. TimerVerConn clears the flag every 10 s, so
        ' ConnActive is True only if data came in since the last tick.
        ConnActive = True

        'ripete la sequenza di identificazione fino alla fine del buffer
        If Posiz >= 0 Then
            Try
                Do
                    'trova la stringa utile
                    StriRec = InData.Substring(0, Posiz)
                    ' "hh" is the 12-hour clock, so 14:05:09 is logged as 02:05:09.
                    If LogON = True And ErrLog = False Then FileLogGPS.WriteLine(Format(Now, "hh:mm:ss") & "] " & StriRec)
                    'elimina la stringa già elaborata
                    InData = InData.Substring(Posiz + 2)
                    'elabora la stringa a seconda dell'antenna
                    Select Case My.Settings.AntennaType
                        Case "Geomax Zenit 10/20" 'antenna Geomax Zenit 10
                            RiceviGeomax(StriRec)
                        Case "Obsato S8"
                            RiceviObsato(StriRec)
                        Case "Obsato S9"
                            RiceviObsato(StriRec)
                        Case "NMEA generico"
                            RiceviNMEAGenerico(StriRec)
                        Case "EMLID Reach RS"
                            RiceviNMEAGenerico(StriRec)
                    End Select
                    Posiz = InData.IndexOf(vbCrLf)
                    'continua il loop fino all'esaurimento delle stringhe utili all'interno del buffer
                Loop While Posiz >= 0

            Catch ex As Exception
                ' Any parsing exception discards the whole buffer, partial line included. It also
                ' sets Fix to 6 with a zero position, so a running measure stops adding samples.
                ' The fix labels in the measure loops cover only 0 to 5.
                InData = ""
                Fix = 6
                LatRad = 0
                LonRad = 0 : QtEll = 0
            End Try
        End If
    End Sub

    Private Sub PortCOM_ErrorReceived(sender As Object, e As SerialErrorReceivedEventArgs)
        'si è venficato un errore di comunicazione
        ErrCom = True
        ' Gives the same state as a parse failure. ErrCom also makes every later waited
        ' InviaComando fail until the port is reopened.
        Fix = 6
        LatRad = 0 : LonRad = 0 : QtEll = 0
    End Sub
    '-Controllo di stato connessione-
    '-----------------------------------------------------------------------------------------------------------------------
    Private Sub TimerStatus_Tick(obj As Object, e As EventArgs)
        'processa un comando di controllo della tensione di carica della batteria
        'nessuntimeout è impostato poichè il dato verrà letto nell'evento DataReceived
        Dim Cmd As String
        'effettua il controllo del livello di carica della batteria a seconda dell'antenna utilizzata
        If PortCOM.IsOpen = True Then
            ' Sends the battery request without waiting, and the parser picks up the reply. This
            ' is a Forms timer, so it runs on the UI thread.
            Select Case My.Settings.AntennaType
                Case "Geomax Zenit 10/20" 'comando per antenna Geomax Zenit 10 - 20
                    Cmd = ("GET,DEVICE.POWER_LEVEL" + vbCrLf)
                    InviaComando(Cmd, False)
                Case "Obsato S8" 'comando per antenna OBSATO X8
                    Cmd = ("GET,DEVICE.POWER_LEVEL" + vbCrLf)
                    InviaComando(Cmd, False)
                Case "Obsato S9" 'comando per antenna OBSATO S9
                    Cmd = ("GET,DEVICE.POWER_LEVEL" + vbCrLf)
                    InviaComando(Cmd, False)
                Case "NMEA generico"
                Case "EMLID Reach RS"
            End Select
        End If
    End Sub
    '-Routine di controllo connessione WiFi-Ethenet
    '-------------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Timer relativo alla verifica della connssione ethernet
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TimerVerConn_Tick(obj As Object, e As EventArgs)
        'resetta lo stato della connessione fino al prossimo loop
        ConnActive = False
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------------------
    'Routine di avvio-arresto comunicazione comuni 
    '------------------------------------------------------------------------------------------------------------------------------
    Private Function OpenComunication() As Boolean
        ' TipoConn 0 selects serial or Bluetooth; any other value takes the network path.
        If My.Settings.TipoConn = 0 Then
            Return OpenComBluetooth()
        Else
            Return OpenComWiFi()
        End If
    End Function

    ''' <summary>
    ''' routine di apertura della porta COM in entrata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function OpenComBluetooth() As Boolean
        'apre la comunicazioni se non necessario esce senza aprire
        If PortCOM.IsOpen = True Then
            ' An open port is reused as it is. Changed port settings take effect only after a
            ' close.
            Return True : Exit Function
        End If

        'effettua l'apertura delle proprietà delle comunicazione e la successiva apertura della seriale selezionata
        Try
            'imposta le proprietà della comunicazione
            PortCOM.PortName = My.Settings.COM_Name
            PortCOM.ReadBufferSize = 8192
            PortCOM.WriteBufferSize = 4096
            ' DataReceived fires once at least 10 bytes are queued, not on every byte.
            PortCOM.ReceivedBytesThreshold = 10
            PortCOM.NewLine = vbCrLf
            PortCOM.DataBits = My.Settings.DataBits
            ' A StopBits or Parity setting not listed here leaves the port's previous value.
            Select Case My.Settings.StopBits
                Case "1" : PortCOM.StopBits = IO.Ports.StopBits.One
                Case "1.5" : PortCOM.StopBits = IO.Ports.StopBits.OnePointFive
                Case "2" : PortCOM.StopBits = IO.Ports.StopBits.Two
            End Select
            Select Case My.Settings.Parity
                Case "E" : PortCOM.Parity = IO.Ports.Parity.Even
                Case "M" : PortCOM.Parity = IO.Ports.Parity.Mark
                Case "N" : PortCOM.Parity = IO.Ports.Parity.None
                Case "O" : PortCOM.Parity = IO.Ports.Parity.Odd
                Case "S" : PortCOM.Parity = IO.Ports.Parity.Space
            End Select
            PortCOM.BaudRate = My.Settings.Baud
            ' The four RTS/XON combinations cover every case, so Handshake is always set.
            If My.Settings.OpRTS = True And My.Settings.OpXon = False Then
                PortCOM.Handshake = IO.Ports.Handshake.RequestToSend
            End If
            If My.Settings.OpRTS = True And My.Settings.OpXon = True Then
                PortCOM.Handshake = IO.Ports.Handshake.RequestToSendXOnXOff
            End If
            If My.Settings.OpRTS = False And My.Settings.OpXon = False Then
                PortCOM.Handshake = IO.Ports.Handshake.None
            End If
            If My.Settings.OpRTS = False And My.Settings.OpXon = True Then
                PortCOM.Handshake = IO.Ports.Handshake.XOnXOff
            End If
            PortCOM.ReadTimeout = 10000
            PortCOM.Open()
            ' Bytes queued before the open are dropped so the first parse starts on fresh data.
            PortCOM.DiscardInBuffer()
            PortCOM.DiscardOutBuffer()
            ErrCom = False
        Catch ex As Exception
            MessageBox.Show("Errore nella comunicazione" + vbCrLf + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            PortCOM.Close()
            COM_Open = False
            If ErrLog = False Then FileLogGPS.Close()
            ErrLog = True
            Return False
            Exit Function
        End Try
        'setta il DTR sulla trasmissione GPS
        If My.Settings.OpDTR = True Then
            PortCOM.DtrEnable = True
        Else
            PortCOM.DtrEnable = False
        End If
        COM_Open = True
        ConnActive = True
        TimerVerConn.Enabled = True
        Return True
    End Function

    Private Function OpenComWiFi() As Boolean
        Dim FindID As New FindGnssIp()
        Dim IpAntenna As String
        Dim MacAddAnt As String
        Dim HostKey As String
        'inizializza le variabili da passare in riferimento
        IpAntenna = My.Settings.IpAntenna
        MacAddAnt = My.Settings.MacAdAntenna
        HostKey = My.Settings.HostKey
        'lancia la routine per l'identificazione
        FindID.TrovaIpAntenna(IpAntenna, MacAddAnt, HostKey)
        'a seconda del risultato fornito dalla routine inizializza la connessione
        If IpAntenna <> "" Then
            'passa a delle variabili pubbliche della classe l'indirizzo IP della antenna e la porta già instaurata 
            IpAntPub = IpAntenna : PortaPub = My.Settings.IpPorta
            'lancia la funzione di monitor della porta tcp
            NMEA_Async.RunWorkerAsync()
            'scrive nelle impostazioni l'indicazione dell'indrizzo e la chiave di protezione della connessione
            My.Settings.IpAntenna = IpAntenna : My.Settings.MacAdAntenna = MacAddAnt
            My.Settings.Save()
            ConnActive = True
            TimerVerConn.Enabled = True
            Return True
        Else
            If ErrLog = False Then FileLogGPS.Close()
            ErrLog = True
            Return False
        End If
    End Function
    '-Routine avvio arresto misura -
    '------------------------------------------------------------------------------------------------------------------------------
    Private Function InviaComando(ByVal Cmd As String, ByVal Wait As Boolean) As Boolean
        ' Writes Cmd to the serial port. With Wait True, Geomax and Obsato poll for an OK reply,
        ' an ERROR or COMTimeout seconds. The generic NMEA and EMLID types never wait.
        Dim Inizio As Integer
        Dim Fine As Integer
        Dim TimeOut As Short

        ' With TipoConn 1 nothing is written. The network link only reads NMEA, and every command
        ' counts as sent.
        If My.Settings.TipoConn = 1 Then
            Return True : Exit Function
        End If
        PortCOM.Write(Cmd)
        'appronta il loop d'attesa 
        If Wait = True Then
            TimeOut = My.Settings.COMTimeout
            Inizio = Now.Second + (Now.Minute * 60)
            'a seconda dell'antenna utilizzata viene processata una risposta diversa
            Select Case My.Settings.AntennaType
                Case "Geomax Zenit 10/20"
                    Do
                        ' This busy-waits on the calling thread while the DataReceived handler
                        ' fills StriRec on another thread. StriRec holds only the most recent
                        ' line, so the test sees whatever line came in last. A line containing
                        ' ERROR, or ErrCom being set, fails the command before the OK test is
                        ' made.
                        If (StriRec.IndexOf("ERROR") >= 0) Or (ErrCom = True) Then
                            MessageBox.Show("Errore in fase di comunicazione" & vbCrLf & StriRec, "Antenna GPS", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False : Exit Function
                        End If
                        ' Success is the command echoed back with ",OK", e.g.
                        ' "GET,DEVICE.POWER_LEVEL,OK".
                        If StriRec.IndexOf(Cmd.Replace(vbCrLf, "") & ",OK") >= 0 Then
                            Return True
                            Exit Function
                        End If
                        Fine = Now.Second + (Now.Minute * 60)
                        ' Time is counted in seconds into the current hour, and 3600 is added when
                        ' the hour wraps. For example, a start at 59:50 is 3590 and a check at
                        ' 00:05 is 5 + 3600 = 3605, so 15 s have elapsed. This holds only for
                        ' waits under an hour.
                        If Fine < Inizio Then Fine += 3600
                    Loop Until ((Fine - Inizio) > TimeOut)
                    Return False : Exit Function

                Case "Obsato S8", "Obsato S9"
                    Do
                        If (StriRec.IndexOf("ERROR") >= 0) Or (ErrCom = True) Then
                            MessageBox.Show("Errore in fase di comunicazione" & vbCrLf & StriRec, "Antenna GPS", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False : Exit Function
                        End If
                        If StriRec.IndexOf(Cmd.Replace(vbCrLf, "") & ",OK") >= 0 Then
                            Return True
                            Exit Function
                        End If
                        Fine = Now.Second + (Now.Minute * 60)
                        If Fine < Inizio Then Fine += 3600
                    Loop Until ((Fine - Inizio) > TimeOut)
                    Return False : Exit Function
                Case "NMEA generico"
                    Return True
                Case "EMLID Reach RS"
                    Return True
            End Select
        End If
        Return True : Exit Function
    End Function

    ''' <summary>
    ''' Opens the serial link, then checks that Geomax or Obsato receivers answer two GET commands. Those
    ''' receivers are handled only over serial, and any other TipoConn returns False. Each failed
    ''' query closes the port so the next call starts with a fresh open.
    ''' </summary>
    Private Function FindAntenna() As Boolean
        Dim Cmd As String
        'apre la comunicazione
        If My.Settings.TipoConn = 0 AndAlso OpenComunication() = False Then
            Return False
        End If
        'trova l'antenna a seconda di quella configurata
        Select Case My.Settings.AntennaType
            Case "Nessuno"
                MessageBox.Show("Nessun ricevitore GPS configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'chiude la comunicazione
                If My.Settings.TipoConn = 0 Then PortCOM.Close()
                Return False : Exit Function
            Case "Geomax Zenit 10/20"
                'invia i comandi di richiesta informazioni inserendo un check sulla risposta dell'antenna
                'in caso contrario non permette il proseguimento della misura e mostra l'errore riscontrato
                If My.Settings.TipoConn = 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    'invio log info seriale
                    Cmd = ("GET,DEVICE.INFO.SERIAL" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log versione firmware
                    Cmd = ("GET,DEVICE.INFO.FIRMWARE_VER" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    Cursor.Current = Cursors.Default
                    Return True
                    Exit Function
                End If
                Return False : Exit Function
            Case "Obsato S8", "Obsato S9"
                'invia i comandi di richiesta informazioni inserendo un check sulla risposta dell'antenna
                'in caso contrario non permette il proseguimento della misura e mostra l'errore riscontrato
                If My.Settings.TipoConn = 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    'invio log info seriale
                    Cmd = ("GET,DEVICE.INFO.SERIAL" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log versione firmware
                    Cmd = ("GET,DEVICE.INFO.FIRMWARE_VER" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    Cursor.Current = Cursors.Default
                    Return True
                    Exit Function
                End If
                Return False : Exit Function
            Case "EMLID Reach RS"
                Return True : Exit Function
            Case "NMEA generico"
                'non invia i comandi di start
                Return True : Exit Function
        End Select
        Return False
    End Function

    Private Sub StopConnBluetooth()
        Dim Cmd As String
        'controlla se la porta è effettivamente aperta e poi la chiude
        If PortCOM.IsOpen = False Then Exit Sub
        Try
            Select Case My.Settings.AntennaType
                Case "Nessuno"
                    MessageBox.Show("Nessun ricevitore GPS configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    PortCOM.Close()
                    COM_Open = False
                Case "Geomax Zenit 10/20" 'comando per antenna Geomax Zenit 10
                    ' TimerStatus stops first so no battery request is written after UNLOGALL.
                    TimerStatus.Enabled = False
                    Cmd = "UNLOGALL" & vbCrLf
                    ' With Wait False, InviaComando returns True once the write succeeds, so this
                    ' path reaches Close. A failing write throws into the catch below.
                    If InviaComando(Cmd, False) = False Then Exit Select
                    ' UNLOGALL stops the receiver's periodic output, and the pause gives the
                    ' command time to go out before the port closes.
                    Thread.Sleep(500)
                    PortCOM.Close()
                    COM_Open = False
                Case "Obsato S8", "Obsato S9" 'comando per antenna OBSATO S8 - S9
                    TimerStatus.Enabled = False
                    Cmd = "UNLOGALL" & vbCrLf
                    If InviaComando(Cmd, False) = False Then Exit Select
                    Thread.Sleep(500)
                    PortCOM.Close()
                    COM_Open = False
                Case "NMEA generico"
                    PortCOM.DiscardInBuffer()
                    PortCOM.Close()
                    Thread.Sleep(500)
                    COM_Open = False
                Case "EMLID Reach RS"
                    PortCOM.DiscardInBuffer()
                    PortCOM.Close()
                    Thread.Sleep(500)
                    COM_Open = False
                Case Else
                    PortCOM.DiscardInBuffer()
                    PortCOM.Close()
                    Thread.Sleep(500)
                    COM_Open = False
            End Select
            'ferma la verifica della connessione
            ConnActive = False
            TimerVerConn.Enabled = False
            'chiede se salvare il file di log della comunicazione
            If LogON = True And ErrLog = False Then
                If System.IO.File.Exists(ThpTempDir + "\loggnss.tmp") = True Then
                    If MessageBox.Show("Salvare il LOG della comunicazione ?", "Controllo dati", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Closing the writer flushes it and releases the temp file so File.Copy
                        ' can read it.
                        FileLogGPS.Close()
                        ErrLog = True
                        'salva il percorso del documento della tabella libreria corrente
                        Using SaveLog As New SaveFileDialog()
                            'Setta le proprietà della finestra di salvataggio file
                            SaveLog.FileName = ""
                            SaveLog.Filter = "File progetto di testo (*.txt)|*.txt"
                            SaveLog.FilterIndex = 0
                            'apre la finestra di salvataggio 
                            If SaveLog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                Dim WiDocum As String = SaveLog.FileName
                                ' The extension test ignores case.
                                If WiDocum.ToLower.EndsWith(".txt") = False Then WiDocum = WiDocum & ".txt"
                                ' File.Copy without overwrite throws on an existing target, so any
                                ' existing file is deleted first.
                                If IO.File.Exists(WiDocum) = True Then IO.File.Delete(WiDocum)
                                IO.File.Copy(ThpTempDir + "\loggnss.tmp", WiDocum)
                            End If
                        End Using
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Errore imperevisto su chiusura comunicazione. Si consiglia di salvare il lavoro e rivviare il programma." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub StopConnWiFi()
        'ferma la connessione tcp su base NMEA
        NMEA_Async.CancelAsync()
        ' Clearing IpAntPub tells the worker that a zero-byte read is a requested stop. It also
        ' makes later measure calls return False.
        IpAntPub = "" 'resetta l'indirizzo dell'antenna
        ConnActive = False
        TimerVerConn.Enabled = False
        'chiede se salvare il file di log della comunicazione
        Try
            If LogON = True And ErrLog = False Then
                If System.IO.File.Exists(ThpTempDir + "\loggnss.tmp") = True Then
                    If MessageBox.Show("Salvare il LOG della comunicazione ?", "Controllo dati", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        FileLogGPS.Close()
                        ErrLog = True
                        'salva il percorso del documento della tabella libreria corrente
                        Using SaveLog As New SaveFileDialog()
                            'Setta le proprietà della finestra di salvataggio file
                            SaveLog.FileName = ""
                            SaveLog.Filter = "File progetto di testo (*.txt)|*.txt"
                            SaveLog.FilterIndex = 0
                            'apre la finestra di salvataggio 
                            If SaveLog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                Dim WiDocum As String = SaveLog.FileName
                                If WiDocum.ToLower.EndsWith(".txt") = False Then WiDocum = WiDocum & ".txt"
                                If IO.File.Exists(WiDocum) = True Then IO.File.Delete(WiDocum)
                                IO.File.Copy(ThpTempDir + "\loggnss.tmp", WiDocum)
                            End If
                        End Using
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Errore imperevisto su chiusura comunicazione. Si consiglia di salvare il lavoro e rivviare il programma." + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub NMEA_Async_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim SepLine() As String = New String() {vbCrLf} 'istanzia un separatore d'inizio riga
        Dim NmeaLine() As String
        Dim i As Int16
        Dim buffer As Byte() = New Byte(255) {}
        Dim bytesRec As Int32
        ' IPv4 TCP only.
        Dim Socket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim DatiRicevuti1 As String = ""
        'connette al dispositivo indicato e avvia l'ascolto a tempo sulla porta Tcp indicata
        Try
            ' Connect blocks this worker thread, not the UI. Any failure here or later falls into
            ' the catch, which warns the user unless a stop was requested, and ends the worker.
            ' ConnActive then drops at the next TimerVerConn tick.
            Socket.Connect(IpAntPub, PortaPub)
            Socket.ReceiveBufferSize = 4096
            'ascolta sulla porta impostata ed estrae le stringhe NMEA
            Do
                ' Receive blocks until data arrives or the peer closes; it returns 0 on close.
                ' Cancellation is checked only after it returns, so a stop request takes effect
                ' once the next read completes.
                bytesRec = Socket.Receive(buffer, buffer.Length, SocketFlags.None)
                DatiRicevuti1 &= System.Text.Encoding.ASCII.GetString(buffer, 0, bytesRec)
                If bytesRec > 0 Then
                    NmeaLine = DatiRicevuti1.Split(SepLine, StringSplitOptions.None)
                    For i = 0 To NmeaLine.GetUpperBound(0) - 1
                        ConnActive = True
                        If LogON = True And ErrLog = False Then FileLogGPS.WriteLine(Format(Now, "hh:mm:ss") & "] " & NmeaLine(i))
                        Select Case My.Settings.AntennaType
                            Case "NMEA generico"
                                RiceviNMEAGenerico(NmeaLine(i))
                            Case "EMLID Reach RS"
                                RiceviNMEAGenerico(NmeaLine(i))
                        End Select
                    Next
                    DatiRicevuti1 = NmeaLine(NmeaLine.GetUpperBound(0))
                End If
                If NMEA_Async.CancellationPending = True Then
                    'interrompe l'ascolto cancellando prima la connessione
                    Socket.Close() : Socket.Dispose()
                    Exit Sub
                End If
                If bytesRec <= 0 Then
                    ' StopConnWiFi clears IpAntPub, so a close after a requested stop exits
                    ' quietly; otherwise the user is warned. The Poll timeout of 1000 is in
                    ' microseconds, i.e. 1 ms.
                    If IpAntPub <> "" Then
                        If Socket.Poll(1000, SelectMode.SelectRead) = True AndAlso Socket.Available > 0 Then Continue Do
                        MessageBox.Show("La connessione si è disattivata. Ricollegare l'antenna e verificare l'ultimo punto rilevato.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NMEA_Async.CancelAsync()
                        Socket.Close() : Socket.Dispose()
                    End If
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            If IpAntPub <> "" Then MessageBox.Show("Errore nella comunicazione" + vbCrLf + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Socket.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the link is open and, for Geomax or Obsato, every log command was
    ''' acknowledged. Any failure after the open closes the port. The generic NMEA and EMLID types
    ''' get no setup commands.
    ''' </summary>
    Public Function StartMeasure() As Boolean
        Dim Cmd As String
        'fa un controllo preventivo della selezione del tipo di antenna
        If My.Settings.AntennaType = "Nessuno" Then
            MessageBox.Show("Nessun ricevitore GPS configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
            Exit Function
        End If
        'apre la comunicazione
        If OpenComunication() = False Then
            Return False
            Exit Function
        End If
        Select Case My.Settings.AntennaType
            Case "Nessuno"
                MessageBox.Show("Nessun ricevitore GPS configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'chiude la comunicazione
                If My.Settings.TipoConn = 0 Then PortCOM.Close()
                Return False
                Exit Function
            Case "Geomax Zenit 10/20"
                'rileva la presenza dell'antenna
                If FindAntenna() = False Then
                    MessageBox.Show("Ricevitore GPS non trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False : Exit Function
                End If
                'invia i comandi di avvio registrazione stringhe NMEA in log inserendo un check di avvenuto avviamento della registrazione
                'in caso contrario non permette il proseguimento della misura e mostra l'errore riscontrato
                If My.Settings.TipoConn = 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    'invio log GST
                    Cmd = ("LOG,GST,ONTIME,1HZ" + vbCrLf)
                    ' Requests GST, GSV and GSA at 1 Hz, GGA at 5 Hz, GEREF every 5 s and GEVCV at
                    ' 1 Hz. Each must be acknowledged before the next is sent.
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GSV
                    Cmd = ("LOG,GSV,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GSA
                    Cmd = ("LOG,GSA,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GGA
                    Cmd = ("LOG,GGA,ONTIME,5HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GEREF
                    Cmd = ("LOG,GEREF,ONTIME,5S" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GEVCV
                    Cmd = ("LOG,GEVCV,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'richiede il livello di carica della batteria
                    Cmd = ("GET,DEVICE.POWER_LEVEL" + vbCrLf)
                    ' The battery reply is not awaited; it reaches ChargeBatt through the parser.
                    InviaComando(Cmd, False)
                    'avvia il contrallo ciclico dell'antenna
                    TimerStatus.Enabled = True
                    Cursor.Current = Cursors.Default
                    Return True
                    Exit Function
                End If
                Return False : Exit Function
            Case "Obsato S8", "Obsato S9"
                'rileva la presenza dell'antenna
                If FindAntenna() = False Then
                    MessageBox.Show("Ricevitore GPS non trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False : Exit Function
                End If
                'invia i comandi di avvio registrazione stringhe NMEA in log inserendo un check di avvenuto avviamento della registrazione
                'in caso contrario non permette il proseguimento della misura e mostra l'errore riscontrato
                If My.Settings.TipoConn = 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    'invio log GST
                    Cmd = ("LOG,GST,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GSV
                    Cmd = ("LOG,GSV,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GSA
                    Cmd = ("LOG,GSA,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GGA
                    Cmd = ("LOG,GGA,ONTIME,5HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GEREF
                    Cmd = ("LOG,GEREF,ONTIME,5S" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'invio log GEVCV
                    Cmd = ("LOG,GEVCV,ONTIME,1HZ" + vbCrLf)
                    If InviaComando(Cmd, True) = False Then
                        PortCOM.Close()
                        Cursor.Current = Cursors.Default
                        Return False : Exit Function
                    End If
                    'richiede il livello di carica della batteria
                    Cmd = ("GET,DEVICE.POWER_LEVEL" + vbCrLf)
                    InviaComando(Cmd, False)
                    'avvia il contrallo ciclico dell'antenna
                    TimerStatus.Enabled = True
                    Cursor.Current = Cursors.Default
                    Return True
                    Exit Function
                End If
                Return False : Exit Function
            Case "EMLID Reach RS"
                'nessuna sequenza di inizializzazione da lanciare
                Return True
            Case "NMEA generico"
                'nessuna sequenza di inizializzazione da lanciare
                Return True
        End Select
        Return False : Exit Function
    End Function

    Public Sub StopCommunication()
        'ferma l'antenna
        If My.Settings.TipoConn = 0 Then
            StopConnBluetooth()
        Else
            StopConnWiFi()
        End If
    End Sub


    ''' <summary>
    ''' Builds StriInfo from three serial queries: the first success assigns and later ones append.
    ''' A closed serial port is opened through FindAntenna first. On the network path no query is
    ''' sent.
    ''' </summary>
    Public Sub AntennaInfo(ByRef StriInfo As String)
        'ottiene l'informazione delle antenna corrente
        'apre la comunicazione
        If My.Settings.TipoConn = 0 Then
            If PortCOM.IsOpen = False Then
                If FindAntenna() = False Then
                    MessageBox.Show("Ricevitore non trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
        Else
            If IpAntPub = "" Then
                MessageBox.Show("Ricevitore non trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If


        Dim Cmd As String
        Dim Stri As String
        'fa un controllo della selezione del tipo di antenna
        Select Case My.Settings.AntennaType
            Case "Nessuno"
                MessageBox.Show("Nessun ricevitore GPS configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                StriInfo = ""
                Exit Sub
            Case "Geomax Zenit 10/20"
                If My.Settings.TipoConn = 0 Then
                    'log informazioni
                    Cmd = "GET,DEVICE.INFO.SERIAL" & vbCrLf
                    If InviaComando(Cmd, True) = True Then
                        Stri = StriRec
                        ' The raw reply has five comma fields. Field 4 holds the value followed by
                        ' "*" and the checksum, which is cut off. A field 4 without "*" makes
                        ' Substring throw.
                        If estrai(",", Stri) = 5 Then
                            StriInfo = "Numero di serie = " & StrEstr(4).Substring(0, StrEstr(4).IndexOf("*")) & vbCrLf
                        Else
                            StriInfo = "Numero di serie = (dato non letto)" & vbCrLf
                        End If
                    End If
                    Cmd = "GET,DEVICE.INFO.FIRMWARE_VER" & vbCrLf
                    If InviaComando(Cmd, True) = True Then
                        Stri = StriRec
                        If estrai(",", Stri) = 5 Then
                            StriInfo &= "Versione firmware = " & StrEstr(4).Substring(0, StrEstr(4).IndexOf("*")) & vbCrLf
                        Else
                            StriInfo &= "Versione firmware = (dato non letto)" & vbCrLf
                        End If
                    End If
                    Cmd = "GET,DEVICE.POWER_LEVEL" & vbCrLf
                    If InviaComando(Cmd, True) = True Then
                        Stri = StriRec
                        If estrai(",", Stri) = 5 Then
                            StriInfo &= "Batteria = " & StrEstr(4).Substring(0, StrEstr(4).IndexOf("*"))
                        Else
                            StriInfo &= "Batteria = (dato non letto)"
                        End If
                        Exit Sub
                    End If
                End If
            Case "Obsato S8", "Obsato S9"
                If My.Settings.TipoConn = 0 Then
                    'log informazioni
                    Cmd = "GET,DEVICE.INFO.SERIAL" & vbCrLf
                    If InviaComando(Cmd, True) = True Then
                        Stri = StriRec
                        If estrai(",", Stri) = 5 Then
                            StriInfo = "Numero di serie = " & StrEstr(4).Substring(0, StrEstr(4).IndexOf("*")) & vbCrLf
                        Else
                            StriInfo = "Numero di serie = (dato non letto)" & vbCrLf
                        End If
                    End If
                    Cmd = "GET,DEVICE.INFO.FIRMWARE_VER" & vbCrLf
                    If InviaComando(Cmd, True) = True Then
                        Stri = StriRec
                        If estrai(",", Stri) = 5 Then
                            StriInfo &= "Versione firmware = " & StrEstr(4).Substring(0, StrEstr(4).IndexOf("*")) & vbCrLf
                        Else
                            StriInfo &= "Versione firmware = (dato non letto)" & vbCrLf
                        End If
                    End If
                    Cmd = "GET,DEVICE.POWER_LEVEL" & vbCrLf
                    If InviaComando(Cmd, True) = True Then
                        Stri = StriRec
                        If estrai(",", Stri) = 5 Then
                            StriInfo &= "Batteria = " & StrEstr(4).Substring(0, StrEstr(4).IndexOf("*"))
                        Else
                            StriInfo &= "Batteria = (dato non letto)"
                        End If
                        Exit Sub
                    End If
                End If
            Case "NMEA generico"
                MessageBox.Show("Funzione non supportata per il ricevitore configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                StriInfo = ""
                Exit Sub
            Case "EMLID Reach RS"
                If My.Settings.TipoConn = 0 Then
                    StriInfo = "Ricevitore EMLID Reach RS" & vbCrLf & "Per informazioni sull'antenna connettere un dispositivo (Smartphone o tablet) alla rete wifi dell'antenna e avviare l'APP fornita in dotazione"
                    Exit Sub
                Else
                    'lancia il browser sul web server dell'antenna
                    InfoEmlid()
                    ' InfoEmlid opens the receiver's address in the default browser; nothing is
                    ' returned here.
                    StriInfo = "" ' non restituisce informazioni
                    Exit Sub
                End If
            Case Else
                'visualizza un messaggio su caso non supportato per antenna sconosciuta
                MessageBox.Show("Funzione non supportata per il ricevitore configurato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                StriInfo = ""
        End Select
    End Sub


    ''' <summary>
    ''' Blocks the caller in a polling loop until the average is complete or the user cancels.
    ''' FormParent stays disabled and messages are pumped with DoEvents. Returns False at once if
    ''' the link is not open. On success the outputs get the averaged position and DOP, the current
    ''' base data and a copy of the covariance array.
    ''' </summary>
    Public Function MisuraPunto(ByRef FormParent As System.Windows.Forms.Form, ByVal SetPrecXY As Single, ByVal SetPrecZ As Single, ByRef LatPto As Double, ByRef LonPto As Double,
                    ByRef QtEllPto As Double, ByRef IdBasePass As String, ByRef LatBasePass As Double, ByRef LonBasePass As Double,
                    ByRef QtEllBasePass As Double, ByRef PDopPass As Single, ByRef GDopPass As Single, ByRef MatrixVCV() As Single, ByVal ContrPrec As Boolean, ByVal NumSec As Short) As Boolean
        'effettua una misura spedendo un comando connection e apre una finestra di info all'utente rimanendo queste in attesa della conclusione positiva
        'della misura oppure della richiesta di interruzione
        If My.Settings.TipoConn = 0 Then
            'situazione per misura su Bluetooth a seriale
            If PortCOM.IsOpen = False Then
                Return False
                Exit Function
            End If
        Else
            'situazione per misura su WiFi a Ethernet
            If IpAntPub = "" Then
                Return False
                Exit Function
            End If
        End If
        'definisce il parametro impostato con i secondi
        Dim TimeInt As Integer = CInt(NumSec) * NumCicli
        Dim Latit As Double
        Dim Longit As Double
        Dim Quota As Double
        Dim PdopT As Single
        Dim GDopT As Single
        Dim Counter As Integer
        'inizializza una form di ricerca precisione e un loop di controllo period
        Dim FrmMisura As New frm_misura
        FrmMisura.AnnullaMis = False
        FrmMisura.ForzaMis = False
        ' Maximum is one above TimeInt and the Value assignment is capped at it, since ProgressBar
        ' throws on a Value above Maximum.
        FrmMisura.ProgBar.Maximum = TimeInt + 1
        FrmMisura.ProgBar.Minimum = 0
        Counter = 0
        Latit = 0
        Longit = 0
        Quota = 0
        PdopT = 0
        GDopT = 0
        FormParent.Enabled = False
        ' Battery polling is paused so no command is written while samples are taken; every exit
        ' turns it back on.
        TimerStatus.Enabled = False
        FrmMisura.Show(FormParent)
        'rimane nel loop fino all'ottenimento della precisione richiesta e di quanto stabilito sullo scarto di varianza
        'con conseguente ulteriore processo di misura continua o fino al'interruzione da parte dell'utente
        Do
            Thread.Sleep(100)
            If ((PrecXY <= SetPrecXY) And (PrecZ <= SetPrecZ)) Or (FrmMisura.ForzaMis = True) Or (ContrPrec = False) Then
                ' Zero latitude or longitude means no usable position. The GSV handlers, the error
                ' handlers and a too-short coordinate field all set zero. NMEA_to_rad never
                ' returns a negative value, so this test only rejects the zero state.
                If (LatRad > 0 And LonRad > 0) Then
                    'imposta la finestra sullo stato raggiunto e inizia l'acquisizione dei dati utili per la media
                    FrmMisura.LblInfo.Text = "Precisione raggiunta, misura in corso ..."
                    FrmMisura.LblPrec.Text = "Precisione H = " & Format(PrecXY, "0.000") & " ;  Precisione V = " & Format(PrecZ, "0.000")
                    Select Case Fix
                        Case 0 : FrmMisura.lbl_fix.Text = "Posizione indeterminata"
                        Case 1 : FrmMisura.lbl_fix.Text = "Posizione autonoma"
                        Case 2 : FrmMisura.lbl_fix.Text = "DGPS fissato"
                        Case 3 : FrmMisura.lbl_fix.Text = "PPS Fissato"
                        Case 4 : FrmMisura.lbl_fix.Text = "RTK Fissato"
                        Case 5 : FrmMisura.lbl_fix.Text = "RTK Mobile"
                    End Select
                    FrmMisura.LbPdop.Text = "PDop = " & Format(PDop, "0.0")
                    FrmMisura.BtnForza.Enabled = False
                    ' One sample is added per pass whether or not a new GGA has arrived, so the
                    ' average is weighted by time, not by receiver epochs. Samples taken before
                    ' precision was lost stay in the sums, because Counter is never reset while
                    ' the window is open.
                    Counter += 1
                    Latit = Latit + LatRad
                    Longit = Longit + LonRad
                    Quota += QtEll
                    PdopT += PDop
                    GDopT += GDop
                    If Counter <= TimeInt + 1 Then FrmMisura.ProgBar.Value = Counter
                    If Counter >= TimeInt Then
                        'calcola il punto finale
                        LatPto = Latit / Counter
                        LonPto = Longit / Counter
                        QtEllPto = Quota / Counter
                        PDopPass = PdopT / Counter
                        GDopPass = GDopT / Counter
                        LatBasePass = LatBase
                        LonBasePass = LonBase
                        QtEllBasePass = QtEllBase
                        IdBasePass = idBase
                        ' A new array is allocated so later VCV lines do not change the caller's
                        ' copy.
                        MatrixVCV = New Single(6) {}
                        Array.Copy(MatrixVarCov, MatrixVCV, 7)
                        FrmMisura.Close() : FrmMisura.Dispose() : FormParent.Enabled = True
                        TimerStatus.Enabled = True
                        If My.Settings.TipoConn = 0 Then PortCOM.DiscardInBuffer()
                        Return True
                        Exit Function
                    End If
                End If
            Else

                FrmMisura.LblInfo.Text = "Precisione NON raggiunta, attendere ..."
                FrmMisura.LblPrec.Text = "Precisione H = " & Format(PrecXY, "0.000") & " ;  Precisione V = " & Format(PrecZ, "0.000")
                Select Case Fix
                    Case 0 : FrmMisura.lbl_fix.Text = "Posizione indeterminata"
                    Case 1 : FrmMisura.lbl_fix.Text = "Posizione autonoma"
                    Case 2 : FrmMisura.lbl_fix.Text = "DGPS fissato"
                    Case 3 : FrmMisura.lbl_fix.Text = "PPS Fissato"
                    Case 4 : FrmMisura.lbl_fix.Text = "RTK Fissato"
                    Case 5 : FrmMisura.lbl_fix.Text = "RTK Mobile"
                End Select
                FrmMisura.LbPdop.Text = "PDop = " & Format(PDop, "0.0")
                FrmMisura.BtnForza.Enabled = True
            End If
            ' Cancel is checked on every pass, including before precision is met, and the partial
            ' sums are discarded.
            If FrmMisura.AnnullaMis = True Then
                FrmMisura.Close() : FrmMisura.Dispose() : FormParent.Enabled = True
                TimerStatus.Enabled = True
                If My.Settings.TipoConn = 0 Then PortCOM.DiscardInBuffer()
                Return False
                Exit Function
            End If
            ' DoEvents lets frm_misura set AnnullaMis and ForzaMis. The position fields are
            ' updated by the serial or network thread, not by this pump.
            Application.DoEvents()
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Same loop and rules as MisuraPunto, but only the averaged position is returned.
    ''' </summary>
    Public Function MisuraCoordinate(ByRef FormParent As System.Windows.Forms.Form, ByVal SetPrecXY As Single, ByVal SetPrecZ As Single, ByRef LatPto As Double,
                                     ByRef LonPto As Double, ByRef QtEllPto As Double, ByVal ContrPrec As Boolean, ByVal NumSec As Short) As Boolean
        'effettua una misura spedendo un comando connection e apre una finestra di info all'utente rimanendo queste in attesa della conclusione positiva
        'della misura oppure della richiesta di interruzione
        If My.Settings.TipoConn = 0 Then
            'situazione per misura su Bluetooth a seriale
            If PortCOM.IsOpen = False Then
                Return False
                Exit Function
            End If
        Else
            'situazione per misura su WiFi a Ethernet
            If IpAntPub = "" Then
                Return False
                Exit Function
            End If
        End If
        'definisce il parametro impostato con i secondi
        Dim TimeInt As Integer = CInt(NumSec) * NumCicli
        Dim Latit As Double
        Dim Longit As Double
        Dim Quota As Double
        Dim Counter As Integer
        'inizializza una form di ricerca precisione e un loop di controllo period
        Dim FrmMisura As New frm_misura
        FrmMisura.AnnullaMis = False
        FrmMisura.ForzaMis = False
        FrmMisura.ProgBar.Maximum = TimeInt + 1
        FrmMisura.ProgBar.Minimum = 0
        Counter = 0
        Latit = 0
        Longit = 0
        Quota = 0
        FormParent.Enabled = False
        TimerStatus.Enabled = False
        FrmMisura.Show(FormParent)
        'rimane nel loop fino all'ottenimento della precisione richiesta e di quanto stabilito sullo scarto di varianza
        'con conseguente ulteriore processo di misura continua o fino al'interruzione da parte dell'utente
        Do
            Thread.Sleep(100)
            If ((PrecXY <= SetPrecXY) And (PrecZ <= SetPrecZ)) Or (FrmMisura.ForzaMis = True) Or (ContrPrec = False) Then
                If (LatRad > 0 And LonRad > 0) Then
                    'imposta la finestra sullo stato raggiunto e inizia l'acquisizione dei dati utili per la media
                    FrmMisura.LblInfo.Text = "Precisione raggiunta, misura in corso ..."
                    FrmMisura.LblPrec.Text = "Precisione XY = " & Format(PrecXY, "0.000") & " ;  Precisione Z = " & Format(PrecZ, "0.000")
                    Select Case Fix
                        Case 0 : FrmMisura.lbl_fix.Text = "Posizione indeterminata"
                        Case 1 : FrmMisura.lbl_fix.Text = "Posizione autonoma"
                        Case 2 : FrmMisura.lbl_fix.Text = "DGPS fissato"
                        Case 3 : FrmMisura.lbl_fix.Text = "PPS Fissato"
                        Case 4 : FrmMisura.lbl_fix.Text = "RTK Fissato"
                        Case 5 : FrmMisura.lbl_fix.Text = "RTK Mobile"
                    End Select
                    FrmMisura.LbPdop.Text = "PDop = " & Format(PDop, "0.0")
                    FrmMisura.BtnForza.Enabled = False
                    Counter += 1
                    Latit = Latit + LatRad
                    Longit = Longit + LonRad
                    Quota += QtEll
                    If Counter <= TimeInt + 1 Then FrmMisura.ProgBar.Value = Counter
                    If Counter >= TimeInt Then
                        LatPto = Latit / Counter
                        LonPto = Longit / Counter
                        QtEllPto = Quota / Counter
                        FrmMisura.Close() : FrmMisura.Dispose() : FormParent.Enabled = True
                        TimerStatus.Enabled = True
                        If My.Settings.TipoConn = 0 Then PortCOM.DiscardInBuffer()
                        Return True
                        Exit Function
                    End If
                End If
            Else

                FrmMisura.LblInfo.Text = "Precisione NON raggiunta, attendere ..."
                FrmMisura.LblPrec.Text = "Precisione XY = " & Format(PrecXY, "0.000") & " ;  Precisione Z = " & Format(PrecZ, "0.000")
                Select Case Fix
                    Case 0 : FrmMisura.lbl_fix.Text = "Posizione indeterminata"
                    Case 1 : FrmMisura.lbl_fix.Text = "Posizione autonoma"
                    Case 2 : FrmMisura.lbl_fix.Text = "DGPS fissato"
                    Case 3 : FrmMisura.lbl_fix.Text = "PPS Fissato"
                    Case 4 : FrmMisura.lbl_fix.Text = "RTK Fissato"
                    Case 5 : FrmMisura.lbl_fix.Text = "RTK Mobile"
                End Select
                FrmMisura.LbPdop.Text = "PDop = " & Format(PDop, "0.0")
                FrmMisura.BtnForza.Enabled = True
            End If
            If FrmMisura.AnnullaMis = True Then
                FrmMisura.Close() : FrmMisura.Dispose() : FormParent.Enabled = True
                TimerStatus.Enabled = True
                If My.Settings.TipoConn = 0 Then PortCOM.DiscardInBuffer()
                Return False
                Exit Function
            End If
            Application.DoEvents()
        Loop
        Return False
    End Function
    '-entrate stringhe NMEA-
    '---------------------------------------------------------------------------------------------------------------------------
    Private Function get_checksum(ByVal stri As String) As String
        Dim i As Integer
        Dim ckx As Integer
        Dim s As String
        Dim length As Integer
        Dim pstart As Integer
        s = stri

        'Makes sure that there is no clutter in the
        'string s. All data before '$' is supposed to be ignored.

        If InStr(s, "@") <> 0 Then
            ' When the line contains "@", everything before "$" is dropped first.
            pstart = InStr(s, "$")
            s = Mid(s, pstart, Len(s))
        End If

        'checksum calculated from all characters between
        'but not including leading dollar ($) sign, and
        'the asterix (*) that begins the checksum value

        length = 1

        ' Summing starts after a leading "$". A line with no "*" is summed to its end.
        If Mid(s, 1, 1) = "$" Then length = 2

        i = InStr(s, "*")

        If i = 0 Then
            i = Len(s)
        Else
            i = i - 1
        End If

        For pstart = length To i
            ckx = ckx Xor Asc(Mid(s, pstart, 1))
        Next pstart
        ' For "$AB*03" the XOR runs over "A" (0x41) and "B" (0x42), giving 0x03. Hex returns "3",
        ' and the padding below makes it "03" so it matches the two-digit field.
        get_checksum = Hex(ckx)

        If Len(get_checksum) = 1 Then get_checksum = "0" & get_checksum
    End Function

    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim cr_array() As String = New String() {cr}
        StrEstr = StriTot.Split(cr_array, StringSplitOptions.None)
        Try
            ' Returns the field count. This is at least 1, since Split never returns an empty
            ' array. The fields are left in StrEstr, which every call overwrites. The catch covers
            ' a count above 32767.
            estrai = CShort(StrEstr.GetUpperBound(0) + 1)
        Catch ex As Exception
            estrai = 0
        End Try
    End Function

    Private Sub RiceviGeomax(ByVal NMEAstri As String)
        Dim Lun As Short
        Dim i As Short
        Dim TotStarPos As Short
        Dim TotGlonass As Short
        Dim TotSbass As Short
        Dim Sbas As Short
        Dim ModoFix As Short
        Dim PDop As Single
        Dim HDop As Single
        Dim VDop As Single

        'Toglie gli spazi vuoti
        NMEAstri = NMEAstri.Trim : NMEAstri = NMEAstri.Replace(vbCrLf, "")

        'controlla che la stringa sia stata allineata correttamente
        If NMEAstri <> "" AndAlso ((NMEAstri.StartsWith("$")) Or (NMEAstri.StartsWith("@"))) Then

            'controlla che non ci sia il carattere informativo del checksum e che sia tutto ok...viceversa non elabora anche nessun altro se c'è
            If ((NMEAstri.StartsWith("$")) = False) OrElse (NMEAstri.EndsWith(get_checksum(NMEAstri)) = True) Then

                'estrae le varibili da non utilizzare cappellandole
                NMEAstri = NMEAstri.Substring(3) : NMEAstri = NMEAstri.Substring(0, NMEAstri.IndexOf("*"))

                'estrae le stringhe utili ai fini dell'utilizzo
                Lun = estrai(",", NMEAstri)
                ' Lines starting with "@" skip the checksum test. "$" lines must end with the
                ' computed checksum, or they are dropped without notice. Substring(3) drops the
                ' first three characters, so "$GPGGA" and "$GNGGA" both become "GGA" and the
                ' talker id is ignored. Everything from "*" on is cut. A line without "*" makes
                ' Substring throw; the serial handler catches that by clearing its buffer and the
                ' position, and on the network path it ends the worker.
                Select Case StrEstr(0)
                    'estrae la latittudine, longitudine, quota ellissoidica e stato del fix
                    Case "GGA"
                        'controlla che la stringa sia completa, il valore del fix 
                        'e che sia stata prodotta dopo il fix
                        If Lun >= 15 AndAlso StrEstr(6).Trim <> "0" AndAlso ((Val(StrEstr(2)) <> 0) And (Val(StrEstr(4)) <> 0)) Then
                            ' Fields after trimming: 2 is latitude ddmm.mmmm, 4 is longitude
                            ' dddmm.mmmm, 6 is fix quality, 9 is height above mean sea level, 11
                            ' is geoid separation and 14 is the base station id. Lun >= 15 is what
                            ' makes index 14 readable. The hemisphere fields 3 and 5 are not read.
                            LatRad = NMEA_to_rad(StrEstr(2), 2)
                            LonRad = NMEA_to_rad(StrEstr(4), 3)
                            Fix = Convert.ToInt16(StrEstr(6))
                            idBase = StrEstr(14)
                            ' Height plus geoid separation gives the ellipsoidal height, e.g.
                            ' 120.5 + 47.3 = 167.8.
                            QtEll = Val(StrEstr(9)) + Val(StrEstr(11))
                        End If
                    Case "GST" 'estrae le precisioni
                        If Lun >= 9 Then
                            ' Fields 6 and 7 are the latitude and longitude standard deviations,
                            ' and horizontal precision is their quadratic sum: 0.012 and 0.016
                            ' give 0.020. Field 8 is the height deviation. The measure loops
                            ' compare both values with the requested precision.
                            PrecXY = Math.Sqrt((Val(StrEstr(6)) ^ 2) + (Val(StrEstr(7)) ^ 2))
                            PrecZ = Val(StrEstr(8))
                        End If
                    Case "GSA"
                        'check sulla stringa e controllo del fix
                        If Lun >= 18 AndAlso StrEstr(2) <> "1" Then
                            'estrae la modalità del fix
                            ModoFix = Convert.ToInt16(StrEstr(2))
                            ' Field 2 is the fix type, and "1" (no fix) was skipped above. Fields
                            ' 3 to 14 are satellite ids, and fields 15 to 17 are PDOP, HDOP and
                            ' VDOP. The locals PDop, HDop and VDop shadow the class fields of the
                            ' same name. The bare names hold the parsed values, and Me. reaches
                            ' the fields.
                            PDop = Convert.ToSingle(Val(StrEstr(15)))
                            HDop = Convert.ToSingle(Val(StrEstr(16)))
                            VDop = Convert.ToSingle(Val(StrEstr(17)))
                            'azzera i conteggi satelliti
                            TotStarPos = 0 : TotGlonass = 0 : TotSbass = 0
                            For i = 3 To 14
                                ' Ids 1-32 count as GPS, 33-64 as SBAS and above 64 as GLONASS.
                                ' Empty slots read as 0 and are not counted.
                                If (Val(StrEstr(i)) >= 1) And (Val(StrEstr(i)) <= 32) Then TotStarPos += 1
                                If (Val(StrEstr(i)) >= 33) And (Val(StrEstr(i)) <= 64) Then Sbas += 1
                                If Val(StrEstr(i)) > 64 Then TotGlonass += 1
                            Next
                            'inserisce le variabili complessive sugli stellitti osservabili
                            If TotStarPos > 0 Then SatGPS = TotStarPos
                            ' A count replaces the public value only when nonzero. A GSA line that
                            ' lists no satellite of one system therefore keeps that system's
                            ' previous count, so several GSA lines per epoch can each update their
                            ' own system.
                            If TotGlonass > 0 Then SatGlonass = TotGlonass
                            If Sbas > 0 Then SatSbass = Sbas
                            'inserisce le variabili DOP correnti
                            'controlla subito se non ci sono passaggi indesirati dovuti a intervallo di dati indefiniti
                            If PDop > 0 And PDop < 10 Then
                                ' A DOP outside the open range 0 to 10, including an empty field
                                ' read as 0, is replaced by 3.
                                Me.PDop = PDop
                            Else
                                Me.PDop = 3
                            End If
                            If HDop > 0 And HDop < 10 Then
                                Me.HDop = HDop
                            Else
                                Me.HDop = 3
                            End If
                            If VDop > 0 And VDop < 10 Then
                                Me.VDop = VDop
                            Else
                                Me.VDop = 3
                            End If
                            ' For example, HDOP 1.2 and VDOP 1.6 give 2.0.
                            GDop = Math.Sqrt((Me.HDop * Me.HDop) + (Me.VDop * Me.VDop))
                        End If
                    Case "GSV" 'controlla la messa in ricezione
                        ' Field 3 is the number of satellites in view, and zero clears the
                        ' position at once. A non-numeric field makes Convert.ToInt16 throw, which
                        ' is handled by the caller.
                        If (StrEstr(3).Trim <> "") AndAlso Convert.ToInt16(StrEstr(3)) = 0 Then
                            Fix = 0 : LatRad = 0 : LonRad = 0 : QtEll = 0 'resetta i parametri di stato attuale
                        End If
                    Case "REF" 'coordinate della stazione basa
                        If Lun >= 3 Then
                            ' Base coordinates arrive in degrees and are stored in radians, so
                            ' 45.51° becomes about 0.7943.
                            LatBase = Val(StrEstr(1)) * Math.PI / 180
                            LonBase = Val(StrEstr(2)) * Math.PI / 180
                            QtEllBase = Val(StrEstr(3))
                        End If
                    Case "VCV" 'matrice varianza covarianza per la valutazione dello scarto
                        If Lun >= 9 Then
                            ' Fields 1, 2, 3, 5, 6 and 9 are the upper-triangle positions when
                            ' nine values are read row by row as a 3x3 matrix. Fields 4, 7 and 8
                            ' are not kept. Index 0 of MatrixVarCov is never written and stays 0.
                            MatrixVarCov(1) = Val(StrEstr(1))
                            MatrixVarCov(2) = Val(StrEstr(2))
                            MatrixVarCov(3) = Val(StrEstr(3))
                            MatrixVarCov(4) = Val(StrEstr(5))
                            MatrixVarCov(5) = Val(StrEstr(6))
                            MatrixVarCov(6) = Val(StrEstr(9))
                        End If
                    Case "SS" 'risposta ai comandi
                        Select Case StrEstr(1)
                            Case "GET"
                                Select Case StrEstr(2)
                                    Case "DEVICE.POWER_LEVEL"
                                        ' Field 4 of a GET DEVICE.POWER_LEVEL reply is the battery
                                        ' value. Requests sent without waiting get their answer
                                        ' here.
                                        ChargeBatt = StrEstr(4)
                                End Select
                        End Select
                End Select
            End If
        End If

    End Sub

    Private Sub RiceviObsato(ByVal NMEAstri As String)
        Dim Lun As Short
        Dim i As Short
        Dim TotStarPos As Short
        Dim TotGlonass As Short
        Dim TotSbass As Short
        Dim Sbas As Short
        Dim ModoFix As Short
        Dim PDop As Single
        Dim HDop As Single
        Dim VDop As Single

        'Toglie gli spazi vuoti
        NMEAstri = NMEAstri.Trim : NMEAstri = NMEAstri.Replace(vbCrLf, "")

        'controlla che la stringa sia stata allineata correttamente
        If NMEAstri <> "" AndAlso ((NMEAstri.StartsWith("$")) Or (NMEAstri.StartsWith("@"))) Then

            'controlla che non ci sia il carattere informativo del checksum e che sia tutto ok...viceversa non elabora anche nessun altro se c'è
            If ((NMEAstri.StartsWith("$")) = False) OrElse (NMEAstri.EndsWith(get_checksum(NMEAstri)) = True) Then

                'estrae le varibili da non utilizzare cappellandole
                NMEAstri = NMEAstri.Substring(3) : NMEAstri = NMEAstri.Substring(0, NMEAstri.IndexOf("*"))

                'estrae le stringhe utili ai fini dell'utilizzo
                Lun = estrai(",", NMEAstri)
                Select Case StrEstr(0)
                    'estrae la latittudine, longitudine, quota ellissoidica e stato del fix
                    Case "GGA"
                        'controlla che la stringa sia completa, il valore del fix 
                        'e che sia stata prodotta dopo il fix
                        If Lun >= 15 AndAlso StrEstr(6).Trim <> "0" AndAlso ((Val(StrEstr(2)) <> 0) And (Val(StrEstr(4)) <> 0)) Then
                            LatRad = NMEA_to_rad(StrEstr(2), 2)
                            LonRad = NMEA_to_rad(StrEstr(4), 3)
                            Fix = Convert.ToInt16(StrEstr(6))
                            idBase = StrEstr(14)
                            QtEll = Val(StrEstr(9)) + Val(StrEstr(11))
                        End If

                    Case "GST" 'estrae le precisioni
                        If Lun >= 9 Then
                            PrecXY = Math.Sqrt((Val(StrEstr(6)) ^ 2) + (Val(StrEstr(7)) ^ 2))
                            PrecZ = Val(StrEstr(8))
                        End If

                    Case "GSA"
                        'check sulla stringa e controllo del fix
                        If Lun >= 18 AndAlso StrEstr(2) <> "1" Then
                            'estrae la modalità del fix
                            ModoFix = Convert.ToInt16(StrEstr(2))
                            PDop = Convert.ToSingle(Val(StrEstr(15)))
                            HDop = Convert.ToSingle(Val(StrEstr(16)))
                            VDop = Convert.ToSingle(Val(StrEstr(17)))
                            'azzera i conteggi satelliti
                            TotStarPos = 0 : TotGlonass = 0 : TotSbass = 0
                            For i = 3 To 14
                                If (Val(StrEstr(i)) >= 1) And (Val(StrEstr(i)) <= 32) Then TotStarPos += 1
                                If (Val(StrEstr(i)) >= 33) And (Val(StrEstr(i)) <= 64) Then Sbas += 1
                                If Val(StrEstr(i)) > 64 Then TotGlonass += 1
                            Next
                            'inserisce le variabili complessive sugli stellitti osservabili
                            If TotStarPos > 0 Then SatGPS = TotStarPos
                            If TotGlonass > 0 Then SatGlonass = TotGlonass
                            If Sbas > 0 Then SatSbass = Sbas
                            'inserisce le variabili DOP correnti
                            'controlla subito se non ci sono passaggi indesirati dovuti a intervallo di dati indefiniti
                            If PDop > 0 And PDop < 10 Then
                                Me.PDop = PDop
                            Else
                                Me.PDop = 3
                            End If
                            If HDop > 0 And HDop < 10 Then
                                Me.HDop = HDop
                            Else
                                Me.HDop = 3
                            End If
                            If VDop > 0 And VDop < 10 Then
                                Me.VDop = VDop
                            Else
                                Me.VDop = 3
                            End If
                            GDop = Math.Sqrt((Me.HDop * Me.HDop) + (Me.VDop * Me.VDop))
                        End If

                    Case "GSV" 'controlla la messa in ricezione
                        If (StrEstr(3).Trim <> "") AndAlso Convert.ToInt16(StrEstr(3)) = 0 Then
                            Fix = 0 : LatRad = 0 : LonRad = 0 : QtEll = 0 'resetta i parametri di stato attuale
                        End If

                    Case "REF" 'coordinate della stazione basa
                        If Lun >= 3 Then
                            LatBase = Val(StrEstr(1)) * Math.PI / 180
                            LonBase = Val(StrEstr(2)) * Math.PI / 180
                            QtEllBase = Val(StrEstr(3))
                        End If

                    Case "VCV" 'matrice varianza covarianza per la valutazione dello scarto
                        If Lun >= 9 Then
                            MatrixVarCov(1) = Val(StrEstr(1))
                            MatrixVarCov(2) = Val(StrEstr(2))
                            MatrixVarCov(3) = Val(StrEstr(3))
                            MatrixVarCov(4) = Val(StrEstr(5))
                            MatrixVarCov(5) = Val(StrEstr(6))
                            MatrixVarCov(6) = Val(StrEstr(9))
                        End If

                    Case "SS" 'risposta ai comandi
                        Select Case StrEstr(1)
                            Case "GET"
                                Select Case StrEstr(2)
                                    Case "DEVICE.POWER_LEVEL"
                                        ChargeBatt = StrEstr(4)
                                End Select
                        End Select

                End Select
            End If
        End If
    End Sub

    Private Sub RiceviNMEAGenerico(ByVal NMEAstri As String)
        'elabora le stringhe NMEA
        Dim Lun As Short
        Dim i As Short
        Dim TotStarPos As Short
        Dim TotGlonass As Short
        Dim TotSbass As Short
        Dim Sbas As Short
        Dim ModoFix As Short
        Dim PDop As Single
        Dim HDop As Single
        Dim VDop As Single

        'Toglie gli spazi vuoti
        NMEAstri = NMEAstri.Trim : NMEAstri = NMEAstri.Replace(vbCrLf, "")

        'controlla che la stringa sia stata allineata correttamente
        If NMEAstri <> "" AndAlso ((NMEAstri.StartsWith("$")) Or (NMEAstri.StartsWith("@"))) Then

            'controlla che non ci sia il carattere informativo del checksum e che sia tutto ok...viceversa non elabora anche nessun altro se c'è
            If ((NMEAstri.StartsWith("$")) = False) OrElse (NMEAstri.EndsWith(get_checksum(NMEAstri)) = True) Then

                'estrae le varibili da non utilizzare cappellandole
                NMEAstri = NMEAstri.Substring(3) : NMEAstri = NMEAstri.Substring(0, NMEAstri.IndexOf("*"))

                'estrae le stringhe utili ai fini dell'utilizzo
                Lun = estrai(",", NMEAstri)
                ' Same trimming and checksum rules as in RiceviGeomax. There are no REF, VCV or SS
                ' cases, so base data and MatrixVarCov are never updated on this path.
                Select Case StrEstr(0)
                    'estrae la latittudine , longitudine , quota ellissoidica e stato del fix
                    Case "GGA"
                        'controlla che la stringa sia completa, il valore del fix e che sia stata prodotta dopo il fix
                        If Lun >= 15 AndAlso StrEstr(6).Trim <> "0" AndAlso ((Val(StrEstr(2)) <> 0) And (Val(StrEstr(4)) <> 0)) Then
                            'accetta una misura come valida solo se reiterata per NumCicli volte
                            NumSiPos += 1
                            ' Accepts a position only after NumCicli (10) valid GGA lines have
                            ' been counted since the last loss. An invalid GGA does not reset the
                            ' count, so the 10 need not be consecutive. After acceptance NumSiPos
                            ' is held at NumCicli, so every later valid GGA is applied at once.
                            If NumSiPos < NumCicli Then Exit Sub
                            LatRad = NMEA_to_rad(StrEstr(2), 2)
                            LonRad = NMEA_to_rad(StrEstr(4), 3)
                            Fix = Convert.ToInt16(StrEstr(6))
                            idBase = StrEstr(14)
                            ' Generic NMEA carries no base message, so the base coordinates are
                            ' zeroed with every accepted position.
                            LatBase = 0
                            LonBase = 0
                            QtEllBase = 0
                            QtEll = Val(StrEstr(9)) + Val(StrEstr(11))
                            'assegnata la posizione valida resetta il contatore
                            'di posizione non attiva e posizione attiva
                            NumNoPos = 0 : NumSiPos = NumCicli
                        End If
                    Case "GST"
                        'estrae le precisioni
                        If Lun >= 9 Then
                            PrecXY = Math.Sqrt((Val(StrEstr(6)) ^ 2) + (Val(StrEstr(7)) ^ 2))
                            PrecZ = Val(StrEstr(8))
                        End If
                    Case "GSA"
                        'check sulla stringa e controllo del fix
                        If Lun >= 18 AndAlso StrEstr(2) <> "1" Then
                            'estrae la modalità del fix
                            ModoFix = Convert.ToInt16(StrEstr(2))
                            PDop = Convert.ToSingle(Val(StrEstr(15)))
                            HDop = Convert.ToSingle(Val(StrEstr(16)))
                            VDop = Convert.ToSingle(Val(StrEstr(17)))
                            'azzera i conteggi satelliti
                            TotStarPos = 0 : TotGlonass = 0 : TotSbass = 0
                            For i = 3 To 14
                                If (Val(StrEstr(i)) >= 1) And (Val(StrEstr(i)) <= 32) Then TotStarPos += 1
                                If (Val(StrEstr(i)) >= 33) And (Val(StrEstr(i)) <= 64) Then Sbas += 1
                                If Val(StrEstr(i)) > 64 Then TotGlonass += 1
                            Next
                            'inserisce le variabili complessive sugli stellitti osservabili
                            If TotStarPos > 0 Then SatGPS = TotStarPos
                            If TotGlonass > 0 Then SatGlonass = TotGlonass
                            If Sbas > 0 Then SatSbass = Sbas
                            'inserisce le variabili DOP correnti
                            'controlla subito se non ci sono passaggi indesirati dovuti a intervallo di dati indefiniti
                            If PDop > 0 And PDop < 10 Then
                                Me.PDop = PDop
                            Else
                                Me.PDop = 3
                            End If
                            If HDop > 0 And HDop < 10 Then
                                Me.HDop = HDop
                            Else
                                Me.HDop = 3
                            End If
                            If VDop > 0 And VDop < 10 Then
                                Me.VDop = VDop
                            Else
                                Me.VDop = 3
                            End If
                            GDop = Math.Sqrt((Me.HDop * Me.HDop) + (Me.VDop * Me.VDop))
                        End If

                    Case "GSV"
                        'controlla la messa in ricezione
                        If (StrEstr(3).Trim <> "") Then
                            If Convert.ToInt16(StrEstr(3)) = 0 Then
                                'accetta una perdita di posizione solo se reiterata per NumCicli volte
                                NumNoPos += 1
                                ' Clears the position only after NumCicli GSV lines reporting zero
                                ' satellites. Each accepted GGA sets NumNoPos back to 0. Holding
                                ' NumNoPos at NumCicli stops it growing, and any later zero report
                                ' then clears at once. Setting NumSiPos to 0 forces a fresh run of
                                ' 10 valid GGA lines before a position is shown again.
                                If NumNoPos >= NumCicli Then
                                    Fix = 0 : LatRad = 0 : LonRad = 0 : QtEll = 0 'resetta i parametri di stato attuale
                                    NumNoPos = NumCicli
                                    NumSiPos = 0
                                End If
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

    Private Function NMEA_to_rad(ByVal ang As String, ByVal dec As Short) As Double
        'estrae i gradi con i decimali 
        If ang.Length < 6 Then
            ' Fewer than 6 characters returns 0, which the measure loops treat as no position.
            NMEA_to_rad = 0 : Exit Function
        End If
        Dim Gra As Short
        Dim Minu As Double
        ' dec is the number of degree digits: 2 for latitude and 3 for longitude. "4530.6000"
        ' gives 45 + 30.6 / 60 = 45.51°, and dividing by 180/π gives about 0.7943 rad. Hemisphere
        ' is not an input, so the result is never negative.
        Gra = Val(ang.Substring(0, dec))
        Minu = Val(ang.Substring(dec))
        Minu = Minu / 60
        NMEA_to_rad = (Gra + Minu) / 57.29577951308232
    End Function
    '-apre la pagina web di info sull'antenna EMLID-
    '-------------------------------------------------------------------------------------------------------------------------------
    Private Sub InfoEmlid()
        'apre una pagina web di info su antenna emlid
        System.Diagnostics.Process.Start("http://" + IpAntPub)
    End Sub


    '-GESTISCE IL DISPOSE DELLA CLASSE-
    '------------------------------------------------------------------------------------------------------------------------------
    Private disposedValue As Boolean 'impostargli valore false di default

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            Try
                ' The network reader is told to stop quietly before the log it writes is closed.
                IpAntPub = ""
                NMEA_Async.CancelAsync()
                ' Handlers are detached first so no further DataReceived or Tick call runs during
                ' teardown.
                RemoveHandler PortCOM.DataReceived, AddressOf PortCOM_DataReceived
                RemoveHandler PortCOM.ErrorReceived, AddressOf PortCOM_ErrorReceived
                RemoveHandler TimerStatus.Tick, AddressOf TimerStatus_Tick
                RemoveHandler TimerVerConn.Tick, AddressOf TimerVerConn_Tick
                RemoveHandler NMEA_Async.DoWork, AddressOf NMEA_Async_DoWork
                PortCOM.Dispose()
                TimerStatus.Enabled = False
                TimerStatus.Dispose()
                TimerVerConn.Enabled = False
                TimerVerConn.Dispose()
                If ErrLog = False Then
                    FileLogGPS.Close()
                    FileLogGPS.Dispose()
                End If
                NMEA_Async.Dispose()
                StrEstr = Nothing
            Catch ex As Exception

            End Try
        End If
        ' disposedValue is set even if teardown threw, so a second Dispose does nothing.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
