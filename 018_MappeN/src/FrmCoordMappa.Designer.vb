<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCoordMappa
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GMapControl = New GMap.NET.WindowsForms.GMapControl()
        Me.ListMappe = New System.Windows.Forms.ComboBox()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.LblLL = New System.Windows.Forms.Label()
        Me.LblPunto = New System.Windows.Forms.Label()
        Me.LblQuota = New System.Windows.Forms.Label()
        Me.TxtQuota = New System.Windows.Forms.TextBox()
        Me.BtnConferma = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'GMapControl
        '
        Me.GMapControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GMapControl.EmptyTileColor = System.Drawing.Color.Navy
        Me.GMapControl.Location = New System.Drawing.Point(6, 65)
        Me.GMapControl.MarkersEnabled = True
        Me.GMapControl.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionAndCenter
        Me.GMapControl.Name = "GMapControl"
        Me.GMapControl.ScaleMode = GMap.NET.WindowsForms.ScaleModes.Integer
        Me.GMapControl.Size = New System.Drawing.Size(788, 489)
        Me.GMapControl.TabIndex = 0
        '
        'ListMappe
        '
        Me.ListMappe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListMappe.Location = New System.Drawing.Point(10, 28)
        Me.ListMappe.Name = "ListMappe"
        Me.ListMappe.Size = New System.Drawing.Size(150, 21)
        Me.ListMappe.TabIndex = 1
        '
        'LblTit1
        '
        Me.LblTit1.AutoSize = True
        Me.LblTit1.Location = New System.Drawing.Point(10, 10)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Text = "Lista mappe :"
        '
        'LblLL
        '
        Me.LblLL.AutoSize = True
        Me.LblLL.Location = New System.Drawing.Point(170, 10)
        Me.LblLL.Name = "LblLL"
        Me.LblLL.Text = "( Lat = ... ; Lon = ... )"
        '
        'LblPunto
        '
        Me.LblPunto.AutoSize = True
        Me.LblPunto.Location = New System.Drawing.Point(170, 32)
        Me.LblPunto.Name = "LblPunto"
        Me.LblPunto.Text = "Fare click sulla mappa per scegliere il punto"
        '
        'LblQuota
        '
        Me.LblQuota.AutoSize = True
        Me.LblQuota.Location = New System.Drawing.Point(480, 10)
        Me.LblQuota.Name = "LblQuota"
        Me.LblQuota.Text = "Quota s.l.m. (m) :"
        '
        'TxtQuota
        '
        Me.TxtQuota.Location = New System.Drawing.Point(480, 28)
        Me.TxtQuota.Name = "TxtQuota"
        Me.TxtQuota.Size = New System.Drawing.Size(80, 20)
        Me.TxtQuota.TabIndex = 2
        Me.TxtQuota.Text = "0"
        '
        'BtnConferma
        '
        Me.BtnConferma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnConferma.Enabled = False
        Me.BtnConferma.Location = New System.Drawing.Point(570, 10)
        Me.BtnConferma.Name = "BtnConferma"
        Me.BtnConferma.Size = New System.Drawing.Size(110, 45)
        Me.BtnConferma.TabIndex = 3
        Me.BtnConferma.Text = "Conferma"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAnnulla.Location = New System.Drawing.Point(684, 10)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(110, 45)
        Me.BtnAnnulla.TabIndex = 4
        Me.BtnAnnulla.Text = "Annulla"
        '
        'FrmCoordMappa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 560)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnConferma)
        Me.Controls.Add(Me.TxtQuota)
        Me.Controls.Add(Me.LblQuota)
        Me.Controls.Add(Me.LblPunto)
        Me.Controls.Add(Me.LblLL)
        Me.Controls.Add(Me.LblTit1)
        Me.Controls.Add(Me.ListMappe)
        Me.Controls.Add(Me.GMapControl)
        Me.MinimizeBox = False
        Me.Name = "FrmCoordMappa"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Coordinate da mappa"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents GMapControl As GMap.NET.WindowsForms.GMapControl
    Friend WithEvents ListMappe As ComboBox
    Friend WithEvents LblTit1 As Label
    Friend WithEvents LblLL As Label
    Friend WithEvents LblPunto As Label
    Friend WithEvents LblQuota As Label
    Friend WithEvents TxtQuota As TextBox
    Friend WithEvents BtnConferma As Button
    Friend WithEvents BtnAnnulla As Button
End Class
