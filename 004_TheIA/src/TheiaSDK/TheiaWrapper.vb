' Wraps the native Theia library for VB.NET: it declares the library's exported functions through
' P/Invoke, loads and releases the DLL explicitly through kernel32, and offers checked wrappers
' around some of those calls. LoadTheiaLibrary and UnloadTheiaLibrary keep a shared reference
' count, and every change to the handle, the count and the ownership flag happens under one shared
' lock. Callers must call LoadTheiaLibrary before any Safe wrapper and balance each successful
' load with one UnloadTheiaLibrary. When the count drops to zero, QCoreExit runs before the module
' is freed. The Safe wrappers turn every failure into a False return instead of an exception.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text

Namespace TheiaSDK
''' <summary>
''' Wrapper per utilizzare libTheia22.dll in VB.NET - DLL non atomica con gestione dinamica
''' </summary>
Public Class TheiaWrapper

    ' Nome della DLL Theia
    Private Const DLL_NAME As String = "libTheia22.dll"
    Public Const BUFFER_SIZE As Integer = 1024
    Public Const MAX_IMAGES As Integer = 10

    ' === P/Invoke per controllo dinamico della DLL ===
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function LoadLibrary(lpFileName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Lowers the module's reference count held by the operating system, and it is called only for
    ''' a handle this class obtained through LoadLibrary.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function FreeLibrary(hModule As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the handle of a module that is already loaded without adding a reference to it, so a
    ''' handle obtained this way must not be passed to FreeLibrary.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function GetModuleHandle(lpModuleName As String) As IntPtr
    End Function

    ''' <summary>
    ''' The Ansi charset matters here because GetProcAddress takes export names only as ANSI
    ''' strings.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function GetProcAddress(hModule As IntPtr, lpProcName As String) As IntPtr
    End Function

    ' === P/Invoke Declarations (non modificare) ===

    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreVersion(buffer As StringBuilder, bufferSize As Integer)

    End Sub

    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreSetLogFile(<MarshalAs(UnmanagedType.LPStr)> file As String)

    End Sub

    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreExit()

    End Sub

    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreLoadProjectData(<MarshalAs(UnmanagedType.LPStr)> file As String) As Boolean
    End Function

    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreSetBaseImage(<MarshalAs(UnmanagedType.LPStr)> imageName As String) As Boolean
    End Function

    ''' <summary>
    ''' The Single arrays are marshaled as pointers to their first element, so the caller must
    ''' allocate them at the length the native side reads or writes.
    ''' </summary>
    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreEpipolarCompute(abc() As Single, point2D() As Single,
                                               <MarshalAs(UnmanagedType.LPStr)> imageName As String) As Boolean
    End Function

    ''' <summary>
    ''' The native code writes into the StringBuilder, so bufferSize should not exceed the builder's
    ''' capacity.
    ''' </summary>
    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCorePositionCompute(buffer As StringBuilder, bufferSize As Integer,
                                               point2D() As Single,
                                               <MarshalAs(UnmanagedType.LPStr)> imageName As String) As Boolean
    End Function

    <DllImport("libTheia22.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreRecordStart(<MarshalAs(UnmanagedType.LPStr)> path As String) As Boolean
    End Function

    ''' <summary>
    ''' By default a Boolean return is marshaled as a 4-byte Win32 BOOL.
    ''' </summary>
    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreRecordRuning() As Boolean
    End Function

    ''' <summary>
    ''' The save argument is likewise marshaled as a 4-byte BOOL.
    ''' </summary>
    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreRecordStop(save As Boolean) As Boolean
    End Function

    ' Manage the calibration
    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreCaliStart(ByVal xSize As Integer, ByVal ySize As Integer, ByVal chessSize As Integer)

    End Sub

    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreCaliStop()

    End Sub

    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreCaliRunning() As Boolean
    End Function

    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function QCoreCaliCapture() As Boolean
    End Function

    ''' <summary>
    ''' All four Double arrays must be allocated by the caller before the native side fills them.
    ''' </summary>
    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreCaliResult(k() As Double, r() As Double, t() As Double, f() As Double)

    End Sub

    <DllImport("libTheia22.dll", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub QCoreCaliResult3(c() As Double)

    End Sub

    ' === Gestione dinamica DLL ===
    Private Shared _dllHandle As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Counts the successful LoadTheiaLibrary calls that no UnloadTheiaLibrary call has matched
    ''' yet.
    ''' </summary>
    Private Shared _dllLoadCount As Integer = 0
    ''' <summary>
    ''' This flag is True only when the handle came from LoadLibrary, which limits FreeLibrary to
    ''' the reference this class added itself.
    ''' </summary>
    Private Shared _dllOwned As Boolean = False
    ''' <summary>
    ''' This lock guards the three fields above and is also held for the length of each Safe native
    ''' call.
    ''' </summary>
    Private Shared _lockObject As New Object()

    ''' <summary>
    ''' Carica esplicitamente la DLL in memoria
    ''' </summary>
    Public Shared Function LoadTheiaLibrary() As Boolean
        SyncLock _lockObject
            Try
                ' Only the first load resolves the handle, and later loads just raise the count.
                ' For example, two loads give a count of 2, and after one unload the count is 1
                ' and the DLL stays loaded.
                If _dllHandle = IntPtr.Zero Then
                    ' Prova prima a ottenere handle se già caricata
                    _dllHandle = GetModuleHandle(DLL_NAME)

                    ' Se non già caricata, caricala
                    If _dllHandle = IntPtr.Zero Then
                        _dllHandle = LoadLibrary(DLL_NAME)
                        ' A handle found by GetModuleHandle leaves this flag False, so the DLL is
                        ' not freed by this class.
                        _dllOwned = _dllHandle <> IntPtr.Zero
                    End If

                    If _dllHandle = IntPtr.Zero Then
                        ' SetLastError=True on LoadLibrary makes GetLastWin32Error valid here. The
                        ' throw skips the count increment and is caught below.
                        Throw New Win32Exception(Marshal.GetLastWin32Error(), $"Impossible to load {DLL_NAME}")
                    End If
                End If

                _dllLoadCount += 1
                Return True

            Catch ex As Exception
                ' On any failure the handle stays Zero and the count is unchanged.
                Return False
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Scarica la DLL dalla memoria quando non serve più
    ''' </summary>
    Public Shared Sub UnloadTheiaLibrary()
        SyncLock _lockObject
            Try
                ' An unload with nothing loaded does nothing, so extra calls cannot push the count
                ' below zero.
                If _dllHandle <> IntPtr.Zero AndAlso _dllLoadCount > 0 Then
                    _dllLoadCount -= 1

                    ' Scarica solo se non ci sono più riferimenti
                    If _dllLoadCount = 0 Then
                        ' Chiamata esplicita di cleanup prima dello scarico
                        Try
                            ' QCoreExit runs at count zero even when this class does not own the
                            ' handle.
                            QCoreExit()
                        Catch
                            ' Ignora errori durante cleanup
                        End Try

                        ' Releases only the reference this class took with LoadLibrary; other
                        ' references held by the process are left in place.
                        If _dllOwned Then
                            FreeLibrary(_dllHandle)
                        End If

                        _dllOwned = False
                        _dllHandle = IntPtr.Zero

                        ' Forza garbage collection per liberare completamente
                        GC.Collect()
                        ' Waiting for pending finalizers lets them release what they hold, and the
                        ' second collection then reclaims objects freed by those finalizers.
                        GC.WaitForPendingFinalizers()
                        GC.Collect()
                    End If
                End If
            Catch ex As Exception
            Finally
                ' Runs even when cleanup threw, and resets all state whenever no load is still
                ' outstanding. A positive count is left as it is.
                If _dllLoadCount <= 0 Then
                    _dllHandle = IntPtr.Zero
                    _dllOwned = False
                    _dllLoadCount = 0
                End If
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Verifica se la DLL è attualmente caricata
    ''' </summary>
    Public Shared Function IsDllLoaded() As Boolean
        SyncLock _lockObject
            ' The DLL counts as loaded only when both conditions hold, so a handle left with a
            ' count of zero counts as not loaded.
            Return _dllHandle <> IntPtr.Zero AndAlso _dllLoadCount > 0
        End SyncLock
    End Function

    ''' <summary>
    ''' Ottiene informazioni sullo stato della DLL
    ''' </summary>
    Public Shared Function GetDllInfo() As String
        SyncLock _lockObject
            Return $"Handle: {_dllHandle}, LoadCount: {_dllLoadCount}"
        End SyncLock
    End Function

    ' === Wrapper Helper Functions (Sicure) ===

    ''' <summary>
    ''' Assicura che la DLL sia caricata prima di chiamare le funzioni
    ''' </summary>
    Private Shared Sub EnsureDllLoaded()
        ' IsDllLoaded takes _lockObject again while the Safe wrappers already hold it. This works
        ' because SyncLock is reentrant for the thread that owns the lock.
        If Not IsDllLoaded() Then
            Throw New InvalidOperationException("La DLL THEIA non è caricata. Chiamare LoadTheiaLibrary() prima.")
        End If
    End Sub

    ''' <summary>
    ''' Versione sicura di QCoreVersion con controllo caricamento
    ''' </summary>
    Public Shared Function QCoreVersionSafe(buffer As StringBuilder, bufferSize As Integer) As Boolean
        ' Every exception leads to the same False, whether it is the not-loaded check or a
        ' marshaling or entry-point error.
        Try
            ' Holding the lock during the native call keeps UnloadTheiaLibrary from running at the
            ' same time and serializes these wrapped calls.
            SyncLock _lockObject
                EnsureDllLoaded()
                QCoreVersion(buffer, bufferSize)
            End SyncLock
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Versione sicura di QCoreSetLogFile con controllo caricamento
    ''' </summary>
    Public Shared Function QCoreSetLogFileSafe(file As String) As Boolean
        Try
            SyncLock _lockObject
                EnsureDllLoaded()
                QCoreSetLogFile(file)
            End SyncLock
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Versione sicura di QCoreExit con controllo caricamento
    ''' </summary>
    Public Shared Function QCoreExitSafe() As Boolean
        Try
            SyncLock _lockObject
                ' Unlike the other wrappers, a DLL that is not loaded is not an error here, and
                ' the call returns True without doing anything.
                If IsDllLoaded() Then
                    ' This call leaves the load count unchanged, so when a later
                    ' UnloadTheiaLibrary brings the count to zero, QCoreExit is called again.
                    QCoreExit()
                End If
            End SyncLock
            Return True
        Catch
            Return False
        End Try
    End Function

End Class
End Namespace
