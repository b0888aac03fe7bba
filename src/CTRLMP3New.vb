''' <summary>
''' The sound player on the page (WPF MediaPlayer): a play/pause button, the file's name and a
''' close button that raises CloseEvent; the page then calls CloseVedio and removes it.
''' </summary>
Public Class CTRLMP3New
    Inherits UserControl

    Public Event CloseEvent()
    Public Fname As String
    ''' <summary>
    ''' MediaPlayer has no picture of its own; only the sound plays.
    ''' </summary>
    Private mPlayer As New MediaPlayer
    Private btPlay As New Button With {.Content = "►", .Width = 28}
    Private btClose As New Button With {.Content = "×", .Width = 28}
    Private Title As New TextBlock With {.Margin = New Thickness(6, 0, 6, 0), .VerticalAlignment = VerticalAlignment.Center, .MaxWidth = 200, .TextTrimming = TextTrimming.CharacterEllipsis}
    Private bPlaying As Boolean

    Public Sub New(ByVal fname As String)
        Me.Fname = fname
        Dim sp As New StackPanel With {.Orientation = Orientation.Horizontal, .Background = Brushes.LightSteelBlue}
        sp.Children.Add(btPlay)
        sp.Children.Add(Title)
        sp.Children.Add(btClose)
        Content = sp
        AddHandler btPlay.Click, Sub()
                                     ' The first click opens and starts Fname; Exit Sub keeps the
                                     ' toggle below from pausing it at once.
                                     If mPlayer.Source Is Nothing Then play() : Exit Sub
                                     If bPlaying Then mPlayer.Pause() Else mPlayer.Play()
                                     bPlaying = Not bPlaying
                                     ' The button shows "||" while playing and "►" while paused,
                                     ' so it names what a click will do.
                                     btPlay.Content = If(bPlaying, "||", "►")
                                 End Sub
        AddHandler btClose.Click, Sub() RaiseEvent CloseEvent()
        ' At the end the player is stopped, which puts it back to the start, so the next click
        ' plays the file again.
        AddHandler mPlayer.MediaEnded, Sub()
                                           mPlayer.Stop()
                                           bPlaying = False
                                           btPlay.Content = "►"
                                       End Sub
    End Sub

    '从头播放 Fname
    Public Sub play()
        Title.Text = IO.Path.GetFileName(Fname)
        ' A relative Fname is taken from the current folder, as the Uri needs an absolute path.
        mPlayer.Open(New Uri(IO.Path.GetFullPath(Fname)))
        mPlayer.Play()
        bPlaying = True
        btPlay.Content = "||"
    End Sub

    Public Sub CloseVedio()
        mPlayer.Stop()
        ' Close after Stop closes the media the player had open.
        mPlayer.Close()
        bPlaying = False
        btPlay.Content = "►"
    End Sub
End Class
