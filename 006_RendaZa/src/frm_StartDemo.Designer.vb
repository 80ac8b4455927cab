<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_StartDemo
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblLink1 = New System.Windows.Forms.Label()
        Me.LblLink2 = New System.Windows.Forms.Label()
        Me.LblLink3 = New System.Windows.Forms.Label()
        Me.LblExit = New System.Windows.Forms.Label()
        Me.LblModuli = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LblLink1
        '
        Me.LblLink1.BackColor = System.Drawing.Color.Transparent
        Me.LblLink1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblLink1.Location = New System.Drawing.Point(16, 118)
        Me.LblLink1.Name = "LblLink1"
        Me.LblLink1.Size = New System.Drawing.Size(557, 69)
        Me.LblLink1.TabIndex = 0
        '
        'LblLink2
        '
        Me.LblLink2.BackColor = System.Drawing.Color.Transparent
        Me.LblLink2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblLink2.Location = New System.Drawing.Point(16, 233)
        Me.LblLink2.Name = "LblLink2"
        Me.LblLink2.Size = New System.Drawing.Size(533, 71)
        Me.LblLink2.TabIndex = 1
        '
        'LblLink3
        '
        Me.LblLink3.BackColor = System.Drawing.Color.Transparent
        Me.LblLink3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblLink3.Location = New System.Drawing.Point(36, 365)
        Me.LblLink3.Name = "LblLink3"
        Me.LblLink3.Size = New System.Drawing.Size(496, 72)
        Me.LblLink3.TabIndex = 2
        '
        'LblExit
        '
        Me.LblExit.BackColor = System.Drawing.Color.Transparent
        Me.LblExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LblExit.Location = New System.Drawing.Point(542, 6)
        Me.LblExit.Name = "LblExit"
        Me.LblExit.Size = New System.Drawing.Size(55, 55)
        Me.LblExit.TabIndex = 3
        '
        'LblModuli
        '
        Me.LblModuli.AutoSize = True
        Me.LblModuli.BackColor = System.Drawing.Color.Transparent
        Me.LblModuli.Location = New System.Drawing.Point(404, 71)
        Me.LblModuli.Name = "LblModuli"
        Me.LblModuli.Size = New System.Drawing.Size(193, 13)
        Me.LblModuli.TabIndex = 4
        Me.LblModuli.Text = "( Moduli abilitati: T M D P E A N R C S )"
        '
        'frm_StartDemo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(600, 480)
        Me.Controls.Add(Me.LblModuli)
        Me.Controls.Add(Me.LblExit)
        Me.Controls.Add(Me.LblLink3)
        Me.Controls.Add(Me.LblLink2)
        Me.Controls.Add(Me.LblLink1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frm_StartDemo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frm_StartDemo"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblLink1 As System.Windows.Forms.Label
    Friend WithEvents LblLink2 As System.Windows.Forms.Label
    Friend WithEvents LblLink3 As System.Windows.Forms.Label
    Friend WithEvents LblExit As System.Windows.Forms.Label
    Friend WithEvents LblModuli As System.Windows.Forms.Label
End Class
