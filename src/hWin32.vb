' Wraps Win32 functions from kernel32, user32, dwmapi, oleacc and wtsapi32 as shared P/Invoke
' declarations, with small managed helpers that turn their raw results into strings, rectangles or
' booleans. Text-returning helpers preallocate a fixed-length String, pass it ByRef as the native
' buffer, then cut it to the length the call reports. Every import sets SetLastError, so after any
' failed call GetLastErrorMessage can turn Marshal.GetLastWin32Error into readable text. The
' console helpers attach to a console, write through the standard output stream and can detach
' again afterwards.
Option Explicit On
Imports hAVscr.hWin32
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class hWin32
    Public Const S_OK As Integer = 0
    ''' <summary>
    ''' Attribute index passed to DwmGetWindowAttribute by IsWindowCloaked.
    ''' </summary>
    Private Const DWMWA_CLOAKED As Integer = 14
    ''' <summary>
    ''' Message a window receives when a hotkey registered through RegisterHotKey on that window is
    ''' pressed.
    ''' </summary>
    Public Const WM_HOTKEY As Integer = &H312
    Public Const WM_PASTE As Integer = &H302

#Enable Warning BC42353 ' Function 'FormatMessage' kann nicht abgeleitet werden, da hierfür mindestens ein Parameter eine nicht unterstützte Datentypmarshallierung benötigt. Verwenden Sie einen Marshallierungsschutz.

    ''' <summary>
    ''' Backed by UInteger so its values pass straight into the wMsg parameter of
    ''' SendNotifyMessageA.
    ''' </summary>
    Public Enum WindowsMessageEnum As UInteger
        WM_CLOSE = 16
    End Enum

    ''' <summary>
    ''' Integer-backed so a member marshals directly as the nCmdShow argument of ShowWindow.
    ''' </summary>
    Public Enum ShowWindowCMD As Integer
        SW_HIDE = 0
        SW_NORMAL = 1
        SW_SHOWMINIMIZED = 2
        SW_SHOWMAXIMIZED = 3
        SW_SHOWNOACTIVATE = 4
        SW_SHOW = 5
        SW_MINIMIZE = 6
        SW_SHOWMINNOACTIVE = 7
        SW_SHOWNA = 8
        SW_RESTORE = 9
        SW_SHOWDEFAULT = 10
        SW_FORCEMINIMIZE = 11
    End Enum

