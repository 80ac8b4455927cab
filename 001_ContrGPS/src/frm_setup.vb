''' <summary>
''' Provides the setup dialog for a receiver controller. It loads and saves serial and WiFi
''' connection settings through My.Settings, and it manages three folders of text files under
''' ThpResDir\Controller: profiles (.prf), GPRS providers (.pro), and Ntrip servers (.snt) together
''' with their downloaded mountpoint lists (.mou). Programming a receiver reads the selected profile
''' and opens the serial port. It then sends each line after the "[start setup]" marker and waits
''' for a CRLF-terminated reply, which the DataReceived handler appends to the shared InData buffer
''' under InDataLock. Mountpoints are fetched by a plain HTTP request over a TCP socket. ThpResDir
''' and ThpTempDir must be set before the form loads, because Load builds every list from them.
''' </summary>
Public Class frm_setup

    ''' <summary>
    ''' Root folder under which the Controller\Profili, Controller\GPRSprov and Controller\Ntrip
    ''' subfolders are looked up. It is also handed on to the profile editor and to the text editor
    ''' form.
    ''' </summary>
    Public ThpResDir As String  'percorso di tutte le risorse valide
    ''' <summary>
    ''' Folder that receives loggnsscfg.txt. Every programming run recreates this file, and
    ''' MostraLog opens it afterwards.
    ''' </summary>
    Public ThpTempDir As String  'percorso dei file temporanei (nella cartella Temp di windows)
    ''' <summary>
    ''' When true, Load moves the form to the top of the screen, and clicking any of the listed text
    ''' boxes launches the on-screen keyboard. The value is also passed on to frm_prof.
    ''' </summary>
    Public Property TabletMode As Boolean 'impostato a true se in modalità Tablet
    ''' <summary>
    ''' Text that the serial event thread appends and ReadAnswer consumes one CRLF-terminated line
    ''' at a time from the front. ProgrammaAntenna resets it to empty before each run.
    ''' </summary>
    Private InData As String    'stringa ricevuta via seriale
    ''' <summary>
    ''' Guards InData, because SerialPort_DataReceived runs on a serial worker thread while
    ''' ReadAnswer polls on the UI thread.
    ''' </summary>
    Private ReadOnly InDataLock As New Object
    ''' <summary>
    ''' Set by SerialPort_ErrorReceived and cleared only at the start of ProgrammaAntenna. Once set,
    ''' ReadAnswer returns at once and the run stops with an error message.
    ''' </summary>
    Private ErrCom As Boolean   'vale true se durante la ricezione ci sono stati errori

    ''' <summary>
    ''' Fills the choice lists and configures the two grids. The port list is taken only here, so a
    ''' port that appears later shows up only when the form is created again.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Leggere i nomi delle porte COM e caricarli nel controllo lista apposito
        Dim ListaCom() As String = System.IO.Ports.SerialPort.GetPortNames()
        ' The selected port name is later copied verbatim into SerialPort.PortName by
        ' OpenComunication.
        Dim NomeCom As String
        lst_porta.Items.Clear()
        For Each NomeCom In ListaCom
            lst_porta.Items.Add(NomeCom)
        Next
        ' Baud rates are stored as text. SalvaImpostazioni converts them with Convert.ToInt32 and
        ' OpenComunication with Val, so entries must stay purely numeric.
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
        lst_baud.Items.Add("57600")
        lst_baud.Items.Add("115200")
        lst_baud.Items.Add("128000")
        lst_baud.Items.Add("256000")
        ' Data bit choices become SerialPort.DataBits through Val in OpenComunication, for example
        ' "8" becomes 8.
        lst_dati.Items.Clear()
        lst_dati.Items.Add("4")
        lst_dati.Items.Add("5")
        lst_dati.Items.Add("6")
        lst_dati.Items.Add("7")
        lst_dati.Items.Add("8")
        ' Single-letter parity codes. OpenComunication maps E, M, N, O and S to the Even, Mark,
        ' None, Odd and Space members of the Parity enum.
        lst_par.Items.Clear()
        lst_par.Items.Add("E")
        lst_par.Items.Add("M")
        lst_par.Items.Add("N")
        lst_par.Items.Add("O")
        lst_par.Items.Add("S")
        ' Stop bit choices. OpenComunication has cases only for "1", "1.5" and "2", so choosing
        ' "0" leaves the port's StopBits as it was.
        lst_stop.Items.Clear()
        lst_stop.Items.Add("0")
        lst_stop.Items.Add("1")
        lst_stop.Items.Add("1.5")
        lst_stop.Items.Add("2")
        ' The profile grid has two columns, file name and creation time, both filled by
        ' CaricaProfili. With MultiSelect off, SelectedItems holds at most one item, so the loops
        ' over it below act on that single row.
        ListProfili.View = View.Details
        ListProfili.FullRowSelect = True
        ListProfili.GridLines = True
        ListProfili.MultiSelect = False
        ListProfili.Columns.Add("Nome profilo", 200, HorizontalAlignment.Left)
        ListProfili.Columns.Add("Data e Ora creazione", 150, HorizontalAlignment.Left)

        'Impostazioni griglia Ntrip
        ListNTrip.View = View.Details
        ' The second Ntrip column is filled by CaricaNtrip with "Presenti" or "NON scaricati",
        ' depending on whether a matching .mou file exists.
        ListNTrip.FullRowSelect = True
        ListNTrip.GridLines = True
        ListNTrip.MultiSelect = False
        ListNTrip.Columns.Add("Server", 180, HorizontalAlignment.Left)
        ListNTrip.Columns.Add("Mountpoints", 105, HorizontalAlignment.Left)

    End Sub

    ''' <summary>
    ''' Copies the saved settings into the controls. It runs from Load before the lists are filled,
    ''' so the fields show the last saved values.
    ''' </summary>
    Private Sub CaricaImpostazioni()
        'Controllo COM
        lst_porta.Text = My.Settings.COM_Name
        lst_baud.Text = My.Settings.Baud.ToString.Trim
        lst_dati.Text = My.Settings.DataBits.ToString.Trim
        lst_par.Text = My.Settings.Parity
        lst_stop.Text = My.Settings.StopBits
        TxtTimeout.Text = My.Settings.COMTimeout.ToString.Trim
        op_xon.Checked = My.Settings.OpXon
        op_rts.Checked = My.Settings.OpRTS
        op_dtr.Checked = My.Settings.OpDTR
        'WiFi
        TxtMacAd.Text = My.Settings.MacAdAntenna
        TxtPortaIp.Text = My.Settings.IpPorta.ToString.Trim
        TxtHostKey.Text = My.Settings.HostKey
        TxtWiFiTimeout.Text = My.Settings.WiFiTimeout.ToString.Trim
        ' TipoConn 0 shows the Bluetooth panel, and any other value shows the WiFi panel. This
        ' mirrors the 0/1 value written by SalvaImpostazioni.
        If My.Settings.TipoConn = 0 Then
            OpBlue.Checked = True
            PanBlue.Visible = True
            PanWiFi.Visible = False
        Else
            OpWiFi.Checked = True
            PanBlue.Visible = False
            PanWiFi.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on every Deactivate, which includes opening a MessageBox or a child dialog, and after
    ''' each programming run. Settings are not saved while a numeric field is empty or invalid.
    ''' </summary>
    Private Sub SalvaImpostazioni()
        ' Conversions run in order, so values assigned before the first failing one stay changed
        ' in memory even though Save is skipped. A later successful Save would persist them too.
        Try
            'Controllo COM
            My.Settings.COM_Name = lst_porta.Text
            ' Baud must parse as Int32. Text such as "9600 " is accepted, because Convert trims
            ' surrounding whitespace.
            My.Settings.Baud = Convert.ToInt32(lst_baud.Text)
            My.Settings.DataBits = Convert.ToInt16(lst_dati.Text)
            My.Settings.Parity = lst_par.Text
            My.Settings.StopBits = lst_stop.Text
            ' The serial timeout must fit an Int16. ReadAnswer multiplies it by 6 to get the
            ' seconds it waits.
            My.Settings.COMTimeout = Convert.ToInt16(TxtTimeout.Text)
            My.Settings.OpXon = op_xon.Checked
            My.Settings.OpRTS = op_rts.Checked
            My.Settings.OpDTR = op_dtr.Checked
            'WiFi
            My.Settings.MacAdAntenna = TxtMacAd.Text.Trim
            My.Settings.IpPorta = Convert.ToInt32(TxtPortaIp.Text)
            My.Settings.HostKey = TxtHostKey.Text.Trim
            ' A WiFi timeout outside 5 to 600 is replaced in the text box by 30 before saving, so
            ' "3" is saved as 30. A value beyond the Int16 range, such as "40000", throws
            ' OverflowException instead, and nothing is saved.
            If Convert.ToInt16(TxtWiFiTimeout.Text) < 5 Or Convert.ToInt16(TxtWiFiTimeout.Text) > 600 Then TxtWiFiTimeout.Text = 30
            My.Settings.WiFiTimeout = Convert.ToInt16(TxtWiFiTimeout.Text)
            ' Stores 0 for Bluetooth and 1 for WiFi, the two values CaricaImpostazioni
            ' distinguishes.
            If OpBlue.Checked Then My.Settings.TipoConn = 0 Else My.Settings.TipoConn = 1
            ' Persists every My.Settings value at once, including ProfiloCorr and AntennaType,
            ' which ImpostaProfiloCorrente only sets in memory.
            My.Settings.Save()
        Catch ex As FormatException
        Catch ex As OverflowException
        End Try
    End Sub

    Private Sub VerificaIP(ByRef StriIP)
        If StriIP = "" Then
            StriIP = "0.0.0.0"
        Else
            StriIP = StriIP.replace(" ", "").replace(",", ".").replace(":", ".").replace(";", ".")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the profile grid from the *.prf files. The file named by My.Settings.ProfiloCorr
    ''' gets the "selezionato" image from ImageList, so the current profile stands out.
    ''' </summary>
    Private Sub CaricaProfili()

        Dim numfile As Short, nomefile As String
        ' COMPILO LA LISTA DEI FILE PROFILI PRESENTI NELLA CARTELLA
        If Not System.IO.Directory.Exists(ThpResDir & "\Controller\Profili") Then
            ' When the folder is missing, the grid is left untouched rather than cleared.
            MessageBox.Show("Percorso profili non trovato, ripetere l'installazione del programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            Dim mycartella As New System.IO.DirectoryInfo(ThpResDir & "\Controller\Profili") '([FILE LOCALE SU PC])
            Dim arrFiles() As System.IO.FileInfo = mycartella.GetFiles("*.prf")
            'Creo la lista dei file dell'indice generale
            ListProfili.SmallImageList = ImageList
            ListProfili.Items.Clear()
            ' numfile tracks the 1-based count of rows added, so numfile - 1 is the index of the
            ' row just added. For the third file that index is 2.
            numfile = 0
            For Each myFi As System.IO.FileInfo In arrFiles
                numfile = numfile + 1
                nomefile = myFi.Name
                ' Compares the full file name including ".prf", which is the form
                ' ImpostaProfiloCorrente stores.
                If nomefile = My.Settings.ProfiloCorr Then
                    ListProfili.Items.Add(nomefile, "selezionato")
                Else
                    ListProfili.Items.Add(nomefile)
                End If
                ' Adds the file's creation time as the second column, converted to text by the
                ' implicit Date-to-String conversion.
                ListProfili.Items(numfile - 1).SubItems.Add(myFi.CreationTime)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Lists the *.pro file names, extension included. VisualizzaProvider and CancellaProvider
    ''' rebuild the path from that exact text.
    ''' </summary>
    Private Sub CaricaProviders()

        Dim mycartella As System.IO.DirectoryInfo, arrFiles() As System.IO.FileInfo
        Dim myFi As System.IO.FileInfo, numfile As Short
        Dim nomefile As String

        ' COMPILO LA LISTA DEI FILE PRESENTI NELLA CARTELLA
        If Not System.IO.Directory.Exists(ThpResDir & "\Controller\GPRSprov") Then
            ' A missing folder leaves the provider list as it was.
            MessageBox.Show("Percorso providers GPRS non trovato, ripetere l'installazione del programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            mycartella = New System.IO.DirectoryInfo(ThpResDir & "\Controller\GPRSprov")
            '([FILE LOCALE SU PC])
            arrFiles = mycartella.GetFiles("*.pro")
            'Creo la lista dei file dell'indice generale
            ListProvider.Items.Clear()
            numfile = 0
            For Each myFi In arrFiles
                numfile = numfile + 1
                nomefile = myFi.Name
                ' Only the name is listed. The provider's data is read from the file when the
                ' entry is clicked.
                ListProvider.Items.Add(nomefile)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Lists the *.snt files and marks each one by whether the .mou file with the same base name
    ''' exists. It also clears the entry fields, so every caller that reloads the list leaves the
    ''' fields empty.
    ''' </summary>
    Private Sub CaricaNtrip()

        Dim mycartella As System.IO.DirectoryInfo, arrFiles() As System.IO.FileInfo
        Dim myFi As System.IO.FileInfo, numfile As Short
        Dim nomefile As String

        ' COMPILO LA LISTA DEI FILE PRESENTI NELLA CARTELLA
        If Not System.IO.Directory.Exists(ThpResDir & "\Controller\Ntrip") Then
            ' A missing folder skips the list refresh, but the entry fields below are still
            ' cleared.
            MessageBox.Show("Percorso server Ntrip non trovato, ripetere l'installazione del programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            mycartella = New System.IO.DirectoryInfo(ThpResDir & "\Controller\Ntrip")
            '([FILE LOCALE SU PC])
            arrFiles = mycartella.GetFiles("*.snt")
            'Creo la lista dei file dell'indice generale
            ListNTrip.Items.Clear()
            numfile = 0
            For Each myFi In arrFiles
                numfile = numfile + 1
                nomefile = myFi.Name
                ListNTrip.Items.Add(nomefile)
                ' The mountpoint path is the server path with ".snt" replaced by ".mou", the same
                ' rule ScaricaMountPoints and EliminaServerNtrip use.
                If System.IO.File.Exists(myFi.FullName.Replace(".snt", ".mou")) Then
                    ListNTrip.Items(numfile - 1).SubItems.Add("Presenti")
                Else
                    ListNTrip.Items(numfile - 1).SubItems.Add("NON scaricati")
                End If
            Next
        End If
        'Carico le impostazioni per aggiunta vuote
        TxtServerNtrip.Text = ""
        TxtIPNtrip.Text = ""
        TxtPorta.Text = ""
        TxtUserNtrip.Text = ""
        TxtPwdNtrip.Text = ""

    End Sub

    ''' <summary>
    ''' Marks the selected profile as current. It stores the file name in ProfiloCorr and the file's
    ''' first line in AntennaType, then redraws the list so the icon moves. Nothing is saved to disk
    ''' here; SalvaImpostazioni does that.
    ''' </summary>
    Private Sub ImpostaProfiloCorrente()
        If ListProfili.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un profilo dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim nomefile As String, riga As String, i As Int16
        For i = 0 To ListProfili.SelectedItems.Count - 1
            nomefile = ListProfili.SelectedItems(i).Text
            ' If the selected file no longer exists, the settings stay unchanged, but the list is
            ' still rebuilt.
            If System.IO.File.Exists(ThpResDir & "\Controller\Profili\" & nomefile) Then
                Using streamfile As New System.IO.StreamReader(ThpResDir & "\Controller\Profili\" & nomefile, System.Text.Encoding.Default)
                    Try
                        ' The first line of a profile holds the antenna type. For an empty file,
                        ' ReadLine returns Nothing and that becomes AntennaType.
                        riga = streamfile.ReadLine()
                        My.Settings.ProfiloCorr = nomefile
                        My.Settings.AntennaType = riga
                        Exit For
                    Catch ex As Exception
                        MessageBox.Show("Dati profilo incompleti/corrotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit For
                    End Try
                End Using
            End If
        Next
        ' Rebuilding the list clears and re-adds every row, so the user's selection is lost after
        ' this call.
        CaricaProfili()
    End Sub

    ''' <summary>
    ''' Opens frm_prof modally in create mode, with BtnConf shown. The list is reloaded only when
    ''' the dialog reports that it was not cancelled.
    ''' </summary>
    Private Sub NuovoProfilo()
        'visualizzo il form edit
        Dim frmprof As New frm_prof()
        frmprof.ThpResDir = ThpResDir
        frmprof.TabletMode = TabletMode
        frmprof.BtnConf.Visible = True
        frmprof.CaricaDati()
        frmprof.ShowDialog()
        ' AnnullaProf true means the user cancelled, so there is nothing to refresh.
        If (frmprof.AnnullaProf = True) Then

        Else
            'Aggiorno la lista dei profili
            CaricaProfili()
        End If
        ' Disposed explicitly, because a form shown with ShowDialog is not disposed when it
        ' closes.
        frmprof.Dispose()
    End Sub

    ''' <summary>
    ''' Opens frm_prof in edit mode. The name box is locked to the file name without ".prf", and the
    ''' editor's fields are filled from the key|value lines between the first line and "[start
    ''' setup]". CaricaDati runs before the fields are assigned from the file.
    ''' </summary>
    Private Sub ModificaProfilo()
        If ListProfili.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un profilo dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim frmprof As New frm_prof()
        frmprof.ThpResDir = ThpResDir
        frmprof.TabletMode = TabletMode
        frmprof.BtnModifProf.Visible = True
        frmprof.CaricaDati()
        Dim nomefile As String, riga As String, i As Int16
        For i = 0 To ListProfili.SelectedItems.Count - 1
            nomefile = ListProfili.SelectedItems(i).Text
            ' Only the first ".prf" occurrence matters in practice, but Replace removes every
            ' occurrence of ".prf" in the name.
            frmprof.TxtProfilo.Text = nomefile.Replace(".prf", "")
            frmprof.TxtProfilo.Enabled = False
            If System.IO.File.Exists(ThpResDir & "\Controller\Profili\" & nomefile) Then
                Using streamfile As New System.IO.StreamReader(ThpResDir & "\Controller\Profili\" & nomefile, System.Text.Encoding.Default)
                    Try
                        ' Skips the antenna-type line, which has no key|value form.
                        riga = streamfile.ReadLine()
                        Do Until streamfile.EndOfStream
                            riga = streamfile.ReadLine()
                            ' Lines from the marker onward are receiver commands for
                            ' ProgrammaAntenna, not editor fields.
                            If riga = "[start setup]" Then Exit Do
                            ' The key is the text before the first "|" and the value is everything
                            ' after it, so "hminsat|10" puts "10" in TxtHMinSat. A line without
                            ' "|" makes Substring throw, which shows the corrupt-data message.
                            ' Keys not listed are ignored.
                            Select Case riga.Substring(0, riga.IndexOf("|"))
                                Case "gps"
                                    frmprof.ListGPS.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "modo"
                                    frmprof.ListModo.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "rtk"
                                    frmprof.ListRTK.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "provider"
                                    frmprof.ListProvider.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "ntrip"
                                    frmprof.ListNtrip.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "mountpoint"
                                    frmprof.LblMount.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "formato"
                                    frmprof.LblFormato.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "tiporete"
                                    frmprof.ListTipoRete.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "freqagg"
                                    frmprof.ListFreqAgg.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "hminsat"
                                    frmprof.TxtHMinSat.Text = riga.Substring(riga.IndexOf("|") + 1) : Exit Select
                                Case "glonass"
                                    ' The glonass value must be text Convert.ToBoolean accepts,
                                    ' such as "True" or "False". Anything else raises
                                    ' FormatException and shows the corrupt-data message.
                                    frmprof.OpGlonass.Checked = Convert.ToBoolean(riga.Substring(riga.IndexOf("|") + 1)) : Exit Select
                            End Select
                        Loop
                        Exit For
                    Catch ex As Exception
                        MessageBox.Show("Dati profilo incompleti/corrotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit For
                    End Try
                End Using
            End If
        Next
        ' The dialog opens even if the file was missing or parsing stopped early, showing
        ' whichever fields were filled.
        frmprof.ShowDialog()
        If (frmprof.AnnullaProf = True) Then

        Else
            'Aggiorno la lista dei profili
            CaricaProfili()
        End If
        frmprof.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes the selected profile file after a Yes/No confirmation. The loop stops after the
    ''' first selected file that exists, whatever the answer.
    ''' </summary>
    Private Sub RimuoviProfilo()
        If ListProfili.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un profilo dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim nomefile As String, i As Int16
        For i = 0 To ListProfili.SelectedItems.Count - 1
            nomefile = ListProfili.SelectedItems(i).Text
            If System.IO.File.Exists(ThpResDir & "\Controller\Profili\" & nomefile) Then
                'CHIEDO CONFERMA DELL'ELIMINAZIONE
                If MessageBox.Show("Eliminare il profilo selezionato? (l'operazione non potrà essere annullata)", "Elimina profilo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' The profile named in ProfiloCorr can be deleted here as well; the setting
                    ' itself is not changed.
                    System.IO.File.Delete(ThpResDir & "\Controller\Profili\" & nomefile)
                    'aggiorno la lista dei profili
                    CaricaProfili()
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads a provider into the text boxes. A .pro file holds five lines in this order: name, APN,
    ''' user, password and PIN, the order AggiungiProvider and ModificaProvider write. Missing
    ''' trailing lines make ReadLine return Nothing, which leaves the box empty.
    ''' </summary>
    Private Sub VisualizzaProvider()
        If IsNothing(ListProvider.SelectedItem) Then
            MessageBox.Show("Selezionare un provider dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The list shows file names with ".pro", so the path is rebuilt from the shown text.
        Dim nomefile As String = ListProvider.SelectedItem.ToString()
        'CARICO I DATI DEL PROVIDER (CHE SONO MEMORIZZATI IN UN FILE TESTO)
        nomefile = ThpResDir & "\Controller\GPRSprov\" & nomefile
        Using strdatiprovider As New System.IO.StreamReader(nomefile, System.Text.Encoding.Default)
            Try
                TxtNomeProv.Text = strdatiprovider.ReadLine()
                TxtAPN.Text = strdatiprovider.ReadLine()
                TxtUserID.Text = strdatiprovider.ReadLine()
                TxtPassword.Text = strdatiprovider.ReadLine()
                TxtPin.Text = strdatiprovider.ReadLine()
            Catch ex As Exception
                MessageBox.Show("Dati provider incompleti/corrotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Deletes the selected provider file after confirmation and reloads the list. The text boxes
    ''' keep the deleted provider's data.
    ''' </summary>
    Private Sub CancellaProvider()
        If IsNothing(ListProvider.SelectedItem) Then
            MessageBox.Show("Selezionare un provider dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim nomefile As String = ListProvider.SelectedItem.ToString()
        If MessageBox.Show("Eliminare il provider " + nomefile + " dalla lista? L'operazione non potrà essere annullata.", "Elimina provider", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            nomefile = ThpResDir & "\Controller\GPRSprov\" & nomefile
            System.IO.File.Delete(nomefile)
            CaricaProviders()
        End If
    End Sub

    ''' <summary>
    ''' Creates a new provider file named after the trimmed provider name plus ".pro". The name and
    ''' APN are required, and an existing file with that name is refused rather than overwritten.
    ''' </summary>
    Private Sub AggiungiProvider()
        Dim nomefile As String
        'VERIFICO SE NOME E APN SONO STATI INSERITI
        nomefile = TxtNomeProv.Text.Trim
        If nomefile = "" Then
            MessageBox.Show("Inserire il nome del provider!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TxtAPN.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del server APN", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        nomefile = ThpResDir & "\Controller\GPRSprov\" & nomefile & ".pro"
        'Verifico se il provider è già esistente
        If System.IO.File.Exists(nomefile) Then
            MessageBox.Show("Provider già presente, cambiare nome o eliminare il provider", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Uses the same Encoding.Default that the readers use, so accented characters survive the
        ' round trip.
        Using strdatiprovider As New System.IO.StreamWriter(nomefile, False, System.Text.Encoding.Default)
            strdatiprovider.WriteLine(TxtNomeProv.Text.Trim)
            strdatiprovider.WriteLine(TxtAPN.Text.Trim)
            strdatiprovider.WriteLine(TxtUserID.Text.Trim)
            strdatiprovider.WriteLine(TxtPassword.Text.Trim)
            strdatiprovider.WriteLine(TxtPin.Text.Trim)
        End Using
        'Ricarico la lista del provider
        CaricaProviders()
    End Sub

    ''' <summary>
    ''' Overwrites the provider file whose name is typed in TxtNomeProv, not the list selection.
    ''' Editing the name therefore writes a new file and keeps the old one, and the list is not
    ''' reloaded here.
    ''' </summary>
    Private Sub ModificaProvider()
        Dim nomefile As String
        'VERIFICO SE NOME E APN SONO STATI INSERITI
        nomefile = TxtNomeProv.Text.Trim
        If nomefile = "" Then
            MessageBox.Show("Inserire il nome del provider!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TxtAPN.Text.Trim = "" Then
            MessageBox.Show("Inserire il nome del server APN", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        nomefile = ThpResDir & "\Controller\GPRSprov\" & nomefile & ".pro"
        'Verifico se il provider è già esistente
        If System.IO.File.Exists(nomefile) Then System.IO.File.Delete(nomefile)
        Using strdatiprovider As New System.IO.StreamWriter(nomefile, False, System.Text.Encoding.Default)
            strdatiprovider.WriteLine(TxtNomeProv.Text.Trim)
            strdatiprovider.WriteLine(TxtAPN.Text.Trim)
            strdatiprovider.WriteLine(TxtUserID.Text.Trim)
            strdatiprovider.WriteLine(TxtPassword.Text.Trim)
            strdatiprovider.WriteLine(TxtPin.Text.Trim)
        End Using
        'Informo l'utente
        MessageBox.Show("Provider modificato con successo", "Modifica provider", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Creates a server file named after the trimmed server name plus ".snt". The name, address and
    ''' port are required, while the user and password may be empty. An existing file is refused.
    ''' </summary>
    Private Sub AggiungiServerNtrip()
        Dim nomefile As String
        'VERIFICO SE I CAMPI SONO STATI INSERITI
        nomefile = TxtServerNtrip.Text.Trim
        If nomefile = "" Then
            MessageBox.Show("Inserire il nome del server Ntrip!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TxtIPNtrip.Text.Trim = "" Then
            MessageBox.Show("Inserire l'indirizzo IP del server Ntrip", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TxtPorta.Text.Trim = "" Then
            MessageBox.Show("Inserire la porta del server Ntrip", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        nomefile = ThpResDir & "\Controller\Ntrip\" & nomefile & ".snt"
        'Verifico se il server è già esistente
        If System.IO.File.Exists(nomefile) Then
            MessageBox.Show("Server Ntrip già presente, cambiare nome e eliminare il server dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' A .snt file holds five lines in this order: name, address, port, user and password.
        ' VisualizzaServerNtrip and ScaricaMountPoints read them in the same order.
        Using strdatiprovider As New System.IO.StreamWriter(nomefile, False, System.Text.Encoding.Default)
            strdatiprovider.WriteLine(TxtServerNtrip.Text.Trim)
            strdatiprovider.WriteLine(TxtIPNtrip.Text.Trim)
            strdatiprovider.WriteLine(TxtPorta.Text.Trim)
            strdatiprovider.WriteLine(TxtUserNtrip.Text.Trim)
            strdatiprovider.WriteLine(TxtPwdNtrip.Text.Trim)
        End Using
        'Ricarico la lista dei server
        CaricaNtrip()
    End Sub

    ''' <summary>
    ''' Copies the selected server's five lines into the entry fields. Only the first selected row
    ''' whose file exists is used.
    ''' </summary>
    Private Sub VisualizzaServerNtrip()
        If ListNTrip.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un server Ntrip dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim nomefile As String, i As Int16
        For i = 0 To ListNTrip.SelectedItems.Count - 1
            nomefile = ListNTrip.SelectedItems(i).Text
            If System.IO.File.Exists(ThpResDir & "\Controller\Ntrip\" & nomefile) Then
                'CARICO I DATI DEL SERVER (CHE SONO MEMORIZZATI IN UN FILE TESTO)
                Using strntrip As New System.IO.StreamReader(ThpResDir & "\Controller\Ntrip\" & nomefile, System.Text.Encoding.Default)
                    Try
                        TxtServerNtrip.Text = strntrip.ReadLine()
                        TxtIPNtrip.Text = strntrip.ReadLine()
                        TxtPorta.Text = strntrip.ReadLine()
                        TxtUserNtrip.Text = strntrip.ReadLine()
                        TxtPwdNtrip.Text = strntrip.ReadLine()
                    Catch ex As Exception
                        MessageBox.Show("Dati server incompleti/corrotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                End Using
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the selected server file and its .mou file after confirmation. The list is reloaded
    ''' whether or not the user confirms, which also clears the entry fields.
    ''' </summary>
    Private Sub EliminaServerNtrip()
        If ListNTrip.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un server Ntrip dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim nomefile As String, i As Int16
        For i = 0 To ListNTrip.SelectedItems.Count - 1
            nomefile = ListNTrip.SelectedItems(i).Text
            If System.IO.File.Exists(ThpResDir & "\Controller\Ntrip\" & nomefile) Then
                'Chiedo se cancellare il file server
                If MessageBox.Show("Eliminare il server Ntrip selezionato? L'operazione non potrà essere annullata", "Elimina server", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    System.IO.File.Delete(ThpResDir & "\Controller\Ntrip\" & nomefile)
                    'Cancello anche il file mount se presente
                    nomefile = nomefile.Replace(".snt", ".mou")
                    If System.IO.File.Exists(ThpResDir & "\Controller\Ntrip\" & nomefile) Then
                        System.IO.File.Delete(ThpResDir & "\Controller\Ntrip\" & nomefile)
                    End If
                End If
                Exit For
            End If
        Next
        'Aggiorno la lista delle configurazioni ntrip
        CaricaNtrip()
    End Sub

    ''' <summary>
    ''' Downloads the mountpoint list of the selected server. It reads the .snt file, connects over
    ''' TCP, sends an HTTP/1.0 "GET /" request, and waits for the reply. When the reply carries
    ''' "SOURCETABLE 200 OK", everything up to "ENDSOURCETABLE" is saved beside the .snt file with
    ''' the .mou extension.
    ''' </summary>
    Private Sub ScaricaMountPoints()
        If ListNTrip.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un server Ntrip dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim nomefile As String = "", i As Int16, stri As String
        Dim ipntrip As String = "", porta As String = ""
        Dim usernt As String = "", pwdnt As String = "", nomentrip As String
        For i = 0 To ListNTrip.SelectedItems.Count - 1
            ' If the loop finds no existing file, nomefile keeps the bare list text and the
            ' address and port stay empty. The conversion in the Connect step then fails, and the
            ' "server does not respond" message appears.
            nomefile = ListNTrip.SelectedItems(i).Text
            If System.IO.File.Exists(ThpResDir & "\Controller\Ntrip\" & nomefile) Then
                'CARICO I DATI DEL SERVER (CHE SONO MEMORIZZATI IN UN FILE TESTO)
                nomefile = ThpResDir & "\Controller\Ntrip\" & nomefile
                Using strntrip As New System.IO.StreamReader(nomefile, System.Text.Encoding.Default)
                    Try
                        nomentrip = strntrip.ReadLine()
                        ipntrip = strntrip.ReadLine()
                        porta = strntrip.ReadLine()
                        usernt = strntrip.ReadLine()
                        pwdnt = strntrip.ReadLine()
                        TxtServerNtrip.Text = nomentrip
                        TxtIPNtrip.Text = ipntrip
                        TxtPorta.Text = porta
                        TxtUserNtrip.Text = usernt
                        TxtPwdNtrip.Text = pwdnt
                    Catch ex As Exception
                        MessageBox.Show("Dati server incompleti/corrotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        strntrip.Close()
                        strntrip.Dispose()
                        Exit Sub
                    End Try
                End Using
                Exit For
            End If
        Next
        Cursor.Current = Cursors.WaitCursor
        ' Derives the output path, for example ...\Ntrip\Rete.snt becomes ...\Ntrip\Rete.mou.
        nomefile = nomefile.Replace(".snt", ".mou")
        Dim socket As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
        Try
            ' Connect accepts a host name or a dotted address. A non-numeric port makes
            ' Convert.ToInt32 throw, and that ends up in the same catch as a refused connection.
            socket.Connect(ipntrip, Convert.ToInt32(porta))
        Catch ex As Exception
            MessageBox.Show("Il server non risponde", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            socket.Dispose()
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try
        'INVIO LA RICHIESTA DI ELENCO MOUNT POINTS
        Dim messaggio As String
        ' Lines end in CRLF as HTTP requires. "Connection: close" lets the server end the stream
        ' after sending the table.
        messaggio = "GET / HTTP/1.0" & vbCrLf
        messaggio += "User-Agent: Drasanex" & vbCrLf
        messaggio += "Accept: */*" & vbCrLf & "Connection: close" & vbCrLf
        'verifico se richiede username e password
        If usernt.Length > 0 Then
            ' Basic authentication is the Base64 of "user:password". For example, "ab:cd" encodes
            ' to "YWI6Y2Q=". The header is added only when a user name is present.
            Dim strbase64 As String = ToBase64(usernt + ":" + pwdnt)
            messaggio += "Authorization: Basic " & strbase64 & vbCrLf
        End If
        ' The empty line ends the header block. The server does not start answering until it
        ' arrives.
        messaggio += vbCrLf
        Dim bytesSent As Byte() = System.Text.Encoding.ASCII.GetBytes(messaggio)
        socket.Send(bytesSent)
        System.Threading.Thread.Sleep(100)
        'ATTENDO LA RISPOSTA (L'ATTESA MASSIMA è DI 30 SECONDI)
        stri = ""
        Try
            ' Polls up to 301 times at 100 ms, about 30 seconds, and stops as soon as any bytes
            ' have arrived. Only this first chunk is checked for the status text below.
            For i = 0 To 300
                System.Threading.Thread.Sleep(100)
                Dim dimrx As Int32 = socket.Available()
                If dimrx > 0 Then
                    ' The buffer is sized exactly to the bytes available, and Receive reads that
                    ' many without blocking for more.
                    Dim buffer As Byte() = New [Byte](dimrx - 1) {}
                    socket.Receive(buffer, dimrx, System.Net.Sockets.SocketFlags.None)
                    stri = System.Text.Encoding.ASCII.GetString(buffer, 0, buffer.Length)
                End If
                If stri.Length > 0 Then Exit For
            Next
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show("Risposta del server non prevista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            socket.Dispose()
            Exit Sub
        End Try
        'Verifico la risposta
        If stri.Contains("SOURCETABLE 200 OK") Then
            ' Keeps appending for up to 101 more polls of 100 ms, about 10 seconds, and stops
            ' early once the end marker is in the text. If the marker never comes, the partial
            ' table is still saved.
            For i = 0 To 100
                System.Threading.Thread.Sleep(100)
                Dim dimrx As Int32 = socket.Available()
                If dimrx > 0 Then
                    Dim buffer As Byte() = New [Byte](dimrx - 1) {}
                    socket.Receive(buffer, dimrx, System.Net.Sockets.SocketFlags.None)
                    stri += System.Text.Encoding.ASCII.GetString(buffer, 0, buffer.Length)
                End If
                If stri.Contains("ENDSOURCETABLE") Then Exit For
            Next
            'CREO IL NOMEFILE E LO SCRIVO
            If System.IO.File.Exists(nomefile) Then System.IO.File.Delete(nomefile)
            ' The file holds the raw reply, including the status line and any headers, exactly as
            ' received.
            My.Computer.FileSystem.WriteAllText(nomefile, stri, False)
            socket.Disconnect(False)
            Cursor.Current = Cursors.Default
            MessageBox.Show("Elenco mountpoints scaricato con successo", "Mountpoints", MessageBoxButtons.OK, MessageBoxIcon.Information)
            socket.Dispose()
            ' Refreshes the "Mountpoints" column so this server shows as downloaded.
            CaricaNtrip()
            Exit Sub
        ElseIf stri.Contains("401 Unauthorized") Then
            socket.Disconnect(False)
            Cursor.Current = Cursors.Default
            MessageBox.Show("Username e password non corretti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            socket.Dispose()
        Else
            Cursor.Current = Cursors.Default
            MessageBox.Show("Risposta del server non prevista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            socket.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Encodes with ASCII, so each character outside ASCII becomes '?' before Base64 encoding.
    ''' GetBytes returns a new array, replacing the one sized just above.
    ''' </summary>
    Private Function ToBase64(ByVal str As String) As String
        Dim enc As System.Text.Encoding = System.Text.Encoding.ASCII
        Dim b(enc.GetByteCount(str) - 1) As Byte
        b = enc.GetBytes(str)
        Return System.Convert.ToBase64String(b, 0, b.Length)
    End Function

    ''' <summary>
    ''' Starts the Windows on-screen keyboard from its System32 path. Disposing the Process object
    ''' releases only the handle; the keyboard keeps running.
    ''' </summary>
    Private Sub MostraTastiera()
        Try
            Using tastiera As Process = Process.Start("C:\Windows\System32\osk.exe")
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Configures and opens SerialPort from the current control values, not from the saved
    ''' settings, so unsaved edits take effect. It returns False after showing the error and closing
    ''' the port if any step throws, for example an unknown or busy port or a value the port
    ''' rejects.
    ''' </summary>
    Private Function OpenComunication() As Boolean
        Try
            SerialPort.PortName = lst_porta.Text
            'CONFIGURO LA PORTA SERIALE
            SerialPort.ReadBufferSize = 8192
            SerialPort.WriteBufferSize = 4096
            SerialPort.DataBits = Convert.ToInt16(Val(lst_dati.Text))
            ' Text with no matching case, such as "0", leaves StopBits unchanged.
            Select Case lst_stop.Text
                Case "1"
                    SerialPort.StopBits = System.IO.Ports.StopBits.One
                Case "1.5"
                    SerialPort.StopBits = System.IO.Ports.StopBits.OnePointFive
                Case "2"
                    SerialPort.StopBits = System.IO.Ports.StopBits.Two
            End Select
            Select Case lst_par.Text
                Case "E"
                    SerialPort.Parity = System.IO.Ports.Parity.Even
                Case "M"
                    SerialPort.Parity = System.IO.Ports.Parity.Mark
                Case "N"
                    SerialPort.Parity = System.IO.Ports.Parity.None
                Case "O"
                    SerialPort.Parity = System.IO.Ports.Parity.Odd
                Case "S"
                    SerialPort.Parity = System.IO.Ports.Parity.Space
            End Select
            ' Val reads the leading number in the text, so "9600" gives 9600 and non-numeric text
            ' gives 0, which the port rejects with an exception.
            SerialPort.BaudRate = Convert.ToInt64(Val(lst_baud.Text))
            'HANDSHAKE PER LA COMUNICAZIONE
            'Secondo il tipo di handshake abilitato configuro la porta Com
            If op_rts.Checked = True And op_xon.Checked = False Then SerialPort.Handshake = System.IO.Ports.Handshake.RequestToSend
            If op_rts.Checked = True And op_xon.Checked = True Then SerialPort.Handshake = System.IO.Ports.Handshake.RequestToSendXOnXOff
            If op_rts.Checked = False And op_xon.Checked = False Then SerialPort.Handshake = System.IO.Ports.Handshake.None
            If op_rts.Checked = False And op_xon.Checked = True Then SerialPort.Handshake = System.IO.Ports.Handshake.XOnXOff
            SerialPort.Open()
            ' Drops bytes left over from before the port opened, so the first ReadAnswer sees only
            ' replies to this run's commands.
            SerialPort.DiscardInBuffer()
            SerialPort.DiscardOutBuffer()
        Catch ex As Exception
            MessageBox.Show("Errore nella comunicazione" + vbCrLf + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            SerialPort.Close()
            OpenComunication = False
            Exit Function
        End Try
        'Se abilitato imposto il segnale dtr
        If op_dtr.Checked = True Then
            SerialPort.DtrEnable = True
        Else
            SerialPort.DtrEnable = False
        End If
        OpenComunication = True
    End Function

    ''' <summary>
    ''' Programs the receiver with the selected profile. A first pass counts the command lines after
    ''' "[start setup]" and checks for "restart|True". A second pass sends each command and waits
    ''' for an acknowledging reply. The run stops on "ERROR", a serial error or a timeout, and
    ''' otherwise saves the settings and marks the profile as current.
    ''' </summary>
    Private Sub ProgrammaAntenna()
        If ListProfili.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare un profilo dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim percprofilo As String = "", nomeprofilo As String = ""
        Dim Strisend As String, stririsp As String
        Dim rx510 As Boolean, log As Boolean, restart As Boolean
        Dim i As Short

        ' With single selection this picks the one selected profile. Exit For stops after the
        ' first row regardless.
        For i = 0 To ListProfili.SelectedItems.Count - 1
            percprofilo = ThpResDir & "\Controller\Profili\" & ListProfili.SelectedItems(i).Text
            nomeprofilo = ListProfili.SelectedItems(i).Text
            Exit For
        Next
        'CHIEDO CONFERMA
        If MessageBox.Show("Programmare il ricevitore con il profilo '" & nomeprofilo & "' ?", "Programma ricevitore", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        'CARICO IL FILE DEL PROFILO SELEZIONATO
        If Not System.IO.File.Exists(percprofilo) Then
            MessageBox.Show("Profilo non trovato, configurazione impossibile", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        'APRO LA PORTA SERIALE E INVIO IL FLUSSO DI CONFIGURAZIONE
        If OpenComunication() = False Then Exit Sub
        ' ProgBar.Maximum is set once the commands have been counted below.
        ProgBar.Minimum = 0
        log = False
        restart = False
        InData = ""
        ErrCom = False
        Strisend = ""
        'Conteggio delle righe di configurazione totali (da mostrare nella progress bar)
        i = 0
        Dim FlagStart As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        Dim riga As String = ""
        Using strprof1 As New System.IO.StreamReader(percprofilo, System.Text.Encoding.Default)
            Do Until strprof1.EndOfStream
                ' The counter is bumped before reading, so the marker line itself is not counted.
                ' A marker followed by three commands gives i = 3.
                If FlagStart Then i = i + 1
                riga = strprof1.ReadLine
                If (riga.Trim = "[start setup]") Then FlagStart = True
                ' The exact line "restart|True" anywhere in the file selects the final message
                ' that asks to power-cycle the antenna.
                If riga = "restart|True" Then restart = True
            Loop
            strprof1.Close()
        End Using
        ' The bar's Value reaches at most i, so Maximum = i + 1 leaves one step of headroom. For
        ' three commands, Maximum is 4 and the last Value is 3.
        ProgBar.Maximum = i + 1
        rx510 = True
        i = 0
        FlagStart = False
        ' Logging is on only when LblLog shows "LOG Attivo". Double-clicking the label toggles it,
        ' and Load starts with it off.
        If LblLog.Text = "LOG Attivo" Then log = True
        ' The log file is recreated on every run, even with logging off; it is only written to
        ' when log is true.
        Dim strlog As New System.IO.StreamWriter(ThpTempDir & "\loggnsscfg.txt", False, System.Text.Encoding.Default)
        'CONFIGURA IL RICEVITORE CARICANDO IL FILE PER RIGHE E INVIANDOLE SEQUENZIALMENTE
        Using strconf As New System.IO.StreamReader(percprofilo, System.Text.Encoding.Default)
            Try
                ' The loop ends only when the file is exhausted and the last command has been
                ' acknowledged. While rx510 is False, no new line is sent, and each pass just
                ' reads another reply.
                Do Until strconf.EndOfStream AndAlso rx510
                    If FlagStart = True Then
                        If rx510 Then
                            i = i + 1
                            ProgBar.Value = i
                            ' Each command line is sent verbatim with CRLF appended. An empty line
                            ' in the file sends a bare CRLF.
                            Strisend = strconf.ReadLine & vbCrLf
                            SerialPort.Write(Strisend)
                            If log Then strlog.Write("[Tx]" & Strisend)
                        End If
                        stririsp = ""
                        ReadAnswer(stririsp)
                        If log Then strlog.Write("[Rx]" & stririsp + vbCrLf)
                        ' A reply containing "ERROR" anywhere, or a serial error flagged by the
                        ' event handler, aborts the run. The port is closed first, and the log is
                        ' shown if logging is on.
                        If stririsp.IndexOf("ERROR") >= 0 Or ErrCom = True Then
                            MessageBox.Show("Errore in fase di inizializzazione " + vbCrLf + stririsp, "Setup antenna", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            SerialPort.Close()
                            Cursor.Current = Cursors.Default
                            If log Then
                                strlog.Close()
                                MostraLog()
                            Else
                                strlog.Close()
                            End If
                            strlog.Dispose()
                            Exit Sub
                        End If
                        ' ReadAnswer returns the literal "timeout" when no full line arrives
                        ' within the configured time.
                        If stririsp = "timeout" Then
                            MessageBox.Show("Superato il timeout senza ricevere alcun dato", "Setup antenna", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            SerialPort.Close()
                            Cursor.Current = Cursors.Default
                            If log Then
                                strlog.Close()
                                MostraLog()
                            Else
                                strlog.Close()
                            End If
                            strlog.Dispose()
                            Exit Sub
                        End If
                        ' A command counts as acknowledged when the reply contains the command
                        ' text followed by ",OK". Sending "CMD1" needs a reply such as "CMD1,OK".
                        ' Any other line leaves rx510 False, so the next reply is awaited without
                        ' sending.
                        If stririsp.IndexOf(Strisend.Replace(vbCrLf, "") + ",OK") = -1 Then
                            rx510 = False
                        Else
                            rx510 = True
                        End If
                    Else
                        ' Lines up to and including the marker are skipped. They hold the antenna
                        ' type and the editor fields read by ModificaProfilo.
                        riga = strconf.ReadLine
                        If riga = "[start setup]" Then FlagStart = True
                    End If
                Loop
            Catch ex As Exception
                ' After this message, execution continues with the closing steps below, like a
                ' completed run.
                MessageBox.Show("Errore in fase di configurazione " + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Using
        'CHIUDO I FILES E LA PORTA SERIALE
        SerialPort.Close()
        If log Then
            strlog.Close()
            MostraLog()
        Else
            strlog.Close()
        End If
        ' After the log is released, the connection settings used for this run are saved, and the
        ' programmed profile, still selected in the list, becomes the current one.
        strlog.Dispose()
        'Salvo le impostazioni di connessione
        SalvaImpostazioni()
        'Inserisco il nuovo profilo come profilo corrente
        ImpostaProfiloCorrente()
        Cursor.Current = Cursors.Default
        ProgBar.Value = 0
        ' The restart flag found in the first pass chooses between the plain success message and
        ' the one asking to switch the antenna off and on.
        If restart = False Then
            MessageBox.Show("Ricevitore configurato con successo", "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Ricevitore configurato con successo. Per attivare le modifiche è necessario spegnere e riaccendere l'antenna.", "Configurazione", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Waits for the next complete line in InData and returns it without its CRLF, leaving any
    ''' later text for the next call. The wait is TxtTimeout times 6 seconds, so "5" allows 30
    ''' seconds, after which Answer becomes "timeout". If ErrCom is set, it returns with Answer
    ''' unchanged.
    ''' </summary>
    Private Sub ReadAnswer(ByRef Answer As String)
        Dim i As Int16
        Dim maxtime As Int16
        Dim StartTime As Date
        ' Non-numeric timeout text throws here. ProgrammaAntenna's catch then reports it as a
        ' configuration error.
        maxtime = Convert.ToInt16(TxtTimeout.Text) * 6
        StartTime = Now
        Do
            SyncLock InDataLock
                ' For example, InData "CMD1,OK" & vbCrLf & "XY" gives i = 7, Answer "CMD1,OK", and
                ' InData "XY".
                i = InData.IndexOf(vbCrLf)
                If i >= 0 Then
                    Answer = InData.Substring(0, i)
                    InData = InData.Substring(i + 2)
                    Exit Sub
                End If
            End SyncLock
            ' Checked on every poll, so a serial error ends the wait at once instead of after the
            ' full timeout.
            If ErrCom Then Exit Sub
        Loop Until (Now - StartTime).TotalSeconds > maxtime
        Answer = "timeout"
    End Sub

    ''' <summary>
    ''' Computes a two-digit hex XOR checksum of the characters between a leading "$" and "*", or
    ''' the end of the string when there is no "*". If the text contains "@", everything before the
    ''' first "$" is dropped first. For "$AB*", 0x41 XOR 0x42 = 0x03, which gives "03".
    ''' </summary>
    Private Function get_checksum(ByVal stri As String) As String
        Dim i As Integer, head As Integer, tail As Integer
        Dim p As Integer
        Dim stri_in As String
        stri_in = stri
        ' InStr returns a 1-based position or 0, and any nonzero position counts as True here.
        If InStr(stri_in, "@") Then
            i = InStr(stri_in, "$")
            stri_in = Mid(stri_in, i, Len(stri_in))
        End If
        head = 1
        If Mid(stri_in, 1, 1) = "$" Then head = 2
        tail = InStr(stri_in, "*")
        If tail = 0 Then
            tail = Len(stri_in)
        Else
            tail = tail - 1
        End If
        p = 0
        For i = head To tail
            p = p Xor Asc(Mid(stri_in, i, 1))
        Next
        stri_in = Hex(p)
        ' Hex drops leading zeros, so single-digit results are padded to two characters.
        If Len(stri_in) = 1 Then stri_in = "0" + stri_in
        get_checksum = stri_in
        Exit Function
    End Function

    ''' <summary>
    ''' Runs on a serial worker thread. ReadExisting drains whatever has arrived outside the lock,
    ''' and only the append is locked, so ReadAnswer never sees a half-updated InData.
    ''' </summary>
    Private Sub SerialPort_DataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort.DataReceived
        Dim ricevuti As String = SerialPort.ReadExisting()
        SyncLock InDataLock
            InData &= ricevuti
        End SyncLock
    End Sub

    ''' <summary>
    ''' Also runs on a worker thread. The flag it sets is read by ReadAnswer and ProgrammaAntenna
    ''' and cleared only when a new run starts.
    ''' </summary>
    Private Sub SerialPort_ErrorReceived(sender As Object, e As IO.Ports.SerialErrorReceivedEventArgs) Handles SerialPort.ErrorReceived
        ErrCom = True
    End Sub

    ''' <summary>
    ''' Opens the run log in the editor form with the same arguments EditaFileProfilo uses. The
    ''' Using block disposes the editor form after VisualizzaEditor returns.
    ''' </summary>
    Private Sub MostraLog()
        If System.IO.File.Exists(ThpTempDir & "\loggnsscfg.txt") Then
            'VISUALIZZO L'EDITOR
            Using form1 As New NorbeRix.ShowEditor()
                form1.ThpResDir = ThpResDir
                form1.VisualizzaEditor(ThpTempDir & "\loggnsscfg.txt", 4, Nothing, 0, 0)
                Me.Cursor = Cursors.Default
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Opens the first selected profile's raw file in the editor form. Nothing opens unless the
    ''' built path points to an existing file.
    ''' </summary>
    Private Sub EditaFileProfilo()
        Dim percprofilo As String = "", i As Integer
        For i = 0 To ListProfili.SelectedItems.Count - 1
            percprofilo = ThpResDir & "\Controller\Profili\" & ListProfili.SelectedItems(i).Text
            Exit For
        Next
        If System.IO.File.Exists(percprofilo) Then
            'VISUALIZZO L'EDITOR
            Using form1 As New NorbeRix.ShowEditor()
                form1.ThpResDir = ThpResDir
                form1.VisualizzaEditor(percprofilo, 4, Nothing, 0, 0)
                Me.Cursor = Cursors.Default
            End Using
        End If
    End Sub

#Region "PULSANTIERA"

    Private Sub frm_setup_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        SalvaImpostazioni()
    End Sub

    ''' <summary>
    ''' Sizes the window so its client area ends 6 pixels past BtnClose's right and bottom edges. dx
    ''' and dy are the border and title sizes. For example, with BtnClose ending at 500 and a
    ''' 16-pixel horizontal border, the width becomes 522.
    ''' </summary>
    Private Sub FrmSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dx As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim dy As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnClose.Left + BtnClose.Width + dx + 6
        Me.Height = BtnClose.Top + BtnClose.Height + dy + 6
        If TabletMode = True Then Me.Top = 0
        ' Starts with logging off, because ProgrammaAntenna logs only when this label reads "LOG
        ' Attivo".
        LblLog.Text = ""
        'Inizializzazione della form
        CaricaImpostazioni()
        CaricaProfili()
        CaricaProviders()
        CaricaNtrip()
    End Sub

#End Region

#Region "COMANDI"

    'COMANDI PROGRAMMAZIONE
    Private Sub BtnProgAntenna_Click(sender As Object, e As EventArgs) Handles BtnProgAntenna.Click
        ProgrammaAntenna()
    End Sub

    'COMANDI NTRIP
    Private Sub BtnDownloadNtrip_Click(sender As Object, e As EventArgs) Handles BtnDownloadNtrip.Click
        ScaricaMountPoints()
    End Sub

    ''' <summary>
    ''' Fires on any click in the list. A click that leaves nothing selected shows the "select a
    ''' provider" message.
    ''' </summary>
    Private Sub ListProvider_MouseClick(sender As Object, e As MouseEventArgs) Handles ListProvider.MouseClick
        VisualizzaProvider()
    End Sub

    Private Sub BtnCancProv_Click(sender As Object, e As EventArgs) Handles BtnCancProv.Click
        CancellaProvider()
    End Sub

    Private Sub BtnAggProv_Click(sender As Object, e As EventArgs) Handles BtnAggProv.Click
        AggiungiProvider()
    End Sub

    Private Sub BtnAggNtrip_Click(sender As Object, e As EventArgs) Handles BtnAggNtrip.Click
        AggiungiServerNtrip()
    End Sub

    ''' <summary>
    ''' As with the provider list, a click with no row selected shows the selection message instead
    ''' of loading fields.
    ''' </summary>
    Private Sub ListNTrip_MouseClick(sender As Object, e As MouseEventArgs) Handles ListNTrip.MouseClick
        VisualizzaServerNtrip()
    End Sub

    Private Sub BtnRemoveNtrip_Click(sender As Object, e As EventArgs) Handles BtnRemoveNtrip.Click
        EliminaServerNtrip()
    End Sub

    'COMANDI PROFILI
    Private Sub BtnAggProf_Click(sender As Object, e As EventArgs) Handles BtnAggProf.Click
        NuovoProfilo()
    End Sub

    Private Sub BtnProfCorr_Click(sender As Object, e As EventArgs) Handles BtnProfCorr.Click
        ImpostaProfiloCorrente()
    End Sub

    Private Sub BtnRimuoviProf_Click(sender As Object, e As EventArgs) Handles BtnRimuoviProf.Click
        RimuoviProfilo()
    End Sub

    'USCITA
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    Private Sub BtnModProf_Click(sender As Object, e As EventArgs) Handles BtnModProf.Click
        ModificaProfilo()
    End Sub

    Private Sub BtnModifProv_Click(sender As Object, e As EventArgs) Handles BtnModifProv.Click
        ModificaProvider()
    End Sub

#End Region

#Region "TASTIERA"

    Private Sub TxtTimeout_Click(sender As Object, e As EventArgs) Handles TxtTimeout.Click
        ' Each click in tablet mode starts the on-screen keyboard again through MostraTastiera.
        ' The same pattern applies to the text boxes below.
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtServerNtrip_Click(sender As Object, e As EventArgs) Handles TxtServerNtrip.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtIPNtrip_Click(sender As Object, e As EventArgs) Handles TxtIPNtrip.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtPorta_Click(sender As Object, e As EventArgs) Handles TxtPorta.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtUserNtrip_Click(sender As Object, e As EventArgs) Handles TxtUserNtrip.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtPwdNtrip_Click(sender As Object, e As EventArgs) Handles TxtPwdNtrip.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtNomeProv_Click(sender As Object, e As EventArgs) Handles TxtNomeProv.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtAPN_Click(sender As Object, e As EventArgs) Handles TxtAPN.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtUserID_Click(sender As Object, e As EventArgs) Handles TxtUserID.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtPassword_Click(sender As Object, e As EventArgs) Handles TxtPassword.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtPin_Click(sender As Object, e As EventArgs) Handles TxtPin.Click
        If TabletMode Then MostraTastiera()
    End Sub

#End Region

    Private Sub LblLog_DoubleClick(sender As Object, e As EventArgs) Handles LblLog.DoubleClick
        ' Toggles the label text that ProgrammaAntenna compares against to decide whether to log.
        If LblLog.Text = "LOG Attivo" Then LblLog.Text = "" Else LblLog.Text = "LOG Attivo"
    End Sub

    Private Sub ListProfili_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListProfili.SelectedIndexChanged

    End Sub

    Private Sub ListProfili_DoubleClick(sender As Object, e As EventArgs) Handles ListProfili.DoubleClick
        ' Opens the profile's raw text, including the lines after "[start setup]" that
        ' ProgrammaAntenna sends.
        EditaFileProfilo()
    End Sub

    Private Sub OpBlue_CheckedChanged(sender As Object, e As EventArgs) Handles OpBlue.CheckedChanged
        ' Each radio button's handler runs when its state changes either way and sets both panels
        ' outright, ignoring Checked.
        PanWiFi.Visible = False
        PanBlue.Visible = True
    End Sub

    Private Sub OpWiFi_CheckedChanged(sender As Object, e As EventArgs) Handles OpWiFi.CheckedChanged
        PanBlue.Visible = False
        PanWiFi.Visible = True
    End Sub
End Class
