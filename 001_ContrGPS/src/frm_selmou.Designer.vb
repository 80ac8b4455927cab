<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_selmou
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_selmou))
        Me.LblServer = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ListMount = New System.Windows.Forms.ListView()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblServer
        '
        Me.LblServer.BackColor = System.Drawing.SystemColors.Info
        Me.LblServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblServer.Location = New System.Drawing.Point(6, 6)
        Me.LblServer.Name = "LblServer"
        Me.LblServer.Size = New System.Drawing.Size(596, 20)
        Me.LblServer.TabIndex = 93
        Me.LblServer.Text = "Serve Ntrip ="
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(6, 30)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(596, 18)
        Me.Label17.TabIndex = 94
        Me.Label17.Text = " Lista mountpoint del server"
        '
        'ListMount
        '
        Me.ListMount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListMount.Location = New System.Drawing.Point(6, 51)
        Me.ListMount.Name = "ListMount"
        Me.ListMount.Size = New System.Drawing.Size(596, 230)
        Me.ListMount.TabIndex = 95
        Me.ListMount.UseCompatibleStateImageBehavior = False
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(316, 287)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(140, 50)
        Me.BtnAnnulla.TabIndex = 97
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnOk
        '
        Me.BtnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOk.Image = CType(resources.GetObject("BtnOk.Image"), System.Drawing.Image)
        Me.BtnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnOk.Location = New System.Drawing.Point(462, 287)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(140, 50)
        Me.BtnOk.TabIndex = 96
        Me.BtnOk.Text = "&Seleziona"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'frm_selmou
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(608, 343)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.ListMount)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.LblServer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_selmou"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seleziona mountpoint"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblServer As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents ListMount As ListView
    Friend WithEvents BtnAnnulla As Button
    Friend WithEvents BtnOk As Button
End Class
