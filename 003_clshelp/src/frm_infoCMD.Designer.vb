<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_infoCMD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_infoCMD))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblCMD = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbl_pos = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblDescr = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.BtnVideo = New System.Windows.Forms.Button()
        Me.LblVideo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(129, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(196, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Informazioni comando"
        '
        'LblCMD
        '
        Me.LblCMD.AutoSize = True
        Me.LblCMD.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCMD.ForeColor = System.Drawing.Color.DimGray
        Me.LblCMD.Location = New System.Drawing.Point(129, 55)
        Me.LblCMD.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblCMD.Name = "LblCMD"
        Me.LblCMD.Size = New System.Drawing.Size(182, 24)
        Me.LblCMD.TabIndex = 1
        Me.LblCMD.Text = "Comando: INCOLLA"
        '
        'Label2
        '
        Me.Label2.Image = CType(resources.GetObject("Label2.Image"), System.Drawing.Image)
        Me.Label2.Location = New System.Drawing.Point(16, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 90)
        Me.Label2.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 118)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(247, 17)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Barre strumenti / Barra multifunzione :"
        '
        'lbl_pos
        '
        Me.lbl_pos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_pos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_pos.Location = New System.Drawing.Point(16, 135)
        Me.lbl_pos.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_pos.Name = "lbl_pos"
        Me.lbl_pos.Size = New System.Drawing.Size(434, 24)
        Me.lbl_pos.TabIndex = 4
        Me.lbl_pos.Text = "TAB Raster"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 166)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 17)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Descrizione :"
        '
        'LblDescr
        '
        Me.LblDescr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblDescr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDescr.Location = New System.Drawing.Point(16, 183)
        Me.LblDescr.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblDescr.Name = "LblDescr"
        Me.LblDescr.Size = New System.Drawing.Size(434, 307)
        Me.LblDescr.TabIndex = 6
        Me.LblDescr.Text = resources.GetString("LblDescr.Text")
        '
        'BtnClose
        '
        Me.BtnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(317, 501)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(133, 37)
        Me.BtnClose.TabIndex = 7
        Me.BtnClose.Text = "&OK"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'BtnVideo
        '
        Me.BtnVideo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnVideo.Image = CType(resources.GetObject("BtnVideo.Image"), System.Drawing.Image)
        Me.BtnVideo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnVideo.Location = New System.Drawing.Point(16, 501)
        Me.BtnVideo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnVideo.Name = "BtnVideo"
        Me.BtnVideo.Size = New System.Drawing.Size(187, 37)
        Me.BtnVideo.TabIndex = 8
        Me.BtnVideo.Text = "&Guarda video"
        Me.BtnVideo.UseVisualStyleBackColor = True
        Me.BtnVideo.Visible = False
        '
        'LblVideo
        '
        Me.LblVideo.AutoSize = True
        Me.LblVideo.Location = New System.Drawing.Point(211, 512)
        Me.LblVideo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblVideo.Name = "LblVideo"
        Me.LblVideo.Size = New System.Drawing.Size(44, 17)
        Me.LblVideo.TabIndex = 9
        Me.LblVideo.Text = "Video"
        Me.LblVideo.Visible = False
        '
        'frm_infoCMD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(467, 550)
        Me.Controls.Add(Me.LblVideo)
        Me.Controls.Add(Me.BtnVideo)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.LblDescr)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lbl_pos)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LblCMD)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frm_infoCMD"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Informazioni comando"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblCMD As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl_pos As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LblDescr As System.Windows.Forms.Label
    Friend WithEvents BtnClose As Button
    Friend WithEvents BtnVideo As Button
    Friend WithEvents LblVideo As Label
End Class
