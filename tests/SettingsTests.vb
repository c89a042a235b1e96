Imports NUnit.Framework

Public Class SettingsTests

  <Test>
  Public Sub BadFolderIsRefusedGoodOneIsSavedAndReadBack()
    Dim Home As String = NewFolder(), Folder As String = NewFolder()
    Dim P As Process = Start(Home, "/c")
    Try
      Focus("^hAVscr settings$")
      XDo("key Tab Tab type --delay 20 " & Folder & "/missing")
      Click("^OK$")
      Focus("^Huh\?$")
      XDo("key Return")
      ' The dialog stays open, and Mono would have written a saved value within 3 s.
      Assert.IsFalse(P.WaitForExit(4000))
      Assert.IsEmpty(Saved(Home))
    Finally
      Finish(P)
    End Try

    ' Use subfolders off, and a folder that exists.
    P = Start(Home, "/c")
    Try
      Focus("^hAVscr settings$")
      XDo("key Tab space Tab type --delay 20 " & Folder)
      Click("^OK$")
      Assert.IsTrue(P.WaitForExit(10000))
    Finally
      Finish(P)
    End Try
    Dim Values = Saved(Home)
    Assert.AreEqual(Folder, Values("Folder").Value)
    Assert.AreEqual("False", Values("UseSubFolders").Value)
    Assert.AreEqual("100", Values("Volume").Value)
    Assert.AreEqual("60", Values("StillDelay").Value)
    Assert.IsEmpty(SavedFileList(Home))

    ' The next start loads them, and OK saves what it loaded.
    P = Start(Home, "/c")
    Try
      Click("^OK$")
      Assert.IsTrue(P.WaitForExit(10000))
    Finally
      Finish(P)
    End Try
    Assert.AreEqual(Folder, Saved(Home)("Folder").Value)
    Assert.AreEqual("False", Saved(Home)("UseSubFolders").Value)
  End Sub

End Class
