Imports System.IO
Imports Xunit

''' <summary>A TAF archive downloaded as a zip, unpacked, and one municipality imported as an archive.</summary>
Public Class TafImportTests
    Implements IDisposable
    Private res, tmp As String
    Private ReadOnly work As String

    Public Sub New()
        TestHost.Init()
        work = NewWorkDir(res, tmp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(work, True)
    End Sub

    <Fact>
    Public Sub DownloadsUnzipsAndImportsOneMunicipality()
        ' The download server is stood in by a file URL to the example zip.
        Dim zip = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "examples", "taf_esempio.zip")
        ' urltaf.dat holds name;URL lines. A file URI makes the download read the local example
        ' zip.
        File.WriteAllText(Path.Combine(res, "Taf", "urltaf.dat"), "Esempio;" & New Uri(zip).AbsoluteUri & vbCrLf)
        ' taf is set by the first handler so that the later polling condition can reach the form;
        ' it is Nothing until frmTAFWeb opens, which is why the condition checks it first.
        Dim taf As frmTAFWeb = Nothing
        RunArchive(res, tmp, 4, Sub(f)
                                    WhenForm(Function(x) TypeOf x Is frmTAFWeb,
                                             Sub(x)
                                                 taf = CType(x, frmTAFWeb)
                                                 ' The message the download shows at its end is
                                                 ' closed once it appears, so the list can fill
                                                 ' without anyone clicking.
                                                 CloseNextMessage()
                                                 Find(Of Button)(taf, "btnDownload").PerformClick()
                                             End Sub)
                                    ' A Func lets Find run again on each poll, once taf exists.
                                    Dim list As Func(Of ListView) = Function() Find(Of ListView)(taf, "ListDis")
                                    ' The district list fills only after the zip is unpacked, so
                                    ' selecting waits until it has items.
                                    WhenTrue(Function() taf IsNot Nothing AndAlso list().Items.Count > 0,
                                             Sub()
                                                 list().Items(0).Selected = True
                                                 ' The code is typed in lower case, and the table
                                                 ' queried afterwards is B002.
                                                 Find(Of TextBox)(taf, "TxtCodeCom").Text = "b002"
                                                 Find(Of Button)(taf, "BtnImpComune").PerformClick()
                                             End Sub)
                                    ' This click opens frmTAFWeb modally; the handlers queued
                                    ' above run inside it.
                                    Item(Find(Of ToolStrip)(f, "TbGestArch"), "ImportaTAFToolStripMenuItem").PerformClick()
                                    f.Close()
                                End Sub)
        Assert.True(File.Exists(Path.Combine(res, "Taf", "esempio.taf")))
        ' The downloaded zip in tmp is gone after unpacking, while esempio.taf stays in the Taf
        ' folder.
        Assert.False(File.Exists(Path.Combine(tmp, "filetaf.zip")))
        ' Only the B002 lines; names from sheet, map code (1005 -> A05 + digit) and the altimetric flag.
        Assert.Equal({"PF01/0120/B002|-1520.75|5034120.50|210.40|Spigolo fabbricato|Particella : 101|50",
                      "PF02/0120/B0021|-1210.30|5034410.10|215.10|Croce su masso;altimetrico = caposaldo|Particella : 102|30",
                      "PF03/A050/B002|-980.05|5033870.00|0|Cippo confine|Particella : 340|50"},
                     Query(res, "SELECT nome,cx,cy,cz,descr,nota,prec FROM B002"))
    End Sub
End Class
