Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Data.SQLite
Imports ArchPunti.Mod_Global
Imports System.Text
Imports System.Math
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports Newtonsoft.Json
Imports GMap.NET.MapProviders
Imports NorbeRix
Imports ConfigLib
Imports Language.Lingue.ModGlobalTranslate
Partial Public Class frm_arch
    Inherits Form

    ' =========================================================
    ' VARIABILI PER GESTIONE OVERLAY E MARKERS
    ' =========================================================

    Sub DisegnaPuntiTabella(Tabella As String)
        Dim sqlStr As String
        Dim comand As SQLiteCommand = Nothing
        Dim readr As SQLiteDataReader = Nothing
        Dim strNome As String
        Dim NomeOk As String
        Dim lat, lon, latR, lonR As Double
        Dim strLat, strLon As String
        Dim strQ, strNota As String
        Dim cg As New CalcGPS
        Dim Cont, MaxCont As Integer
        Dim pLocale As PointLatLng
        Dim tooltipText As String
        Dim PrimoPunto As Boolean = True
        Dim CentroPos As New PointLatLng(90.0, 180.0)
        Dim CentroNeg As New PointLatLng(-90.0, -180.0)
        ' se il database è aperto, esce
        If objconn.State = ConnectionState.Open Then Exit Sub
        If ListTabelle.Items.Count = 0 Then Exit Sub
        If Not mappaInizializzata Then Exit Sub ' Mappa non ancora pronta,non fa nulla
        If Not GMapControl.Enabled Then Exit Sub ' Mappa disabilitata 
        ' Carica la mappa se non è già inizializzata
        If GMapControl.Overlays.Count = 0 Then
            CaricaMappa()
        End If
        Try
            ' Pulisce i punti della mappa precedenti
            If OverlayPunti IsNot Nothing Then OverlayPunti.Markers.Clear()
            ' Apre il database
            objconn.Open()
            ' The table name is put inside square brackets, and each "]" is doubled so the name
            ' cannot end the identifier early: "a]b" becomes "[a]]b]".
            sqlStr = "SELECT * FROM [" & Replace(Tabella, "]", "]]") & "]"
            comand = New SQLiteCommand(sqlStr, objconn)
            ' Esegue la query
            readr = comand.ExecuteReader
            ' svuota l'elenco dei punti
            Cont = 0
            MaxCont = 500
            ' Index 0 is never filled. Points are stored from 1 up, and every loop over PuntiMappa
            ' starts at 1. This ReDim without Preserve also resets every Sel to False.
            ReDim PuntiMappa(MaxCont)
            ListPuntiMappa.Items.Clear()
            ' Lets the cleared list repaint before the read loop starts. Other queued events can
            ' also run here.
            Application.DoEvents()
            ' Legge la tabella
            While (readr.Read())
                ' The table must have the columns nome, lat, longi, descr, nota, cx, cy, cz and
                ' qt. If one is missing, an exception is thrown and the catch reports it; the
                ' points read until then stay shown.
                strNome = readr("nome").ToString
                NomeOk = strNome
                NomeOk = NomeOk.ToUpper
                ' aggiunge questo punto solo se esiste sia la lat sia la longi
                If Not IsDBNull(readr("lat")) And Not IsDBNull(readr("longi")) Then
                    strLat = readr("lat").ToString
                    latR = cg.DegToRad(strLat)
                    strLon = readr("longi").ToString
                    lonR = cg.DegToRad(strLon)
                    strQ = If(IsDBNull(readr("descr")), "", readr("descr").ToString)
                    strNota = If(IsDBNull(readr("nota")), "", readr("nota").ToString)
                    ' da radianti a gradi
                    lat = latR * 180.0 / PI
                    lon = lonR * 180.0 / PI

                    ' Procede solo se latitudine e longitudine sono diverse da zero
                    If lat <> 0 And lon <> 0 Then
                        pLocale = New PointLatLng(lat, lon)

                        ' Aggiunge un marker alla mappa con tooltip descrittivo
                        tooltipText = NomeOk
                        If Not String.IsNullOrEmpty(strQ) Then tooltipText &= vbCrLf & "Descrizione: " & strQ
                        If Not String.IsNullOrEmpty(strNota) Then tooltipText &= vbCrLf & "Note: " & strNota
                        If Not IsDBNull(readr("cx")) AndAlso Not IsDBNull(readr("cy")) Then
                            tooltipText &= vbCrLf & "X: " & readr("cx").ToString & " Y: " & readr("cy").ToString
                        End If
                        If Not IsDBNull(readr("cz")) Then
                            tooltipText &= vbCrLf & "Z: " & readr("cz").ToString
                        End If

                        ' Scegliere icona in base al nome
                        Dim marker2 As GMarkerGoogle
                        ' PF is tested before ST, so a name such as "PFSTAZIONE" gets the green
                        ' marker. The tests work because NomeOk is already upper case.
                        If NomeOk.StartsWith("PF") Then
                            marker2 = New GMarkerGoogle(pLocale, GMarkerGoogleType.green_small)
                        ElseIf NomeOk.StartsWith("ST") Or NomeOk.Contains("STAZIONE") Then
                            marker2 = New GMarkerGoogle(pLocale, GMarkerGoogleType.red_small)
                        Else
                            marker2 = New GMarkerGoogle(pLocale, GMarkerGoogleType.blue_dot)
                        End If
                        marker2.ToolTipText = tooltipText
                        ' The click handler reads this tag to find the list entry. Selection
                        ' markers use the tag "selezione" instead, so clicks on them are ignored.
                        marker2.Tag = NomeOk  ' Per identificare il punto nel click
                        OverlayPunti.Markers.Add(marker2)
                        ' lo aggiunge anche alla lista
                        ListPuntiMappa.Items.Add(NomeOk)

                        ' Calcola i limiti per centrare la mappa
                        If PrimoPunto Then
                            CentroPos = pLocale
                            CentroNeg = pLocale
                            PrimoPunto = False
                        Else
                            ' confronto diretto delle coordinate
                            If pLocale.Lat < CentroPos.Lat Then CentroPos = New PointLatLng(pLocale.Lat, CentroPos.Lng)
                            If pLocale.Lng < CentroPos.Lng Then CentroPos = New PointLatLng(CentroPos.Lat, pLocale.Lng)
                            If pLocale.Lat > CentroNeg.Lat Then CentroNeg = New PointLatLng(pLocale.Lat, CentroNeg.Lng)
                            If pLocale.Lng > CentroNeg.Lng Then CentroNeg = New PointLatLng(CentroNeg.Lat, pLocale.Lng)
                        End If

                        ' Carica la tabella PuntiMappa() con tutti i relativi parametri
                        Cont += 1
                        ' The array grows by 500 slots at a time: the 501st point raises the bound
                        ' from 500 to 1000.
                        If Cont > MaxCont Then
                            MaxCont += 500
                            ReDim Preserve PuntiMappa(MaxCont)
                        End If
                        PuntiMappa(Cont).Nome = NomeOk
                        ' CoX
                        PuntiMappa(Cont).x = If(IsDBNull(readr("cx")), 0.0#, Val(readr("cx")))
                        ' CoY
                        PuntiMappa(Cont).y = If(IsDBNull(readr("cy")), 0.0#, Val(readr("cy")))
                        ' CoZ
                        PuntiMappa(Cont).z = If(IsDBNull(readr("cz")), 0.0#, Val(readr("cz")))
                        ' Lat and Lon are kept in radians. The orange markers convert them back to
                        ' degrees, and the export writes them as they are.
                        PuntiMappa(Cont).Lat = latR
                        PuntiMappa(Cont).Lon = lonR
                        PuntiMappa(Cont).Quota = If(IsDBNull(readr("qt")), 0.0#, Val(readr("qt")))
                        PuntiMappa(Cont).Descr = strQ
                        PuntiMappa(Cont).Sel = False
                    End If
                End If
            End While
            ' decide se centrare sui punti o andare sulla posizione predefinita
            If Cont > 0 Then
                ' Trims the array so its upper bound equals the number of stored points. When no
                ' point is stored, the bound stays 500 with empty entries and no Sel set.
                ReDim Preserve PuntiMappa(Cont)
                Dim CentroLat, CentroLon As Double
                Dim CentroPoint As PointLatLng
                ' Cont > 0 means at least one point set PrimoPunto to False, so this branch always
                ' runs here.
                If Not PrimoPunto Then
                    ' Calcolo finale del punto centrale
                    CentroLat = (CentroPos.Lat + CentroNeg.Lat) / 2.0
                    CentroLon = (CentroPos.Lng + CentroNeg.Lng) / 2.0
                    CentroPoint = New PointLatLng(CentroLat, CentroLon)
                    ' Centra la mappa
                    GMapControl.Position = CentroPoint
                    GMapControl.Zoom = 4
                End If
            Else
                ' se non c'è nessun punto
                ' posizione di Italia
                GMapControl.Position = New PointLatLng(42.616, 13.178)
                GMapControl.Zoom = 4
            End If

            ' Inizializza l'overlay per i punti selezionati
            InizializzaOverlaySelezioni()

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato sulla lettura dell'archivio", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The reader is closed before the connection.
            If readr IsNot Nothing Then
                If Not readr.IsClosed Then
                    readr.Close()
                End If
            End If
            If objconn.State = ConnectionState.Open Then
                objconn.Close()
            End If
            If comand IsNot Nothing Then comand.Dispose()
            If cg IsNot Nothing Then cg = Nothing
        End Try
    End Sub
    Private Sub ListaMappe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListMappe.SelectedIndexChanged
        ' esclude il caso in cui sia disabilitato (durante la fase in cui sta facendo la lista delle mappe disponibili
        If Not GMapControl.Enabled Then Exit Sub
        ' se tutto è caricato e non è nella fase iniziale di caricamento
        If Not OnLoading Then
            ' se lo zoom è al minimo lo porta a 5
            If GMapControl.Zoom = 4 Then
                ' A zoom of exactly 4, the level set after loading points, is raised to 5 before
                ' the map is reloaded.
                GMapControl.Zoom = 5
            End If
            CaricaMappa()
        End If
    End Sub
    Private Sub EsportaPuntiDaMappa()
        Dim strWrite As String
        Dim strSep As String
        Dim idx As Integer
        Dim objwrite As StreamWriter
        Dim MaxVet As Integer
        ' Controlla se c'è almeno un punto selezionato
        MaxVet = PuntiMappa.GetUpperBound(0)
        idx = 1
        Do While idx <= MaxVet
            If PuntiMappa(idx).Sel Then Exit Do
            idx += 1
        Loop
        If idx > MaxVet Then
            ' non ci sono punti selezionati
            MessageBox.Show(TradGlob.Traduci("Selezionare almeno un punto dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        FileEsp = ThpTempDir & "\imparch.tmp"
        ' Fields are separated by the character with code 1, so commas in a description do not
        ' split a field.
        strSep = ChrW(1)
        ' The file is deleted and rewritten on every export. It is written in the system ANSI code
        ' page.
        If File.Exists(FileEsp) Then File.Delete(FileEsp)
        objwrite = New StreamWriter(FileEsp, False, System.Text.Encoding.Default)
        ' riscrive in formato CSV
        Try
            ' ora esporta i punti sel
            MaxVet = PuntiMappa.GetUpperBound(0)
            For idx = 1 To MaxVet
                If PuntiMappa(idx).Sel Then
                    ' Replace forces a dot as decimal separator when the current culture writes a
                    ' comma: 12,5 becomes 12.5. Each line has 5 fields: name, x, y, z,
                    ' description.
                    strWrite = PuntiMappa(idx).Nome & strSep & PuntiMappa(idx).x.ToString.Replace(",", ".") & strSep & PuntiMappa(idx).y.ToString.Replace(",", ".") & strSep & PuntiMappa(idx).z.ToString.Replace(",", ".") & strSep & PuntiMappa(idx).Descr
                    If OpExpLatLon.Checked Then
                        ' When OpExpLatLon is checked, 3 more fields follow: Lat and Lon in
                        ' radians, then Quota. Each line then has 8 fields.
                        strWrite = strWrite & strSep & PuntiMappa(idx).Lat.ToString.Replace(",", ".") & strSep & PuntiMappa(idx).Lon.ToString.Replace(",", ".") & strSep & PuntiMappa(idx).Quota.ToString.Replace(",", ".")
                    End If
                    objwrite.WriteLine(strWrite)
                End If
            Next

            objwrite.Close()
        Finally
            If objwrite IsNot Nothing Then objwrite.Dispose()
        End Try

        ' Chiude il form
        Me.Close()
    End Sub
    Private Sub BtnEspMappa_Click(sender As Object, e As EventArgs) Handles BtnEspMappa.Click
        EsportaPuntiDaMappa()
    End Sub
    ' =========================================================
    ' OVERLAY E MARKERS - GESTIONE AVANZATA
    ' =========================================================

    ''' <summary>
    ''' Inizializza l'overlay per gestire i punti selezionati
    ''' </summary>
    Private Sub InizializzaOverlaySelezioni()
        If OverlaySelezioni Is Nothing Then
            OverlaySelezioni = New GMapOverlay("selezioni")
        Else
            ' Pulisce i marker esistenti
            OverlaySelezioni.Markers.Clear()
            OverlaySelezioni.Routes.Clear()
            OverlaySelezioni.Polygons.Clear()
        End If

        ' Verifica se l'overlay è già presente nella mappa
        Dim OverlayPresente As Boolean = False
        ' Looks the overlay up by Id. The same instance is never added twice, even after the table
        ' is reloaded.
        For Each layer In GMapControl.Overlays
            If layer.Id = "selezioni" Then
                OverlayPresente = True
                Exit For
            End If
        Next

        ' Se non è presente, lo aggiunge
        If Not OverlayPresente Then
            GMapControl.Overlays.Add(OverlaySelezioni)
        End If
    End Sub

    ''' <summary>
    ''' Gestisce il click sui marker della mappa per selezione/deselezione
    ''' </summary>
    Private Sub GMapControl_OnMarkerClick(item As GMapMarker, e As MouseEventArgs) Handles GMapControl.OnMarkerClick
        Try
            ' Only markers with a tag are handled. Exceptions are swallowed so a bad click does
            ' not interrupt the map.
            If TypeOf item Is GMarkerGoogle AndAlso item.Tag IsNot Nothing Then
                Dim tagValue As String = item.Tag.ToString()
                ' Verifica che non sia un marker di selezione
                If tagValue <> "selezione" Then
                    ' Il tag contiene il nome del punto archeo
                    Dim nomePunto As String = CType(item, GMarkerGoogle).Tag.ToString()
                    ' Toggle della selezione del punto
                    ToggleSelezionePunto(nomePunto, True)
                End If
            End If
        Catch ex As Exception
            ' Gestione silenziosa degli errori per non bloccare l'interfaccia
        End Try
    End Sub

    ''' <summary>
    ''' Toggle della selezione di un punto archeo
    ''' </summary>
    Private Sub ToggleSelezionePunto(nomePunto As String, dallaMappa As Boolean)
        Try
            ' Trova l'indice nella lista
            Dim indice As Integer = -1
            For i As Integer = 0 To ListPuntiMappa.Items.Count - 1
                ' Matching ignores case and the first match wins. With duplicate names, only the
                ' first list entry and the first array slot change.
                If ListPuntiMappa.Items(i).ToString().Equals(nomePunto, StringComparison.OrdinalIgnoreCase) Then
                    indice = i
                    Exit For
                End If
            Next

            If indice >= 0 Then
                ' Determina lo stato attuale della selezione
                Dim selezionato As Boolean = False
                If TypeOf ListPuntiMappa Is CheckedListBox Then
                    selezionato = ListPuntiMappa.GetItemChecked(indice)
                End If

                ' Toggle della selezione
                Dim nuovaSelezione As Boolean = Not selezionato

                ' Aggiorna la CheckedListBox
                If Not dallaMappa OrElse TypeOf ListPuntiMappa Is CheckedListBox Then
                    ' SetItemChecked raises ItemCheck, so ListPuntiMappa_ItemCheck also writes the
                    ' same new state into PuntiMappa.
                    ListPuntiMappa.SetItemChecked(indice, nuovaSelezione)
                End If

                ' Evidenzia e centra il punto nella lista
                AggiornaEvidenziazioneInLista(nomePunto, indice)

                ' Aggiorna la selezione nell'array dei punti
                AggiornaSelezionePuntiMappa(nomePunto, nuovaSelezione)

                ' Aggiorna la visualizzazione sulla mappa
                AggiornaVisualizzazioneMappa()
            End If

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Gestisce il cambio di selezione nella CheckedListBox dei punti
    ''' </summary>
    Private Sub ListPuntiMappa_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListPuntiMappa.ItemCheck
        ' ItemCheck is raised before the check state changes. BeginInvoke runs the update after
        ' the control has applied it, and e.NewValue gives the state being set.
        Me.BeginInvoke(New Action(
            Sub()
                ' 1. Legge nome e indice del punto
                Dim indice As Integer = e.Index
                Dim nomePunto As String = ListPuntiMappa.Items(indice).ToString()

                ' 2. Aggiorna highlight su mappa e indice
                AggiornaEvidenziazioneInLista(nomePunto, indice)

                ' 3. Aggiorna PuntiMappa() e Sel in base al nuovo stato
                Dim selezionato As Boolean
                If e.NewValue = CheckState.Checked Then
                    selezionato = True
                Else
                    selezionato = False
                End If
                AggiornaSelezionePuntiMappa(nomePunto, selezionato)

                ' 4. Ridisegna marker arancioni
                AggiornaVisualizzazioneMappa()
            End Sub
        ))
    End Sub

    ''' <summary>
    ''' Aggiorna l'evidenziazione e centra il punto nella lista
    ''' </summary>
    Private Sub AggiornaEvidenziazioneInLista(nomePunto As String, indice As Integer)
        Try
            ' Seleziona e centra il punto nella lista
            ListPuntiMappa.SelectedIndex = indice
            ' Keeps up to two rows above the selected item visible. For index 0 or 1 the top row
            ' is 0.
            ListPuntiMappa.TopIndex = Math.Max(0, indice - 2)
            ListPuntiMappa.Focus()
        Catch ex As Exception
            ' Gestione silenziosa degli errori
        End Try
    End Sub

    ''' <summary>
    ''' Aggiorna lo stato di selezione nell'array PuntiMappa
    ''' </summary>
    Private Sub AggiornaSelezionePuntiMappa(nomePunto As String, selezionato As Boolean)
        Try
            If PuntiMappa IsNot Nothing Then
                ' Stops at the first matching name, as the list lookup does.
                For i As Integer = 1 To PuntiMappa.GetUpperBound(0)
                    If PuntiMappa(i).Nome.Equals(nomePunto, StringComparison.OrdinalIgnoreCase) Then
                        PuntiMappa(i).Sel = selezionato
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' Gestione silenziosa degli errori
        End Try
    End Sub

    ''' <summary>
    ''' Aggiorna la visualizzazione dei punti selezionati sulla mappa
    ''' </summary>
    Private Sub AggiornaVisualizzazioneMappa()
        Try
            ' Also creates and attaches the overlay if it is missing, so this method can run
            ' before any table is loaded.
            InizializzaOverlaySelezioni()
            OverlaySelezioni.Markers.Clear()

            If PuntiMappa IsNot Nothing Then
                For i As Integer = 1 To PuntiMappa.GetUpperBound(0)
                    If PuntiMappa(i).Sel Then
                        ' Calcola le coordinate del punto
                        Dim posizione As New PointLatLng(PuntiMappa(i).Lat * 180.0 / System.Math.PI, PuntiMappa(i).Lon * 180.0 / System.Math.PI)

                        ' Crea marker arancione per selezione
                        Dim markerSelezione As New GMarkerGoogle(posizione, GMarkerGoogleType.orange_small)
                        markerSelezione.ToolTipText = "SELEZIONATO: " & PuntiMappa(i).Nome
                        ' This tag makes GMapControl_OnMarkerClick ignore the orange markers, so a
                        ' click on them does not toggle the point a second time.
                        markerSelezione.Tag = "selezione"
                        OverlaySelezioni.Markers.Add(markerSelezione)

                    End If
                Next
            End If

            GMapControl.Refresh()
        Catch ex As Exception
            ' Gestione silenziosa degli errori
        End Try
    End Sub

    ''' <summary>
    ''' Ottiene la lista dei punti selezionati
    ''' </summary>
    Private Function GetPuntiSelezionati() As List(Of PuntoArchivio)
        ' Returns copies of the selected PuntoArchivio values in index order. The list is empty
        ' when nothing is selected or nothing is loaded.
        Dim puntiSelezionati As New List(Of PuntoArchivio)

        Try
            If PuntiMappa IsNot Nothing Then
                For i As Integer = 1 To PuntiMappa.GetUpperBound(0)
                    If PuntiMappa(i).Sel Then
                        puntiSelezionati.Add(PuntiMappa(i))
                    End If
                Next
            End If
        Catch ex As Exception
            ' Gestione silenziosa degli errori
        End Try

        Return puntiSelezionati
    End Function

    ''' <summary>
    ''' Seleziona tutti i punti visibili
    ''' </summary>
    Public Sub SelezionaTuttiIPunti()
        Try
            If TypeOf ListPuntiMappa Is CheckedListBox Then
                With ListPuntiMappa
                    For i As Integer = 0 To .Items.Count - 1
                        ' Each SetItemChecked raises ItemCheck, which marks the point in
                        ' PuntiMappa later through BeginInvoke.
                        .SetItemChecked(i, True)
                    Next
                End With

                ' Aggiorna la visualizzazione della mappa
                AggiornaVisualizzazioneMappa()
            End If
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deseleziona tutti i punti
    ''' </summary>
    Public Sub DeselezionaTuttiIPunti()
        Try
            If TypeOf ListPuntiMappa Is CheckedListBox Then
                With ListPuntiMappa
                    For i As Integer = 0 To .Items.Count - 1
                        .SetItemChecked(i, False)
                    Next
                End With

                ' Aggiorna l'array PuntiMappa
                If PuntiMappa IsNot Nothing Then
                    ' The array is cleared directly as well, so Sel is already False before the
                    ' deferred ItemCheck updates run.
                    For i As Integer = 1 To PuntiMappa.GetUpperBound(0)
                        PuntiMappa(i).Sel = False
                    Next
                End If

                ' Aggiorna la visualizzazione della mappa
                AggiornaVisualizzazioneMappa()
            End If
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub BtnFinLoc_Click(sender As Object, e As EventArgs) Handles BtnFinLoc.Click
        CercaLocalita()
    End Sub

    ''' <summary>
    ''' Aggiunge un marker temporaneo per la località cercata
    ''' </summary>
    Private Sub AggiungiMarkerTemporaneo(coordinate As PointLatLng, nomeLocalita As String)
        Try
            ' Prepara l'overlay della località
            If OverlayLocalita Is Nothing Then
                OverlayLocalita = New GMapOverlay("localita")
                GMapControl.Overlays.Add(OverlayLocalita)
            Else
                ' Only one search marker is kept. Each new search replaces the earlier one.
                OverlayLocalita.Markers.Clear()
            End If

            ' Rimuove il marker precedente se esiste
            If MarkerLocalitaCorrente IsNot Nothing Then
                OverlayLocalita.Markers.Remove(MarkerLocalitaCorrente)
            End If

            ' Crea nuovo marker per la località
            MarkerLocalitaCorrente = New GMarkerGoogle(coordinate, GMarkerGoogleType.blue_pushpin)
            MarkerLocalitaCorrente.ToolTipText = String.Format("Località: {0}", nomeLocalita)
            MarkerLocalitaCorrente.Tag = "localita_ricerca"
            OverlayLocalita.Markers.Add(MarkerLocalitaCorrente)

            ' Timer per rimuovere il marker dopo 30 secondi
            Dim tmrRimozione As New Timer()
            Dim markerDaRimuovere As GMarkerGoogle = MarkerLocalitaCorrente
            tmrRimozione.Interval = 30000 ' 30 secondi
            AddHandler tmrRimozione.Tick, Sub()
                                              Try
                                                  If OverlayLocalita IsNot Nothing Then
                                                      OverlayLocalita.Markers.Remove(markerDaRimuovere)
                                                  End If
                                                  ' The timer stops and disposes itself after its
                                                  ' first tick, so it fires only once.
                                                  tmrRimozione.Stop()
                                                  tmrRimozione.Dispose()
                                              Catch
                                              End Try
                                          End Sub
            tmrRimozione.Start()

        Catch ex As Exception
            ' Gestione silenziosa degli errori
        End Try
    End Sub
    Private Sub TraduciInterfaccia()
        ' 1. Traduci la form stessa
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' 2. Traduci ricorsivamente tutti i controlli contenuti
        TraduciControlli(Me.Controls)

        ' 3. Traduci contenuto della Form
        ' Traduzione pulsanti toolbar 
        If TypeOf Me Is Form Then
            With Me
                ' Only the top-level controls are checked here. TraduciControlli has already
                ' reached ToolStrips at every depth.
                For Each C In .Controls
                    ' Test su ogni controllo
                    If TypeOf C Is ToolStrip Then
                        TraduciToolStrip(CType(C, ToolStrip))
                    End If
                    If TypeOf C Is ToolStripMenuItem Then
                        TraduciToolStripMenuItems(CType(C, ToolStripMenuItem))
                    End If
                Next

            End With
        End If
    End Sub

    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each C As Control In controls

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''' INIZIO BLOCCO DA CAMBIARE per ogni form '''' BUTTON = TEXT ''' 
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Select Case True
                ' Select Case True runs only the first case whose type test matches.
                Case TypeOf C Is Button
                    C.Text = TradGlob.TraduciDaMemoria(C.Text)
                Case TypeOf C Is Label
                    C.Text = TradGlob.TraduciDaMemoria(C.Text)
                Case TypeOf C Is CheckBox
                    C.Text = TradGlob.TraduciDaMemoria(C.Text)
                Case TypeOf C Is RadioButton
                    C.Text = TradGlob.TraduciDaMemoria(C.Text)
                Case TypeOf C Is TabPage
                    C.Text = TradGlob.TraduciDaMemoria(C.Text)
                Case TypeOf C Is GroupBox
                    C.Text = TradGlob.TraduciDaMemoria(C.Text)
                Case TypeOf C Is ToolStrip
                    TraduciToolStrip(CType(C, ToolStrip))
                Case Else
            End Select
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''' FINE BLOCCO DA CAMBIARE per ogni form '''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 

            ' Ricorsione per i controlli annidati (es: GroupBox, Panel...)
            If C.HasChildren Then
                TraduciControlli(C.Controls)
            End If
        Next
    End Sub

    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each Menu As ToolStripItem In toolStrip.Items
            ' Traduzione solo pulsanti
            If TypeOf Menu Is ToolStripButton OrElse TypeOf Menu Is ToolStripLabel Then
                Menu.Text = TradGlob.TraduciDaMemoria(Menu.Text)
                Menu.ToolTipText = TradGlob.TraduciDaMemoria(Menu.ToolTipText)

            ElseIf TypeOf Menu Is ToolStripMenuItem Then
                Menu.Text = TradGlob.TraduciDaMemoria(Menu.Text)
                TraduciToolStripMenuItems(CType(Menu, ToolStripMenuItem))

            ElseIf TypeOf Menu Is ToolStripDropDownButton Then
                Menu.Text = TradGlob.TraduciDaMemoria(Menu.Text)
                Menu.ToolTipText = TradGlob.TraduciDaMemoria(Menu.ToolTipText)
                TraduciToolStripDropDownButton(CType(Menu, ToolStripDropDownButton))
            Else
                ' Non traduciamo altri tipi di controlli all'interno della ToolStrip 
            End If

        Next
    End Sub


    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Traduce i sotto-elementi di un menu
        For Each SubMenu As ToolStripItem In menuItem.DropDownItems
            ' Every sub-item gets its text and tooltip translated, whatever its type.
            SubMenu.Text = TradGlob.TraduciDaMemoria(SubMenu.Text)
            SubMenu.ToolTipText = TradGlob.TraduciDaMemoria(SubMenu.ToolTipText)

            ' Se è a sua volta un menu, ripeti ricorsivamente
            If TypeOf SubMenu Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(SubMenu, ToolStripMenuItem))
            End If
        Next
    End Sub
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' traduce ricorsivamente tutte le voci del menu partendo da un certo punto
        For Each subItm As ToolStripItem In dropDownButton.DropDownItems
            subItm.Text = TradGlob.TraduciDaMemoria(subItm.Text)
            subItm.ToolTipText = TradGlob.TraduciDaMemoria(subItm.ToolTipText)
            If TypeOf subItm Is ToolStripMenuItem Then
                Call TraduciToolStripMenuItems(subItm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks the place typed in TxtLocFind up with the OpenStreetMap geocoder, marks it and
    ''' centres the map there; when the geocoder cannot be reached or finds nothing, says so.
    ''' </summary>
    Private Sub CercaLocalita()
        Dim Localita As String = TxtLocFind.Text.Trim
        If Localita = "" Then Exit Sub
        Try
            Using wc As New System.Net.WebClient()
                wc.Encoding = Encoding.UTF8
                wc.Headers.Add("User-Agent", ConfigManager.GetSetting("AppName", "Drasanex"))
                Dim risposta As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(wc.DownloadString("https://nominatim.openstreetmap.org/search?format=json&limit=1&q=" & Uri.EscapeDataString(Localita)))
                If risposta.Count > 0 Then
                    Dim pos As New PointLatLng(Val(risposta(0)("lat").ToString), Val(risposta(0)("lon").ToString))
                    AggiungiMarkerTemporaneo(pos, Localita)
                    GMapControl.Position = pos
                    Exit Sub
                End If
            End Using
        Catch ex As Exception
        End Try
        MessageBox.Show(TradGlob.Traduci("Località non trovata", striLingua, "TabMsg") & ": " & Localita, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
