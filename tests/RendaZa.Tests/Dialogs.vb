Imports System.Reflection

''' <summary>Works the modal windows that a call opens, as a user would.</summary>
Public Module Dialogs
    ''' <summary>
    ''' Runs act. Each message box that opens meanwhile is read and closed; each other window is handed once to
    ''' onForm (closed when there is none). Returns the message texts in the order they appeared.
    ''' </summary>
    Public Function Run(act As Action, Optional onForm As Action(Of Form) = Nothing) As List(Of String)
        Dim texts As New List(Of String)
        Dim seen As New HashSet(Of Form)
        ' Two timers: a message box opened by onForm is closed by the other one while onForm waits for it.
        Dim boxes As New Timer With {.Interval = 100}, forms As New Timer With {.Interval = 150}
        AddHandler boxes.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" AndAlso seen.Add(f) Then
                                           Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                           texts.Add(If(fld Is Nothing, f.Text, CStr(fld.GetValue(f))))
                                           f.Close()
                                       End If
                                   Next
                               End Sub
        AddHandler forms.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not f.Visible OrElse f.GetType().Name = "MessageBoxForm" OrElse Not seen.Add(f) Then Continue For
                                       If onForm IsNot Nothing Then onForm(f) Else f.Close()
                                   Next
                               End Sub
        boxes.Start()
        forms.Start()
        Try
            act()
        Finally
            boxes.Dispose()
            forms.Dispose()
        End Try
        Return texts
    End Function

    Public Function Ctl(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(f As Control, name As String)
        Ctl(Of Button)(f, name).PerformClick()
    End Sub
End Module
