<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_NomePto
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_NomePto))
        Me.TxtNomePto = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListDescriz = New System.Windows.Forms.ComboBox()
        Me.ListCode = New System.Windows.Forms.ComboBox()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.OpSchizzo = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'TxtNomePto
        '
        Me.TxtNomePto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNomePto.Location = New System.Drawing.Point(152, 6)
        Me.TxtNomePto.Name = "TxtNomePto"
        Me.TxtNomePto.Size = New System.Drawing.Size(300, 26)
        Me.TxtNomePto.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(134, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nome del punto ="
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Descrizione ="
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 20)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Codice ="
        '
        'ListDescriz
        '
        Me.ListDescriz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListDescriz.FormattingEnabled = True
        Me.ListDescriz.Location = New System.Drawing.Point(152, 38)
        Me.ListDescriz.Name = "ListDescriz"
        Me.ListDescriz.Size = New System.Drawing.Size(300, 28)
        Me.ListDescriz.TabIndex = 4
        '
        'ListCode
        '
        Me.ListCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListCode.FormattingEnabled = True
        Me.ListCode.Location = New System.Drawing.Point(152, 72)
        Me.ListCode.Name = "ListCode"
        Me.ListCode.Size = New System.Drawing.Size(300, 28)
        Me.ListCode.TabIndex = 5
        '
        'BtnConf
        '
        Me.BtnConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(458, 92)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(150, 50)
        Me.BtnConf.TabIndex = 97
        Me.BtnConf.Text = "&Conferma"
        Me.BtnConf.UseVisualStyleBackColor = True
        '
        'OpSchizzo
        '
        Me.OpSchizzo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpSchizzo.Image = CType(resources.GetObject("OpSchizzo.Image"), System.Drawing.Image)
        Me.OpSchizzo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OpSchizzo.Location = New System.Drawing.Point(152, 106)
        Me.OpSchizzo.Name = "OpSchizzo"
        Me.OpSchizzo.Size = New System.Drawing.Size(290, 36)
        Me.OpSchizzo.TabIndex = 98
        Me.OpSchizzo.Text = "Aggiungi immagine/schizzo"
        Me.OpSchizzo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.OpSchizzo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.OpSchizzo.UseVisualStyleBackColor = True
        '
        'frm_NomePto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(622, 156)
        Me.ControlBox = False
        Me.Controls.Add(Me.OpSchizzo)
        Me.Controls.Add(Me.BtnConf)
        Me.Controls.Add(Me.ListCode)
        Me.Controls.Add(Me.ListDescriz)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtNomePto)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MinimizeBox = False
        Me.Name = "frm_NomePto"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Inserimento nuovo punto misurato"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtNomePto As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ListDescriz As ComboBox
    Friend WithEvents ListCode As ComboBox
    Friend WithEvents BtnConf As Button
    Friend WithEvents OpSchizzo As CheckBox
End Class
