' Manages the form's grid of surveyed points, which mirrors PointListRil. The hidden idp column
' holds each row's index into that list, and the edit and delete code uses it to find the list
' element. An edit passes through CellBeginEdit, which saves the old text in the cell Tag, then
' CellValidating, which checks length and name rules, then CellEndEdit, which normalizes the text,
' writes it into the list element and briefly highlights the row; on error
' RipristinaValoreOriginale puts the Tag back. Deletion removes list elements and then rebuilds
' the grid. A separate path groups points by name and writes a per-language HTML report of their
' statistics.
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports System.Web
Imports GMap.NET
Imports System.Security.Cryptography
Imports System.IO
Imports Language.Lingue

Partial Public Class FrmTheIA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Deletes the points behind the selection: whole selected rows if any, otherwise every row
    ''' that owns a selected cell. It maps them to PointListRil indices through idp, asks for
    ''' confirmation, removes them, then rebuilds the grid and thumbnails.
    ''' </summary>
    Private Sub CancellaPuntiDaGrid()
        Try
            If GridPunti.SelectedRows.Count = 0 AndAlso GridPunti.SelectedCells.Count = 0 Then
                MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Seleziona almeno un punto da eliminare", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Sei sicuro di voler eliminare il punti selezionati?", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Exit Sub
            End If

            ' Commits a pending edit first, so CellEndEdit writes it to the list while the idp
            ' indices still match the list positions.
            If GridPunti.IsCurrentCellInEditMode Then
                GridPunti.EndEdit()
            End If

            Cursor.Current = Cursors.WaitCursor

            Dim indiciDaEliminare As New List(Of Integer)
            Dim eliminati As Integer
            Dim idPunto As Integer

            If GridPunti.SelectedRows.Count > 0 Then
                For Each riga As DataGridViewRow In GridPunti.SelectedRows
                    ' A row counts only if idp parses to an integer inside the current list bounds
                    ' and is not already queued, so an out-of-range or non-numeric idp is skipped
                    ' instead of throwing.
                    If Not riga.IsNewRow AndAlso riga.Cells("idp").Value IsNot Nothing AndAlso Integer.TryParse(riga.Cells("idp").Value.ToString(), idPunto) AndAlso idPunto >= 0 AndAlso idPunto < PointListRil.Count AndAlso Not indiciDaEliminare.Contains(idPunto) Then
                        indiciDaEliminare.Add(idPunto)
                    End If
                Next
            Else
                ' Several selected cells can belong to one row; the set makes each row contribute
                ' only once.
                Dim righeElaborate As New HashSet(Of Integer)
                For Each cella As DataGridViewCell In GridPunti.SelectedCells
                    If Not righeElaborate.Contains(cella.RowIndex) AndAlso Not GridPunti.Rows(cella.RowIndex).IsNewRow Then
                        righeElaborate.Add(cella.RowIndex)
                        Dim idCella As Integer
                        If GridPunti.Rows(cella.RowIndex).Cells("idp").Value IsNot Nothing AndAlso Integer.TryParse(GridPunti.Rows(cella.RowIndex).Cells("idp").Value.ToString(), idCella) AndAlso idCella >= 0 AndAlso idCella < PointListRil.Count AndAlso Not indiciDaEliminare.Contains(idCella) Then
                            indiciDaEliminare.Add(idCella)
                        End If
                    End If
                Next
            End If

            If indiciDaEliminare.Count = 0 Then
                MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Nessun punto valido selezionato per l'eliminazione", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Cursor.Current = Cursors.Default
                Exit Sub
            End If

            ' Indices are removed from highest to lowest. With {1, 3} in ascending order, removing
            ' 1 first would shift the old point 3 to index 2, so the wrong point would go;
            ' removing 3 and then 1 avoids that.
            indiciDaEliminare.Sort()
            indiciDaEliminare.Reverse()

            eliminati = 0
            For Each indice As Integer In indiciDaEliminare
                ' Each removal has its own Try, so one failing index does not stop the rest of the
                ' removals.
                Try
                    If indice >= 0 AndAlso indice < PointListRil.Count Then
                        PointListRil.RemoveAt(indice)
                        eliminati += 1
                    End If
                Catch exPunto As Exception
                End Try
            Next

            ' The grid must be rebuilt because every row after a removed point now has a stale
            ' idp.
            AggiornaGrigliaPunti()
            AggiornaTutteMiniature()

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message, ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lets only the nome, descr and code columns be edited (names compared in lower case) and
    ''' cancels any other column. The current text is saved in the cell Tag, with Nothing stored as
    ''' "", so it can be restored later.
    ''' </summary>
    Private Sub GridPunti_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles GridPunti.CellBeginEdit
        Try
            Dim nomeColonna As String = GridPunti.Columns(e.ColumnIndex).Name.ToLower()
            If nomeColonna <> "nome" AndAlso nomeColonna <> "descr" AndAlso nomeColonna <> "code" Then
                e.Cancel = True
                Exit Sub
            End If

            If GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
                GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString()
            Else
                GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = ""
            End If
        Catch ex As Exception
            ' Any failure while preparing the edit cancels it rather than letting it proceed
            ' without a saved original.
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs after a value is committed. It takes the trimmed text, resolves the row's idp to a list
    ''' index and updates the matching field of that point. If idp does not resolve, nothing is
    ''' written and the row is not highlighted.
    ''' </summary>
    Private Sub GridPunti_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles GridPunti.CellEndEdit
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
                Exit Sub
            End If

            Dim nomeColonna As String = GridPunti.Columns(e.ColumnIndex).Name.ToLower()
            Dim nuovoValore As String = ""
            If GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
                nuovoValore = GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString().Trim()
            End If

            Dim idPunto As Integer
            If GridPunti.Rows(e.RowIndex).Cells("idp").Value IsNot Nothing AndAlso Integer.TryParse(GridPunti.Rows(e.RowIndex).Cells("idp").Value.ToString(), idPunto) AndAlso idPunto >= 0 AndAlso idPunto < PointListRil.Count Then
                Select Case nomeColonna
                    Case "nome"
                        ' NomePuntoValido takes its argument ByRef, so this call normalizes
                        ' nuovoValore: " p 1 " arrives trimmed as "p 1" and becomes "P_1". Its
                        ' Boolean result is ignored because CellValidating already rejected bad
                        ' names.
                        NomePuntoValido(nuovoValore)
                        ' Writes the normalized name back so the cell shows exactly what is stored
                        ' in the list.
                        GridPunti.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = nuovoValore
                        AggiornaNomePunto(idPunto, nuovoValore, e.RowIndex)
                    Case "descr"
                        AggiornaDescrizionePunto(idPunto, nuovoValore)
                    Case "code"
                        AggiornaCodicePunto(idPunto, nuovoValore)
                End Select
                EvidenziaRigaModificata(e.RowIndex)
            End If
        Catch ex As Exception
            ' On failure the cell gets back the text CellBeginEdit saved in its Tag.
            RipristinaValoreOriginale(e.RowIndex, e.ColumnIndex)
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message, ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Runs before a value is committed; setting e.Cancel keeps the editor open on the bad text.
    ''' Limits apply to the trimmed text: code at most 20 characters, description at most 255, and
    ''' names through NomePuntoValido. An empty name is refused without a message.
    ''' </summary>
    Private Sub GridPunti_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles GridPunti.CellValidating
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
                Exit Sub
            End If

            Dim nomeColonna As String = GridPunti.Columns(e.ColumnIndex).Name.ToLower()
            Dim valore As String = e.FormattedValue.ToString().Trim()

            Select Case nomeColonna
                Case "nome"
                    ' valore is a local copy, so the normalization done here does not reach the
                    ' cell; CellEndEdit repeats it on the committed value.
                    If Not NomePuntoValido(valore) Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Case "code"
                    If valore.Length > 20 Then
                        MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Il codice non può superare i 20 caratteri", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Exit Sub
                    End If
                Case "descr"
                    If valore.Length > 255 Then
                        MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("La descrizione non può superare i 255 caratteri", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        e.Cancel = True
                    End If
            End Select
        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Absorbs grid formatting or parsing errors so the grid does not raise its own error dialog,
    ''' and shows the exception text instead.
    ''' </summary>
    Private Sub GridPunti_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles GridPunti.DataError
        e.Cancel = True
        MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & e.Exception.Message, ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub BtnCancPti_Click(sender As Object, e As EventArgs) Handles BtnCancPti.Click
        CancellaPuntiDaGrid()
    End Sub

    ''' <summary>
    ''' Each Aggiorna method reads the element, changes one field and assigns it back. If
    ''' PuntoRilievo is a structure, the indexer returns a copy, and without the assignment the
    ''' change would be lost.
    ''' </summary>
    Private Sub AggiornaNomePunto(indiceListaPunti As Integer, nuovoNome As String, rigaGriglia As Integer)
        Dim punto As PuntoRilievo = PointListRil(indiceListaPunti)
        punto.Nome = nuovoNome
        PointListRil(indiceListaPunti) = punto
    End Sub

    Private Sub AggiornaDescrizionePunto(indiceListaPunti As Integer, nuovaDescrizione As String)
        Dim punto As PuntoRilievo = PointListRil(indiceListaPunti)
        punto.Descrizione = nuovaDescrizione
        PointListRil(indiceListaPunti) = punto
    End Sub

    Private Sub AggiornaCodicePunto(indiceListaPunti As Integer, nuovoCodice As String)
        Dim punto As PuntoRilievo = PointListRil(indiceListaPunti)
        punto.Codice = nuovoCodice
        PointListRil(indiceListaPunti) = punto
    End Sub

    ''' <summary>
    ''' Returns False for a blank name and leaves it unchanged. Otherwise it upper-cases the name
    ''' and turns spaces into underscores, then applies the 30-character limit; a longer name shows
    ''' a message but stays upper-cased in the ByRef argument. A valid name also has "|" turned into
    ''' "_", so "a|b c" becomes "A_B_C". The replacements keep the length, so the limit holds for
    ''' the final text.
    ''' </summary>
    Private Function NomePuntoValido(ByRef NomePunto As String) As Boolean
        If NomePunto.Trim() = "" Then
            NomePuntoValido = False
        Else
            NomePunto = NomePunto.ToUpper().Replace(" ", "_")
            If NomePunto.Length > 30 Then
                MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Nome del punto non valido. Lunghezza massima 30 caratteri", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                NomePuntoValido = False
            Else
                NomePunto = NomePunto.Replace(" ", "_").Replace("|", "_")
                NomePuntoValido = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Restores the text CellBeginEdit saved in the Tag; errors are ignored because this already
    ''' runs on an error path.
    ''' </summary>
    Private Sub RipristinaValoreOriginale(riga As Integer, colonna As Integer)
        Try
            If GridPunti.Rows(riga).Cells(colonna).Tag IsNot Nothing Then
                GridPunti.Rows(riga).Cells(colonna).Value = GridPunti.Rows(riga).Cells(colonna).Tag.ToString()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps a grid row index to its back colour from before highlighting, so overlapping highlights
    ''' of one row restore the true colour.
    ''' </summary>
    Private ReadOnly coloriOriginaliRighe As New Dictionary(Of Integer, Color)

    Private Sub EvidenziaRigaModificata(riga As Integer)
        Try
            Dim coloreOriginale As Color
            ' Example: editing row 4 twice within two seconds. The first call stores its white
            ' colour; the second finds the entry and keeps white instead of capturing the yellow,
            ' so both timers restore white.
            If Not coloriOriginaliRighe.TryGetValue(riga, coloreOriginale) Then
                coloreOriginale = GridPunti.Rows(riga).DefaultCellStyle.BackColor
                coloriOriginaliRighe(riga) = coloreOriginale
            End If
            GridPunti.Rows(riga).DefaultCellStyle.BackColor = Color.LightYellow

            ' One timer per highlight. After 2000 ms its tick stops and disposes it, removes the
            ' saved entry and restores the captured colour.
            Dim timerEvidenzia As New System.Windows.Forms.Timer()
            timerEvidenzia.Interval = 2000
            AddHandler timerEvidenzia.Tick, Sub(s As Object, ev As EventArgs)
                                                timerEvidenzia.Stop()
                                                timerEvidenzia.Dispose()
                                                coloriOriginaliRighe.Remove(riga)
                                                ' The grid may have been rebuilt with fewer rows in
                                                ' the meantime, so the colour is restored only if
                                                ' the row index still exists.
                                                If riga < GridPunti.Rows.Count Then
                                                    GridPunti.Rows(riga).DefaultCellStyle.BackColor = coloreOriginale
                                                End If
                                            End Sub
            timerEvidenzia.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds names used by more than one point, computes statistics for each group, writes an HTML
    ''' report in the current language and opens it. When no name repeats, only a message is shown.
    ''' </summary>
    Private Sub AnalizzaPuntiDuplicati()
        Try
            Dim gruppiDuplicati As Dictionary(Of String, List(Of Integer)) = TrovaGruppiDuplicati(PointListRil)

            If gruppiDuplicati.Count = 0 Then
                MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Nessun punto duplicato trovato nella lista", StriLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim risultati As New List(Of RisultatiGruppo)
            Dim fileHtml As String

            For Each gruppo As KeyValuePair(Of String, List(Of Integer)) In gruppiDuplicati
                Dim risultato As RisultatiGruppo = CalcolaStatisticheGruppo(gruppo.Key, gruppo.Value, PointListRil)
                risultati.Add(risultato)
            Next

            ' The report always goes to the same file name in ThpTempDir, so each run overwrites
            ' the previous one.
            fileHtml = Path.Combine(ThpTempDir, "theiaiperdet.html")

            ' Only "ITA" and "SPA" have their own report; any other language code gets the English
            ' one.
            Select Case StriLingua
                Case "ITA"
                    CreaFileHTMLITA(risultati, fileHtml)
                Case "SPA"
                    CreaFileHTMLSPA(risultati, fileHtml)
                Case Else
                    CreaFileHTMLENG(risultati, fileHtml)
            End Select

            ' UseShellExecute makes the operating system open the HTML file with its associated
            ' program instead of trying to run it as an executable.
            Process.Start(New ProcessStartInfo(fileHtml) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message, ModGlobalTranslate.TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Groups list indices by exact Nome using the default case-sensitive string comparison, then
    ''' keeps only the groups with more than one index. Indices in each group are ascending; for
    ''' names A, B, A the result is {"A": [0, 2]}.
    ''' </summary>
    Private Function TrovaGruppiDuplicati(pointList As List(Of PuntoRilievo)) As Dictionary(Of String, List(Of Integer))
        Dim gruppi As New Dictionary(Of String, List(Of Integer))

        For i As Integer = 0 To pointList.Count - 1
            Dim nome As String = pointList(i).Nome
            If Not gruppi.ContainsKey(nome) Then
                gruppi(nome) = New List(Of Integer)
            End If
            gruppi(nome).Add(i)
        Next

        Dim duplicati As New Dictionary(Of String, List(Of Integer))
        For Each gruppo As KeyValuePair(Of String, List(Of Integer)) In gruppi
            If gruppo.Value.Count > 1 Then
                duplicati.Add(gruppo.Key, gruppo.Value)
            End If
        Next

        Return duplicati
    End Function

    ''' <summary>
    ''' NumeroPunti counts every index in the group, but the averages and spreads use only points
    ''' with a non-Nothing, valid position. Variances and covariances divide by n, not n-1:
    ''' latitudes 45.0 and 45.2 give mean 45.1 and variance (0.01 + 0.01) / 2 = 0.01.
    ''' </summary>
    Private Function CalcolaStatisticheGruppo(nome As String, indici As List(Of Integer), pointList As List(Of PuntoRilievo)) As RisultatiGruppo
        Dim risultato As New RisultatiGruppo(nome)
        risultato.NumeroPunti = indici.Count

        Dim coordinate As New List(Of (Double, Double, Double))
        Dim indiceCoord As Integer

        For Each indice As Integer In indici
            Dim punto As PuntoRilievo = pointList(indice)
            If punto.Posizione IsNot Nothing AndAlso punto.Posizione.IsValid Then
                coordinate.Add((punto.Posizione.Latitude, punto.Posizione.Longitude, punto.Posizione.Height))
            End If
        Next

        ' With no valid position, the result carries only the name and the count, and its
        ' statistics and Scarti are left as constructed.
        If coordinate.Count = 0 Then
            Return risultato
        End If

        risultato.MediaLatitude = coordinate.Average(Function(c) c.Item1)
        risultato.MediaLongitude = coordinate.Average(Function(c) c.Item2)
        risultato.MediaHeight = coordinate.Average(Function(c) c.Item3)

        risultato.VarianzaLatitude = coordinate.Sum(Function(c) (c.Item1 - risultato.MediaLatitude) ^ 2) / coordinate.Count
        risultato.VarianzaLongitude = coordinate.Sum(Function(c) (c.Item2 - risultato.MediaLongitude) ^ 2) / coordinate.Count
        risultato.VarianzaHeight = coordinate.Sum(Function(c) (c.Item3 - risultato.MediaHeight) ^ 2) / coordinate.Count

        risultato.CovarianzaLatLon = coordinate.Sum(Function(c) (c.Item1 - risultato.MediaLatitude) * (c.Item2 - risultato.MediaLongitude)) / coordinate.Count
        risultato.CovarianzaLatHeight = coordinate.Sum(Function(c) (c.Item1 - risultato.MediaLatitude) * (c.Item3 - risultato.MediaHeight)) / coordinate.Count
        risultato.CovarianzaLonHeight = coordinate.Sum(Function(c) (c.Item2 - risultato.MediaLongitude) * (c.Item3 - risultato.MediaHeight)) / coordinate.Count

        ' The second pass applies the same validity test as the first, so indiceCoord moves
        ' through coordinate in step with the points that produced it. Each ScartoSingolo pairs
        ' the original list index with that point's deviation from the group mean.
        indiceCoord = 0
        For Each indice As Integer In indici
            Dim punto As PuntoRilievo = pointList(indice)
            If punto.Posizione IsNot Nothing AndAlso punto.Posizione.IsValid Then
                Dim coord As (Double, Double, Double) = coordinate(indiceCoord)
                Dim scarto As New ScartoSingolo(indice, coord.Item1 - risultato.MediaLatitude, coord.Item2 - risultato.MediaLongitude, coord.Item3 - risultato.MediaHeight)
                risultato.Scarti.Add(scarto)
                indiceCoord += 1
            End If
        Next

        Return risultato
    End Function

    ''' <summary>
    ''' Ricostruisce la griglia dei punti rilevati (idp = indice in PointListRil)
    ''' </summary>
    Private Sub AggiornaGrigliaPunti()
        ' Columns are created only on the first call. Only the first three (nome, descr, code; c ≤
        ' 2) are writable, headers are translated, sorting is off, idp is hidden and the new-row
        ' line is removed.
        If GridPunti.Columns.Count = 0 Then
            Dim colonne As String(,) = {{"nome", "Nome"}, {"descr", "Descrizione"}, {"code", "Codice"}, {"lat", "Latitudine"}, {"lon", "Longitudine"},
                                        {"quota", "Quota"}, {"hrms", "HRMS"}, {"vrms", "VRMS"}, {"immagine", "Immagine"}, {"data", "Data"}, {"idp", "idp"}}
            For c As Integer = 0 To colonne.GetLength(0) - 1
                Dim col As Integer = GridPunti.Columns.Add(colonne(c, 0), ModGlobalTranslate.TradGlob.Traduci(colonne(c, 1), StriLingua, "TabMsg"))
                GridPunti.Columns(col).ReadOnly = c > 2
                GridPunti.Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            GridPunti.Columns("idp").Visible = False
            GridPunti.AllowUserToAddRows = False
        End If

        ' Rebuilds every row from the list, and each row's idp is set to its current list index i,
        ' which the edit and delete code relies on.
        GridPunti.Rows.Clear()
        For i As Integer = 0 To PointListRil.Count - 1
            Dim p As PuntoRilievo = PointListRil(i)
            ' A point with no Posizione is shown using a default PositionResult, so the formatting
            ' calls never read through Nothing.
            Dim pos As TheiaSDK.PositionResult = If(p.Posizione, New TheiaSDK.PositionResult())
            ' HRMS combines the two horizontal standard deviations as the square root of their
            ' squares: 0.003 and 0.004 give 0.005.
            GridPunti.Rows.Add(p.Nome, p.Descrizione, p.Codice,
                               MyOutFormat(pos.Latitude, "0.000000000"), MyOutFormat(pos.Longitude, "0.000000000"), MyOutFormat(pos.Height, "0.000"),
                               MyOutFormat(Math.Sqrt(pos.LatitudeStdDev ^ 2 + pos.LongitudeStdDev ^ 2), "0.0000"), MyOutFormat(pos.HeightStdDev, "0.0000"),
                               Path.GetFileName(p.FileImg), pos.ComputationTime.ToString("dd/MM/yyyy HH:mm:ss"), i)
        Next
    End Sub

End Class
