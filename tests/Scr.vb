Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports NUnit.Framework

''' <summary>
''' Starts the built hAVscr.exe under Mono, drives it with xdotool on the display in DISPLAY and
''' reads what it saved in Mono's registry under its own HOME.
''' </summary>
Module Scr
  Private ReadOnly Exe As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../src/bin/Debug/net48/hAVscr.exe"))

  Public Function NewFolder() As String
    Dim Folder As String = Path.Combine(Path.GetTempPath(), "havscr-" & Guid.NewGuid.ToString("N"))
    Directory.CreateDirectory(Folder)
    Return Folder
  End Function

  ''' <summary>
  ''' Pictures of the listed types, in the folder and in "sub", with a hidden picture and a text
  ''' file beside them; returns the names that FillFileList should take.
  ''' </summary>
  Public Function PictureFolder(Folder As String, UseSubFolders As Boolean) As List(Of String)
    Directory.CreateDirectory(Path.Combine(Folder, "sub"))
    Dim Wanted As New List(Of String)
    For Each Name In {"a.jpg", "B.PNG", "c.gif", "d.bmp", ".hidden.jpg", "sub/e.jpeg", "sub/f.png"}
      Using Picture As New Bitmap(16, 16)
        Picture.Save(Path.Combine(Folder, Name), ImageFormat.Png)
      End Using
      If Not Name.StartsWith(".") AndAlso (UseSubFolders OrElse Not Name.StartsWith("sub")) Then Wanted.Add(Path.Combine(Folder, Name))
    Next
    File.WriteAllText(Path.Combine(Folder, "notes.txt"), "not shown")
    Return Wanted
  End Function

  Public Function Start(Home As String, Switch As String) As Process
    Dim Info As New ProcessStartInfo("mono", """" & Exe & """ " & Switch) With {.UseShellExecute = False}
    Info.EnvironmentVariables("HOME") = Home
    Info.EnvironmentVariables("MONO_IOMAP") = "all"
    Return Process.Start(Info)
  End Function

  Public Sub Finish(P As Process)
    If Not P.HasExited Then P.Kill()
  End Sub

  Public Function Run(Program As String, Args As String) As String
    Using P As Process = Process.Start(New ProcessStartInfo(Program, Args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
      Dim Output As String = P.StandardOutput.ReadToEnd
      P.WaitForExit()
      Return Output.Trim
    End Using
  End Function

  Public Function XDo(Args As String) As String
    Return Run("xdotool", Args)
  End Function

  ''' <summary>
  ''' The id of a visible window whose name matches, waited for up to 20 s. Mono leaves the window
  ''' it had before it makes a handle anew, so the newest one is taken.
  ''' </summary>
  Public Function WaitWindow(Name As String) As String
    Dim Limit As Date = Date.Now.AddSeconds(20)
    Do
      Dim Ids As String() = XDo("search --onlyvisible --name """ & Name & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
      If Ids.Length > 0 Then Return Ids.OrderBy(Function(Id) CLng(Id)).Last
      Threading.Thread.Sleep(200)
    Loop While Date.Now < Limit
    Assert.Fail("No window named " & Name)
    Return Nothing
  End Function

  ''' <summary>
  ''' Clicks a window where xwininfo puts it; xdotool misplaces child windows when no window
  ''' manager runs.
  ''' </summary>
  Public Sub Click(Name As String)
    Dim Info As String = Run("xwininfo", "-id " & WaitWindow(Name))
    Dim X As Integer = CInt(Regex.Match(Info, "Absolute upper-left X:\s*(-?\d+)").Groups(1).Value)
    Dim Y As Integer = CInt(Regex.Match(Info, "Absolute upper-left Y:\s*(-?\d+)").Groups(1).Value)
    XDo("mousemove --sync " & X + 2 & " " & Y + 2 & " mousemove --sync " & X + 4 & " " & Y + 4 & " click 1")
  End Sub

  ''' <summary>
  ''' Gives the keyboard to a window once it has had a second to settle: Mono makes a form's
  ''' window anew when Load changes ShowInTaskbar.
  ''' </summary>
  Public Sub Focus(Name As String)
    WaitWindow(Name)
    Threading.Thread.Sleep(1000)
    XDo("windowfocus --sync " & WaitWindow(Name))
  End Sub

  Private Function ValuesFile(Home As String) As String
    Return Path.Combine(Home, ".mono/registry/CurrentUser/software/solrevex/havscr/values.xml")
  End Function

  ''' <summary>
  ''' The values under HKCU\Software\Solrevex\hAVscr, by name.
  ''' </summary>
  Public Function Saved(Home As String) As Dictionary(Of String, XElement)
    If Not File.Exists(ValuesFile(Home)) Then Return New Dictionary(Of String, XElement)
    Return XDocument.Load(ValuesFile(Home)).Root.Elements("value").ToDictionary(Function(V) V.@name)
  End Function

  Public Function SavedFileList(Home As String) As List(Of String)
    Return Saved(Home)("FileList").Elements("string").Select(Function(S) S.Value).ToList
  End Function

  Public Sub SaveSettings(Home As String, Folder As String, UseSubFolders As Boolean, ParamArray FileList As String())
    Directory.CreateDirectory(Path.GetDirectoryName(ValuesFile(Home)))
    Call <values>
           <value name="Folder" type="string"><%= Folder %></value>
           <value name="UseSubFolders" type="string"><%= UseSubFolders %></value>
           <value name="FileList" type="string-array"><%= From F In FileList Select <string><%= F %></string> %></value>
         </values>.Save(ValuesFile(Home))
  End Sub
End Module
