' Fills in missing latitude and longitude for archive points, handles renaming and reloading the
' selected archive table, and sets up the map control. Named grid rows whose latitude and
' longitude are both non-zero pair local plane coordinates with UTM coordinates. A four-parameter
' rotation, scale and shift is fitted to those pairs by least squares, outliers are dropped once
' and the fit is repeated. The result is written back to the SQLite table for rows with zero
' coordinates, and the grid is reloaded. On the map side, CaricaMappa clears mappaInizializzata so
' that the next zoom change draws the points of the selected table once, after which the flag
' blocks further redraws.
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports System.Data.SQLite
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsForms.ToolTips
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports EvreRia
Imports Language
Imports ConfigLib
Imports Newtonsoft.Json.Linq
Imports System.Net

Partial Public Class frm_arch
    Inherits System.Windows.Forms.Form
    'APP Archeopunti
    '-OverlayPunti (GMapOverlay)
    '    -Markers (GMarkerGoogle) 
    '    -Routes ()
    '    -Polygons ()
    '-OverlaySelezioni
    '    -GMarkerGoogle

#Region "Variabili e costanti"

#Region "Variabili livelli mappa selezioni"

#End Region


#End Region

    ''' <summary>
    ''' Works only when a table is selected; after a successful rename the table list is rebuilt,
    ''' because the old name is no longer valid.
    ''' </summary>
    Private Sub BtnRenameArch_Click(sender As Object, e As System.EventArgs) Handles BtnRenameArch.Click
        If ListTabelle.Text.Trim() = "" Then Exit Sub
        If RinominaArchivio() Then
            NoAgg = True 'per evitare di aggiornare la griglia
            CreaListaTabelle()
            NoAgg = False
            ' The grid refresh was suppressed while the list was rebuilt, so the first table is
            ' selected and loaded here. With no tables left, an empty points grid is prepared.
            If ListTabelle.Items.Count > 0 Then
                ListTabelle.SelectedIndex = 0
                Dim a As String = ListTabelle.Text
                If a.Trim <> "" Then
                    PopolaGrigliaPunti(a)
                End If
            Else
                PreparaTabellaPunti()
            End If
        End If

    End Sub

    Private Sub BtnReload_Click(sender As Object, e As System.EventArgs) Handles BtnReload.Click
        Dim Tabella As String = ListTabelle.Text.Trim()
        If GMapControl.Enabled Then
            ' Setting the flag before drawing makes the zoom-change handler exit, so a zoom change
            ' that follows this draw does not draw the same table again.
            mappaInizializzata = True
            DisegnaPuntiTabella(Tabella)
        End If
    End Sub


