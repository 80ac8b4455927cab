' Lets the user pick a video capture driver, shows its live preview inside PicCapture through an
' avicap32 capture window, and grabs one frame as a Bitmap. Drivers are listed at load. Activating
' the form or pressing Start opens and connects a capture window, and every later capture message
' goes to that window through the shared handle hHwnd. Save copies the current frame through the
' clipboard into BmpSnap, closes the preview and hides the form with Annulla cleared, while Cancel
' hides it with Annulla set. The enabled state of the Start, Stop, Save and Info buttons shows
' whether a capture window is connected, and Activated and Closing read it to decide whether to
' open or close one.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class frmWebCam

    ''' <summary>
    ''' Base of the capture message range, equal to WM_USER; each WM_CAP_ constant below is an
    ''' offset from it, e.g. connect is &amp;H400 + 10 = &amp;H40A.
    ''' </summary>
    Private Const WM_CAP As Short = &H400S
    Private Const WM_CAP_DRIVER_CONNECT As Integer = WM_CAP + 10
    Private Const WM_CAP_DRIVER_DISCONNECT As Integer = WM_CAP + 11
    Private Const WM_CAP_EDIT_COPY As Integer = WM_CAP + 30

    Public Const WM_CAP_GET_STATUS = WM_CAP + 54
    Public Const WM_CAP_DLG_VIDEOFORMAT = WM_CAP + 41
    Private Const WM_CAP_SET_PREVIEW As Integer = WM_CAP + 50
    Private Const WM_CAP_SET_PREVIEWRATE As Integer = WM_CAP + 52
    Private Const WM_CAP_SET_SCALE As Integer = WM_CAP + 53

    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_VISIBLE As Integer = &H10000000

    ''' <summary>
    ''' SetWindowPos flags; only SWP_NOMOVE and SWP_NOZORDER are combined below (2 Or 4 = 6), so
    ''' that call changes the size only and ignores HWND_BOTTOM.
    ''' </summary>
    Private Const SWP_NOMOVE As Short = &H2S
    Private Const SWP_NOSIZE As Short = 1
    Private Const SWP_NOZORDER As Short = &H4S
    Private Const HWND_BOTTOM As Short = 1

    ''' <summary>
    ''' Mirrors the native capture status block field by field; the order and Integer widths must
    ''' stay as they are because the ByRef SendMessage overload and Marshal.SizeOf treat it as raw
    ''' memory.
    ''' </summary>
    Public Structure CAPSTATUS
        Dim uiImageWidth As Integer
        Dim uiImageHeight As Integer
        Dim fLiveWindow As Integer
        Dim fOverlayWindow As Integer
        Dim fScale As Integer
        Dim ptScroll As POINTAPI
        Dim fUsingDefaultPalette As Integer
        Dim fAudioHardware As Integer
        Dim fCapFileExists As Integer
        Dim dwCurrentVideoFrame As Integer
        Dim dwCurrentVideoFramesDropped As Integer
        Dim dwCurrentWaveSamples As Integer
        Dim dwCurrentTimeElapsedMS As Integer
        Dim hPalCurrent As Integer
        Dim fCapturingNow As Integer
        Dim dwReturn As Integer
        Dim wNumVideoAllocated As Integer
        Dim wNumAudioAllocated As Integer
    End Structure

    Public Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private DeviceID As Integer = 0
    ''' <summary>
    ''' Handle of the capture window created in OpenPreviewWindow; it keeps its old value after the
    ''' window is destroyed.
    ''' </summary>
    Private hHwnd As Integer
    ''' <summary>
    ''' Frame stored by Save; the caller reads it after the form hides, together with Annulla.
    ''' </summary>
    Private _BmpSnap As Bitmap
    Private _Annulla As Boolean


    Public Property BmpSnap As Bitmap
        Get
            Return _BmpSnap
        End Get
        Set(value As Bitmap)
            _BmpSnap = value
        End Set
    End Property

    Public Property Annulla As Boolean
        Get
            Return _Annulla
        End Get
        Set(value As Boolean)
            _Annulla = value
        End Set
    End Property

    Private Sub AvviaWebCAm()
        ' List rows match driver indices because LoadDeviceList appends them in index order from
        ' 0, so the selected row is the driver number to connect.
        DeviceID = lstDevices.SelectedIndex
        OpenPreviewWindow()
        Dim Status As New CAPSTATUS
        ' The driver fills the status block by reference, with wParam giving its size in bytes.
        SendMessage(hHwnd, WM_CAP_GET_STATUS, Marshal.SizeOf(Status), Status)
    End Sub

    Private Sub frmWebCam_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Start is disabled while a preview is connected, so reactivating the form does not open a
        ' second capture window; after Stop or Save it is enabled again and the next activation
        ' restarts the preview.
        If BtnStart.Enabled = True Then
            AvviaWebCAm()
        End If
    End Sub
    Private Sub frmWebCam_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Border sizes are outer size minus client size; e.g. an 816-wide form with an 800-wide
        ' client gives 16, and with BtnInfo at Left 500, Width 100 the form becomes 500 + 100 + 16
        ' + 6 = 622 wide.
        Dim lBorderWidth As Short = (Me.Width - Me.ClientRectangle.Width)
        Dim lBorderHeight As Short = (Me.Height - Me.ClientRectangle.Height)
        Me.Width = BtnInfo.Left + BtnInfo.Width + lBorderWidth + 6
        Me.Height = BtnInfo.Top + BtnInfo.Height + lBorderHeight + 6

        LoadDeviceList()

        ' With no driver, a placeholder row fills the list and Start stays disabled, so neither
        ' Activated nor Start reaches AvviaWebCAm with that row.
        If lstDevices.Items.Count > 0 Then
            BtnStart.Enabled = True
            lstDevices.SelectedIndex = 0
            BtnStart.Enabled = True
        Else
            lstDevices.Items.Add("Nessuna periferica presente")
            BtnStart.Enabled = False
        End If

        Me.AutoScrollMinSize = New System.Drawing.Size(100, 100)
        BtnStop.Enabled = False
        BtnSave.Enabled = False
        BtnInfo.Enabled = False
        PicCapture.SizeMode = PictureBoxSizeMode.StretchImage
        ' Only Save clears it, so closing the window without a still counts as a cancel.
        Annulla = True
    End Sub

    ''' <summary>
    ''' Queries driver indices 0, 1, 2 and so on, and stops at the first index that returns False,
    ''' so a gap ends the scan. Both strings are preset to 100 spaces as buffers for the driver to
    ''' write into, and Trim drops the padding.
    ''' </summary>
    Private Sub LoadDeviceList()

        Dim strName As String = Space(100)
        Dim strVer As String = Space(100)
        Dim bReturn As Boolean
        Dim x As Short = 0

        Do
            '                                           Still get a version number here.
            bReturn = capGetDriverDescriptionA(x, strName, 100, strVer, 100)

            If bReturn Then _
                lstDevices.Items.Add(strName.Trim)

            x = x + 1
        Loop Until bReturn = False

    End Sub

    ''' <summary>
    ''' Creates the capture window as a child of PicCapture and keeps it only if the driver connect
    ''' succeeds. It then turns on scaling, sets a 66 ms preview interval (about 15 frames per
    ''' second), starts the preview and shrinks the window to the PictureBox size. If the connect
    ''' fails, the window is destroyed.
    ''' </summary>
    Private Sub OpenPreviewWindow()
        Dim iHeight As Integer = PicCapture.Height
        Dim iWidth As Integer = PicCapture.Width

        'Open Preview window in picturebox
        hHwnd = capCreateCaptureWindowA(DeviceID.ToString, WS_VISIBLE Or WS_CHILD, 0, 0, 1280, 1024, PicCapture.Handle.ToInt32, 0)

        'Connect to device
        If SendMessage(hHwnd, WM_CAP_DRIVER_CONNECT, DeviceID, 0) Then
            'Set the preview scale
            SendMessage(hHwnd, WM_CAP_SET_SCALE, True, 0)
            'Set the preview rate (ms)
            SendMessage(hHwnd, WM_CAP_SET_PREVIEWRATE, 66, 0)
            'Start previewing the image
            SendMessage(hHwnd, WM_CAP_SET_PREVIEW, True, 0)
            'Resize window to fit in PictureBox
            SetWindowPos(hHwnd, HWND_BOTTOM, 0, 0, PicCapture.Width, PicCapture.Height, SWP_NOMOVE Or SWP_NOZORDER)

            'Enable the Save menuitem & toolbar button
            BtnSave.Enabled = True
            BtnStop.Enabled = True
            BtnStart.Enabled = False
            BtnInfo.Enabled = True
        Else
            'Error connecting to device close window
            DestroyWindow(hHwnd)
            BtnSave.Enabled = False
        End If

    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles BtnStart.Click
        AvviaWebCAm()
    End Sub

    ''' <summary>
    ''' Disconnects the driver before destroying its window; callers reset the buttons themselves.
    ''' </summary>
    Private Sub ClosePreviewWindow()

        ' Disconnect from device
        SendMessage(hHwnd, WM_CAP_DRIVER_DISCONNECT, DeviceID, 0)

        ' close the window
        DestroyWindow(hHwnd)

    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles BtnStop.Click

        ClosePreviewWindow()
        BtnSave.Enabled = False
        BtnStart.Enabled = True
        BtnInfo.Enabled = False
        BtnStop.Enabled = False
    End Sub

    ''' <summary>
    ''' The driver copies the current frame to the system clipboard, replacing its contents, and the
    ''' frame is read back as a Bitmap. If no bitmap is present, nothing changes and the preview
    ''' keeps running.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        ' get the image from the clipboard
        SendMessage(hHwnd, WM_CAP_EDIT_COPY, 0, 0)
        Dim iDataObject As IDataObject
        ' *** IDataObject = interface
        iDataObject = Clipboard.GetDataObject

        If iDataObject.GetDataPresent(GetType(System.Drawing.Bitmap)) Then
            BmpSnap = CType(iDataObject.GetData(GetType(Bitmap)), Bitmap)
            PicCapture.Image = BmpSnap
            ClosePreviewWindow()
            BtnSave.Enabled = False
            BtnStop.Enabled = False
            BtnStart.Enabled = True
            BtnInfo.Enabled = False
            Trace.Assert(BmpSnap IsNot Nothing)
            Annulla = False
            ' Hide rather than Close keeps the form and BmpSnap available to the caller.
            Me.Hide()
        End If

    End Sub

    Private Sub frmWebCam_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stop is enabled exactly while a capture window is connected, so only an open preview is
        ' disconnected.
        If BtnStop.Enabled = True Then
            ClosePreviewWindow()
        End If
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles BtnInfo.Click

        SendMessage(hHwnd, WM_CAP_DLG_VIDEOFORMAT, 0, 0)

    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        Annulla = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Three overloads share one entry point; the Boolean wParam one is chosen where True is
    ''' passed, and the CAPSTATUS one lets the driver fill the structure in place.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As CAPSTATUS) As Boolean
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Boolean, ByRef lParam As Integer) As Boolean
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Boolean
    Public Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function DestroyWindow Lib "user32" (ByVal hndw As Integer) As Boolean

    Public Declare Function capCreateCaptureWindowA Lib "avicap32.dll" (ByVal lpszWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Short, ByVal hWndParent As Integer, ByVal nID As Integer) As Integer
    Public Declare Function capGetDriverDescriptionA Lib "avicap32.dll" (ByVal wDriver As Short, ByVal lpszName As String, ByVal cbName As Integer, ByVal lpszVer As String, ByVal cbVer As Integer) As Boolean

End Class
