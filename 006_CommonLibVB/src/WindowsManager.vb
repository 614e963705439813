' Win32 declarations and thin wrappers for switching windows, sending Start-key keystrokes and
' changing taskbar state through user32 and shell32. Taskbar state is read and written with
' SHAppBarMessage using an APPBARDATA whose cbSize is set first. The one instance member,
' m_windows, is refilled by EnumerateWindows: EnumDesktopWindows calls EnumWindows once per
' top-level window, and each titled, visible window becomes a WindowInfo. Call EnumerateWindows
' before reading Windows, because the collection otherwise holds the previous snapshot or nothing.
Imports System.Runtime.InteropServices
Imports System.Text
Public Class WindowsManager
    ''' <summary>
    ''' These SWP bits are combined with Or to form the wFlags argument of SetWindowPos.
    ''' </summary>
    Public Const SWP_NOSIZE = &H1
    Public Const SWP_NOMOVE = &H2
    Public Const SWP_NOZORDER = &H4
    Public Const SWP_NOREDRAW = &H8
    Public Const SWP_NOACTIVATE = &H10
    Public Const SWP_FRAMECHANGED = &H20 ' The frame changed: send WM_NCCALCSIZE
    Public Const SWP_SHOWWINDOW = &H40
    Public Const SWP_HIDEWINDOW = &H80
    Public Const SWP_NOCOPYBITS = &H100
    Public Const SWP_NOOWNERZORDER = &H200  ' Don't do owner Z ordering
    Public Const SWP_NOSENDCHANGING = &H400 ' Don't send WM_WINDOWPOSCHANGING

    Public Const WS_MINIMIZE = &H20000000
    Public Const HWND_TOP = 0
    Public Const GW_HWNDFIRST = 0
    Public Const GW_HWNDNEXT = 2
    Public Const GWL_STYLE = -16
    Public Const SW_RESTORE = 9
    Public Const VK_STARTKEY = 91
    Public Const KEYEVENTF_KEYUP = &H2

    Public Const ABS_AUTOHIDE = &H1
    Public Const ABS_ALWAYSONTOP = &H2
    Public Const WS_VISIBLE = &H10000000
    Public Const WS_BORDER = &H800000
    Public Const WS_CLIPSIBLINGS = &H4000000
    Public Const WS_THICKFRAME = &H40000
    Public Const WS_GROUP = &H20000
    Public Const WS_TABSTOP = &H10000


    Public Enum ABNotify
        ABN_STATECHANGE = 0
        ABN_POSCHANGED = 1
        ABN_FULLSCREENAPP = 2
        ABN_WINDOWARRANGE = 3
    End Enum
    Public Enum ABEdge
        ABE_LEFT = 0
        ABE_TOP = 1
        ABE_RIGHT = 2
        ABE_BOTTOM = 3
    End Enum
    Public Enum ABMsg
        ABM_NEW = 0
        ABM_REMOVE = 1
        ABM_QUERYPOS = 2
        ABM_SETPOS = 3
        ABM_GETSTATE = 4
        ABM_GETTASKBARPOS = 5
        ABM_ACTIVATE = 6
        ABM_GETAUTOHIDEBAR = 7
        ABM_SETAUTOHIDEBAR = 8
        ABM_WINDOWPOSCHANGED = 9
        ABM_SETSTATE = 10
    End Enum
    ''' <summary>
    ''' Sequential layout mirrors the native struct so it marshals by reference to SHAppBarMessage.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
        Public Structure APPBARDATA
        Public cbSize As Integer
        Public hWnd As IntPtr
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        Public rc As RECT
        Public lParam As IntPtr
    End Structure
    <StructLayout(LayoutKind.Sequential)> _
        Public Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure
    ''' <summary>
    ''' Callback shape for EnumDesktopWindows: a window handle plus the lParam passed through.
    ''' Returning False stops the enumeration.
    ''' </summary>
    Public Delegate Function EnumCallback(ByVal p0 As System.IntPtr, ByVal p1 As Integer) As Boolean
    <DllImport("shell32.dll")> _
    Public Shared Function SHAppBarMessage(ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As UInteger
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function GetSystemMetrics(index As Integer) As Integer
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function MoveWindow( _
            ByVal hWnd As IntPtr, _
            ByVal x As Integer, _
            ByVal y As Integer, _
            ByVal cx As Integer, _
            ByVal cy As Integer, _
            ByVal repaint As Boolean _
            ) As Boolean
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function RegisterWindowMessage( _
            ByVal msg As String _
            ) As Integer
    End Function
    <DllImport("User32.dll")> _
    Public Shared Sub keybd_event( _
            ByVal bVk As Byte, _
            ByVal bScan As Byte, _
            ByVal dwFlags As Integer, _
            ByVal dwExtraInfo As Integer _
            )
    End Sub
    <DllImport("User32.dll")> _
    Public Shared Function GetWindow(ByVal hWnd As Integer, ByVal wCmd As Integer) As Integer
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function GetWindowWord( _
            ByVal hWnd As Integer, _
            ByVal nIndex As Integer _
            ) As Short
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function GetWindowLong( _
            ByVal hWnd As Integer, _
            ByVal nIndex As Integer) _
        As Integer
    End Function
    ''' <summary>
    ''' Binds to the StringBuilder overload. With capacity 44, titles longer than 43 characters come
    ''' back truncated, since the count includes the terminator.
    ''' </summary>
    Public Shared Function GetWindowTitle(ByVal hWnd As IntPtr) As String
        Dim sb As New StringBuilder(44)
        GetWindowText(hWnd, sb, sb.Capacity)

        Return sb.ToString
    End Function
    ''' <summary>
    ''' True when the WS_VISIBLE style bit is set. The Long handle is narrowed to Integer for the
    ''' call.
    ''' </summary>
    Public Shared Function IsTask(ByVal hWnd As Long) As Boolean
        Return ((GetWindowLong(hWnd, GWL_STYLE) And WS_VISIBLE) = WS_VISIBLE)
    End Function


    <DllImport("User32.dll")> _
    Public Shared Function GetWindowText(ByVal hWnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    End Function

    <DllImport("User32.dll")> _
    Public Shared Function GetWindowTextLength(ByVal hWnd As Integer) As Integer
    End Function

    <DllImport("User32.dll")> _
    Public Shared Function SetWindowPos(ByVal hWnd As Integer, _
            ByVal hWndInsertAfter As Integer, _
            ByVal x As Integer, ByVal y As Integer, _
            ByVal cx As Integer, ByVal cy As Integer, _
            ByVal wFlags As Integer) As Integer
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function ShowWindow(ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer
    End Function
    ''' <summary>
    ''' A minimized window is restored first, then raised to the top of the Z-order with its
    ''' position and size kept. Both API results are discarded.
    ''' </summary>
    Public Shared Sub SwitchTo(ByVal hWnd As Long)
        If (GetWindowLong(hWnd, GWL_STYLE) And WS_MINIMIZE) > 0 Then
            Dim n As Long = ShowWindow(hWnd, SW_RESTORE)
        End If
        Dim x As Long = SetWindowPos(hWnd, HWND_TOP, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
    End Sub
    ''' <summary>
    ''' Presses Start, taps key &amp;H4D, then releases Start. The releases happen in reverse order
    ''' of the presses, so the keys act as one chord.
    ''' </summary>
    Public Shared Sub MinimizeAll()
        keybd_event(VK_STARTKEY, 0, 0, 0)
        keybd_event(&H4D, 0, 0, 0)
        keybd_event(&H4D, 0, KEYEVENTF_KEYUP, 0)
        keybd_event(VK_STARTKEY, 0, KEYEVENTF_KEYUP, 0)
    End Sub
    ''' <summary>
    ''' Each taskbar setter sends one ABM_SETSTATE with a single lParam, so the last write wins.
    ''' Here the AutoHide True write leaves auto-hide on without always-on-top. The taskbar window
    ''' is then located by its class name and hidden.
    ''' </summary>
    Public Shared Sub HideTaskBar()
        TaskBarAlwaysOnTop = False
        TaskBarAutoHide = True
        SetWindowPos( _
            FindWindow("Shell_TrayWnd", ""), 0, 0, 0, 0, 0, &H2A Or SWP_HIDEWINDOW Or SWP_NOSIZE)
    End Sub
    ''' <summary>
    ''' The AutoHide False setter already sends ABS_ALWAYSONTOP, and the AlwaysOnTop setter sends it
    ''' again. The final state is always-on-top with auto-hide off, followed by a SetWindowPos on
    ''' the taskbar window.
    ''' </summary>
    Public Shared Sub ShowTaskBar()
        TaskBarAutoHide = False
        TaskBarAlwaysOnTop = True
        SetWindowPos(FindWindow("Shell_TrayWnd", ""), 0, 0, 0, 0, 0, &H4B)
    End Sub
    <DllImport("User32.dll")> _
    Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    End Function

    Public Shared Property TaskBarAutoHide() As Boolean
        Get
            Dim abd As New APPBARDATA

            abd.cbSize = Len(abd)

            ' True when the ABS_AUTOHIDE bit is set: states 1 and 3 return True, 0 and 2
            ' return False.
            Return (CInt(SHAppBarMessage(ABMsg.ABM_GETSTATE, abd)) And ABS_AUTOHIDE) = ABS_AUTOHIDE
        End Get
        Set(ByVal value As Boolean)
            ' False does not send 0; it sends ABS_ALWAYSONTOP. Turning auto-hide off therefore
            ' also switches always-on-top on.
            Dim abd As New APPBARDATA
            abd.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(abd)
            If value Then
                abd.lParam = ABS_AUTOHIDE
            Else
                abd.lParam = ABS_ALWAYSONTOP
            End If
            SHAppBarMessage(ABMsg.ABM_SETSTATE, abd)
        End Set
    End Property
    Public Shared Property TaskBarAlwaysOnTop() As Boolean
        Get
            Dim abd As New APPBARDATA

            abd.cbSize = Len(abd)

            ' True when the ABS_ALWAYSONTOP bit is set: states 2 and 3 return True, 0 and 1
            ' return False.
            Return (CInt(SHAppBarMessage(ABMsg.ABM_GETSTATE, abd)) And ABS_ALWAYSONTOP) = ABS_ALWAYSONTOP
        End Get
        Set(ByVal value As Boolean)
            ' False sends 0, which clears both state bits, so auto-hide is turned off as well.
            Dim abd As New APPBARDATA
            abd.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(abd)
            If value Then
                abd.lParam = ABS_ALWAYSONTOP
            Else
                abd.lParam = 0
            End If
            SHAppBarMessage(ABMsg.ABM_SETSTATE, abd)
        End Set
    End Property
    ''' <summary>
    ''' A single press and release of the Start key.
    ''' </summary>
    Public Shared Sub OpenStartMenu()
        keybd_event(VK_STARTKEY, 0, 0, 0)
        keybd_event(VK_STARTKEY, 0, KEYEVENTF_KEYUP, 0)
    End Sub
    ''' <summary>
    ''' Snapshot of a window's title, handle and owning process id. ProductName is queried live on
    ''' every access and yields "" if the process lookup or module read throws.
    ''' </summary>
    Public Class WindowInfo
        Public Title As String
        Public Handle As Long
        Public ProcessId As Long
        Public ReadOnly Property ProductName() As String
            Get
                Try
                    Return System.Diagnostics.Process.GetProcessById(ProcessId).MainModule.FileVersionInfo.ProductName
                Catch ex As Exception

                End Try
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Produces text such as "Product: Title (handle: 1234)". It returns "" whenever the
        ''' product name is empty, so all such windows share the same empty Name.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                If ProductName = "" Then Return ""
                Return ProductName & ": " & Title & " (handle: " & Handle & ")"
            End Get
        End Property
        Public Sub New(ByVal p_title As String, ByVal p_handle As Long, p_process_id As Long)
            Title = p_title
            Handle = p_handle
            ProcessId = p_process_id
        End Sub
    End Class
    ''' <summary>
    ''' Both lookups scan linearly by Name and stop at the first match. A search for "" matches any
    ''' window whose product name could not be read.
    ''' </summary>
    Public Class WindowInfoCollection
        Inherits System.Collections.ObjectModel.Collection(Of WindowInfo)
        Public Sub New()
        End Sub
        Public Function ContainsName(ByVal name As String) As Boolean
            For Each w As WindowInfo In Items
                If w.Name = name Then
                    Return True
                End If
            Next
            Return False
        End Function
        Public Function FindItemByName(ByVal name As String) As WindowInfo
            For Each w As WindowInfo In Items
                If w.Name = name Then
                    Return w
                End If
            Next
            Return Nothing
        End Function
    End Class
    ''' <summary>
    ''' Per-instance snapshot, cleared and refilled by EnumerateWindows.
    ''' </summary>
    Dim m_windows As New WindowInfoCollection

    Public ReadOnly Property Windows() As WindowInfoCollection
        Get
            Return m_windows
        End Get
    End Property

    ''' <summary>
    ''' Skips windows whose trimmed title is empty. process_id actually holds the window handle
    ''' narrowed to Int32, while lpdwProcessId receives the owning process id. Only windows passing
    ''' IsTask are added, and True is always returned so every window is visited.
    ''' </summary>
    Private Function EnumWindows(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean

        Dim tmp_str As String = GetWindowTitle(hWnd).Trim
        Dim process_id As Integer
        Dim lpdwProcessId As UInteger
        If tmp_str <> "" Then
            process_id = hWnd.ToInt32
            GetWindowThreadProcessId(hWnd, lpdwProcessId)
            If IsTask(process_id) Then
                m_windows.Add(New WindowInfo(tmp_str, process_id, lpdwProcessId))
            End If
        End If

        Return True ' true to continue, false to end windows enumeration
    End Function

    ''' <summary>
    ''' Clears first, so the collection reflects only this enumeration. IntPtr.Zero selects the
    ''' current desktop. The local cb keeps the delegate alive for the synchronous call, and the
    ''' API's success flag is returned.
    ''' </summary>
    Public Function EnumerateWindows() As Boolean
        m_windows.Clear()
        Dim cb As EnumCallback = AddressOf EnumWindows
        Return EnumDesktopWindows(IntPtr.Zero, cb, 0)
    End Function
    <DllImport("User32.dll")> _
    Public Shared Function EnumDesktopWindows(ByVal DesktopIndex As IntPtr, ByVal Callback As EnumCallback, ByVal lParam As Int32) As Boolean
    End Function

    <DllImport("User32.dll")> _
    Public Shared Function GetWindowText(ByVal Handle As IntPtr, ByVal Builder As System.Text.StringBuilder, ByVal Capacity As Int32) As Int32
    End Function
    <DllImport("User32.dll", SetLastError:=True)> _
    Public Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, _
            <Out()> ByRef lpdwProcessId As UInt32) _
        As UInt32
    End Function
End Class
