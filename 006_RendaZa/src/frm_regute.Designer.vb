<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_regute
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_regute))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtCognome = New System.Windows.Forms.TextBox()
        Me.TxtNome = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtIndirizzo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtCitta = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtCAP = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtTelefono = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnRegistra = New System.Windows.Forms.Button()
        Me.TxtEmailRip = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ListProv = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxtSoc = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(443, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Compila i campi e premi il pulsante ""Registra"", è necessario che il PC sia connes" & _
    "so a Internet"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Cognome ="
        '
        'TxtCognome
        '
        Me.TxtCognome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCognome.Location = New System.Drawing.Point(112, 66)
        Me.TxtCognome.MaxLength = 100
        Me.TxtCognome.Name = "TxtCognome"
        Me.TxtCognome.Size = New System.Drawing.Size(210, 20)
        Me.TxtCognome.TabIndex = 2
        '
        'TxtNome
        '
        Me.TxtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtNome.Location = New System.Drawing.Point(384, 66)
        Me.TxtNome.MaxLength = 50
        Me.TxtNome.Name = "TxtNome"
        Me.TxtNome.Size = New System.Drawing.Size(200, 20)
        Me.TxtNome.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(328, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Nome ="
        '
        'TxtIndirizzo
        '
        Me.TxtIndirizzo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtIndirizzo.Location = New System.Drawing.Point(112, 118)
        Me.TxtIndirizzo.MaxLength = 300
        Me.TxtIndirizzo.Name = "TxtIndirizzo"
        Me.TxtIndirizzo.Size = New System.Drawing.Size(472, 20)
        Me.TxtIndirizzo.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 121)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Indirizzo ="
        '
        'TxtCitta
        '
        Me.TxtCitta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCitta.Location = New System.Drawing.Point(112, 144)
        Me.TxtCitta.MaxLength = 50
        Me.TxtCitta.Name = "TxtCitta"
        Me.TxtCitta.Size = New System.Drawing.Size(243, 20)
        Me.TxtCitta.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 147)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Città ="
        '
        'TxtCAP
        '
        Me.TxtCAP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCAP.Location = New System.Drawing.Point(404, 144)
        Me.TxtCAP.MaxLength = 6
        Me.TxtCAP.Name = "TxtCAP"
        Me.TxtCAP.Size = New System.Drawing.Size(50, 20)
        Me.TxtCAP.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(363, 147)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "CAP ="
        '
        'TxtEmail
        '
        Me.TxtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtEmail.Location = New System.Drawing.Point(112, 170)
        Me.TxtEmail.MaxLength = 100
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(243, 20)
        Me.TxtEmail.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 173)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(44, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "E-mail ="
        '
        'TxtTelefono
        '
        Me.TxtTelefono.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtTelefono.Location = New System.Drawing.Point(425, 171)
        Me.TxtTelefono.MaxLength = 20
        Me.TxtTelefono.Name = "TxtTelefono"
        Me.TxtTelefono.Size = New System.Drawing.Size(159, 20)
        Me.TxtTelefono.TabIndex = 14
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(361, 173)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Telefono ="
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 45)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(149, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "( tutti i campi sono obbligatori )"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label10.Location = New System.Drawing.Point(0, 3)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(595, 15)
        Me.Label10.TabIndex = 33
        Me.Label10.Text = " Registrazione utente per l'utilizzo della versione dimostrativa del programma"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Red
        Me.Label11.Location = New System.Drawing.Point(109, 219)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(252, 13)
        Me.Label11.TabIndex = 34
        Me.Label11.Text = "( sarà inviata una e-mail con il codice di attivazione )"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(348, 335)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(115, 40)
        Me.BtnAnnulla.TabIndex = 16
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnRegistra
        '
        Me.BtnRegistra.Image = CType(resources.GetObject("BtnRegistra.Image"), System.Drawing.Image)
        Me.BtnRegistra.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRegistra.Location = New System.Drawing.Point(469, 335)
        Me.BtnRegistra.Name = "BtnRegistra"
        Me.BtnRegistra.Size = New System.Drawing.Size(115, 40)
        Me.BtnRegistra.TabIndex = 15
        Me.BtnRegistra.Text = "&Registra"
        Me.BtnRegistra.UseVisualStyleBackColor = True
        '
        'TxtEmailRip
        '
        Me.TxtEmailRip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtEmailRip.Location = New System.Drawing.Point(112, 196)
        Me.TxtEmailRip.MaxLength = 100
        Me.TxtEmailRip.Name = "TxtEmailRip"
        Me.TxtEmailRip.Size = New System.Drawing.Size(243, 20)
        Me.TxtEmailRip.TabIndex = 36
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(14, 199)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 13)
        Me.Label12.TabIndex = 35
        Me.Label12.Text = "Ripeti E-mail ="
        '
        'ListProv
        '
        Me.ListProv.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListProv.FormattingEnabled = True
        Me.ListProv.Location = New System.Drawing.Point(524, 143)
        Me.ListProv.Name = "ListProv"
        Me.ListProv.Size = New System.Drawing.Size(60, 21)
        Me.ListProv.TabIndex = 61
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(461, 147)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 13)
        Me.Label13.TabIndex = 60
        Me.Label13.Text = "Provincia ="
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(14, 95)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(85, 13)
        Me.Label14.TabIndex = 63
        Me.Label14.Text = "Ditta / Società ="
        '
        'TxtSoc
        '
        Me.TxtSoc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtSoc.Location = New System.Drawing.Point(112, 92)
        Me.TxtSoc.MaxLength = 300
        Me.TxtSoc.Name = "TxtSoc"
        Me.TxtSoc.Size = New System.Drawing.Size(472, 20)
        Me.TxtSoc.TabIndex = 62
        '
        'frm_regute
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(593, 384)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TxtSoc)
        Me.Controls.Add(Me.ListProv)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TxtEmailRip)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnRegistra)
        Me.Controls.Add(Me.TxtTelefono)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtEmail)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtCAP)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtCitta)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtIndirizzo)
        Me.Controls.Add(Me.TxtNome)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtCognome)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_regute"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drasanex - Registrazione utente"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtCognome As System.Windows.Forms.TextBox
    Friend WithEvents TxtNome As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtIndirizzo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtCitta As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtCAP As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtTelefono As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnRegistra As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TxtEmailRip As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ListProv As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TxtSoc As System.Windows.Forms.TextBox
End Class
