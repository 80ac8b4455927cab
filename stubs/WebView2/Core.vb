' Stand-in for the Microsoft.Web.WebView2.Core types that 010_NorbeRix and 021_MappeInternet call:
' the browser environment and the event arguments of the WebView2 control. Only the members called
' by those parts exist. As with the real runtime, the environment comes back through the calling
' thread's message queue, so a caller must keep pumping messages until it arrives.
Imports System.Threading.Tasks

Namespace Microsoft.Web.WebView2.Core

    ''' <summary>Browser start options; kept only so the control can be told them.</summary>
    Public Class CoreWebView2EnvironmentOptions
        Public Property AdditionalBrowserArguments As String
        Public Property Language As String
        Public Property TargetCompatibleBrowserVersion As String
        Public Property AllowSingleSignOnUsingOSPrimaryAccount As Boolean

        Public Sub New(Optional additionalBrowserArguments As String = Nothing, Optional language As String = Nothing,
                       Optional targetCompatibleBrowserVersion As String = Nothing,
                       Optional allowSingleSignOnUsingOSPrimaryAccount As Boolean = False,
                       Optional customSchemeRegistrations As Object = Nothing)
            Me.AdditionalBrowserArguments = additionalBrowserArguments
            Me.Language = language
            Me.TargetCompatibleBrowserVersion = targetCompatibleBrowserVersion
            Me.AllowSingleSignOnUsingOSPrimaryAccount = allowSingleSignOnUsingOSPrimaryAccount
        End Sub
    End Class

    ''' <summary>The browser environment: its user-data folder is created as the real one would.</summary>
    Public Class CoreWebView2Environment
        Public ReadOnly Property BrowserExecutableFolder As String
        Public ReadOnly Property UserDataFolder As String
        Public ReadOnly Property Options As CoreWebView2EnvironmentOptions

        Private Sub New(browserFolder As String, userDataFolder As String, options As CoreWebView2EnvironmentOptions)
            BrowserExecutableFolder = browserFolder
            Me.UserDataFolder = userDataFolder
            Me.Options = options
        End Sub

        Public Shared Function CreateAsync(Optional browserExecutableFolder As String = Nothing, Optional userDataFolder As String = Nothing,
                                           Optional options As CoreWebView2EnvironmentOptions = Nothing) As Task(Of CoreWebView2Environment)
            If Not String.IsNullOrEmpty(userDataFolder) Then IO.Directory.CreateDirectory(userDataFolder)
            Dim done As New TaskCompletionSource(Of CoreWebView2Environment)
            Dim env As New CoreWebView2Environment(browserExecutableFolder, userDataFolder, options)
            Call New System.Windows.Forms.WindowsFormsSynchronizationContext().Post(Sub(s) done.SetResult(env), Nothing)
            Return done.Task
        End Function
    End Class

    Public Class CoreWebView2CreationProperties
        Public Property BrowserExecutableFolder As String
        Public Property UserDataFolder As String
        Public Property Language As String
    End Class

    Public Class CoreWebView2InitializationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property InitializationException As Exception
        Friend Sub New(ok As Boolean, ex As Exception)
            IsSuccess = ok
            InitializationException = ex
        End Sub
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean
        Friend Sub New(ok As Boolean)
            IsSuccess = ok
        End Sub
    End Class

End Namespace
