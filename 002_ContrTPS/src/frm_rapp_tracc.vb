' Lets the user review a staking log file, delete some of its points and produce a formatted
' report. Load reads each semicolon-separated line of FileTracc into one row of the grid, with the
' first field as the item text and the rest as subitems. Deletions change only the grid, and the
' FormClosed handler then rewrites or deletes the file from what remains. The print button writes
' a file of ADDTEXT blocks into ThpTempDir and passes it to the imported ShowEditor component for
' display.
Imports System.IO
Imports System.Text
Imports NorbeRix.ShowEditor
Partial Public Class frm_rapp_tracc

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form
        InitializeComponent()

        ' Columns are added after InitializeComponent has created ListMisTracc. They must exist
        ' before Load fills the rows.
        CostruisciGriglia()

    End Sub

#Region " Dichiarazione variabili "

    'Percorso e nome del file del tracciamento
    Private _FileTracc As String
    Private _TabletMode As Boolean

    Private _ThpResDir As String
    Private _ThpTempDir As String

#End Region

#Region " Proprieta' "

    Public Property FileTracc() As String
        Get
            FileTracc = _FileTracc
        End Get
        Set(ByVal Value As String)
            _FileTracc = Value
        End Set
    End Property

    Public Property TabletMode() As Boolean
        Get
            TabletMode = _TabletMode
        End Get
        Set(ByVal Value As Boolean)
            _TabletMode = Value
        End Set
    End Property

    Public Property ThpResDir() As String
        Get
            ThpResDir = _ThpResDir
        End Get
        Set(ByVal value As String)
            _ThpResDir = value
        End Set
    End Property

    Public Property ThpTempDir() As String
        Get
            ThpTempDir = _ThpTempDir
        End Get
        Set(ByVal value As String)
            _ThpTempDir = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The twelve columns follow the field order of a file line: point, three computed coordinates,
    ''' three staked coordinates, three differences, date and time. Subitem indices 1 to 11 used in
    ''' saving and reporting depend on this order.
    ''' </summary>
    Private Sub CostruisciGriglia()
        ListMisTracc.View = View.Details
        ListMisTracc.FullRowSelect = True
        ListMisTracc.GridLines = True
        ListMisTracc.MultiSelect = True
        ListMisTracc.Columns.Add("Punto", 140, HorizontalAlignment.Left)
        ListMisTracc.Columns.Add("X Reale", 100, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Y Reale", 100, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Z Reale", 100, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("X Picch.", 100, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Y Picch.", 100, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Z Picch.", 100, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Sc. X", 80, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Sc. Y", 80, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Sc. Z", 80, HorizontalAlignment.Right)
        ListMisTracc.Columns.Add("Data", 80, HorizontalAlignment.Left)
        ListMisTracc.Columns.Add("Ora", 60, HorizontalAlignment.Left)
    End Sub

    ''' <summary>
    ''' Filled as a side effect by estrai and read right afterwards by its caller. Each call
    ''' replaces the previous contents.
    ''' </summary>
    Private StrEstr() As String

    ' Estrazione delle parti di stringa
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        'Una variabile per i separatori usata poi in Split
        Dim separatori() As String = {cr}

        ' La stringa viene riempita con i dati della stringa principale
        StrEstr = StriTot.Split(separatori, StringSplitOptions.None)

        ' Salva il n° delle stringhe trovate
        Try
            ' StringSplitOptions.None keeps empty fields, so "P1;1;2;" gives four parts with an
            ' empty last one. An empty line gives one empty part, so the result is 1. The Catch
            ' returns 0 if the count does not fit in a Short.
            estrai = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function

    ''' <summary>
    ''' Meant to run once, on Load, while the grid is empty. That is why Istanziamento always equals
    ''' the index of the row just added.
    ''' </summary>
    Private Sub CaricaTracciamenti()
        Dim I As Short, R As Short
        Dim MyStreamRT As StreamReader
        Dim MyStrT As String
        Dim Istanziamento As Short = 0
        '   Lettura del file dei tracciamenti effettuati
        MyStreamRT = New StreamReader(FileTracc, System.Text.Encoding.Default)
        While Not MyStreamRT.EndOfStream = True
            MyStrT = MyStreamRT.ReadLine
            ' Lines saved by AggiornaFileTracc end with ";", so they split into 13 parts. The
            ' empty last part becomes an extra subitem past the twelve columns.
            R = estrai(";", MyStrT)
            ListMisTracc.Items.Add(StrEstr(0))
            For I = 1 To R - 1
                ListMisTracc.Items(Istanziamento).SubItems.Add(StrEstr(I))
            Next
            Istanziamento += 1
        End While
        MyStreamRT.Close()
        MyStreamRT.Dispose()
    End Sub

    Private Sub EliminaPicchetti()
        If MessageBox.Show("Eliminare i picchetti selezionati? L'operazione non potrà essere annullata.", "Elimina picchetti", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        ' Only the grid changes here. The file is rewritten from the remaining rows when the form
        ' closes.
        For Each foglia As ListViewItem In ListMisTracc.SelectedItems
            ListMisTracc.Items.Remove(foglia)
        Next
    End Sub

    ''' <summary>
    ''' Called on every close. An empty grid removes the file instead of leaving an empty one.
    ''' </summary>
    Private Sub AggiornaFileTracc()
        If ListMisTracc.Items.Count = 0 Then
            System.IO.File.Delete(FileTracc)
            Exit Sub
        End If
        System.IO.File.Delete(FileTracc)
        Dim IstrTot As String, ik As Short, I As Short
        Using MyStreamWT As New StreamWriter(FileTracc, False, System.Text.Encoding.Default)
            ' Each line is the item text plus subitems 1 to 11, each followed by ";". Every row
            ' must therefore carry at least 11 subitems, or the inner loop throws.
            For I = 1 To ListMisTracc.Items.Count
                IstrTot = ListMisTracc.Items(I - 1).Text & ";"
                For ik = 1 To 11
                    IstrTot = IstrTot & ListMisTracc.Items(I - 1).SubItems(ik).Text & ";"
                Next
                MyStreamWT.WriteLine(IstrTot)
            Next
            MyStreamWT.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the report as a sequence of ADDTEXT blocks: a title, a timestamp, then a group of
    ''' lines per point with empty spacer rows between them. Each report overwrites the same
    ''' tpstracc.rep.
    ''' </summary>
    Private Sub RapportoTracciamento()

        If ListMisTracc.Items.Count = 0 Then
            MessageBox.Show("Nessun picchetto presente nella lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim MyStreamW As New StreamWriter(ThpTempDir & "\tpstracc.rep", False, System.Text.Encoding.Default)

        ' The last argument is the alignment code: 2 centres the title and 1 left-aligns
        ' everything else.
        FormattedText(MyStreamW, "Tracciamento TPS", "Arial", 16, "&HFF0000FF", "&HFFFFFFFF", 1, 0, 0, 2)
        FormattedText(MyStreamW, "Rapporto di tracciamento", "Courier New", 10, "&HFF0000FF", "&HFFFFFFFF", 1, 0, 0, 1)
        EmpityRow(MyStreamW, 14)
        FormattedText(MyStreamW, "Rapporto di calcolo generato il : " & Format(Now, "dd/MM/yyyy"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)
        FormattedText(MyStreamW, "Alle ore : " & Format(Now, "HH:mm:ss"), "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 0, 0, 0, 1)
        EmpityRow(MyStreamW, 10)
        Dim I As Short
        For I = 1 To ListMisTracc.Items.Count
            FormattedText(MyStreamW, "PUNTO : " & ListMisTracc.Items(I - 1).Text, "Courier New", 12, "&HFF0000FF", "&HFFFFFFFF", 1, 0, 0, 1)
            ' The literal tab at the start of these strings indents the detail lines under each
            ' point's heading.
            FormattedText(MyStreamW, "	Coordinate calcolate :", "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            ' Subitems 1 to 3, 4 to 6 and 7 to 9 are the computed coordinates, staked coordinates
            ' and differences, in the column order set by CostruisciGriglia.
            FormattedText(MyStreamW, "	X = " & ListMisTracc.Items(I - 1).SubItems(1).Text & " , Y = " & ListMisTracc.Items(I - 1).SubItems(2).Text & " , Z = " & ListMisTracc.Items(I - 1).SubItems(3).Text, "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, "	Coordinate picchetto :", "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, "	x = " & ListMisTracc.Items(I - 1).SubItems(4).Text & " , y = " & ListMisTracc.Items(I - 1).SubItems(5).Text & " , z = " & ListMisTracc.Items(I - 1).SubItems(6).Text, "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, "	Scarti tracciamento :", "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, "	dx = " & ListMisTracc.Items(I - 1).SubItems(7).Text & " , dy = " & ListMisTracc.Items(I - 1).SubItems(8).Text & " , dz = " & ListMisTracc.Items(I - 1).SubItems(9).Text, "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            FormattedText(MyStreamW, "	data = " & ListMisTracc.Items(I - 1).SubItems(10).Text & " , ora = " & ListMisTracc.Items(I - 1).SubItems(11).Text, "Courier New", 10, "&HFF000000", "&HFFFFFFFF", 1, 0, 0, 1)
            EmpityRow(MyStreamW, 10)
        Next
        FormattedText(MyStreamW, "==============================", "Courier New", 12, "&HFF0000FF", "&HFFFFFFFF", 1, 0, 0, 1)
        ' The writer is closed before the editor opens the file, so all buffered text is on disk.
        MyStreamW.Close()
        MyStreamW.Dispose()
        VisualizzaRaporto(ThpTempDir & "\tpstracc.rep")
    End Sub

#Region " Scrittura di intestazioni su file "

    ' Scrive un testo formattato su di un file già aperto in output
    Private Sub FormattedText(ByVal MyStreamW As StreamWriter, ByVal MyText As String, ByVal MyFont As String, ByVal DimFont As Short, ByVal FontColor As String, ByVal FontBackColor As String, ByVal Bold As Short, ByVal Italic As Short, ByVal Underline As Short, ByVal Allin As Short)
        ' Every block is ten lines: keyword, text, font, size, text colour, background colour,
        ' bold, italic, underline and alignment. The reading side relies on this fixed order.
        MyStreamW.WriteLine("ADDTEXT")                     ' Add di testo
        MyStreamW.WriteLine(MyText)                        ' Testo da inserire
        MyStreamW.WriteLine(MyFont)                        ' Tipo di font
        ' The size is written multiplied by 20, so a size of 10 becomes "200".
        MyStreamW.WriteLine((DimFont * 20).ToString.Trim)  ' Dimensione font
        MyStreamW.WriteLine(FontColor)                     ' Colore del testo
        MyStreamW.WriteLine(FontBackColor)                 ' Colore di sfondo
        MyStreamW.WriteLine(Bold.ToString.Trim)            ' Bold (grasseto)
        MyStreamW.WriteLine(Italic.ToString.Trim)          ' Italic (corsivo)
        MyStreamW.WriteLine(Underline.ToString.Trim)       ' Underline (sotto lineato)
        ' An Allin value outside 0 to 3 writes no alignment line, leaving the block one line short
        ' of the layout above.
        Select Case Allin
            Case 0
                MyStreamW.WriteLine("dx")                  ' A destra
            Case 1
                MyStreamW.WriteLine("sx")                  ' A sinistra
            Case 2
                MyStreamW.WriteLine("ce")                  ' Centrato
            Case 3
                MyStreamW.WriteLine("gi")                  ' Giustificato
        End Select
    End Sub

    ' Scrive una linea vuota su di un file già aperto in output
    Private Sub EmpityRow(ByVal MyStreamW As StreamWriter, ByVal DimRow As Short)
        ' Writes a block with the same layout as FormattedText, holding a single space. DimRow
        ' sets the row height only, so 14 is written as "280".
        MyStreamW.WriteLine("ADDTEXT")                     ' Add di testo
        MyStreamW.WriteLine(" ")                           ' Testo da inserire
        MyStreamW.WriteLine("Arial")                       ' Tipo di font
        MyStreamW.WriteLine((DimRow * 20).ToString.Trim)   ' Dimensione font
        ' The text colour string is the same as the background colour string.
        MyStreamW.WriteLine("&HFFFFFFFF")                  ' Colore del testo
        MyStreamW.WriteLine("&HFFFFFFFF")                  ' Colore di sfondo
        MyStreamW.WriteLine("0")                           ' Bold (grasseto)
        MyStreamW.WriteLine("0")                           ' Italic (corsivo)
        MyStreamW.WriteLine("0")                           ' Underline (sotto lineato)
        MyStreamW.WriteLine("sx")                          ' A sinistra
    End Sub

#End Region

    Private Sub VisualizzaRaporto(ByVal FileRapporto As String)
        ' The report is shown only if the file was actually written.
        If System.IO.File.Exists(FileRapporto) Then
            Using odEditor As New NorbeRix.ShowEditor
                odEditor.ThpResDir = ThpResDir
                odEditor.VisualizzaEditor(FileRapporto, 2, Nothing, 0, 0)
                ' The editor component is disposed at the end of the Using block once
                ' VisualizzaEditor returns.
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Using
        End If
    End Sub

    Private Sub frm_rapp_tracc_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        AggiornaFileTracc()
    End Sub

    Private Sub frm_rapp_tracc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Maximizing happens before the rows are loaded, so the Resize handler lays out the
        ' controls for the full screen.
        If TabletMode = True Then Me.WindowState = FormWindowState.Maximized
        CaricaTracciamenti()
    End Sub

    Private Sub frm_rapp_tracc_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The list keeps a margin equal to its X offset on both sides. Vertically it leaves its Y
        ' offset three times: above it, between it and the buttons, and below the buttons. For
        ' example, a 800x600 client, a list at (10,10) and 30 px buttons give a 780x540 list and
        ' buttons at top 560.
        ListMisTracc.Width = Me.ClientSize.Width - ListMisTracc.Location.X * 2
        ListMisTracc.Height = Me.ClientSize.Height - ListMisTracc.Location.Y * 3 - btnClose.Height
        btnClose.Top = ListMisTracc.Location.Y + ListMisTracc.Height + ListMisTracc.Location.Y
        ' The buttons are right-aligned to the list's right edge from right to left: close,
        ' delete, then print. There is a 6 px gap between each pair, which is why the print button
        ' subtracts 12.
        btnClose.Left = ListMisTracc.Location.X + ListMisTracc.Width - btnClose.Width
        btn_elimina.Top = ListMisTracc.Location.Y + ListMisTracc.Height + ListMisTracc.Location.Y
        btn_elimina.Left = ListMisTracc.Location.X + ListMisTracc.Width - btnClose.Width - btn_elimina.Width - 6
        BtnStampaRapp.Top = ListMisTracc.Location.Y + ListMisTracc.Height + ListMisTracc.Location.Y
        BtnStampaRapp.Left = ListMisTracc.Location.X + ListMisTracc.Width - btnClose.Width - btn_elimina.Width - BtnStampaRapp.Width - 12
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btn_elimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_elimina.Click
        EliminaPicchetti()
    End Sub

    Private Sub BtnStampaRapp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStampaRapp.Click
        RapportoTracciamento()
    End Sub

End Class
