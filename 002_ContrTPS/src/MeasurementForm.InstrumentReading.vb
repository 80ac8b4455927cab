Imports System.Threading

Partial Public Class MeasurementForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends the command for TipoMis, collects the reply and parses it. The ByRef results are
    ''' written only by ProcessaStringaLettura on the success path. On an unsupported command, a
    ''' port error, a timeout or a stop they keep the values passed in.
    ''' </summary>
    Private Sub MisuraDaStrumento(ByRef AngoloOriz As Single, ByRef AngoloVert As Single, ByRef Distanza As Single, ByVal TipoMis As Short)
        '//PARAMETRI FUNZIONE:
        '//ByVal TipoMis As Short    -->    Tipo di misura da effettuare
        '//                                                   0=Angoli e Distanze (due coppie di cui una con PRISMA), 
        '//                                                   1=Angoli e Distanze (una coppia senza PRISMA),
        '//                                                   2=Bolle, 3=Resett, 4=Inizializza Trattore,
        '//                                                   5=Power-Up Trattore, 6=Abilita/Disabilita Tracking,
        '//                                                   7=Insegui/Ferma Prisma
        '//ByRef AngoloOriz As Single    -->    Angolo Orizzontale. Restituisce l'angolo orizzontale in Gradi Decimali
        '//ByRef AngoloVert As Single        -->    Angolo Verticale. Restituisce l'angolo verticale in Gradi Decimali
        '//ByRef Distanza As Single           -->    Distanza. Restituisce la distanza in centimetri (cm)
        Dim StrComando As String = "nn"
        Dim StrComando1 As String = "nn"                            '//Comando da inviare a T.P.S. nel caso di misura di Angoli/Distanze con due coppie
        '//        senza prisma (StrComando=Ang/dist fornite con il PRISMA 
        '//        e StrComando1=Ang/dist senza PRISMA)
        Dim StrComando3 As String = "nn"                                '//Comando da inviare a T.P.S. per terminare una lettura continua. L'assenza di
        '//        tale stringa per lunghezza==0.
        Dim StrRisposta As String                                       '//Stringa di ricezione dati dal T.P.S.. Spesso costituita da più stringhe che
        '//        arrivano attraverso letture di tipo: "IO.Ports.SerialPort().ReadExisting"
        Dim StrRisposta1 As String                                      '//Stringa parziale di ricezione. Viene utilizzata all'interno del ciclo di 
        '//        ricezione per intercettare le singole stinghe inviate dal T.P.S.
        Dim Tipo_Stringa_Invio As Short                           '//Indica modalità di invio comando:
        '//                                                        1= Singolo Comando
        '//                                                        2= Comando ripetitivo che richiede la 
        '//                                                               terminazione con apposito comando (VEDI:
        '//                                                               QUATTRO PLUS RM24-Installation Manual 7-3)
        '//                                                        3= Comando ripetitivo la cui terminazione 
        '//                                                               avviene con un secondo invio.
        '//                                                        4= Comando parzializzato. Prevede la prima parte 
        '//                                                               *2* il tempo di esecuzione e la seconda parte *1*
        '//                                                               (una volta terminato il tempo di esecuzione lo 
        '//                                                               stato verrà riportato ad *1*).


        Dim TimeOut As Integer
        Dim InterruzioneRice As Boolean
        Dim Inv_Koa As Short                                      '//Indica il tipo di set dei parametri (in funzione delle caratteristiche degli 
        '//        strumenti *KOA*):
        '//                                                          0= Livello Prec Nullo 
        '//                                                          1= Livello Prec Molto Basso 
        '//                                                          2= Livello Prec Basso 
        '//                                                          3= Livello Prec Medio 
        '//                                                          4= Livello Prec Alto 
        '//                                                          5= Livello Prec Molto Alto 
        '//                                                          6= Livello Prec Altissimo 
        If LstAttesa.Text = "Nullo" Then Inv_Koa = 0
        If LstAttesa.Text = "Molto Basso" Then Inv_Koa = 1
        If LstAttesa.Text = "Basso" Then Inv_Koa = 2
        If LstAttesa.Text = "Medio" Then Inv_Koa = 3
        If LstAttesa.Text = "Alto" Then Inv_Koa = 4
        If LstAttesa.Text = "Molto Alto" Then Inv_Koa = 5
        If LstAttesa.Text = "Altissimo" Then Inv_Koa = 6

        Me.LabMis.Visible = True
        '//-----------   Preparazione Stringhe di Invio e di Ricezione   ------------
        '//------  Reperimento della Stringa di Invio in base al Tipo di Misura  ---
        Call StringaComando(TipoMis, StrComando, StrComando3, Tipo_Stringa_Invio, StrComando1)
        ' "nn" means StringaComando returned no command. The method exits before the port is
        ' touched.
        If StrComando = "nn" Then
            MessageBox.Show("Funzione di lettura non supportata per lo strumento selezionato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        InterruzioneRice = False                                                '//Attiva l'interruzione della ricezione dati con l'istruzione "Interrupimi=True"
        ' Cleared here so a stop left over from an earlier run does not end this one at once.
        Interrompi = False
        Me.TxtDebug.Text = ""
        Try                   '//Setta la porta datti seriale per la lettura dello strumento
            Me.PortCOM.PortName = Me.lst_porta.Text
            Me.PortCOM.ReadBufferSize = 8192
            Me.PortCOM.WriteBufferSize = 4096
            ' -1 is InfiniteTimeout, so Write blocks with no limit. ReadTimeout is set again
            ' before the read loop, whose overall limit is the Secondi check.
            Me.PortCOM.WriteTimeout = -1
            Me.PortCOM.ReadTimeout = -1
            ' Val of empty or non-numeric text gives 0. SerialPort rejects that for DataBits and
            ' BaudRate, and the Catch below handles it.
            Me.PortCOM.DataBits = CShort(Val(Me.lst_dati.Text))
            ' Text not matched here or for parity leaves the port's previous setting.
            Select Case Me.lst_stop.Text
                Case "1"
                    Me.PortCOM.StopBits = IO.Ports.StopBits.One
                Case "1.5"
                    Me.PortCOM.StopBits = IO.Ports.StopBits.OnePointFive
                Case "2"
                    Me.PortCOM.StopBits = IO.Ports.StopBits.Two
            End Select
            Select Case Me.lst_par.Text
                Case "E"
                    Me.PortCOM.Parity = IO.Ports.Parity.Even
                Case "M"
                    Me.PortCOM.Parity = IO.Ports.Parity.Mark
                Case "N"
                    Me.PortCOM.Parity = IO.Ports.Parity.None
                Case "O"
                    Me.PortCOM.Parity = IO.Ports.Parity.Odd
                Case "S"
                    Me.PortCOM.Parity = IO.Ports.Parity.Space
            End Select
            Me.PortCOM.BaudRate = CInt(Val(Me.lst_baud.Text))

            ' These four cases cover every combination of the two check boxes.
            If Me.op_rts.Checked = True And Me.op_xon.Checked = False Then
                Me.PortCOM.Handshake = IO.Ports.Handshake.RequestToSend
            End If
            If Me.op_rts.Checked = True And Me.op_xon.Checked = True Then
                Me.PortCOM.Handshake = IO.Ports.Handshake.RequestToSendXOnXOff
            End If
            If Me.op_rts.Checked = False And Me.op_xon.Checked = False Then
                Me.PortCOM.Handshake = IO.Ports.Handshake.None
            End If
            If Me.op_rts.Checked = False And Me.op_xon.Checked = True Then
                Me.PortCOM.Handshake = IO.Ports.Handshake.XOnXOff
            End If

            ' Open is inside Try so a missing or busy port ends in the Catch below.
            PortCOM.Open()
            ' Log lines carry only the current second, 0 to 59, not a full time.
            Me.TxtDebug.Text = Now.Second.ToString & ") " & Me.lst_porta.Text & " open" + vbCrLf
            ' Drops stale bytes so the reply starts clean.
            PortCOM.DiscardInBuffer()
            PortCOM.DiscardOutBuffer()
        Catch EX As Exception
            MessageBox.Show("Errore inaspettato " & EX.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Close is allowed on a port that never opened.
            PortCOM.Close()
            Me.Timer.Enabled = False
            Me.LabMis.Visible = False
            Exit Sub
        End Try

        If Me.op_dtr.Checked = True Then
            Me.PortCOM.DtrEnable = True
        Else
            Me.PortCOM.DtrEnable = False
        End If

        Try
        '//-----------   Invio stringa di Interrogazione   -----------
        '//--------  a Seconda del tipo di comando scelto   ----------
        Select Case Tipo_Stringa_Invio
            Case 4           '//Attivazione Funzionalita Ripetitive con terminazione automatica
                Me.PortCOM.Write(StrComando)                      '//Comando di Attivazione (Es: Prog Retti, Op Lettura)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
                Call Attesa(2)
                ' Type 4 always sends the second command after a fixed Attesa(2), without waiting
                ' for a reply.
                Me.PortCOM.Write(StrComando1)                  '//Comando di disattivazione (Es: Stop Prog Retti, SpeakerON)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando1 + vbCrLf
            Case 5
                If TipoMis = 1 Then
                    '//Misura Angoli e Distanza senza Prisma
                    Me.PortCOM.Write(StrComando)                    '//Comando di misura dati aventi Prisma
                    Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
                    ' The pause between the two commands follows the level picked in LstAttesa.
                    Call Attesa(Inv_Koa)
                    Me.PortCOM.Write(StrComando1)                  '//Comando di misura dati aventi Prisma
                    Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando1 + vbCrLf
                Else
                    '-------    Altre tipologie di misura con invio opzionale del Prisma      
                    Me.PortCOM.Write(StrComando)
                    Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
                End If
            Case 6
                Me.PortCOM.Write(StrComando)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
                Call Attesa(7)
                ' The second command goes out only if StringaComando supplied one, but the log
                ' line below is written either way.
                If StrComando1 <> "nn" Then Me.PortCOM.Write(StrComando1)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando1 + vbCrLf
            Case 7
                Me.PortCOM.Write(StrComando)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
                Call Attesa(7)
                ' Type 7 sends the same command twice.
                Me.PortCOM.Write(StrComando)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
            Case 8
                Me.PortCOM.Write(StrComando)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
                Call Attesa(Inv_Koa)
                ' Before the second send the port switches to RTS handshake with DTR low. It stays
                ' that way until Close.
                Me.PortCOM.Handshake = IO.Ports.Handshake.RequestToSend        '//Modalità trattore da terra(Slave)
                Me.PortCOM.DtrEnable = False
                Me.PortCOM.Write(StrComando)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
            Case Else
                Me.PortCOM.Write(StrComando)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando + vbCrLf
        End Select
        '//-----------------------------------------------------------------------
        '//----------      Attesa e riempimento della stringa    ------------
        '//------        in funzione della risposta del TPS         ----------

        StrRisposta = ""                                                                '//Inizializza la stringa di interrogazione
        ' One tick per 1000 ms.
        Me.Timer.Interval = 1000                                                 '//Inizializza la temporizzazione Timer
        Me.PortCOM.ReadTimeout = Me.Timer.Interval
        Secondi = 0
        TimeOut = CInt(Val(Me.TxtTimeOut.Text))
        Me.Timer.Enabled = True
        Do
            ' Lets pending window messages run while waiting, such as timer ticks and a click that
            ' sets Interrompi.
            System.Windows.Forms.Application.DoEvents()
            ' The check is strict, so with TimeOut 5 the loop gives up when Secondi reaches 6. A
            ' non-numeric timeout reads as 0 through Val.
            If Secondi > TimeOut And StrRisposta = "" Then
                MessageBox.Show("E' stato superato il timeout senza ricevere alcun dato. Ricezione dati interrotta!", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                InterruzioneRice = True
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Timeout" + vbCrLf
                Exit Do
            End If
            ' After the timeout with partial data there is no message and no break: the partial
            ' reply goes on to be parsed.
            If Secondi > TimeOut And StrRisposta <> "" Then Exit Do
            If Interrompi Then
                Interrompi = False
                InterruzioneRice = True
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Break" + vbCrLf
                Exit Do
            End If
            Select Case Tipo_Stringa_Invio
                Case 1
                    ' Types 1, 2, 4, 5, 6 and 8 finish once something was received and the input
                    ' buffer is empty, so a pause in the data ends the reply.
                    If StrRisposta <> "" And PortCOM.BytesToRead = 0 Then Exit Do
                Case 2, 4
                    If StrRisposta <> "" And PortCOM.BytesToRead = 0 Then Exit Do
                Case 3, 7
                    If TipoMis = 1 Then
                        ' Types 3 and 7 end on length, not on an idle buffer. For TipoMis 1 the
                        ' reply is complete past 50 characters if it ends in character 3, or past
                        ' 54 regardless; e.g. 51 characters ending in 3 stops here, 55 stops
                        ' anyway.
                        If (StrRisposta.Length > 50 And StrRisposta.EndsWith(Char.ConvertFromUtf32(3))) Or StrRisposta.Length > 54 Then Exit Do
                    Else
                        ' Other measurement types use 30 and 31: more than 30 characters ending in
                        ' character 3, or more than 31 in any case.
                        If (StrRisposta.Length > 30 And StrRisposta.EndsWith(Char.ConvertFromUtf32(3))) Or StrRisposta.Length > 31 Then Exit Do
                    End If
                Case 5
                    If StrRisposta <> "" And PortCOM.BytesToRead = 0 Then Exit Do
                Case 6, 8
                    If StrRisposta <> "" And PortCOM.BytesToRead = 0 Then Exit Do
            End Select

            ' Each read waits first so that more of the reply is in the buffer. Type 5 waits a
            ' fixed 1 instead of Inv_Koa.
            If PortCOM.BytesToRead > 0 Then
                Select Case Tipo_Stringa_Invio
                    Case 1
                        Call Attesa(Inv_Koa)
                        ' ReadLine drops the NewLine sequence, so the line break is added back
                        ' below to keep lines separate in StrRisposta.
                        Try
                            StrRisposta1 = PortCOM.ReadLine()  '//Lettura Temporanea della sting
                        Catch EXT As System.TimeoutException
                            Continue Do
                        End Try

                        StrRisposta = StrRisposta & StrRisposta1 & vbCrLf
                        Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Rx-" & StrRisposta1 + vbCrLf
                    Case 2, 4, 8
                        Call Attesa(Inv_Koa)
                        StrRisposta1 = PortCOM.ReadExisting()
                        StrRisposta = StrRisposta & StrRisposta1
                        Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Rx-" & StrRisposta1 + vbCrLf
                    Case 3, 7
                        Call Attesa(Inv_Koa)
                        StrRisposta1 = PortCOM.ReadExisting()
                        StrRisposta = StrRisposta & StrRisposta1
                        Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Rx-" & StrRisposta1 + vbCrLf
                    Case 5
                        Call Attesa(1)
                        StrRisposta1 = PortCOM.ReadExisting()
                        StrRisposta = StrRisposta & StrRisposta1
                        Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Rx-" & StrRisposta1 + vbCrLf
                    Case 6
                        Call Attesa(Inv_Koa)
                        StrRisposta1 = PortCOM.ReadExisting()
                        StrRisposta = StrRisposta & StrRisposta1
                        Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Rx-" & StrRisposta1 + vbCrLf
                End Select
            End If
        Loop
        ' The whole reply is logged again after the piece-by-piece lines.
        Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Rx-" & StrRisposta & vbCrLf

        '//------------    Invio di eventuale Stringa di terminazione    -----------
        '//----- Lettura di eventuali segnali o errori di trasmissione ----
        If StrComando3 <> "nn" And InterruzioneRice = False Then
            If Tipo_Stringa_Invio = 3 Or Tipo_Stringa_Invio = 7 Then
                Me.PortCOM.Write(StrComando3)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando3 + vbCrLf
                Me.PortCOM.Write(StrComando3)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando3 + vbCrLf
                Call Attesa(1)
            Else
                Me.PortCOM.Write(StrComando3)
                Me.TxtDebug.Text = Me.TxtDebug.Text & Now.Second.ToString & ") Tx-" & StrComando3 + vbCrLf
                Call Attesa(1)
            End If
        End If

        Catch EX As Exception
            MessageBox.Show("Errore inaspettato " & EX.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            PortCOM.Close()
            Me.Timer.Enabled = False
            Me.LabMis.Visible = False
            Exit Sub
        End Try

        ' Both the interrupted and the successful path close the port, stop the timer and hide the
        ' label.
        PortCOM.Close()
        Me.Timer.Enabled = False
        Me.LabMis.Visible = False
        ' No parsing after a timeout or a stop. The sound plays only if its file exists, and
        ' Background play returns at once.
        If InterruzioneRice Then
            InterruzioneRice = False
            If IO.File.Exists(Application.StartupPath & "\Risorse\Sounds\prec_off.wav") Then
                My.Computer.Audio.Play(Application.StartupPath & "\Risorse\Sounds\prec_off.wav", AudioPlayMode.Background)
            End If
            Exit Sub
        Else
            Call ProcessaStringaLettura(TipoMis, StrRisposta, AngoloOriz, AngoloVert, Distanza)
            If IO.File.Exists(Application.StartupPath & "\Risorse\Sounds\prec_on.wav") Then
                My.Computer.Audio.Play(Application.StartupPath & "\Risorse\Sounds\prec_on.wav", AudioPlayMode.Background)
            End If
        End If
    End Sub


End Class
