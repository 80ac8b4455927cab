' Drives the archive form for named survey points kept in an SQLite file, one table per archive,
' shown in the GridPunti grid and on a map control. The Load handler builds the connection, fills
' the archive list and the grid, and draws the points; later changes of archive go through
' ListTabelle_SelectedIndexChanged, which the OnLoading and NoAgg flags silence while the list is
' rebuilt in code. Grid edits round-trip latitude and longitude between a display form and a
' compact typing form, then write the row back with UpdateRecord. Other handlers import or export
' tables, fetch coordinates from external dialogs, attach files to points and write a KML file of
' the points.
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports System.Data
Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate
Imports EvreRia

Partial Public Class frm_arch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends rows from a text file to the archive selected in ListTabelle, then refills the grid
    ''' for that archive.
    ''' </summary>
    Private Sub ImportaTabella()
        Using MioDialog As New OpenFileDialog()
            Dim Fso As String
            Dim CurTable As String

            MioDialog.FileName = ""
            MioDialog.Filter = "Sqlite table (*.sql)|*.sql"
            MioDialog.FilterIndex = 0
            If MioDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Fso = MioDialog.FileName
                CurTable = ListTabelle.Text

                Try
                    objconn.Open()
                    ' All inserts share one transaction that is committed only after the last line
                    ' is read, so a failure part way through leaves nothing committed.
                    Using objtrans As SQLiteTransaction = objconn.BeginTransaction()
                        Using cmd As New SQLiteCommand(objconn)
                            Using reader As StreamReader = New StreamReader(Fso)
                                Dim sb As New System.Text.StringBuilder()
                                Dim Org As String
                                While (Not reader.EndOfStream)
                                    Dim line As String = reader.ReadLine()
                                    ' Blank lines are skipped, so trailing empty lines in the file
                                    ' do not insert empty records.
                                    If Not String.IsNullOrEmpty(line) Then
                                        ' After estrai splits the line on Chr(1), StrEstr entries
                                        ' 0 to 12 are read in order as the thirteen column values,
                                        ' so each line must carry the fields in the column order
                                        ' of the INSERT.
                                        estrai(Chr(1), line)
                                        ' The table name cannot be a parameter, so it is
                                        ' bracket-quoted and any closing bracket in it is doubled;
                                        ' for example "a]b" becomes [a]]b].
                                        Org = "INSERT INTO [" & CurTable.Replace("]", "]]") & "] " & "(nome, cx, cy, cz, lat, longi, qt, datum, descr, nota, prec, imgn, monogr) VALUES (@nome1, @cx1, @cy1, @cz1, @lat1, @longi1, @qt1, @datum1, @descr1, @nota1, @prec1, @imgn1, @monogr1)"
                                        Using command As SQLiteCommand = New SQLiteCommand(Org, objconn)
                                            command.CommandType = CommandType.Text
                                            command.Parameters.AddWithValue("@nome1", StrEstr(0))
                                            command.Parameters.AddWithValue("@cx1", StrEstr(1))
                                            command.Parameters.AddWithValue("@cy1", StrEstr(2))
                                            command.Parameters.AddWithValue("@cz1", StrEstr(3))
                                            command.Parameters.AddWithValue("@lat1", StrEstr(4))
                                            command.Parameters.AddWithValue("@longi1", StrEstr(5))
                                            command.Parameters.AddWithValue("@qt1", StrEstr(6))
                                            command.Parameters.AddWithValue("@datum1", StrEstr(7))
                                            command.Parameters.AddWithValue("@descr1", StrEstr(8))
                                            command.Parameters.AddWithValue("@nota1", StrEstr(9))
                                            command.Parameters.AddWithValue("@prec1", StrEstr(10))
                                            command.Parameters.AddWithValue("@imgn1", StrEstr(11))
                                            command.Parameters.AddWithValue("@monogr1", StrEstr(12))
                                            command.ExecuteNonQuery()
                                        End Using
                                    End If
                                End While
                            End Using
                            objtrans.Commit()
                        End Using
                    End Using
                    objconn.Close()
                Catch ex As Exception
                    ' On any error the user sees the message, the connection is closed and the
                    ' method returns before the grid is refreshed.
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettato nell'aggiornamento dell'archivio", striLingua, "TabMsg") & vbCrLf & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    objconn.Close()
                    MioDialog.Dispose()
                    Exit Sub
                End Try
                ' The grid is reloaded from the database, so it shows what was actually stored.
                PopolaGrigliaPunti(CurTable)
                GridPunti.Refresh()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the grid's points to elencopf.kml in the temporary folder, overwriting any earlier
    ''' file, and opens it with whatever program the system associates with .kml files.
    ''' </summary>
    Private Sub CreaFileKML()
        Dim Fkml As String

        Fkml = ThpTempDir & "\elencopf.kml"

        ' UTF-8 without a byte order mark, to match the encoding named in the XML declaration
        ' written next.
        Using scrittore As New StreamWriter(Fkml, False, New System.Text.UTF8Encoding(False))
            scrittore.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
            scrittore.WriteLine("<kml xmlns=""http://www.opengis.net/kml/2.2"">")
            scrittore.WriteLine("<Document>")
            ' The archive name is XML-escaped so that characters like & or < in a table name keep
            ' the document well formed.
            scrittore.WriteLine("<name>Elenco PF " & System.Security.SecurityElement.Escape(ListTabelle.Text) & "</name>")
            ' Styles go into the Document before the placemarks that refer to them by id.
            ScriviStiliKML(scrittore)

            InsertCoordPF(scrittore)
            scrittore.WriteLine("</Document>")
            scrittore.WriteLine("</kml>")
            scrittore.Close()
        End Using
        System.Diagnostics.Process.Start(Fkml)
    End Sub

    ''' <summary>
    ''' Writes five shared icon styles into the KML document; InsertCoordPF refers to icona_pf and
    ''' icona_punto by id.
    ''' </summary>
    Private Sub ScriviStiliKML(ByVal Writer As StreamWriter)
        Writer.WriteLine("  <Style id=""icona_punto"">")
        Writer.WriteLine("    <IconStyle>")
        Writer.WriteLine("      <Icon>")
        Writer.WriteLine("        <href>http://icons.example/googlee/palina.png</href>")
        Writer.WriteLine("      </Icon>")
        Writer.WriteLine("    </IconStyle>")
        Writer.WriteLine("  </Style>")
        Writer.WriteLine("  <Style id=""icona_pf"">")
        Writer.WriteLine("    <IconStyle>")
        Writer.WriteLine("      <Icon>")
        Writer.WriteLine("        <href>http://icons.example/googlee/pf.png</href>")
        Writer.WriteLine("      </Icon>")
        Writer.WriteLine("    </IconStyle>")
        Writer.WriteLine("  </Style>")
        Writer.WriteLine("  <Style id=""icona_croce"">")
        Writer.WriteLine("    <IconStyle>")
        Writer.WriteLine("      <Icon>")
        Writer.WriteLine("        <href>http://icons.example/googlee/punto.png</href>")
        Writer.WriteLine("      </Icon>")
        Writer.WriteLine("    </IconStyle>")
        Writer.WriteLine("  </Style>")
        Writer.WriteLine("  <Style id=""stazione_cele"">")
        Writer.WriteLine("    <IconStyle>")
        Writer.WriteLine("      <Icon>")
        Writer.WriteLine("        <href>http://icons.example/googlee/stazione.png</href>")
        Writer.WriteLine("      </Icon>")
        Writer.WriteLine("    </IconStyle>")
        Writer.WriteLine("  </Style>")
        Writer.WriteLine("  <Style id=""stazione_gps"">")
        Writer.WriteLine("    <IconStyle>")
        Writer.WriteLine("      <Icon>")
        Writer.WriteLine("        <href>http://icons.example/googlee/gps.png</href>")
        Writer.WriteLine("      </Icon>")
        Writer.WriteLine("    </IconStyle>")
        Writer.WriteLine("  </Style>")
    End Sub

    ''' <summary>
    ''' Writes one Placemark per grid row that has usable coordinates, choosing its icon from the
    ''' grid selection.
    ''' </summary>
    Private Sub InsertCoordPF(ByVal Writer As StreamWriter)
        Dim Lat, Longi As Double
        Dim CurRow As Short
        Dim MyCalc As New CalcGPS()

        'inserisce i PF
        With GridPunti
            For CurRow = 1 To .RowCount
                If (Not IsNothing(GridPunti("lat", CurRow - 1))) And (Not IsNothing(GridPunti("longi", CurRow - 1))) Then
                    ' The lat and longi cells go through CalcGPS.DegToRad, and the result is
                    ' multiplied by 180/π when written out.
                    Lat = MyCalc.DegToRad(GridPunti("lat", CurRow - 1).Value.ToString.Trim)
                    Longi = MyCalc.DegToRad(GridPunti("longi", CurRow - 1).Value.ToString.Trim)
                    ' A row is skipped if either converted coordinate is exactly zero, so points
                    ' still lacking a latitude or longitude do not land at the origin.
                    If Lat <> 0.0# And Longi <> 0.0# Then
                        Writer.WriteLine("  <Placemark>")
                        Writer.WriteLine("    <name>" & System.Security.SecurityElement.Escape(GridPunti("nome", CurRow - 1).Value.ToString()) & "</name>")
                        ' A row counts as selected if its name, lat, longi or qt cell is selected;
                        ' those rows get the icona_pf icon so they stand out from the rest.
                        If GridPunti("nome", CurRow - 1).Selected Or GridPunti("lat", CurRow - 1).Selected Or GridPunti("longi", CurRow - 1).Selected Or GridPunti("qt", CurRow - 1).Selected Then
                            Writer.WriteLine("    <styleUrl>icona_pf</styleUrl>")
                        Else
                            Writer.WriteLine("    <styleUrl>icona_punto</styleUrl>")
                        End If

                        If Not IsNothing(GridPunti("descr", CurRow - 1)) Then
                            ' Angle brackets and ampersands become underscores, so free
                            ' description text cannot break the XML.
                            Writer.WriteLine("    <description>" & GridPunti("descr", CurRow - 1).Value.ToString().Replace("<", "_").Replace(">", "_").Replace("&", "_") & "</description>")
                        Else
                            Writer.WriteLine("    <description>Punto fiduciale</description>")
                        End If

                        Writer.WriteLine("     <Point>")
                        Writer.WriteLine("       <altitudeMode>clampToGround</altitudeMode>")
                        ' KML coordinates are longitude first, then latitude, then a fixed
                        ' altitude of zero. Commas are replaced by dots because ToString follows
                        ' the current culture, which may use a decimal comma.
                        Writer.WriteLine("      <coordinates>" & (Longi * 180.0# / Math.PI).ToString().Trim().Replace(",", ".") & "," & (Lat * 180.0# / Math.PI).ToString().Trim().Replace(",", ".") & ",0.00</coordinates>")
                        Writer.WriteLine("    </Point>")
                        Writer.WriteLine("  </Placemark>")
                    End If
                End If
            Next
        End With
        MyCalc = Nothing

    End Sub

    ''' <summary>
    ''' Sets up the form: theme, map provider list, buttons shown for the calling context, database
    ''' connection, then the first archive's grid and map points.
    ''' </summary>
    Private Sub frm_arch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim MyStr As String

        Me.BackColor = GetColorTheme(1)
        If TabletMode Then Me.WindowState = FormWindowState.Maximized

        FileMdb = ThpResDir & "\ArchPunti.db"
        ' If the database file is missing the method returns at once, before objconn is created
        ' and before the map list is filled.
        If Not File.Exists(FileMdb) Then
            MessageBox.Show(TradGlob.Traduci("Non trovo l'archivio dei punti, potrebbe essere necessario ripetere l'installazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        ' OnLoading keeps ListTabelle_SelectedIndexChanged from reloading the grid when
        ' SelectedIndex is set below; this method loads the grid itself.
        OnLoading = True
        ' These entries are the map provider names offered in ListMappe; index 0 is selected at
        ' the end of loading.
        ListMappe.Items.Add("Google satellite")
        ListMappe.Items.Add("Google hybrid")
        ListMappe.Items.Add("Google street")
        ListMappe.Items.Add("Google terrain")
        ListMappe.Items.Add("Bing satellite")
        ListMappe.Items.Add("Bing hybrid")
        ListMappe.Items.Add("Bing street")
        ListMappe.Items.Add("Openstreet")
        ListMappe.Items.Add("OpenCyrcle")
        ListMappe.Items.Add("OpenCyrcle landscape")
        ListMappe.Items.Add("Yandex")
        ListMappe.Items.Add("Yandex satellite")
        ListMappe.Items.Add("Yandex hybrid")

        ' Flag picks the caller's context. Contexts 1 and 4 use BtnEspSel and BtnEspMappa, with
        ' the lat/long export options off for 1 and on for 4. Contexts 2 and 3 show BtnEspCoord
        ' and prefill the search box. Context 5 prefills the search box but hides BtnEspCoord.
        Select Case Flag
            Case 1  'chiamata da elaborazione raggi
                BtnEspSel.Visible = True
                BtnEspMappa.Visible = True
                OpExpLatLon.Enabled = False
                OpExpLatLonGrid.Enabled = False

            Case 2 'cerca percorso per coordinate a partire da un punto
                BtnEspCoord.Visible = True
                TxtFindPto.Text = NomePuntoCerca
                OpExpLatLon.Visible = False
                OpExpLatLonGrid.Visible = False

            Case 3 'cerca percorso (dimensione)
                BtnEspCoord.Visible = True
                TxtFindPto.Text = NomePuntoCerca
                OpExpLatLon.Visible = False
                OpExpLatLonGrid.Visible = False

            Case 4 'esportazione di punti
                BtnEspSel.Visible = True
                BtnEspMappa.Visible = True
                OpExpLatLon.Enabled = True
                OpExpLatLonGrid.Enabled = True

            Case 5 'chiamata da Area Easy
                BtnEspCoord.Visible = False
                TxtFindPto.Text = NomePuntoCerca
                OpExpLatLon.Visible = False
                OpExpLatLonGrid.Visible = False

        End Select

        MyStr = "Data Source=" & FileMdb & ";Version=3;"
        objconn = New SQLiteConnection(MyStr)

        ' The grid is filled only if the table list could be built. With no archives at all,
        ' PreparaTabellaPunti is called instead of loading a table.
        If CreaListaTabelle() Then
            If ListTabelle.Items.Count > 0 Then
                ListTabelle.SelectedIndex = 0
                MyStr = ListTabelle.Text
                If MyStr.Trim() <> "" Then
                    CaricaMappa()
                    PopolaGrigliaPunti(MyStr)
                    Application.DoEvents()
                    ' Points are drawn only when the map control is enabled; mappaInizializzata is
                    ' set just before the drawing.
                    If GMapControl.Enabled Then
                        mappaInizializzata = True
                        Application.DoEvents()
                        DisegnaPuntiTabella(MyStr)
                    End If
                End If
            Else
                PreparaTabellaPunti()
            End If
        End If
        ListMappe.SelectedIndex = 0
        OnLoading = False
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Lays out the archive tab. The grid keeps equal margins on both sides, equal to its Left
    ''' offset; for example, an 800-pixel client area with Left 10 gives a grid 780 wide. The grid's
    ''' height leaves room for BtnClose below it plus 8 pixels.
    ''' </summary>
    Private Sub TabArch_Resize(sender As Object, e As EventArgs) Handles TabArch.Resize
        LabelTit1.Width = TabArch.ClientRectangle.Width - (LabelTit1.Left * 2)
        LabelTit2.Width = LabelTit1.Width
        GridPunti.Width = TabArch.ClientRectangle.Width - (GridPunti.Left * 2)
        GridPunti.Height = TabArch.ClientRectangle.Height - GridPunti.Top - BtnClose.Height - 8
        ' BtnClose sits 2 pixels inside the grid's right edge, and BtnEspSel sits 4 pixels to its
        ' left.
        BtnClose.Left = GridPunti.Left + GridPunti.Width - BtnClose.Width - 2
        BtnClose.Top = GridPunti.Top + GridPunti.Height + 6
        BtnEspSel.Top = BtnClose.Top
        BtnEspSel.Left = BtnClose.Left - BtnEspSel.Width - 4
        ' BtnEspCoord takes the same spot as BtnEspSel; the Load handler makes the two visible in
        ' different contexts.
        BtnEspCoord.Location = BtnEspSel.Location
        TxtFindPto.Top = GridPunti.Top + GridPunti.Height + 18
        BtnFindPto.Top = GridPunti.Top + GridPunti.Height + 14
        lblInfo.Top = BtnFindPto.Top + 6
        lblInfo.Left = BtnFindPto.Left + BtnFindPto.Width + 30
    End Sub

    ''' <summary>
    ''' Lays out the map tab. The map is as wide as the title label and fills the height below it,
    ''' and the point list leaves room below it for the export option and button.
    ''' </summary>
    Private Sub TabMappa_Resize(sender As Object, e As EventArgs) Handles TabMappa.Resize
        LabelTit3.Width = TabMappa.ClientRectangle.Width - (LabelTit3.Left + 3)
        GMapControl.Width = LabelTit3.Width
        GMapControl.Height = TabMappa.ClientRectangle.Height - LabelTit3.Top - LabelTit3.Height - 6

        ListPuntiMappa.Height = TabMappa.ClientRectangle.Height - ListPuntiMappa.Top - BtnEspMappa.Height - OpExpLatLon.Height - 9
        OpExpLatLon.Top = ListPuntiMappa.Height + ListPuntiMappa.Top + 6
        BtnEspMappa.Top = ListPuntiMappa.Height + ListPuntiMappa.Top + OpExpLatLon.Height + 6
    End Sub

    Private Sub TabArch_Paint(sender As Object, e As PaintEventArgs) Handles TabArch.Paint
        Dim GraphArea As Rectangle

        ' The painted band starts 6 pixels above the buttons and runs to the bottom of the tab,
        ' behind the button row.
        GraphArea = New Rectangle(0, BtnClose.Top - 6, TabArch.ClientRectangle.Width, TabArch.ClientRectangle.Height - BtnClose.Top + 6)
        ' A 90-degree angle makes the gradient vertical, from the form background at the top to
        ' theme colour 2 at the bottom.
        Using myBrush As New LinearGradientBrush(GraphArea, Me.BackColor, GetColorTheme(2), 90.0, False)
            e.Graphics.FillRectangle(myBrush, GraphArea)
        End Using

    End Sub

    ''' <summary>
    ''' Reloads the grid, title and map points for the newly chosen archive, unless the list is
    ''' being changed in code (NoAgg) or the form is still loading (OnLoading).
    ''' </summary>
    Private Sub ListTabelle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListTabelle.SelectedIndexChanged
        Dim MyStr As String

        If Not NoAgg And Not OnLoading Then
            MyStr = ListTabelle.Text.Trim()
            PopolaGrigliaPunti(MyStr)
            LabelTit3.Text = TradGlob.Traduci("Punti inseriti nell'archivio ", striLingua, "TabMsg") & MyStr & TradGlob.Traduci(" (click sul punto per informazioni)", striLingua, "TabMsg")
            If GMapControl.Enabled Then
                mappaInizializzata = True
                DisegnaPuntiTabella(MyStr)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates a new archive table named from TxtNomeArch and selects it, which loads its grid
    ''' through the selection handler.
    ''' </summary>
    Private Sub BtnAggTable_Click(sender As Object, e As EventArgs) Handles BtnAggTable.Click
        Dim NomeNuovaTab As String
        NomeNuovaTab = TxtNomeArch.Text.Trim()

        If NomeNuovaTab = "" Then
            MessageBox.Show(TradGlob.Traduci("Inserire il nome dell'archivio", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Dots, colons, slashes, backslashes and spaces become underscores; for example, "Zona
        ' 1.A" becomes "Zona_1_A".
        NomeNuovaTab = NomeNuovaTab.Replace(".", "_").Replace(":", "_").Replace("\", "_").Replace("/", "_").Replace(" ", "_")


        Dim ris As Boolean
        ris = CreaNuovoArchivio(NomeNuovaTab)
        ' The list and text box change only when CreaNuovoArchivio reports success.
        If ris Then
            ListTabelle.Items.Add(NomeNuovaTab)
            ListTabelle.SelectedIndex = ListTabelle.Items.Count - 1
            TxtNomeArch.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected archive after confirmation, rebuilds the list and reselects the first
    ''' remaining archive.
    ''' </summary>
    Private Sub BtnCancArch_Click(sender As Object, e As EventArgs) Handles BtnCancArch.Click
        Dim MyStr As String

        If ListTabelle.Text.Trim() = "" Then Exit Sub

        If MessageBox.Show(TradGlob.Traduci("Eliminare definitivamente l'archivio ", striLingua, "TabMsg") & ListTabelle.Text & " ?", TradGlob.Traduci("Elimina archivio", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            MyStr = ListTabelle.Text
            Call EliminaArchivio(MyStr)
            ' NoAgg stays set while CreaListaTabelle refills the list, so the selection handler
            ' does not try to load a table that no longer exists.
            NoAgg = True
            Call CreaListaTabelle()
            NoAgg = False

            If ListTabelle.Items.Count > 0 Then
                'riselezione primo
                ListTabelle.SelectedIndex = 0
                MyStr = ListTabelle.Text
                If MyStr.Trim() <> "" Then
                    Call PopolaGrigliaPunti(MyStr)
                End If
            Else
                ' When no archive is left, PreparaTabellaPunti is called instead of loading a
                ' table.
                Call PreparaTabellaPunti()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Before a cell is edited, stores the row's current name in NomeModif and turns a lat or longi
    ''' display value into its compact typing form.
    ''' </summary>
    Private Sub GridPunti_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles GridPunti.CellBeginEdit
        Dim MyVal As String

        'gestione dei campi coordinate (lat e longi)
        If Not IsNothing(GridPunti(0, e.RowIndex).Value) Then
            'recupera nome prima della modifica
            NomeModif = GridPunti(0, e.RowIndex).Value
        End If

        ' Columns 4 and 5 are taken as the lat and longi columns, by index; the values are then
        ' read by column name.
        If Not IsDBNull(GridPunti(e.ColumnIndex, e.RowIndex).Value) Then
            Select Case e.ColumnIndex
                Case 4
                    MyVal = GridPunti("lat", e.RowIndex).Value.ToString()
                    GridPunti("lat", e.RowIndex).Value = DispToInput(MyVal)
                Case 5
                    MyVal = GridPunti("longi", e.RowIndex).Value.ToString()
                    GridPunti("longi", e.RowIndex).Value = DispToInput(MyVal)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' After an edit, turns a lat or longi value back into display form, then saves the whole row
    ''' under its name. Rows whose name is empty are not saved.
    ''' </summary>
    Private Sub GridPunti_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles GridPunti.CellEndEdit
        Dim MyVal As String
        Dim NomePto As String

        If Not IsDBNull(GridPunti(e.ColumnIndex, e.RowIndex).Value) Then
            Select Case e.ColumnIndex
                Case 4
                    MyVal = GridPunti("lat", e.RowIndex).Value.ToString()
                    GridPunti("lat", e.RowIndex).Value = InputToDisp(MyVal)
                Case 5
                    MyVal = GridPunti("longi", e.RowIndex).Value.ToString()
                    GridPunti("longi", e.RowIndex).Value = InputToDisp(MyVal)
            End Select
            'gestione aggiornamento record
            If Not IsNothing(GridPunti(0, e.RowIndex).Value) Then
                NomePto = GridPunti(0, e.RowIndex).Value
                If NomePto.Trim() <> "" Then
                    ' NomeModif still holds the name from before the edit, so a renamed row is
                    ' still known by its old name when UpdateRecord is called.
                    Call UpdateRecord(NomePto, e.RowIndex)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns a compact angle "D.MMSSsss" into the display form D° MM' SS.sss". For example,
    ''' "45.1234567" gives 45° 12' 34.567", and "45.1" gives 45° 10' 00.0000".
    ''' </summary>
    Private Function InputToDisp(ByVal MyAng As String) As String
        Dim Val1, Val2, Val3 As String
        Dim Pos As Integer

        MyAng = MyAng.Trim()
        ' Empty input is read as 0 degrees, and a leading dot gets a 0 in front, so ",5" becomes
        ' "0.5" and then 0° 50' 00.0000".
        If MyAng = "" Then MyAng = "0"

        'toglie virgole 
        MyAng = MyAng.Replace(",", ".")
        If MyAng.StartsWith(".") Then
            MyAng = "0" & MyAng
        End If

        Pos = MyAng.IndexOf(".")
        If Pos = -1 Then
            ' With no fractional part the result has no spaces; for example, "45" gives
            ' 45°00'00.0000".
            InputToDisp = MyAng & "°" & "00" & "'" & "00.0000"""
        ElseIf Pos = 0 Then
            InputToDisp = "0°" & "00" & "'" & "00.0000"""
        Else
            Val1 = MyAng.Remove(Pos)
            If (Pos + 1) >= MyAng.Length Then
                MyAng = MyAng.Replace(".", "")
                InputToDisp = MyAng & "°" & "00" & "'" & "00.0000"""
            Else
                MyAng = MyAng.Substring(Pos + 1)
                Pos = MyAng.Length
                ' The digits after the point fill minutes first, then seconds. With 3 or 4 digits
                ' the seconds are padded to two places plus ".0000". With 5 or more digits,
                ' everything after the fourth digit becomes the seconds' decimals.
                Select Case Pos
                    Case 1 : Val2 = MyAng & "0" : Val3 = "00.0000"
                    Case 2 : Val2 = MyAng : Val3 = "00.0000"
                    Case 3 : Val2 = MyAng.Remove(2) : MyAng = MyAng.Substring(2) : Val3 = MyAng & "0.0000"
                    Case 4 : Val2 = MyAng.Remove(2) : MyAng = MyAng.Substring(2) : Val3 = MyAng & ".0000"
                    Case Else : Val2 = MyAng.Remove(2) : MyAng = MyAng.Substring(2) : Val3 = MyAng.Remove(2) & "." & MyAng.Substring(2)
                End Select
                InputToDisp = Val1 & "° " & Val2 & "' " & Val3 & """"
            End If
        End If
    End Function

    ''' <summary>
    ''' Undoes InputToDisp by removing quote marks, dots and spaces and turning the degree sign into
    ''' the decimal point; for example, 45° 12' 34.567" becomes "45.1234567".
    ''' </summary>
    Private Function DispToInput(ByVal MyAng As String) As String
        Return MyAng.Replace("'", "").Replace(".", "").Replace("""", "").Replace(" ", "").Replace("°", ".").Trim()
    End Function

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Adds a record named NUOVO_PUNTO plus the current row count to the selected archive; with 7
    ''' rows it is NUOVO_PUNTO7. The grid is then reloaded.
    ''' </summary>
    Private Sub BtnAggRec_Click(sender As Object, e As EventArgs) Handles BtnAggRec.Click
        Dim NomeNuovoPto As String
        Dim MyStr As String

        NomeNuovoPto = "NUOVO_PUNTO" & GridPunti.RowCount.ToString().Trim()
        MyStr = ListTabelle.Text
        If MyStr.Trim() <> "" Then
            Call AggiungiRecord(MyStr, NomeNuovoPto)
            Call PopolaGrigliaPunti(MyStr)
        End If
    End Sub

    Private Sub BtnCancRec_Click(sender As Object, e As EventArgs) Handles BtnCancRec.Click
        Call DeleteRecord()
    End Sub

    ''' <summary>
    ''' Opens the municipality dialog. An empty CodeCom means no choice was made and nothing
    ''' happens. Otherwise the dialog's own file is loaded, or, in PregeoRTAA mode, the user picks
    ''' an .mdb file to read.
    ''' </summary>
    Private Sub ImportaTAFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportaTAFToolStripMenuItem.Click
        Dim FileCodCom As String
        Dim fTAF As frmTAFWeb
        Dim FileTAF As String

        fTAF = New frmTAFWeb(ThpResDir, ThpTempDir)
        fTAF.ShowDialog()
        FileCodCom = fTAF.CodeCom
        If FileCodCom <> "" Then
            If Not fTAF.PregeoRTAA Then
                Cursor.Current = Cursors.WaitCursor
                lblInfo.Visible = True
                ' Refresh is forced so the wait label shows before the long import starts blocking
                ' the UI thread.
                Me.Refresh()
                FileTAF = fTAF.FileTAF
                CaricaArchivioTAF(FileCodCom, FileTAF)
                Cursor.Current = Cursors.Default
                lblInfo.Visible = False
            Else
                Using MioDialog As New OpenFileDialog()
                    Dim FileRTAA As String

                    MioDialog.FileName = ""
                    MioDialog.Filter = "File MS Access|*.mdb;*.mdb"
                    MioDialog.FilterIndex = 0
                    If MioDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Cursor.Current = Cursors.WaitCursor
                        lblInfo.Visible = True
                        Me.Refresh()
                        FileRTAA = MioDialog.FileName
                        LeggeTAF_PregeoRTAA(FileCodCom, FileRTAA)
                        Cursor.Current = Cursors.Default
                        lblInfo.Visible = False
                    End If
                End Using

            End If
        End If
        fTAF.Dispose()
    End Sub

    Private Sub ImportaTabellaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportaTabellaToolStripMenuItem.Click
        Call ImportaTabella()
    End Sub

    Private Sub EsportaTabellaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EsportaTabellaToolStripMenuItem.Click
        Call EsportaTabella()
    End Sub

    ''' <summary>
    ''' Adds latitude and longitude to the selected archive from a file chosen in the frmTAFWGS84
    ''' dialog, using the archive name as the municipality code.
    ''' </summary>
    Private Sub MnuLatLongWEB_Click(sender As Object, e As EventArgs) Handles MnuLatLongWEB.Click
        Dim FileTAF As String, CodCom As String
        Dim fWEB As frmTAFWGS84
        Dim Ampiezza As Single

        CodCom = ListTabelle.Text
        If CodCom.Trim = "" Then
            MessageBox.Show(TradGlob.Traduci("Selezionare un archivio TAF (Codice Comune)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        fWEB = New frmTAFWGS84()
        fWEB.DrasanexResDir = ThpResDir
        fWEB.DrasanexTempDir = ThpTempDir
        fWEB.ShowDialog()

        Cursor.Current = Cursors.WaitCursor
        lblInfo.Visible = True
        Me.Refresh()
        FileTAF = fWEB.FileTAFWGS84
        ' An empty file name means the dialog was left without a file. The cursor and label are
        ' restored before returning.
        If FileTAF = "" Then
            fWEB.Dispose()
            Cursor.Current = Cursors.Default
            lblInfo.Visible = False
            Exit Sub
        End If
        ' TollNPll and the OpCalcNew checkbox are read from the dialog after it closes but before
        ' it is disposed.
        Ampiezza = fWEB.TollNPll
        Call AggiungiLatLon(FileTAF, CodCom, fWEB.OpCalcNew.Checked, Ampiezza)
        Call PopolaGrigliaPunti(CodCom)
        fWEB.Dispose()
        Cursor.Current = Cursors.Default
        lblInfo.Visible = False
    End Sub

    Private Sub MnuLatLongMappa_Click(sender As Object, e As EventArgs) Handles MnuLatLongMappa.Click
        Call CoordByGoogle()
    End Sub

    Private Sub BtnPtiGoogleEarth_Click(sender As Object, e As EventArgs) Handles BtnPtiGoogleEarth.Click
        Call CreaFileKML()
    End Sub

    ''' <summary>
    ''' Attaches an image file to the first row whose name or imgn cell is selected, and saves it.
    ''' Nothing happens if no such cell is selected.
    ''' </summary>
    Private Sub BtnAssImmagine_Click(sender As Object, e As EventArgs) Handles BtnAssImmagine.Click
        Dim i As Integer, iScelta As Integer
        Dim Fi As String, NomePto As String

        iScelta = -1
        For i = 1 To GridPunti.RowCount
            If GridPunti("nome", i - 1).Selected Or GridPunti("imgn", i - 1).Selected Then
                iScelta = i - 1
                Exit For
            End If
        Next
        If iScelta < 0 Then
            Exit Sub
        End If
        Using MioDialog As New OpenFileDialog()
            MioDialog.FileName = ""
            MioDialog.Filter = "File immagine supportati|*.bmp;*.gif;*.exif;*.jpg;*.png;*.tif;*.tiff|File bitmap (*.bmp)|*.bmp|File GIF (*.gif)|*.gif|File interscambio EXIF (*.exif)|*.exif|File Jpeg (*.jpg)|*.jpg|File PNG (*.png)|*.png|File TIF (*.tif)|*.tif"
            MioDialog.FilterIndex = 0
            If MioDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Fi = MioDialog.FileName
                GridPunti("imgn", iScelta).Value = Fi
                NomePto = GridPunti("nome", iScelta).Value
                ' The name is unchanged here, so NomeModif is set to the current name before
                ' UpdateRecord is called.
                NomeModif = NomePto
                Call UpdateRecord(NomePto, iScelta)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Same as BtnAssImmagine_Click, but stores a PDF path in the monogr column.
    ''' </summary>
    Private Sub BtnAssMonografia_Click(sender As Object, e As EventArgs) Handles BtnAssMonografia.Click
        Dim i As Integer, iScelta As Integer
        Dim Fi As String, NomePto As String

        iScelta = -1
        For i = 1 To GridPunti.RowCount
            If GridPunti("nome", i - 1).Selected Or GridPunti("monogr", i - 1).Selected Then
                iScelta = i - 1
                Exit For
            End If
        Next
        If iScelta < 0 Then
            Exit Sub
        End If
        Using MioDialog As New OpenFileDialog()
            MioDialog.FileName = ""
            MioDialog.Filter = "File Adobe PDF (*.pdf)|*.pdf"
            MioDialog.FilterIndex = 0
            If MioDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Fi = MioDialog.FileName
                GridPunti("monogr", iScelta).Value = Fi
                NomePto = GridPunti("nome", iScelta).Value
                NomeModif = NomePto
                Call UpdateRecord(NomePto, iScelta)
            End If
        End Using
    End Sub

    Private Sub MnuLatLongManca_Click(sender As Object, e As EventArgs) Handles MnuLatLongManca.Click
        Call CalcolaLatLongPuntiMancanti()
    End Sub

    ''' <summary>
    ''' Opens the image (column 11) or PDF (column 12) file of a row with its associated program,
    ''' but only if the file exists.
    ''' </summary>
    Private Sub GridPunti_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridPunti.CellDoubleClick
        Dim FilePto As String

        ' Double-clicking a header gives a negative index, which would fail when the cell is read.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

        If Not IsDBNull(GridPunti(e.ColumnIndex, e.RowIndex).Value) Then
            'recupera nome prima della modifica
            NomeModif = GridPunti(0, e.RowIndex).Value
            Select Case e.ColumnIndex
                Case 11
                    FilePto = GridPunti("imgn", e.RowIndex).Value
                    If File.Exists(FilePto) Then
                        System.Diagnostics.Process.Start(FilePto)
                    Else
                        Exit Sub
                    End If
                Case 12
                    FilePto = GridPunti("monogr", e.RowIndex).Value
                    If File.Exists(FilePto) Then
                        System.Diagnostics.Process.Start(FilePto)
                    End If
            End Select
        End If
    End Sub

    Private Sub BtnEspSel_Click(sender As Object, e As EventArgs) Handles BtnEspSel.Click
        Call EsportaPuntiSelezionati()
    End Sub

    Private Sub BtnEspCoord_Click(sender As Object, e As EventArgs) Handles BtnEspCoord.Click
        Call EsportaCoordinate()
    End Sub

    Private Sub BtnFindPto_Click(sender As Object, e As EventArgs) Handles BtnFindPto.Click
        Call CercaPunto()
    End Sub

    Private Sub LabelTit2_DoubleClick(sender As Object, e As EventArgs) Handles LabelTit2.DoubleClick
        Call CreaPuntiFileTAF()
    End Sub
End Class
