Imports System.IO
Imports EditCloud
Imports Xunit

''' <summary>
''' The editor, the CloudCompare dialog and the PointCab dialog opened as their caller opens them (public fields, then
''' ShowDialog), worked through their own buttons; CloudCompareEXE is stubs/CloudCompare, LSDSDKExe stubs/PointCab.
''' </summary>
Public Class EditCloudTests
    Implements IDisposable

    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly tmp As String = Path.Combine(Path.GetTempPath(), "editcloud_test_" & Guid.NewGuid().ToString("N"))

    ''' <summary>The colour table is read beside the running program, here the test host, so it is put there for the test.</summary>
    Private ReadOnly cadrgb As String = Path.Combine(Application.StartupPath, "cadrgb.txt")
    Private ReadOnly placed As Boolean

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(tmp)
        If Not File.Exists(cadrgb) Then File.Copy(Path.Combine(bin, "cadrgb.txt"), cadrgb) : placed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(tmp, True)
        If placed Then File.Delete(cadrgb)
    End Sub

    ''' <summary>40 points on a line (x = i, y = 2i, z = i / 10), coloured by index, origin 1000/2000/100.</summary>
    Private Shared Function NewEditor() As FrmEditNuv
        Dim f As New FrmEditNuv(3, True, 1, 0, 2, False, 100, 1000, 2000, 100, 1, 10, Color.Black, Color.White, False, 1)
        Dim n = 40
        ReDim f.Nxs(n), f.Nys(n), f.Nzs(n), f.NcolorOrig(n)
        For i = 1 To n
            f.Nxs(i) = i : f.Nys(i) = 2 * i : f.Nzs(i) = i / 10.0F
            f.NcolorOrig(i) = Color.FromArgb(i, 100, 200)
        Next
        f.NNump = n
        f.NMinX = 1001 : f.NMaxX = 1040 : f.NMinY = 2002 : f.NMaxY = 2080 : f.NMinZ = 100.1 : f.NMaxZ = 104
        Return f
    End Function

    Private Shared Sub Press(f As Form, name As String)
        For Each ts In AllControls(f).OfType(Of ToolStrip)()
            For Each it In ts.Items.OfType(Of ToolStripItem)().Where(Function(x) x.Name = name)
                it.PerformClick()
                Return
            Next
        Next
        Throw New ArgumentException(name)
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>Answers the next message box or input box: types text (if any) and presses the button captioned answer (Nothing: the accept button).</summary>
    Private Shared Sub Answer(answer As String, Optional text As String = Nothing, Optional seen As List(Of String) = Nothing)
        TestHost.OnNextForm(Sub(m)
                                ' Mono's message box paints its text, held in the field msgbox_text.
                                Dim msg = m.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                seen?.Add(If(msg?.GetValue(m), "").ToString() & " " & String.Join(" ", AllControls(m).Select(Function(c) c.Text)))
                                If text IsNot Nothing Then AllControls(m).OfType(Of TextBox)().First().Text = text
                                If answer Is Nothing Then
                                    m.AcceptButton.PerformClick()
                                Else
                                    AllControls(m).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = answer).PerformClick()
                                End If
                            End Sub)
    End Sub

    Private Shared Sub AnswerSave(file As String)
        TestHost.OnNextForm(Sub(dlg)
                                dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = file
                                dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                            End Sub)
    End Sub

    <Fact>
    Public Sub SelectionByPercentDeletedAndConfirmedCompactsTheArraysInPlace()
        Dim drawn As New HashSet(Of Integer)
        Using f = NewEditor()
            TestHost.OnNextForm(Sub(frm)
                                    ' Grid on, then "Gradazione altimetrica" with the absolute NMinZ/NMaxZ: redrawn, not thrown.
                                    Press(frm, "BtnGridOnOff")
                                    AllControls(frm).OfType(Of ToolStrip)().SelectMany(Function(ts) ts.Items.OfType(Of ToolStripComboBox)()).
                                        First(Function(c) c.Name = "ListColorNuv").SelectedIndex = 2
                                    Dim bmp = CType(GetType(FrmEditNuv).GetField("BufferBitmap3D", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm), Bitmap)
                                    drawn.UnionWith(From x In Enumerable.Range(0, bmp.Width) From y In Enumerable.Range(0, bmp.Height) Select bmp.GetPixel(x, y).ToArgb())
                                    Answer(Nothing, "50")
                                    Press(frm, "BtnselPerc")
                                    Press(frm, "BtnCancSel")
                                    Answer("Yes")
                                    Press(frm, "BtnConferma")
                                End Sub)
            f.ShowDialog()
            ' The lowest point (NMinZ) magenta, the highest in view (z 103.9, as the view is framed on the odd points)
            ' near the red end, and the grey grid.
            Assert.Contains(Color.FromArgb(255, 33, 0).ToArgb(), drawn)
            Assert.Contains(Color.Magenta.ToArgb(), drawn)
            Assert.Contains(Color.Gray.ToArgb(), drawn)
            ' 50 %: every other unselected point from index 25 on (25, 27 ... 39) is selected and deleted.
            Assert.Equal(32, f.NNump)
            Assert.Equal(32, f.Nxs.GetUpperBound(0))
            Assert.Equal({24.0F, 26.0F, 28.0F}, {f.Nxs(24), f.Nxs(25), f.Nxs(26)})
            Assert.Equal(52.0F, f.Nys(25))
            Assert.Equal(Color.FromArgb(40, 100, 200).ToArgb(), f.NcolorOrig(32).ToArgb())
            Assert.Equal("", f.FileNewCloud)
        End Using
    End Sub

    <Fact>
    Public Sub PercentSelectionAfterADeletionLeavesTheDeletedPointsOut()
        Using f = NewEditor()
            TestHost.OnNextForm(Sub(frm)
                                    Answer(Nothing, "50")
                                    Press(frm, "BtnselPerc")
                                    Press(frm, "BtnCancSel")
                                    ' The second 50 % runs over the gaps left by 25, 27 ... 39; clearing it must not bring them back.
                                    Answer(Nothing, "50")
                                    Press(frm, "BtnselPerc")
                                    Press(frm, "BtnAnnullaSel")
                                    Answer("Yes")
                                    Press(frm, "BtnConferma")
                                End Sub)
            f.ShowDialog()
            Assert.Equal(32, f.NNump)
            Assert.DoesNotContain(27.0F, f.Nxs)
        End Using
    End Sub

    <Fact>
    Public Sub NewCloudIsWrittenAsNuvWithTheOriginAdded()
        Dim nuv = Path.Combine(tmp, "new.nuv")
        Using f = NewEditor()
            TestHost.OnNextForm(Sub(frm)
                                    AllControls(frm).OfType(Of RadioButton)().First(Function(r) r.Name = "OpNewCloud").Checked = True
                                    Press(frm, "BtnInvertiSel")
                                    Press(frm, "BtnInvertiSel")
                                    AnswerSave(nuv)
                                    Press(frm, "BtnConferma")
                                End Sub)
            f.ShowDialog()
            Assert.Equal(nuv, f.FileNewCloud)
        End Using
        Using r As New BinaryReader(File.OpenRead(nuv))
            Assert.Equal(40, r.ReadInt32())
            Assert.Equal({1001.0, 2002.0, 100.1}, {r.ReadDouble(), r.ReadDouble(), Math.Round(r.ReadDouble(), 4)})
            Assert.Equal(Color.FromArgb(1, 100, 200).ToArgb(), r.ReadInt32())
            Assert.Equal(4 + 40 * 28, r.BaseStream.Length)
        End Using
    End Sub

    <Fact>
    Public Sub SalvaLasWritesTheRemainingPointsAsLas11Format2()
        Dim las = Path.Combine(tmp, "out.las")
        Using f = NewEditor()
            TestHost.OnNextForm(Sub(frm)
                                    Answer(Nothing, "50")
                                    Press(frm, "BtnselPerc")
                                    Press(frm, "BtnCancSel")
                                    AnswerSave(las)
                                    Press(frm, "BtnSalvaLAS")
                                    frm.Close()
                                End Sub)
            f.ShowDialog()
        End Using
        Dim d = File.ReadAllBytes(las)
        Assert.Equal("LASF", Text.Encoding.ASCII.GetString(d, 0, 4))
        Assert.Equal({1, 1, 2}, {CInt(d(24)), CInt(d(25)), CInt(d(104))})
        Dim start = BitConverter.ToUInt32(d, 96), count = BitConverter.ToUInt32(d, 107)
        Assert.Equal(32UI, count)
        Assert.Equal(start + 32 * 26, d.Length)
        ' The first point from its scaled integer, scale and offset: the LAS keeps the editor's coordinates,
        ' relative to the view origin (1, 2, 0.1), and the offset is the centre of the remaining points (x 1 to 40: 20.5).
        Dim coord = Function(k As Integer) BitConverter.ToInt32(d, CInt(start) + 4 * k) * BitConverter.ToDouble(d, 131 + 8 * k) + BitConverter.ToDouble(d, 155 + 8 * k)
        Assert.Equal({1.0, 2.0, 0.1}, {Math.Round(coord(0), 3), Math.Round(coord(1), 3), Math.Round(coord(2), 3)})
        Assert.Equal(20.5, BitConverter.ToDouble(d, 155), 3)
    End Sub

    <Fact>
    Public Sub CadColourTableIsReadFromStartupPath()
        Dim table(261) As Color
        Call New Global.EditCloud.EditCloud().GetColorCad(table)
        Assert.Equal(Color.Red.ToArgb(), table(1).ToArgb())
        Assert.Equal(Color.White.ToArgb(), table(7).ToArgb())
        Assert.Equal(Color.FromArgb(255, 255, 255).ToArgb(), table(255).ToArgb())
        Assert.True(table(256).IsEmpty)
    End Sub

    ''' <summary>
    ''' The last point (far, blue) and point 2 (near, red) fall on the same pixels: the near one is drawn over it,
    ''' in real colours as it is, in X-ray at alpha 100 over the far one and the black background.
    ''' </summary>
    <Theory>
    <InlineData(0, 201, 17)>
    <InlineData(13, 83, 54)>
    Public Sub NearerPointIsDrawnOverTheLastFartherOne(mode As Short, r As Integer, b As Integer)
        Dim drawn As New HashSet(Of Integer)
        Using f As New FrmEditNuv(3, True, 1, mode, 2, False, 100, 1000, 2000, 100, 1, 10, Color.Black, Color.White, False, 1)
            ' Seen from the start angles, the far point 4 and 4 + 2 * (1, -1, 1.414), point 2, fall on the same pixels.
            f.Nxs = {0, -5, 4, 5, 2} : f.Nys = {0, -5, -2, 5, 0} : f.Nzs = {0, -5, 2.828F, 5, 0}
            f.NcolorOrig = {Color.Empty, Color.Lime, Color.FromArgb(201, 0, 17), Color.Lime, Color.FromArgb(17, 0, 201)}
            f.NNump = 4
            f.NMinX = 995 : f.NMaxX = 1005 : f.NMinY = 1995 : f.NMaxY = 2005 : f.NMinZ = 95 : f.NMaxZ = 105
            TestHost.OnNextForm(Sub(frm)
                                    Dim bmp = CType(GetType(FrmEditNuv).GetField("BufferBitmap3D", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm), Bitmap)
                                    drawn.UnionWith(From x In Enumerable.Range(0, bmp.Width) From y In Enumerable.Range(0, bmp.Height) Select bmp.GetPixel(x, y).ToArgb())
                                    frm.Close()
                                End Sub)
            f.ShowDialog()
        End Using
        Assert.Contains(drawn, Function(c) Math.Abs((c >> 16 And 255) - r) <= 3 AndAlso (c >> 8 And 255) = 0 AndAlso Math.Abs((c And 255) - b) <= 3)
    End Sub

    <Fact>
    Public Sub SpatialSubsamplingRunsCloudCompareAndShowsTheEndPanel()
        Dim inp = Path.Combine(tmp, "terrain.las")
        File.Copy(Path.Combine(bin, "data", "terrain.las"), inp)
        Dim outp = Path.Combine(tmp, "terrain_SPATIAL_SUBSAMPLED.las")
        Dim done As Boolean
        Using f As New FrmCloudComp With {.FileLasInput = inp, .FileLasOutput = outp, .TipoCalc = 3, .DistMedPti = 1,
                                          .CloudCompareEXE = Path.Combine(bin, "CloudCompare.exe")}
            TestHost.OnNextForm(Sub(frm)
                                    AllControls(frm).First(Function(c) c.Name = "TxtDistMin").Text = "1"
                                    CType(AllControls(frm).First(Function(c) c.Name = "BtnRiduciNuv"), Button).PerformClick()
                                    done = AllControls(frm).First(Function(c) c.Name = "PanelFine").Visible
                                    frm.Close()
                                End Sub)
            f.ShowDialog()
        End Using
        Assert.True(done)
        ' 30 x 30 points 0.5 apart and 10 stray points: at 1 m, the grid keeps one point in four.
        Dim n = BitConverter.ToUInt32(File.ReadAllBytes(outp), 107)
        Assert.InRange(n, 225UI, 245UI)
    End Sub

    <Fact>
    Public Sub PointCabIsRefusedWithoutTheLicenceFile()
        Dim key = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\ovr_pc.dat"
        Assert.False(File.Exists(key.Replace("\", "/")))
        Dim log = Path.Combine(bin, "LSDConverter.log")
        If File.Exists(log) Then File.Delete(log)
        Dim seen As New List(Of String)
        Dim lsd = Path.Combine(tmp, "terrain.lsd")
        Using f As New FrmPointCab With {.FileLasInput = Path.Combine(bin, "data", "terrain.las"), .FilePointCab = lsd,
                                         .LSDSDKExe = Path.Combine(bin, "LSDConverter.exe"), .PointCabExe = "/bin/true"}
            TestHost.OnNextForm(Sub(frm)
                                    Answer("OK", seen:=seen)
                                    CType(AllControls(frm).First(Function(c) c.Name = "BtnInvia"), Button).PerformClick()
                                    frm.Close()
                                End Sub)
            f.ShowDialog()
        End Using
        Assert.Contains(seen, Function(s) s.Contains("licenza"))
        Assert.False(File.Exists(log))
        Assert.False(File.Exists(lsd))
    End Sub
End Class
