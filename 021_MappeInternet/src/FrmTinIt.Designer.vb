<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTinIt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTinIt))
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.TxtPassoY = New System.Windows.Forms.TextBox
        Me.TxtPassoX = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.lbl_istruz = New System.Windows.Forms.Label
        Me.LblFileDEM = New System.Windows.Forms.Label
        Me.btnSelFile = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.BtnElabDTM = New System.Windows.Forms.Button
        Me.LblBy = New System.Windows.Forms.Label
        Me.BtnWEB10 = New System.Windows.Forms.Button
        Me.lblMappa = New System.Windows.Forms.Label
        Me.BtnWEB11 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(230, 202)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 13)
        Me.Label10.TabIndex = 85
        Me.Label10.Text = "Passo Y del DTM ="
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(230, 176)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(99, 13)
        Me.Label8.TabIndex = 84
        Me.Label8.Text = "Passo X del DTM ="
        '
        'TxtPassoY
        '
        Me.TxtPassoY.Location = New System.Drawing.Point(335, 199)
        Me.TxtPassoY.Name = "TxtPassoY"
        Me.TxtPassoY.Size = New System.Drawing.Size(87, 20)
        Me.TxtPassoY.TabIndex = 83
        '
        'TxtPassoX
        '
        Me.TxtPassoX.Location = New System.Drawing.Point(335, 173)
        Me.TxtPassoX.Name = "TxtPassoX"
        Me.TxtPassoX.Size = New System.Drawing.Size(87, 20)
        Me.TxtPassoX.TabIndex = 82
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(672, 226)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 40)
        Me.btnClose.TabIndex = 81
        Me.btnClose.Text = "&Annulla"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(227, 10)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(545, 30)
        Me.lbl_istruz.TabIndex = 89
        Me.lbl_istruz.Text = "Seleziona il file DEM da utilizzare (scaricato dal portale TINITALY), imposta il p" & _
            "asso" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "del DTM e poi premi il pulsante 'Genera DTM'"
        '
        'LblFileDEM
        '
        Me.LblFileDEM.BackColor = System.Drawing.SystemColors.Info
        Me.LblFileDEM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblFileDEM.Location = New System.Drawing.Point(227, 140)
        Me.LblFileDEM.Name = "LblFileDEM"
        Me.LblFileDEM.Size = New System.Drawing.Size(515, 20)
        Me.LblFileDEM.TabIndex = 90
        Me.LblFileDEM.Text = "Seleziona il file DEM..."
        Me.LblFileDEM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSelFile
        '
        Me.btnSelFile.Location = New System.Drawing.Point(747, 137)
        Me.btnSelFile.Name = "btnSelFile"
        Me.btnSelFile.Size = New System.Drawing.Size(45, 25)
        Me.btnSelFile.TabIndex = 91
        Me.btnSelFile.Text = ". . ."
        Me.btnSelFile.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(230, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(292, 13)
        Me.Label4.TabIndex = 92
        Me.Label4.Text = "Nome e percorso del file DEM (GeoTIFF o ZIP) da utilizzare :"
        '
        'BtnElabDTM
        '
        Me.BtnElabDTM.Image = CType(resources.GetObject("BtnElabDTM.Image"), System.Drawing.Image)
        Me.BtnElabDTM.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnElabDTM.Location = New System.Drawing.Point(622, 179)
        Me.BtnElabDTM.Name = "BtnElabDTM"
        Me.BtnElabDTM.Size = New System.Drawing.Size(170, 40)
        Me.BtnElabDTM.TabIndex = 93
        Me.BtnElabDTM.Text = "Genera DTM"
        Me.BtnElabDTM.UseVisualStyleBackColor = True
        '
        'LblBy
        '
        Me.LblBy.AutoSize = True
        Me.LblBy.Location = New System.Drawing.Point(230, 74)
        Me.LblBy.Name = "LblBy"
        Me.LblBy.Size = New System.Drawing.Size(345, 13)
        Me.LblBy.TabIndex = 94
        Me.LblBy.Text = "Servizio offerto dall'Istituto Nazionale di Geofisica e Vulcanologia (INGV)"
        '
        'BtnWEB10
        '
        Me.BtnWEB10.Location = New System.Drawing.Point(592, 67)
        Me.BtnWEB10.Name = "BtnWEB10"
        Me.BtnWEB10.Size = New System.Drawing.Size(200, 25)
        Me.BtnWEB10.TabIndex = 95
        Me.BtnWEB10.Text = "Scarica DEM da TINITALY ( Ver. 1.0 )"
        Me.BtnWEB10.UseVisualStyleBackColor = True
        '
        'lblMappa
        '
        Me.lblMappa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMappa.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblMappa.Image = CType(resources.GetObject("lblMappa.Image"), System.Drawing.Image)
        Me.lblMappa.Location = New System.Drawing.Point(6, 6)
        Me.lblMappa.Name = "lblMappa"
        Me.lblMappa.Size = New System.Drawing.Size(212, 260)
        Me.lblMappa.TabIndex = 96
        '
        'BtnWEB11
        '
        Me.BtnWEB11.Location = New System.Drawing.Point(592, 98)
        Me.BtnWEB11.Name = "BtnWEB11"
        Me.BtnWEB11.Size = New System.Drawing.Size(200, 25)
        Me.BtnWEB11.TabIndex = 97
        Me.BtnWEB11.Text = "Scarica DEM da TINITALY ( Ver. 1.1 )"
        Me.BtnWEB11.UseVisualStyleBackColor = True
        '
        'FrmTinIt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(803, 271)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnWEB11)
        Me.Controls.Add(Me.lblMappa)
        Me.Controls.Add(Me.BtnWEB10)
        Me.Controls.Add(Me.LblBy)
        Me.Controls.Add(Me.BtnElabDTM)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSelFile)
        Me.Controls.Add(Me.LblFileDEM)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtPassoY)
        Me.Controls.Add(Me.TxtPassoX)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmTinIt"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DTM da DEM TinItaly"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtPassoY As System.Windows.Forms.TextBox
    Friend WithEvents TxtPassoX As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents LblFileDEM As System.Windows.Forms.Label
    Friend WithEvents btnSelFile As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtnElabDTM As System.Windows.Forms.Button
    Friend WithEvents LblBy As System.Windows.Forms.Label
    Friend WithEvents BtnWEB10 As System.Windows.Forms.Button
    Friend WithEvents lblMappa As System.Windows.Forms.Label
    Friend WithEvents BtnWEB11 As System.Windows.Forms.Button
End Class
