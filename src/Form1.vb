' Runs as a screensaver or as its settings dialog, chosen by the first command-line argument. In
' /s mode it hides itself off-screen, opens one Form2 per monitor, and drives playback from
' timers: one hands random files from a shared pool to screens that are ready, one exits when the
' monitor layout changes, and one starts a short exit countdown on user activity. An N hotkey sets
' shared flags that skip to the next file and cancel that countdown. In /c mode the form edits
' registry settings and empties the stored pool so the next run rescans the folder.
Option Compare Text
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class Form1

    ''' <summary>
    ''' Matched with Array.IndexOf, which compares exactly and ignores Option Compare Text, so
    ''' entries must stay lowercase with a leading dot to match the lowercased extension.
    ''' </summary>
    Private FileTypes As String() = {".jpg", ".jpeg", ".wmv", ".wma", ".png", ".gif", ".bmp", ".mpeg", ".mpg", ".mp3", ".mp4", ".avi"}
    Public Declare Auto Function ShowCursor Lib "user32" (ByVal bShow As Boolean) As Boolean
    Private WithEvents CheckOnScreensTimer As New Timer
    Private WithEvents CheckUserActiveTimer As New Timer
    Private WithEvents DidScreensChangeTimer As New Timer
    ''' <summary>
    ''' Holds one Form2 per monitor, in Screen.AllScreens order.
    ''' </summary>
    Private Screens As New List(Of Form2)
    ''' <summary>
    ''' Holds the files not yet played. Played files are removed, the list is refilled when empty,
    ''' and it is saved on close so the next session continues the same cycle.
    ''' </summary>
    Private FileList As New List(Of String)
    Private WithEvents WaitToExit As New Timer
    Private ScrMode As Boolean
    Public Const WM_HOTKEY = &H312
    Public Const WM_PASTE = &H302
    ''' <summary>
    ''' Passed to RegisterHotKey and compared with WParam in WndProc to recognise the hotkey
    ''' message.
    ''' </summary>
    Public HotKeyID As IntPtr = 22
    Public Declare Auto Function UnregisterHotKey Lib "user32.dll" (ByVal hwnd As System.IntPtr, ByVal id As Integer) As Integer
    Public Declare Auto Function RegisterHotKey Lib "user32.dll" ( _
   ByVal hwnd As System.IntPtr, _
   ByVal id As Integer, _
   ByVal fsModifiers As Integer, _
   ByVal vk As Integer) As Integer

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        BIUI.Text = GetBuildInfo
        Me.Icon = hIcons.GetApplicationIcon(Me.Icon)
        LoadSettings()
        ScrMode = RunAsScr()
        If ScrMode Then
            ' The form is moved far off-screen instead of hidden, so it stays alive to receive the
            ' hotkey message and run the timers.
            Me.Location = New Point(65535, 65535)
            ' disable controls
            For Each ctrl As Control In Me.Controls
                ctrl.Enabled = False
            Next
            ShowCursor(False)
            SetupScreens()
            FileList = FileListLoad()
            CheckOnScreensTimer.Interval = 210
            CheckOnScreensTimer.Start()
            DidScreensChangeTimer.Interval = 10000
            DidScreensChangeTimer.Start()
            CheckUserActiveTimer.Interval = 330
            CheckUserActiveTimer.Start()
            ' Activity detection starts this timer. Pressing N also counts as activity, so the 500
            ' ms delay lets the hotkey set DoNotExit before the tick decides to exit.
            WaitToExit.Stop()
            WaitToExit.Interval = 500
            ' No modifiers, and the N key named in Label2.
            RegisterHotKey(Me.Handle, HotKeyID, 0, Keys.N)
        Else
            ' Settings mode keeps the dialog visible and starts no playback timers.
            CheckOnScreensTimer.Stop()
            Me.TopMost = True
            Me.ShowInTaskbar = True
        End If
    End Sub

    Private Sub Form1_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ScrMode Then
            ' Saves the unplayed remainder so files already shown are not repeated first next
            ' time.
            FileListSave(FileList)
            UnregisterHotKey(Me.Handle, HotKeyID)
        End If
    End Sub

    ''' <summary>
    ''' Arguments are matched by lowercased prefix, so forms such as "/S" or "/c:1234" also match.
    ''' Preview, a missing argument or an unknown argument ends the application; only /s returns
    ''' True.
    ''' </summary>
    Private Function RunAsScr() As Boolean
        If Environment.GetCommandLineArgs.Length < 2 Then
            ShowHelp()
            Application.Exit()
            Return False
        End If
        If Environment.GetCommandLineArgs(1).ToLower.StartsWith("/p") Then
            Application.Exit()
            Return False
        ElseIf Environment.GetCommandLineArgs(1).ToLower.StartsWith("/s") Then
            Return True
        ElseIf Environment.GetCommandLineArgs(1).ToLower.StartsWith("/c") Then
            Return False
        Else
            ShowHelp()
            Application.Exit()
            Return False
        End If
    End Function

    Private Sub ShowHelp()
        MsgBox("This is a screensaver." & vbCrLf & _
               "It Should be named hAVscr.scr, placed in %SystemRoot%\System32" & vbCrLf & _
               "and accessed through Display Properties...", MsgBoxStyle.Information)
        Application.Exit()
    End Sub

    Private Sub BTN_SelectFolder_Click(sender As System.Object, e As System.EventArgs) Handles BTN_SelectFolder.Click
        Dim B As New FolderBrowserDialog()
        B.RootFolder = Environment.SpecialFolder.Desktop
        B.ShowNewFolderButton = True
        If B.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Ensures exactly one trailing backslash, e.g. "C:\Media\" and "C:\Media" both become
            ' "C:\Media\".
            TB_Folder.Text = B.SelectedPath.TrimEnd("\") & "\"
        End If
    End Sub

    Private Sub BT_OK_Click(sender As System.Object, e As System.EventArgs) Handles BT_OK.Click
        Dim Err As String = ""
        Try
            ' The constructor throws on an empty or malformed path, and the catch turns that into
            ' the shown message. FullName normalises a valid path before it is saved.
            Dim DI As New System.IO.DirectoryInfo(TB_Folder.Text)
            If DI.Exists = False Then Err = "Folder does not exist."
            TB_Folder.Text = DI.FullName
        Catch ex As Exception
            Err = ex.Message
        End Try
        If Err <> "" Then
            MsgBox("There is a problem with the folder:""" & TB_Folder.Text & """" & vbCrLf & Err, , "Huh?")
            Exit Sub
        End If
        FileListSave(New List(Of String))   ' because path is changed, we will build FileList again
        SaveSettings()
        Application.Exit()
    End Sub

    Private Sub SaveSettings()
        Try
            ' Creates the key if it is absent, so the following OpenSubKey returns a key rather
            ' than Nothing.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Solrevex\hAVscr")
            Using MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Solrevex\hAVscr", True)
                MyKey.SetValue("Volume", NUD_Volume.Value, Microsoft.Win32.RegistryValueKind.DWord)
                MyKey.SetValue("StillDelay", NUD_StillDelay.Value, Microsoft.Win32.RegistryValueKind.DWord)
                MyKey.SetValue("Folder", TB_Folder.Text, Microsoft.Win32.RegistryValueKind.String)
                ' Stored as the text "True" or "False". LoadSettings relies on VB's implicit
                ' conversion to turn it back into a Boolean.
                MyKey.SetValue("UseSubFolders", CStr(CB_UseSubFolders.Checked), Microsoft.Win32.RegistryValueKind.String)
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "SaveSettings")
        End Try
    End Sub

    Private Sub LoadSettings()
        Try
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Solrevex\hAVscr")
            Using MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Solrevex\hAVscr", False)
                ' Defaults of 100 and 60 apply when a value is absent. A stored value outside the
                ' control's range throws, and the catch below reports it.
                NUD_Volume.Value = MyKey.GetValue("Volume", 100)
                NUD_StillDelay.Value = MyKey.GetValue("StillDelay", 60)
                TB_Folder.Text = MyKey.GetValue("Folder", "")
                CB_UseSubFolders.Checked = MyKey.GetValue("UseSubFolders", True)
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "LoadSettings")
        End Try
    End Sub

    Private Function FileListLoad() As List(Of String)
        Try
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Solrevex\hAVscr")
            Using MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Solrevex\hAVscr", False)
                Dim L As New List(Of String)
                ' When no FileList value exists yet, GetValue returns Nothing and AddRange throws,
                ' so the catch path returns an empty list.
                L.AddRange(MyKey.GetValue("FileList"))
                Return L
            End Using
        Catch ex As Exception
            Try
                ' Writing to the event log can itself fail; that failure is swallowed so loading
                ' still returns a list.
                EventLog.WriteEntry("Application", ex.ToString, EventLogEntryType.Error)
            Catch e As Exception
            End Try
            Return New List(Of String)
        End Try
    End Function

    Private Sub FileListSave(ByVal FileList As List(Of String))
        Try
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Solrevex\hAVscr")
            Using MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Solrevex\hAVscr", True)
                ' An empty list is stored as an empty MultiString, which FillFileList later treats
                ' as a cue to rescan the folder.
                MyKey.SetValue("FileList", FileList.ToArray, Microsoft.Win32.RegistryValueKind.MultiString)
            End Using
        Catch ex As Exception
            Try
                EventLog.WriteEntry("Application", ex.ToString, EventLogEntryType.Error)
            Catch e As Exception
            End Try
        End Try
    End Sub

    Private Sub SetupScreens()
        For I = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1
            Dim F As New Form2
            With F
                .Bounds = Screen.AllScreens(I).Bounds
                With .WMP
                    .Dock = DockStyle.Fill
                    .Ctlenabled = False
                    .uiMode = "none"
                    .enableContextMenu = False
                    .fullScreen = False
                    .stretchToFit = True
                    .windowlessVideo = False
                    .settings.setMode("autoRewind", False)
                    .settings.mute = False
                    .settings.volume = CType(NUD_Volume.Value, Integer)
                    .settings.enableErrorDialogs = False
                    .BringToFront()
                End With
                .TopMost = True
                .Show()
            End With
            Screens.Add(F)
            ' Converts seconds to milliseconds, e.g. 60 becomes 60000.
            F.StillDelayms = NUD_StillDelay.Value * 1000
        Next
    End Sub

    Private Sub CheckOnScreensTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CheckOnScreensTimer.Tick
        ' Stopping the timer while work runs prevents overlapping ticks. Restarting it afterwards
        ' applies any Interval that FillFileList changed.
        CheckOnScreensTimer.Stop()
        CheckOnScreens()
        CheckOnScreensTimer.Start()
    End Sub

    Private Sub CheckOnScreens()
        Static R As New Random
        Dim V As Integer
        For Each S In Screens
            S.TopMost = True
            ' The pool is checked before each screen because the previous screen's pick may have
            ' emptied it. If a rescan finds nothing, no screen is served on this pass.
            If FillFileList(FileList) <> True Then Exit For
            ' JumpNextFile makes every screen take a new file on this pass. It is cleared after
            ' the loop.
            If S.ReadyForNextFile = True OrElse JumpNextFile = True Then
                V = CType(NUD_Volume.Value, Integer)
                ' If any screen, including the one being served, asks others to mute, the new file
                ' starts at volume 0.
                If Screens.Count > 1 Then
                    For Each ss In Screens
                        If ss.ShouldOthersMute Then
                            V = 0
                            Exit For
                        End If
                    Next
                End If
                ' Next(0, Count) yields 0 to Count-1, so with three files index 2 may be picked,
                ' played and removed, leaving two.
                Dim i As Integer = R.Next(0, FileList.Count)
                S.PlayFile(FileList(i), V)
                FileList.RemoveAt(i)
            End If
        Next
        JumpNextFile = False
    End Sub

    ''' <summary>
    ''' Returns True at once while the pool is non-empty. Otherwise it rescans the folder, skips
    ''' hidden files and keeps only listed extensions. Any exception discards a partial scan. An
    ''' empty result slows polling to 20 s; a filled one restores 200 ms.
    ''' </summary>
    Private Function FillFileList(ByRef FileList As List(Of String))
        If FileList.Count > 0 Then Return True
        Try
            Dim oDirectoryInfo As New System.IO.DirectoryInfo(TB_Folder.Text)
            Dim FileInfo() As IO.FileInfo = oDirectoryInfo.GetFiles("*.*", If(CB_UseSubFolders.Checked, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
            For Each fib In FileInfo
                ' A bitwise And on the attribute flags tests the Hidden bit.
                If CType(fib.Attributes, Integer) And System.IO.FileAttributes.Hidden Then
                    Continue For
                End If
                If System.Array.IndexOf(FileTypes, fib.Extension.ToLower) <> -1 Then
                    FileList.Add(fib.FullName)
                End If
            Next
        Catch ex As Exception
            FileList.Clear()
        End Try
        If FileList.Count = 0 Then
            CheckOnScreensTimer.Interval = 20000
            Return False
        Else
            CheckOnScreensTimer.Interval = 200
            Return True
        End If
    End Function

    Private Sub CheckUserActiveTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CheckUserActiveTimer.Tick
        ' Activity does not exit immediately; it starts WaitToExit so a hotkey press can cancel
        ' the exit in time.
        If hUserActivity.IsUserActiveSinceLastCheck(False) = True Then
            WaitToExit.Start()
        End If
    End Sub

    Private Sub WaitToExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles WaitToExit.Tick
        WaitToExit.Stop()
        ' DoNotExit cancels only one pending exit and is reset here.
        If DoNotExit Then
            DoNotExit = False
        Else
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' These flags are Shared so the Shared RequestJumpNextFile can set them. The instance timer
    ''' handlers then read and clear them.
    ''' </summary>
    Private Shared JumpNextFile As Boolean = False
    Private Shared DoNotExit As Boolean = False
    Public Shared Sub RequestJumpNextFile()
        DoNotExit = True
        JumpNextFile = True
    End Sub

    Private Sub DidScreensChangeTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles DidScreensChangeTimer.Tick
        ' The Static baseline is captured on the first tick, about 10 s after start. Any later
        ' difference, such as a monitor being added, removed or resized, ends the screensaver.
        Static OriginalScreens As Rectangle = CombinedScreensBounds(True)
        If OriginalScreens <> CombinedScreensBounds(True) Then Application.Exit()
    End Sub

    Private Function CombinedScreensBounds(ByVal IgnoreErrors As Boolean) As Rectangle
        Try
            ' The start values are sentinels that the first screen overrides. Screens at
            ' (0,0,1920,1080) and (1920,0,1280,1024) give X=0, Y=0, X2=3200, Y2=1080, which is a
            ' 3200x1080 rectangle.
            Dim X As Integer = 65537
            Dim Y As Integer = 65537
            Dim X2 As Integer = -65537
            Dim Y2 As Integer = -65537
            For Each S In Screen.AllScreens
                If S.Bounds.Left < X Then X = S.Bounds.Left
                If S.Bounds.Top < Y Then Y = S.Bounds.Top
                If S.Bounds.Bottom > Y2 Then Y2 = S.Bounds.Bottom
                If S.Bounds.Right > X2 Then X2 = S.Bounds.Right
            Next
            Return New Rectangle(X, Y, X2 - X, Y2 - Y)
        Catch ex As Exception
            If IgnoreErrors = False Then Throw
            Return Nothing
        End Try
    End Function

    'this override to avoid the form will be maximized incorrectly 
    Protected Overrides Sub WndProc(ByRef Mes As Message)
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        End If
        ' WParam carries the id passed to RegisterHotKey, so only this form's hotkey triggers a
        ' skip.
        If Mes.Msg = WM_HOTKEY AndAlso Mes.WParam = HotKeyID Then
            RequestJumpNextFile()
        End If
        ' All messages, including the hotkey, still go to the base handler for normal processing.
        MyBase.WndProc(Mes)
    End Sub

End Class
