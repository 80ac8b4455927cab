' Manages archives of survey points, each archive being one table in a SQLite database reached
' through the shared connection objconn, which every method opens just before its command and
' closes right after. CreaListaTabelle fills ListTabelle with the table names, and
' PopolaGrigliaPunti loads the chosen table into GridPunti after PreparaTabellaPunti has rebuilt
' the grid's columns. Tables are created, renamed and dropped with CreaNuovoArchivio,
' RinominaArchivio and EliminaArchivio; points are inserted, updated and deleted with
' AggiungiRecord, UpdateRecord and DeleteRecord. UpdateRecord reads grid cells by column position,
' so it depends on the column order set in PreparaTabellaPunti. Theme colours are "R,G,B"
' configuration strings that GetColorTheme turns into Color values.
Imports System.ComponentModel
Imports System.Data.SQLite
Imports Newtonsoft.Json
Imports Language.Lingue.ModGlobalTranslate
Imports EvreRia
Imports Microsoft.Win32
Imports ConfigLib


Partial Public Class frm_arch
    Inherits System.Windows.Forms.Form

    Public Property CoordinateX As Double
        Get
            Return _coordinateX
        End Get
        Set(value As Double)
            _coordinateX = value
        End Set
    End Property

    Public Property CoordinateY As Double
        Get
            Return _coordinateY
        End Get
        Set(value As Double)
            _coordinateY = value
        End Set
    End Property

    Public Property CoordinateZ As Double
        Get
            Return _coordinateZ
        End Get
        Set(value As Double)
            _coordinateZ = value
        End Set
    End Property

    Property NomePuntoCerca As String
    Property TabletMode As Boolean

    Dim mappaInizializzata As Boolean = False
    ''' <summary>
    ''' Read once, when the form is built, with "ITA" as the default; every TradGlob.Traduci call in
    ''' this class passes it along with the "TabMsg" table.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language",
                              "ITA")


    ''' <summary>
    ''' The paths and keys are stored before InitializeComponent. ImpostaInterfaccia and
    ''' TraduciInterfaccia run after it, because they work on controls such as TabControl that exist
    ''' only once InitializeComponent has created them.
    ''' </summary>
    Public Sub New(ByVal ResDir As String, ByVal TempDir As String,
                   ByVal KGoog As String, ByVal KBing As String)

        ' Chiamata richiesta da Progettazione Windows Form.
        ThpResDir = ResDir
        ThpTempDir = TempDir
        KeyGoog = KGoog
        KeyBing = KBing

        InitializeComponent()
        ImpostaInterfaccia()
        TraduciInterfaccia()
    End Sub

    ''' <summary>
    ''' The selected-tab and hover colours come from theme slots 5 and 6 whatever the theme.
    ''' "TemiGraf" picks a dark ("0") or light ("1") set for the tab background, border and fonts;
    ''' any other value leaves those at their designer settings.
    ''' </summary>
    Private Sub ImpostaInterfaccia()
        TabControl.SelectedTabBackColor = GetColorTheme(5)
        TabControl.HoverBorderColor = GetColorTheme(6)

        Dim TipoTema As String = ConfigManager.GetSetting("TemiGraf",
                                                "0")

        Select Case TipoTema
            Case "0"
                TabControl.TabBackColor = GetColorTheme(7)
                TabControl.UnselectedTabBackColor = GetColorTheme(7)

                TabControl.BorderColor = Color.FromArgb(34, 35, 38)
                TabControl.SelectedFontColor = Color.White
                TabControl.UnselectedFontColor = Color.White

            Case "1"

                TabControl.TabBackColor = GetColorTheme(1)
                TabControl.UnselectedTabBackColor = GetColorTheme(1)

                TabControl.BorderColor = Color.FromArgb(220, 220, 220)
                TabControl.SelectedFontColor = Color.Black
                TabControl.UnselectedFontColor = Color.Black

        End Select

    End Sub

    ''' <summary>
    ''' Maps slots 1 to 7 to a configuration key with its own default; any other slot gives black.
    ''' The string is split at its first and last comma: for "67,151,29" the first comma is at index
    ''' 2, so the red part is "67"; the last is at index 6, so the green part starts at 3 and is
    ''' 6-2-1=3 chars long, giving "151"; the blue part is what follows the last comma, "29".
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color

        Try
            Dim TColore As String
            Select Case TypeC
                Case 1
                    TColore = ConfigManager.GetSetting("ClrSfondoWin",
                                              "218,222,230")
                Case 2
                    TColore = ConfigManager.GetSetting("ClrSfondoTb",
                                       "47,57,71")
                Case 3
                    TColore = ConfigManager.GetSetting("ClrSfondoLbl",
                                       "47,57,71")
                Case 4
                    TColore = ConfigManager.GetSetting("ClrTextLbl",
                                       "255,255,255")
                Case 5
                    TColore = ConfigManager.GetSetting("ClrTema",
                                       "67,151,29")
                Case 6
                    TColore = ConfigManager.GetSetting("ClrTemaScuro",
                                       "49,111,21")
                Case 7
                    TColore = ConfigManager.GetSetting("ClrScuro",
                                        "24,25,28")
                Case Else
                    TColore = "0,0,0"
            End Select

            ' Only the ends are trimmed; spaces inside the string stay in the parts handed to
            ' CInt.
            TColore = TColore.Trim
            Dim SColore, VColore, BColore As Short

            SColore = CInt(TColore.Substring(0, TColore.IndexOf(",")))
            VColore = CInt(TColore.Substring(TColore.IndexOf(",") + 1,
                                 TColore.LastIndexOf(",") - TColore.IndexOf(",") - 1))
            BColore = CInt(TColore.Substring(TColore.LastIndexOf(",") + 1))

            ' Any failure goes to the Catch and yields Color.Gray. That covers a string with no
            ' comma, where IndexOf returns -1 and Substring(0,-1) throws, a part that is not a
            ' number, and a component outside 0-255, which FromArgb rejects.
            Return Color.FromArgb(SColore, VColore, BColore)

        Catch ex As Exception
            Return Color.Gray

        End Try

    End Function

    ''' <summary>
    ''' The table name is put between square brackets without changes. Every column is read by name,
    ''' so the table must have the 13 columns that CreaNuovoArchivio defines; a missing one makes
    ''' the reader throw on the first row, the message is shown, and the loop stops.
    ''' </summary>
    Private Sub PopolaGrigliaPunti(ByVal Tabella As String)

        ' Also calls SuspendLayout; the ResumeLayout at the end of this method is its matching
        ' call.
        PreparaTabellaPunti()

        Dim selDB As String = "SELECT * FROM [" & Tabella & "]"
        Dim dbComm As New SQLiteCommand(selDB, objconn)
        Dim myReader As SQLiteDataReader = Nothing

        Try
            objconn.Open()
            myReader = dbComm.ExecuteReader
            Dim i As Integer = 0
            While myReader.Read

                ' The grid was just cleared and has no new-row line, so the row just added is
                ' always at index i-1.
                GridPunti.Rows.Add()
                i += 1
                GridPunti.Item("nome", i - 1).Value = myReader("nome")
                GridPunti.Item("cx", i - 1).Value = myReader("cx")
                GridPunti.Item("cy", i - 1).Value = myReader("cy")
                GridPunti.Item("cz", i - 1).Value = myReader("cz")
                GridPunti.Item("lat", i - 1).Value = myReader("lat")
                GridPunti.Item("longi", i - 1).Value = myReader("longi")
                GridPunti.Item("qt", i - 1).Value = myReader("qt")
                GridPunti.Item("datum", i - 1).Value = myReader("datum")
                GridPunti.Item("descr", i - 1).Value = myReader("descr")
                GridPunti.Item("nota", i - 1).Value = myReader("nota")
                GridPunti.Item("prec", i - 1).Value = myReader("prec")
                GridPunti.Item("imgn", i - 1).Value = myReader("imgn")
                GridPunti.Item("monogr", i - 1).Value = myReader("monogr")

            End While

        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci(
                            "Errore inaspettato sulla lettura dell'archivio",
                            striLingua, "TabMsg") & vbCrLf & ex.Message,
                            TradGlob.Traduci("Attenzione",
                            striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        End Try


        ' Runs on success and after a caught error alike, so the reader and connection are closed
        ' and the grid layout is resumed either way.
        If myReader IsNot Nothing Then myReader.Close()
        objconn.Close()
        dbComm.Dispose()
        GridPunti.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Removes all rows and columns, then adds 13 columns in a fixed order: nome at index 0, then
    ''' cx, cy, cz, lat, longi, qt, datum, descr, nota, prec, imgn and monogr at index 12.
    ''' UpdateRecord reads cells by these indices, and PopolaGrigliaPunti fills them by these names.
    ''' </summary>
    Private Sub PreparaTabellaPunti()

        GridPunti.SuspendLayout()

        GridPunti.Rows.Clear()
        GridPunti.Columns.Clear()

        GridPunti.RowHeadersWidth = 30
        GridPunti.MultiSelect = True
        GridPunti.SelectionMode = DataGridViewSelectionMode.CellSelect

        GridPunti.AllowUserToAddRows = False
        GridPunti.AllowUserToDeleteRows = False

        GridPunti.AlternatingRowsDefaultCellStyle.BackColor = GetColorTheme(1)

        GridPunti.Columns.Add("nome", TradGlob.Traduci(
                              "Nome punto", striLingua,
                          "TabMsg"))
        GridPunti.Columns("nome").Width = 130
        ' Only nome and the three coordinate columns can be sorted by clicking the header; the
        ' rest are NotSortable.
        GridPunti.Columns("nome").SortMode =
