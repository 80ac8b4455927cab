<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRelConfini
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRelConfini))
        Me.TabRelazioni = New System.Windows.Forms.TabControl()
        Me.TabRelTipo1 = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtNameRel1 = New System.Windows.Forms.TextBox()
        Me.ListRel1 = New System.Windows.Forms.ListView()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TabRelTipo2 = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtNameRel2 = New System.Windows.Forms.TextBox()
        Me.ListRel2 = New System.Windows.Forms.ListView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabRelTipo3 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtNameRel3 = New System.Windows.Forms.TextBox()
        Me.ListRel3 = New System.Windows.Forms.ListView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabRelTipo4 = New System.Windows.Forms.TabPage()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtNameRel4 = New System.Windows.Forms.TextBox()
        Me.ListRel4 = New System.Windows.Forms.ListView()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnAnnulla = New System.Windows.Forms.Button()
        Me.BtnEdirRel = New System.Windows.Forms.Button()
        Me.BtnNewRel = New System.Windows.Forms.Button()
        Me.BtnCancRel = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabRelazioni.SuspendLayout()
        Me.TabRelTipo1.SuspendLayout()
        Me.TabRelTipo2.SuspendLayout()
        Me.TabRelTipo3.SuspendLayout()
        Me.TabRelTipo4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabRelazioni
        '
        Me.TabRelazioni.Controls.Add(Me.TabRelTipo1)
        Me.TabRelazioni.Controls.Add(Me.TabRelTipo2)
        Me.TabRelazioni.Controls.Add(Me.TabRelTipo3)
        Me.TabRelazioni.Controls.Add(Me.TabRelTipo4)
        Me.TabRelazioni.HotTrack = True
        Me.TabRelazioni.ItemSize = New System.Drawing.Size(74, 22)
        Me.TabRelazioni.Location = New System.Drawing.Point(7, 28)
        Me.TabRelazioni.Name = "TabRelazioni"
        Me.TabRelazioni.SelectedIndex = 0
        Me.TabRelazioni.Size = New System.Drawing.Size(521, 304)
        Me.TabRelazioni.TabIndex = 0
        '
        'TabRelTipo1
        '
        Me.TabRelTipo1.AccessibleName = "TabRelTipo1"
        Me.TabRelTipo1.Controls.Add(Me.Label1)
        Me.TabRelTipo1.Controls.Add(Me.TxtNameRel1)
        Me.TabRelTipo1.Controls.Add(Me.ListRel1)
        Me.TabRelTipo1.Controls.Add(Me.Label18)
        Me.TabRelTipo1.Location = New System.Drawing.Point(4, 27)
        Me.TabRelTipo1.Name = "TabRelTipo1"
        Me.TabRelTipo1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRelTipo1.Size = New System.Drawing.Size(513, 273)
        Me.TabRelTipo1.TabIndex = 0
        Me.TabRelTipo1.Text = "Mappa raster "
        Me.TabRelTipo1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 249)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Nome relazione ="
        '
        'TxtNameRel1
        '
        Me.TxtNameRel1.Location = New System.Drawing.Point(101, 246)
        Me.TxtNameRel1.Name = "TxtNameRel1"
        Me.TxtNameRel1.Size = New System.Drawing.Size(405, 20)
        Me.TxtNameRel1.TabIndex = 37
        '
        'ListRel1
        '
        Me.ListRel1.HideSelection = False
        Me.ListRel1.Location = New System.Drawing.Point(6, 24)
        Me.ListRel1.Name = "ListRel1"
        Me.ListRel1.Size = New System.Drawing.Size(500, 216)
        Me.ListRel1.TabIndex = 36
        Me.ListRel1.UseCompatibleStateImageBehavior = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label18.Location = New System.Drawing.Point(6, 6)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(500, 15)
        Me.Label18.TabIndex = 35
        Me.Label18.Text = "Lista relazioni tecniche tipo"
        '
        'TabRelTipo2
        '
        Me.TabRelTipo2.AccessibleName = "TabRelTipo2"
        Me.TabRelTipo2.Controls.Add(Me.Label2)
        Me.TabRelTipo2.Controls.Add(Me.TxtNameRel2)
        Me.TabRelTipo2.Controls.Add(Me.ListRel2)
        Me.TabRelTipo2.Controls.Add(Me.Label3)
        Me.TabRelTipo2.Location = New System.Drawing.Point(4, 27)
        Me.TabRelTipo2.Name = "TabRelTipo2"
        Me.TabRelTipo2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRelTipo2.Size = New System.Drawing.Size(513, 273)
        Me.TabRelTipo2.TabIndex = 1
        Me.TabRelTipo2.Text = "Mappa vettoriale"
        Me.TabRelTipo2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 249)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Nome relazione ="
        '
        'TxtNameRel2
        '
        Me.TxtNameRel2.Location = New System.Drawing.Point(101, 246)
        Me.TxtNameRel2.Name = "TxtNameRel2"
        Me.TxtNameRel2.Size = New System.Drawing.Size(405, 20)
        Me.TxtNameRel2.TabIndex = 41
        '
        'ListRel2
        '
        Me.ListRel2.HideSelection = False
        Me.ListRel2.Location = New System.Drawing.Point(6, 24)
        Me.ListRel2.Name = "ListRel2"
        Me.ListRel2.Size = New System.Drawing.Size(500, 216)
        Me.ListRel2.TabIndex = 40
        Me.ListRel2.UseCompatibleStateImageBehavior = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label3.Location = New System.Drawing.Point(6, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(500, 15)
        Me.Label3.TabIndex = 39
        Me.Label3.Text = "Lista relazioni tecniche tipo"
        '
        'TabRelTipo3
        '
        Me.TabRelTipo3.AccessibleName = "TabRelTipo3"
        Me.TabRelTipo3.Controls.Add(Me.Label5)
        Me.TabRelTipo3.Controls.Add(Me.TxtNameRel3)
        Me.TabRelTipo3.Controls.Add(Me.ListRel3)
        Me.TabRelTipo3.Controls.Add(Me.Label6)
        Me.TabRelTipo3.Location = New System.Drawing.Point(4, 27)
        Me.TabRelTipo3.Name = "TabRelTipo3"
        Me.TabRelTipo3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRelTipo3.Size = New System.Drawing.Size(513, 273)
        Me.TabRelTipo3.TabIndex = 2
        Me.TabRelTipo3.Text = "Mappa per allineamenti"
        Me.TabRelTipo3.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 249)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 13)
        Me.Label5.TabIndex = 42
        Me.Label5.Text = "Nome relazione ="
        '
        'TxtNameRel3
        '
        Me.TxtNameRel3.Location = New System.Drawing.Point(101, 246)
        Me.TxtNameRel3.Name = "TxtNameRel3"
        Me.TxtNameRel3.Size = New System.Drawing.Size(405, 20)
        Me.TxtNameRel3.TabIndex = 41
        '
        'ListRel3
        '
        Me.ListRel3.HideSelection = False
        Me.ListRel3.Location = New System.Drawing.Point(6, 24)
        Me.ListRel3.Name = "ListRel3"
        Me.ListRel3.Size = New System.Drawing.Size(500, 216)
        Me.ListRel3.TabIndex = 40
        Me.ListRel3.UseCompatibleStateImageBehavior = False
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label6.Location = New System.Drawing.Point(6, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(500, 15)
        Me.Label6.TabIndex = 39
        Me.Label6.Text = "Lista relazioni tecniche tipo"
        '
        'TabRelTipo4
        '
        Me.TabRelTipo4.AccessibleName = "TabRelTipo4"
        Me.TabRelTipo4.Controls.Add(Me.Label7)
        Me.TabRelTipo4.Controls.Add(Me.TxtNameRel4)
        Me.TabRelTipo4.Controls.Add(Me.ListRel4)
        Me.TabRelTipo4.Controls.Add(Me.Label8)
        Me.TabRelTipo4.Location = New System.Drawing.Point(4, 27)
        Me.TabRelTipo4.Name = "TabRelTipo4"
        Me.TabRelTipo4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabRelTipo4.Size = New System.Drawing.Size(513, 273)
        Me.TabRelTipo4.TabIndex = 3
        Me.TabRelTipo4.Text = "Tipo redatto con Circ. 2/88"
        Me.TabRelTipo4.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 249)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(89, 13)
        Me.Label7.TabIndex = 46
        Me.Label7.Text = "Nome relazione ="
        '
        'TxtNameRel4
        '
        Me.TxtNameRel4.Location = New System.Drawing.Point(101, 246)
        Me.TxtNameRel4.Name = "TxtNameRel4"
        Me.TxtNameRel4.Size = New System.Drawing.Size(405, 20)
        Me.TxtNameRel4.TabIndex = 45
        '
        'ListRel4
        '
        Me.ListRel4.HideSelection = False
        Me.ListRel4.Location = New System.Drawing.Point(6, 24)
        Me.ListRel4.Name = "ListRel4"
        Me.ListRel4.Size = New System.Drawing.Size(500, 216)
        Me.ListRel4.TabIndex = 44
        Me.ListRel4.UseCompatibleStateImageBehavior = False
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label8.Location = New System.Drawing.Point(6, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(500, 15)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "Lista relazioni tecniche tipo"
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Image = CType(resources.GetObject("btnAnnulla.Image"), System.Drawing.Image)
        Me.btnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAnnulla.Location = New System.Drawing.Point(534, 287)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(150, 45)
        Me.btnAnnulla.TabIndex = 17
        Me.btnAnnulla.Text = "A&nnulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnEdirRel
        '
        Me.BtnEdirRel.Image = CType(resources.GetObject("BtnEdirRel.Image"), System.Drawing.Image)
        Me.BtnEdirRel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnEdirRel.Location = New System.Drawing.Point(534, 50)
        Me.BtnEdirRel.Name = "BtnEdirRel"
        Me.BtnEdirRel.Size = New System.Drawing.Size(150, 45)
        Me.BtnEdirRel.TabIndex = 18
        Me.BtnEdirRel.Text = "&Modifica relazione"
        Me.BtnEdirRel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEdirRel.UseVisualStyleBackColor = True
        '
        'BtnNewRel
        '
        Me.BtnNewRel.Image = CType(resources.GetObject("BtnNewRel.Image"), System.Drawing.Image)
        Me.BtnNewRel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnNewRel.Location = New System.Drawing.Point(534, 101)
        Me.BtnNewRel.Name = "BtnNewRel"
        Me.BtnNewRel.Size = New System.Drawing.Size(150, 45)
        Me.BtnNewRel.TabIndex = 19
        Me.BtnNewRel.Text = "&Nuova relazione"
        Me.BtnNewRel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnNewRel.UseVisualStyleBackColor = True
        '
        'BtnCancRel
        '
        Me.BtnCancRel.Image = CType(resources.GetObject("BtnCancRel.Image"), System.Drawing.Image)
        Me.BtnCancRel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancRel.Location = New System.Drawing.Point(534, 152)
        Me.BtnCancRel.Name = "BtnCancRel"
        Me.BtnCancRel.Size = New System.Drawing.Size(150, 45)
        Me.BtnCancRel.TabIndex = 20
        Me.BtnCancRel.Text = "&Cancella relazione"
        Me.BtnCancRel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCancRel.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(520, 17)
        Me.Label4.TabIndex = 43
        Me.Label4.Text = "Relazioni tecniche per confine determinato da ..."
        '
        'FrmRelConfini
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(690, 337)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.BtnCancRel)
        Me.Controls.Add(Me.BtnNewRel)
        Me.Controls.Add(Me.BtnEdirRel)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.TabRelazioni)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmRelConfini"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Relazioni tecniche di riconfinamento"
        Me.TabRelazioni.ResumeLayout(False)
        Me.TabRelTipo1.ResumeLayout(False)
        Me.TabRelTipo1.PerformLayout()
        Me.TabRelTipo2.ResumeLayout(False)
        Me.TabRelTipo2.PerformLayout()
        Me.TabRelTipo3.ResumeLayout(False)
        Me.TabRelTipo3.PerformLayout()
        Me.TabRelTipo4.ResumeLayout(False)
        Me.TabRelTipo4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabRelTipo1 As System.Windows.Forms.TabPage
    Friend WithEvents TabRelTipo2 As System.Windows.Forms.TabPage
    Friend WithEvents ListRel1 As System.Windows.Forms.ListView
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnEdirRel As System.Windows.Forms.Button
    Friend WithEvents BtnNewRel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtNameRel1 As System.Windows.Forms.TextBox
    Friend WithEvents BtnCancRel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtNameRel2 As System.Windows.Forms.TextBox
    Friend WithEvents ListRel2 As System.Windows.Forms.ListView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabRelTipo3 As System.Windows.Forms.TabPage
    Friend WithEvents TabRelTipo4 As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtNameRel3 As TextBox
    Friend WithEvents ListRel3 As ListView
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents TxtNameRel4 As TextBox
    Friend WithEvents ListRel4 As ListView
    Friend WithEvents Label8 As Label
    Friend WithEvents TabRelazioni As TabControl
End Class
