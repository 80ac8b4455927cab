<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmActiveDrasanex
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmActiveDrasanex))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OpWWW = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OpUSB = New System.Windows.Forms.RadioButton()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lbl_obsato = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnCont = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(107, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(235, 13)
        Me.Label2.TabIndex = 123
        Me.Label2.Text = "( Il computer deve essere connesso ad Internet )"
        '
        'OpWWW
        '
        Me.OpWWW.AutoSize = True
        Me.OpWWW.Checked = True
        Me.OpWWW.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpWWW.Location = New System.Drawing.Point(89, 69)
        Me.OpWWW.Name = "OpWWW"
        Me.OpWWW.Size = New System.Drawing.Size(342, 20)
        Me.OpWWW.TabIndex = 122
        Me.OpWWW.TabStop = True
        Me.OpWWW.Text = "Attivazione via Internet tramite codice di licenza fornito"
        Me.OpWWW.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(107, 178)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(345, 13)
        Me.Label1.TabIndex = 120
        Me.Label1.Text = "( La chiavetta USB deve essere inserita nel PC con il led rosso acceso )"
        '
        'OpUSB
        '
        Me.OpUSB.AutoSize = True
        Me.OpUSB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpUSB.Location = New System.Drawing.Point(89, 156)
        Me.OpUSB.Name = "OpUSB"
        Me.OpUSB.Size = New System.Drawing.Size(301, 20)
        Me.OpUSB.TabIndex = 119
        Me.OpUSB.Text = "Attivazione tramite chiavetta di protezione USB"
        Me.OpUSB.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(12, 9)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(660, 18)
        Me.Label17.TabIndex = 116
        Me.Label17.Text = " Selezione la modalità di attivazione e premi 'Continua'"
        '
        'lbl_obsato
        '
        Me.lbl_obsato.Image = CType(resources.GetObject("lbl_obsato.Image"), System.Drawing.Image)
        Me.lbl_obsato.Location = New System.Drawing.Point(415, 104)
        Me.lbl_obsato.Name = "lbl_obsato"
        Me.lbl_obsato.Size = New System.Drawing.Size(256, 55)
        Me.lbl_obsato.TabIndex = 125
        '
        'Label5
        '
        Me.Label5.Image = CType(resources.GetObject("Label5.Image"), System.Drawing.Image)
        Me.Label5.Location = New System.Drawing.Point(15, 45)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 64)
        Me.Label5.TabIndex = 124
        '
        'Label4
        '
        Me.Label4.Image = CType(resources.GetObject("Label4.Image"), System.Drawing.Image)
        Me.Label4.Location = New System.Drawing.Point(15, 131)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 64)
        Me.Label4.TabIndex = 121
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(426, 241)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 118
        Me.btn_annulla.Text = "&Annulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnCont
        '
        Me.BtnCont.Image = CType(resources.GetObject("BtnCont.Image"), System.Drawing.Image)
        Me.BtnCont.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCont.Location = New System.Drawing.Point(552, 241)
        Me.BtnCont.Name = "BtnCont"
        Me.BtnCont.Size = New System.Drawing.Size(120, 40)
        Me.BtnCont.TabIndex = 117
        Me.BtnCont.Text = "&Continua"
        Me.BtnCont.UseVisualStyleBackColor = True
        '
        'FrmActiveDrasanex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(678, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_obsato)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OpWWW)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OpUSB)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.BtnCont)
        Me.Controls.Add(Me.Label17)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmActiveDrasanex"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Attivazione Drasanex"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_obsato As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OpWWW As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OpUSB As System.Windows.Forms.RadioButton
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents BtnCont As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
End Class
