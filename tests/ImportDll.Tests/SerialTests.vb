Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>Receiving an instrument's memory over the serial-line stand-in (socat pty pair, instrument.py "file").</summary>
Public Class SerialTests
    ' A port of its own, so that other parts' serial tests (on /dev/ttyUSB9) may run at the same time.
    Private Const Port As String = "/dev/ttyUSB15"
    Private Shared ReadOnly Script As String = FindScript()

    Public Sub New()
        TestHost.Init()
        Dim common = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "DrasanexN")
        If Not Directory.Exists(Path.Combine(common, "Strumenti")) Then
            Directory.CreateDirectory(common)
            Process.Start("ln", "-s """ & Path.Combine(TestHost.ResDir, "DrasanexN", "Strumenti") & """ """ & Path.Combine(common, "Strumenti") & """").WaitForExit()
        End If
    End Sub

    Private Shared Function FindScript() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "stubs", "serial-line", "serial-line.sh"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "stubs", "serial-line", "serial-line.sh")
    End Function

    Private Shared Sub Line(args As String)
        Using p = Process.Start(New ProcessStartInfo("sh", """" & Script & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("serial-line.sh " & args)
        End Using
    End Sub

    ''' <summary>
    ''' Answers every message box until the dialog is gone: Yes where there is one, else OK, else closes it;
    ''' after the first box (the "press OK, then start sending" prompt) it presses the instrument's key twice.
    ''' Gives up and closes every window after a while, so the test fails instead of hanging.
    ''' </summary>
    Private Shared Function AnswerBoxes(boxes As List(Of String)) As System.Windows.Forms.Timer
        Dim started = Date.Now
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                Dim open = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                                If (Date.Now - started).TotalSeconds > 60 Then
                                    tm.Stop()
                                    open.AsEnumerable().Reverse().ToList().ForEach(Sub(f) f.Close())
                                    Return
                                End If
                                For Each box In open.Where(Function(f) TypeOf f IsNot ImportDll.ThImport)
                                    boxes.Add(String.Join(" ", box.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                    If boxes.Count = 1 Then
                                        Task.Run(Sub()
                                                     For i = 1 To 2
                                                         Thread.Sleep(1000)
                                                         Line("key -p " & Port)
                                                     Next
                                                 End Sub)
                                    End If
                                    Dim buttons = box.Controls.OfType(Of Button)().ToList()
                                    Dim b = If(buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = "Yes"), buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = "OK"))
                                    If b IsNot Nothing Then b.PerformClick() Else box.Close()
                                Next
                            End Sub
        tm.Start()
        Return tm
    End Function

    ' Read as it comes, and line by line, on a memory that the instrument sends with a blank first line and no line
    ' end after its last one; a read still waiting for that line end is ended by unplugging the line after a while.
    <Theory>
    <InlineData(False, "")>
    <InlineData(True, "gsi16memoria.gsi")>
    Public Sub ReceivesTheInstrumentsMemoryIntoTheFieldBook(perRiga As Boolean, memoria As String)
        Dim tmp = NewTemp()
        Dim boxes As New List(Of String)
        Dim sample = If(memoria = "", Path.Combine(TestHost.ResDir, "DrasanexN", "Strumenti", "Esempi", "leicagsi16.gsi"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "imp", memoria))
        Dim unplugged As Boolean
        Line("start -p " & Port & " file --send """ & sample & """")
        Using unplug As New CancellationTokenSource(30000)
            unplug.Token.Register(Sub()
                                      unplugged = True
                                      Line("stop -p " & Port)
                                  End Sub)
            Try
                WithThImport(tmp, 1, Sub(frm)
                                         SelectFormat(frm, "Leica GSI codifica a 16 caratteri")
                                         Ctl(Of ComboBox)(frm, "lst_porta").Text = Port
                                         Ctl(Of ComboBox)(frm, "lst_baud").Text = "9600"
                                         Ctl(Of ComboBox)(frm, "ListEndRiga").Text = "CR LF ; 13 ; 10"
                                         Ctl(Of ComboBox)(frm, "ListStartFile").Text = "Nothing"
                                         Ctl(Of ComboBox)(frm, "ListEndFile").Text = "Nothing"
                                         Ctl(Of CheckBox)(frm, "OPNoEndLine").Checked = perRiga
                                         Ctl(Of TextBox)(frm, "TxtTimeOut").Text = "2"
                                         Using AnswerBoxes(boxes)
                                             Click(frm, "BtnScarico")
                                         End Using
                                     End Sub)
            Finally
                Line("stop -p " & Port)
            End Try
        End Using
        Assert.False(unplugged, "reception ended only when the line was unplugged")
        Dim thr = Path.Combine(tmp, "out.thr")
        Assert.True(File.Exists(thr), "no field book; boxes: " & String.Join(" | ", boxes))
        ' The memory came in two bursts (the key pressed twice): reception goes on until the line is idle,
        ' and both reach the field book.
        Dim st = File.ReadAllText(thr).Replace(vbCr, "")
        Dim block = "#stazione#~ST01~1.55~Stazione~101|45|98|25.432|1.8|CASA|CASA|~102|120|101|40|1.8|||".Replace("~", vbLf)
        Assert.Equal(2, (st.Length - st.Replace(block, "").Length) \ block.Length)
    End Sub

    <Fact>
    Public Sub FailedReceptionGivesTheDialogBack()
        Dim boxes As New List(Of String)
        Dim usable As Boolean
        Line("start -p " & Port & " file --send """ & Path.Combine(TestHost.ResDir, "DrasanexN", "Strumenti", "Esempi", "leicagsi16.gsi") & """")
        Try
            WithThImport(NewTemp(), 1, Sub(frm)
                                           SelectFormat(frm, "Leica GSI codifica a 16 caratteri")
                                           Ctl(Of ComboBox)(frm, "lst_porta").Text = Port
                                           Ctl(Of ComboBox)(frm, "lst_baud").Text = "9600"
                                           ' A start string whose code is not a number fails once the port is open.
                                           Ctl(Of ComboBox)(frm, "ListStartFile").Text = "ESC ; 1B"
                                           Using AnswerBoxes(boxes)
                                               Click(frm, "BtnScarico")
                                           End Using
                                           usable = Ctl(Of Button)(frm, "BtnClose").Enabled AndAlso Ctl(Of Button)(frm, "BtnScarico").Enabled
                                       End Sub)
        Finally
            Line("stop -p " & Port)
        End Try
        Assert.True(usable, "boxes: " & String.Join(" | ", boxes))
    End Sub
End Class
