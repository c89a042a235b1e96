Imports System.Drawing.Imaging
Imports System.IO
Imports NUnit.Framework

''' <summary>
''' Form2 in this process, with the 3 s song shipped beside the tests and a picture made here.
''' </summary>
Public Class Form2Tests
  Private ReadOnly Song As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "tone.mp3")
  Private Picture As String

  <SetUp>
  Public Sub MakePicture()
    Picture = Path.Combine(NewFolder(), "still.JPG")
    Using Still As New Bitmap(16, 16)
      Still.Save(Picture, ImageFormat.Jpeg)
    End Using
  End Sub

  Private Shared Sub Pump(Seconds As Double)
    Dim Limit As Date = Date.Now.AddSeconds(Seconds)
    Do While Date.Now < Limit
      Application.DoEvents()
      Threading.Thread.Sleep(20)
    Loop
  End Sub

  <Test>
  Public Sub MediaPlaysForItsLengthAndAPictureForStillDelay()
    Using Media As New hAVscr.Form2 With {.StillDelayms = 4000}, Still As New hAVscr.Form2 With {.StillDelayms = 4000}
      Media.PlayFile(Song, 100)
      Still.PlayFile(Picture, 100)
      Pump(2.5)
      Assert.IsFalse(Media.ReadyForNextFile)
      ' The song ends at 3 s; the picture, whose duration is only known to be none after 2 s, at 6 s.
      Pump(2)
      Assert.IsTrue(Media.ReadyForNextFile)
      Assert.IsFalse(Still.ReadyForNextFile)
      Pump(2.5)
      Assert.IsTrue(Still.ReadyForNextFile)
    End Using
  End Sub

  <Test>
  Public Sub OnlySoundAboveVolumeZeroMutesTheOthers()
    Using F As New hAVscr.Form2
      F.PlayFile(Song, 50)
      Assert.IsTrue(F.ShouldOthersMute)
      F.PlayFile(Song, 0)
      Assert.IsFalse(F.ShouldOthersMute)
      F.PlayFile(Picture, 50)
      Assert.IsFalse(F.ShouldOthersMute)
    End Using
  End Sub

End Class
