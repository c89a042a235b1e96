Imports System.IO
Imports AxWMPLib

Public Class Form2

  ''' <summary>
  ''' Every file starts with this interval (60 * 1000 = 60000 ms); only media that reports a
  ''' duration gets a different one.
  ''' </summary>
  Public StillDelayms As Integer = 60 * 1000

  Private WithEvents PlayDuration As New System.Windows.Forms.Timer
  Private CurrentFileType As String = String.Empty

  Private WithEvents FigureDuration As New System.Windows.Forms.Timer
  Private Const FigureDurationDelay_ms As Integer = 2000

  Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    '--- show a window icon
    Me.Icon = hIcons.GetApplicationIcon(Me.Icon)
  End Sub

  '--- allow parent to close the window; prevent user closure
  Private Sub Form2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    ' Only a close by the user is cancelled; closes from code or Windows shutdown go through.
    If e.CloseReason = CloseReason.UserClosing Then e.Cancel = True Else e.Cancel = False
  End Sub

  '--- indicate whether or not we're ready to load another file (S/B renamed)
  Public Function ReadyForNextFile() As Boolean
    ' PlayDuration runs from the start of a file until its tick, so a missing file leaves this
    ' true.
    Return Not PlayDuration.Enabled
  End Function

  Public Function ShouldOthersMute() As Boolean
    '...mute other processes' sound if we play a video of any kind, or music
    Static SoundFileTypes() As String = {".wmv", ".wma", ".mpeg", ".mpg", ".mp4", ".mp3"}
    ' The file types are lowercase because PlayFile lowercases the extension before storing it.
    Return (WMP.settings.volume > 0) AndAlso (Array.IndexOf(Of String)(SoundFileTypes, CurrentFileType) <> -1)
  End Function

  '--- stop running a file
  Private Sub PlayDuration_Tick(sender As Object, e As EventArgs) Handles PlayDuration.Tick
    PlayDuration.Stop()
    WMP.Ctlcontrols.stop()
    CurrentFileType = String.Empty
  End Sub

  Public Sub PlayFile(PathName As String, Volume As Integer)
    Dim File As New FileInfo(PathName)

    ' Set even when the file is missing, so ShouldOthersMute follows the last requested name.
    CurrentFileType = File.Extension.ToLower
    If (File.Exists) Then
      WMP.settings.volume = Volume
      WMP.URL = PathName
      WMP.Ctlcontrols.play()
      ' Loops stills and short clips until FigureDuration, which sets a single play once a
      ' duration is known.
      WMP.settings.playCount = 80 '--- a lot of plays

      PlayDuration.Stop()
      PlayDuration.Interval = StillDelayms
      PlayDuration.Start()

      FigureDuration.Stop()
      FigureDuration.Interval = FigureDurationDelay_ms
      FigureDuration.Start()
    End If
  End Sub

  '--- determine the file duration - takes a while
  Private Sub FigureDuration_Tick(sender As Object, e As EventArgs) Handles FigureDuration.Tick
    Dim Duration_ms As Integer

    FigureDuration.Stop()
    PlayDuration.Stop()
    ' With no reported duration, the still delay restarts and counts from this tick.
    If (WMP.currentMedia.duration <> 0) Then
      WMP.settings.playCount = 1 '--- only want to play once
      ' FigureDurationDelay_ms has already run, so a 30.5 s clip gives 30500 - 2000 = 28500 ms.
      Duration_ms = CInt((WMP.currentMedia.duration * 1000) - FigureDurationDelay_ms)
      If (Duration_ms < 1000) Then Duration_ms = 1000 '--- avoid looping effect
      PlayDuration.Interval = Duration_ms
    End If
    PlayDuration.Start()
  End Sub


End Class
