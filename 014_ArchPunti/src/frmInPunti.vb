' Imports points from a text file into a chosen table of the SQLite archive ArchPunti.db under
' ThpResDir, either inserting each line as a new row or updating coordinates of rows matched by
' name. On load the form sizes and colours itself and fills ListTabelle with the archive's table
' names. The button handler then picks the update or insert path from the two option boxes. Both
' paths count the file's lines for the progress bar, read it line by line, pass the fields that
' estrai extracts into StrEstr as SQL parameters, and delete the file and close the form only
' after every line has succeeded. The objconn field is shared, and Load and each path assign it a
' fresh connection before use.
Imports System.IO
Imports System.Text
Imports System.Data.SQLite
Imports Language.Lingue
Imports ConfigLib

Public Class frmInPunti
    ''' <summary>
    ''' Folder that must contain ArchPunti.db; it has to be set before the form loads, because Load
    ''' builds the archive path from it.
    ''' </summary>
    Public Property ThpResDir As String
    ''' <summary>
    ''' Path of the text file of points, one record per line; each run reads it twice (count, then
    ''' import) and deletes it only after a fully successful run.
    ''' </summary>
    Public Property FilePunti As String
    ''' <summary>
    ''' Archive path set in Load; the add and update methods build their own local path from
    ''' ThpResDir instead of reading this field.
    ''' </summary>
    Dim FileMdb As String
    ''' <summary>
    ''' Shared connection: Load, AggiungiPuntiSuArchivio and AggiornaPuntiSuArchivio each assign a
    ''' new instance to it before opening it.
    ''' </summary>
    Dim objconn As SQLiteConnection
    ''' <summary>
    ''' Language code read once when the form is created, defaulting to "ITA", and passed to every
    ''' TradGlob.Traduci call for message texts.
    ''' </summary>
    Dim striLingua As String = ConfigManager.GetSetting("Language", "ITA")
    ''' <summary>
    ''' Translation must follow InitializeComponent, because it walks the Controls collection that
    ''' call fills; running it here translates the texts once, before the form is first shown.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent ()
        Call TraduciInterfaccia()
    End Sub

    Private Sub frmInPunti_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim intBrdH As Int16
        Dim intBrdW As Int16
        ' Border sizes are window size minus client size, so the form wraps BtnChiudi as the
        ' bottom-right control plus a 9-pixel margin; e.g. a 16-pixel border, Left 300 and Width
        ' 75 give Width 300+75+16+9 = 400.
        intBrdW = Me.Width - Me.ClientRectangle.Width
        intBrdH = Me.Height - Me.ClientRectangle.Height
        Me.Width = (BtnChiudi.Left + BtnChiudi.Width) + intBrdW + 9
        Me.Height = (BtnChiudi.Top + BtnChiudi.Height) + intBrdH + 9

        ' Type 1 of GetColorTheme reads the ClrSfondoWin setting.
        BackColor = GetColorTheme(1)
        FileMdb = ThpResDir + "\ArchPunti.db"
        'Verifica presenza archivio punti su disco
        If File.Exists(FileMdb) = False Then
            MessageBox.Show(TradGlob.Traduci("Non trovo l'archivio dei punti, potrebbe essere necessario ripetere l'installazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Both import methods check the archive again themselves, so leaving here without a
            ' connection does not let them run against a missing file.
            Exit Sub
        End If
        'CREO LA CONNESSIONE
        Cursor.Current = Cursors.WaitCursor
        ' Version=3 selects the SQLite 3 format; the connection is not opened here, because
        ' CreaListaTabelle opens and closes it itself.
        Dim strconn As String = "Data Source=" + FileMdb + ";Version=3;"
        objconn = New SQLiteConnection(strconn)
        ' On False the error has already been shown by CreaListaTabelle, so nothing more is
        ' reported here.
        If CreaListaTabelle() = True Then
            If ListTabelle.Items.Count > 0 Then
                ' Selecting the first table makes ListTabelle.Text non-empty; both import methods
                ' take that text as the target table name.
                ListTabelle.SelectedIndex = 0
                Dim strCommand = ListTabelle.Text
            Else
                MessageBox.Show(TradGlob.Traduci("L'archivio non contiene alcuna tabella. Impossibile memorizzare i nuovi punti. Aprire l'archivio e creare almeno una tabella dati.", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True after filling ListTabelle with the archive's table names, or False after
    ''' showing the error; the connection stays open only for the schema query and is closed on both
    ''' paths.
    ''' </summary>
    Private Function CreaListaTabelle() As Boolean
        Dim dtbData As DataTable = Nothing
        Dim intI As Integer
        Try
            objconn.Open()
            ' GetSchema("Tables") returns one row per table, and column index 2 of each row is
            ' TABLE_NAME, which the loop below reads.
            dtbData = objconn.GetSchema("Tables")

            objconn.Close()
            ' Clearing before refilling keeps names from an earlier call from being listed twice.
            ListTabelle.Items.Clear()
            For intI = 0 To dtbData.Rows.Count - 1
                ListTabelle.Items.Add(dtbData.Rows(intI).Item(2).ToString)
            Next
        Catch ex As Exception
            objconn.Close()
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato nella ricerca degli archivi", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        ' Reached only on success, so dtbData is never Nothing here.
        dtbData.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Inserts every line of FilePunti as a new row of the selected table inside one transaction,
    ''' then deletes FilePunti and closes the form; any failing line rolls back the whole run.
    ''' </summary>
    Private Sub AggiungiPuntiSuArchivio()
        'OSSERVAZIONI
        'NB. il file viene salvato un record per ogni riga
        Dim intKP As Int16 = Nothing
        ' Int16 limits the counted lines to 32767; one more line raises OverflowException when the
        ' counter is incremented.
        Dim NumPunti As Int16 = Nothing
        Dim strRecord As String = Nothing
        ' This local FileMdb hides the field of the same name and is rebuilt from ThpResDir.
        Dim FileMdb As String = Nothing

        FileMdb = ThpResDir + "\ArchPunti.db"
        'Verifica presenza archivio punti su disco
        If File.Exists(FileMdb) = False Then
            MessageBox.Show(TradGlob.Traduci("Non trovo l'archivio dei punti, potrebbe essere necessario ripetere l'installazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If File.Exists(FilePunti) = False Then
            MessageBox.Show(TradGlob.Traduci("Nessun nuovo punto da inserire", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The target table is whatever the user has selected in ListTabelle when the button is
        ' pressed.
        Dim strCommand = ListTabelle.Text
        LabelAtt.Visible = True
        LabelAtt.Refresh()
        ProgBar.Minimum = 0
        ' Maximum 101 sits above the 100 the loop reaches on the last line, so every Value
        ' assignment stays in range.
        ProgBar.Maximum = 101
        ProgBar.Value = 0
        ProgBar.Visible = True

        ' Counting the lines first gives the divisor for the progress percentage; an empty file
        ' gives 0, but then the loop body never runs, so nothing is divided by zero.
        CalcolaPunti(NumPunti)
        intKP = 0

        'CREO LA CONNESSIONE
        Dim strconn As String = "Data Source=" + FileMdb + ";Version=3;"
        objconn = New SQLiteConnection(strconn)

        objconn.Open()
        'CREO IL COMMAND
        Dim strsql As String = ""
        Dim objcmd As New SQLiteCommand(strsql, objconn)

        ' Each command built in the loop is given this transaction, so no row reaches the file
        ' until Commit.
        Dim objTrans As SQLiteTransaction = objconn.BeginTransaction()
        Using Src1 As New StreamReader(FilePunti, System.Text.Encoding.Default)
            Do While (Src1.EndOfStream = False)
                intKP = intKP + 1
                ' Percent of lines done: with NumPunti 12 the 3rd line gives CInt(3/12*100) = 25,
                ' and the last line gives 100.
                ProgBar.Value = CInt((intKP / NumPunti) * 100.0#)

                strRecord = Src1.ReadLine
                ' estrai is called with Chr(1) as separator; the fields below are then read from
                ' StrEstr indices 0 to 10, in the column order nome, cx, cy, cz, lat, longi, qt,
                ' datum, descr, nota, prec.
                estrai(Chr(1), strRecord)
                Try
                    ' All rows are written inside one transaction around the loop. If a later
                    ' line fails, the transaction is rolled back and FilePunti is not deleted,
                    ' so running again does not insert any point a second time.
                    strsql = "INSERT INTO [" + strCommand.Replace("]", "]]") + "] (nome, cx, cy, cz, lat, longi, qt, datum, descr, nota, prec) values (@nome1, @cx1, @cy1, @cz1, @lat1, @longi1, @qt1, @datum1, @descr1, @nota1, @prec1)"
                    Using objcmdRiga As New SQLiteCommand(strsql, objconn, objTrans)
                        objcmdRiga.CommandType = CommandType.Text

                        objcmdRiga.Parameters.AddWithValue("@nome1", StrEstr(0))
                        objcmdRiga.Parameters.AddWithValue("@cx1", StrEstr(1))
                        objcmdRiga.Parameters.AddWithValue("@cy1", StrEstr(2))
                        objcmdRiga.Parameters.AddWithValue("@cz1", StrEstr(3))
                        objcmdRiga.Parameters.AddWithValue("@lat1", StrEstr(4))
                        objcmdRiga.Parameters.AddWithValue("@longi1", StrEstr(5))
                        objcmdRiga.Parameters.AddWithValue("@qt1", StrEstr(6))
                        objcmdRiga.Parameters.AddWithValue("@datum1", StrEstr(7))
                        objcmdRiga.Parameters.AddWithValue("@descr1", StrEstr(8))
                        objcmdRiga.Parameters.AddWithValue("@nota1", StrEstr(9))
                        objcmdRiga.Parameters.AddWithValue("@prec1", StrEstr(10))
                        ' Values are bound as the strings read from the file, and SQLite applies
                        ' each column's type affinity when storing them.
                        objcmdRiga.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettato nell'aggiunta del punto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Progress label and bar are hidden before leaving, so the form stays usable
                    ' for another attempt.
                    objTrans.Rollback()
                    objcmd.Dispose()
                    objconn.Close()
                    LabelAtt.Visible = False
                    ProgBar.Visible = False
                    LabelAtt.Refresh()
                    Exit Sub
                End Try
            Loop
            ' A single Commit after the last line makes the import all-or-nothing.
            objTrans.Commit()
            objconn.Close()
            objcmd.Dispose()
        End Using
        'Elimino il file con i nuovi punti
        If File.Exists(FilePunti) = True Then
            File.Delete(FilePunti)
        End If
        LabelAtt.Visible = False
        ProgBar.Visible = False
        LabelAtt.Refresh()
        MessageBox.Show(TradGlob.Traduci("Punti inseriti in archivio con successo", striLingua, "TabMsg"), TradGlob.Traduci("Archivia punti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns in NP the number of lines in FilePunti; a last line without a newline is counted,
    ''' and a trailing newline adds no empty line.
    ''' </summary>
    Private Sub CalcolaPunti(ByRef NP As Int16)
        Dim strRecord As String = Nothing

        NP = 0
        ' Reads with the same encoding as the import loops, so both passes see the same number of
        ' lines.
        Using Src1 As New StreamReader(FilePunti, System.Text.Encoding.Default)
            Do While (Src1.EndOfStream = False)
                strRecord = Src1.ReadLine
                NP = NP + 1
            Loop
        End Using
    End Sub
    ''' <summary>
    ''' Updates existing rows of the selected table, matched by nome, with the XYZ fields, the
    ''' lat/long/height fields or both, as chosen by the option boxes; each UPDATE takes effect on
    ''' its own, and FilePunti is deleted only when every line has succeeded.
    ''' </summary>
    Private Sub AggiornaPuntiSuArchivio()
        'OSSERVAZIONI
        'NB. il file viene salvato un record per ogni riga
        Dim intKP As Int16 = Nothing
        Dim NumPunti As Int16 = Nothing
        Dim strRecord As String = Nothing
        Dim FileMdb As String = Nothing

        FileMdb = ThpResDir + "\ArchPunti.db"
        'Verifica presenza archivio punti su disco
        If File.Exists(FileMdb) = False Then
            MessageBox.Show(TradGlob.Traduci("Non trovo l'archivio dei punti, potrebbe essere necessario ripetere l'installazione", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If File.Exists(FilePunti) = False Then
            MessageBox.Show(TradGlob.Traduci("Nessun nuovo punto da inserire", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim strCommand = ListTabelle.Text
        LabelAtt.Visible = True
        LabelAtt.Refresh()
        ProgBar.Minimum = 0
        ProgBar.Maximum = 101
        ProgBar.Value = 0
        ProgBar.Visible = True

        CalcolaPunti(NumPunti)
        intKP = 0

        'CREO LA CONNESSIONE
        Dim strconn As String = "Data Source=" + FileMdb + ";Version=3;"
        objconn = New SQLiteConnection(strconn)

        objconn.Open()
        'CREO IL COMMAND
        Dim strsql As String = ""
        Dim objcmd As New SQLiteCommand(strsql, objconn)

        ' No transaction here: if a line fails, earlier lines stay updated and FilePunti is kept,
        ' so a rerun writes the same values to those rows again.
        Using Src1 As New StreamReader(FilePunti, System.Text.Encoding.Default)
            Do While (Src1.EndOfStream = False)
                intKP = intKP + 1
                ProgBar.Value = CInt((intKP / NumPunti) * 100.0#)

                strRecord = Src1.ReadLine
                estrai(Chr(1), strRecord)
                Try
                    ' Both options may be checked; each line then runs two UPDATEs, first XYZ,
                    ' then lat/long.
                    If OpAggXYZ.Checked = True Then
                        ' WHERE nome matches every row with that name; a name absent from the
                        ' table updates nothing and raises no error, so that line is passed over.
                        strsql = "UPDATE [" + strCommand.Replace("]", "]]") + "] SET cx=@cx1, cy=@cy1, cz=@cz1 WHERE nome=@nomemodif"
                        Using objcmdXYZ As New SQLiteCommand(strsql, objconn)
                            objcmdXYZ.CommandType = CommandType.Text

                            objcmdXYZ.Parameters.AddWithValue("@nomemodif", StrEstr(0))
                            objcmdXYZ.Parameters.AddWithValue("@cx1", StrEstr(1))
                            objcmdXYZ.Parameters.AddWithValue("@cy1", StrEstr(2))
                            objcmdXYZ.Parameters.AddWithValue("@cz1", StrEstr(3))
                            objcmdXYZ.ExecuteNonQuery()
                        End Using
                    End If
                    If OpAggLatLon.Checked = True Then
                        ' Fields 4 to 6 of the line feed lat, longi and qt; fields 7 to 10 are
                        ' used only by the insert path.
                        strsql = "UPDATE [" + strCommand.Replace("]", "]]") + "] SET lat=@lat1, longi=@longi1, qt=@qt1 WHERE nome=@nomemodif"
                        Using objcmdLatLon As New SQLiteCommand(strsql, objconn)
                            objcmdLatLon.CommandType = CommandType.Text

                            objcmdLatLon.Parameters.AddWithValue("@nomemodif", StrEstr(0))
                            objcmdLatLon.Parameters.AddWithValue("@lat1", StrEstr(4))
                            objcmdLatLon.Parameters.AddWithValue("@longi1", StrEstr(5))
                            objcmdLatLon.Parameters.AddWithValue("@qt1", StrEstr(6))
                            objcmdLatLon.ExecuteNonQuery()
                        End Using
                    End If

                Catch ex As Exception
                    ' Updates already run stay in the archive, because no rollback is possible
                    ' without a transaction.
                    MessageBox.Show(TradGlob.Traduci("Errore inaspettato nell'aggiornamento del punto", striLingua, "TabMsg") + vbCrLf + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    objcmd.Dispose()
                    objconn.Close()
                    LabelAtt.Visible = False
                    ProgBar.Visible = False
                    LabelAtt.Refresh()
                    Exit Sub
                End Try
            Loop
            objconn.Close()
            objcmd.Dispose()
        End Using
        'Elimino il file con i nuovi punti
        If File.Exists(FilePunti) = True Then
            File.Delete(FilePunti)
        End If
        LabelAtt.Visible = False
        ProgBar.Visible = False
        LabelAtt.Refresh()
        MessageBox.Show(TradGlob.Traduci("Punti in archivio aggiornati con successo", striLingua, "TabMsg"), TradGlob.Traduci("Archivia punti", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Close()
    End Sub
    Private Sub BtnChiudi_Click(sender As System.Object, e As System.EventArgs) Handles BtnChiudi.Click
        Me.Close()
    End Sub

    Private Sub BtnAggiungi_Click(sender As System.Object, e As System.EventArgs) Handles BtnAggiungi.Click
        ' Checking either option selects the update path; with neither checked, every line is
        ' inserted as a new row.
        If OpAggLatLon.Checked = True Or OpAggXYZ.Checked = True Then
            AggiornaPuntiSuArchivio()
        Else
            AggiungiPuntiSuArchivio()
        End If
    End Sub
    ''' <summary>
    ''' Draws a one-pixel dark gray line across the top edge of the client area on each repaint.
    ''' </summary>
    Private Sub frmInPunti_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Using p As New Pen(Color.DarkGray, 1)
            ' Draw line to screen.
            e.Graphics.DrawLine(p, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub
    ''' <summary>
    ''' Returns a colour read from settings as "R,G,B": TypeC 1 to 4 selects the setting key and its
    ''' default, any other value gives black, and any parsing failure gives Gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Int16) As System.Drawing.Color
        Dim strvalue As String = Nothing
        Dim Rclr As Int16 = Nothing
        Dim Gclr As Int16 = Nothing
        Dim Bclr As Int16 = Nothing
        Dim ClrTheme As System.Drawing.Color = Nothing

        Try
            Select Case TypeC
                Case 1
                    strvalue = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    strvalue = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    strvalue = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    strvalue = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    strvalue = "0,0,0" 'nero
            End Select
            ' Parse example for "218,222,230": the first comma is at 3, so R = Substring(0,3) =
            ' "218"; the last comma is at 7, so G = Substring(4, 7-3-1) = "222" and B =
            ' Substring(8) = "230".
            strvalue = strvalue.Trim
            Rclr = CShort(CInt(strvalue.Substring(0, strvalue.IndexOf(","))))
            ' G is the text between the first and the last comma, so with only one comma, as in
            ' "10,20", the length is -1 and Substring throws, and the result is Gray.
            Gclr = CShort(CInt(strvalue.Substring(strvalue.IndexOf(",") + 1, (strvalue.LastIndexOf(",") - strvalue.IndexOf(",")) - 1)))
            Bclr = CShort(CInt(strvalue.Substring(strvalue.LastIndexOf(",") + 1)))
            ClrTheme = Color.FromArgb(Rclr, Gclr, Bclr)
        Catch ex As Exception
            ' Also reached when a component is not a number or lies outside 0-255, because
            ' Color.FromArgb rejects such values.
            ClrTheme = Color.Gray
        End Try
        Return ClrTheme
    End Function
    ''' <summary>
    ''' Translates the form title, then every control text recursively, then the toolstrips placed
    ''' directly on the form.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)
        Call TraduciControlli(Me.Controls)
        ' eventuali toolstrip
        If TypeOf Me Is Form Then
            With Me
                For Each ctrl In .Controls
                    If TypeOf ctrl Is ToolStrip Then
                        Call TraduciToolStrip(ctrl)
                    End If
                    If TypeOf ctrl Is ToolStripMenuItem Then
                        Call TraduciToolStripMenuItems(ctrl)
                    End If
                Next
            End With
        End If
    End Sub
    ''' <summary>
    ''' Walks a control collection depth-first, translating the Text of buttons, labels, check
    ''' boxes, radio buttons, tab pages and group boxes, and handing toolstrips on to
    ''' TraduciToolStrip.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As System.Windows.Forms.Control.ControlCollection)
        ' traduce in modo ricorsivo i testi di tutti i controlli del menu
        For Each ctrl As System.Windows.Forms.Control In controls
            ' Select Case True runs the first case whose TypeOf test holds; CheckBox and
            ' RadioButton derive from ButtonBase, not Button, so each needs its own case.
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf ctrl Is ToolStrip
                    Call TraduciToolStrip(ctrl)

                Case Else
                    ' non faccio niente...

            End Select
            ' Recursing after the Select reaches the children of every control, e.g. labels inside
            ' a GroupBox or a TabPage.
            If ctrl.HasChildren Then
                Call TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Translates the items of one toolstrip, handing menu items and drop-down buttons on to the
    ''' recursive helpers for their sub-items.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' traduce gli elementi toolstrip "collegati" al form
        For Each itm As ToolStripItem In toolStrip.Items
            ' ToolStripDropDownButton is not a ToolStripButton, so it reaches its own branch
            ' below; other item types, such as separators or split buttons, are left unchanged.
            If TypeOf itm Is ToolStripButton OrElse TypeOf itm Is ToolStripLabel Then
                itm.Text = TradGlob.TraduciDaMemoria(itm.Text)
                itm.ToolTipText = TradGlob.TraduciDaMemoria(itm.ToolTipText)
            ElseIf TypeOf itm Is ToolStripMenuItem Then
                itm.Text = TradGlob.TraduciDaMemoria(itm.Text)
                Call TraduciToolStripMenuItems(itm)
            ElseIf TypeOf itm Is ToolStripDropDownButton Then
                itm.Text = TradGlob.TraduciDaMemoria(itm.Text)
                itm.ToolTipText = TradGlob.TraduciDaMemoria(itm.ToolTipText)
                Call TraduciToolStripDropDownButton(itm)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Translates Text and ToolTipText of every drop-down item under menuItem, descending into
    ''' nested menu items to any depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' traduce ricorsivamente tutte le voci del menu partendo da un certo punto
        For Each subItm As ToolStripItem In menuItem.DropDownItems
            subItm.Text = TradGlob.TraduciDaMemoria(subItm.Text)
            subItm.ToolTipText = TradGlob.TraduciDaMemoria(subItm.ToolTipText)
            If TypeOf subItm Is ToolStripMenuItem Then
                Call TraduciToolStripMenuItems(subItm)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Does the same for the items of a drop-down button, using TraduciToolStripMenuItems for any
    ''' nested menus.
    ''' </summary>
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
End Class
