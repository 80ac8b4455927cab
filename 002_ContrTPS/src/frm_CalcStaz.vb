' A dialog that collects measurements taken from a new station toward already known points, so
' that the station can be computed. Before showing it, the caller fills the 1-based input arrays
' and the NomeLibretto, FileCode and TabletMode properties. On load, the dialog reads descriptions
' from the code file and lists each known point with "?" placeholders. Each measurement is entered
' through a MeasurementForm and written back into the list row. On OK, every row is validated and
' copied into the Out fields, and AnnullaCalc is set to False; the caller reads these fields after
' the form closes.
Imports System.IO

Public Class frm_CalcStaz
    Public Property TabletMode() As Boolean

    Public Property NomeLibretto() As String
    Public Property AnnullaCalc() As Boolean
    Public Property FileCode() As String

    ''' <summary>
    ''' Index 0 is never read. AggiungiPuntiNoti walks indices 1 to the upper bound of this array,
    ''' so InDescriz and InListIndex need at least the same upper bound, and all three must be set
    ''' before Load.
    ''' </summary>
    Public InNomiPunti() As String

    Public InListIndex() As Integer
    Public InDescriz() As String

    ''' <summary>
    ''' The Out arrays are sized to the row count plus one, leaving index 0 unused, so slot i holds
    ''' the data of list row i-1.
    ''' </summary>
    Public OutListIndex() As Integer
    Public OutListAzimut() As Single
    Public OutListZenit() As Single
    Public OutListDist() As Single
    Public OutListHPri() As Single
    Public OutNomeStaz As String
    Public OutHStaz As Single
    Public OutDescrStaz As String

    '================================================================
    Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        CostruisciLista()

    End Sub
    '==============================================================
    'CARICA FORM
    '==============================================================
    Private Sub frm_CalcStaz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' In tablet mode the form is pinned to the top edge of the screen.
        If Me.TabletMode = True Then

            Me.Top = 0


        End If

        ' w1 and w2 are the frame sizes outside the client area. The form is sized so that BtnOk's
        ' bottom-right corner sits 6 px inside it; for example, BtnOk at Left 400 with Width 80
        ' and a 16 px frame gives Width 400+80+16+6 = 502.
        Dim w1, w2 As Int16
        'W1 = larghezza bordi
        'W2 = altezza bordi
        w1 = Me.Width - Me.ClientRectangle.Width
        w2 = Me.Height - Me.ClientRectangle.Height

        Me.Width = Me.BtnOk.Left + Me.BtnOk.Width + w1 + 6
        Me.Height = Me.BtnOk.Top + Me.BtnOk.Height + w2 + 6

        ' In VB a Nothing string compares equal to "", so an unset book name also hides the label.
        If Me.NomeLibretto <> "" Then

            Me.LblNomeLib.Text = "Libretto delle misure attivo = " & Me.NomeLibretto

        Else

            Me.LblNomeLib.Visible = False

        End If

        ' ListDescriz is filled from the code file and ListMis from the input arrays. ListMis
        ' already has its columns, because the constructor called CostruisciLista.
        Call CaricaListeCodici()
        Call AggiungiPuntiNoti()

    End Sub
    '==============================================================
    'ANNULLA
    '==============================================================
    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click

        Me.AnnullaCalc = True
        Me.Close()

    End Sub
    '==============================================================
    'AGGIUNGI MISURA
    '==============================================================
    Private Sub BtnAggMis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAggMis.Click

        Call AggiungiMisura()

    End Sub

    Private Sub TxtH_Staz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TxtH_Staz.Click


        If Me.TabletMode = True Then

            Call MostraTastiera()

        End If

    End Sub

    Private Sub TxtNomeStaz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TxtNomeStaz.Click


        If Me.TabletMode = True Then

            Call MostraTastiera()

        End If

    End Sub
    '==============================================================
    'ELIMINA MISURA
    '==============================================================
    Private Sub BtnElimMis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnElimMis.Click

        Call EliminaMisura()

    End Sub
    '==============================================================
    'CALCOLA STAZIONE
    '==============================================================
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click

        Call CalcolaStazione()

    End Sub
    '==============================================================
    'COSTRUISCE LISTA
    '==============================================================
    Private Sub CostruisciLista()

        ' Column order fixes the SubItems indices used elsewhere: 1 azimuth, 2 zenith, 3 distance,
        ' 4 prism height, 5 description and 6 the hidden index.
        Me.ListMis.View = View.Details
        Me.ListMis.FullRowSelect = True
        Me.ListMis.GridLines = True
        Me.ListMis.MultiSelect = False

        Me.ListMis.Columns.Add("Punto", 180, HorizontalAlignment.Left)
        Me.ListMis.Columns.Add("Azimut", 120, HorizontalAlignment.Left)
        Me.ListMis.Columns.Add("Zenit", 120, HorizontalAlignment.Left)
        Me.ListMis.Columns.Add("Distanza", 120, HorizontalAlignment.Left)
        Me.ListMis.Columns.Add("H. Prisma", 100, HorizontalAlignment.Left)
        ' The next column has zero width and stores InListIndex, which CalcolaStazione reads back
        ' from SubItems(6).
        Me.ListMis.Columns.Add("Descrizione", 145, HorizontalAlignment.Left)

        ' colonna nascosta
        Me.ListMis.Columns.Add("idx", 0, HorizontalAlignment.Left)

    End Sub

    '==============================================================
    'AGGIUNGI MISURA
    '==============================================================
    Private Sub AggiungiMisura()

        Dim IdxSel As Int16

        Dim FmMis As MeasurementForm

        ' A row must be selected, because the measurement is written back into that row.
        If Me.ListMis.SelectedItems.Count = 0 Then

            MessageBox.Show("Selezionare nella lista il punto " & "da misurare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End If

        ' The station name is checked before the measurement dialog opens, because that name is
        ' passed to it.
        If VerificaNomePunto(Me.TxtNomeStaz.Text.Trim) = False Then Exit Sub

        IdxSel = CType(Me.ListMis.SelectedItems(0).Index, Int16)

        FmMis = New MeasurementForm

        ' ReDim (1) creates slots 0 and 1 and only slot 1 is filled, following the same 1-based
        ' convention as the other arrays.
        ReDim FmMis.ListaNomiStaz(1)

        'nel form della misura va trasmesso un vettore contenente i nomi dei capisaldi.
        FmMis.ListaNomiStaz(1) = Me.TxtNomeStaz.Text.Trim.ToUpper

        FmMis.TitoloForm = "Nuova misura su punto di orientamento"
        FmMis.TabletMode = Me.TabletMode
        FmMis.NomeLibretto = Me.NomeLibretto
        FmMis.NomePto = Me.ListMis.SelectedItems(0).Text
        FmMis.FileCode = Me.FileCode

        FmMis.LockPunto = True
        FmMis.LockStaz = True
        FmMis.ImgHide = True
        FmMis.TxtDisable = False

        FmMis.ShowDialog()

        ' On accept, commas become dots so that Val in CalcolaStazione parses the text correctly
        ' under a comma-decimal culture; for example "123,45" becomes "123.45" and then 123.45.
        ' The station height is overwritten by each accepted measurement.
        If FmMis.AnnullaMis = False Then

            Me.ListMis.SelectedItems(0).SubItems(1).Text = FmMis.AzimutPass.ToString.Trim.Replace(",", ".")
            Me.ListMis.SelectedItems(0).SubItems(2).Text = FmMis.ZenitPass.ToString.Trim.Replace(",", ".")
            Me.ListMis.SelectedItems(0).SubItems(3).Text = FmMis.DistPass.ToString.Trim.Replace(",", ".")
            Me.ListMis.SelectedItems(0).SubItems(4).Text = FmMis.H_PrismaPass.ToString.Trim.Replace(",", ".")

            Me.TxtH_Staz.Text = FmMis.H_StazPass.ToString.Trim.Replace(",", ".")

        End If

        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        FmMis.Dispose()

    End Sub
    '==============================================================
    ' AGGIUNGI PUNTI NOTI
    '==============================================================
    Private Sub AggiungiPuntiNoti()

        Dim idx, i As Int16


        ' Clearing first means a repeated Load does not duplicate the rows.
        Me.ListMis.Items.Clear()

        For i = 1 To CType(Me.InNomiPunti.GetUpperBound(0), Int16)

            ' The count taken before Add is the index the new item will get.
            idx = CType(Me.ListMis.Items.Count, Int16)
            Me.ListMis.Items.Add(Me.InNomiPunti(i))

            ' These four "?" values mark a row that has not been measured yet; CalcolaStazione
            ' tests only the azimuth column.
            Me.ListMis.Items(idx).SubItems.Add("?")
            Me.ListMis.Items(idx).SubItems.Add("?")
            Me.ListMis.Items(idx).SubItems.Add("?")
            Me.ListMis.Items(idx).SubItems.Add("?")

            Me.ListMis.Items(idx).SubItems.Add(Me.InDescriz(i))

            'NASCOSTI
            Me.ListMis.Items(idx).SubItems.Add(Me.InListIndex(i).ToString.Trim)

        Next


    End Sub
    '==============================================================
    ' MOSTRA TASTIERA
    '==============================================================
    Private Sub MostraTastiera()

        Try
            Dim sPath As String

            sPath = "C:\Windows\System32\osk.exe"

            'Apre la tastiera sullo schermo
            Process.Start(sPath)?.Dispose()

        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione", _
                             MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub
    '==============================================================
    'CALCOLA STAZIONE
    '==============================================================
    Private Sub CalcolaStazione()

        Dim i As Int16

        ' This counts rows, not measured rows, so rows still holding "?" are caught inside the
        ' loop below.
        If Me.ListMis.Items.Count <= 1 Then

            MessageBox.Show("Per il calcolo della stazione sono " & _
                            "necessarie almeno 2 " & _
                            "misure su punti noti", "Attenzione", MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            Exit Sub

        End If

        If VerificaNomePunto(Me.TxtNomeStaz.Text.Trim) = False Then Exit Sub

        ' ReDim to Count yields Count+1 elements, one per row plus the unused slot 0.
        ReDim Me.OutListIndex(Me.ListMis.Items.Count)
        ReDim Me.OutListAzimut(Me.ListMis.Items.Count)
        ReDim Me.OutListZenit(Me.ListMis.Items.Count)
        ReDim Me.OutListDist(Me.ListMis.Items.Count)
        ReDim Me.OutListHPri(Me.ListMis.Items.Count)

        For i = 1 To CType(Me.ListMis.Items.Count, Int16)


            ' CInt throws if the hidden column is not numeric; it always holds InListIndex text
            ' here.
            Me.OutListIndex(i) = CInt(Me.ListMis.Items(i - 1).SubItems(6).Text)

            'Qua controlla solo la presenza del punto e delle misure delle direzioni (angolari e lineari).

            If Me.ListMis.Items(i - 1).SubItems(1).Text = "?" Then

                MessageBox.Show("Mancano le misure al punto " & Me.ListMis.Items(i - 1).Text, "Attenzione", MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)

                ' Leaving at this point keeps the form open and AnnullaCalc unchanged, and the Out
                ' arrays may already be partly filled.
                Exit Sub

            End If

            ' Val reads the leading number with a dot as the decimal separator whatever the
            ' culture, and returns 0 for non-numeric text.
            Me.OutListAzimut(i) = CType(Val(Me.ListMis.Items(i - 1).SubItems(1).Text), Single)
            Me.OutListZenit(i) = CType(Val(Me.ListMis.Items(i - 1).SubItems(2).Text), Single)
            Me.OutListDist(i) = CType(Val(Me.ListMis.Items(i - 1).SubItems(3).Text), Single)
            Me.OutListHPri(i) = CType(Val(Me.ListMis.Items(i - 1).SubItems(4).Text), Single)

        Next

        ' The name is uppercased here. The underscore replacements inside VerificaNomePunto act on
        ' its ByVal copy, so they do not affect this value.
        Me.OutNomeStaz = Me.TxtNomeStaz.Text.ToUpper.Trim
        ' "1,55" becomes "1.55" and then 1.55; an empty box gives 0.
        Me.OutHStaz = CType(Val(Me.TxtH_Staz.Text.Trim.Replace(",", ".")), Single)
        ' This takes the combo's current text, which may be typed free text as well as a loaded
        ' code description.
        Me.OutDescrStaz = Me.ListDescriz.Text

        Me.AnnullaCalc = False

        Me.Close()

    End Sub
    '==============================================================
    ' VERIFICA NOME PUNTO
    '==============================================================
    Private Function VerificaNomePunto(ByVal NomePto As String) As Boolean

        ' The name arrives already trimmed, so a blank entry shows up as an empty string here.
        If NomePto = "" Then

            MessageBox.Show("Nome stazione non valido. Cambiare nome!", "Atenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

        End If

        ' Swapping spaces for underscores does not change the length, so the 30-character limit
        ' applies to the trimmed text; a 31-character name is rejected.
        NomePto = NomePto.Replace(" ", "_")

        If NomePto.Length > 30 Then

            MessageBox.Show("Nome della stazione non valido. Lunghezza massima 30 caratteri", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

        End If

        ' The result is not returned; the caller receives only True or False.
        NomePto = NomePto.Replace(".", "_").Replace("|", "_")

        Return True

    End Function
    '==============================================================
    ' ELIMINA MISURA
    '==============================================================
    Private Sub EliminaMisura()

        If Me.ListMis.SelectedItems.Count = 0 Then

            MessageBox.Show("Selezionare nella lista il punto " & _
                            "da eliminare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End If

        Dim FmReply As System.Windows.Forms.DialogResult

        FmReply = MessageBox.Show("Eliminare il punto selezionato ?", _
                                  "Elimina punto", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If FmReply = System.Windows.Forms.DialogResult.Yes Then

            ' The removed point is no longer part of the output arrays and no longer counts toward
            ' the two-row minimum.
            Me.ListMis.Items.Remove(Me.ListMis.SelectedItems(0))

        End If

    End Sub
    '==============================================================
    ' CARICA LISTA CODICI
    '==============================================================
    Private Sub CaricaListeCodici()

        ' If the code file is missing, ListDescriz keeps its designer items and the description
        ' must be typed.
        If File.Exists(Me.FileCode) = False Then Exit Sub

        Me.ListDescriz.Items.Clear()

        Dim FileCodRead As StreamReader
        Dim Riga As String


        ' Encoding.Default is the system ANSI code page on .NET Framework.
        FileCodRead = New StreamReader(Me.FileCode, System.Text.Encoding.Default)

        Using FileCodRead

            While FileCodRead.EndOfStream = False

                Riga = FileCodRead.ReadLine()

                ' Only lines with at least 7 pipe-separated fields are used, and field 1 is taken;
                ' for example "A|Muro|x|x|x|x|x" has 7 fields and adds "Muro".
                If estrai("|", Riga) > 6 Then

                    Me.ListDescriz.Items.Add(StrEstr(1))

                End If

            End While

            FileCodRead.Close()

        End Using

    End Sub
    '==============================================================
    ' ESTRAI
    '==============================================================
    Private StrEstr() As String

    ''' <summary>
    ''' The text is split on cr and the pieces are stored in the shared field StrEstr, which the
    ''' caller reads right after the call; the field count is returned.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Int16

        Dim Car(0) As String
        Car(0) = cr

        StrEstr = StriTot.Split(Car, StringSplitOptions.None)

        Try

            ' Split always returns at least one element, so an empty line gives a count of 1.
            Return CType(StrEstr.GetUpperBound(0) + 1, Int16)

        Catch ex As Exception

            Return 0

        End Try

    End Function

End Class
