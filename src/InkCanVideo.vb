''' <summary>
''' A video on the page that the user can ink on. WPF's MediaPlayer plays the file into a
''' VideoDrawing that is the canvas's Background, so the canvas holds only strokes.
''' NatW/NatH start at 640 x 480 and take the video's own size once the file has opened (fitted
''' into the host canvas when larger).
''' </summary>
Public Class InkCanVideo
    Inherits InkCanvas

    Public Fname As String
    Public NatW As Double = 640
    Public NatH As Double = 480
    Private mPlayer As New MediaPlayer
    Private mVideo As New VideoDrawing
    Private mHost As Pscs.DragCanvas
    Private mScale As New ScaleTransform
    Private mRotate As New RotateTransform

    Public Sub New(ByVal fname As String, ByVal host As Pscs.DragCanvas)
        Me.Fname = fname
        mHost = host
        Width = NatW : Height = NatH
        ' The page zooms and rotates the video about its centre, as it does a picture.
        RenderTransformOrigin = New Point(0.5, 0.5)
        RenderTransform = New TransformGroup With {.Children = New TransformCollection({mScale, mRotate})}
        mVideo.Player = mPlayer
        mVideo.Rect = New Rect(0, 0, NatW, NatH)
        Background = New DrawingBrush(mVideo)
        AddHandler mPlayer.MediaOpened, AddressOf Player_MediaOpened
        mPlayer.Open(New Uri(IO.Path.GetFullPath(fname)))
        mPlayer.Play()
    End Sub

    Public Property ScX As Double
        Get
            Return mScale.ScaleX
        End Get
        Set(ByVal value As Double)
            mScale.ScaleX = value
        End Set
    End Property

    Public Property ScY As Double
        Get
            Return mScale.ScaleY
        End Get
        Set(ByVal value As Double)
            mScale.ScaleY = value
        End Set
    End Property

    Public Property AngRot As Double
        Get
            Return mRotate.Angle
        End Get
        Set(ByVal value As Double)
            mRotate.Angle = value
        End Set
    End Property

    Public Sub CloseVedio()
        mPlayer.Stop()
        mPlayer.Close()
    End Sub

    Private Sub Player_MediaOpened(ByVal sender As Object, ByVal e As EventArgs)
        If mPlayer.NaturalVideoWidth = 0 Then Exit Sub
        Dim k As Double = 1
        If mHost.ActualWidth > 0 And mHost.ActualHeight > 0 Then
            k = Math.Min(1, Math.Min(mHost.ActualWidth / mPlayer.NaturalVideoWidth, mHost.ActualHeight / mPlayer.NaturalVideoHeight))
        End If
        NatW = mPlayer.NaturalVideoWidth * k
        NatH = mPlayer.NaturalVideoHeight * k
        Width = NatW : Height = NatH
        mVideo.Rect = New Rect(0, 0, NatW, NatH)
    End Sub
End Class
