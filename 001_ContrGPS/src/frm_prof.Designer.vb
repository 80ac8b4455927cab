<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_prof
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_prof))
        Me.ListGPS = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtProfilo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListModo = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ListRTK = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ListProvider = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListNtrip = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LblMount = New System.Windows.Forms.Label()
        Me.BtnSelMount = New System.Windows.Forms.Button()
        Me.LblFormato = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ListFreqAgg = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtHMinSat = New System.Windows.Forms.TextBox()
        Me.OpGlonass = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ListTipoRete = New System.Windows.Forms.ComboBox()
        Me.BtnModifProf = New System.Windows.Forms.Button()
        Me.OpBeidou = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ListGPS
        '
        Me.ListGPS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListGPS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListGPS.FormattingEnabled = True
        Me.ListGPS.Location = New System.Drawing.Point(137, 53)
        Me.ListGPS.Name = "ListGPS"
        Me.ListGPS.Size = New System.Drawing.Size(239, 24)
        Me.ListGPS.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 16)
        Me.Label1.TabIndex = 77
        Me.Label1.Text = "Nome profilo ="
        '
        'TxtProfilo
        '
        Me.TxtProfilo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtProfilo.Location = New System.Drawing.Point(137, 27)
        Me.TxtProfilo.Name = "TxtProfilo"
        Me.TxtProfilo.Size = New System.Drawing.Size(239, 22)
        Me.TxtProfilo.TabIndex = 76
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 16)
        Me.Label2.TabIndex = 78
        Me.Label2.Text = "Ricevitore GPS ="
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(7, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 16)
        Me.Label3.TabIndex = 80
        Me.Label3.Text = "Modalità ricevitore ="
        '
        'ListModo
        '
        Me.ListModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListModo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListModo.FormattingEnabled = True
        Me.ListModo.Location = New System.Drawing.Point(137, 80)
        Me.ListModo.Name = "ListModo"
        Me.ListModo.Size = New System.Drawing.Size(239, 24)
        Me.ListModo.TabIndex = 79
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(7, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 16)
        Me.Label4.TabIndex = 82
        Me.Label4.Text = "Modalità RTK ="
        '
        'ListRTK
        '
        Me.ListRTK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListRTK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListRTK.FormattingEnabled = True
        Me.ListRTK.Location = New System.Drawing.Point(137, 107)
        Me.ListRTK.Name = "ListRTK"
        Me.ListRTK.Size = New System.Drawing.Size(239, 24)
        Me.ListRTK.TabIndex = 81
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(6, 6)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(370, 18)
        Me.Label17.TabIndex = 85
        Me.Label17.Text = " Tipo di antenna e modalità GPS"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label5.Location = New System.Drawing.Point(6, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(370, 18)
        Me.Label5.TabIndex = 86
        Me.Label5.Text = " RTK GPRS"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 159)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 16)
        Me.Label6.TabIndex = 88
        Me.Label6.Text = "Provider GPRS ="
        '
        'ListProvider
        '
        Me.ListProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListProvider.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListProvider.FormattingEnabled = True
        Me.ListProvider.Location = New System.Drawing.Point(137, 155)
        Me.ListProvider.Name = "ListProvider"
        Me.ListProvider.Size = New System.Drawing.Size(239, 24)
        Me.ListProvider.TabIndex = 87
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 186)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(89, 16)
        Me.Label7.TabIndex = 90
        Me.Label7.Text = "Server Ntrip ="
        '
        'ListNtrip
        '
        Me.ListNtrip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListNtrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListNtrip.FormattingEnabled = True
        Me.ListNtrip.Location = New System.Drawing.Point(137, 182)
        Me.ListNtrip.Name = "ListNtrip"
        Me.ListNtrip.Size = New System.Drawing.Size(239, 24)
        Me.ListNtrip.TabIndex = 89
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 211)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 16)
        Me.Label8.TabIndex = 91
        Me.Label8.Text = "Mountpoint ="
        '
        'LblMount
        '
        Me.LblMount.BackColor = System.Drawing.SystemColors.Info
        Me.LblMount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblMount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMount.Location = New System.Drawing.Point(137, 210)
        Me.LblMount.Name = "LblMount"
        Me.LblMount.Size = New System.Drawing.Size(208, 20)
        Me.LblMount.TabIndex = 92
        Me.LblMount.Text = "(Seleziona mountpoint)"
        '
        'BtnSelMount
        '
        Me.BtnSelMount.Location = New System.Drawing.Point(347, 210)
        Me.BtnSelMount.Name = "BtnSelMount"
        Me.BtnSelMount.Size = New System.Drawing.Size(30, 42)
        Me.BtnSelMount.TabIndex = 93
        Me.BtnSelMount.Text = ". . ."
        Me.BtnSelMount.UseVisualStyleBackColor = True
        '
        'LblFormato
        '
        Me.LblFormato.BackColor = System.Drawing.SystemColors.Info
        Me.LblFormato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblFormato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblFormato.Location = New System.Drawing.Point(137, 232)
        Me.LblFormato.Name = "LblFormato"
        Me.LblFormato.Size = New System.Drawing.Size(208, 20)
        Me.LblFormato.TabIndex = 94
        Me.LblFormato.Text = "- - -"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(7, 233)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(68, 16)
        Me.Label11.TabIndex = 95
        Me.Label11.Text = "Formato ="
        '
        'BtnConf
        '
        Me.BtnConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(577, 229)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(175, 50)
        Me.BtnConf.TabIndex = 96
        Me.BtnConf.Text = "Aggiungi profilo"
        Me.BtnConf.UseVisualStyleBackColor = True
        Me.BtnConf.Visible = False
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(396, 229)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(175, 50)
        Me.BtnAnnulla.TabIndex = 97
        Me.BtnAnnulla.Text = "Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label9.Location = New System.Drawing.Point(382, 6)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(370, 18)
        Me.Label9.TabIndex = 98
        Me.Label9.Text = "Altre impostazioni"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(382, 30)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(204, 16)
        Me.Label10.TabIndex = 100
        Me.Label10.Text = "Freq. aggiornamento posizione ="
        '
        'ListFreqAgg
        '
        Me.ListFreqAgg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListFreqAgg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListFreqAgg.FormattingEnabled = True
        Me.ListFreqAgg.Location = New System.Drawing.Point(592, 26)
        Me.ListFreqAgg.Name = "ListFreqAgg"
        Me.ListFreqAgg.Size = New System.Drawing.Size(160, 24)
        Me.ListFreqAgg.TabIndex = 99
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(382, 56)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(151, 16)
        Me.Label12.TabIndex = 102
        Me.Label12.Text = "Altezza minima satelliti ="
        '
        'TxtHMinSat
        '
        Me.TxtHMinSat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtHMinSat.Location = New System.Drawing.Point(592, 53)
        Me.TxtHMinSat.Name = "TxtHMinSat"
        Me.TxtHMinSat.Size = New System.Drawing.Size(160, 22)
        Me.TxtHMinSat.TabIndex = 101
        Me.TxtHMinSat.Text = "15"
        '
        'OpGlonass
        '
        Me.OpGlonass.AutoSize = True
        Me.OpGlonass.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpGlonass.Location = New System.Drawing.Point(385, 80)
        Me.OpGlonass.Name = "OpGlonass"
        Me.OpGlonass.Size = New System.Drawing.Size(186, 20)
        Me.OpGlonass.TabIndex = 103
        Me.OpGlonass.Text = "Utilizza sistema GLONASS"
        Me.OpGlonass.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(7, 259)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(86, 16)
        Me.Label13.TabIndex = 105
        Me.Label13.Text = "Tipo di rete ="
        '
        'ListTipoRete
        '
        Me.ListTipoRete.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListTipoRete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListTipoRete.FormattingEnabled = True
        Me.ListTipoRete.Location = New System.Drawing.Point(138, 255)
        Me.ListTipoRete.Name = "ListTipoRete"
        Me.ListTipoRete.Size = New System.Drawing.Size(239, 24)
        Me.ListTipoRete.TabIndex = 104
        '
        'BtnModifProf
        '
        Me.BtnModifProf.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnModifProf.Image = CType(resources.GetObject("BtnModifProf.Image"), System.Drawing.Image)
        Me.BtnModifProf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnModifProf.Location = New System.Drawing.Point(577, 229)
        Me.BtnModifProf.Name = "BtnModifProf"
        Me.BtnModifProf.Size = New System.Drawing.Size(175, 50)
        Me.BtnModifProf.TabIndex = 106
        Me.BtnModifProf.Text = "Modifica profilo"
        Me.BtnModifProf.UseVisualStyleBackColor = True
        Me.BtnModifProf.Visible = False
        '
        'OpBeidou
        '
        Me.OpBeidou.AutoSize = True
        Me.OpBeidou.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpBeidou.Location = New System.Drawing.Point(385, 106)
        Me.OpBeidou.Name = "OpBeidou"
        Me.OpBeidou.Size = New System.Drawing.Size(173, 20)
        Me.OpBeidou.TabIndex = 107
        Me.OpBeidou.Text = "Utilizza sistema BEIDOU"
        Me.OpBeidou.UseVisualStyleBackColor = True
        '
        'frm_prof
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(758, 286)
        Me.ControlBox = False
        Me.Controls.Add(Me.OpBeidou)
        Me.Controls.Add(Me.BtnModifProf)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.ListTipoRete)
        Me.Controls.Add(Me.OpGlonass)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TxtHMinSat)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.ListFreqAgg)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnConf)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.LblFormato)
        Me.Controls.Add(Me.BtnSelMount)
        Me.Controls.Add(Me.LblMount)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ListNtrip)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ListProvider)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ListRTK)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ListModo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtProfilo)
        Me.Controls.Add(Me.ListGPS)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_prof"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configura profilo ricevitore"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListGPS As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtProfilo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListModo As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ListRTK As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ListProvider As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ListNtrip As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LblMount As System.Windows.Forms.Label
    Friend WithEvents BtnSelMount As System.Windows.Forms.Button
    Friend WithEvents LblFormato As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents BtnConf As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ListFreqAgg As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxtHMinSat As System.Windows.Forms.TextBox
    Friend WithEvents OpGlonass As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ListTipoRete As System.Windows.Forms.ComboBox
    Friend WithEvents BtnModifProf As System.Windows.Forms.Button
    Friend WithEvents OpBeidou As System.Windows.Forms.CheckBox
End Class
