Imports System.IO
Imports System.Data.SQLite

''' <summary>Drives the part's modal windows as a user does, on a copy of the shipped archive folder.</summary>
Public Module Ui
    ''' <summary>Runs act once, as soon as cond holds (checked on the UI loop, so also inside modal dialogs).</summary>
    Public Sub WhenTrue(cond As Func(Of Boolean), act As Action)
        Dim tm As New Timer With {.Interval = 150}
        AddHandler tm.Tick, Sub()
                                If Not cond() Then Return
                                tm.Stop()
                                act()
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Runs act on the first visible window that test accepts.</summary>
    Public Sub WhenForm(test As Func(Of Form, Boolean), act As Action(Of Form))
        Dim found As Form = Nothing
        WhenTrue(Function()
                     found = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso test(f))
                     Return found IsNot Nothing
                 End Function, Sub() act(found))
    End Sub

    ''' <summary>Closes the next message box.</summary>
    Public Sub CloseNextMessage()
        WhenForm(Function(f) f.GetType().Name.Contains("MessageBox"), Sub(f) f.Close())
    End Sub

    Public Function Find(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True).First(), T)
    End Function

    Public Function Item(ts As ToolStrip, name As String) As ToolStripItem
        Dim all As Func(Of ToolStripItemCollection, IEnumerable(Of ToolStripItem)) =
            Function(items) items.Cast(Of ToolStripItem)().SelectMany(Function(i) {i}.Concat(If(TypeOf i Is ToolStripDropDownItem, all(CType(i, ToolStripDropDownItem).DropDownItems), {})))
        Return all(ts.Items).First(Function(i) i.Name = name)
    End Function

    ''' <summary>A fresh copy of Res/ArchPunti and an empty temp folder.</summary>
    Public Function NewWorkDir(ByRef res As String, ByRef tmp As String) As String
        Dim work = Path.Combine(Path.GetTempPath(), "ArchTest" & Guid.NewGuid().ToString("N"))
        res = Path.Combine(work, "res")
        tmp = Path.Combine(work, "tmp")
        Directory.CreateDirectory(tmp)
        For Each f In Directory.GetFiles(Path.Combine(TestHost.ResDir, "ArchPunti"), "*", SearchOption.AllDirectories)
            Dim dest = Path.Combine(res, f.Substring(Path.Combine(TestHost.ResDir, "ArchPunti").Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            File.Copy(f, dest)
        Next
        Return work
    End Function

    Public Function Query(res As String, sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using cn As New SQLiteConnection("Data Source=" & Path.Combine(res, "ArchPunti.db"))
            cn.Open()
            Using cmd As New SQLiteCommand(sql, cn), rd = cmd.ExecuteReader()
                While rd.Read()
                    rows.Add(String.Join("|", Enumerable.Range(0, rd.FieldCount).Select(Function(i) rd(i).ToString())))
                End While
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>Shows f modally; should a broken job leave windows open, they are all closed after a minute.</summary>
    Public Sub ShowGuarded(f As Form)
        Dim tm As New Timer With {.Interval = 60000}
        AddHandler tm.Tick, Sub()
                                tm.Stop()
                                For Each w In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                    w.Close()
                                Next
                            End Sub
        tm.Start()
        f.ShowDialog()
        tm.Stop()
    End Sub

    ''' <summary>Opens the archive window, runs act on it once loaded, and returns the form after it closes.</summary>
    Public Function RunArchive(res As String, tmp As String, flag As Short, act As Action(Of frm_arch)) As frm_arch
        Dim f As New frm_arch(res, tmp, "", "") With {.Flag = flag}
        WhenForm(Function(x) x Is f, Sub(x) act(f))
        ShowGuarded(f)
        Return f
    End Function
End Module
