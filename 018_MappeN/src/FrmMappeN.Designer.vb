<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMappeN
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMappeN))
        Me.GMapControl = New GMap.NET.WindowsForms.GMapControl()
        Me.ListMappe = New System.Windows.Forms.ComboBox()
        Me.BtnCreaMappa = New System.Windows.Forms.Button()
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnInfo = New System.Windows.Forms.Button()
        Me.LblLL = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'GMapControl
        '
        Me.GMapControl.Bearing = 0!
        Me.GMapControl.CanDragMap = True
        Me.GMapControl.EmptyTileColor = System.Drawing.Color.Navy
        Me.GMapControl.GrayScaleMode = False
        Me.GMapControl.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShow
        Me.GMapControl.LevelsKeepInMemory = 5
        Me.GMapControl.Location = New System.Drawing.Point(6, 65)
        Me.GMapControl.MarkersEnabled = True
        Me.GMapControl.MaxZoom = 2
        Me.GMapControl.MinZoom = 2
        Me.GMapControl.MouseWheelZoomEnabled = True
        Me.GMapControl.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionAndCenter
        Me.GMapControl.Name = "GMapControl"
        Me.GMapControl.NegativeMode = False
        Me.GMapControl.PolygonsEnabled = True
        Me.GMapControl.RetryLoadTile = 0
        Me.GMapControl.RoutesEnabled = True
        Me.GMapControl.ScaleMode = GMap.NET.WindowsForms.ScaleModes.Integer
        Me.GMapControl.SelectedAreaFillColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GMapControl.ShowTileGridLines = False
        Me.GMapControl.Size = New System.Drawing.Size(943, 484)
        Me.GMapControl.TabIndex = 0
        Me.GMapControl.Zoom = 0R
        '
        'ListMappe
        '
        Me.ListMappe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListMappe.FormattingEnabled = True
        Me.ListMappe.Location = New System.Drawing.Point(483, 32)
        Me.ListMappe.Name = "ListMappe"
        Me.ListMappe.Size = New System.Drawing.Size(143, 21)
        Me.ListMappe.TabIndex = 1
        '
        'BtnCreaMappa
        '
        Me.BtnCreaMappa.Image = CType(resources.GetObject("BtnCreaMappa.Image"), System.Drawing.Image)
        Me.BtnCreaMappa.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCreaMappa.Location = New System.Drawing.Point(632, 10)
        Me.BtnCreaMappa.Name = "BtnCreaMappa"
        Me.BtnCreaMappa.Size = New System.Drawing.Size(130, 45)
        Me.BtnCreaMappa.TabIndex = 2
        Me.BtnCreaMappa.Text = "Crea mappa"
        Me.BtnCreaMappa.UseVisualStyleBackColor = True
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 10)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(652, 15)
        Me.lbl_istruz.TabIndex = 65
        Me.lbl_istruz.Text = "Selezionare l'area da esportare (ALT + click tasto sx mouse)¤e poi premere il pulsa" &
    "nte 'Crea mappa'"
        '
        'LblTit1
        '
        Me.LblTit1.AutoSize = True
        Me.LblTit1.BackColor = System.Drawing.Color.Transparent
        Me.LblTit1.Location = New System.Drawing.Point(483, 16)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Size = New System.Drawing.Size(70, 13)
        Me.LblTit1.TabIndex = 66
        Me.LblTit1.Text = "Lista mappe :"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(819, 10)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(130, 45)
        Me.BtnAnnulla.TabIndex = 67
        Me.BtnAnnulla.Text = "Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnInfo
        '
        Me.BtnInfo.Image = CType(resources.GetObject("BtnInfo.Image"), System.Drawing.Image)
        Me.BtnInfo.Location = New System.Drawing.Point(768, 10)
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Size = New System.Drawing.Size(45, 45)
        Me.BtnInfo.TabIndex = 68
        Me.BtnInfo.UseVisualStyleBackColor = True
        '
        'LblLL
        '
        Me.LblLL.AutoSize = True
        Me.LblLL.Location = New System.Drawing.Point(65, 47)
        Me.LblLL.Name = "LblLL"
        Me.LblLL.Size = New System.Drawing.Size(103, 13)
        Me.LblLL.TabIndex = 69
        Me.LblLL.Text = "( Lat = ... ; Lon = ... )"
        '
        'FrmMappeN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(957, 555)
        Me.Controls.Add(Me.LblLL)
        Me.Controls.Add(Me.BtnInfo)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.LblTit1)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnCreaMappa)
        Me.Controls.Add(Me.ListMappe)
        Me.Controls.Add(Me.GMapControl)
        Me.MinimizeBox = False
        Me.Name = "FrmMappeN"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mappe"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GMapControl As GMap.NET.WindowsForms.GMapControl
    Friend WithEvents ListMappe As ComboBox
    Friend WithEvents BtnCreaMappa As Button
    Friend WithEvents lbl_istruz As Label
    Friend WithEvents LblTit1 As Label
    Friend WithEvents BtnAnnulla As Button
    Friend WithEvents BtnInfo As Button
    Friend WithEvents LblLL As Label
End Class
