<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTAFWGS84
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListFile = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtToll = New System.Windows.Forms.TextBox()
        Me.OpCalcNew = New System.Windows.Forms.CheckBox()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 15)
        Me.Label1.Text = "File TAF con coordinate WGS84"
        '
        'ListFile
        '
        Me.ListFile.Location = New System.Drawing.Point(6, 24)
        Me.ListFile.Name = "ListFile"
        Me.ListFile.Size = New System.Drawing.Size(320, 160)
        Me.ListFile.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 195)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(230, 15)
        Me.Label2.Text = "Scarto massimo (m)"
        '
        'TxtToll
        '
        Me.TxtToll.Location = New System.Drawing.Point(246, 192)
        Me.TxtToll.Name = "TxtToll"
        Me.TxtToll.Size = New System.Drawing.Size(80, 20)
        Me.TxtToll.TabIndex = 1
        Me.TxtToll.Text = "50"
        '
        'OpCalcNew
        '
        Me.OpCalcNew.Location = New System.Drawing.Point(6, 220)
        Me.OpCalcNew.Name = "OpCalcNew"
        Me.OpCalcNew.Size = New System.Drawing.Size(320, 20)
        Me.OpCalcNew.TabIndex = 2
        Me.OpCalcNew.Text = "Ricalcola anche i punti con Lat/Long"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Location = New System.Drawing.Point(76, 250)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(120, 40)
        Me.BtnAnnulla.TabIndex = 4
        Me.BtnAnnulla.Text = "&Annulla"
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(206, 250)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(120, 40)
        Me.BtnOk.TabIndex = 3
        Me.BtnOk.Text = "&OK"
        '
        'frmTAFWGS84
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ClientSize = New System.Drawing.Size(334, 296)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtToll)
        Me.Controls.Add(Me.OpCalcNew)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnOk)
        Me.Name = "frmTAFWGS84"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Lat/Long WGS84 da file TAF"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListFile As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtToll As System.Windows.Forms.TextBox
    Friend WithEvents OpCalcNew As System.Windows.Forms.CheckBox
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
End Class
