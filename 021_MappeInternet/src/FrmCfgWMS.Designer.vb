<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCfgWMS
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCfgWMS))
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnSel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtServerWMS = New System.Windows.Forms.TextBox()
        Me.BtnConfig = New System.Windows.Forms.Button()
        Me.PanelOption = New System.Windows.Forms.GroupBox()
        Me.ListEPSG = New System.Windows.Forms.ListBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListTrasp = New System.Windows.Forms.ComboBox()
        Me.TxtNomeServer = New System.Windows.Forms.TextBox()
        Me.LblMaxSize = New System.Windows.Forms.Label()
        Me.ListTileSize = New System.Windows.Forms.ComboBox()
        Me.LblConn = New System.Windows.Forms.Label()
        Me.TxtWMS_ver = New System.Windows.Forms.TextBox()
        Me.ListLayer = New System.Windows.Forms.CheckedListBox()
        Me.OpXML = New System.Windows.Forms.CheckBox()
        Me.PanelOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(213, 418)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 62
        Me.btn_annulla.Text = "A&nnulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnSel
        '
        Me.BtnSel.Enabled = False
        Me.BtnSel.Image = CType(resources.GetObject("BtnSel.Image"), System.Drawing.Image)
        Me.BtnSel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSel.Location = New System.Drawing.Point(339, 418)
        Me.BtnSel.Name = "BtnSel"
        Me.BtnSel.Size = New System.Drawing.Size(120, 40)
        Me.BtnSel.TabIndex = 61
        Me.BtnSel.Text = "&Aggiungi"
        Me.BtnSel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 13)
        Me.Label1.TabIndex = 64
        Me.Label1.Text = "Indirizzo (URL) server WMS :"
        '
        'TxtServerWMS
        '
        Me.TxtServerWMS.Location = New System.Drawing.Point(9, 25)
        Me.TxtServerWMS.Name = "TxtServerWMS"
        Me.TxtServerWMS.Size = New System.Drawing.Size(450, 20)
        Me.TxtServerWMS.TabIndex = 63
        '
        'BtnConfig
        '
        Me.BtnConfig.Location = New System.Drawing.Point(294, 51)
        Me.BtnConfig.Name = "BtnConfig"
        Me.BtnConfig.Size = New System.Drawing.Size(165, 30)
        Me.BtnConfig.TabIndex = 66
        Me.BtnConfig.Text = "Carica impostazioni WMS"
        Me.BtnConfig.UseVisualStyleBackColor = True
        '
        'PanelOption
        '
        Me.PanelOption.Controls.Add(Me.ListEPSG)
        Me.PanelOption.Controls.Add(Me.Label9)
        Me.PanelOption.Controls.Add(Me.Label8)
        Me.PanelOption.Controls.Add(Me.Label7)
        Me.PanelOption.Controls.Add(Me.Label6)
        Me.PanelOption.Controls.Add(Me.Label5)
        Me.PanelOption.Controls.Add(Me.Label4)
        Me.PanelOption.Controls.Add(Me.Label3)
        Me.PanelOption.Controls.Add(Me.Label2)
        Me.PanelOption.Controls.Add(Me.ListTrasp)
        Me.PanelOption.Controls.Add(Me.TxtNomeServer)
        Me.PanelOption.Controls.Add(Me.LblMaxSize)
        Me.PanelOption.Controls.Add(Me.ListTileSize)
        Me.PanelOption.Controls.Add(Me.LblConn)
        Me.PanelOption.Controls.Add(Me.TxtWMS_ver)
        Me.PanelOption.Controls.Add(Me.ListLayer)
        Me.PanelOption.Enabled = False
        Me.PanelOption.Location = New System.Drawing.Point(9, 86)
        Me.PanelOption.Name = "PanelOption"
        Me.PanelOption.Size = New System.Drawing.Size(450, 325)
        Me.PanelOption.TabIndex = 67
        Me.PanelOption.TabStop = False
        Me.PanelOption.Text = "Impostazioni server"
        '
        'ListEPSG
        '
        Me.ListEPSG.FormattingEnabled = True
        Me.ListEPSG.Location = New System.Drawing.Point(259, 248)
        Me.ListEPSG.Name = "ListEPSG"
        Me.ListEPSG.Size = New System.Drawing.Size(185, 69)
        Me.ListEPSG.TabIndex = 74
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(257, 231)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(156, 13)
        Me.Label9.TabIndex = 73
        Me.Label9.Text = "Sistemi di riferimento disponibili :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(257, 206)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 13)
        Me.Label8.TabIndex = 71
        Me.Label8.Text = "Trasparenza ="
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(257, 99)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(182, 13)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "Dimensione delle immagini scaricate :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(257, 178)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(87, 13)
        Me.Label6.TabIndex = 69
        Me.Label6.Text = "Versione WMS ="
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(257, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 68
        Me.Label5.Text = "Dimensione max ="
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(262, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(129, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Nome della connessione :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(168, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Indirizzo di connessione al server :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 65
        Me.Label2.Text = "Lista dei layer WMS :"
        '
        'ListTrasp
        '
        Me.ListTrasp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListTrasp.FormattingEnabled = True
        Me.ListTrasp.Location = New System.Drawing.Point(351, 203)
        Me.ListTrasp.Name = "ListTrasp"
        Me.ListTrasp.Size = New System.Drawing.Size(93, 21)
        Me.ListTrasp.TabIndex = 6
        '
        'TxtNomeServer
        '
        Me.TxtNomeServer.Location = New System.Drawing.Point(259, 73)
        Me.TxtNomeServer.MaxLength = 20
        Me.TxtNomeServer.Name = "TxtNomeServer"
        Me.TxtNomeServer.Size = New System.Drawing.Size(185, 20)
        Me.TxtNomeServer.TabIndex = 5
        '
        'LblMaxSize
        '
        Me.LblMaxSize.BackColor = System.Drawing.SystemColors.Info
        Me.LblMaxSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblMaxSize.Location = New System.Drawing.Point(351, 145)
        Me.LblMaxSize.Name = "LblMaxSize"
        Me.LblMaxSize.Size = New System.Drawing.Size(93, 20)
        Me.LblMaxSize.TabIndex = 4
        Me.LblMaxSize.Text = "..."
        Me.LblMaxSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ListTileSize
        '
        Me.ListTileSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListTileSize.FormattingEnabled = True
        Me.ListTileSize.Location = New System.Drawing.Point(351, 115)
        Me.ListTileSize.Name = "ListTileSize"
        Me.ListTileSize.Size = New System.Drawing.Size(93, 21)
        Me.ListTileSize.TabIndex = 3
        '
        'LblConn
        '
        Me.LblConn.BackColor = System.Drawing.SystemColors.Info
        Me.LblConn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblConn.Location = New System.Drawing.Point(6, 32)
        Me.LblConn.Name = "LblConn"
        Me.LblConn.Size = New System.Drawing.Size(438, 20)
        Me.LblConn.TabIndex = 2
        Me.LblConn.Text = "..."
        Me.LblConn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtWMS_ver
        '
        Me.TxtWMS_ver.Location = New System.Drawing.Point(351, 175)
        Me.TxtWMS_ver.Name = "TxtWMS_ver"
        Me.TxtWMS_ver.Size = New System.Drawing.Size(93, 20)
        Me.TxtWMS_ver.TabIndex = 1
        Me.TxtWMS_ver.Text = "1.1.1"
        '
        'ListLayer
        '
        Me.ListLayer.FormattingEnabled = True
        Me.ListLayer.Location = New System.Drawing.Point(6, 73)
        Me.ListLayer.Name = "ListLayer"
        Me.ListLayer.Size = New System.Drawing.Size(247, 244)
        Me.ListLayer.TabIndex = 0
        '
        'OpXML
        '
        Me.OpXML.AutoSize = True
        Me.OpXML.Location = New System.Drawing.Point(9, 59)
        Me.OpXML.Name = "OpXML"
        Me.OpXML.Size = New System.Drawing.Size(157, 17)
        Me.OpXML.TabIndex = 68
        Me.OpXML.Text = "Visualizza anteprima opzioni"
        Me.OpXML.UseVisualStyleBackColor = True
        '
        'FrmCfgWMS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(467, 468)
        Me.ControlBox = False
        Me.Controls.Add(Me.OpXML)
        Me.Controls.Add(Me.PanelOption)
        Me.Controls.Add(Me.BtnConfig)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtServerWMS)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.BtnSel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmCfgWMS"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configura WMS"
        Me.PanelOption.ResumeLayout(False)
        Me.PanelOption.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btn_annulla As Button
    Friend WithEvents BtnSel As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtServerWMS As TextBox
    Friend WithEvents BtnConfig As Button
    Friend WithEvents PanelOption As GroupBox
    Friend WithEvents ListLayer As CheckedListBox
    Friend WithEvents TxtWMS_ver As TextBox
    Friend WithEvents LblConn As Label
    Friend WithEvents ListTileSize As ComboBox
    Friend WithEvents LblMaxSize As Label
    Friend WithEvents TxtNomeServer As TextBox
    Friend WithEvents ListTrasp As ComboBox
    Friend WithEvents OpXML As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents ListEPSG As ListBox
    Friend WithEvents Label9 As Label
End Class
