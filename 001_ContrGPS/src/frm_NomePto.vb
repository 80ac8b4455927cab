' Dialog that asks for a point name, description and code, then hands them back through its
' properties. Before showing it, the caller sets NomePto, FileCode and TabletMode. After it
' closes, the caller reads NomePto, DescrPto, CodePto and SiImg. The description and code lists
' are filled from FileCode, and the last confirmed values are kept in My.Settings as the next
' defaults. In tablet mode, clicking an input field restarts the on-screen keyboard.
Imports System.IO.File

Public Class frm_NomePto
    'Proprieta
    Public Property NomePto As String
    Public Property FileCode As String
    Public Property DescrPto As String
    Public Property CodePto As String
    Public Property SiImg As Boolean
    Public Property TabletMode As Boolean

    'Componenti per procedura
    Dim StrEstr() As String
    ''' <summary>
    ''' Set on the first activation and cleared when the form is hidden, so the fields are refilled
    ''' once per showing rather than each time the form regains focus.
    ''' </summary>
    Dim Inizializzato As Boolean

    Private Sub frm_NomePto_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If Inizializzato Then Return
        Inizializzato = True
        TxtNomePto.Text = NomePto
        ListDescriz.Text = My.Settings.LastDescr
        ListCode.Text = My.Settings.LastCode
    End Sub

    Private Sub frm_NomePto_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Inizializzato = False
    End Sub

    Private Sub frm_NomePto_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If (TabletMode) Then Top = 0
        CaricaListeCodici()
        'Ridimensionamento finestra
        Dim BordoL As Int16, BordoH As Int16
        ' The border sizes are the outer size minus the client size. The form is then sized so
        ' BtnConf ends 6 pixels inside the client area's right and bottom edges.
        BordoL = CShort(Width - ClientRectangle.Width)
        BordoH = CShort(Height - ClientRectangle.Height)
        Width = BtnConf.Left + BtnConf.Width + BordoL + 6
        Height = BtnConf.Top + BtnConf.Height + BordoH + 6
    End Sub

    Private Sub BtnConf_Click(sender As Object, e As EventArgs) Handles BtnConf.Click

        If VerificaNomePunto() Then
            DescrPto = ListDescriz.Text
            CodePto = ListCode.Text
            SiImg = OpSchizzo.Checked
            ' Saved here so Activated offers these values first the next time the dialog opens.
            My.Settings.LastDescr = ListDescriz.Text
            My.Settings.LastCode = ListCode.Text
            ' Closing ends the dialog without disposing it, so the properties set above can still
            ' be read.
            Me.Close()
        End If
    End Sub

    Private Sub TxtNomePto_Click(sender As Object, e As EventArgs) Handles TxtNomePto.Click
        If (TabletMode) Then MostraTastiera()
    End Sub

    Private Sub ListDescriz_Click(sender As Object, e As EventArgs) Handles ListDescriz.Click
        If (TabletMode) Then MostraTastiera()
    End Sub

    Private Sub ListCode_Click(sender As Object, e As EventArgs) Handles ListCode.Click
        If (TabletMode) Then MostraTastiera()
    End Sub

    Private Function VerificaNomePunto() As Boolean
        Dim RetVal As Boolean

        ' Worked example: " pt a.1 " is trimmed and uppercased to "PT A.1", its space becomes "_"
        ' (length 6, within 30), and the dot becomes "_", giving "PT_A_1".
        NomePto = TxtNomePto.Text.Trim.ToUpper

        If NomePto = "" Then
            MessageBox.Show("Nome punto non valido. Cambiare nome!", "Atenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            RetVal = False
        Else
            NomePto = NomePto.Replace(" ", "_")
            If NomePto.Length > 30 Then
                MessageBox.Show("Nome del punto non valido. Lunghezza massima 30 caratteri", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                RetVal = False
            Else
                NomePto = NomePto.Replace(".", "_").Replace("|", "_")
                RetVal = True
            End If
        End If

        Return RetVal

    End Function

    Private Sub CaricaListeCodici()
        Dim Linea As String
        ' If the file is absent, the lists keep whatever items they already had.
        If Exists(FileCode) Then
            ListCode.Items.Clear()
            ListDescriz.Items.Clear()
            Using SR As New IO.StreamReader(FileCode, System.Text.Encoding.Default)

                While Not SR.EndOfStream
                    Linea = SR.ReadLine
                    ' Only lines with at least seven "|" fields are used. Field 0 goes to the code
                    ' list and field 1 to the description list, so the two lists stay aligned by
                    ' index.
                    If estrai("|", Linea) > 6 Then
                        'Carica la listdescriz
                        ListDescriz.Items.Add(StrEstr(1))
                        'carica listcode
                        ListCode.Items.Add(StrEstr(0))
                    End If
                End While
                SR.Close()
            End Using

        End If
    End Sub

    Private Function estrai(cr As String, StriTot As String) As Int16
        ' estrazione delle stringe
        Dim carsep(0) As String
        carsep(0) = cr
        ' The fields are stored in the form-level StrEstr, which the caller reads right after this
        ' returns. An empty line still yields one field.
        StrEstr = StriTot.Split(carsep, StringSplitOptions.None)
        Try
            estrai = CShort(StrEstr.GetUpperBound(0) + 1)
        Catch ex As Exception
            estrai = 0
        End Try
    End Function

#Region "Gestione tastiera"
    Private Sub MostraTastiera()
        Try
            ' Any running keyboard process is killed first so that starting it again brings the
            ' keyboard back into view. Only the first match is killed, but every match is
            ' disposed.
            killOnScreenKeyboard()
            Using tastiera As Process = Process.Start("TabTip.exe")
            End Using
        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub killOnScreenKeyboard()
        Dim tabTips As Process() = Process.GetProcessesByName("TabTip")
        If tabTips.Count > 0 Then tabTips.First.Kill()
        For Each p As Process In tabTips : p.Dispose() : Next

    End Sub
#End Region

End Class
