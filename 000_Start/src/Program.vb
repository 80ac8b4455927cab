Imports System.Globalization
Imports System.IO
Imports System.Reflection

''' <summary>
''' The suite's start: does the host program's part (settings, translator) and then opens the class of
''' any part named on the command line:
'''   Start.exe Class [constructor arguments] [Name=value ...] [Member [arguments] [+ Member [arguments] ...]]
''' A form with no member named is shown, and its own public fields and properties are printed when it
''' closes; otherwise each member is called in turn on the same object, with the host's main window open,
''' and its result and ByRef arguments are printed. A Form argument names the window class the start opens as the caller's window ("Form"
''' for a plain one); it is closed when the calls end.
''' </summary>
Public Module Program

    Public ReadOnly ResDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Res")
    ReadOnly CallerWindows As New List(Of Form)

    Function Main(args As String()) As Integer
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        ConfigLib.ConfigManager.InitializeConfig()
        Dim db As String = Path.Combine(ResDir, "Lingue.db")
        Language.Lingue.ModGlobalTranslate.InizializzaTraduttore(db)
        Language.Lingue.ModGlobalTranslate.TradGlob.CaricaTraduzioniInMemoria(db, ConfigLib.ConfigManager.GetSetting("Language", "ITA"))

        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: Start.exe Class [constructor arguments] [Name=value ...] [Member [arguments]]")
            Return 1
        End If
        Try
            Return Run(args)
        Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
            Console.Error.WriteLine(ex.InnerException.ToString())
            Return 2
        End Try
    End Function

    Function Run(args As String()) As Integer
        Dim t As Type = FindType(args(0))
        If t Is Nothing Then
            Console.Error.WriteLine("Unknown class: " & args(0))
            Return 1
        End If
        Dim rest As New List(Of String)(args.Skip(1))
        ' A VB Module (and a sealed class with no public constructor) is sealed but not abstract.
        Dim isModule As Boolean = t.IsSealed AndAlso t.GetConstructors().Length = 0

        ' A member named right after the class (or after its constructor arguments) is called.
        Dim memberIndex As Integer = rest.FindIndex(Function(a) Not IsAssignment(a) AndAlso HasMember(t, a))
        Dim member As MethodInfo() = Nothing
        Dim memberArgs As New List(Of String)
        If memberIndex >= 0 Then
            member = Members(t, rest(memberIndex))
            memberArgs.AddRange(rest.Skip(memberIndex + 1))
            rest.RemoveRange(memberIndex, rest.Count - memberIndex)
        ElseIf rest.Count > 0 AndAlso Not IsAssignment(rest.Last()) Then
            ' Where no constructor takes all the arguments, the first one after those that a constructor can take names the member.
            Dim plain = rest.Where(Function(a) Not IsAssignment(a)).ToList()
            Dim taken = If(isModule, 0, Enumerable.Range(0, plain.Count + 1).Where(Function(n) t.GetConstructors().Any(Function(c) Fits(c.GetParameters(), n))).DefaultIfEmpty(-1).Max())
            If taken >= 0 AndAlso taken < plain.Count Then
                Console.Error.WriteLine("Unknown member of " & t.FullName & ": " & plain(taken))
                Return 1
            End If
        End If
        Dim assignments = rest.Where(AddressOf IsAssignment).ToList()
        Dim ctorArgs = rest.Where(Function(a) Not IsAssignment(a)).ToList()

        Dim obj As Object = Nothing
        Dim allShared As Boolean = member IsNot Nothing AndAlso member.All(Function(m) m.IsStatic)
        If Not isModule AndAlso Not allShared Then
            Dim ctor = t.GetConstructors().Where(Function(c) Fits(c.GetParameters(), ctorArgs.Count)).OrderBy(Function(c) c.GetParameters().Length).FirstOrDefault()
            If ctor Is Nothing Then
                Console.Error.WriteLine("No constructor of " & t.FullName & " takes " & ctorArgs.Count & " argument(s)")
                Return 1
            End If
            obj = ctor.Invoke(Convert(ctor.GetParameters(), ctorArgs))
        End If
        ' Mono saves a setting that was never set as empty: each is set to its own value, so Save keeps them.
        If TypeOf obj Is Configuration.SettingsBase Then
            Dim settings = CType(obj, Configuration.SettingsBase)
            For Each sp As Configuration.SettingsProperty In settings.Properties
                settings(sp.Name) = settings(sp.Name)
            Next
        End If
        For Each a In assignments
            Dim name = a.Substring(0, a.IndexOf("="c)), value = a.Substring(a.IndexOf("="c) + 1)
            Dim flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.IgnoreCase
            Dim p = t.GetProperty(name, flags), f = t.GetField(name, flags)
            If p IsNot Nothing Then
                p.SetValue(obj, ConvertTo(value, p.PropertyType))
            ElseIf f IsNot Nothing Then
                f.SetValue(obj, ConvertTo(value, f.FieldType))
            Else
                Console.Error.WriteLine("Unknown property or field of " & t.FullName & ": " & name)
                Return 1
            End If
        Next

        If member Is Nothing Then
            If TypeOf obj Is Form Then
                CType(obj, Form).ShowDialog()
                PrintState(t, obj)
                CType(obj, Form).Dispose()
            End If
            Return 0
        End If

        ' The start plays the host program: its main window, titled with the program's name, is open while the members run.
        Dim host As New Form With {.Text = GetSetting("DrasanexN", "generale", "nomeprg", "Drasanex")}
        host.Show()
        CallerWindows.Add(host)
        ' "+" starts the next member called on the same object.
        Dim calls As New List(Of List(Of String)) From {New List(Of String)}
        For Each a In memberArgs
            If a = "+" Then calls.Add(New List(Of String)) Else calls.Last().Add(a)
        Next
        For c = 0 To calls.Count - 1
            If c > 0 Then
                If calls(c).Count = 0 OrElse Not HasMember(t, calls(c)(0)) Then
                    Console.Error.WriteLine("Unknown member of " & t.FullName & ": " & calls(c).FirstOrDefault())
                    Return 1
                End If
                member = Members(t, calls(c)(0))
                calls(c).RemoveAt(0)
            End If
            Dim n = calls(c).Count
            Dim method = member.FirstOrDefault(Function(m) Fits(m.GetParameters(), n))
            If method Is Nothing Then
                Console.Error.WriteLine("No form of " & t.FullName & "." & member(0).Name & " takes " & n & " argument(s)")
                Return 1
            End If
            Dim pars = method.GetParameters(), values = Convert(pars, calls(c))
            Dim result = method.Invoke(If(method.IsStatic, Nothing, obj), values)
            If method.ReturnType IsNot GetType(Void) Then Console.WriteLine("Result: " & Show(result))
            For i = 0 To pars.Length - 1
                If pars(i).ParameterType.IsByRef Then Console.WriteLine(pars(i).Name & ": " & Show(values(i)))
            Next
        Next
        ' Disposed, not closed: under Mono a dialog ended by Hide leaves its owner disabled, and Close then does nothing.
        For Each f In CallerWindows
            f.Dispose()
        Next
        CallerWindows.Clear()
        ' Windows the member opened without waiting for them are kept alive until they close.
        Do While Application.OpenForms.Count > 0
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' The start created the form, so it disposes it (an undisposed form that owned a message box crashes Mono's finalizer).
        If TypeOf obj Is Form Then CType(obj, Form).Dispose()
        Return 0
    End Function

    Function FindType(name As String) As Type
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        For Each dll In Directory.GetFiles(dir, "*.dll").Concat(Directory.GetFiles(dir, "*.exe"))
            Try
                Dim t = Assembly.LoadFrom(dll).GetType(name, False, True)
                If t IsNot Nothing Then Return t
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function

    Function IsAssignment(a As String) As Boolean
        Dim i = a.IndexOf("="c)
        Return i > 0 AndAlso a.Substring(0, i).All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c)
    End Function

    Function HasMember(t As Type, name As String) As Boolean
        Return Members(t, name).Length > 0
    End Function

    Function Members(t As Type, name As String) As MethodInfo()
        Return t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).
            Where(Function(m) String.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase)).ToArray()
    End Function

    Function Fits(pars As ParameterInfo(), count As Integer) As Boolean
        Return count <= pars.Length AndAlso pars.Skip(count).All(Function(p) p.IsOptional)
    End Function

    Function Convert(pars As ParameterInfo(), args As List(Of String)) As Object()
        Dim values(pars.Length - 1) As Object
        For i = 0 To pars.Length - 1
            values(i) = If(i < args.Count, ConvertTo(args(i), pars(i).ParameterType), pars(i).DefaultValue)
        Next
        Return values
    End Function

    Function ConvertTo(value As String, t As Type) As Object
        If t.IsByRef Then t = t.GetElementType()
        If t Is GetType(String) OrElse t Is GetType(Object) Then Return value
        If t.IsEnum Then Return [Enum].Parse(t, value, True)
        If value = "" AndAlso Not t.IsValueType Then Return Nothing
        If GetType(Image).IsAssignableFrom(t) Then Return New Bitmap(value)
        If GetType(Form).IsAssignableFrom(t) Then
            Dim f = CType(Activator.CreateInstance(If(value.Equals("Form", StringComparison.OrdinalIgnoreCase), GetType(Form), FindType(value))), Form)
            f.Show()
            CallerWindows.Add(f)
            Return f
        End If
        If t.IsArray Then
            Dim parts = value.Split(";"c), arr = Array.CreateInstance(t.GetElementType(), parts.Length)
            For i = 0 To parts.Length - 1
                arr.SetValue(ConvertTo(parts(i), t.GetElementType()), i)
            Next
            Return arr
        End If
        Dim conv = ComponentModel.TypeDescriptor.GetConverter(t)
        If Not t.IsPrimitive AndAlso conv.CanConvertFrom(GetType(String)) Then Return conv.ConvertFromInvariantString(value)
        Return System.Convert.ChangeType(value, t, CultureInfo.InvariantCulture)
    End Function

    Function Show(value As Object) As String
        If value Is Nothing Then Return "Nothing"
        If TypeOf value Is Array AndAlso TypeOf value IsNot String Then
            Return "{" & String.Join(", ", CType(value, Array).Cast(Of Object)().Select(AddressOf Show)) & "}"
        End If
        Return System.Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Sub PrintState(t As Type, obj As Object)
        Dim flags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly
        For Each f In t.GetFields(flags).Where(Function(x) Not GetType(ComponentModel.Component).IsAssignableFrom(x.FieldType))
            Console.WriteLine(f.Name & " = " & Show(f.GetValue(obj)))
        Next
        For Each p In t.GetProperties(flags).Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0 AndAlso Not GetType(ComponentModel.Component).IsAssignableFrom(x.PropertyType))
            Dim v As Object
            Try
                v = p.GetValue(obj)
            Catch ex As Exception
                v = ex.GetBaseException().Message
            End Try
            Console.WriteLine(p.Name & " = " & Show(v))
        Next
    End Sub

End Module
