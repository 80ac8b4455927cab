<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormBloccoRel
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LblTitolo = New System.Windows.Forms.Label()
        Me.TxtTitolo = New System.Windows.Forms.TextBox()
        Me.LblContenuto = New System.Windows.Forms.Label()
        Me.TxtContBloccoRel = New System.Windows.Forms.TextBox()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblTitolo
        '
        Me.LblTitolo.Location = New System.Drawing.Point(12, 12)
        Me.LblTitolo.Name = "LblTitolo"
        Me.LblTitolo.Size = New System.Drawing.Size(200, 18)
        Me.LblTitolo.Text = "Titolo del blocco"
        '
        'TxtTitolo
        '
        Me.TxtTitolo.Location = New System.Drawing.Point(12, 32)
        Me.TxtTitolo.Name = "TxtTitolo"
        Me.TxtTitolo.Size = New System.Drawing.Size(460, 20)
        Me.TxtTitolo.TabIndex = 0
        '
        'LblContenuto
        '
        Me.LblContenuto.Location = New System.Drawing.Point(12, 62)
        Me.LblContenuto.Name = "LblContenuto"
        Me.LblContenuto.Size = New System.Drawing.Size(200, 18)
        Me.LblContenuto.Text = "Testo del blocco"
        '
        'TxtContBloccoRel
        '
        Me.TxtContBloccoRel.Location = New System.Drawing.Point(12, 82)
        Me.TxtContBloccoRel.Multiline = True
        Me.TxtContBloccoRel.Name = "TxtContBloccoRel"
        Me.TxtContBloccoRel.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtContBloccoRel.Size = New System.Drawing.Size(460, 200)
        Me.TxtContBloccoRel.TabIndex = 1
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(316, 292)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(75, 26)
        Me.BtnOk.TabIndex = 2
        Me.BtnOk.Text = "OK"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Location = New System.Drawing.Point(397, 292)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(75, 26)
        Me.BtnAnnulla.TabIndex = 3
        Me.BtnAnnulla.Text = "Annulla"
        '
        'FormBloccoRel
        '
        Me.ClientSize = New System.Drawing.Size(484, 330)
        Me.Controls.Add(Me.LblTitolo)
        Me.Controls.Add(Me.TxtTitolo)
        Me.Controls.Add(Me.LblContenuto)
        Me.Controls.Add(Me.TxtContBloccoRel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBloccoRel"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Blocco relazione"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LblTitolo As System.Windows.Forms.Label
    Friend WithEvents TxtTitolo As System.Windows.Forms.TextBox
    Friend WithEvents LblContenuto As System.Windows.Forms.Label
    Friend WithEvents TxtContBloccoRel As System.Windows.Forms.TextBox
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
End Class
