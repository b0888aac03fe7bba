''' <summary>
''' Video player on the main window's drag canvas: a title bar (spTitle) with the file name, the
''' video (NatW x NatH) with the ink layer InkCanvas1 over it, and a tool bar (SPTool) with Open,
''' Play, Pause, Shot and Close. Shot raises ScrShot for the owner to take the frame. The control's
''' Height is the three parts together. It is never maximised, so isMax stays False.
''' </summary>
Public Class CtrlCanVideo
    Inherits UserControl

    Public Event ScrShot()
    Public NatW As Double = 640
    Public NatH As Double = 480
    Public isMax As Boolean = False
    Public InkCanvas1 As New InkCanvas With {.Background = Brushes.Transparent}
    Public spTitle As New StackPanel With {.Orientation = Orientation.Horizontal, .Height = 24, .Background = Brushes.SteelBlue}
    Public SPTool As New StackPanel With {.Orientation = Orientation.Horizontal, .Height = 32, .Background = Brushes.LightSteelBlue}
    Private mePlayer As New MediaElement With {.LoadedBehavior = MediaState.Manual}
    Private tbTitle As New TextBlock With {.Foreground = Brushes.White, .Margin = New Thickness(6, 3, 6, 3), .Text = "Video"}
    Private mCurMode As String
    Private rtRot As New RotateTransform
    Private stScale As New ScaleTransform

    Public Sub New()
        spTitle.Children.Add(tbTitle)
        For Each s As String In New String() {"Open", "Play", "Pause", "Shot", "Close"}
            Dim bt As New Button With {.Content = s, .Tag = s, .Width = 50, .Margin = New Thickness(3)}
            AddHandler bt.Click, AddressOf butTool_Click
            SPTool.Children.Add(bt)
        Next
        InkCanvas1.Width = NatW : InkCanvas1.Height = NatH
        Dim gdVideo As New Grid With {.Background = Brushes.Black}
        gdVideo.Children.Add(mePlayer)
        gdVideo.Children.Add(InkCanvas1)
        Dim sp As New StackPanel
        sp.Children.Add(spTitle)
        sp.Children.Add(gdVideo)
        sp.Children.Add(SPTool)
        Me.Content = sp
        Me.Width = NatW
        Me.Height = NatH + spTitle.Height + SPTool.Height
        ' Turning and scaling are about the centre, as the owner measures them.
        Me.RenderTransformOrigin = New Point(0.5, 0.5)
        Dim tg As New TransformGroup
        tg.Children.Add(stScale)
        tg.Children.Add(rtRot)
        Me.RenderTransform = tg
    End Sub

    ''' <summary>
    ''' What the pen does on the ink layer: "pen" draws, "select" selects, "earsestroke" and
    ''' "earsepoint" erase by stroke or point; "arrow" and "zoom" leave the ink alone.
    ''' </summary>
    Public Property CurMode() As String
        Get
            Return mCurMode
        End Get
        Set(ByVal value As String)
            mCurMode = value
            Select Case value
                Case "pen" : InkCanvas1.EditingMode = InkCanvasEditingMode.Ink
                Case "select" : InkCanvas1.EditingMode = InkCanvasEditingMode.Select
                Case "earsestroke" : InkCanvas1.EditingMode = InkCanvasEditingMode.EraseByStroke
                Case "earsepoint" : InkCanvas1.EditingMode = InkCanvasEditingMode.EraseByPoint
                Case Else : InkCanvas1.EditingMode = InkCanvasEditingMode.None
            End Select
        End Set
    End Property

    ' Turns the player further by this many degrees.
    Public WriteOnly Property AngRot() As Double
        Set(ByVal value As Double)
            rtRot.Angle += value
        End Set
    End Property

    ' Scales the player further by this ratio, e.g. 1.5 makes it half as large again.
    Public WriteOnly Property ScXadd() As Double
        Set(ByVal value As Double)
            stScale.ScaleX *= value
        End Set
    End Property

    Public WriteOnly Property ScYadd() As Double
        Set(ByVal value As Double)
            stScale.ScaleY *= value
        End Set
    End Property

    Public Sub Play()
        mePlayer.Play()
    End Sub

    Public Sub Pause()
        mePlayer.Pause()
    End Sub

    Public Sub CloseVedio()
        mePlayer.Close()
        mePlayer.Source = Nothing
        tbTitle.Text = "Video"
    End Sub

    Private Sub butTool_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Select Case CStr(sender.Tag)
            Case "Open"
                Dim dlg As New Microsoft.Win32.OpenFileDialog With {.Filter = "Video|*.wmv;*.avi;*.mp4;*.mpg;*.mpeg;*.mov;*.asf|*.*|*.*"}
                If dlg.ShowDialog() = True Then
                    mePlayer.Source = New Uri(dlg.FileName)
                    tbTitle.Text = IO.Path.GetFileName(dlg.FileName)
                    mePlayer.Play()
                End If
            Case "Play" : Play()
            Case "Pause" : Pause()
            Case "Shot" : RaiseEvent ScrShot()
            Case "Close"
                CloseVedio()
                InkCanvas1.Strokes.Clear()
                Me.Visibility = Visibility.Collapsed
        End Select
    End Sub
End Class
