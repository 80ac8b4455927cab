<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_reg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_reg))
        Me.Label17 = New System.Windows.Forms.Label()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnMail = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtIntest = New System.Windows.Forms.TextBox()
        Me.Txtemail = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnFax = New System.Windows.Forms.Button()
        Me.BtnAppunti = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(6, 6)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(714, 18)
        Me.Label17.TabIndex = 95
        Me.Label17.Text = " Intestazione della licenza"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.BackColor = System.Drawing.SystemColors.Control
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(550, 138)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(170, 50)
        Me.BtnAnnulla.TabIndex = 92
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = False
        '
        'BtnMail
        '
        Me.BtnMail.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMail.Image = CType(resources.GetObject("BtnMail.Image"), System.Drawing.Image)
        Me.BtnMail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnMail.Location = New System.Drawing.Point(361, 138)
        Me.BtnMail.Name = "BtnMail"
        Me.BtnMail.Size = New System.Drawing.Size(170, 50)
        Me.BtnMail.TabIndex = 91
        Me.BtnMail.Text = "Manda e-mail"
        Me.BtnMail.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(12, 34)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(186, 16)
        Me.Label9.TabIndex = 94
        Me.Label9.Text = "Nome e cognome o società  ="
        '
        'TxtIntest
        '
        Me.TxtIntest.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtIntest.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtIntest.Location = New System.Drawing.Point(225, 30)
        Me.TxtIntest.Name = "TxtIntest"
        Me.TxtIntest.Size = New System.Drawing.Size(495, 24)
        Me.TxtIntest.TabIndex = 89
        '
        'Txtemail
        '
        Me.Txtemail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Txtemail.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txtemail.Location = New System.Drawing.Point(225, 60)
        Me.Txtemail.Name = "Txtemail"
        Me.Txtemail.Size = New System.Drawing.Size(495, 24)
        Me.Txtemail.TabIndex = 96
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 16)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Indirizzo e-mail ="
        '
        'BtnFax
        '
        Me.BtnFax.BackColor = System.Drawing.SystemColors.Control
        Me.BtnFax.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnFax.Image = CType(resources.GetObject("BtnFax.Image"), System.Drawing.Image)
        Me.BtnFax.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFax.Location = New System.Drawing.Point(185, 138)
        Me.BtnFax.Name = "BtnFax"
        Me.BtnFax.Size = New System.Drawing.Size(170, 50)
        Me.BtnFax.TabIndex = 98
        Me.BtnFax.Text = "Stampa richiesta"
        Me.BtnFax.UseVisualStyleBackColor = False
        '
        'BtnAppunti
        '
        Me.BtnAppunti.BackColor = System.Drawing.SystemColors.Control
        Me.BtnAppunti.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAppunti.Image = CType(resources.GetObject("BtnAppunti.Image"), System.Drawing.Image)
        Me.BtnAppunti.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAppunti.Location = New System.Drawing.Point(9, 138)
        Me.BtnAppunti.Name = "BtnAppunti"
        Me.BtnAppunti.Size = New System.Drawing.Size(170, 50)
        Me.BtnAppunti.TabIndex = 99
        Me.BtnAppunti.Text = "Copia su appunti"
        Me.BtnAppunti.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAppunti.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(525, 16)
        Me.Label2.TabIndex = 100
        Me.Label2.Text = "( Compilare i campi nome ed e-mail e poi scegliere una delle 3 opzioni di registr" & _
    "azione )"
        '
        'frm_reg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(726, 192)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnAppunti)
        Me.Controls.Add(Me.BtnFax)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txtemail)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnMail)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtIntest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_reg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Richiesta chiave di abilitazione per licenze con chiave software"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnMail As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtIntest As System.Windows.Forms.TextBox
    Friend WithEvents Txtemail As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnFax As System.Windows.Forms.Button
    Friend WithEvents BtnAppunti As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
