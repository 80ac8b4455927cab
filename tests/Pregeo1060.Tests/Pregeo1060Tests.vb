Imports System.IO
Imports System.Threading
Imports Xunit

Public Class Pregeo1060Tests
    Public Sub New()
        TestHost.Init()
    End Sub

    ''' <summary>Runs Start.exe's Run with the arguments; returns its exit code, what it printed and any error raised while a window painted.</summary>
    Private Shared Function RunStart(args As String(), ByRef printed As String, errors As List(Of Exception)) As Integer
        ' Collects exceptions raised on the UI thread while a window paints, which would otherwise
        ' go to the default error dialog.
        Dim h As ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        Dim out = Console.Out, sw As New StringWriter()
        AddHandler Application.ThreadException, h
        ' Run's console output is captured into sw for the caller's printed text.
        Console.SetOut(sw)
        Try
            Return Start.Program.Run(args)
        Finally
            ' Restored in Finally, so a failing Run does not leave later tests writing to sw or
            ' still holding the handler.
            Console.SetOut(out)
            RemoveHandler Application.ThreadException, h
            ' Set in Finally, so printed is filled even when Run throws.
            printed = sw.ToString()
        End Try
    End Function

    <Fact>
    Public Sub EstraiKeepsEmptyFields()
        Dim printed As String = Nothing
        ' Splits "8|P1%||2000.00|" on "|": the empty middle field and the trailing empty field
        ' both count, giving 5.
        Assert.Equal(0, RunStart({"Pregeo1060.VarGlobal", "estrai", "|", "8|P1%||2000.00|"}, printed, New List(Of Exception)))
        Assert.Contains("Result: 5", printed)
        ' Reads the shared StrEstr field of the type found by Program.FindType, where estrai
        ' leaves its fields.
        Dim fields = CType(Start.Program.FindType("Pregeo1060.VarGlobal").GetField("StrEstr").GetValue(Nothing), String())
        Assert.Equal({"8", "P1%", "", "2000.00", ""}, fields)
    End Sub

    <Fact>
    Public Sub InfoShowsTheDesignerStatesAndChiudiCloses()
        Dim errors As New List(Of Exception), states As String = "", gap As Size, stillOpen As Boolean = True
        TestHost.OnNextForm(Sub(f)
                                ' Refresh forces a paint now, so a painting error is added to
                                ' errors before the assertions.
                                f.Refresh()
                                states = String.Join("|", {"lbl_lib_stato", "lbl_emp_stato", "lbl_prop_stato", "lbl_rel_stato", "lbl_cens_stato"}.Select(Function(n) f.Controls(n).Text))
                                Dim btn = CType(f.Controls("btnClose"), Button)
                                ' Distance from Chiudi's right and bottom edges to the client
                                ' area's edges.
                                gap = New Size(f.ClientSize.Width - btn.Right, f.ClientSize.Height - btn.Bottom)
                                btn.PerformClick()
                                stillOpen = f.Visible
                            End Sub)
        Assert.Equal(0, RunStart({"Pregeo1060.frm_info"}, Nothing, errors))
        Assert.Empty(errors)
        Assert.Equal("Elaborato|Inserito|Elaborata e NON Confermata|NON inserita|Inserito", states)
        ' Load sizes the window to end 12 px past Chiudi.
        Assert.Equal(New Size(12, 12), gap)
        Assert.False(stillOpen)
    End Sub

    <Fact>
    Public Sub SplitInstructionsShowAndProseguiCloses()
        Dim errors As New List(Of Exception), caption As String = "", stillOpen As Boolean = True
        TestHost.OnNextForm(Sub(f)
                                f.Refresh()
                                caption = f.Controls("Label1").Text
                                ' Prosegui must close the form; Visible is read right after the
                                ' click.
                                CType(f.Controls("btnProsegui"), Button).PerformClick()
                                stillOpen = f.Visible
                            End Sub)
        Assert.Equal(0, RunStart({"Pregeo1060.frm_istruz_pregeo"}, Nothing, errors))
        Assert.Empty(errors)
        Assert.StartsWith("Per attivare direttamente il", caption)
        Assert.False(stillOpen)
    End Sub
End Class
