<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_ConfMis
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

    'NOTA: la procedura che segue è richiesta  Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_ConfMis))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtPrecXY = New System.Windows.Forms.TextBox()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.ListFattIngr = New System.Windows.Forms.ComboBox()
        Me.OpContrPrec = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtPrecZ = New System.Windows.Forms.TextBox()
        Me.OpInfoVocali = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtSecMis = New System.Windows.Forms.TextBox()
        Me.TabConfig = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtLimPrec = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtPrecTraccH = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtPrecTraccV = New System.Windows.Forms.TextBox()
        Me.TxtDistMinRic = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtMaxPtiMisCont = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TabConfig.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(311, 20)
        Me.Label1.TabIndex = 114
        Me.Label1.Text = "Fattore ingrandimento informazioni rilievo ="
        '
        'TxtPrecXY
        '
        Me.TxtPrecXY.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPrecXY.Location = New System.Drawing.Point(243, 81)
        Me.TxtPrecXY.Name = "TxtPrecXY"
        Me.TxtPrecXY.Size = New System.Drawing.Size(176, 26)
        Me.TxtPrecXY.TabIndex = 113
        '
        'BtnConf
        '
        Me.BtnConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(262, 329)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(180, 50)
        Me.BtnConf.TabIndex = 112
        Me.BtnConf.Text = "Conferma"
        Me.BtnConf.UseVisualStyleBackColor = True
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(8, 329)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(180, 50)
        Me.BtnAnnulla.TabIndex = 111
        Me.BtnAnnulla.Text = "Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'ListFattIngr
        '
        Me.ListFattIngr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListFattIngr.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListFattIngr.FormattingEnabled = True
        Me.ListFattIngr.Location = New System.Drawing.Point(333, 9)
        Me.ListFattIngr.Name = "ListFattIngr"
        Me.ListFattIngr.Size = New System.Drawing.Size(86, 28)
        Me.ListFattIngr.TabIndex = 115
        '
        'OpContrPrec
        '
        Me.OpContrPrec.AutoSize = True
        Me.OpContrPrec.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpContrPrec.Location = New System.Drawing.Point(14, 51)
        Me.OpContrPrec.Name = "OpContrPrec"
        Me.OpContrPrec.Size = New System.Drawing.Size(273, 24)
        Me.OpContrPrec.TabIndex = 116
        Me.OpContrPrec.Text = "Attiva/Disattiva controllo precisione"
        Me.OpContrPrec.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(30, 85)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(202, 20)
        Me.Label2.TabIndex = 117
        Me.Label2.Text = "Precisione orizzontale (H) ="
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(30, 117)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(182, 20)
        Me.Label3.TabIndex = 119
        Me.Label3.Text = "Precisione verticale (V) ="
        '
        'TxtPrecZ
        '
        Me.TxtPrecZ.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPrecZ.Location = New System.Drawing.Point(243, 113)
        Me.TxtPrecZ.Name = "TxtPrecZ"
        Me.TxtPrecZ.Size = New System.Drawing.Size(176, 26)
        Me.TxtPrecZ.TabIndex = 118
        '
        'OpInfoVocali
        '
        Me.OpInfoVocali.AutoSize = True
        Me.OpInfoVocali.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpInfoVocali.Location = New System.Drawing.Point(14, 183)
        Me.OpInfoVocali.Name = "OpInfoVocali"
        Me.OpInfoVocali.Size = New System.Drawing.Size(265, 24)
        Me.OpInfoVocali.TabIndex = 120
        Me.OpInfoVocali.Text = "Attiva/Disattiva informazioni vocali"
        Me.OpInfoVocali.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(293, 20)
        Me.Label4.TabIndex = 121
        Me.Label4.Text = "Imposta durata della misura in secondi ="
        '
        'TxtSecMis
        '
        Me.TxtSecMis.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSecMis.Location = New System.Drawing.Point(332, 145)
        Me.TxtSecMis.MaxLength = 4
        Me.TxtSecMis.Name = "TxtSecMis"
        Me.TxtSecMis.Size = New System.Drawing.Size(87, 26)
        Me.TxtSecMis.TabIndex = 122
        '
        'TabConfig
        '
        Me.TabConfig.Controls.Add(Me.TabPage1)
        Me.TabConfig.Controls.Add(Me.TabPage2)
        Me.TabConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabConfig.Location = New System.Drawing.Point(6, 6)
        Me.TabConfig.Name = "TabConfig"
        Me.TabConfig.SelectedIndex = 0
        Me.TabConfig.Size = New System.Drawing.Size(440, 317)
        Me.TabConfig.TabIndex = 123
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TxtMaxPtiMisCont)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.TxtDistMinRic)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.TxtSecMis)
        Me.TabPage1.Controls.Add(Me.TxtPrecXY)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.ListFattIngr)
        Me.TabPage1.Controls.Add(Me.OpInfoVocali)
        Me.TabPage1.Controls.Add(Me.OpContrPrec)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.TxtPrecZ)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(432, 284)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Modo rilievo"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TxtLimPrec)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.TxtPrecTraccH)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.TxtPrecTraccV)
        Me.TabPage2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(432, 284)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Modo tracciamento"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TxtLimPrec
        '
        Me.TxtLimPrec.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtLimPrec.Location = New System.Drawing.Point(317, 103)
        Me.TxtLimPrec.Name = "TxtLimPrec"
        Me.TxtLimPrec.Size = New System.Drawing.Size(105, 26)
        Me.TxtLimPrec.TabIndex = 126
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(12, 106)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(299, 20)
        Me.Label8.TabIndex = 125
        Me.Label8.Text = "Limite per posizionamento di precisione ="
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(12, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(269, 20)
        Me.Label7.TabIndex = 124
        Me.Label7.Text = "Precisioni posizionamento picchetto :"
        '
        'TxtPrecTraccH
        '
        Me.TxtPrecTraccH.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPrecTraccH.Location = New System.Drawing.Point(220, 39)
        Me.TxtPrecTraccH.Name = "TxtPrecTraccH"
        Me.TxtPrecTraccH.Size = New System.Drawing.Size(202, 26)
        Me.TxtPrecTraccH.TabIndex = 120
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 74)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(182, 20)
        Me.Label5.TabIndex = 123
        Me.Label5.Text = "Precisione verticale (V) ="
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(202, 20)
        Me.Label6.TabIndex = 121
        Me.Label6.Text = "Precisione orizzontale (H) ="
        '
        'TxtPrecTraccV
        '
        Me.TxtPrecTraccV.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPrecTraccV.Location = New System.Drawing.Point(220, 71)
        Me.TxtPrecTraccV.Name = "TxtPrecTraccV"
        Me.TxtPrecTraccV.Size = New System.Drawing.Size(202, 26)
        Me.TxtPrecTraccV.TabIndex = 122
        '
        'TxtDistMinRic
        '
        Me.TxtDistMinRic.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDistMinRic.Location = New System.Drawing.Point(331, 216)
        Me.TxtDistMinRic.MaxLength = 4
        Me.TxtDistMinRic.Name = "TxtDistMinRic"
        Me.TxtDistMinRic.Size = New System.Drawing.Size(87, 26)
        Me.TxtDistMinRic.TabIndex = 124
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(11, 219)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(274, 20)
        Me.Label9.TabIndex = 123
        Me.Label9.Text = "Distanza minima per rilievo continuo ="
        '
        'TxtMaxPtiMisCont
        '
        Me.TxtMaxPtiMisCont.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMaxPtiMisCont.Location = New System.Drawing.Point(331, 248)
        Me.TxtMaxPtiMisCont.MaxLength = 4
        Me.TxtMaxPtiMisCont.Name = "TxtMaxPtiMisCont"
        Me.TxtMaxPtiMisCont.Size = New System.Drawing.Size(87, 26)
        Me.TxtMaxPtiMisCont.TabIndex = 126
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(11, 251)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(299, 20)
        Me.Label10.TabIndex = 125
        Me.Label10.Text = "Max numero di punti per rilievo continuo ="
        '
        'frm_ConfMis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(449, 384)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabConfig)
        Me.Controls.Add(Me.BtnConf)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_ConfMis"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Impostazioni modalità rilievo/tracciamento"
        Me.TabConfig.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtPrecXY As System.Windows.Forms.TextBox
    Friend WithEvents BtnConf As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents ListFattIngr As System.Windows.Forms.ComboBox
    Friend WithEvents OpContrPrec As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtPrecZ As System.Windows.Forms.TextBox
    Friend WithEvents OpInfoVocali As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtSecMis As System.Windows.Forms.TextBox
    Friend WithEvents TabConfig As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtPrecTraccH As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtPrecTraccV As System.Windows.Forms.TextBox
    Friend WithEvents TxtLimPrec As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtMaxPtiMisCont As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtDistMinRic As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
