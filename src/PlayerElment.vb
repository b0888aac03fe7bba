''' <summary>
''' A video player on the page (WPF MediaElement) with an ink layer over the picture. CurMode
''' ("arrow", "select", "pen", "EraseByPoint", "EraseByStroke") sets the ink layer's editing
''' mode; inkColor and inkW set its pen.
''' </summary>
Public Class PlayerElment
    Inherits MediaFrame

    Public Fname As String
    Private mMode As String = "arrow"
    Private ME1 As New MediaElement With {.LoadedBehavior = MediaState.Manual, .Stretch = Stretch.Uniform}
    Private Ink As New InkCanvas With {.Background = Brushes.Transparent, .EditingMode = InkCanvasEditingMode.None}
    Private btPlay As New Button With {.Width = 24}
    Private bPlaying As Boolean

    Public Sub New(ByVal fname As String)
        Me.Fname = fname
        Title.Text = IO.Path.GetFileName(fname)
        AddToBar(btPlay)
        Bar.Children.Add(Title)
        Body.Children.Add(ME1)
        Body.Children.Add(Ink)
        AddHandler btPlay.Click, Sub() SetPlay(Not bPlaying)
        ME1.Source = New Uri(IO.Path.GetFullPath(fname))
        ' Paused on its first frame: a loaded document does not start all its videos at once.
        SetPlay(False)
    End Sub

    Private Sub SetPlay(ByVal b As Boolean)
        bPlaying = b
        If b Then ME1.Play() Else ME1.Pause()
        btPlay.Content = If(b, "||", "►")
    End Sub

    Public Property CurMode As String
        Get
            Return mMode
        End Get
        Set(ByVal value As String)
            mMode = value
            Ink.EditingMode = InkModeOf(value)
        End Set
    End Property

    Public Property inkColor As Color
        Get
            Return Ink.DefaultDrawingAttributes.Color
        End Get
        Set(ByVal value As Color)
            Ink.DefaultDrawingAttributes.Color = value
        End Set
    End Property

    Public Property inkW As Double
        Get
            Return Ink.DefaultDrawingAttributes.Width
        End Get
        Set(ByVal value As Double)
            Ink.DefaultDrawingAttributes.Width = value
            Ink.DefaultDrawingAttributes.Height = value
        End Set
    End Property

    '停止并关闭视频
    Public Sub CloseVedio()
        ME1.Stop()
        ME1.Close()
        bPlaying = False
    End Sub
End Class
