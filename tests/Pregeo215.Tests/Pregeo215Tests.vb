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
