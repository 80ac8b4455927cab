<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmEditWMS
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    'Non modificarla mai nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEditWMS))
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnConf = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListTileSize = New System.Windows.Forms.ComboBox()
        Me.ListEPSG = New System.Windows.Forms.ListBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtNomeServer = New System.Windows.Forms.TextBox()
        Me.TxtWMS_ver = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtStriConn = New System.Windows.Forms.TextBox()
        Me.ListLayer = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListStili = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(332, 240)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 72
        Me.btn_annulla.Text = "A&nnulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnConf
        '
        Me.BtnConf.Image = CType(resources.GetObject("BtnConf.Image"), System.Drawing.Image)
        Me.BtnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnConf.Location = New System.Drawing.Point(458, 240)
        Me.BtnConf.Name = "BtnConf"
        Me.BtnConf.Size = New System.Drawing.Size(120, 40)
        Me.BtnConf.TabIndex = 71
        Me.BtnConf.Text = "&Conferma"
        Me.BtnConf.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 91)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(185, 13)
        Me.Label7.TabIndex = 74
        Me.Label7.Text = "Dimensione delle immagini scaricate ="
        '
        'ListTileSize
        '
        Me.ListTileSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListTileSize.FormattingEnabled = True
        Me.ListTileSize.Location = New System.Drawing.Point(200, 88)
        Me.ListTileSize.Name = "ListTileSize"
        Me.ListTileSize.Size = New System.Drawing.Size(128, 21)
        Me.ListTileSize.TabIndex = 73
        '
        'ListEPSG
        '
        Me.ListEPSG.FormattingEnabled = True
        Me.ListEPSG.Location = New System.Drawing.Point(202, 136)
        Me.ListEPSG.Name = "ListEPSG"
        Me.ListEPSG.Size = New System.Drawing.Size(185, 95)
        Me.ListEPSG.TabIndex = 80
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(200, 119)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(156, 13)
        Me.Label8.TabIndex = 79
        Me.Label8.Text = "Sistemi di riferimento disponibili :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(391, 94)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(87, 13)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Versione WMS ="
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(132, 13)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Nome della connessione ="
        '
        'TxtNomeServer
        '
        Me.TxtNomeServer.Location = New System.Drawing.Point(143, 10)
        Me.TxtNomeServer.MaxLength = 20
        Me.TxtNomeServer.Name = "TxtNomeServer"
        Me.TxtNomeServer.Size = New System.Drawing.Size(185, 20)
        Me.TxtNomeServer.TabIndex = 76
        '
        'TxtWMS_ver
        '
        Me.TxtWMS_ver.Location = New System.Drawing.Point(485, 91)
        Me.TxtWMS_ver.Name = "TxtWMS_ver"
        Me.TxtWMS_ver.Size = New System.Drawing.Size(93, 20)
        Me.TxtWMS_ver.TabIndex = 75
        Me.TxtWMS_ver.Text = "1.1.1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 13)
        Me.Label1.TabIndex = 81
        Me.Label1.Text = "Stringa (URL) di connessione :"
        '
        'TxtStriConn
        '
        Me.TxtStriConn.Location = New System.Drawing.Point(12, 56)
        Me.TxtStriConn.Name = "TxtStriConn"
        Me.TxtStriConn.Size = New System.Drawing.Size(566, 20)
        Me.TxtStriConn.TabIndex = 82
        '
        'ListLayer
        '
        Me.ListLayer.FormattingEnabled = True
        Me.ListLayer.Location = New System.Drawing.Point(11, 136)
        Me.ListLayer.Name = "ListLayer"
        Me.ListLayer.Size = New System.Drawing.Size(185, 95)
        Me.ListLayer.TabIndex = 84
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 83
        Me.Label2.Text = "Layer disponibili :"
        '
        'ListStili
        '
        Me.ListStili.FormattingEnabled = True
        Me.ListStili.Location = New System.Drawing.Point(393, 136)
        Me.ListStili.Name = "ListStili"
        Me.ListStili.Size = New System.Drawing.Size(185, 95)
        Me.ListStili.TabIndex = 86
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(391, 119)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 13)
        Me.Label3.TabIndex = 85
        Me.Label3.Text = "Stili disponibili :"
        '
        'FrmEditWMS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(589, 288)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListStili)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ListLayer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtStriConn)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListEPSG)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtNomeServer)
        Me.Controls.Add(Me.TxtWMS_ver)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ListTileSize)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.BtnConf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmEditWMS"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Modifica parametri connessione WMS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_annulla As Button
    Friend WithEvents BtnConf As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents ListTileSize As ComboBox
    Friend WithEvents ListEPSG As ListBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtNomeServer As TextBox
    Friend WithEvents TxtWMS_ver As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtStriConn As TextBox
    Friend WithEvents ListLayer As ListBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ListStili As ListBox
    Friend WithEvents Label3 As Label
End Class
