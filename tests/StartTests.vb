Imports NUnit.Framework

Public Class StartTests

  <Test>
  Public Sub PreviewEndsAtOnce()
    ' A fresh folder serves as HOME, so no settings saved by other tests reach the program.
    Using P As Process = Start(NewFolder(), "/p")
      Assert.IsTrue(P.WaitForExit(10000))
      Assert.AreEqual(0, P.ExitCode)
    End Using
  End Sub

  ''' <summary>
  ''' Both an empty switch and /x should bring up a window named exactly hAVscr, which Return
  ''' closes.
  ''' </summary>
  <TestCase(""), TestCase("/x")>
  Public Sub HelpShowsAndTheProgramEndsWhenItIsClosed(Switch As String)
    Using P As Process = Start(NewFolder(), Switch)
      Try
        Focus("^hAVscr$")
        XDo("key Return")
        Assert.IsTrue(P.WaitForExit(5000))
      Finally
        Finish(P)
      End Try
    End Using
  End Sub

End Class
