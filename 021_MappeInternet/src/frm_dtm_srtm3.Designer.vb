<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_dtm_srtm3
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_dtm_srtm3))
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ListServer = New System.Windows.Forms.ComboBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.LblFileHGT = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.TxtPassoX = New System.Windows.Forms.TextBox()
        Me.TxtPassoY = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(12, 9)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(121, 13)
        Me.Label9.TabIndex = 76
        Me.Label9.Text = "Server per il download ="
        '
        'ListServer
        '
        Me.ListServer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListServer.FormattingEnabled = True
        Me.ListServer.Location = New System.Drawing.Point(175, 6)
        Me.ListServer.Name = "ListServer"
        Me.ListServer.Size = New System.Drawing.Size(247, 21)
        Me.ListServer.TabIndex = 75
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(302, 223)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 40)
        Me.btnClose.TabIndex = 74
        Me.btnClose.Text = "&Annulla"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'LblFileHGT
        '
        Me.LblFileHGT.BackColor = System.Drawing.SystemColors.Info
        Me.LblFileHGT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblFileHGT.Location = New System.Drawing.Point(218, 106)
        Me.LblFileHGT.Name = "LblFileHGT"
        Me.LblFileHGT.Size = New System.Drawing.Size(204, 18)
        Me.LblFileHGT.TabIndex = 71
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(218, 85)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "File da scaricare :"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(142, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 13)
        Me.Label5.TabIndex = 69
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 184)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(123, 13)
        Me.Label6.TabIndex = 68
        Me.Label6.Text = "Percentuale Completata:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(136, 171)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(136, 158)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 171)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 13)
        Me.Label2.TabIndex = 65
        Me.Label2.Text = "Dimensioni Scaricate: "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(13, 158)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 64
        Me.Label1.Text = "Dimensioni totali: "
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(12, 131)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(410, 20)
        Me.ProgBar.TabIndex = 63
        '
        'btnDownload
        '
        Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
        Me.btnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownload.Location = New System.Drawing.Point(12, 85)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(200, 40)
        Me.btnDownload.TabIndex = 62
        Me.btnDownload.Text = "&Scarica DEM e genera DTM"
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'TxtPassoX
        '
        Me.TxtPassoX.Location = New System.Drawing.Point(117, 33)
        Me.TxtPassoX.Name = "TxtPassoX"
        Me.TxtPassoX.Size = New System.Drawing.Size(87, 20)
        Me.TxtPassoX.TabIndex = 77
        '
        'TxtPassoY
        '
        Me.TxtPassoY.Location = New System.Drawing.Point(117, 59)
        Me.TxtPassoY.Name = "TxtPassoY"
        Me.TxtPassoY.Size = New System.Drawing.Size(87, 20)
        Me.TxtPassoY.TabIndex = 78
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(12, 36)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(99, 13)
        Me.Label8.TabIndex = 79
        Me.Label8.Text = "Passo X del DTM ="
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(12, 62)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 13)
        Me.Label10.TabIndex = 80
        Me.Label10.Text = "Passo Y del DTM ="
        '
        'frm_dtm_srtm3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(441, 277)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtPassoY)
        Me.Controls.Add(Me.TxtPassoX)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.ListServer)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.LblFileHGT)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.btnDownload)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_dtm_srtm3"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DTM da SRTM3"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label9 As Label
    Friend WithEvents ListServer As ComboBox
    Friend WithEvents btnClose As Button
    Friend WithEvents LblFileHGT As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ProgBar As ProgressBar
    Friend WithEvents btnDownload As Button
    Friend WithEvents TxtPassoX As TextBox
    Friend WithEvents TxtPassoY As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label10 As Label
End Class
