Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms
Imports Rct = System.Drawing.Rectangle

''' <summary>
''' Caches one image per executable path for the life of the process.
''' </summary>
Public Class hIcons
  Private Shared Appicon As Icon   '-- Application Icon
  Private Class ExeIconClass
    Public PathName As String
    Public Icon As Image = Nothing
  End Class

  ''' <summary>
  ''' Entries are never removed, and an empty path is cached like any other.
  ''' </summary>
  Private Shared ReadOnly ExeIconList As New List(Of ExeIconClass)
  Public Shared Function GetIconFromProcess(Process As Process, DefaultIcon As Byte(), ByRef Errors As List(Of String)) As Image
    Dim PathName As String = String.Empty
    Try
      ' Reading MainModule can throw for processes this one may not inspect; the error is recorded
      ' and the empty path leads to the fallback icon.
      If (Process.MainModule IsNot Nothing) Then
        PathName = Process.MainModule.FileName
      End If
    Catch ex As Exception
      If (Errors IsNot Nothing) Then Errors.Add(ex.Message)
      PathName = String.Empty
      '...drop thru to use default icon/exe
    End Try

    '--- see if this exe has already been processed for its icon
    With PathName
      ' All failed lookups share the empty-path entry, so the fallback from the first failure is
      ' returned for later ones, whatever DefaultIcon they pass.
      For Each OneExe As ExeIconClass In ExeIconList
        ' The comparison is case-sensitive, so paths differing only in case get separate entries.
        If String.Equals(.ToString, OneExe.PathName, StringComparison.InvariantCulture) Then
          Return OneExe.Icon
        End If
      Next
    End With

    '--- add this process' exe to the list of processed exes for its icon.
    Dim NewExeIcon As New ExeIconClass
    With NewExeIcon
      .PathName = PathName
      .Icon = GetIconFromFile(PathName, DefaultIcon, Errors)
    End With
    ExeIconList.Add(NewExeIcon)
    Return NewExeIcon.Icon
  End Function

  Public Shared Function GetIconFromFile(PathName As String, DefaultIcon() As Byte, ByRef Errors As List(Of String)) As Bitmap
    Dim bmp As Bitmap

    '--- use default icon/exe if icon file does not extract an image
    Try
      If (PathName.Length > 0) Then
        Using ico As Icon = Icon.ExtractAssociatedIcon(PathName)
          bmp = ico.ToBitmap
        End Using
      Else
        ' Routes an empty path into the same fallback as an extraction error; its empty message is
        ' added to Errors.
        Throw (New IO.IOException(""))
      End If
    Catch ex As Exception  '(UNAUTHORIZED ACCESS EXCEPTION = CANNOT DRAW BITMAP!!!)
      If Errors IsNot Nothing Then Errors.Add(ex.Message)
      If DefaultIcon IsNot Nothing Then
        ' The image is copied, as an image read from a stream needs that stream for its whole life.
        Using ms As New System.IO.MemoryStream(DefaultIcon), img As Image = Image.FromStream(ms)
          bmp = New Bitmap(img)
          Return bmp
        End Using
      Else
        ' With no DefaultIcon, a generated 32 x 32 image is used.
        bmp = GetDefault(32, 32)
        '...use this default icon
      End If
    End Try
    Return bmp
  End Function


  '================================================================
  '=== bmp is a default icon.
  '================================================================

  Public Shared Function GetDefault(Width As Integer, Height As Integer) As Bitmap
    Dim bmp As New Bitmap(Width, Height)
    Using g As Graphics = Graphics.FromImage(bmp), f As New Font("Comic", 9, FontStyle.Bold)
      g.Clear(Color.Blue)
      g.DrawString("?", f, Brushes.White, New RectangleF(0, 0, bmp.Width, bmp.Height))
      Return bmp
    End Using
  End Function


  Public Shared Function GetApplicationIcon(OnFail As Icon) As Icon
    ' The first result, including OnFail, is kept; later OnFail arguments are ignored.
    If (Appicon Is Nothing) Then
      Try
        Appicon = Icon.ExtractAssociatedIcon(Reflection.Assembly.GetEntryAssembly.Location)
      Catch ex As Exception
        Appicon = OnFail
      End Try
    End If
    Return Appicon
  End Function
End Class
