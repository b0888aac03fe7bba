''' <summary>
''' The curtain: a page that covers the board; the user drags the curtain aside with the mouse
''' to reveal what is under it. A right click takes the curtain away.
''' </summary>
Public Class PageMaskH
    Inherits Page

    Private CanMask As New Canvas
    Private RectCurtain As New Rectangle With {.Fill = Brushes.Black}
    Private bolDrag As Boolean
    Private op As Point

    Public Sub New()
        Content = CanMask
        CanMask.Background = Brushes.Transparent
        CanMask.Children.Add(RectCurtain)
        Canvas.SetLeft(RectCurtain, 0)
        AddHandler CanMask.SizeChanged, Sub() FitCurtain()
        AddHandler RectCurtain.MouseLeftButtonDown, AddressOf Curtain_MouseLeftButtonDown
        AddHandler RectCurtain.MouseMove, AddressOf Curtain_MouseMove
        AddHandler RectCurtain.MouseLeftButtonUp, AddressOf Curtain_MouseLeftButtonUp
        AddHandler CanMask.MouseRightButtonUp, AddressOf Mask_MouseRightButtonUp
    End Sub

    Private Sub FitCurtain()
        RectCurtain.Width = CanMask.ActualWidth
        RectCurtain.Height = CanMask.ActualHeight
    End Sub

    Private Sub Curtain_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolDrag = True
        op = e.GetPosition(CanMask)
        RectCurtain.CaptureMouse()
    End Sub

    ' The curtain follows the mouse, so dragging it right or left opens that side of the board.
    Private Sub Curtain_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not bolDrag Then Exit Sub
        Dim p As Point = e.GetPosition(CanMask)
        Canvas.SetLeft(RectCurtain, Canvas.GetLeft(RectCurtain) + p.X - op.X)
        op = p
    End Sub

    Private Sub Curtain_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolDrag = False
        RectCurtain.ReleaseMouseCapture()
    End Sub

    Private Sub Mask_MouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Visibility = Visibility.Collapsed
    End Sub
End Class
