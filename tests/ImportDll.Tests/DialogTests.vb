Imports System.IO
Imports Xunit

''' <summary>The dialog's guided-procedure and device-folder buttons.</summary>
Public Class DialogTests

    Public Sub New()
        TestHost.Init()
        Dim common = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "DrasanexN")
        If Not Directory.Exists(Path.Combine(common, "Strumenti")) Then
            Directory.CreateDirectory(common)
            Process.Start("ln", "-s """ & Path.Combine(TestHost.ResDir, "DrasanexN", "Strumenti") & """ """ & Path.Combine(common, "Strumenti") & """").WaitForExit()
        End If
    End Sub

    <Theory>
    <InlineData("Obsato Cube-a file PD", 2)>
    <InlineData("CHCNAV LandStar file DB", 8)>
    Public Sub GuidedProcedureClosesWithTheDeviceFormToOpen(formato As String, atteso As Short)
        Dim f As ImportDll.ThImport = Nothing
        Dim tmp = NewTemp()
        Using dlg As New ImportDll.ThImport With {.ThpTempDir = tmp, .ThpResDir = TestHost.ResDir, .FileTHR = Path.Combine(tmp, "out.thr"), .Modo = 1}
            TestHost.OnNextForm(Sub(frm)
                                    SelectFormat(frm, formato)
                                    Click(frm, "BtnProcGuid")
                                    If frm.Visible Then frm.Close()
                                End Sub)
            dlg.ShowDialog()
            Assert.Equal(atteso, dlg.NumProcGuidata)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceFoldersOpenFromTheDialog()
        Dim opened As String = Nothing
        WithThImport(NewTemp(), 1, Sub(frm)
                                       TestHost.OnNextForm(Sub(d)
                                                               opened = d.GetType().Name
                                                               d.Close()
                                                           End Sub)
                                       Click(frm, "BtnCfgDir")
                                   End Sub)
        Assert.Equal("FrmCfgDir", opened)
    End Sub
End Class
