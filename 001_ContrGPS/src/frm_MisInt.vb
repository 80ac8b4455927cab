''' <summary>
''' A modal dialog collects two reference points, A and B, with a distance and a height difference
''' for each, and reports in modo which button closed it. The caller sets idxPA, idxPB, NomeA, NomeB
''' and TabletMode, shows the form, then reads modo and the numeric properties. After a select or
''' measure choice it can show the form again, and Activated refreshes the point labels. Only the
''' compute button validates and fills the distance and height properties. In tablet mode, clicking
''' any of the four text boxes starts the on-screen keyboard.
''' </summary>
Public Class frm_MisInt
    Public Property idxPA As Integer
    Public Property idxPB As Integer
    ''' <summary>
    ''' Tells the caller why the form was closed: 0 cancel, 1/2 select/measure A, 3/4 select/measure
    ''' B, 5 compute.
    ''' </summary>
    Public Property modo As Int16
    Public Property TabletMode As Boolean
    Public Property NomeA As String
    Public Property DistAP As Single
    Public Property DislivAP As Single
    Public Property NomeB As String
    Public Property DistBP As Single
    Public Property DislivBP As Single


    ''' <summary>
    ''' An index of 0 counts as "no point chosen", and both indices must be set and different before
    ''' the text boxes are read.
    ''' </summary>
    Private Function CalcoloPossibile() As Boolean
        ' Verifica se esistono tutti i dati
        If idxPA = 0 Or idxPB = 0 Then
            MessageBox.Show("Selezionare o misurare i 2 punti di appoggio", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If idxPA = idxPB Then
            MessageBox.Show("Punto A e punto B devono essere diversi", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Val reads only a leading invariant-culture number, so commas become points first: "12,5"
        ' gives 12.5, and text with no leading number gives 0, which the check below rejects.
        DistAP = Val(TxtDistA.Text.Replace(",", "."))
        DistBP = Val(TxtDistB.Text.Replace(",", "."))

        If (DistAP <= 0 Or DistBP <= 0) Then
            MessageBox.Show("Inserire delle distanze maggiori di zero", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Height differences are not range-checked, so zero or negative values pass.
        DislivAP = Val(TxtDislA.Text.Replace(",", "."))
        DislivBP = Val(TxtDislB.Text.Replace(",", "."))

        Return True
    End Function

    Private Sub MostraTastiera()
        ' Errors from ending or starting the keyboard process become a warning box instead of
        ' propagating to the click handler.
        Try
            killOnScreenKeyboard()
            ' The Using block releases only the Process object, and the started keyboard keeps
            ' running.
            Using tastiera As Process = Process.Start("TabTip.exe")
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    Private Sub killOnScreenKeyboard()
        Dim tabTips As Process() = Process.GetProcessesByName("TabTip")
        ' Only the first matching process is ended, but every returned Process object is disposed.
        If tabTips.Count > 0 Then tabTips.First.Kill()
        For Each p As Process In tabTips : p.Dispose() : Next
    End Sub

    ''' <summary>
    ''' Runs on every reshow, so labels pick up names set while the form was closed.
    ''' </summary>
    Private Sub frm_MisInt_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If NomeA <> "" Then
            LblPtoA.Text = NomeA
        Else
            LblPtoA.Text = "Seleziona / Misura punto A ..."
        End If
        If NomeB <> "" Then
            LblPtoB.Text = NomeB
        Else
            LblPtoB.Text = "Seleziona / Misura punto B ..."
        End If
    End Sub

    Private Sub frm_MisInt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If TabletMode Then Me.Top = 0
        ' dx and dy are the border and title-bar sizes, so the client area ends 6 pixels past
        ' BtnCalc: with BtnCalc at left 200, width 100 and dx 16, the width becomes 322.
        Dim dx As Int16 = Me.Width - Me.ClientRectangle.Width
        Dim dy As Int16 = Me.Height - Me.ClientRectangle.Height
        Me.Width = BtnCalc.Left + BtnCalc.Width + dx + 6
        Me.Height = BtnCalc.Top + BtnCalc.Height + dy + 6
    End Sub

    Private Sub BtnMisA_Click(sender As Object, e As EventArgs) Handles BtnMisA.Click
        modo = 2
        ' Closing a modal dialog does not dispose it, so the caller can read the properties and show
        ' the form again.
        Me.Close()
    End Sub

    Private Sub BtnMisB_Click(sender As Object, e As EventArgs) Handles BtnMisB.Click
        modo = 4
        Me.Close()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        ' Cancel leaves every other property as it was.
        modo = 0
        Me.Close()
    End Sub

    Private Sub BtnSelA_Click(sender As Object, e As EventArgs) Handles BtnSelA.Click
        modo = 1
        Me.Close()
    End Sub

    Private Sub BtnSelB_Click(sender As Object, e As EventArgs) Handles BtnSelB.Click
        modo = 3
        Me.Close()
    End Sub

    Private Sub TxtDistA_Click(sender As Object, e As EventArgs) Handles TxtDistA.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtDislA_Click(sender As Object, e As EventArgs) Handles TxtDislA.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtDistB_Click(sender As Object, e As EventArgs) Handles TxtDistB.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtDislB_Click(sender As Object, e As EventArgs) Handles TxtDislB.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub BtnCalc_Click(sender As Object, e As EventArgs) Handles BtnCalc.Click
        ' On invalid input a warning is shown and the form stays open with modo unchanged.
        If CalcoloPossibile() Then
            modo = 5
            Me.Close()
        End If
    End Sub
End Class
