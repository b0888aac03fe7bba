''' <summary>
''' A Flash movie on the page. No Flash player can be had: the player inside this control is a
''' plain stand-in that shows the file's name. The frame (maximise, restore, close, resize) is
''' the one PlayerElment has.
''' </summary>
Public Class CtrlFlash
    Inherits MediaFrame

    Private mFname As String
    Private Shown As New TextBlock With {.Foreground = Brushes.White, .TextWrapping = TextWrapping.Wrap, .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center}

    Public Sub New()
        Bar.Children.Add(Title)
        Body.Children.Add(Shown)
    End Sub

    Public Property Fname As String
        Get
            Return mFname
        End Get
        Set(ByVal value As String)
            mFname = value
            Title.Text = IO.Path.GetFileName(value)
            Shown.Text = value
        End Set
    End Property

    '替身播放器不播放任何东西，没有要停止的
    Public Sub CloseVedio()
    End Sub
End Class
