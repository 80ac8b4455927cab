''' <summary>
''' A configuration dialog that reports how it was closed: the cancel button sets AnnullaCfg to True
''' and the confirm button sets it to False, then each closes the form, so the caller reads
''' AnnullaCfg afterwards. Closing by any other means leaves AnnullaCfg at its previous value. When
''' TabletMode is set before showing, the form pins itself to the screen top and clicking either
''' text box opens the Windows on-screen keyboard.
''' </summary>
Public Class frm_config
    Private _TabletMode As Boolean
    Private _AnnullaCfg As Boolean

    Public Property TabletMode() As Boolean
        Get
            Return _TabletMode
        End Get
        Set(ByVal value As Boolean)
            _TabletMode = value
        End Set
    End Property

    Public Property AnnullaCfg() As Boolean
        Get
            Return _AnnullaCfg
        End Get
        Set(ByVal value As Boolean)
            _AnnullaCfg = value
        End Set
    End Property

    Private Sub frm_config_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If TabletMode Then
            Me.Top = 0
        End If
        Dim spessoreBordi As Short, spessoreBordiVert As Short

        ' Border thickness is the outer size minus the client size; for example, a 300-wide form
        ' with a 284-wide client area gives 16.
        spessoreBordi = CShort(Me.Width - Me.ClientRectangle.Width)
        spessoreBordiVert = CShort(Me.Height - Me.ClientRectangle.Height)
        ' Width and Height include the borders, so these are added back to leave the client area
        ' ending 6 pixels past BtnConf's right and bottom edges.
        Me.Width = BtnConf.Left + BtnConf.Width + spessoreBordi + 6
        Me.Height = BtnConf.Top + BtnConf.Height + spessoreBordiVert + 6
    End Sub

    Private Sub MostraTastiera()
        Try
            Dim oskProcess As System.Diagnostics.Process

            oskProcess = _
              System.Diagnostics.Process.Start("C:\Windows\System32\osk.exe")
            ' Process.Start can return Nothing when no new process starts. Disposing frees only
            ' this process handle, so the keyboard keeps running.
            If oskProcess IsNot Nothing Then oskProcess.Dispose()
        Catch eT As Exception
            ' A launch failure is reported as a warning and not rethrown, so the click handler
            ' carries on.
            MessageBox.Show("Errore imprevisto nella tastiera " & eT.Message, _
                              "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub TxtHPrisma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtHPrisma.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub TxtHstaz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtHstaz.Click
        If TabletMode Then MostraTastiera()
    End Sub

    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        AnnullaCfg = True
        Me.Close()
    End Sub

    Private Sub BtnConf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConf.Click
        AnnullaCfg = False
        Me.Close()
    End Sub

End Class
