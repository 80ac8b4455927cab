Imports System.IO

''' <summary>Opens ThImport as the start does and works its controls the way a user does.</summary>
Public Module Drive
    Public Function Ctl(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Brings the button's tab page forward (a hidden button does not click) and clicks it.</summary>
    Public Sub Click(f As Form, name As String)
        Dim b = Ctl(Of Button)(f, name)
        Dim c As Control = b
        Do While c IsNot Nothing
            If TypeOf c Is TabPage Then CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
            c = c.Parent
        Loop
        b.PerformClick()
    End Sub

    ''' <summary>Answers the next file dialog with a path and Open; thenNext, if given, gets the window after it.</summary>
    Public Sub AnswerFileDialog(file As String, Optional thenNext As Action(Of Form) = Nothing)
        TestHost.OnNextForm(Sub(dlg)
                                Dim box = dlg.Controls.OfType(Of ComboBox)().First(Function(c) TypeOf c IsNot DirComboBoxMarker AndAlso c.Text = "")
                                box.Text = file
                                If thenNext IsNot Nothing Then TestHost.OnNextForm(thenNext)
                                dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                            End Sub)
    End Sub

    Private Class DirComboBoxMarker
        Inherits ComboBox
    End Class

    Public Function NewTemp() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ImportDllTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Shows ThImport (Modo 1 or 2), runs act on it once it is up, and closes it if act left it open.</summary>
    Public Sub WithThImport(tmp As String, modo As Short, act As Action(Of Form), Optional fileOut As String = "", Optional fileSR As String = "")
        Using f As New ImportDll.ThImport With {.ThpTempDir = tmp, .ThpResDir = TestHost.ResDir, .FileTHR = Path.Combine(tmp, "out.thr"),
                                                .Modo = modo, .FileOut = fileOut, .FileSR = fileSR}
            TestHost.OnNextForm(Sub(frm)
                                    act(frm)
                                    If frm.Visible Then frm.Close()
                                End Sub)
            f.ShowDialog()
        End Using
    End Sub

    Public Sub SelectFormat(frm As Form, formato As String, ParamArray opz() As Integer)
        Dim lst = Ctl(Of ListBox)(frm, "ListFormat")
        lst.SelectedIndex = lst.Items.IndexOf(formato)
        For i = 1 To 7
            Ctl(Of CheckBox)(frm, "OpAgg" & i).Checked = opz.Contains(i)
        Next
    End Sub

    ''' <summary>Imports file in the given format through BtnImpFile; returns the .thr written ("" if none).</summary>
    Public Function Importa(formato As String, file As String, ParamArray opz() As Integer) As String
        Dim tmp = NewTemp()
        WithThImport(tmp, 1, Sub(frm)
                                 SelectFormat(frm, formato, opz)
                                 AnswerFileDialog(file)
                                 Click(frm, "BtnImpFile")
                             End Sub)
        Dim thr = Path.Combine(tmp, "out.thr")
        Return If(IO.File.Exists(thr), IO.File.ReadAllText(thr), "")
    End Function
End Module

Public Module DriveExport
    ''' <summary>Answers the next save dialog with a path and Save, then closes the message that follows.</summary>
    Public Sub AnswerSaveDialog(file As String)
        TestHost.OnNextForm(Sub(dlg)
                                Dim box = dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "")
                                box.Text = file
                                TestHost.OnNextForm(Sub(m) m.Close())
                                dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                            End Sub)
    End Sub

    ''' <summary>Exports FileOut in the given format through BtnEspFile; returns the file written ("" if none).</summary>
    Public Function Esporta(formato As String, fileOut As String, ParamArray opz() As Integer) As String
        Dim tmp = NewTemp()
        Dim target = Path.Combine(tmp, "export.out")
        WithThImport(tmp, 2, Sub(frm)
                                 SelectFormat(frm, formato, opz)
                                 Ctl(Of TextBox)(frm, "TxtNomeJob").Text = "JOB1"
                                 AnswerSaveDialog(target)
                                 Click(frm, "BtnEspFile")
                             End Sub, fileOut)
        Return If(IO.File.Exists(target), IO.File.ReadAllText(target), "")
    End Function
End Module
