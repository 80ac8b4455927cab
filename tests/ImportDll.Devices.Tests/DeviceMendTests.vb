Imports System.IO
Imports Xunit

''' <summary>Device-form faults of issue 31, on a copy of the sample device folder (Data/Devices, Data/TPS as "E:").</summary>
Public Class DeviceMendTests
    Private ReadOnly Root As String
    Private ReadOnly Tmp As String

    Public Sub New()
        TestHost.Init()
        Dim data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        Dim d = Path.Combine(Path.GetTempPath(), "ImportDllDevices", Guid.NewGuid().ToString("N"))
        Root = Path.Combine(d, "root")
        Tmp = Path.Combine(d, "tmp")
        Directory.CreateDirectory(Tmp)
        For Each pair In {({"Devices", ""}), ({"TPS", "E:"})}
            Dim src = Path.Combine(data, pair(0))
            For Each f In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
                Dim t = Path.Combine(Root, pair(1), f.Substring(src.Length + 1))
                Directory.CreateDirectory(Path.GetDirectoryName(t))
                File.Copy(f, t)
            Next
        Next
        Environment.SetEnvironmentVariable("MEDIADEVICES_ROOT", Root)
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Pick(f As Form, list As String, text As String)
        Ctl(Of ListView)(f, list).Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text).Selected = True
    End Sub

    ''' <summary>Shows the form modally, runs act on it, answers its message boxes with their first button, closes it.</summary>
    Private Shared Sub Show(frm As Form, act As Action(Of Form))
        Dim boxes As New Timer With {.Interval = 200}
        AddHandler boxes.Tick, Sub()
                                   For Each m In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                       m.Controls.OfType(Of Button)().First().PerformClick()
                                   Next
                               End Sub
        boxes.Start()
        TestHost.OnNextForm(Sub(f)
                                act(f)
                                If f.Visible Then f.Close()
                            End Sub)
        frm.ShowDialog()
        boxes.Stop()
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ObsatoR20WithoutUnitsKeepsItsAnglesInGons()
        File.WriteAllText(Path.Combine(Root, "E:", "Jobs", "JOB4.r20"),
                          "THEODOLITE" & vbCrLf & vbTab & "SETUP" & vbCrLf & vbTab & vbTab & "STN_ID ""S1""" & vbCrLf & vbTab & vbTab & "INST_HT 1.550;" & vbCrLf & vbTab & "END" & vbCrLf &
                          vbTab & "SLOPE" & vbCrLf & vbTab & vbTab & "1,""T1"",0,50.0000,100.0000,14.142,1.800" & vbCrLf & vbTab & "END" & vbCrLf & "END" & vbCrLf)
        Dim thr = Path.Combine(Tmp, "out.thr")
        Show(New ImportDll.FrmObsatoTPS With {.FileTHR = thr, .ThpTempDir = Tmp, .Modo = 1},
             Sub(f)
                 Ctl(Of ComboBox)(f, "ListStrum").SelectedIndex = 2
                 Ctl(Of CheckBox)(f, "OpElabLib").Checked = False
                 Pick(f, "ListaTablet", Path.Combine(Root, "E:") & Path.DirectorySeparatorChar)
                 Ctl(Of Button)(f, "BtnAvanti1").PerformClick()
                 Pick(f, "ListaRilievi", "JOB4.r20")
                 Ctl(Of Button)(f, "BtnImp").PerformClick()
             End Sub)
        Assert.Contains(vbLf & "T1|50|100|14.142|1.8|", File.ReadAllText(thr).Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub NuwaProjectWithoutPointsIsRefused()
        Dim dir = Path.Combine(Root, "Tablet1", "Interna", "TersusSurvey", "Projects")
        File.Copy(Path.Combine(dir, "Nuwa1.tw"), Path.Combine(dir, "Vuoto.tw"))
        Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(dir, "Vuoto.tw"))
            cn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand("DELETE FROM TbSurveyPoint", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Dim thr = Path.Combine(Tmp, "out.thr")
        Show(New ImportDll.FrmNuva With {.FileTHR = thr, .ThpTempDir = Tmp},
             Sub(f)
                 Ctl(Of CheckBox)(f, "OpElabLib").Checked = False
                 Pick(f, "ListaTablet", "Tablet1")
                 Ctl(Of Button)(f, "BtnAvanti1").PerformClick()
                 Pick(f, "ListaMemorie", "Interna")
                 Ctl(Of Button)(f, "BtnAvanti2").PerformClick()
                 Pick(f, "ListaRilievi", "Vuoto.tw")
                 Ctl(Of Button)(f, "BtnImp").PerformClick()
             End Sub)
        Assert.False(File.Exists(thr))
    End Sub
End Class
