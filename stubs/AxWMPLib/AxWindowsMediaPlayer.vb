' Stand-in for the Windows Media Player ActiveX control (AxWMPLib), which does not exist outside
' Windows. It is not a media player: it shows pictures, does not draw or sound audio and video,
' reads a file's duration through TagLib, and keeps what its properties are set to.
Public Class AxWindowsMediaPlayer
  Inherits Control
  Implements ComponentModel.ISupportInitialize

  Public Property OcxState As AxHost.State
  Public Property Ctlenabled As Boolean
  Public Property uiMode As String
  Public Property enableContextMenu As Boolean
  Public Property fullScreen As Boolean
  Public Property stretchToFit As Boolean
  Public Property windowlessVideo As Boolean
  Public Property URL As String
  Public ReadOnly Property settings As New WMPSettings
  Public ReadOnly Property Ctlcontrols As WMPControls
  Private Picture As Image

  Private Shared ReadOnly PictureTypes() As String = {".jpg", ".jpeg", ".png", ".gif", ".bmp"}

  Public Sub New()
    Ctlcontrols = New WMPControls(Me)
  End Sub

  Public ReadOnly Property currentMedia As WMPMedia
    Get
      Return New WMPMedia(URL)
    End Get
  End Property

  Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
  End Sub

  Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
  End Sub

  Friend Sub Play()
    ShowPicture(If(Array.IndexOf(PictureTypes, IO.Path.GetExtension(URL).ToLower) <> -1, Image.FromFile(URL), Nothing))
  End Sub

  Friend Sub ShowPicture(NewPicture As Image)
    If Picture IsNot Nothing Then Picture.Dispose()
    Picture = NewPicture
    Invalidate()
  End Sub

  Protected Overrides Sub OnPaint(e As PaintEventArgs)
    MyBase.OnPaint(e)
    If Picture Is Nothing Then Return
    ' Stretched keeps the picture's proportions; otherwise it is shown at its own size. Both are
    ' centred.
    Dim Scale As Single = If(stretchToFit, Math.Min(Width / Picture.Width, Height / Picture.Height), 1)
    Dim W As Integer = CInt(Picture.Width * Scale), H As Integer = CInt(Picture.Height * Scale)
    e.Graphics.DrawImage(Picture, (Width - W) \ 2, (Height - H) \ 2, W, H)
  End Sub

End Class

Public Class WMPSettings
  Public Property volume As Integer
  Public Property mute As Boolean
  Public Property playCount As Integer
  Public Property enableErrorDialogs As Boolean

  ' No mode changes what this stand-in does.
  Public Sub setMode(Mode As String, Value As Boolean)
  End Sub
End Class

Public Class WMPControls
  Private ReadOnly Player As AxWindowsMediaPlayer

  Friend Sub New(Player As AxWindowsMediaPlayer)
    Me.Player = Player
  End Sub

  Public Sub play()
    Player.Play()
  End Sub

  Public Sub [stop]()
    Player.ShowPicture(Nothing)
  End Sub
End Class

Public Class WMPMedia
  Private ReadOnly PathName As String

  Friend Sub New(PathName As String)
    Me.PathName = PathName
  End Sub

  ''' <summary>
  ''' Length in seconds; 0 for a picture or a file TagLib cannot read.
  ''' </summary>
  Public ReadOnly Property duration As Double
    Get
      Try
        Using Media As TagLib.File = TagLib.File.Create(PathName)
          Return Media.Properties.Duration.TotalSeconds
        End Using
      Catch ex As Exception
        Return 0
      End Try
    End Get
  End Property
End Class
