<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRegCube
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRegCube))
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.TxtTelefono = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtIndirizzo1 = New System.Windows.Forms.TextBox()
        Me.TxtNome = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtCognome = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtSocieta = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtCode = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnRegistra = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ListProv = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtIndirizzo2 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxtCountry = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lbl_istruz
        '
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 17)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(538, 35)
        Me.lbl_istruz.TabIndex = 39
        Me.lbl_istruz.Text = "Inserire tutti i dati di registrazione, compreso il codice di attivazione e poi pr" & _
    "emere il pulsante ""Attiva"" ( Il PC deve essere connesso a Internet )"
        '
        'TxtTelefono
        '
        Me.TxtTelefono.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtTelefono.Location = New System.Drawing.Point(466, 171)
        Me.TxtTelefono.MaxLength = 20
        Me.TxtTelefono.Name = "TxtTelefono"
        Me.TxtTelefono.Size = New System.Drawing.Size(139, 20)
        Me.TxtTelefono.TabIndex = 53
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(387, 174)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 52
        Me.Label8.Text = "Telefono ="
        '
        'TxtEmail
        '
        Me.TxtEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtEmail.Location = New System.Drawing.Point(131, 171)
        Me.TxtEmail.MaxLength = 100
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(250, 20)
        Me.TxtEmail.TabIndex = 51
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 174)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(44, 13)
        Me.Label7.TabIndex = 50
        Me.Label7.Text = "E-mail ="
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 45
        Me.Label4.Text = "Città / Comune ="
        '
        'TxtIndirizzo1
        '
        Me.TxtIndirizzo1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtIndirizzo1.Location = New System.Drawing.Point(131, 145)
        Me.TxtIndirizzo1.MaxLength = 300
        Me.TxtIndirizzo1.Name = "TxtIndirizzo1"
        Me.TxtIndirizzo1.Size = New System.Drawing.Size(250, 20)
        Me.TxtIndirizzo1.TabIndex = 44
        '
        'TxtNome
        '
        Me.TxtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtNome.Location = New System.Drawing.Point(405, 67)
        Me.TxtNome.MaxLength = 50
        Me.TxtNome.Name = "TxtNome"
        Me.TxtNome.Size = New System.Drawing.Size(200, 20)
        Me.TxtNome.TabIndex = 43
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(337, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "Nome ="
        '
        'TxtCognome
        '
        Me.TxtCognome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCognome.Location = New System.Drawing.Point(131, 67)
        Me.TxtCognome.MaxLength = 100
        Me.TxtCognome.Name = "TxtCognome"
        Me.TxtCognome.Size = New System.Drawing.Size(200, 20)
        Me.TxtCognome.TabIndex = 41
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Cognome ="
        '
        'TxtSocieta
        '
        Me.TxtSocieta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtSocieta.Location = New System.Drawing.Point(131, 93)
        Me.TxtSocieta.MaxLength = 100
        Me.TxtSocieta.Name = "TxtSocieta"
        Me.TxtSocieta.Size = New System.Drawing.Size(474, 20)
        Me.TxtSocieta.TabIndex = 54
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 13)
        Me.Label1.TabIndex = 55
        Me.Label1.Text = "Ditta / Società ="
        '
        'TxtCode
        '
        Me.TxtCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCode.Location = New System.Drawing.Point(348, 197)
        Me.TxtCode.MaxLength = 100
        Me.TxtCode.Name = "TxtCode"
        Me.TxtCode.Size = New System.Drawing.Size(257, 20)
        Me.TxtCode.TabIndex = 57
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(139, 201)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(188, 13)
        Me.Label6.TabIndex = 56
        Me.Label6.Text = "Codice di attivazione prodotto ="
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(369, 240)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(115, 40)
        Me.BtnAnnulla.TabIndex = 18
        Me.BtnAnnulla.Text = "A&nnulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnRegistra
        '
        Me.BtnRegistra.Image = CType(resources.GetObject("BtnRegistra.Image"), System.Drawing.Image)
        Me.BtnRegistra.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRegistra.Location = New System.Drawing.Point(490, 240)
        Me.BtnRegistra.Name = "BtnRegistra"
        Me.BtnRegistra.Size = New System.Drawing.Size(115, 40)
        Me.BtnRegistra.TabIndex = 17
        Me.BtnRegistra.Text = "&Attiva"
        Me.BtnRegistra.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(678, 70)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 13)
        Me.Label9.TabIndex = 58
        Me.Label9.Text = "Provincia ="
        '
        'ListProv
        '
        Me.ListProv.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListProv.FormattingEnabled = True
        Me.ListProv.Location = New System.Drawing.Point(681, 93)
        Me.ListProv.Name = "ListProv"
        Me.ListProv.Size = New System.Drawing.Size(70, 21)
        Me.ListProv.TabIndex = 59
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 121)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 13)
        Me.Label5.TabIndex = 61
        Me.Label5.Text = "Indirizzo ="
        '
        'TxtIndirizzo2
        '
        Me.TxtIndirizzo2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtIndirizzo2.Location = New System.Drawing.Point(131, 119)
        Me.TxtIndirizzo2.MaxLength = 100
        Me.TxtIndirizzo2.Name = "TxtIndirizzo2"
        Me.TxtIndirizzo2.Size = New System.Drawing.Size(474, 20)
        Me.TxtIndirizzo2.TabIndex = 60
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(387, 148)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(55, 13)
        Me.Label10.TabIndex = 63
        Me.Label10.Text = "Nazione ="
        '
        'TxtCountry
        '
        Me.TxtCountry.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtCountry.Location = New System.Drawing.Point(466, 145)
        Me.TxtCountry.MaxLength = 20
        Me.TxtCountry.Name = "TxtCountry"
        Me.TxtCountry.Size = New System.Drawing.Size(139, 20)
        Me.TxtCountry.TabIndex = 64
        '
        'FrmRegCube
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(615, 289)
        Me.ControlBox = False
        Me.Controls.Add(Me.TxtCountry)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtIndirizzo2)
        Me.Controls.Add(Me.ListProv)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtCode)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtSocieta)
        Me.Controls.Add(Me.TxtTelefono)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtEmail)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtIndirizzo1)
        Me.Controls.Add(Me.TxtNome)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtCognome)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnRegistra)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmRegCube"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Registrazione licenza Cube Desk"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnAnnulla As Button
    Friend WithEvents BtnRegistra As Button
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents TxtTelefono As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtIndirizzo1 As System.Windows.Forms.TextBox
    Friend WithEvents TxtNome As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtCognome As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtSocieta As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtCode As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As Label
    Friend WithEvents ListProv As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtIndirizzo2 As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents TxtCountry As TextBox
End Class