#Region "Calcolo coordinate geografiche dei punti con latitudine e longitudine = 0"

    ''' <summary>
    ''' DiffMax is the largest residual, in the units of the fitted coordinates, that a control
    ''' point may have before it is rejected. Rows are read from GridPunti and the table name from
    ''' ListTabelle.
    ''' </summary>
    Private Sub CalcolaWGS84_PF(ByVal DiffMax As Single)
        Dim Tabella As String = ListTabelle.Text
        If Tabella.Trim() = "" Then Exit Sub

        Dim fGPS As New CalcGPS
        Dim co_rel(), co_ass() As CoordinatePair
        Dim i As Integer, vtnbar() As Double
        Dim lprec As String
        Dim fuso As Short
        Dim x, y As Double, np As Short
        Dim lat, longi As Double
        GridPunti.ClearSelection()
        ' Both arrays are used from index 1, to match the solver's indexing, so index 0 is left
        ' unused. RowCount + 1 slots always leave room for every row.
        ReDim co_rel(GridPunti.RowCount)
        ReDim co_ass(GridPunti.RowCount)
        fuso = 0
        np = 0 'punti noti
        For i = 1 To GridPunti.RowCount
            ' Rows with an empty name are neither used as control points nor updated later.
            If GridPunti.Item("nome", i - 1).Value.ToString <> "" Then
                'coordinate note a piano terra
                x = Val(GridPunti.Item("cx", i - 1).Value)
                y = Val(GridPunti.Item("cy", i - 1).Value)
                'determino il fuso
                lprec = GridPunti.Item("lat", i - 1).Value.ToString
                lat = fGPS.DegToRad(lprec)
                lprec = GridPunti.Item("longi", i - 1).Value.ToString
                longi = fGPS.DegToRad(lprec)
                ' A point is a control point only when both values are non-zero. A row with just
                ' one of them at zero is neither used here nor updated by
                ' AggiornaDatabaseConLatLon, which updates only rows where both are zero.
                If lat <> 0 And longi <> 0 Then
                    ' The UTM zone comes from the first control point's longitude and is reused
                    ' for every point, including the inverse conversion when the database is
                    ' written.
                    If fuso = 0 Then
                        fuso = fGPS.DeterminaFuso(longi)
                    End If
                    'leggo coord note in gauss boaga
                    np = CShort(np + 1)
                    co_rel(np).x = x
                    co_rel(np).y = y
                    'trasformo le coordinate note in UTM
                    fGPS.GeograficheToUTM(lat, longi, x, y, 3, fuso)
                    co_ass(np).x = x
                    co_ass(np).y = y
                End If
            End If
        Next

        ReDim Preserve co_rel(np)
        ReDim Preserve co_ass(np)

        ' Four unknowns need at least two points, and the fit then rejects outliers. Four is the
        ' floor required before anything is attempted.
        If np < 4 Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Calcolo impossibile, servono almeno 4 punti con latitudine e longitudine note", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor

        ReDim vtnbar(0)


        ' vtnbar is passed ByRef and re-dimensioned inside, so on success it holds the four fitted
        ' parameters at indexes 1 to 4.
        If CalcolaParametriRoto(co_rel, co_ass, np, vtnbar, DiffMax) Then
            'Aggiorno il database
            AggiornaDatabaseConLatLon(vtnbar, fuso, Tabella, fGPS)
        End If


        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The fitted model is X = p1 + x·p3 + y·p4 and Y = p2 + y·p3 − x·p4, where p3 and p4 together
    ''' carry scale and rotation. Example: with p1 = 1000, p2 = 2000, p3 = 1 and p4 = 0, the local
    ''' point (10, 20) maps to (1010, 2020). CoRel, CoAss and NumPtiNoti are all changed for the
    ''' caller, because rejected points are removed from them.
    ''' </summary>
    Private Function CalcolaParametriRoto(ByRef CoRel() As CoordinatePair, ByRef CoAss() As CoordinatePair, ByRef NumPtiNoti As Short, ByRef vtnbar() As Double, ByVal DiffMax As Single) As Boolean
        Dim Trinv As New CalcMatrix
        ' Ricerca dei parametri della rototraslazione
        ' CoRel=sistema di riferimento relativo
        ' CoAss=sistema di riferimento assoluto

        'verifico che il sistema di riferimento sia tutto positivo
        VerificaSistemaRiferimentoTAF(CoRel, CoAss, NumPtiNoti)

        ' predispongo la soluzione ai minimi quadrati del sistema sovrabbondante
        ' applico il principio delle variazioni delle coordinate
        Dim A(NumPtiNoti * 2, 4) As Double
        Dim R(NumPtiNoti * 2, 1) As Double
        Dim i As Short
        ' Each point gives two equations: the odd row is the X equation (1, 0, x, y) and the even
        ' row is the Y equation (0, 1, y, −x). R holds the matching absolute X and Y.
        For i = 1 To NumPtiNoti
            A(i * 2 - 1, 1) = 1
            A(i * 2 - 1, 2) = 0
            A(i * 2 - 1, 3) = CoRel(i).x
            A(i * 2 - 1, 4) = CoRel(i).y
            A(i * 2, 1) = 0
            A(i * 2, 2) = 1
            A(i * 2, 3) = CoRel(i).y
            A(i * 2, 4) = -CoRel(i).x
        Next i
        For i = 1 To NumPtiNoti
            R(i * 2 - 1, 1) = CoAss(i).x
            R(i * 2, 1) = CoAss(i).y
        Next i
        Dim C(NumPtiNoti * 2, 4) As Double
        ' Premultiplying both sides by the transpose turns the overdetermined 2n×4 system into the
        ' 4×4 normal equations, whose solution is the least-squares fit.
        C = Trinv.Trasposta(A)
        ' premoltiplico per la trasposta dei coefficienti
        A = Trinv.MMol(C, A)
        R = Trinv.MMol(C, R)
        ' risolvo il sistema con il metodo di Gauss
        If VarGlobal.Annulla Then
            VarGlobal.Annulla = False
            Trinv = Nothing
            Return False
        End If
        ' vtnbar is seeded with the right-hand side; LinEqu solves A·v = vtnbar and leaves the
        ' solution in vtnbar. A False result means no solution was found.
        ReDim vtnbar(4)
        For i = 1 To 4
            vtnbar(i) = R(i, 1)
        Next i
        If Not Trinv.LinEqu(A, vtnbar) Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Soluzione impossibile", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Trinv = Nothing
            Return False
        End If
        'cerco quali punti elaborati hanno un errore superiore al limite
        Dim AssCal(NumPtiNoti) As Integer
        Dim count As Integer
        Dim co As CoordinatePair
        count = 0
        ' A point is rejected when its X or Y residual is larger than DiffMax. Example: with
        ' DiffMax = 50, residuals of 60 and 5 mark the point.
        For i = 1 To NumPtiNoti
            co.x = vtnbar(1) + CoRel(i).x * vtnbar(3) + CoRel(i).y * vtnbar(4)
            co.y = vtnbar(2) + CoRel(i).y * vtnbar(3) - CoRel(i).x * vtnbar(4)
            If Math.Abs(CoAss(i).x - co.x) > DiffMax Or
                    Math.Abs(CoAss(i).y - co.y) > DiffMax Then
                AssCal(i) = 1
                count += 1
            End If
        Next i
        'creo nuovi array che escludono quei punti
        If count = NumPtiNoti Then
            Trinv = Nothing
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Calcolo coordinate geografiche impossibile. Riprovare l'importazione aumentando la tolleranza per il calcolo automatico delle coordinate mancanti", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' A rejected point is overwritten by the last point and the count shrinks. Stepping i back
        ' makes the moved-in point get checked too. Point order is not kept.
        i = 0
        Do
            i = CShort(i + 1)
            If AssCal(i) = 1 Then
                CoRel(i) = CoRel(NumPtiNoti)
                CoAss(i) = CoAss(NumPtiNoti)
                AssCal(i) = AssCal(NumPtiNoti)
                i = CShort(i - 1)
                NumPtiNoti = CShort(NumPtiNoti - 1)
            End If
        Loop While i < NumPtiNoti
        ReDim Preserve CoRel(NumPtiNoti)
        ReDim Preserve CoAss(NumPtiNoti)
        'rifaccio il calcolo
        ReDim A(NumPtiNoti * 2, 4)
        ReDim R(NumPtiNoti * 2, 1)
        For i = 1 To NumPtiNoti
            A(i * 2 - 1, 1) = 1
            A(i * 2 - 1, 2) = 0
            A(i * 2 - 1, 3) = CoRel(i).x
            A(i * 2 - 1, 4) = CoRel(i).y
            A(i * 2, 1) = 0
            A(i * 2, 2) = 1
            A(i * 2, 3) = CoRel(i).y
            A(i * 2, 4) = -CoRel(i).x
        Next i
        For i = 1 To NumPtiNoti
            R(i * 2 - 1, 1) = CoAss(i).x
            R(i * 2, 1) = CoAss(i).y
        Next i
        ReDim C(NumPtiNoti * 2, 4)
        C = Trinv.Trasposta(A)
        ' premoltiplico per la trasposta dei coefficienti
        A = Trinv.MMol(C, A)
        R = Trinv.MMol(C, R)
        ' risolvo il sistema con il metodo di Gauss
        If VarGlobal.Annulla Then
            VarGlobal.Annulla = False
            Trinv = Nothing
            Return False
        End If
        ReDim vtnbar(4)
        For i = 1 To 4
            vtnbar(i) = R(i, 1)
        Next i
        If Not Trinv.LinEqu(A, vtnbar) Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Soluzione impossibile", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Trinv = Nothing
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Riprovare l'importazione aumentando la tolleranza per il calcolo automatico delle coordinate mancanti", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Dim CoMed, Et, rx, ry As Double
        CoMed = 0
        Et = 0
        ' Root mean square of the X and Y residuals over the surviving points, shown separately so
        ' the user can judge the fit.
        For i = 1 To NumPtiNoti
            rx = vtnbar(1) + CoRel(i).x * vtnbar(3) + CoRel(i).y * vtnbar(4)
            ry = vtnbar(2) + CoRel(i).y * vtnbar(3) - CoRel(i).x * vtnbar(4)
            CoMed = CoMed + Math.Pow(CoAss(i).x - rx, 2)
            Et = Et + Math.Pow(CoAss(i).y - ry, 2)
        Next i
        CoMed = Math.Sqrt(CoMed / NumPtiNoti)
        Et = Math.Sqrt(Et / NumPtiNoti)

        MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Nuove coordinate elaborate con successo.", striLingua, "TabMsg") + vbCrLf +
                        "sqm X = " & VarGlobal.MyOutFormat(CoMed, Lingue.ModGlobalTranslate.TradGlob.Traduci("0.000000", striLingua, "TabMsg"), 0) & vbCrLf &
                        "sqm Y = " & VarGlobal.MyOutFormat(Et, "0.000000", 0), "Coordinate punti mancanti", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Trinv = Nothing
        Return True

    End Function
    ''' <summary>
    ''' Splits points by local Y: above 1000000 counts in neg, otherwise in sup. When both groups
    ''' are present, the smaller group is removed so that all points come from the same reference
    ''' system. On a tie, nothing is removed. This runs after the caller's four-point check, so
    ''' fewer points can remain.
    ''' </summary>
    Private Sub VerificaSistemaRiferimentoTAF(ByRef CoRel() As CoordinatePair, ByRef CoAss() As CoordinatePair, ByRef NumPtiNoti As Short)
        'verifico che coordinate derivate da sistema con tutti i valori negativi/positivi (cioè coordinate derivate sia da sistema di riferimento a piano terra che da coordinate geografiche 
        Dim sup, neg As Short
        Dim i As Short
        For i = 1 To NumPtiNoti
            If CoRel(i).y > 1000000 Then
                neg = CShort(neg + 1)
            Else
                sup = CShort(sup + 1)
            End If
        Next
        ' All points fall in one group: there is nothing to remove.
        If sup = 0 And neg = NumPtiNoti Then
            Exit Sub
        ElseIf sup = NumPtiNoti And neg = 0 Then
            Exit Sub
        End If

        If sup > neg Then
            'azzero i punti negativi
            For i = 1 To NumPtiNoti
                If CoRel(i).y > 1000000 Then
                    CoRel(i).y = 0
                    CoRel(i).x = 0
                    CoAss(i).x = 0
                    CoAss(i).y = 0
                End If
            Next
            ' Any point whose four values are all zero is removed by swapping in the last point
            ' and shortening the count. A point that was already all zero is dropped too.
            i = 0
            Do
                i = CShort(i + 1)
                If CoRel(i).x = 0 And CoRel(i).y = 0 And CoAss(i).x = 0 And CoAss(i).y = 0 Then
                    CoRel(i) = CoRel(NumPtiNoti)
                    CoAss(i) = CoAss(NumPtiNoti)
                    i = CShort(i - 1)
                    NumPtiNoti = CShort(NumPtiNoti - 1)
                End If
            Loop While i < NumPtiNoti
            ReDim Preserve CoRel(NumPtiNoti)
            ReDim Preserve CoAss(NumPtiNoti)
        ElseIf sup < neg Then
            'azzero i punti positivi
            For i = 1 To NumPtiNoti
                If CoRel(i).y < 1000000 Then
                    CoRel(i).y = 0
                    CoRel(i).x = 0
                    CoAss(i).x = 0
                    CoAss(i).y = 0
                End If
            Next
            i = 0
            Do
                i = CShort(i + 1)
                If CoRel(i).x = 0 And CoRel(i).y = 0 And CoAss(i).x = 0 And CoAss(i).y = 0 Then
                    CoRel(i) = CoRel(NumPtiNoti)
                    CoAss(i) = CoAss(NumPtiNoti)
                    i = CShort(i - 1)
                    NumPtiNoti = CShort(NumPtiNoti - 1)
                End If
            Loop While i < NumPtiNoti
            ReDim Preserve CoRel(NumPtiNoti)
            ReDim Preserve CoAss(NumPtiNoti)
        End If
    End Sub




    ''' <summary>
    ''' Applies the fitted transform to every named row whose latitude and longitude are both zero.
    ''' The resulting UTM is converted back with the zone found earlier, and the table is updated by
    ''' point name in one transaction. The grid is reloaded only when everything succeeds.
    ''' </summary>
    Private Sub AggiornaDatabaseConLatLon(ByVal vtnbar() As Double, ByVal Fuso As Short, ByVal Tabella As String, ByVal fGPS As CalcGPS)
        Try
            objconn.Open()
            Dim transaction As SQLiteTransaction = objconn.BeginTransaction()
            Dim lat, longi, x, y As Double
            Dim lprec, sqlInsert, nomePunto As String
            Dim co As CoordinatePair
            Dim i As Integer
            For i = 1 To GridPunti.RowCount
                If GridPunti.Item("nome", i - 1).Value.ToString <> "" Then
                    'coordinate note a piano terra
                    nomePunto = GridPunti.Item("nome", i - 1).Value.ToString
                    x = Val(GridPunti.Item("cx", i - 1).Value)
                    y = Val(GridPunti.Item("cy", i - 1).Value)
                    lprec = GridPunti.Item("lat", i - 1).Value.ToString
                    lat = fGPS.DegToRad(lprec)
                    lprec = GridPunti.Item("longi", i - 1).Value.ToString
                    longi = fGPS.DegToRad(lprec)
                    ' The local coordinates of the row are mapped into UTM with the same formula
                    ' used in the fit, then turned into geographic coordinates.
                    If lat = 0 And longi = 0 Then
                        'trasformo il punto nelle coordinate geografiche (stimate) 
                        co.x = vtnbar(1) + x * vtnbar(3) + y * vtnbar(4)
                        co.y = vtnbar(2) + y * vtnbar(3) - x * vtnbar(4)
                        fGPS.UTMToGeografiche(co.x, co.y, lat, longi, 3, Fuso)
                        ' The table name cannot be passed as a parameter, so it is bracket-quoted
                        ' with any closing bracket doubled. The point name is a parameter. Every
                        ' row with that name gets the update.
                        sqlInsert = "UPDATE [" & Tabella.Replace("]", "]]") & "] SET lat=@lat1, longi=@longi1, qt=@qt1, datum=@datum1 WHERE nome=@nomemodif"
                        Using objCmd As New SQLiteCommand(sqlInsert, objconn)
                            objCmd.CommandType = CommandType.Text
                            objCmd.Parameters.AddWithValue("@lat1", fGPS.RadToDeg(lat, 2))
                            objCmd.Parameters.AddWithValue("@longi1", fGPS.RadToDeg(longi, 2))
                            ' Estimated points get elevation "0.00" and datum WGS84, whatever was
                            ' stored before.
                            objCmd.Parameters.AddWithValue("@qt1", "0.00")
                            objCmd.Parameters.AddWithValue("@datum1", "WGS84")
                            objCmd.Parameters.AddWithValue("@nomemodif", nomePunto)
                            objCmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            Next
            transaction.Commit()
            transaction.Dispose()
            objconn.Close()
        Catch ex As Exception
            ' Any failure shows the message and closes the connection. The method returns without
            ' reloading the grid, so the grid keeps its old values.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nell'aggiornamento dell'archivio", striLingua, "TabMsg") + vbCrLf + ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            objconn.Close()
            Exit Sub
        End Try


        PopolaGrigliaPunti(Tabella)

    End Sub

    ''' <summary>
    ''' The tolerance prompt defaults to 50. An empty answer, as from cancelling, stops the
    ''' calculation.
    ''' </summary>
    Private Sub CalcolaLatLongPuntiMancanti()
        Dim limDiff As String
        limDiff = ThpInputBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Scarto massimo consentito (per non considerare i punti con coordinate errate)", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Calcola Lat Long", striLingua, "TabMsg"), "50", -1, -1)
        If limDiff <> "" Then
            Dim Diffscarto As Single
            ' Val accepts only a dot as decimal separator, so a comma is changed first. Example:
            ' without the change, "12,5" would read as 12. Text that is not a number gives 0.
            Diffscarto = CSng(Val(limDiff.Replace(",", ".")))
            CalcolaWGS84_PF(Diffscarto)
        End If
    End Sub
