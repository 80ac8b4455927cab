<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_CfgMapCat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_CfgMapCat))
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnSel = New System.Windows.Forms.Button()
        Me.TxtServerWMS = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtVerServer = New System.Windows.Forms.TextBox()
        Me.BtnConfig = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtWidth = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtHeight = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtLayerParticelle = New System.Windows.Forms.TextBox()
        Me.TxtLayerFabbricati = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtLayerAcque = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtLayerStrade = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxtLayerGraffe = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxtLayerFogli = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtLayerNumeri = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxtLayerProvince = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(166, 380)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 60
        Me.btn_annulla.Text = "&Annulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnSel
        '
        Me.BtnSel.Image = CType(resources.GetObject("BtnSel.Image"), System.Drawing.Image)
        Me.BtnSel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSel.Location = New System.Drawing.Point(292, 380)
        Me.BtnSel.Name = "BtnSel"
        Me.BtnSel.Size = New System.Drawing.Size(120, 40)
        Me.BtnSel.TabIndex = 59
        Me.BtnSel.Text = "&Conferma"
        Me.BtnSel.UseVisualStyleBackColor = True
        '
        'TxtServerWMS
        '
        Me.TxtServerWMS.Location = New System.Drawing.Point(12, 25)
        Me.TxtServerWMS.Name = "TxtServerWMS"
        Me.TxtServerWMS.Size = New System.Drawing.Size(400, 20)
        Me.TxtServerWMS.TabIndex = 61
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 13)
        Me.Label1.TabIndex = 62
        Me.Label1.Text = "Indirizzo (URL) server WMS :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 13)
        Me.Label2.TabIndex = 63
        Me.Label2.Text = "Versione funzionalità WMS :"
        '
        'TxtVerServer
        '
        Me.TxtVerServer.Location = New System.Drawing.Point(12, 68)
        Me.TxtVerServer.Name = "TxtVerServer"
        Me.TxtVerServer.Size = New System.Drawing.Size(100, 20)
        Me.TxtVerServer.TabIndex = 64
        '
        'BtnConfig
        '
        Me.BtnConfig.Location = New System.Drawing.Point(247, 58)
        Me.BtnConfig.Name = "BtnConfig"
        Me.BtnConfig.Size = New System.Drawing.Size(165, 30)
        Me.BtnConfig.TabIndex = 65
        Me.BtnConfig.Text = "Visualizza impostazioni server"
        Me.BtnConfig.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(172, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Dimensioni della singola immagine :"
        '
        'TxtWidth
        '
        Me.TxtWidth.Location = New System.Drawing.Point(66, 115)
        Me.TxtWidth.MaxLength = 4
        Me.TxtWidth.Name = "TxtWidth"
        Me.TxtWidth.Size = New System.Drawing.Size(100, 20)
        Me.TxtWidth.TabIndex = 67
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 68
        Me.Label4.Text = "Base ="
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(177, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 13)
        Me.Label5.TabIndex = 70
        Me.Label5.Text = "Altezza ="
        '
        'TxtHeight
        '
        Me.TxtHeight.Location = New System.Drawing.Point(233, 115)
        Me.TxtHeight.MaxLength = 4
        Me.TxtHeight.Name = "TxtHeight"
        Me.TxtHeight.Size = New System.Drawing.Size(100, 20)
        Me.TxtHeight.TabIndex = 69
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 142)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 13)
        Me.Label6.TabIndex = 71
        Me.Label6.Text = "Nomi dei layer :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(20, 165)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(87, 13)
        Me.Label7.TabIndex = 72
        Me.Label7.Text = "Layer particelle ="
        '
        'TxtLayerParticelle
        '
        Me.TxtLayerParticelle.Location = New System.Drawing.Point(147, 162)
        Me.TxtLayerParticelle.MaxLength = 200
        Me.TxtLayerParticelle.Name = "TxtLayerParticelle"
        Me.TxtLayerParticelle.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerParticelle.TabIndex = 73
        '
        'TxtLayerFabbricati
        '
        Me.TxtLayerFabbricati.Location = New System.Drawing.Point(147, 188)
        Me.TxtLayerFabbricati.MaxLength = 200
        Me.TxtLayerFabbricati.Name = "TxtLayerFabbricati"
        Me.TxtLayerFabbricati.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerFabbricati.TabIndex = 75
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(20, 191)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 13)
        Me.Label8.TabIndex = 74
        Me.Label8.Text = "Layer fabbricati ="
        '
        'TxtLayerAcque
        '
        Me.TxtLayerAcque.Location = New System.Drawing.Point(147, 240)
        Me.TxtLayerAcque.MaxLength = 200
        Me.TxtLayerAcque.Name = "TxtLayerAcque"
        Me.TxtLayerAcque.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerAcque.TabIndex = 79
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(20, 243)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 13)
        Me.Label9.TabIndex = 78
        Me.Label9.Text = "Layer acque ="
        '
        'TxtLayerStrade
        '
        Me.TxtLayerStrade.Location = New System.Drawing.Point(147, 214)
        Me.TxtLayerStrade.MaxLength = 200
        Me.TxtLayerStrade.Name = "TxtLayerStrade"
        Me.TxtLayerStrade.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerStrade.TabIndex = 77
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(20, 217)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(74, 13)
        Me.Label10.TabIndex = 76
        Me.Label10.Text = "Layer strade ="
        '
        'TxtLayerGraffe
        '
        Me.TxtLayerGraffe.Location = New System.Drawing.Point(147, 318)
        Me.TxtLayerGraffe.MaxLength = 200
        Me.TxtLayerGraffe.Name = "TxtLayerGraffe"
        Me.TxtLayerGraffe.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerGraffe.TabIndex = 83
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(20, 321)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(118, 13)
        Me.Label11.TabIndex = 82
        Me.Label11.Text = "Layer graffe fabbricati ="
        '
        'TxtLayerFogli
        '
        Me.TxtLayerFogli.Location = New System.Drawing.Point(147, 292)
        Me.TxtLayerFogli.MaxLength = 200
        Me.TxtLayerFogli.Name = "TxtLayerFogli"
        Me.TxtLayerFogli.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerFogli.TabIndex = 81
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(20, 295)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(86, 13)
        Me.Label12.TabIndex = 80
        Me.Label12.Text = "Layer limiti fogli ="
        '
        'TxtLayerNumeri
        '
        Me.TxtLayerNumeri.Location = New System.Drawing.Point(147, 344)
        Me.TxtLayerNumeri.MaxLength = 200
        Me.TxtLayerNumeri.Name = "TxtLayerNumeri"
        Me.TxtLayerNumeri.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerNumeri.TabIndex = 85
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(20, 347)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(121, 13)
        Me.Label13.TabIndex = 84
        Me.Label13.Text = "Layer numeri particelle ="
        '
        'TxtLayerProvince
        '
        Me.TxtLayerProvince.Location = New System.Drawing.Point(147, 266)
        Me.TxtLayerProvince.MaxLength = 200
        Me.TxtLayerProvince.Name = "TxtLayerProvince"
        Me.TxtLayerProvince.Size = New System.Drawing.Size(150, 20)
        Me.TxtLayerProvince.TabIndex = 87
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(20, 269)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(87, 13)
        Me.Label14.TabIndex = 86
        Me.Label14.Text = "Layer Province ="
        '
        'frm_CfgMapCat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(424, 428)
        Me.ControlBox = False
        Me.Controls.Add(Me.TxtLayerProvince)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TxtLayerNumeri)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TxtLayerGraffe)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxtLayerFogli)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TxtLayerAcque)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtLayerStrade)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxtLayerFabbricati)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtLayerParticelle)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtHeight)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtWidth)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BtnConfig)
        Me.Controls.Add(Me.TxtVerServer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtServerWMS)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.BtnSel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_CfgMapCat"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configura connessione a server WMS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents BtnSel As System.Windows.Forms.Button
    Friend WithEvents TxtServerWMS As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtVerServer As System.Windows.Forms.TextBox
    Friend WithEvents BtnConfig As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtWidth As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerParticelle As System.Windows.Forms.TextBox
    Friend WithEvents TxtLayerFabbricati As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerAcque As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerStrade As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerGraffe As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerFogli As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerNumeri As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TxtLayerProvince As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
End Class
