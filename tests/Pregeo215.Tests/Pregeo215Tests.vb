Imports System.IO
Imports System.Threading
Imports Xunit

Public Class Pregeo215Tests
    Private ReadOnly sample As String = Path.Combine(TestHost.ResDir, "Pregeo215", "esempio.emp")

    Public Sub New()
        TestHost.Init()
    End Sub

    ''' <summary>Runs Start.exe's Run with the arguments; returns its exit code, what it printed and any error raised while a window painted.</summary>
    Private Shared Function RunStart(args As String(), ByRef printed As String, errors As List(Of Exception)) As Integer
        Dim h As ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        Dim out = Console.Out, sw As New StringWriter()
        AddHandler Application.ThreadException, h
        Console.SetOut(sw)
        Try
            Return Start.Program.Run(args)
        Finally
            Console.SetOut(out)
            RemoveHandler Application.ThreadException, h
            printed = sw.ToString()
        End Try
    End Function

    <Fact>
    Public Sub EstraiKeepsEmptyFields()
        Dim printed As String = Nothing
        Assert.Equal(0, RunStart({"Pregeo215.VarGlobal", "estrai", "|", "7|1|P1%|P2%||"}, printed, New List(Of Exception)))
        Assert.Contains("Result: 6", printed)
        Dim fields = CType(Start.Program.FindType("Pregeo215.VarGlobal").GetField("StrEstr").GetValue(Nothing), String())
        Assert.Equal({"7", "1", "P1%", "P2%", "", ""}, fields)
    End Sub

    <Fact>
    Public Sub PreviewReadsTheExtractAndDrawsIt()
        Dim errors As New List(Of Exception), header As String = "", info As String = "", canvas As New Bitmap(500, 500)
        TestHost.OnNextForm(Sub(f)
                                f.Refresh()
                                Application.DoEvents()
                                header = f.Controls("lbl_istruz").Text
                                info = f.Controls("LblInfoEDM").Text
                                Using g = Graphics.FromImage(canvas)
                                    g.CopyFromScreen(f.PointToScreen(New Point(10, 65)), Point.Empty, canvas.Size)
                                End Using
                                CType(f.Controls("btnClose"), Button).PerformClick()
                            End Sub)
        Dim printed As String = Nothing
        Assert.Equal(0, RunStart({"Pregeo215.frmAnteEDM", "FileEMP=" & sample}, printed, errors))
        Assert.Empty(errors)
        Assert.EndsWith(sample, header)
        ' Owner address cut at its first comma, parcel lines as "b - a"; the owner after the
        ' "ESTRATTO DI MAPPA AGGIORNATO" heading is not read.
        Assert.Equal("Ditta ROSSI MARIO|VIA ROMA 1|Particella 101|SEMINATIVO - 2400|Particella 102|PASCOLO - 1600|",
                     info.Replace(ControlChars.CrLf, "|"))
        ' Extents X 1990-2110, Y 995-1060 give a scale of 492/120 = 4.1 with the minimum at 4 px.
        ' The "+" element (X 2050, Y 1055 at its middle) is filled orange at 250,250.
        Assert.Equal(Color.Orange.ToArgb(), canvas.GetPixel(250, 250).ToArgb())
        ' Parcel 101's number is written from the mean of its vertices (X 2024, Y 1016 -> 143,410).
        Dim dark = Aggregate x In Enumerable.Range(143, 25) From y In Enumerable.Range(410, 14)
                   Where canvas.GetPixel(x, y).GetBrightness() < 0.3 Into Count()
        Assert.True(dark > 10, "no parcel number drawn")
        ' Inside the parcel, away from its number, the canvas stays white.
        Assert.Equal(Color.White.ToArgb(), canvas.GetPixel(100, 460).ToArgb())
    End Sub

    ''' <summary>Lines split at ";". Element records before any coordinate are refused with one warning, however often
    ''' the preview repaints; elements with fewer than two known points are left out of the drawing.</summary>
    <Theory>
    <InlineData("7|1|P1%|P2%|P1%|101||;8|P1%|1000.00|2000.00", 1)>
    <InlineData("8|P1%|1000.00|2000.00;8|P2%|1000.00|2060.00;7|1|P1%|X1%|101||;7|1|X2%|X3%|102||;7|1|P1%|P2%|P1%|103||", 0)>
    Public Sub ElementsWithoutTheirPointsWarnOnceOrAreLeftOut(righe As String, avvisi As Integer)
        Dim file = Path.Combine(Path.GetTempPath(), "pregeo215_punti.emp"), errors As New List(Of Exception), shown = 0, paints = 0
        IO.File.WriteAllLines(file, righe.Split(";"c))
        Dim tm As New Windows.Forms.Timer With {.Interval = 200}
        ' Each tick closes the message box, if one is open, or else repaints the preview, three times, then closes it.
        AddHandler tm.Tick, Sub()
                                Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
                                Dim box = forms.LastOrDefault(Function(f) f.GetType().Name.Contains("MessageBox"))
                                Dim preview = forms.OfType(Of Pregeo215.frmAnteEDM)().FirstOrDefault()
                                If box IsNot Nothing Then
                                    shown += 1
                                    box.Close()
                                    ' One warning too many: the sample file ends the repeats, so the window can close.
                                    If shown > avvisi Then preview.FileEMP = sample
                                ElseIf preview IsNot Nothing AndAlso preview.Visible Then
                                    paints += 1
                                    If paints < 4 Then preview.Invalidate() Else preview.Close()
                                End If
                            End Sub
        tm.Start()
        Try
            Assert.Equal(0, RunStart({"Pregeo215.frmAnteEDM", "FileEMP=" & file}, Nothing, errors))
        Finally
            tm.Dispose()
        End Try
        Assert.Empty(errors)
        Assert.Equal(avvisi, shown)
    End Sub

    <Fact>
    Public Sub BackgroundFollowsTheSavedThemeColour()
        Dim back As Color
        SaveSetting("drasanexN", "temigraf", "ClrSfondoWin", "10,20,30")
        Try
            TestHost.OnNextForm(Sub(f)
                                    back = f.BackColor
                                    f.Close()
                                End Sub)
            Assert.Equal(0, RunStart({"Pregeo215.frmAnteEDM", "FileEMP=" & sample}, Nothing, New List(Of Exception)))
        Finally
            DeleteSetting("drasanexN", "temigraf", "ClrSfondoWin")
        End Try
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), back.ToArgb())
    End Sub
End Class
