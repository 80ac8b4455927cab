Imports System.IO

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the start does before any part runs: settings, then the translator on the shipped database.
''' Every test class calls TestHost.Init() first.
''' </summary>
Public Module TestHost
    Public ReadOnly ResDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Res")
    Private ready As Boolean

    Public Sub Init()
        If ready Then Return
        ConfigLib.ConfigManager.InitializeConfig()
        Dim db As String = Path.Combine(ResDir, "Lingue.db")
        Language.Lingue.ModGlobalTranslate.InizializzaTraduttore(db)
        Language.Lingue.ModGlobalTranslate.TradGlob.CaricaTraduzioniInMemoria(db, ConfigLib.ConfigManager.GetSetting("Language", "ITA"))
        ready = True
    End Sub

    ''' <summary>Closes the first modal window that opens, after running act on it.</summary>
    Public Sub OnNextForm(act As Action(Of Form))
        Dim tm As New Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                If f Is Nothing OrElse Not f.Visible Then Return
                                tm.Stop()
                                Try
                                    act(f)
                                Catch ex As Exception
                                    ' A failed step must not leave a modal window waiting for a user.
                                    Console.Error.WriteLine("OnNextForm: " & ex.ToString())
                                    f.Close()
                                End Try
                            End Sub
        tm.Start()
    End Sub
End Module
