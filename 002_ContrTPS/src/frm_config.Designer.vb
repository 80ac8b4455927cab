<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_config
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_config))
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtHPrisma = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtHstaz = New System.Windows.Forms.TextBox()
        Me.OpPIcch3D = New System.Windows.Forms.CheckBox()
        Me.OpIstrVocal = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(74, 168)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(150, 50)
        Me.BtnAnnulla.TabIndex = 107
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnConf
        '
        Me.BtnConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(230, 168)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(150, 50)
        Me.BtnConf.TabIndex = 106
        Me.BtnConf.Text = "&Conferma"
        Me.BtnConf.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(13, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(163, 20)
        Me.Label3.TabIndex = 105
        Me.Label3.Text = "Altezza strumentale ="
        '
        'TxtHPrisma
        '
        Me.TxtHPrisma.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtHPrisma.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHPrisma.Location = New System.Drawing.Point(190, 48)
        Me.TxtHPrisma.MaxLength = 20
        Me.TxtHPrisma.Name = "TxtHPrisma"
        Me.TxtHPrisma.Size = New System.Drawing.Size(190, 24)
        Me.TxtHPrisma.TabIndex = 103
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(13, 49)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(126, 20)
        Me.Label9.TabIndex = 104
        Me.Label9.Text = "Altezza prisma ="
        '
        'TxtHstaz
        '
        Me.TxtHstaz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtHstaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHstaz.Location = New System.Drawing.Point(190, 12)
        Me.TxtHstaz.MaxLength = 20
        Me.TxtHstaz.Name = "TxtHstaz"
        Me.TxtHstaz.Size = New System.Drawing.Size(190, 24)
        Me.TxtHstaz.TabIndex = 102
        '
        'OpPIcch3D
        '
        Me.OpPIcch3D.AutoSize = True
        Me.OpPIcch3D.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpPIcch3D.Location = New System.Drawing.Point(17, 88)
        Me.OpPIcch3D.Name = "OpPIcch3D"
        Me.OpPIcch3D.Size = New System.Drawing.Size(216, 24)
        Me.OpPIcch3D.TabIndex = 108
        Me.OpPIcch3D.Text = "Esegui picchettamento 3D"
        Me.OpPIcch3D.UseVisualStyleBackColor = True
        '
        'OpIstrVocal
        '
        Me.OpIstrVocal.AutoSize = True
        Me.OpIstrVocal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpIstrVocal.Location = New System.Drawing.Point(17, 124)
        Me.OpIstrVocal.Name = "OpIstrVocal"
        Me.OpIstrVocal.Size = New System.Drawing.Size(188, 24)
        Me.OpIstrVocal.TabIndex = 109
        Me.OpIstrVocal.Text = "Utilizza istruzioni vocali"
        Me.OpIstrVocal.UseVisualStyleBackColor = True
        '
        'frm_config
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(390, 229)
        Me.ControlBox = False
        Me.Controls.Add(Me.OpIstrVocal)
        Me.Controls.Add(Me.OpPIcch3D)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnConf)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtHPrisma)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtHstaz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_config"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurazione tracciamento"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnConf As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtHPrisma As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtHstaz As System.Windows.Forms.TextBox
    Friend WithEvents OpPIcch3D As System.Windows.Forms.CheckBox
    Friend WithEvents OpIstrVocal As System.Windows.Forms.CheckBox
End Class
