<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSelBase
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelBase))
        Me.BtnModif = New System.Windows.Forms.Button()
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.OpPuntiLatLon = New System.Windows.Forms.RadioButton()
        Me.OpSelBase = New System.Windows.Forms.RadioButton()
        Me.ListPuntiLL1 = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'BtnModif
        '
        Me.BtnModif.Image = CType(resources.GetObject("BtnModif.Image"), System.Drawing.Image)
        Me.BtnModif.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnModif.Location = New System.Drawing.Point(324, 134)
        Me.BtnModif.Name = "BtnModif"
        Me.BtnModif.Size = New System.Drawing.Size(120, 40)
        Me.BtnModif.TabIndex = 83
        Me.BtnModif.Text = "&Conferma"
        Me.BtnModif.UseVisualStyleBackColor = True
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 10)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(693, 15)
        Me.lbl_istruz.TabIndex = 82
        Me.lbl_istruz.Text = "Seleziona la base GNSS a cui collegare i punti oppure ¤ conservali tutti in coord" &
    "inate geografiche Lat. Lon."
        '
        'OpPuntiLatLon
        '
        Me.OpPuntiLatLon.AutoSize = True
        Me.OpPuntiLatLon.Checked = True
        Me.OpPuntiLatLon.Location = New System.Drawing.Point(12, 68)
        Me.OpPuntiLatLon.Name = "OpPuntiLatLon"
        Me.OpPuntiLatLon.Size = New System.Drawing.Size(387, 17)
        Me.OpPuntiLatLon.TabIndex = 85
        Me.OpPuntiLatLon.TabStop = True
        Me.OpPuntiLatLon.Text = "Importa i punti direttamente in coordinate geografiche (Lat. Long. e quota ell.)"
        Me.OpPuntiLatLon.UseVisualStyleBackColor = True
        '
        'OpSelBase
        '
        Me.OpSelBase.AutoSize = True
        Me.OpSelBase.Location = New System.Drawing.Point(12, 100)
        Me.OpSelBase.Name = "OpSelBase"
        Me.OpSelBase.Size = New System.Drawing.Size(220, 17)
        Me.OpSelBase.TabIndex = 86
        Me.OpSelBase.Text = "Collega tutti i punti a questa base GNSS :"
        Me.OpSelBase.UseVisualStyleBackColor = True
        '
        'ListPuntiLL1
        '
        Me.ListPuntiLL1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListPuntiLL1.FormattingEnabled = True
        Me.ListPuntiLL1.Location = New System.Drawing.Point(234, 98)
        Me.ListPuntiLL1.Name = "ListPuntiLL1"
        Me.ListPuntiLL1.Size = New System.Drawing.Size(210, 21)
        Me.ListPuntiLL1.TabIndex = 87
        '
        'FrmSelBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(452, 185)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListPuntiLL1)
        Me.Controls.Add(Me.OpSelBase)
        Me.Controls.Add(Me.OpPuntiLatLon)
        Me.Controls.Add(Me.BtnModif)
        Me.Controls.Add(Me.lbl_istruz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmSelBase"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Seleziona base GNSS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnModif As Button
    Friend WithEvents lbl_istruz As Label
    Friend WithEvents OpPuntiLatLon As RadioButton
    Friend WithEvents OpSelBase As RadioButton
    Friend WithEvents ListPuntiLL1 As ComboBox
End Class
