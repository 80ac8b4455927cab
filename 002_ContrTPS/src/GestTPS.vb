' Shows the two modal dialogs of the staking workflow and carries values between caller and form.
' The settings dialog is filled from the ByRef arguments, and after it closes its fields are read
' back into those same arguments. The report dialog is given a staking file and two folders, and
' then it works on its own.
Imports System.Windows.Forms
Public Class GestTPS

    Public Sub New()
    End Sub

    Public Sub ImpostazioniTracciamento(ByRef HStaz As Single, ByRef HPri As Single, ByRef Si3D As Boolean, ByRef IstrVocal As Boolean, ByRef AnnullaCfg As Boolean, ByVal TabletMode As Boolean)
        Dim FrmTracc As frm_config = New frm_config
        FrmTracc.TabletMode = TabletMode
        ' ToString follows the current culture, so a decimal comma is turned into a dot. Val later
        ' reads only a dot as the decimal separator. For example, 1,5 is written as "1.5" and read
        ' back as 1.5.
        FrmTracc.TxtHstaz.Text = HStaz.ToString.Trim.Replace(",", ".")
        FrmTracc.TxtHPrisma.Text = HPri.ToString.Trim.Replace(",", ".")
        FrmTracc.OpIstrVocal.Checked = IstrVocal
        FrmTracc.OpPIcch3D.Checked = Si3D
        FrmTracc.ShowDialog()
        ' AnnullaCfg is copied first, but the other values below are still written back whether or
        ' not it is set. Callers must check it to tell a cancelled dialog apart.
        AnnullaCfg = FrmTracc.AnnullaCfg
        ' Val returns 0 for text that does not start with a number; a typed comma becomes a dot.
        HStaz = Val(FrmTracc.TxtHstaz.Text.Replace(",", "."))
        HPri = Val(FrmTracc.TxtHPrisma.Text.Replace(",", "."))
        Si3D = FrmTracc.OpPIcch3D.Checked
        IstrVocal = FrmTracc.OpIstrVocal.Checked
        FrmTracc.Dispose()
    End Sub

    Public Sub RapportoTracciamento(ByVal FileRapp As String, ByVal ThpResDir As String, ByVal ThpTempDir As String, ByVal TabletMode As Boolean)
        ' TabletMode and the three paths must be set before ShowDialog, because the form's Load
        ' handler reads them.
        Dim Frm_rapp As New ContrTPS.frm_rapp_tracc
        Frm_rapp.TabletMode = TabletMode
        Frm_rapp.FileTracc = FileRapp
        Frm_rapp.ThpResDir = ThpResDir
        Frm_rapp.ThpTempDir = ThpTempDir
        Frm_rapp.ShowDialog()
        Frm_rapp.Dispose()
    End Sub
End Class
