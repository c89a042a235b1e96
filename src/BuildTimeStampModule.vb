Module BuildTimeStampModule
  ''' <summary>
  ''' Return program build date as UTC DateTime
  ''' </summary>
  Public Function GetBuildTimestampUTC() As DateTime
    ' The value is a literal tick count in 100-nanosecond units, so every call returns the same
    ' instant.
    Return (New DateTime(639244625344090268L))
  End Function

  ''' <summary>
  ''' Text string containing the build date, suitable for use as a log file identifier.
  ''' </summary>
  Public Const GetBuildInfo As String = "Release build: 2026-09-08"
End Module