DataGridViewColumnSortMode.Automatic
        ' 30 matches the VARCHAR(30) size of nome in the table that CreaNuovoArchivio creates.
        CType(GridPunti.Columns("nome"),
                DataGridViewTextBoxColumn).MaxInputLength = 30

        GridPunti.Columns.Add("cx", TradGlob.Traduci("Coordinata X",
                                  striLingua, "TabMsg"))
        GridPunti.Columns("cx").Width = 100
        GridPunti.Columns("cx").SortMode =
            DataGridViewColumnSortMode.Automatic

        GridPunti.Columns.Add("cy", TradGlob.Traduci("Coordinata Y",
                                  striLingua, "TabMsg"))
        GridPunti.Columns("cy").Width = 100
        GridPunti.Columns("cy").SortMode =
            DataGridViewColumnSortMode.Automatic

        GridPunti.Columns.Add("cz", TradGlob.Traduci("Coordinata Z",
                                  striLingua, "TabMsg"))
        GridPunti.Columns("cz").Width = 100
        GridPunti.Columns("cz").SortMode =
            DataGridViewColumnSortMode.Automatic

        GridPunti.Columns.Add("lat", TradGlob.Traduci("Latitudine",
                                  striLingua, "TabMsg"))
        GridPunti.Columns("lat").Width = 100
        GridPunti.Columns("lat").SortMode =
             DataGridViewColumnSortMode.NotSortable

        GridPunti.Columns.Add("longi", TradGlob.Traduci("Longitudine",
                                  striLingua, "TabMsg"))
        GridPunti.Columns("longi").Width = 100
        GridPunti.Columns("longi").SortMode =
             DataGridViewColumnSortMode.NotSortable

        GridPunti.Columns.Add("qt", TradGlob.Traduci("Quota",
                                  striLingua, "TabMsg"))
        GridPunti.Columns("qt").Width = 100
        GridPunti.Columns("qt").SortMode =
             DataGridViewColumnSortMode.NotSortable

        ' The header stays "Datum" in every language; it is not passed through TradGlob.
        GridPunti.Columns.Add("datum", "Datum")
        GridPunti.Columns("datum").Width = 100
        GridPunti.Columns("datum").SortMode =
             DataGridViewColumnSortMode.NotSortable
        CType(GridPunti.Columns("datum"),
                DataGridViewTextBoxColumn).MaxInputLength = 20


        GridPunti.Columns.Add("descr", TradGlob.Traduci("Descrizione",
                              striLingua, "TabMsg"))
        GridPunti.Columns("descr").Width = 210
        GridPunti.Columns("descr").SortMode =
           DataGridViewColumnSortMode.NotSortable
        CType(GridPunti.Columns("descr"),
                DataGridViewTextBoxColumn).MaxInputLength = 40

        GridPunti.Columns.Add("nota", TradGlob.Traduci("Note",
                                striLingua, "TabMsg"))
        GridPunti.Columns("nota").Width = 210
        GridPunti.Columns("nota").SortMode =
            DataGridViewColumnSortMode.NotSortable
        CType(GridPunti.Columns("nota"),
                DataGridViewTextBoxColumn).MaxInputLength = 100

        GridPunti.Columns.Add("prec", TradGlob.Traduci("Precis.",
                              striLingua, "TabMsg"))
        GridPunti.Columns("prec").Width = 50
        GridPunti.Columns("prec").SortMode =
            DataGridViewColumnSortMode.NotSortable
        CType(GridPunti.Columns("prec"),
                DataGridViewTextBoxColumn).MaxInputLength = 10

        GridPunti.Columns.Add("imgn", TradGlob.Traduci("Immagine",
                              striLingua, "TabMsg"))
        GridPunti.Columns("imgn").Width = 100
        GridPunti.Columns("imgn").SortMode =
            DataGridViewColumnSortMode.NotSortable
        ' Image and monograph cells cannot be typed into in the grid.
        GridPunti.Columns("imgn").ReadOnly = True

        GridPunti.Columns.Add("monogr", TradGlob.Traduci("Monografia",
                              striLingua, "TabMsg"))
        GridPunti.Columns("monogr").Width = 100
        GridPunti.Columns("monogr").SortMode =
            DataGridViewColumnSortMode.NotSortable
        GridPunti.Columns("monogr").ReadOnly = True

        GridPunti.RowHeadersVisible = True


    End Sub

    ''' <summary>
    ''' Inserts a row with only the name set, so every other column starts as NULL. Because nome is
    ''' NOT NULL UNIQUE in the schema, a name already in the table makes the insert fail and shows
    ''' the warning.
    ''' </summary>
    Private Sub AggiungiRecord(ByVal Tabella As String, ByVal NomePto As String)

        objconn.Open()


        ' Only the table name is concatenated into the SQL; the point name goes through the @nome
        ' parameter.
        Dim updDB As String = "INSERT INTO [" & Tabella & "] (nome) values(@nome)"
        Dim dbComm As New SQLiteCommand(updDB, objconn)
        dbComm.Parameters.AddWithValue("@nome", NomePto)

        Try
            dbComm.ExecuteNonQuery()

            objconn.Close()
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci(
                            "Errore inaspettato nell'aggiunta del punto",
                            striLingua, "TabMsg") & vbCrLf & ex.Message,
                            TradGlob.Traduci("Attenzione",
                            striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            objconn.Close()
        End Try
        dbComm.Dispose()

    End Sub

    ''' <summary>
    ''' Lists every table in the database as an archive. NoAgg is True while the list is rebuilt and
    ''' is set back to False only on success; on failure the method returns before that line, so it
    ''' stays True.
    ''' </summary>
    Private Function CreaListaTabelle() As Boolean
        NoAgg = True

        Dim TabDB As DataTable = Nothing

        Try

            objconn.Open()
            TabDB = objconn.GetSchema("Tables")
            objconn.Close()

            ListTabelle.Items.Clear()

            For i As Integer = 0 To TabDB.Rows.Count - 1
                ' Column 2 of the "Tables" schema collection is TABLE_NAME.
                ListTabelle.Items.Add(TabDB.Rows(i)(2).ToString)
            Next
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci(
                            "Errore inaspettato nella ricerca degli archivi",
                            striLingua, "TabMsg") & vbCrLf & ex.Message,
                            TradGlob.Traduci("Attenzione",
                            striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            objconn.Close()
            Return False
        End Try
        TabDB.Dispose()
        NoAgg = False
        Return True


    End Function

    ''' <summary>
    ''' Every field is stored as text; nome is the key that the other methods use in WHERE clauses.
    ''' Returns True only when CREATE TABLE succeeded.
    ''' </summary>
    Private Function CreaNuovoArchivio(ByVal Tabella As String) As Boolean

        Dim Esito As Boolean

        Dim Creatab As String = "CREATE TABLE [" & Tabella & "] (" &
            "[nome] VARCHAR(30) NOT NULL UNIQUE, " &
            "[cx] VARCHAR(22), " &
            "[cy] VARCHAR(22), " &
            "[cz] VARCHAR(22), " &
            "[lat] VARCHAR(25), " &
            "[longi] VARCHAR(25), " &
            "[qt] VARCHAR(22), " &
            "[datum] VARCHAR(16), " &
            "[descr] VARCHAR(200), " &
            "[nota] VARCHAR(200), " &
            "[prec] VARCHAR(10), " &
            "[imgn] TEXT, " &
            "[monogr] TEXT)"

        Dim dbComm As New SQLiteCommand(Creatab, objconn)

        Try
            objconn.Open()
            dbComm.ExecuteNonQuery()
            objconn.Close()

            Esito = True

        Catch ex As Exception
            ' An existing table is recognised from the "already exists" text in the SQLite error
            ' message. That case gets its own warning telling the user to delete the archive
            ' first; any other error gets the generic one.
            If ex.Message.ToLower.IndexOf("already exists") >= 0 Then
                MessageBox.Show(TradGlob.Traduci(
                                "L'archivio selezionato (",
                                striLingua, "TabMsg") & Tabella & TradGlob.Traduci(
                                ") esiste già. " &
                                "Per ricaricare i punti è necessario " &
                                "cancellare preventivamente l'archivio esistente",
                                striLingua, "TabMsg"),
                      TradGlob.Traduci("Attenzione",
                               striLingua, "TabMsg"),
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Warning)
            Else


                MessageBox.Show(TradGlob.Traduci(
                                "Errore inaspettato nella creazione dell'archivio",
                                striLingua, "TabMsg") & vbCrLf & ex.Message,
                                TradGlob.Traduci("Attenzione",
                                striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            End If

            Esito = False
            objconn.Close()

        End Try
        dbComm.Dispose()
        Return Esito

    End Function

    ''' <summary>
    ''' Renames the table selected in ListTabelle to the trimmed text of TxtNomeArch. Returns True
    ''' only when the user confirms and ALTER TABLE succeeds; a blank name or a "No" answer returns
    ''' False, and nothing is run.
    ''' </summary>
    Private Function RinominaArchivio() As Boolean

        Dim vecchionome As String = ListTabelle.Text

        Dim nuovonome As String = TxtNomeArch.Text.Trim

        If nuovonome = "" Then
            MessageBox.Show(TradGlob.Traduci(
                "Inserire il nome dell'archivio",
                 striLingua, "TabMsg"),
                TradGlob.Traduci("Attenzione",
                 striLingua, "TabMsg"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return False
        End If

        ' Dots, colons, slashes, backslashes and spaces become underscores, so "Rilievo 2.1"
        ' becomes "Rilievo_2_1".
        nuovonome = nuovonome.Replace(".", "_"
                                    ).Replace(":", "_").Replace("\", "_"
                        ).Replace("/", "_").Replace(" ", "_")


        If MessageBox.Show(TradGlob.Traduci(
            "Rinominare l'archivio ",
                    striLingua, "TabMsg") & vecchionome & TradGlob.Traduci(
            " con il nuovo nome ",
                    striLingua, "TabMsg") & nuovonome & " ?",
            TradGlob.Traduci("Rinomina archivio", striLingua,
                 "TabMsg"),
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' Inside a bracketed identifier a closing bracket is written twice, so a table named
            ' a]b is quoted as [a]]b].
            Dim updDB As String = "ALTER TABLE [" & vecchionome.Replace("]", "]]") &
                                "] RENAME TO [" & nuovonome.Replace("]", "]]") & "]"
            Dim dbComm As New SQLiteCommand(updDB, objconn)

            Try
                objconn.Open()
                dbComm.ExecuteNonQuery()
                objconn.Close()

                Return True

            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci(
                                "Errore inaspettato nella gestione dell'archivio",
                                striLingua, "TabMsg") & vbCrLf & ex.Message,
                                TradGlob.Traduci("Attenzione",
                                striLingua, "TabMsg"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
                objconn.Close()
                Return False
            End Try

        Else

            Return False
        End If


    End Function

    ''' <summary>
    ''' Drops the whole table with all its points and does not ask for confirmation. There is no Try
    ''' here, so an error from Open or from the DROP reaches the caller.
    ''' </summary>
    Private Sub EliminaArchivio(ByVal NomeTab As String)

        Dim updDB As String = "DROP TABLE [" & NomeTab & "]"
        Dim dbComm As New SQLiteCommand(updDB, objconn)

        objconn.Open()
        dbComm.ExecuteNonQuery()
        objconn.Close()
        dbComm.Dispose()

    End Sub

    ''' <summary>
    ''' Writes grid row r back to the selected table. NomeModif identifies the stored row through
    ''' the WHERE clause, and NomePunto becomes its name, so renaming P1 to P2 runs SET nome='P2'
    ''' ... WHERE nome='P1'. Returns without doing anything when NomeModif or the table name is
    ''' blank.
    ''' </summary>
    Private Sub UpdateRecord(ByVal NomePunto As String, ByVal r As Integer)

        If NomeModif.Trim = "" Then Exit Sub
        Dim Tabella As String = ListTabelle.Text

        If Tabella.Trim = "" Then Exit Sub

        ' Index 0 is left unused, so ValoriDB(j) lines up with grid column j, from cx at 1 to
        ' monogr at 12.
        Dim ValoriDB(12) As String


        For j As Short = 1 To 12


            ' Cells that hold DBNull, as loaded from NULL columns, are written back as empty
            ' strings, so an update turns NULLs into "".
            If Not IsDBNull(GridPunti.Item(j, r).Value) Then
                ValoriDB(j) = GridPunti.Item(j, r).Value.ToString

            Else
                ValoriDB(j) = ""

            End If



        Next


        ' If the new name is already used by another row, the UNIQUE constraint makes the UPDATE
        ' fail and the Catch shows the message. If no row has nome equal to NomeModif, nothing
        ' changes and no error is raised.
        Dim updDB As String = "UPDATE [" & Tabella & "] SET " &
            "nome=@nome1, " &
            "cx=@cx1, " &
            "cy=@cy1, " &
            "cz=@cz1, " &
            "lat=@lat1, " &
            "longi=@longi1, " &
            "qt=@qt1, " &
            "datum=@datum1, " &
            "descr=@descr1, " &
            "nota=@nota1, " &
            "prec=@prec1, " &
            "imgn=@imgn1, " &
            "monogr=@monogr1 " &
            "WHERE nome=@nomemodif"


        Try
            Using DbComm As New SQLiteCommand(updDB, objconn)

                DbComm.CommandType =
                    CommandType.Text

                DbComm.Parameters.AddWithValue(
                             "@nome1", NomePunto)
                DbComm.Parameters.AddWithValue(
                             "@cx1", ValoriDB(1))
                DbComm.Parameters.AddWithValue(
                             "@cy1", ValoriDB(2))
                DbComm.Parameters.AddWithValue(
                             "@cz1", ValoriDB(3))
                DbComm.Parameters.AddWithValue(
                             "@lat1", ValoriDB(4))
                DbComm.Parameters.AddWithValue(
                             "@longi1", ValoriDB(5))
                DbComm.Parameters.AddWithValue(
                             "@qt1", ValoriDB(6))
                DbComm.Parameters.AddWithValue(
                             "@datum1", ValoriDB(7))
                DbComm.Parameters.AddWithValue(
                             "@descr1", ValoriDB(8))
                DbComm.Parameters.AddWithValue(
                             "@nota1", ValoriDB(9))
                DbComm.Parameters.AddWithValue(
                             "@prec1", ValoriDB(10))
                DbComm.Parameters.AddWithValue(
                             "@imgn1", ValoriDB(11))
                DbComm.Parameters.AddWithValue(
                             "@monogr1", ValoriDB(12))
                DbComm.Parameters.AddWithValue(
                             "@nomemodif", NomeModif)

                objconn.Open()

                DbComm.ExecuteNonQuery()

                objconn.Close()


            End Using


        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci(
                            "Errore inaspettato nell'aggiornamento dell'archivio",
                            striLingua, "TabMsg") & vbCrLf & ex.Message,
                            TradGlob.Traduci("Attenzione",
                            striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            objconn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes from the selected table every point whose nome cell is selected in the grid, then
    ''' reloads the grid. In CellSelect mode, only a selected name cell marks a row; a selection in
    ''' other cells of that row does not.
    ''' </summary>
    Private Sub DeleteRecord()

        Dim Check As Boolean = True

        Dim Tabella As String = ListTabelle.Text

        If Tabella.Trim = "" Then Exit Sub

        'ciclare su tutti i punti cancellati per scrivere la query.

        Dim nr As Short = 0
        Dim i As Short
        Dim Sql As String = "DELETE FROM [" & Tabella & "] WHERE "
        Dim NomiDaCancellare As New List(Of Object)

        For i = 1 To GridPunti.RowCount

            If GridPunti.Item("nome", i - 1).Selected And Check Then

                ' Each selected name gets its own parameter, numbered by nr from 0 in grid order.
                ' If rows 0 and 2 are selected, the SQL becomes "... WHERE nome=@nome0 OR
                ' nome=@nome1 OR ".
                Sql &= "nome=@nome" & nr & " OR "
                NomiDaCancellare.Add(GridPunti.Item("nome", i - 1).Value)
                nr += 1
            End If

        Next

        If nr > 0 Then

            ' Removes the trailing " OR " that the loop leaves after the last condition.
            Sql = Sql.Substring(0, Sql.Length - " OR ".Length)


            objconn.Open()
            Dim dbComm As New SQLiteCommand(Sql, objconn)
            ' k counts in the same order as nr did, so @nome0, @nome1 and so on get the names in
            ' the order the loop collected them.
            For k As Integer = 0 To NomiDaCancellare.Count - 1
                dbComm.Parameters.AddWithValue("@nome" & k, NomiDaCancellare(k))
            Next
            Try
                dbComm.ExecuteNonQuery()

                objconn.Close()
            Catch ex As Exception

                MessageBox.Show(TradGlob.Traduci(
                "Errore inaspettato nella cancellazione dei record dell'archivio",
                                    striLingua, "TabMsg") &
                                    vbCrLf & ex.Message,
                                    TradGlob.Traduci("Attenzione",
                                    striLingua, "TabMsg"),
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
                objconn.Close()
            End Try
            dbComm.Dispose()
            ' Reloads the grid from the table whether or not the delete succeeded, so the grid
            ' shows what is actually stored.
            PopolaGrigliaPunti(Tabella)
        End If


    End Sub

End Class
