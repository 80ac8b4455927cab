<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInPunti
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
    'Non modificarla usando l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInPunti))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListTabelle = New System.Windows.Forms.ComboBox()
        Me.BtnAggiungi = New System.Windows.Forms.Button()
        Me.BtnChiudi = New System.Windows.Forms.Button()
        Me.LabelAtt = New System.Windows.Forms.Label()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.OpAggXYZ = New System.Windows.Forms.CheckBox()
        Me.OpAggLatLon = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(251, 13)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "Seleziona l'archivio dove memorizzare i nuovi punti :"
        '
        'ListTabelle
        '
        Me.ListTabelle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListTabelle.FormattingEnabled = True
        Me.ListTabelle.Location = New System.Drawing.Point(9, 28)
        Me.ListTabelle.Name = "ListTabelle"
        Me.ListTabelle.Size = New System.Drawing.Size(283, 21)
        Me.ListTabelle.TabIndex = 29
        '
        'BtnAggiungi
        '
        Me.BtnAggiungi.Image = CType(resources.GetObject("BtnAggiungi.Image"), System.Drawing.Image)
        Me.BtnAggiungi.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAggiungi.Location = New System.Drawing.Point(9, 158)
        Me.BtnAggiungi.Name = "BtnAggiungi"
        Me.BtnAggiungi.Size = New System.Drawing.Size(177, 40)
        Me.BtnAggiungi.TabIndex = 31
        Me.BtnAggiungi.Text = "Aggiungi/aggiorna punti"
        Me.BtnAggiungi.UseVisualStyleBackColor = True
        '
        'BtnChiudi
        '
        Me.BtnChiudi.Image = CType(resources.GetObject("BtnChiudi.Image"), System.Drawing.Image)
        Me.BtnChiudi.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnChiudi.Location = New System.Drawing.Point(192, 158)
        Me.BtnChiudi.Name = "BtnChiudi"
        Me.BtnChiudi.Size = New System.Drawing.Size(100, 40)
        Me.BtnChiudi.TabIndex = 32
        Me.BtnChiudi.Text = "Annulla"
        Me.BtnChiudi.UseVisualStyleBackColor = True
        '
        'LabelAtt
        '
        Me.LabelAtt.AutoSize = True
        Me.LabelAtt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAtt.ForeColor = System.Drawing.Color.Red
        Me.LabelAtt.Location = New System.Drawing.Point(12, 104)
        Me.LabelAtt.Name = "LabelAtt"
        Me.LabelAtt.Size = New System.Drawing.Size(227, 13)
        Me.LabelAtt.TabIndex = 33
        Me.LabelAtt.Text = "ATTENDERE IL CARICAMENTO DEI DATI ..."
        Me.LabelAtt.Visible = False
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(9, 125)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(283, 16)
        Me.ProgBar.TabIndex = 34
        '
        'OpAggXYZ
        '
        Me.OpAggXYZ.AutoSize = True
        Me.OpAggXYZ.Location = New System.Drawing.Point(9, 55)
        Me.OpAggXYZ.Name = "OpAggXYZ"
        Me.OpAggXYZ.Size = New System.Drawing.Size(276, 17)
        Me.OpAggXYZ.TabIndex = 35
        Me.OpAggXYZ.Text = "Aggiorna le coordinate cartesiane dei punti già inseriti"
        Me.OpAggXYZ.UseVisualStyleBackColor = True
        '
        'OpAggLatLon
        '
        Me.OpAggLatLon.AutoSize = True
        Me.OpAggLatLon.Location = New System.Drawing.Point(9, 78)
        Me.OpAggLatLon.Name = "OpAggLatLon"
        Me.OpAggLatLon.Size = New System.Drawing.Size(283, 17)
        Me.OpAggLatLon.TabIndex = 36
        Me.OpAggLatLon.Text = "Aggiorna le coordinate geografiche dei punti già inseriti"
        Me.OpAggLatLon.UseVisualStyleBackColor = True
        '
        'frmInPunti
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(299, 206)
        Me.ControlBox = False
        Me.Controls.Add(Me.OpAggLatLon)
        Me.Controls.Add(Me.OpAggXYZ)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.LabelAtt)
        Me.Controls.Add(Me.BtnChiudi)
        Me.Controls.Add(Me.BtnAggiungi)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ListTabelle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmInPunti"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Aggiungi/Aggiorna punti su archivio"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListTabelle As System.Windows.Forms.ComboBox
    Friend WithEvents BtnAggiungi As System.Windows.Forms.Button
    Friend WithEvents BtnChiudi As System.Windows.Forms.Button
    Friend WithEvents LabelAtt As System.Windows.Forms.Label
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents OpAggXYZ As System.Windows.Forms.CheckBox
    Friend WithEvents OpAggLatLon As System.Windows.Forms.CheckBox
End Class
