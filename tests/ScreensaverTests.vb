Imports NUnit.Framework

Public Class ScreensaverTests

  ''' <summary>
  ''' Starts /s, sees its windows cover the screen (the screens lie at 0,0 on this display), gives
  ''' it 2 s and what Meanwhile does, sees it still running, and ends it with a mouse move.
  ''' </summary>
  Private Shared Sub RunUntilMouseMove(Home As String, Optional Meanwhile As Action = Nothing)
    Dim P As Process = Start(Home, "/s")
    Try
      StringAssert.Contains("-geometry " & Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height & "+0+0", Run("xwininfo", "-id " & WaitWindow("^hAVscr$")))
      Threading.Thread.Sleep(2000)
      If Meanwhile IsNot Nothing Then Meanwhile()
      Assert.IsFalse(P.HasExited)
      XDo("mousemove_relative 9 9")
      Assert.IsTrue(P.WaitForExit(3000))
    Finally
      Finish(P)
    End Try
  End Sub

  ''' <summary>
  ''' The files not yet shown, one a screen, are saved as FileList: only pictures of the listed
  ''' types that are not hidden, from "sub" only with Use subfolders.
  ''' </summary>
  <TestCase(True), TestCase(False)>
  Public Sub MouseMoveEndsItAndSavesTheFilesNotShown(UseSubFolders As Boolean)
    Dim Home As String = NewFolder(), Folder As String = NewFolder()
    Dim Wanted As List(Of String) = PictureFolder(Folder, UseSubFolders)
    SaveSettings(Home, Folder, UseSubFolders)
    RunUntilMouseMove(Home)
    Dim Left As List(Of String) = SavedFileList(Home)
    Assert.AreEqual(Wanted.Count - Screen.AllScreens.Length, Left.Count)
    CollectionAssert.IsSubsetOf(Left, Wanted)
  End Sub

  <Test>
  Public Sub TheNextStartGoesOnWithTheFilesLeft()
    Dim Home As String = NewFolder(), Folder As String = NewFolder()
    Dim Left As List(Of String) = PictureFolder(Folder, True).Take(Screen.AllScreens.Length + 1).ToList
    SaveSettings(Home, Folder, True, Left.ToArray)
    RunUntilMouseMove(Home)
    Assert.AreEqual(1, SavedFileList(Home).Count)
    CollectionAssert.IsSubsetOf(SavedFileList(Home), Left)
  End Sub

  <Test>
  Public Sub NShowsTheNextFileOnEveryScreenWithoutClosing()
    Dim Home As String = NewFolder(), Folder As String = NewFolder()
    Dim Wanted As List(Of String) = PictureFolder(Folder, True)
    SaveSettings(Home, Folder, True)
    RunUntilMouseMove(Home, Sub()
                              XDo("key n")
                              Threading.Thread.Sleep(2000)
                            End Sub)
    Assert.AreEqual(Wanted.Count - 2 * Screen.AllScreens.Length, SavedFileList(Home).Count)
  End Sub

End Class
