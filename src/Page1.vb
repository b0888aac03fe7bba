''' <summary>
''' The screen cut: a shot of the screen (filled in by the window through Scr) over which the
''' user drags a region; the region comes back through GetVB as a bitmap. Esc or a right click
''' leaves without a cut.
''' </summary>
Public Class Page1
    Inherits Page

    Public Event Scr(ByVal oPage As Page1)
    Public Event PageHide()
    Public Event GetVB(ByVal bmp As System.Drawing.Bitmap)

    Public Canv1 As New Canvas
    Private RectSel As New Rectangle With {.Stroke = Brushes.Red, .StrokeThickness = 1, .Fill = New SolidColorBrush(Color.FromArgb(40, 255, 255, 255))}
    Private bolDrag As Boolean
    Private op As Point

    Public Sub New()
        Content = Canv1
        Focusable = True
        AddHandler Canv1.MouseLeftButtonDown, AddressOf Canv1_MouseLeftButtonDown
        AddHandler Canv1.MouseMove, AddressOf Canv1_MouseMove
        AddHandler Canv1.MouseLeftButtonUp, AddressOf Canv1_MouseLeftButtonUp
        AddHandler Canv1.MouseRightButtonUp, Sub() RaiseEvent PageHide()
        AddHandler KeyUp, Sub(s, e) If e.Key = Key.Escape Then RaiseEvent PageHide()
    End Sub

    ''' <summary>
    ''' Takes a new shot of the screen and clears the last region.
    ''' </summary>
    Public Sub IniPage()
        Canv1.Children.Clear()
        bolDrag = False
        RaiseEvent Scr(Me)
        Focus()
    End Sub

    Private Sub Canv1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolDrag = True
        op = e.GetPosition(Canv1)
        RectSel.Width = 0
        RectSel.Height = 0
        If Not Canv1.Children.Contains(RectSel) Then Canv1.Children.Add(RectSel)
        Canvas.SetLeft(RectSel, op.X)
        Canvas.SetTop(RectSel, op.Y)
        Canv1.CaptureMouse()
    End Sub

    Private Sub Canv1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not bolDrag Then Exit Sub
        Dim p As Point = e.GetPosition(Canv1)
        Canvas.SetLeft(RectSel, Math.Min(p.X, op.X))
        Canvas.SetTop(RectSel, Math.Min(p.Y, op.Y))
        RectSel.Width = Math.Abs(p.X - op.X)
        RectSel.Height = Math.Abs(p.Y - op.Y)
    End Sub

    ' The region is cut from the shot in the shot's own pixels, since the shot is stretched over
    ' the page.
    Private Sub Canv1_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If Not bolDrag Then Exit Sub
        bolDrag = False
        Canv1.ReleaseMouseCapture()
        Dim br As ImageBrush = TryCast(Canv1.Background, ImageBrush)
        If br Is Nothing OrElse RectSel.Width < 2 OrElse RectSel.Height < 2 Then Exit Sub
        Dim src As BitmapSource = br.ImageSource
        Dim kx As Double = src.PixelWidth / Canv1.ActualWidth
        Dim ky As Double = src.PixelHeight / Canv1.ActualHeight
        Dim rc As New Int32Rect(CInt(Canvas.GetLeft(RectSel) * kx), CInt(Canvas.GetTop(RectSel) * ky), CInt(RectSel.Width * kx), CInt(RectSel.Height * ky))
        rc.Width = Math.Min(rc.Width, src.PixelWidth - rc.X)
        rc.Height = Math.Min(rc.Height, src.PixelHeight - rc.Y)
        Dim enc As New PngBitmapEncoder
        enc.Frames.Add(BitmapFrame.Create(New CroppedBitmap(src, rc)))
        Dim ms As New IO.MemoryStream
        enc.Save(ms)
        Canv1.Children.Remove(RectSel)
        RaiseEvent GetVB(New System.Drawing.Bitmap(ms))
    End Sub
End Class
