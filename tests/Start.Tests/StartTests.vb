Imports System.IO
Imports Xunit

Public Class StartTests
    Public Sub New()
        TestHost.Init()
    End Sub

    <Fact>
    Public Sub OpensAClassByNameAndCallsItsMember()
        ' Pregeo212 and Pregeo208: split a line into fields through the start, as a user runs it.
        Assert.Equal(0, Start.Program.Run({"Pregeo212.VarGlobal", "estrai", "|", "8|P1|100.5|200.25"}))
        ' StrEstr is read by reflection as a shared field, since GetValue is passed Nothing. It
        ' holds the fields that estrai left behind.
        Dim fields = CType(Start.Program.FindType("Pregeo212.VarGlobal").GetField("StrEstr").GetValue(Nothing), String())
        Assert.Equal({"8", "P1", "100.5", "200.25"}, fields)
        ' "a;;b" checks that an empty field between two separators is kept, which gives three
        ' items rather than two.
        Assert.Equal(0, Start.Program.Run({"Pregeo208.VarGlobal", "estrai", ";", "a;;b"}))
        Assert.Equal({"a", "", "b"}, CType(Start.Program.FindType("Pregeo208.VarGlobal").GetField("StrEstr").GetValue(Nothing), String()))
    End Sub

    <Fact>
    Public Sub RefusesAnUnknownClassOrMember()
        ' Exit code 1 is expected for an unknown type, for an unknown member named after a
        ' constructor argument, and for Traduci given four arguments.
        Assert.Equal(1, Start.Program.Run({"NoSuch.Class"}))
        Assert.Equal(1, Start.Program.Run({"Language.Traduttore", "x.db", "NoSuchMember"}))
        Assert.Equal(1, Start.Program.Run({"Language.Traduttore", "x.db", "Traduci", "a", "b", "c", "d"}))
        ' A module, a class of shared members and a class with a parameterless constructor or one taking arguments name the mistyped member.
        Dim err As New StringWriter, old = Console.Error
        Console.SetError(err)
        Try
            Assert.Equal(1, Start.Program.Run({"Pregeo212.VarGlobal", "Nonsense"}))
            Assert.Equal(1, Start.Program.Run({"EvreRia.ThpInputBox", "Frobnicate", "1", "2"}))
            Assert.Equal(1, Start.Program.Run({"ConfigLib.ConfigManager", "Frobnicate", "a"}))
            Assert.Equal(1, Start.Program.Run({"ContrGPS.ReadGPS", "/tmp", "Frobnicate"}))
        Finally
            Console.SetError(old)
        End Try
        ' Each message repeats the type as it was typed and the member that wasn't found, however
        ' Run built the object.
        Assert.Contains("Unknown member of Pregeo212.VarGlobal: Nonsense", err.ToString())
        Assert.Contains("Unknown member of EvreRia.ThpInputBox: Frobnicate", err.ToString())
        Assert.Contains("Unknown member of ConfigLib.ConfigManager: Frobnicate", err.ToString())
        Assert.Contains("Unknown member of ContrGPS.ReadGPS: Frobnicate", err.ToString())
    End Sub

    <Fact>
    Public Sub SettingsRouteKeepsTheOtherSettings()
        ' FindType resolves the settings class from its full name.
        Dim t = Start.Program.FindType("ContrTPS.My.MySettings")
        ' The True argument lets CreateInstance use a non-public constructor. The current value is
        ' kept so the last step can write it back, because a saved setting is still there on a new
        ' instance.
        Dim before = CStr(CType(Activator.CreateInstance(t, True), Configuration.SettingsBase)("TempoAttesa"))
        ' "Name=Value" assigns a property before Save is called on the same object.
        Assert.Equal(0, Start.Program.Run({"ContrTPS.My.MySettings", "TempoAttesa=Alto", "Save"}))
        Dim saved = CType(Activator.CreateInstance(t, True), Configuration.SettingsBase)
        Assert.Equal("Alto", saved("TempoAttesa"))
        ' Parity still reads "N", so saving one changed setting leaves the other settings as they
        ' were.
        Assert.Equal("N", saved("Parity"))
        Assert.Equal(0, Start.Program.Run({"ContrTPS.My.MySettings", "TempoAttesa=" & before, "Save"}))
    End Sub

    <Fact>
    Public Sub SetsPropertiesAndConvertsArguments()
        ' "Prefix=>" sets Prefix to ">", and "3" is converted to Join's Integer parameter. So
        ' Join(3, "x") gives ">" & "x|x|x".
        Assert.Equal(0, Start.Program.Run({"Start.Tests.Sample", "Prefix=>", "Join", "3", "x"}))
        Assert.Equal(">x|x|x", Sample.Last)
    End Sub

    <Fact>
    Public Sub CallsSeveralMembersOnOneObjectWithACallerWindow()
        ' Several members on one object, as StartMeasure + MisuraPunto Form ... on one ReadGPS; the caller's window closes at the end.
        Assert.Equal(0, Start.Program.Run({"Start.Tests.Sample", "Attach", "Form", "+", "Join", "2", "x"}))
        ' The "Form" argument reaches Attach as a new Form whose type name is "Form", so Prefix
        ' becomes "Form:". The "+" keeps the same Sample for Join 2 x, which gives "Form:x|x".
        Assert.Equal("Form:x|x", Sample.Last)
        ' The window Run created for the argument is disposed once all the members have run.
        Assert.True(Sample.Window.IsDisposed)
        ' A form whose member was called is disposed by the start that made it.
        Assert.Equal(0, Start.Program.Run({"Start.Tests.SampleForm", "Hide"}))
        ' SampleForm sets Made in its constructor, so this is the very instance Run created.
        Assert.True(SampleForm.Made.IsDisposed)
        ' An unknown member after "+" still makes the whole run return 1.
        Assert.Equal(1, Start.Program.Run({"Start.Tests.Sample", "Join", "1", "x", "+", "NoSuchMember"}))
    End Sub

    <Fact>
    Public Sub SettingSavedAndReadBack()
        ' SetSettingOnMemory only changes the value in memory; SaveFileSetting then writes it to
        ' the file checked below.
        ConfigLib.ConfigManager.SetSettingOnMemory("TestProbe", "42")
        ConfigLib.ConfigManager.SaveFileSetting()
        Assert.Equal("42", ConfigLib.ConfigManager.GetSetting("TestProbe", "0"))
        Dim file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "DrasanexN", "config.json")
        ' The Replace turns `":"` into `": "`. The check therefore matches whether or not the JSON
        ' writer puts a space after the colon.
        Assert.Contains("""TestProbe"": ""42""", System.IO.File.ReadAllText(file).Replace(""":""", """: """))
        ' A key that isn't stored returns the given default.
        Assert.Equal("nope", ConfigLib.ConfigManager.GetSetting("TestMissingKey", "nope"))
        ConfigLib.ConfigManager.SetSetting("ClrProbe", "10, 20, 30")
        ' GetSettingColor reads the stored "10, 20, 30" as the red, green and blue components.
        Assert.Equal(Color.FromArgb(10, 20, 30), ConfigLib.ConfigManager.GetSettingColor("ClrProbe", "0, 0, 0"))
    End Sub

    <Fact>
    Public Sub ToolStripLayoutSavedAndRestored()
        Using f As New Form(), c As New ToolStripContainer With {.Dock = DockStyle.Fill}
            Dim ts As New ToolStrip With {.Name = "tsProva"}
            f.Controls.Add(c)
            c.TopToolStripPanel.Controls.Add(ts)
            f.Show()
            ' Moving the strip from the top panel to the bottom one gives a layout that differs
            ' from the design.
            c.TopToolStripPanel.Controls.Remove(ts)
            c.BottomToolStripPanel.Controls.Add(ts)
            ConfigLib.ConfigManager.SaveToolStripLayout(c, "Prova")
            ' The layout is stored under the prefix plus "_ToolStrips", as strip name and panel
            ' joined by "|".
            Assert.Contains("tsProva|Bottom", ConfigLib.ConfigManager.GetSetting("Prova_ToolStrips", ""))
            c.BottomToolStripPanel.Controls.Remove(ts)
            ' Putting the strip back on top means LoadToolStripLayout has something to undo. The
            ' Assert.Same then checks that it moved the strip back to the bottom.
            c.TopToolStripPanel.Controls.Add(ts)
            ConfigLib.ConfigManager.LoadToolStripLayout(c, "Prova")
            Assert.Same(c.BottomToolStripPanel, ts.Parent)
        End Using
    End Sub
End Class

''' <summary>
''' Sample is the target type for the Run tests. Its shared Last and Window let a test read results
''' after Run has discarded the instance.
''' </summary>
Public Class Sample
    Public Shared Last As String
    Public Shared Window As Form
    ''' <summary>
    ''' Prefix is a public field, yet "Prefix=" sets it, so Run's "Name=Value" also assigns fields.
    ''' </summary>
    Public Prefix As String = ""
    Public Sub Attach(f As Form)
        Window = f
        Prefix = f.GetType().Name & ":"
    End Sub
    Public Function Join(n As Integer, s As String) As String
        ' For example, n = 2 and s = "x" with Prefix "Form:" gives "Form:x|x".
        Last = Prefix & String.Join("|", Enumerable.Repeat(s, n))
        Return Last
    End Function
End Class

''' <summary>
''' SampleForm records the instance it constructs so the test can check that Run disposed it.
''' </summary>
Public Class SampleForm
    Inherits Form
    Public Shared Made As Form
    Public Sub New()
        Made = Me
    End Sub
End Class
