<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frm_CoordMap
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
    'Può essere modificata in modalità Progettazione.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_CoordMap))
        Me.TabMappe = New TheIA.MenuTabControl()
        Me.TabGoogle = New System.Windows.Forms.TabPage()
        Me.ListaWMS = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BtnInfoGoog = New System.Windows.Forms.Button()
        Me.TxtLocGoogle = New System.Windows.Forms.TextBox()
        Me.BtnFinLocGoogle = New System.Windows.Forms.Button()
        Me.BtnReloadGoogle = New System.Windows.Forms.Button()
        Me.TabBing = New System.Windows.Forms.TabPage()
        Me.ListaWMS_Bing = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtLocBing = New System.Windows.Forms.TextBox()
        Me.BtnFindLocBing = New System.Windows.Forms.Button()
        Me.BtnReloadBing = New System.Windows.Forms.Button()
        Me.LblM4 = New System.Windows.Forms.Label()
        Me.lbl_img_pto = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.LblM1 = New System.Windows.Forms.Label()
        Me.PosizGoogle = New System.Windows.Forms.Button()
        Me.LblLat = New System.Windows.Forms.Label()
        Me.LblLon = New System.Windows.Forms.Label()
        Me.LblM2 = New System.Windows.Forms.Label()
        Me.LblQt = New System.Windows.Forms.Label()
        Me.LblM3 = New System.Windows.Forms.Label()
        Me.BtnEsp = New System.Windows.Forms.Button()
        Me.BtnLastPos = New System.Windows.Forms.Button()
        Me.LblIstruz = New System.Windows.Forms.Label()
        Me.TabMappe.SuspendLayout()
        Me.TabGoogle.SuspendLayout()
        Me.TabBing.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabMappe
        '
        Me.TabMappe.BorderColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TabMappe.Controls.Add(Me.TabGoogle)
        Me.TabMappe.Controls.Add(Me.TabBing)
        Me.TabMappe.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabMappe.HoverBorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(21, Byte), Integer))
        Me.TabMappe.ItemSize = New System.Drawing.Size(150, 25)
        Me.TabMappe.Location = New System.Drawing.Point(3, 3)
        Me.TabMappe.Name = "TabMappe"
        Me.TabMappe.SelectedFontColor = System.Drawing.Color.White
        Me.TabMappe.SelectedIndex = 0
        Me.TabMappe.SelectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.TabMappe.Size = New System.Drawing.Size(942, 685)
        Me.TabMappe.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabMappe.TabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.TabMappe.TabIndex = 3
        Me.TabMappe.UnselectedFontColor = System.Drawing.Color.White
        Me.TabMappe.UnselectedTabBackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(28, Byte), Integer))
        '
        'TabGoogle
        '
        Me.TabGoogle.Controls.Add(Me.ListaWMS)
        Me.TabGoogle.Controls.Add(Me.Label10)
        Me.TabGoogle.Controls.Add(Me.BtnInfoGoog)
        Me.TabGoogle.Controls.Add(Me.TxtLocGoogle)
        Me.TabGoogle.Controls.Add(Me.BtnFinLocGoogle)
        Me.TabGoogle.Controls.Add(Me.BtnReloadGoogle)
        Me.TabGoogle.Location = New System.Drawing.Point(4, 29)
        Me.TabGoogle.Name = "TabGoogle"
        Me.TabGoogle.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGoogle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TabGoogle.Size = New System.Drawing.Size(934, 652)
        Me.TabGoogle.TabIndex = 0
        Me.TabGoogle.Text = "Google Maps"
        Me.TabGoogle.UseVisualStyleBackColor = True
        '
        'ListaWMS
        '
        Me.ListaWMS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaWMS.FormattingEnabled = True
        Me.ListaWMS.Location = New System.Drawing.Point(522, 5)
        Me.ListaWMS.Name = "ListaWMS"
        Me.ListaWMS.Size = New System.Drawing.Size(120, 21)
        Me.ListaWMS.TabIndex = 142
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(480, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 13)
        Me.Label10.TabIndex = 141
        Me.Label10.Text = "WMS :"
        '
        'BtnInfoGoog
        '
        Me.BtnInfoGoog.Image = CType(resources.GetObject("BtnInfoGoog.Image"), System.Drawing.Image)
        Me.BtnInfoGoog.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfoGoog.Location = New System.Drawing.Point(678, 33)
        Me.BtnInfoGoog.Name = "BtnInfoGoog"
        Me.BtnInfoGoog.Size = New System.Drawing.Size(250, 26)
        Me.BtnInfoGoog.TabIndex = 132
        Me.BtnInfoGoog.Text = "Attenzione: Google API Key non inserita"
        Me.BtnInfoGoog.UseVisualStyleBackColor = True
        '
        'TxtLocGoogle
        '
        Me.TxtLocGoogle.Location = New System.Drawing.Point(262, 6)
        Me.TxtLocGoogle.Name = "TxtLocGoogle"
        Me.TxtLocGoogle.Size = New System.Drawing.Size(200, 20)
        Me.TxtLocGoogle.TabIndex = 116
        Me.TxtLocGoogle.Text = "Inserire località"
        '
        'BtnFinLocGoogle
        '
        Me.BtnFinLocGoogle.Image = CType(resources.GetObject("BtnFinLocGoogle.Image"), System.Drawing.Image)
        Me.BtnFinLocGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFinLocGoogle.Location = New System.Drawing.Point(139, 3)
        Me.BtnFinLocGoogle.Name = "BtnFinLocGoogle"
        Me.BtnFinLocGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnFinLocGoogle.TabIndex = 115
        Me.BtnFinLocGoogle.Text = "Cerca località"
        Me.BtnFinLocGoogle.UseVisualStyleBackColor = True
        '
        'BtnReloadGoogle
        '
        Me.BtnReloadGoogle.Image = CType(resources.GetObject("BtnReloadGoogle.Image"), System.Drawing.Image)
        Me.BtnReloadGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReloadGoogle.Location = New System.Drawing.Point(3, 3)
        Me.BtnReloadGoogle.Name = "BtnReloadGoogle"
        Me.BtnReloadGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnReloadGoogle.TabIndex = 114
        Me.BtnReloadGoogle.Text = "Ricarica"
        Me.BtnReloadGoogle.UseVisualStyleBackColor = True
        '
        'TabBing
        '
        Me.TabBing.Controls.Add(Me.ListaWMS_Bing)
        Me.TabBing.Controls.Add(Me.Label1)
        Me.TabBing.Controls.Add(Me.TxtLocBing)
        Me.TabBing.Controls.Add(Me.BtnFindLocBing)
        Me.TabBing.Controls.Add(Me.BtnReloadBing)
        Me.TabBing.Location = New System.Drawing.Point(4, 26)
        Me.TabBing.Name = "TabBing"
        Me.TabBing.Padding = New System.Windows.Forms.Padding(3)
        Me.TabBing.Size = New System.Drawing.Size(934, 655)
        Me.TabBing.TabIndex = 1
        Me.TabBing.Text = "Bing Maps"
        Me.TabBing.UseVisualStyleBackColor = True
        '
        'ListaWMS_Bing
        '
        Me.ListaWMS_Bing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaWMS_Bing.FormattingEnabled = True
        Me.ListaWMS_Bing.Location = New System.Drawing.Point(522, 5)
        Me.ListaWMS_Bing.Name = "ListaWMS_Bing"
        Me.ListaWMS_Bing.Size = New System.Drawing.Size(120, 21)
        Me.ListaWMS_Bing.TabIndex = 144
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(480, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 143
        Me.Label1.Text = "WMS :"
        '
        'TxtLocBing
        '
        Me.TxtLocBing.Location = New System.Drawing.Point(262, 6)
        Me.TxtLocBing.Name = "TxtLocBing"
        Me.TxtLocBing.Size = New System.Drawing.Size(200, 20)
        Me.TxtLocBing.TabIndex = 113
        Me.TxtLocBing.Text = "Inserire località"
        '
        'BtnFindLocBing
        '
        Me.BtnFindLocBing.Image = CType(resources.GetObject("BtnFindLocBing.Image"), System.Drawing.Image)
        Me.BtnFindLocBing.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFindLocBing.Location = New System.Drawing.Point(139, 3)
        Me.BtnFindLocBing.Name = "BtnFindLocBing"
        Me.BtnFindLocBing.Size = New System.Drawing.Size(120, 26)
        Me.BtnFindLocBing.TabIndex = 112
        Me.BtnFindLocBing.Text = "Cerca località"
        Me.BtnFindLocBing.UseVisualStyleBackColor = True
        '
        'BtnReloadBing
        '
        Me.BtnReloadBing.Image = CType(resources.GetObject("BtnReloadBing.Image"), System.Drawing.Image)
        Me.BtnReloadBing.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReloadBing.Location = New System.Drawing.Point(3, 3)
        Me.BtnReloadBing.Name = "BtnReloadBing"
        Me.BtnReloadBing.Size = New System.Drawing.Size(120, 26)
        Me.BtnReloadBing.TabIndex = 111
        Me.BtnReloadBing.Text = "Ricarica"
        Me.BtnReloadBing.UseVisualStyleBackColor = True
        '
        'LblM4
        '
        Me.LblM4.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblM4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblM4.Location = New System.Drawing.Point(947, 450)
        Me.LblM4.Name = "LblM4"
        Me.LblM4.Size = New System.Drawing.Size(130, 16)
        Me.LblM4.TabIndex = 115
        Me.LblM4.Text = "Ultimo punto rilevato :"
        '
        'lbl_img_pto
        '
        Me.lbl_img_pto.Location = New System.Drawing.Point(947, 468)
        Me.lbl_img_pto.Name = "lbl_img_pto"
        Me.lbl_img_pto.Size = New System.Drawing.Size(130, 130)
        Me.lbl_img_pto.TabIndex = 114
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(947, 638)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(135, 50)
        Me.BtnClose.TabIndex = 112
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'LblM1
        '
        Me.LblM1.AutoSize = True
        Me.LblM1.Location = New System.Drawing.Point(947, 163)
        Me.LblM1.Name = "LblM1"
        Me.LblM1.Size = New System.Drawing.Size(59, 13)
        Me.LblM1.TabIndex = 107
        Me.LblM1.Text = "Latitudine :"
        '
        'PosizGoogle
        '
        Me.PosizGoogle.Image = CType(resources.GetObject("PosizGoogle.Image"), System.Drawing.Image)
        Me.PosizGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PosizGoogle.Location = New System.Drawing.Point(947, 99)
        Me.PosizGoogle.Name = "PosizGoogle"
        Me.PosizGoogle.Size = New System.Drawing.Size(135, 50)
        Me.PosizGoogle.TabIndex = 105
        Me.PosizGoogle.Text = "Rileva coordinate"
        Me.PosizGoogle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PosizGoogle.UseVisualStyleBackColor = True
        '
        'LblLat
        '
        Me.LblLat.BackColor = System.Drawing.SystemColors.Info
        Me.LblLat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLat.Location = New System.Drawing.Point(947, 178)
        Me.LblLat.Name = "LblLat"
        Me.LblLat.Size = New System.Drawing.Size(135, 18)
        Me.LblLat.TabIndex = 116
        '
        'LblLon
        '
        Me.LblLon.BackColor = System.Drawing.SystemColors.Info
        Me.LblLon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLon.Location = New System.Drawing.Point(947, 217)
        Me.LblLon.Name = "LblLon"
        Me.LblLon.Size = New System.Drawing.Size(135, 18)
        Me.LblLon.TabIndex = 118
        '
        'LblM2
        '
        Me.LblM2.AutoSize = True
        Me.LblM2.Location = New System.Drawing.Point(947, 202)
        Me.LblM2.Name = "LblM2"
        Me.LblM2.Size = New System.Drawing.Size(65, 13)
        Me.LblM2.TabIndex = 117
        Me.LblM2.Text = "Longitudine:"
        '
        'LblQt
        '
        Me.LblQt.BackColor = System.Drawing.SystemColors.Info
        Me.LblQt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblQt.Location = New System.Drawing.Point(947, 256)
        Me.LblQt.Name = "LblQt"
        Me.LblQt.Size = New System.Drawing.Size(135, 18)
        Me.LblQt.TabIndex = 120
        '
        'LblM3
        '
        Me.LblM3.AutoSize = True
        Me.LblM3.Location = New System.Drawing.Point(947, 241)
        Me.LblM3.Name = "LblM3"
        Me.LblM3.Size = New System.Drawing.Size(39, 13)
        Me.LblM3.TabIndex = 119
        Me.LblM3.Text = "Quota:"
        '
        'BtnEsp
        '
        Me.BtnEsp.Image = CType(resources.GetObject("BtnEsp.Image"), System.Drawing.Image)
        Me.BtnEsp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEsp.Location = New System.Drawing.Point(947, 289)
        Me.BtnEsp.Name = "BtnEsp"
        Me.BtnEsp.Size = New System.Drawing.Size(135, 50)
        Me.BtnEsp.TabIndex = 121
        Me.BtnEsp.Text = "Esporta coordinate"
        Me.BtnEsp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEsp.UseVisualStyleBackColor = True
        '
        'BtnLastPos
        '
        Me.BtnLastPos.Image = CType(resources.GetObject("BtnLastPos.Image"), System.Drawing.Image)
        Me.BtnLastPos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnLastPos.Location = New System.Drawing.Point(947, 395)
        Me.BtnLastPos.Name = "BtnLastPos"
        Me.BtnLastPos.Size = New System.Drawing.Size(135, 50)
        Me.BtnLastPos.TabIndex = 122
        Me.BtnLastPos.Text = "Ultima posizione"
        Me.BtnLastPos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnLastPos.UseVisualStyleBackColor = True
        '
        'LblIstruz
        '
        Me.LblIstruz.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblIstruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIstruz.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblIstruz.Location = New System.Drawing.Point(947, 25)
        Me.LblIstruz.Name = "LblIstruz"
        Me.LblIstruz.Size = New System.Drawing.Size(135, 60)
        Me.LblIstruz.TabIndex = 123
        Me.LblIstruz.Text = "Posiziona il ricevitore" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "sul punto da rilevare" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "poi esporta le coord."
        Me.LblIstruz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frm_CoordMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1090, 693)
        Me.Controls.Add(Me.LblIstruz)
        Me.Controls.Add(Me.BtnLastPos)
        Me.Controls.Add(Me.BtnEsp)
        Me.Controls.Add(Me.LblQt)
        Me.Controls.Add(Me.LblM3)
        Me.Controls.Add(Me.LblLon)
        Me.Controls.Add(Me.LblM2)
        Me.Controls.Add(Me.LblLat)
        Me.Controls.Add(Me.LblM4)
        Me.Controls.Add(Me.lbl_img_pto)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.LblM1)
        Me.Controls.Add(Me.PosizGoogle)
        Me.Controls.Add(Me.TabMappe)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_CoordMap"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Coordinate da mappa"
        Me.TabMappe.ResumeLayout(False)
        Me.TabGoogle.ResumeLayout(False)
        Me.TabGoogle.PerformLayout()
        Me.TabBing.ResumeLayout(False)
        Me.TabBing.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TabGoogle As System.Windows.Forms.TabPage
    Friend WithEvents TabBing As System.Windows.Forms.TabPage
    Friend WithEvents PosizGoogle As System.Windows.Forms.Button
    Friend WithEvents LblM1 As System.Windows.Forms.Label
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents lbl_img_pto As System.Windows.Forms.Label
    Friend WithEvents LblM4 As System.Windows.Forms.Label
    Friend WithEvents LblLat As Label
    Friend WithEvents LblLon As Label
    Friend WithEvents LblM2 As Label
    Friend WithEvents LblQt As Label
    Friend WithEvents LblM3 As Label
    Friend WithEvents BtnEsp As Button
    Friend WithEvents BtnLastPos As Button
    Friend WithEvents LblIstruz As Label
    Friend WithEvents TabMappe As TheIA.MenuTabControl
    Friend WithEvents TxtLocGoogle As TextBox
    Friend WithEvents BtnFinLocGoogle As Button
    Friend WithEvents BtnReloadGoogle As Button
    Friend WithEvents TxtLocBing As TextBox
    Friend WithEvents BtnFindLocBing As Button
    Friend WithEvents BtnReloadBing As Button
    Friend WithEvents BtnInfoGoog As Button
    Friend WithEvents ListaWMS As ComboBox
    Friend WithEvents Label10 As Label
    Friend WithEvents ListaWMS_Bing As ComboBox
    Friend WithEvents Label1 As Label
End Class
