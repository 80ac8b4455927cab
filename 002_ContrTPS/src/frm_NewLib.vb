' Collects a station name, height, title and description for a new record, validates them and
' leaves the results in public fields for the caller to read after the form closes. On load it
' fills the description list from the file at FileCode and sizes itself around the create button.
' In tablet mode, clicking a text box starts the on-screen keyboard. Create closes the form only
' when validation passes, and cancel clears TitLib before closing.
Imports System.IO

Public Class frm_NewLib

    Private _TabletMode As Boolean
    Private _FileCode As String

    Public Property TabletMode As Boolean
        Get
            Return _TabletMode
        End Get
        Set(value As Boolean)
            _TabletMode = value
        End Set
    End Property
    Public Property FileCode As String
        Get
            Return _FileCode
        End Get
        Set(value As String)
            _FileCode = value
        End Set
    End Property

    Public NomeStaz As String
    Public TitLib As String
    Public DescrStaz As String
    Public H_Staz As Single

    ''' <summary>
    ''' Holds the fields of the last line split by estrai, which callers read straight after each
    ''' call.
    ''' </summary>
    Private StrEstr() As String

    Private Sub TxtNomeStaz_Click(sender As Object, e As EventArgs) Handles TxtNomeStaz.Click
        If TabletMode Then MostraTastiera()
    End Sub
    Private Sub TxtHstaz_Click(sender As Object, e As EventArgs) Handles TxtHstaz.Click
        If TabletMode Then MostraTastiera()
    End Sub
    Private Sub TxtTitLib_Click(sender As Object, e As EventArgs) Handles TxtTitLib.Click
        If TabletMode Then MostraTastiera()
    End Sub


    Private Sub BtnCrea_Click(sender As Object, e As EventArgs) Handles BtnCrea.Click
        If ConfermaLibretto() Then Me.Close()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        AnnullaLIbretto()
    End Sub

    Private Sub frm_NewLib_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim BorderX, BorderY As Int16

        If TabletMode Then Me.Top = 0
        CaricaListeCodici()

        ' Border sizes are the outer size minus the client area, so the create button ends 6
        ' pixels inside the client edge: Left 300, Width 80 and BorderX 16 give Width 402.
        BorderX = Width - ClientRectangle.Width
        BorderY = Height - ClientRectangle.Height
        Width = BtnCrea.Left + BtnCrea.Width + BorderX + 6
        Height = BtnCrea.Top + BtnCrea.Height + BorderY + 6
    End Sub

    Private Sub AnnullaLIbretto()
        TitLib = ""
        Me.Close()
    End Sub
    Private Function ConfermaLibretto() As Boolean
        NomeStaz = TxtNomeStaz.Text
        ' The name is passed ByRef, so on success NomeStaz holds the cleaned name with underscores
        ' in place of the replaced characters.
        If Not (VerificaNomePunto(NomeStaz)) Then Return False
        TitLib = TxtTitLib.Text
        ' The reserved title is compared without regard to case, after the title is cut to 50
        ' characters.
        If TitLib.Length > 50 Then TitLib = TitLib.Substring(0, 50)
        If TitLib.ToLower = "proposta aggiornamento" Then
            MessageBox.Show("Titolo riservato per proposta di aggiornamento. Impossibile creare il libretto",
                            "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        DescrStaz = ListDescriz.Text.Trim
        If DescrStaz = "" Then DescrStaz = "Stazione"
        ' Replacing the comma lets Val accept a decimal comma, so "1,55" becomes 1.55. Val stops
        ' at the first non-numeric character, and text with no leading number gives 0.
        H_Staz = Val(TxtHstaz.Text.Replace(",", "."))
        Return True
    End Function

    Private Sub CaricaListeCodici()
        Dim StriRd As String

        ' If the file is missing, the list keeps whatever items it already has.
        If Not File.Exists(FileCode) Then Exit Sub
        ListDescriz.Items.Clear()
        Using FileC As StreamReader = New StreamReader(FileCode, System.Text.Encoding.Default)
            While Not FileC.EndOfStream
                StriRd = FileC.ReadLine
                ' Only lines with more than six pipe-separated fields add an entry, and the entry
                ' is their second field: "A|B|C|D|E|F|G" adds "B".
                If estrai("|", StriRd) > 6 Then ListDescriz.Items.Add(StrEstr(1))
            End While
            FileC.Close()
        End Using
    End Sub
    Private Function estrai(cr As String, StriTot As String) As Short
        Dim separazione As String() = New String(0) {cr}
        StrEstr = StriTot.Split(separazione, StringSplitOptions.None)
        Try
            Return StrEstr.GetUpperBound(0) + 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub MostraTastiera()
        Try
            System.Diagnostics.Process.Start("C:\Windows\System32\osk.exe")?.Dispose()
        Catch ex As Exception
            MessageBox.Show("Errore imprevisto nella tastiera " & ex.Message, "Attenzione",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    Private Function VerificaNomePunto(ByRef NomePto As String) As Boolean

        If NomePto = "" Then
            MessageBox.Show("Nome punto/stazione non valido. Cambiare nome!", "Atenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        NomePto = NomePto.Replace(" ", "_")
        ' The limit applies after spaces become underscores, and the later replacements keep the
        ' length unchanged.
        If NomePto.Length > 30 Then
            MessageBox.Show("Nome del punto non valido. Lunghezza massima 30 caratteri",
                "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        NomePto = NomePto.Replace(".", "_").Replace("|", "_")
        Return True
    End Function

End Class
