<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_NewLib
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

    'Richiesta da Progettazione Windows
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows
    'Può essere modificata in Progettazione Windows.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_NewLib))
        Me.ListDescriz = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtNomeStaz = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtHstaz = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtTitLib = New System.Windows.Forms.TextBox()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnCrea = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListDescriz
        '
        Me.ListDescriz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListDescriz.Location = New System.Drawing.Point(282, 104)
        Me.ListDescriz.Name = "ListDescriz"
        Me.ListDescriz.Size = New System.Drawing.Size(176, 28)
        Me.ListDescriz.TabIndex = 84
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(105, 107)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 20)
        Me.Label2.TabIndex = 85
        Me.Label2.Text = "Descrizione ="
        '
        'TxtNomeStaz
        '
        Me.TxtNomeStaz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtNomeStaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNomeStaz.Location = New System.Drawing.Point(282, 44)
        Me.TxtNomeStaz.MaxLength = 20
        Me.TxtNomeStaz.Name = "TxtNomeStaz"
        Me.TxtNomeStaz.Size = New System.Drawing.Size(176, 24)
        Me.TxtNomeStaz.TabIndex = 83
        Me.TxtNomeStaz.Text = "100"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(105, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(171, 20)
        Me.Label9.TabIndex = 87
        Me.Label9.Text = "Nome prima stazione ="
        '
        'TxtHstaz
        '
        Me.TxtHstaz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtHstaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHstaz.Location = New System.Drawing.Point(282, 74)
        Me.TxtHstaz.MaxLength = 20
        Me.TxtHstaz.Name = "TxtHstaz"
        Me.TxtHstaz.Size = New System.Drawing.Size(176, 24)
        Me.TxtHstaz.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(105, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(163, 20)
        Me.Label3.TabIndex = 91
        Me.Label3.Text = "Altezza strumentale ="
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(137, 20)
        Me.Label4.TabIndex = 90
        Me.Label4.Text = "Titolo del libretto ="
        '
        'TxtTitLib
        '
        Me.TxtTitLib.BackColor = System.Drawing.SystemColors.Info
        Me.TxtTitLib.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtTitLib.Location = New System.Drawing.Point(158, 12)
        Me.TxtTitLib.Name = "TxtTitLib"
        Me.TxtTitLib.Size = New System.Drawing.Size(300, 26)
        Me.TxtTitLib.TabIndex = 89
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(132, 138)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(160, 50)
        Me.BtnAnnulla.TabIndex = 101
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnCrea
        '
        Me.BtnCrea.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCrea.Image = CType(resources.GetObject("BtnCrea.Image"), System.Drawing.Image)
        Me.BtnCrea.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCrea.Location = New System.Drawing.Point(298, 138)
        Me.BtnCrea.Name = "BtnCrea"
        Me.BtnCrea.Size = New System.Drawing.Size(160, 50)
        Me.BtnCrea.TabIndex = 100
        Me.BtnCrea.Text = "&Crea libretto"
        Me.BtnCrea.UseVisualStyleBackColor = True
        '
        'frm_NewLib
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(466, 197)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnCrea)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtTitLib)
        Me.Controls.Add(Me.ListDescriz)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtNomeStaz)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtHstaz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_NewLib"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nuovo libretto celerimetrico"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListDescriz As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtNomeStaz As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtHstaz As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtTitLib As System.Windows.Forms.TextBox
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnCrea As System.Windows.Forms.Button
End Class
