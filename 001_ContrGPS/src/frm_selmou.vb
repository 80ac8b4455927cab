''' <summary>
''' Lists the STR lines of the source table file in FileMou. Closing the modal form does not dispose it,
''' so the caller reads MountPoint and DiffType afterwards. An empty MountPoint means nothing was
''' chosen.
''' </summary>
Public Class frm_selmou
    Property FileMou As String
    Property MountPoint As String
    Property DiffType As String
    ''' <summary>
    ''' Holds the fields of the last line split by estrai. CaricaMountPoint reads fields 1, 3, 5, 6
    ''' and 12 from it.
    ''' </summary>
    Private StrEstr() As String

    Sub New()

        ' chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        With ListMount
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            .MultiSelect = False
            .Columns.Add("Nome", 160, HorizontalAlignment.Left)
            .Columns.Add("Formato", 90, HorizontalAlignment.Left)
            .Columns.Add("Osservabili", 120, HorizontalAlignment.Left)
            .Columns.Add("Stazioni", 110, HorizontalAlignment.Left)
            .Columns.Add("Rete", 90, HorizontalAlignment.Left)
        End With
        ' Both start empty, so a form closed without a pick reports no selection. BtnOk_Click
        ' checks these values.
        MountPoint = ""
        DiffType = ""
    End Sub
    Private Sub frm_selmou_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' dh and dv are the border and caption sizes. The window is resized so its client area
        ' ends 6 pixels to the right of and below BtnOk.
        Dim dh As Short = Me.Width - Me.ClientRectangle.Width
        Dim dv As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnOk.Left + BtnOk.Width + dh + 6
        Me.Height = BtnOk.Top + BtnOk.Height + dv + 6

        CaricaMountPoint()
    End Sub
    Private Sub ListMount_MouseClick(sender As Object, e As MouseEventArgs) Handles ListMount.MouseClick
        SelezionaMountPoint()
    End Sub
    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        If Me.MountPoint = "" Then
            ' messaggio di eeror
            MessageBox.Show("Selezionare un MountPoint dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' DiffType can be empty even when MountPoint is set, because a Formato cell that is blank
        ' or only spaces becomes "" once spaces are removed.
        If Me.DiffType = "" Then
            ' messaggio di eeror
            MessageBox.Show("Selezionare un MountPoint dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Closing leaves MountPoint and DiffType as set by the last list click.
        Me.Close()
    End Sub
    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        ' Cancel clears both values, so the caller sees an empty MountPoint.
        Me.MountPoint = ""
        Me.DiffType = ""
        Me.Close()
    End Sub

    Private Sub SelezionaMountPoint()
        If Me.ListMount.SelectedItems.Count = 0 Then
            ' messaggio di eeror
            MessageBox.Show("Selezionare un MountPoint dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim x As Short
        ' MultiSelect is off, so at most one item is selected, and the loop exits after the first
        ' one.
        For x = 0 To Me.ListMount.SelectedItems.Count - 1
            Me.MountPoint = Me.ListMount.SelectedItems.Item(x).Text
            ' Takes the Formato column with every space removed, e.g. "RTCM 3.1" becomes
            ' "RTCM3.1".
            Me.DiffType = Me.ListMount.SelectedItems.Item(x).SubItems(1).Text.Replace(" ", "")
            Exit Sub
        Next
    End Sub

    Private Sub CaricaMountPoint()
        Dim riga As String
        Dim Num_mou As Short
        Using info_reader As New System.IO.StreamReader(Me.FileMou, System.Text.Encoding.Default)
            Try
                Me.ListMount.Items.Clear()
                Num_mou = 0
                While Not info_reader.EndOfStream
                    riga = info_reader.ReadLine
                    ' Only lines starting with STR become rows. Field 1 is the name, 3 the format
                    ' and 6 the observables. A field 12 of "0" shows a single base, any other
                    ' value a station network. A field 5 of "1" shows RTK L1, any other value RTK
                    ' L1 & L2.
                    If riga.StartsWith("STR") Then
                        estrai(";", riga)
                        ' Num_mou counts the rows added, so Num_mou - 1 is the index of the item
                        ' just added.
                        Num_mou = Num_mou + 1
                        Me.ListMount.Items.Add(StrEstr(1))
                        Me.ListMount.Items(Num_mou - 1).SubItems.Add(StrEstr(3))
                        Me.ListMount.Items(Num_mou - 1).SubItems.Add(StrEstr(6))
                        If StrEstr(12) = "0" Then
                            Me.ListMount.Items(Num_mou - 1).SubItems.Add("Base singola")
                        Else
                            Me.ListMount.Items(Num_mou - 1).SubItems.Add("Rete di stazioni")
                        End If
                        If StrEstr(5) = "1" Then
                            Me.ListMount.Items(Num_mou - 1).SubItems.Add("RTK L1")
                        Else
                            Me.ListMount.Items(Num_mou - 1).SubItems.Add("RTK L1 & L2")
                        End If
                    End If
                End While
                info_reader.Close()
            Catch ex As Exception
                ' A STR line with fewer than 13 fields makes StrEstr(12) throw, which lands here.
                ' Reading stops, and rows already added stay in the list, including the partly
                ' filled current row.
                MessageBox.Show("Dati provider incompleti/corrotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub
    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim sep() As String = {cr}
        ' StringSplitOptions.None keeps empty fields, so indexes match field positions: "STR;A;;X"
        ' gives 4 elements, with StrEstr(2) empty.
        StrEstr = StriTot.Split(sep, StringSplitOptions.None)
        Try
            ' Returns the field count. CaricaMountPoint ignores it.
            estrai = StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            estrai = 0
        End Try
    End Function
End Class
