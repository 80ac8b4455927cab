Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' System.IO.Ports.SerialPort that raises DataReceived itself. Mono never raises that event and
''' its ReceivedBytesThreshold setter throws, so while the port is open a background thread raises
''' DataReceived about every 20 ms as long as bytes are waiting. ReadGPS and frm_setup bind to this
''' class unchanged.
''' </summary>
Public Class SerialPort
    Inherits System.IO.Ports.SerialPort

    Public Shadows Event DataReceived As SerialDataReceivedEventHandler
    Public Shadows Property ReceivedBytesThreshold As Integer = 1
    Private Poller As Thread
    Private Polling As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub

    Public Shadows Sub Open()
        MyBase.Open()
        Polling = True
        Poller = New Thread(AddressOf Poll) With {.IsBackground = True, .Name = "SerialPort.DataReceived"}
        Poller.Start()
    End Sub

    Public Shadows Sub Close()
        StopPolling()
        MyBase.Close()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        StopPolling()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub StopPolling()
        Polling = False
        If Poller IsNot Nothing AndAlso Poller IsNot Thread.CurrentThread Then Poller.Join(1000)
        Poller = Nothing
    End Sub

    Private Sub Poll()
        Dim args = CType(Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing), SerialDataReceivedEventArgs)
        Do While Polling
            Try
                If IsOpen AndAlso BytesToRead >= Math.Max(ReceivedBytesThreshold, 1) Then RaiseEvent DataReceived(Me, args)
            Catch ex As Exception
                If Not IsOpen Then Exit Do
            End Try
            Thread.Sleep(20)
        Loop
    End Sub
End Class
