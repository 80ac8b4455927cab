<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPointCab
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPointCab))
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnInvia = New System.Windows.Forms.Button()
        Me.OpSlam = New System.Windows.Forms.RadioButton()
        Me.OpTerrestre = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OpMobile = New System.Windows.Forms.RadioButton()
        Me.LabelImg1 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(196, 231)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 62
        Me.btn_annulla.Text = "C&hiudi"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnInvia
        '
        Me.BtnInvia.Image = CType(resources.GetObject("BtnInvia.Image"), System.Drawing.Image)
        Me.BtnInvia.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnInvia.Location = New System.Drawing.Point(93, 36)
        Me.BtnInvia.Name = "BtnInvia"
        Me.BtnInvia.Size = New System.Drawing.Size(110, 50)
        Me.BtnInvia.TabIndex = 63
        Me.BtnInvia.Text = "Invia"
        Me.BtnInvia.UseVisualStyleBackColor = True
        '
        'OpSlam
        '
        Me.OpSlam.AutoSize = True
        Me.OpSlam.Checked = True
        Me.OpSlam.Location = New System.Drawing.Point(12, 29)
        Me.OpSlam.Name = "OpSlam"
        Me.OpSlam.Size = New System.Drawing.Size(157, 17)
        Me.OpSlam.TabIndex = 64
        Me.OpSlam.TabStop = True
        Me.OpSlam.Text = "Nuvola da scansione SLAM"
        Me.OpSlam.UseVisualStyleBackColor = True
        '
        'OpTerrestre
        '
        Me.OpTerrestre.AutoSize = True
        Me.OpTerrestre.Location = New System.Drawing.Point(12, 52)
        Me.OpTerrestre.Name = "OpTerrestre"
        Me.OpTerrestre.Size = New System.Drawing.Size(166, 17)
        Me.OpTerrestre.TabIndex = 65
        Me.OpTerrestre.Text = "Nuvola da scansione terrestre"
        Me.OpTerrestre.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label10.Location = New System.Drawing.Point(9, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(307, 15)
        Me.Label10.TabIndex = 66
        Me.Label10.Text = "Selezionare la tipologia di nuvola"
        '
        'OpMobile
        '
        Me.OpMobile.AutoSize = True
        Me.OpMobile.Location = New System.Drawing.Point(12, 75)
        Me.OpMobile.Name = "OpMobile"
        Me.OpMobile.Size = New System.Drawing.Size(190, 17)
        Me.OpMobile.TabIndex = 67
        Me.OpMobile.Text = "Nuvola da scansione mobile/drone"
        Me.OpMobile.UseVisualStyleBackColor = True
        '
        'LabelImg1
        '
        Me.LabelImg1.BackColor = System.Drawing.Color.Transparent
        Me.LabelImg1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelImg1.Image = CType(resources.GetObject("LabelImg1.Image"), System.Drawing.Image)
        Me.LabelImg1.Location = New System.Drawing.Point(13, 11)
        Me.LabelImg1.Name = "LabelImg1"
        Me.LabelImg1.Size = New System.Drawing.Size(70, 100)
        Me.LabelImg1.TabIndex = 68
        Me.LabelImg1.Text = "OverMap"
        Me.LabelImg1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.Location = New System.Drawing.Point(211, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 110)
        Me.Label1.TabIndex = 69
        Me.Label1.Text = "PointCab"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.LabelImg1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.BtnInvia)
        Me.Panel1.Location = New System.Drawing.Point(6, 100)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(310, 125)
        Me.Panel1.TabIndex = 71
        '
        'FrmPointCab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(323, 278)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.OpMobile)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.OpTerrestre)
        Me.Controls.Add(Me.OpSlam)
        Me.Controls.Add(Me.btn_annulla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmPointCab"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Invia nuvola a PointCab"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents BtnInvia As System.Windows.Forms.Button
    Friend WithEvents OpSlam As System.Windows.Forms.RadioButton
    Friend WithEvents OpTerrestre As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents OpMobile As System.Windows.Forms.RadioButton
    Friend WithEvents LabelImg1 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As Panel
End Class
