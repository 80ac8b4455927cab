Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Public Class Traduttore
    Private connString As String
    Private cache As New Dictionary(Of String, Dictionary(Of String, String))()
    Private dizionarioTraduzioni As New Dictionary(Of String, String)()

    Public Sub New(databasePath As String)
        connString = $"Data Source={databasePath};Version=3;Mode=ReadOnly;"
    End Sub

    ''' <summary>
    ''' Traduce un testo italiano nella lingua specificata.
    ''' On error, ritorna il testo italiano originale.
    ''' </summary>
    ''' <param name="testoItaliano">Testo in italiano (sarà trimmato)</param>
    ''' <param name="lingua">Codice lingua (es. "ENG", "FRA")</param>
    ''' <param name="tabella">Nome tabella (default: "TabInter")</param>
    ''' <returns>Testo tradotto, preservando spazi iniziali e finali</returns>
    Public Function Traduci(ByVal testoItaliano As String, ByVal lingua As String, Optional ByVal tabella As String = "TabInter") As String
        ' Lingua italiana: fast path
        If lingua = "ITA" AndAlso Not IsNothing(testoItaliano) Then
            ' The ¤ character marks a line break in stored texts, and it becomes CRLF here too.
            testoItaliano = testoItaliano.Replace("¤", vbCrLf)
            Return testoItaliano
        End If

        ' Gestisci valori Nothing
        If IsNothing(testoItaliano) Then Return ""

        ' Verifica se dobbiamo preservare gli spazi
        Dim preservaSpaziFinali As Boolean = testoItaliano.EndsWith(" ")
        ' Only one space is put back on each side; extra spaces, tabs and newlines at the ends are
        ' trimmed away, so "  Salva" comes back with a single leading space.
        Dim preservaSpaziIniziali As Boolean = testoItaliano.StartsWith(" ")

        ' Trim internamente e verifica se c'è qualcosa da tradurre
        Dim toTranslate As String = testoItaliano.Trim()

        ' The cache is keyed by trimmed Italian text, then by language code.
        Try
            ' 1) Cache hit: ritorna subito il risultato già conservato
            If cache.ContainsKey(toTranslate) AndAlso cache(toTranslate).ContainsKey(lingua) Then
                Dim cached As String = cache(toTranslate)(lingua)
                If IsNothing(cached) Then cached = ""
                cached = cached.Replace("¤", vbCrLf).Trim()
                If preservaSpaziFinali Then cached &= " "
                If preservaSpaziIniziali Then cached = " " & cached
                Return cached
            End If

            ' 2) Default: testo italiano originale
            Dim risultatoFinale As String = toTranslate
            Dim textoTradotto As Object = Nothing

            ' Nomi di colonna e tabella ammessi solo come identificatori semplici
            If Not Regex.IsMatch(lingua, "\A\w+\z") OrElse Not Regex.IsMatch(tabella, "\A\w+\z") Then
                ' Names that fail the check give back the untrimmed input without touching the
                ' database.
                Return testoItaliano
            End If

            Using conn = New SQLiteConnection(connString)
                conn.Open()
                ' Identifiers cannot be parameters, hence the check above; with duplicate ITA rows
                ' only the first returned row is used.
                Dim query As String = String.Format("SELECT {0} FROM {1} WHERE ITA = @ITA", lingua, tabella)
                Using command = New SQLiteCommand(query, conn)
                    command.Parameters.AddWithValue("@ITA", toTranslate)
                    textoTradotto = command.ExecuteScalar()
                End Using
            End Using

            ' 3) Se testoTradotto esiste → sovrascrivi
            If textoTradotto IsNot Nothing Then
                ' A NULL cell comes back as DBNull, whose ToString is empty, so the caller gets an
                ' empty string; when no row matches, the Italian text is kept.
                risultatoFinale = textoTradotto.ToString()
            End If

            ' 4) Compone il risultato con gli spazi preservati
            If Not String.IsNullOrEmpty(risultatoFinale) AndAlso risultatoFinale <> toTranslate Then
                ' valido e diverso → salva in cache per le prossime volte
                If Not cache.ContainsKey(toTranslate) Then
                    cache(toTranslate) = New Dictionary(Of String, String)()
                End If
                ' Only non-empty results that differ from the Italian are cached, so misses query
                ' the database on every call; the raw ¤ form is stored.
                cache(toTranslate)(lingua) = risultatoFinale
            End If

            risultatoFinale = risultatoFinale.Replace("¤", vbCrLf).Trim()
            If preservaSpaziFinali Then risultatoFinale &= " "
            If preservaSpaziIniziali Then risultatoFinale = " " & risultatoFinale

            Return risultatoFinale

        Catch ex As Exception
            ' In caso di qualsiasi problema (DB non trovato, ecc.), restituisce il testo italiano originale
            Return testoItaliano
        End Try
    End Function


    ''' <summary>
    ''' Carica tutte le traduzioni per la lingua specificata in memoria.
    ''' Da chiamare una volta all'avvio per velocizzare le operazioni successive.
    ''' </summary>
    ''' <param name="percorsoDB">Percorso del database</param>
    ''' <param name="lingua">Codice lingua</param>
    ''' <returns>True se il caricamento è riuscito</returns>
    Public Function CaricaTraduzioniInMemoria(ByVal percorsoDB As String, ByVal lingua As String) As Boolean
        Try
            ' Nome di colonna ammesso solo come identificatore semplice
            If Not Regex.IsMatch(lingua, "\A\w+\z") Then Return False

            Dim stringaConnessione As String = $"Data Source={percorsoDB};Mode=ReadOnly;"
            ' The table is always TabInter here, whatever table Traduci is given.
            Dim sql As String = $"SELECT ITA, {lingua} FROM TabInter"

            Using connection As New SQLiteConnection(stringaConnessione)
                connection.Open()
                Using comando As New SQLiteCommand(sql, connection)
                    Using reader As SQLiteDataReader = comando.ExecuteReader()
                        ' Cleared only once the query has run, so a missing column keeps the
                        ' previous contents, while a failure mid-read leaves them partial.
                        dizionarioTraduzioni.Clear()
                        While reader.Read()
                            Dim testoITA As String = reader("ITA").ToString()
                            Dim testoTradotto As String = reader(lingua).ToString()
                            If Not String.IsNullOrEmpty(testoITA) AndAlso Not String.IsNullOrEmpty(testoTradotto) Then
                                ' Keys are stored untrimmed, and a duplicate Italian text keeps
                                ' the last row read.
                                dizionarioTraduzioni(testoITA) = testoTradotto
                            End If
                        End While
                    End Using
                End Using
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Traduce un testo italiano utilizzando il dizionario in memoria.
    ''' </summary>
    ''' <param name="testoITA">Testo in italiano da tradurre</param>
    ''' <returns>Testo tradotto o originale se non trovato</returns>
    Public Function TraduciDaMemoria(ByVal testoITA As String) As String
        If IsNothing(testoITA) Then Return ""

        ' Verifica se dobbiamo preservare gli spazi
        Dim preservaSpaziFinali As Boolean = testoITA.EndsWith(" ")
        Dim preservaSpaziIniziali As Boolean = testoITA.StartsWith(" ")
        Dim testoDaTradurre As String = testoITA.Trim()

        ' Lookup uses the trimmed text; a miss returns the input with its spaces intact.
        If dizionarioTraduzioni.ContainsKey(testoDaTradurre) Then
            Dim testoTradotto As String = dizionarioTraduzioni(testoDaTradurre)
            If IsNothing(testoTradotto) Then testoTradotto = ""
            testoTradotto = testoTradotto.Replace("¤", vbCrLf).Trim()

            ' Ripristina gli spazi se necessario
            If preservaSpaziFinali Then testoTradotto &= " "
            If preservaSpaziIniziali Then testoTradotto = " " & testoTradotto

            Return testoTradotto
        Else
            ' Restituisci il testo originale se non trovato
            Return testoITA
        End If
    End Function

End Class