#End Region


#Region "Metodi per la gestione della mappa"

    ''' <summary>
    ''' Any exception, including a timeout after 5 seconds or an error status raised by GetResponse,
    ''' gives False.
    ''' </summary>
    Private Function CheckForInternetConnection() As Boolean
        Try
            Dim Request As HttpWebRequest
            Request = DirectCast(WebRequest.Create("http://www.google.com"), HttpWebRequest)
            Request.Timeout = 5000
            Request.Credentials = CredentialCache.DefaultCredentials
            Using response As HttpWebResponse = DirectCast(Request.GetResponse(), HttpWebResponse) 'Make sure we dispose WebResponse
                ' Only an HTTP 200 answer counts as being online.
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Without connectivity the map control is disabled and the overlays are left untouched.
    ''' BtnReload draws only while the control is enabled.
    ''' </summary>
    Private Sub CaricaMappa()
        If Not CheckForInternetConnection() Then
            GMapControl.Enabled = False
            Exit Sub
        End If
        ' Cleared so that the zoom-change handler draws the points once after this setup.
        mappaInizializzata = False
        Try
            ' The overlays are reused when they already exist and only their contents are cleared.
            ' The selection overlay is added last through InizializzaOverlaySelezioni.
            GMapControl.Overlays.Clear()
            'OverlayLocalita
            If OverlayLocalita Is Nothing Then
                OverlayLocalita = New GMapOverlay("localita")
            Else
                OverlayLocalita.Markers.Clear()
            End If
            GMapControl.Overlays.Add(OverlayLocalita)
            'OverlayPunti
            If OverlayPunti Is Nothing Then
                OverlayPunti = New GMapOverlay("punti")
            Else
                OverlayPunti.Markers.Clear()
                OverlayPunti.Routes.Clear()
                OverlayPunti.Polygons.Clear()
            End If
            GMapControl.Overlays.Add(OverlayPunti)
            InizializzaOverlaySelezioni()
        Catch ex As Exception
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        GMapControl.MinZoom = 1
        GMapControl.MaxZoom = 21
        GMapControl.DragButton = MouseButtons.Left
        GMaps.Instance.Mode = AccessMode.ServerAndCache 'dopo che chiave è riconosciuto valida
        ' ListMappe's index picks the tile provider. Google styles need the API key, Bing styles
        ' the client key, and the rest need no key.
        Select Case ListMappe.SelectedIndex
            Case 0
                GMapControl.MapProvider = GMapProviders.GoogleSatelliteMap
                GoogleMapProvider.Instance.ApiKey = KeyGoog
            Case 1
                GMapControl.MapProvider = GMapProviders.GoogleHybridMap
                GoogleMapProvider.Instance.ApiKey = KeyGoog
            Case 2
                GMapControl.MapProvider = GMapProviders.GoogleMap
                GoogleMapProvider.Instance.ApiKey = KeyGoog
            Case 3
                GMapControl.MapProvider = GMapProviders.GoogleTerrainMap
                GoogleMapProvider.Instance.ApiKey = KeyGoog
            Case 4
                GMapControl.MapProvider = GMapProviders.BingSatelliteMap
                BingMapProvider.Instance.ClientKey = KeyBing
            Case 5
                GMapControl.MapProvider = GMapProviders.BingHybridMap
                BingMapProvider.Instance.ClientKey = KeyBing
            Case 6
                GMapControl.MapProvider = GMapProviders.BingMap
                BingMapProvider.Instance.ClientKey = KeyBing
            Case 7
                GMapControl.MapProvider = GMapProviders.OpenStreetMap
            Case 8
                GMapControl.MapProvider = GMapProviders.OpenCycleMap
            Case 9
                GMapControl.MapProvider = OpenCycleLandscapeMapProvider.Instance
            Case 10
                GMapControl.MapProvider = YandexMapProvider.Instance
            Case 11
                GMapControl.MapProvider = GMapProviders.YandexSatelliteMap
            Case 12
                GMapControl.MapProvider = GMapProviders.YandexHybridMap
            ' Any other index, including −1 when nothing is selected, falls back to Google
            ' satellite.
            Case Else
                GMapControl.MapProvider = GMapProviders.GoogleSatelliteMap
                GoogleMapProvider.Instance.ApiKey = KeyGoog
        End Select
        ' If this changes the zoom, OnMapZoomChanged fires while mappaInizializzata is still False
        ' and draws the current table.
        GMapControl.Zoom = 4
        GMapControl.ScaleMode = ScaleModes.Fractional
        GMapControl.Position = New PointLatLng(42.616, 13.178)
    End Sub


    ''' <summary>
    ''' Draws the selected table's points on the first zoom change after CaricaMappa, unless a load
    ''' is in progress. Once the flag is set, later zooms do not redraw.
    ''' </summary>
    Private Sub GMapControl_OnMapZoomChanged() Handles GMapControl.OnMapZoomChanged
        If mappaInizializzata OrElse OnLoading Then Exit Sub
        mappaInizializzata = True
        Dim Tabella As String = ListTabelle.Text.Trim
        DisegnaPuntiTabella(Tabella)
    End Sub
#End Region

End Class
