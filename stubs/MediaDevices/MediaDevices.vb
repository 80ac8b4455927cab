' Stand-in for the MediaDevices package (MTP access to Android controllers and tablets), which needs
' Windows Portable Devices and fails under Mono. Each "device" is a sub-folder of the folder named by the
' environment variable MEDIADEVICES_ROOT; each sub-folder of a device is one of its drives. Paths are the
' package's "\Volume\dir\file" form and map to <root>\<device>\Volume\dir\file. A device folder named like a drive
' ("E:") stands for a USB mass-storage volume (an instrument's memory seen as a drive): its FriendlyName is its
' root path, as a Windows drive's is "E:\", so callers that read it with System.IO find its files. Only the
' members the suite calls.
Imports System.IO

Namespace MediaDevices

    Public Class MediaDevice
        Implements IDisposable

        Private ReadOnly Root As String
        Public ReadOnly Property FriendlyName As String
        Public Property IsConnected As Boolean

        Private Sub New(dir As String)
            Root = dir
            FriendlyName = Path.GetFileName(dir)
            If FriendlyName.EndsWith(":") Then FriendlyName = dir & Path.DirectorySeparatorChar
        End Sub

        Public Shared Function GetDevices() As IEnumerable(Of MediaDevice)
            Dim r = Environment.GetEnvironmentVariable("MEDIADEVICES_ROOT")
            If String.IsNullOrEmpty(r) OrElse Not Directory.Exists(r) Then Return New List(Of MediaDevice)
            Return Directory.GetDirectories(r).OrderBy(Function(d) d).Select(Function(d) New MediaDevice(d)).ToList()
        End Function

        Public Sub Connect()
            If Not Directory.Exists(Root) Then Throw New IOException("Device not found: " & FriendlyName)
            IsConnected = True
        End Sub

        Public Sub Disconnect()
            IsConnected = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            IsConnected = False
        End Sub

        Private Sub CheckConnected()
            If Not IsConnected Then Throw New NotConnectedException("Not connected")
        End Sub

        ''' <summary>Maps a device path ("\Volume\dir\file") to the local file system.</summary>
        Friend Function Local(p As String) As String
            Dim parts = p.Replace("/", "\").Split({"\"c}, StringSplitOptions.RemoveEmptyEntries)
            Return Path.Combine({Root}.Concat(parts).ToArray())
        End Function

        Friend Function DevicePath(local As String) As String
            Return "\" & local.Substring(Root.Length).Trim(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, "\"c)
        End Function

        Public Function GetDrives() As MediaDriveInfo()
            CheckConnected()
            Return Directory.GetDirectories(Root).OrderBy(Function(d) d).Select(Function(d) New MediaDriveInfo(Path.GetFileName(d))).ToArray()
        End Function

        Public Function GetDirectoryInfo(p As String) As MediaDirectoryInfo
            CheckConnected()
            Return New MediaDirectoryInfo(Me, Local(p))
        End Function

        Public Function FileExists(p As String) As Boolean
            CheckConnected()
            Return File.Exists(Local(p))
        End Function

        Public Function DirectoryExists(p As String) As Boolean
            CheckConnected()
            Return Directory.Exists(Local(p))
        End Function

        Public Sub DownloadFile(p As String, s As Stream)
            CheckConnected()
            Using f = File.OpenRead(Local(p))
                f.CopyTo(s)
            End Using
        End Sub

        Public Sub UploadFile(s As Stream, p As String)
            CheckConnected()
            Dim l = Local(p)
            If File.Exists(l) Then Throw New IOException("File exists: " & p)
            Directory.CreateDirectory(Path.GetDirectoryName(l))
            Using f = File.Create(l)
                s.CopyTo(f)
            End Using
        End Sub

        Public Sub DeleteFile(p As String)
            CheckConnected()
            Dim l = Local(p)
            If Not File.Exists(l) Then Throw New FileNotFoundException(p)
            File.Delete(l)
        End Sub
    End Class

    Public Class NotConnectedException
        Inherits Exception
        Public Sub New(msg As String)
            MyBase.New(msg)
        End Sub
    End Class

    Public Class MediaDriveInfo
        Public ReadOnly Property VolumeLabel As String
        Public ReadOnly Property Name As String
        Friend Sub New(label As String)
            VolumeLabel = label
            Name = "\" & label & "\"
        End Sub
    End Class

    Public Class MediaDirectoryInfo
        Private ReadOnly Dev As MediaDevice
        Private ReadOnly LocalDir As String
        Friend Sub New(d As MediaDevice, l As String)
            Dev = d
            LocalDir = l
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(LocalDir)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return Dev.DevicePath(LocalDir)
            End Get
        End Property

        Public Function EnumerateFiles(pattern As String, opt As SearchOption) As IEnumerable(Of MediaFileInfo)
            If Not Directory.Exists(LocalDir) Then Throw New DirectoryNotFoundException(FullName)
            Return Directory.EnumerateFiles(LocalDir, pattern, opt).Select(Function(f) New MediaFileInfo(Path.GetFileName(f), Dev.DevicePath(f)))
        End Function

        Public Function EnumerateDirectories(pattern As String, opt As SearchOption) As IEnumerable(Of MediaDirectoryInfo)
            If Not Directory.Exists(LocalDir) Then Throw New DirectoryNotFoundException(FullName)
            Return Directory.EnumerateDirectories(LocalDir, pattern, opt).Select(Function(d) New MediaDirectoryInfo(Dev, d))
        End Function
    End Class

    Public Class MediaFileInfo
        Public ReadOnly Property Name As String
        Public ReadOnly Property FullName As String
        Friend Sub New(n As String, f As String)
            Name = n
            FullName = f
        End Sub
    End Class
End Namespace
