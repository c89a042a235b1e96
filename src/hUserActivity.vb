Imports System.Runtime.InteropServices

''' <summary>
''' Polls GetLastInputInfo, whose dwTime is the tick count of the last keyboard or mouse input.
''' </summary>
Public Class hUserActivity
  '================================================================
  '=== Return whether or not user input has changed.
  '=== @param ReturnFalseOnNextCall If true, then the next call will return
  '===  false regardless of whether or not the user was active since
  '===  the last call returned true.
  '================================================================
  Public Shared Function IsUserActiveSinceLastCheck(ReturnFalseOnNextCall As Boolean) As Boolean
    Static LastLastInputInfo As UInteger = 0
    Static LastReturnedFalse As Boolean
    Static li As LASTINPUTINFO
    ' A skip set by the previous call costs exactly one call and is then cleared.
    If (LastReturnedFalse) Then
      '--- Skip test; user was not friendly last time. Again.
      LastReturnedFalse = False
      Return False
    End If

    ' Set before the query, so it applies whether or not this call reports activity.
    LastReturnedFalse = ReturnFalseOnNextCall
    ' GetLastInputInfo needs cbSize set to the structure size, 8 bytes here, before the call.
    If (li.cbSize = 0) Then li.cbSize = CUInt(Marshal.SizeOf(li))
    If GetLastInputInfo(li) Then
      Dim CurrentLastInputInfo As UInteger = li.dwTime
      ' Zero marks no baseline yet, so the first successful read only records it and reports no
      ' activity.
      If LastLastInputInfo = 0 Then LastLastInputInfo = CurrentLastInputInfo '--- nothing, just initialized it.
      If (LastLastInputInfo <> CurrentLastInputInfo) Then
        '--- there was some kind of action
        LastLastInputInfo = CurrentLastInputInfo

        '--- we have a keyboard or mouse action.
        Return True
      End If
    End If

    '--- no action since last time.
    Return False

  End Function

  ''' <summary>
  ''' AutoReset is off and the handler restarts the timer at its end, so checks never overlap;
  ''' Elapsed runs on a pool thread, hence the lock.
  ''' </summary>
  Private Shared WithEvents CheckActiveUserTimer As System.Timers.Timer
  Private Shared ReadOnly hUserActiveUTCLock As New Object
  Private Shared hUserActiveUTC As Date = Nothing

  Private Shared Sub CheckActiveUserTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles CheckActiveUserTimer.Elapsed
    SyncLock hUserActiveUTCLock
      Static LastLastInputInfo As UInteger = 0
      Static lastActiveInput As LASTINPUTINFO
      If (lastActiveInput.cbSize = 0) Then lastActiveInput.cbSize = CUInt(Marshal.SizeOf(lastActiveInput))
      If GetLastInputInfo(lastActiveInput) Then
        Dim CurrentLastInputInfo As UInteger = lastActiveInput.dwTime
        If LastLastInputInfo = 0 Then LastLastInputInfo = CurrentLastInputInfo '--- nothing, just initialized it.

        If (LastLastInputInfo <> CurrentLastInputInfo) Then
          '--- there was some kind of action
          LastLastInputInfo = CurrentLastInputInfo
          ' Records the poll time, not the input time, so the result can lag real input by up to
          ' one interval.
          hUserActiveUTC = Date.UtcNow
        End If
      End If
      CheckActiveUserTimer.Start()
    End SyncLock
  End Sub

  '================================================================
  '=== Return when the user was last active.
  '================================================================
  Public Shared Function UserLastActiveUTC(Optional UpdateInterval As Integer = 2500) As Date
    ' UpdateInterval only applies on the first call; until input is seen, the first call's time is
    ' returned.
    If (CheckActiveUserTimer Is Nothing) Then
      '--- Initialize variables 
      hUserActiveUTC = Date.UtcNow

      '--- Create Timer process
      CheckActiveUserTimer = New System.Timers.Timer
      CheckActiveUserTimer.Interval = UpdateInterval
      CheckActiveUserTimer.AutoReset = False
      CheckActiveUserTimer.Start()
    End If

    '--- Return last active user time.
    SyncLock hUserActiveUTCLock
      Return hUserActiveUTC
    End SyncLock

  End Function

  <StructLayout(LayoutKind.Sequential)>
  Private Structure LASTINPUTINFO
    Public Shared ReadOnly SizeOf As Integer = Marshal.SizeOf(GetType(LASTINPUTINFO))
    <MarshalAs(UnmanagedType.U4)> Public cbSize As UInteger
    <MarshalAs(UnmanagedType.I4)> Public dwTime As UInteger
  End Structure

  <DllImport("user32.dll")> Private Shared Function GetLastInputInfo(ByRef plii As LASTINPUTINFO) As Boolean
  End Function

  '================================================================
  '=== Return how many milliseconds since user last input
  '================================================================
  Public Shared Function UserLastActive_ms() As ULong
    Static lastActiveInput As LASTINPUTINFO
    If (lastActiveInput.cbSize = 0) Then lastActiveInput.cbSize = CUInt(Marshal.SizeOf(lastActiveInput))
    If GetLastInputInfo(lastActiveInput) Then
      Dim Last_ms As ULong = lastActiveInput.dwTime
      ' dwTime is a 32-bit tick count, so only the low 32 bits of the current count are compared,
      ' and a count that has wrapped since the input is carried past 2^32.
      Dim Current_ms As ULong = hWin32.GetTickCount64() And UInteger.MaxValue
      If (Last_ms > Current_ms) Then Current_ms += &H100000000UL
      ' Returns 0 when the call fails or the input time is the current tick count.
      If (Last_ms < Current_ms) Then
        Return (Current_ms - Last_ms)
      End If
    End If
    Return 0
  End Function

End Class
