Partial Class FrmTheIA
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form "

    Friend WithEvents MenuTabTheIA As MenuTabControl
    Friend WithEvents TabImmagini As TabPage
    Friend WithEvents TabGrid As TabPage
    Friend WithEvents TabMappa As TabPage
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ProgLoad As ProgressBar
    Friend WithEvents LblNumImg As Label
    Friend WithEvents PanelImg As FlowLayoutPanel
    Private WithEvents buttonCancel As Button
    Friend WithEvents BtnLoadProject As Button
    Friend WithEvents LblDirImg As Label
    Friend WithEvents TbImg As ToolStrip
    Friend WithEvents BtnSelNorm As ToolStripButton
    Friend WithEvents BtnPan As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents BtnZoomPiu As ToolStripButton
    Friend WithEvents BtnZoomMeno As ToolStripButton
    Friend WithEvents BtnZoomLim As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents BtnEditImg As ToolStripButton
    Friend WithEvents LblNomeFileImg As Label
    Friend WithEvents LblCoord As Label
    Friend WithEvents PicCad As PictureBox
    Friend WithEvents PanelPunti As Panel
    Friend WithEvents BtnConf As Button
    Friend WithEvents BtnClose As Button
    Friend WithEvents LblTit3 As Label
    Friend WithEvents LblTit2 As Label
    Friend WithEvents TbGCP As ToolStrip
    Friend WithEvents BtnInsPunto As ToolStripButton
    Friend WithEvents BtnCancPunto As ToolStripButton
    Friend WithEvents LblTit1 As Label
    Friend WithEvents ListMarker As ListView
    Friend WithEvents LblInitTheIA As Label
    Friend WithEvents GMapControl As GMap.NET.WindowsForms.GMapControl
    Friend WithEvents TbCmdMappa As ToolStrip
    Friend WithEvents BtnZoomP As ToolStripButton
    Friend WithEvents BtnZoomM As ToolStripButton
    Friend WithEvents ListMappe As ToolStripComboBox
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents LblLL As ToolStripLabel
    Friend WithEvents LblProgetto As Label
    Friend WithEvents TbCmdGrid As ToolStrip
    Friend WithEvents BtnExpPunti As ToolStripButton
    Friend WithEvents GridPunti As DataGridView
    Friend WithEvents TxtNomeP As TextBox
    Friend WithEvents TxtDescrP As TextBox
    Friend WithEvents LblTit6 As Label
    Friend WithEvents TxtTollIperdet As TextBox
    Friend WithEvents LblTit5 As Label
    Friend WithEvents TxtCodeP As TextBox
    Friend WithEvents LblTit4 As Label
    Friend WithEvents BtnCancPti As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
#End Region
End Class
