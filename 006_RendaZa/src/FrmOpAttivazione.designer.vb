<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOpAttivazione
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOpAttivazione))
        Me.Label17 = New System.Windows.Forms.Label()
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnCont = New System.Windows.Forms.Button()
        Me.OpUSB = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OpTLI = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpREG = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(6, 6)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(644, 18)
        Me.Label17.TabIndex = 96
        Me.Label17.Text = " Selezione la modalità di attivazione e premi 'Continua'"
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(404, 275)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 98
        Me.btn_annulla.Text = "&Annulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnCont
        '
        Me.BtnCont.Image = CType(resources.GetObject("BtnCont.Image"), System.Drawing.Image)
        Me.BtnCont.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCont.Location = New System.Drawing.Point(530, 275)
        Me.BtnCont.Name = "BtnCont"
        Me.BtnCont.Size = New System.Drawing.Size(120, 40)
        Me.BtnCont.TabIndex = 97
        Me.BtnCont.Text = "&Continua"
        Me.BtnCont.UseVisualStyleBackColor = True
        '
        'OpUSB
        '
        Me.OpUSB.AutoSize = True
        Me.OpUSB.Checked = True
        Me.OpUSB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpUSB.Location = New System.Drawing.Point(83, 53)
        Me.OpUSB.Name = "OpUSB"
        Me.OpUSB.Size = New System.Drawing.Size(302, 20)
        Me.OpUSB.TabIndex = 99
        Me.OpUSB.TabStop = True
        Me.OpUSB.Text = "Attivazione tramite chiavetta di protezione USB"
        Me.OpUSB.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(101, 75)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(345, 13)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "( La chiavetta USB deve essere inserita nel PC con il led rosso acceso )"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(101, 148)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(327, 13)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "( Si deve disporre del file di licenza .tli associato a questo computer )"
        '
        'OpTLI
        '
        Me.OpTLI.AutoSize = True
        Me.OpTLI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpTLI.Location = New System.Drawing.Point(83, 126)
        Me.OpTLI.Name = "OpTLI"
        Me.OpTLI.Size = New System.Drawing.Size(401, 20)
        Me.OpTLI.TabIndex = 101
        Me.OpTLI.Text = "Attivazione tramite file di licenza .tli associato al computer in uso"
        Me.OpTLI.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(101, 221)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(522, 13)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "( Se si tratta del primo avvio e non si dispone della chiave USB è necessario ric" & _
    "hiedere una chiave software  )"
        '
        'OpREG
        '
        Me.OpREG.AutoSize = True
        Me.OpREG.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpREG.Location = New System.Drawing.Point(83, 199)
        Me.OpREG.Name = "OpREG"
        Me.OpREG.Size = New System.Drawing.Size(335, 20)
        Me.OpREG.TabIndex = 103
        Me.OpREG.Text = "Richiesta chiave di attivazione per il computer in uso"
        Me.OpREG.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Image = CType(resources.GetObject("Label4.Image"), System.Drawing.Image)
        Me.Label4.Location = New System.Drawing.Point(9, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 64)
        Me.Label4.TabIndex = 105
        '
        'Label5
        '
        Me.Label5.Image = CType(resources.GetObject("Label5.Image"), System.Drawing.Image)
        Me.Label5.Location = New System.Drawing.Point(9, 102)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 64)
        Me.Label5.TabIndex = 106
        '
        'Label6
        '
        Me.Label6.Image = CType(resources.GetObject("Label6.Image"), System.Drawing.Image)
        Me.Label6.Location = New System.Drawing.Point(9, 176)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 64)
        Me.Label6.TabIndex = 107
        '
        'FrmOpAttivazione
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(657, 323)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.OpREG)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OpTLI)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OpUSB)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.BtnCont)
        Me.Controls.Add(Me.Label17)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmOpAttivazione"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Attivazione programma"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents BtnCont As System.Windows.Forms.Button
    Friend WithEvents OpUSB As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OpTLI As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpREG As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