#Region " System.... "

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function CloseHandle(Handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Milliseconds since system start as a 64-bit count, so unlike GetTickCount it does not wrap
    ''' after about 49.7 days.
    ''' </summary>
    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetTickCount64() As ULong
    End Function

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetLastError() As Integer
    End Function

    ''' <summary>
    ''' With VBByRefStr the caller's preallocated String is the output buffer, and nSize is its
    ''' length in characters; the return value is the count of characters written, or 0 on failure.
    ''' </summary>
    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function FormatMessage(dwFlags As Integer, lpSource As IntPtr, dwMessageId As Integer, dwLanguageId As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpBuffer As String, nSize As Integer, Arguments As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Call this directly after the failing import, before any other SetLastError call replaces the
    ''' stored code.
    ''' </summary>
    Public Shared Function GetLastErrorMessage() As String
        ' The runtime keeps the error of the last call made with SetLastError; calling GetLastError
        ' itself could read a value that the runtime has overwritten since.
        Return GetErrorMessage(Marshal.GetLastWin32Error)
    End Function

    ''' <summary>
    ''' Takes a Long so an HRESULT written as an unsigned 32-bit literal can be passed without
    ''' overflowing an Integer.
    ''' </summary>
    Public Shared Function GetErrorMessage(ErrorCode As Long) As String

        ' Codes above Integer.MaxValue get their upper 32 bits set, so CInt reads them as the
        ' signed value: &H80070005 (2147942405) becomes -2147024891, and the returned text shows
        ' that negative form.
        If ErrorCode > Integer.MaxValue Then
            ErrorCode = ErrorCode Or &HFFFFFFFF00000000L
        End If

        ' The 4095 padding characters only reserve space; whatever FormatMessage does not
        ' overwrite is cut off below.
        Dim sErrorMessage As String = New String("0"c, 4095)
        Dim iLastErrorLen As Integer = hWin32.FormatMessage(&H1000, IntPtr.Zero, CInt(ErrorCode), 0, sErrorMessage, sErrorMessage.Length, IntPtr.Zero)

        Dim Result As String
        If iLastErrorLen < 1 Then
            Result = "ErrorCode:" & ErrorCode.ToString & ", but no WindowsErrorMessage found."
        Else
            ' Remove drops the unused padding, and Trim removes the line break that system
            ' messages end with.
            Result = "ErrorCode:" & ErrorCode.ToString & " - " & sErrorMessage.Remove(iLastErrorLen).Trim
        End If

        Return Result
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function ShowCursor(bShow As Boolean) As Boolean
    End Function

    <DllImport("Dwmapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function DwmGetWindowAttribute(hwnd As IntPtr, dwAttribute As Integer, ByRef pvAttribute As IntPtr, cbAttribute As Integer) As Integer
    End Function

    Public Shared Function IsWindowCloaked(WindowHandle As IntPtr) As Boolean
        Dim pCloaked As IntPtr = IntPtr.Zero
        ' The attribute is a DWORD, so 4 bytes are asked for, and any nonzero value means the window
        ' is cloaked. pCloaked starts at zero so the unused upper bytes stay zero on 64-bit.
        If DwmGetWindowAttribute(WindowHandle, DWMWA_CLOAKED, pCloaked, 4) = S_OK Then
            ' A failed query returns False, so a window whose state cannot be read is treated as
            ' not cloaked.
            Return pCloaked <> IntPtr.Zero
        Else
            Return False
        End If
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetForegroundWindow() As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetWindowText(hwnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, cch As Integer) As Integer
    End Function

    ''' <summary>
    ''' MaxLength counts the terminating null, so at most MaxLength - 1 characters come back; an
    ''' empty title, a failed call or a negative MaxLength (which makes New String throw) all give
    ''' String.Empty.
    ''' </summary>
    Public Shared Function GetWindowText(WindowHandle As IntPtr, MaxLength As Integer) As String
        Try
            Dim sWindowsText As String = New String("0"c, MaxLength)
            Dim iTextLen As Integer = GetWindowText(WindowHandle, sWindowsText, sWindowsText.Length)
            If iTextLen < 1 Then Return String.Empty

            Return sWindowsText.Remove(iTextLen)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    <DllImport("User32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As Rectangle) As Integer
    End Function

    Public Shared Function GetWindowRectangle(WindowHandle As IntPtr) As Rectangle
        Dim rWindow As Rectangle
        If GetWindowRect(WindowHandle, rWindow) <> 0 Then
            ' Turns the right and bottom edges into sizes: left 100 and right 900 give Width 800.
            rWindow.Width = rWindow.Width - rWindow.X
            rWindow.Height = rWindow.Height - rWindow.Y
            Return rWindow
        Else
            Return Rectangle.Empty
        End If
    End Function

    ''' <summary>
    ''' Goes window handle to process handle to process ID to managed Process; any failed step or a
    ''' process that has exited yields String.Empty.
    ''' </summary>
    Public Shared Function GetWindowProcName(WindowHandle As IntPtr) As String
        Try
            Dim pProcess As IntPtr = GetProcessHandleFromHwnd(WindowHandle)
            If pProcess = IntPtr.Zero Then Return String.Empty

            Dim dwProcessID As Integer = GetProcessId(pProcess)
            ' Closed before the ID is checked, so the handle is released on both the success and
            ' the zero-ID path.
            CloseHandle(pProcess)
            If dwProcessID = 0 Then Return String.Empty

            Return Process.GetProcessById(dwProcessID).ProcessName
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Sub SwitchToThisWindow(hwnd As IntPtr, fAltTab As Boolean)
    End Sub

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function ShowWindow(hwnd As IntPtr, nCmdShow As ShowWindowCMD) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function IsIconic(hwnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function IsZoomed(hwnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function DestroyWindow(hWnd As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' For a window owned by another thread this returns at once instead of waiting for the message
    ''' to be handled, which is why CloseWindow uses it.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendNotifyMessageA(hWnd As IntPtr, wMsg As UInteger, wParam As IntPtr, lParam As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function SendMessage(hWnd As IntPtr, Msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    <DllImport("Oleacc.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetProcessHandleFromHwnd(hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetProcessId(Handle As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function LockWorkStation() As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function ExitWindowsEx(uFlags As UInteger, dwReason As Integer) As Integer
    End Function

    <DllImport("Wtsapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function WTSDisconnectSession(
      hServer As IntPtr, ' Handle to a Remote Desktop Session Host (RD Session Host) server
      SessionID As Integer, ' Remote Desktop Services session identifier
      bWait As Boolean ' Specifies whether the operation is synchronous
    ) As Boolean
    End Function

    Public Shared ReadOnly INVALID_HANDLE_VALUE As IntPtr = New IntPtr(-1)
    ''' <summary>
    ''' A zero server handle means the local server and -1 the session of the calling process.
    ''' </summary>
    Private Shared ReadOnly WTS_CURRENT_SERVER_HANDLE As IntPtr = IntPtr.Zero
    Private Shared ReadOnly WTS_CURRENT_SESSION As Integer = -1

    ''' <summary>
    ''' Bit flags for console input modes, combined with Or for SetConsoleMode and tested with And
    ''' on the value from GetConsoleMode.
    ''' </summary>
    Public Shared ReadOnly ENABLE_QUICK_EDIT_MODE As UInteger = &H40
    Public Shared ReadOnly ENABLE_EXTENDED_FLAGS As UInteger = &H80
    Public Shared ReadOnly ENABLE_WINDOW_INPUT As UInteger = &H8
    Public Shared ReadOnly ENABLE_ECHO_INPUT As UInteger = &H4
    Public Shared ReadOnly ENABLE_INSERT_MODE As UInteger = &H20
    Public Shared ReadOnly ENABLE_LINE_INPUT As UInteger = &H2
    Public Shared ReadOnly ENABLE_MOUSE_INPUT As UInteger = &H10
    Public Shared ReadOnly ENABLE_PROCESSED_INPUT As UInteger = &H1
    Public Shared ReadOnly ENABLE_VIRTUAL_TERMINAL_INPUT As UInteger = &H200

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function AttachConsole(dwProcessId As Integer) As Integer
    End Function

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function FreeConsole() As Integer
    End Function

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function AllocConsole() As Integer
    End Function

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetStdHandle(nStdHandle As Integer) As IntPtr
    End Function

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetConsoleMode(Handle As IntPtr, ByRef lpMode As UInteger) As Integer
    End Function

    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function SetConsoleMode(Handle As IntPtr, dwMode As UInteger) As Integer
    End Function

    ''' <summary>
    ''' Connect, logon, unlock and remote control reasons count as the user being present;
    ''' disconnects, lock, logoff and any value not listed count as absent.
    ''' </summary>
    Public Shared Function IsUserHere(Reason As SessionSwitchReason) As Boolean
        If Reason = SessionSwitchReason.ConsoleConnect Then
            Return True
        ElseIf Reason = SessionSwitchReason.ConsoleDisconnect Then
            Return False
        ElseIf Reason = SessionSwitchReason.RemoteConnect Then
            Return True
        ElseIf Reason = SessionSwitchReason.RemoteDisconnect Then
            Return False
        ElseIf Reason = SessionSwitchReason.SessionLock Then
            Return False
        ElseIf Reason = SessionSwitchReason.SessionLogoff Then
            Return False
        ElseIf Reason = SessionSwitchReason.SessionLogon Then
            Return True
        ElseIf Reason = SessionSwitchReason.SessionRemoteControl Then
            Return True
        ElseIf Reason = SessionSwitchReason.SessionUnlock Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " (Pseudo) Console "

    ''' <summary>
    ''' Only requests closing; the result is ignored and the target window may still refuse or
    ''' delay.
    ''' </summary>
    Public Shared Sub CloseWindow(hWindow As IntPtr)
        SendNotifyMessageA(hWindow, WindowsMessageEnum.WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
    End Sub

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function UnregisterHotKey(hwnd As IntPtr, id As Integer) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function RegisterHotKey(hwnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Integer
    End Function

    ''' <summary>
    ''' Both branches pass reason 0 and ignore the result, so a refused logoff is not reported to
    ''' the caller.
    ''' </summary>
    Public Shared Sub LogOff(Force As Boolean)
        If Force Then
            ExitWindowsEx(&H4, 0)
        Else
            ExitWindowsEx(&H10, 0)
        End If
    End Sub

    Public Shared Function DisconnectSession() As Boolean
        ' bWait is True, so the call returns only after the disconnect has finished; on False,
        ' GetLastErrorMessage gives the reason.
        Return WTSDisconnectSession(WTS_CURRENT_SERVER_HANDLE, WTS_CURRENT_SESSION, True)
    End Function

    ''' <summary>
    ''' AttachConsole(-1) attaches to the parent process's console; its result is ignored and any
    ''' exception is swallowed, so output is simply lost when no console is available.
    ''' </summary>
    Public Shared Sub WindowsConsoleWriteLine(Text As String, FreeAfter As Boolean)
        Try
            AttachConsole(-1)
            ' The Using block disposes and flushes the writer before Finally runs, so the text is
            ' out before FreeConsole detaches.
            Using stdout As New System.IO.StreamWriter(Console.OpenStandardOutput)
                stdout.WriteLine(Text)
            End Using
        Catch ex As Exception
        Finally
            If FreeAfter Then FreeConsole()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as WindowsConsoleWriteLine but without a trailing newline, so several calls
    ''' with FreeAfter False can build one line.
    ''' </summary>
    Public Shared Sub WindowsConsoleWrite(Text As String, FreeAfter As Boolean)
        Try
            AttachConsole(-1)
            Using stdout As New System.IO.StreamWriter(Console.OpenStandardOutput)
                stdout.Write(Text)
            End Using
        Catch ex As Exception
        Finally
            If FreeAfter Then FreeConsole()
        End Try
    End Sub

    ''' <summary>
    ''' The returned handle can be zero or INVALID_HANDLE_VALUE when no such handle exists; check it
    ''' before passing it to GetConsoleMode or SetConsoleMode.
    ''' </summary>
    Public Shared Function GetStdInputHandle() As IntPtr
        Const STD_INPUT_HANDLE As Integer = -10
        Return GetStdHandle(STD_INPUT_HANDLE)
    End Function

    Public Shared Function GetStdOutputHandle() As IntPtr
        Const STD_OUTPUT_HANDLE As Integer = -11
        Return GetStdHandle(STD_OUTPUT_HANDLE)
    End Function

    Public Shared Function GetStdErrorHandle() As IntPtr
        Const STD_ERROR_HANDLE As Integer = -12
        Return GetStdHandle(STD_ERROR_HANDLE)
    End Function

#End Region

End Class
