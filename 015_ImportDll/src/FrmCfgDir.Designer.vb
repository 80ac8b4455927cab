<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCfgDir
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCfgDir))
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtCubeDirProj = New System.Windows.Forms.TextBox()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtObsatoTpsDirProj = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtCubeInput = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtTPadProj = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtXPadDirProj = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtSurvxDirProj = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxtSurPadDirProj = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtLandStarDirProj = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(270, 412)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 74
        Me.btn_annulla.Text = "A&nnulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnConf
        '
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(396, 412)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(120, 40)
        Me.BtnConf.TabIndex = 73
        Me.BtnConf.Text = "&Conferma"
        Me.BtnConf.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 35)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(137, 13)
        Me.Label4.TabIndex = 79
        Me.Label4.Text = "Cartella progetti di Cube-a ="
        '
        'TxtCubeDirProj
        '
        Me.TxtCubeDirProj.Location = New System.Drawing.Point(210, 32)
        Me.TxtCubeDirProj.MaxLength = 0
        Me.TxtCubeDirProj.Name = "TxtCubeDirProj"
        Me.TxtCubeDirProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtCubeDirProj.TabIndex = 78
        '
        'LblTit1
        '
        Me.LblTit1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit1.Location = New System.Drawing.Point(6, 6)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Size = New System.Drawing.Size(510, 18)
        Me.LblTit1.TabIndex = 90
        Me.LblTit1.Text = "Cartelle (percorsi file) per strumenti Obsato"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 13)
        Me.Label1.TabIndex = 91
        Me.Label1.Text = "Cartella progetti per TPS della serie R ="
        '
        'TxtObsatoTpsDirProj
        '
        Me.TxtObsatoTpsDirProj.Location = New System.Drawing.Point(210, 84)
        Me.TxtObsatoTpsDirProj.MaxLength = 0
        Me.TxtObsatoTpsDirProj.Name = "TxtObsatoTpsDirProj"
        Me.TxtObsatoTpsDirProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtObsatoTpsDirProj.TabIndex = 92
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label2.Location = New System.Drawing.Point(6, 116)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(510, 18)
        Me.Label2.TabIndex = 93
        Me.Label2.Text = "Cartelle (percorsi file) per strumenti GEC Software"
        '
        'TxtCubeInput
        '
        Me.TxtCubeInput.Location = New System.Drawing.Point(210, 58)
        Me.TxtCubeInput.MaxLength = 0
        Me.TxtCubeInput.Name = "TxtCubeInput"
        Me.TxtCubeInput.Size = New System.Drawing.Size(300, 20)
        Me.TxtCubeInput.TabIndex = 95
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 13)
        Me.Label3.TabIndex = 94
        Me.Label3.Text = "Cartella di input di Cube-a ="
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 145)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(129, 13)
        Me.Label5.TabIndex = 97
        Me.Label5.Text = "Cartella progetti di TPad ="
        '
        'TxtTPadProj
        '
        Me.TxtTPadProj.Location = New System.Drawing.Point(210, 142)
        Me.TxtTPadProj.MaxLength = 0
        Me.TxtTPadProj.Name = "TxtTPadProj"
        Me.TxtTPadProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtTPadProj.TabIndex = 96
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 203)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(129, 13)
        Me.Label6.TabIndex = 100
        Me.Label6.Text = "Cartella progetti di XPad ="
        '
        'TxtXPadDirProj
        '
        Me.TxtXPadDirProj.Location = New System.Drawing.Point(210, 200)
        Me.TxtXPadDirProj.MaxLength = 0
        Me.TxtXPadDirProj.Name = "TxtXPadDirProj"
        Me.TxtXPadDirProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtXPadDirProj.TabIndex = 99
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label7.Location = New System.Drawing.Point(6, 174)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(510, 18)
        Me.Label7.TabIndex = 98
        Me.Label7.Text = "Cartelle (percorsi file) per strumenti Geomax"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 261)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(132, 13)
        Me.Label8.TabIndex = 103
        Me.Label8.Text = "Cartella progetti di SurvX ="
        '
        'TxtSurvxDirProj
        '
        Me.TxtSurvxDirProj.Location = New System.Drawing.Point(210, 258)
        Me.TxtSurvxDirProj.MaxLength = 0
        Me.TxtSurvxDirProj.Name = "TxtSurvxDirProj"
        Me.TxtSurvxDirProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtSurvxDirProj.TabIndex = 102
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label9.Location = New System.Drawing.Point(6, 232)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(510, 18)
        Me.Label9.TabIndex = 101
        Me.Label9.Text = "Cartelle (percorsi file) per strumenti Kolida"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 319)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(138, 13)
        Me.Label10.TabIndex = 106
        Me.Label10.Text = "Cartella progetti di SurPad ="
        '
        'TxtSurPadDirProj
        '
        Me.TxtSurPadDirProj.Location = New System.Drawing.Point(210, 316)
        Me.TxtSurPadDirProj.MaxLength = 0
        Me.TxtSurPadDirProj.Name = "TxtSurPadDirProj"
        Me.TxtSurPadDirProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtSurPadDirProj.TabIndex = 105
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label11.Location = New System.Drawing.Point(6, 290)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(510, 18)
        Me.Label11.TabIndex = 104
        Me.Label11.Text = "Cartelle (percorsi file) per strumenti Foif"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 377)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(146, 13)
        Me.Label12.TabIndex = 109
        Me.Label12.Text = "Cartella progetti di LandStar ="
        '
        'TxtLandStarDirProj
        '
        Me.TxtLandStarDirProj.Location = New System.Drawing.Point(210, 374)
        Me.TxtLandStarDirProj.MaxLength = 0
        Me.TxtLandStarDirProj.Name = "TxtLandStarDirProj"
        Me.TxtLandStarDirProj.Size = New System.Drawing.Size(300, 20)
        Me.TxtLandStarDirProj.TabIndex = 108
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label13.Location = New System.Drawing.Point(6, 348)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(510, 18)
        Me.Label13.TabIndex = 107
        Me.Label13.Text = "Cartelle (percorsi file) per strumenti CHCNav"
        '
        'FrmCfgDir
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(523, 464)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TxtLandStarDirProj)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxtSurPadDirProj)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtSurvxDirProj)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtXPadDirProj)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtTPadProj)
        Me.Controls.Add(Me.TxtCubeInput)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtObsatoTpsDirProj)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblTit1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtCubeDirProj)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.BtnConf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmCfgDir"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configura cartelle strumentali"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents BtnConf As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtCubeDirProj As System.Windows.Forms.TextBox
    Friend WithEvents LblTit1 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtObsatoTpsDirProj As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtCubeInput As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtTPadProj As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtXPadDirProj As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtSurvxDirProj As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtSurPadDirProj As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxtLandStarDirProj As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As Label
End Class
