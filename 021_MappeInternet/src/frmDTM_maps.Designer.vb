<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDTM_maps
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDTM_maps))
        Me.TxtLocGoogle = New System.Windows.Forms.TextBox()
        Me.BtnFinLocGoogle = New System.Windows.Forms.Button()
        Me.BtnReloadGoogle = New System.Windows.Forms.Button()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.BtnDTM = New System.Windows.Forms.Button()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.OpSisLib = New System.Windows.Forms.RadioButton()
        Me.OpSisUTM = New System.Windows.Forms.RadioButton()
        Me.LblIstruz = New System.Windows.Forms.Label()
        Me.GridEstOvest = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GridNordSud = New System.Windows.Forms.ComboBox()
        Me.BtnInter = New System.Windows.Forms.Button()
        Me.BtnInfo = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpQtELL = New System.Windows.Forms.RadioButton()
        Me.OpQtSLM = New System.Windows.Forms.RadioButton()
        Me.BtnZoomRil = New System.Windows.Forms.Button()
        Me.BtnInfoGoog = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtLocGoogle
        '
        Me.TxtLocGoogle.Location = New System.Drawing.Point(271, 9)
        Me.TxtLocGoogle.Name = "TxtLocGoogle"
        Me.TxtLocGoogle.Size = New System.Drawing.Size(250, 20)
        Me.TxtLocGoogle.TabIndex = 117
        Me.TxtLocGoogle.Text = "Inserire località"
        '
        'BtnFinLocGoogle
        '
        Me.BtnFinLocGoogle.Image = CType(resources.GetObject("BtnFinLocGoogle.Image"), System.Drawing.Image)
        Me.BtnFinLocGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFinLocGoogle.Location = New System.Drawing.Point(143, 6)
        Me.BtnFinLocGoogle.Name = "BtnFinLocGoogle"
        Me.BtnFinLocGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnFinLocGoogle.TabIndex = 116
        Me.BtnFinLocGoogle.Text = "Cerca località"
        Me.BtnFinLocGoogle.UseVisualStyleBackColor = True
        '
        'BtnReloadGoogle
        '
        Me.BtnReloadGoogle.Image = CType(resources.GetObject("BtnReloadGoogle.Image"), System.Drawing.Image)
        Me.BtnReloadGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReloadGoogle.Location = New System.Drawing.Point(9, 6)
        Me.BtnReloadGoogle.Name = "BtnReloadGoogle"
        Me.BtnReloadGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnReloadGoogle.TabIndex = 115
        Me.BtnReloadGoogle.Text = "Ricarica"
        Me.BtnReloadGoogle.UseVisualStyleBackColor = True
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(947, 615)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(175, 46)
        Me.BtnClose.TabIndex = 118
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'BtnDTM
        '
        Me.BtnDTM.Image = CType(resources.GetObject("BtnDTM.Image"), System.Drawing.Image)
        Me.BtnDTM.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnDTM.Location = New System.Drawing.Point(947, 90)
        Me.BtnDTM.Name = "BtnDTM"
        Me.BtnDTM.Size = New System.Drawing.Size(175, 46)
        Me.BtnDTM.TabIndex = 119
        Me.BtnDTM.Text = "&Genera DTM"
        Me.BtnDTM.UseVisualStyleBackColor = True
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(653, 12)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(469, 17)
        Me.ProgBar.TabIndex = 120
        Me.ProgBar.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.OpSisLib)
        Me.GroupBox1.Controls.Add(Me.OpSisUTM)
        Me.GroupBox1.Location = New System.Drawing.Point(947, 198)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(175, 75)
        Me.GroupBox1.TabIndex = 121
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sistema di riferimento"
        '
        'OpSisLib
        '
        Me.OpSisLib.AutoSize = True
        Me.OpSisLib.Location = New System.Drawing.Point(6, 48)
        Me.OpSisLib.Name = "OpSisLib"
        Me.OpSisLib.Size = New System.Drawing.Size(140, 17)
        Me.OpSisLib.TabIndex = 1
        Me.OpSisLib.Text = "Sistema da libretto attivo"
        Me.OpSisLib.UseVisualStyleBackColor = True
        '
        'OpSisUTM
        '
        Me.OpSisUTM.AutoSize = True
        Me.OpSisUTM.Checked = True
        Me.OpSisUTM.Location = New System.Drawing.Point(6, 25)
        Me.OpSisUTM.Name = "OpSisUTM"
        Me.OpSisUTM.Size = New System.Drawing.Size(89, 17)
        Me.OpSisUTM.TabIndex = 0
        Me.OpSisUTM.TabStop = True
        Me.OpSisUTM.Text = "Sistema UTM"
        Me.OpSisUTM.UseVisualStyleBackColor = True
        '
        'LblIstruz
        '
        Me.LblIstruz.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblIstruz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblIstruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIstruz.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblIstruz.Location = New System.Drawing.Point(947, 39)
        Me.LblIstruz.Name = "LblIstruz"
        Me.LblIstruz.Size = New System.Drawing.Size(175, 40)
        Me.LblIstruz.TabIndex = 122
        Me.LblIstruz.Text = "Inquadra la zona e premi il" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "pulsante 'Ge" &
    "nera DTM' ..."
        Me.LblIstruz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GridEstOvest
        '
        Me.GridEstOvest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GridEstOvest.FormattingEnabled = True
        Me.GridEstOvest.Location = New System.Drawing.Point(947, 402)
        Me.GridEstOvest.Name = "GridEstOvest"
        Me.GridEstOvest.Size = New System.Drawing.Size(100, 21)
        Me.GridEstOvest.TabIndex = 123
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(947, 386)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 13)
        Me.Label1.TabIndex = 124
        Me.Label1.Text = "Elementi griglia Est - Ovest :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(947, 440)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 13)
        Me.Label2.TabIndex = 126
        Me.Label2.Text = "Elementi griglia Nord - Sud :"
        '
        'GridNordSud
        '
        Me.GridNordSud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GridNordSud.FormattingEnabled = True
        Me.GridNordSud.Location = New System.Drawing.Point(947, 456)
        Me.GridNordSud.Name = "GridNordSud"
        Me.GridNordSud.Size = New System.Drawing.Size(100, 21)
        Me.GridNordSud.TabIndex = 125
        '
        'BtnInter
        '
        Me.BtnInter.Image = CType(resources.GetObject("BtnInter.Image"), System.Drawing.Image)
        Me.BtnInter.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInter.Location = New System.Drawing.Point(947, 142)
        Me.BtnInter.Name = "BtnInter"
        Me.BtnInter.Size = New System.Drawing.Size(175, 46)
        Me.BtnInter.TabIndex = 127
        Me.BtnInter.Text = "&Interrompi"
        Me.BtnInter.UseVisualStyleBackColor = True
        Me.BtnInter.Visible = False
        '
        'BtnInfo
        '
        Me.BtnInfo.Image = CType(resources.GetObject("BtnInfo.Image"), System.Drawing.Image)
        Me.BtnInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfo.Location = New System.Drawing.Point(947, 495)
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Size = New System.Drawing.Size(175, 46)
        Me.BtnInfo.TabIndex = 128
        Me.BtnInfo.Text = "I&nformazioni griglia"
        Me.BtnInfo.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.OpQtELL)
        Me.GroupBox2.Controls.Add(Me.OpQtSLM)
        Me.GroupBox2.Location = New System.Drawing.Point(947, 279)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(175, 91)
        Me.GroupBox2.TabIndex = 129
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Altimetria"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(117, 13)
        Me.Label3.TabIndex = 125
        Me.Label3.Text = "( Solo territorio Italiano )"
        '
        'OpQtELL
        '
        Me.OpQtELL.AutoSize = True
        Me.OpQtELL.Location = New System.Drawing.Point(6, 48)
        Me.OpQtELL.Name = "OpQtELL"
        Me.OpQtELL.Size = New System.Drawing.Size(141, 17)
        Me.OpQtELL.TabIndex = 1
        Me.OpQtELL.Text = "Utilizza quota ellissoidica"
        Me.OpQtELL.UseVisualStyleBackColor = True
        '
        'OpQtSLM
        '
        Me.OpQtSLM.AutoSize = True
        Me.OpQtSLM.Checked = True
        Me.OpQtSLM.Location = New System.Drawing.Point(6, 25)
        Me.OpQtSLM.Name = "OpQtSLM"
        Me.OpQtSLM.Size = New System.Drawing.Size(115, 17)
        Me.OpQtSLM.TabIndex = 0
        Me.OpQtSLM.TabStop = True
        Me.OpQtSLM.Text = "Utilizza quota s.l.m."
        Me.OpQtSLM.UseVisualStyleBackColor = True
        '
        'BtnZoomRil
        '
        Me.BtnZoomRil.Image = CType(resources.GetObject("BtnZoomRil.Image"), System.Drawing.Image)
        Me.BtnZoomRil.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnZoomRil.Location = New System.Drawing.Point(527, 6)
        Me.BtnZoomRil.Name = "BtnZoomRil"
        Me.BtnZoomRil.Size = New System.Drawing.Size(120, 26)
        Me.BtnZoomRil.TabIndex = 130
        Me.BtnZoomRil.Text = "Zoom su rilievo"
        Me.BtnZoomRil.UseVisualStyleBackColor = True
        '
        'BtnInfoGoog
        '
        Me.BtnInfoGoog.Image = CType(resources.GetObject("BtnInfoGoog.Image"), System.Drawing.Image)
        Me.BtnInfoGoog.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfoGoog.Location = New System.Drawing.Point(687, 43)
        Me.BtnInfoGoog.Name = "BtnInfoGoog"
        Me.BtnInfoGoog.Size = New System.Drawing.Size(250, 26)
        Me.BtnInfoGoog.TabIndex = 131
        Me.BtnInfoGoog.Text = "Attenzione: Google API Key non inserita"
        Me.BtnInfoGoog.UseVisualStyleBackColor = True
        '
        'frmDTM_maps
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1134, 669)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnInfoGoog)
        Me.Controls.Add(Me.BtnZoomRil)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.BtnInfo)
        Me.Controls.Add(Me.BtnInter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GridNordSud)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GridEstOvest)
        Me.Controls.Add(Me.LblIstruz)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.BtnDTM)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.TxtLocGoogle)
        Me.Controls.Add(Me.BtnFinLocGoogle)
        Me.Controls.Add(Me.BtnReloadGoogle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmDTM_maps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Genera DTM da mappa Google"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtLocGoogle As System.Windows.Forms.TextBox
    Friend WithEvents BtnFinLocGoogle As System.Windows.Forms.Button
    Friend WithEvents BtnReloadGoogle As System.Windows.Forms.Button
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents BtnDTM As System.Windows.Forms.Button
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents OpSisLib As System.Windows.Forms.RadioButton
    Friend WithEvents OpSisUTM As System.Windows.Forms.RadioButton
    Friend WithEvents LblIstruz As System.Windows.Forms.Label
    Friend WithEvents GridEstOvest As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GridNordSud As System.Windows.Forms.ComboBox
    Friend WithEvents BtnInter As System.Windows.Forms.Button
    Friend WithEvents BtnInfo As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents OpQtELL As System.Windows.Forms.RadioButton
    Friend WithEvents OpQtSLM As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As Label
    Friend WithEvents BtnZoomRil As Button
    Friend WithEvents BtnInfoGoog As Button
End Class
