Imports System.IO

''' <summary>Finds the stand-in scripts under stubs/ from the test output folder.</summary>
Friend Module Stubs
    Public ReadOnly Root As String = FindRoot()

    Private Function FindRoot() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "stubs", "serial-line"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "stubs")
    End Function
End Module

''' <summary>The GNSS receiver stand-in (stubs/serial-line, kind gnss) on its own port, started for one test.</summary>
Friend Class Receiver
    Implements IDisposable
    Public Const Port As String = "/dev/ttyUSB5"
    Public Const TcpPort As Integer = 29001
    Public ReadOnly Log As String = "/tmp/serial-line-ttyUSB5/instrument.log"

    Public Sub New(args As String)
        Sh("start -p " & Port & " gnss " & args)
    End Sub

    Private Shared Sub Sh(args As String)
        Dim script = Path.Combine(Stubs.Root, "serial-line", "serial-line.sh")
        Using p = Process.Start(New ProcessStartInfo("sh", """" & script & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("serial-line.sh " & args)
        End Using
    End Sub

    ''' <summary>Commands the receiver got, in order.</summary>
    Public Function Received() As String()
        Return File.ReadAllLines(Log).Where(Function(l) l.Contains(" rx '")).
            Select(Function(l) l.Substring(l.IndexOf(" rx '") + 5).TrimEnd("'"c)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Sh("stop -p " & Port)
    End Sub
End Class

''' <summary>The Ntrip caster stand-in (stubs/ntrip-caster) on 127.0.0.1, started for one test.</summary>
Friend Class Caster
    Implements IDisposable
    Public Const Port As Integer = 22101
    Private ReadOnly Proc As Process

    Public Sub New(user As String, password As String)
        Proc = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Stubs.Root, "ntrip-caster", "caster.py") & """ --port " & Port &
                                                  " --user " & user & " --password " & password) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Proc.StandardOutput.ReadLine()   ' "listening on ..." once the socket is bound
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Proc.Kill()
        Proc.WaitForExit()
        Proc.Dispose()
    End Sub
End Class
