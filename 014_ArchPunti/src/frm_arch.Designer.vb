Partial Class frm_arch
    Inherits System.Windows.Forms.Form

    Friend WithEvents GridPunti As DataGridView
    Friend WithEvents LabelTit2 As Label
    Friend WithEvents LabelTit1 As Label
    Friend WithEvents ListTabelle As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents BtnAggTable As Button
    Friend WithEvents BtnCancArch As Button
    Friend WithEvents TxtNomeArch As TextBox
    Friend WithEvents BtnClose As Button
    Friend WithEvents BtnEspSel As Button
    Friend WithEvents BtnEspCoord As Button
    Friend WithEvents TxtFindPto As TextBox
    Friend WithEvents BtnFindPto As Button
    Friend WithEvents lblInfo As Label
    Friend WithEvents TabArch As TabPage
    Friend WithEvents TabMappa As TabPage
    Friend WithEvents LabelTit3 As Label
    Friend WithEvents TxtLocFind As TextBox
    Friend WithEvents BtnFinLoc As Button
    Friend WithEvents BtnReload As Button
    Friend WithEvents BtnEspMappa As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents ListPuntiMappa As CheckedListBox
    Friend WithEvents TabControl As TheIA.MenuTabControl
    Friend WithEvents OpExpLatLon As CheckBox
    Friend WithEvents BtnRenameArch As Button
    Friend WithEvents ListMappe As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TbGestArch As ToolStrip
    Friend WithEvents BtnAggRec As ToolStripButton
    Friend WithEvents BtnCancRec As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents BtnLatLong As ToolStripDropDownButton
    Friend WithEvents MnuLatLongWEB As ToolStripMenuItem
    Friend WithEvents MnuLatLongMappa As ToolStripMenuItem
    Friend WithEvents MnuLatLongManca As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents BtnPtiGoogleEarth As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents BtnAssImmagine As ToolStripButton
    Friend WithEvents BtnAssMonografia As ToolStripButton
    Friend WithEvents BtnInOut As ToolStripDropDownButton
    Friend WithEvents ImportaTAFToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImportaTabellaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents EsportaTabellaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpExpLatLonGrid As CheckBox
    Friend WithEvents GMapControl As GMap.NET.WindowsForms.GMapControl

    Private _FileEsp As String
    Private _Flag As Short

    Public Property FileEsp As String
        Get
            Return _FileEsp
        End Get
        Set(value As String)
            _FileEsp = value
        End Set
    End Property

    Public Property Flag As Short
        Get
            Return _Flag
        End Get
        Set(value As Short)
            _Flag = value
        End Set
    End Property
End Class
