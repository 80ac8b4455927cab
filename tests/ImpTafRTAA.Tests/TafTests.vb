Imports System.IO
Imports Xunit

''' <summary>
''' Each test gets a fresh folder under /tmp, which Dispose removes along with everything in it.
''' </summary>
Public Class TafTests
    Implements IDisposable
    ' Paths keep their case (a user's folder, bin/Debug): work in a folder with capitals.
    Private ReadOnly work As String = Path.Combine("/tmp", "TafTest" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        TestHost.Init()
        Directory.CreateDirectory(work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(work, True)
    End Sub

    ''' <summary>Runs ImpTafRTAA.exe as 014_ArchPunti does and returns what it printed.</summary>
    Private Shared Function Run(args As String) As String
        ' Runs the executable under mono from the test output folder, passing all arguments as a
        ' single string.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ImpTafRTAA.exe") & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            ' Standard error is read asynchronously while standard output is read to the end, so
            ' neither pipe can fill and stall the child. The two are returned joined, output
            ' first.
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out & err.Result
        End Using
    End Function

    <Fact>
    Public Sub ExportsTheFiducialPointsOfOneMunicipality()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "taf_sample.db"), Path.Combine(work, "TAF.mdb"))
        Dim outFile = Path.Combine(work, "archrtaa.tmp")
        ' The argument is four "~"-separated fields: a leading 1, the archive path, the
        ' municipality id and the output file. Success prints nothing.
        Assert.Equal("", Run("1~" & work & "/TAF.mdb~12~" & outFile).Trim())
        Assert.Equal({"PF07/003/0012;1001;664512.35;5105321.12;212.4;1664530.81;5105340.27;260.95;Spigolo fabbricato;4",
                      "PF15/003/0012;1002;664890.5;5105610.75;218.02;1664909;5105629.9;266.57; Croce su masso;4"},
                     File.ReadAllLines(outFile))
        ' Mono splits a command line as a POSIX shell does: quote a "\" path.
        Run("' 1~" & work & "\TAF.mdb~345~" & outFile & "'")
        ' The second run overwrites the output file, which now holds only the single row for
        ' municipality 345.
        Assert.Equal({"PF02/0011/0345;1003;671020;5121005.4;540.1;1671038.46;5121024.55;588.64;Cippo;5"}, File.ReadAllLines(outFile))
    End Sub

    <Fact>
    Public Sub RefusesBadArguments()
        ' Missing fields, a first field other than 1 and extra arguments all print the same
        ' message and create no output file.
        For Each args In {"", "1~a.mdb", "1~a.mdb~12", "2~a.mdb~12~" & work & "/o.tmp", "x 1"}
            Assert.Equal("Parametri di comando non validi...", Run(args).Trim())
        Next
        Assert.False(File.Exists(Path.Combine(work, "o.tmp")))
    End Sub

    <Fact>
    Public Sub DeletesTheOutputWhenTheArchiveCannotBeRead()
        ' A table without PFID_NUMERO: the row fails inside the loop.
        Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(work, "bad.mdb"))
            cn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand("CREATE TABLE PGEO_PUNTIFIDUCIALI (PFID_COMU_ID TEXT); INSERT INTO PGEO_PUNTIFIDUCIALI VALUES ('12')", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim outFile = Path.Combine(work, "archrtaa.tmp")
        ' The archive opens, but reading the row fails; the message is printed and the partly
        ' written output is deleted.
        Assert.Equal("Errone inaspettato nell'importazione dell'archivio...", Run("1~" & work & "/bad.mdb~12~" & outFile).Trim())
        Assert.False(File.Exists(outFile))
    End Sub
End Class
