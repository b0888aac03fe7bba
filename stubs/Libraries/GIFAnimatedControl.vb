' Stands in for GIFAnimatedControlLib.GIFAnimatedControl, an outside animated-GIF control: the
' project's own replacement, written from the program's callers. Shows and animates a GIF file.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Namespace GIFAnimatedControlLib

    Public Class GIFAnimatedControl
        Inherits UserControl

        Private mImage As New Image With {.Stretch = Stretch.Uniform, .StretchDirection = StretchDirection.DownOnly}
        Private mFrames As New List(Of BitmapSource)
        Private mDelays As New List(Of Integer)   ' milliseconds per frame
        Private mIndex As Integer
        Private WithEvents mTimer As New DispatcherTimer

        Public Sub New()
            Content = mImage
        End Sub

        ' Loads the GIF at path and shows its first frame. Each frame is drawn over the one before
        ' it at its own offset, as a GIF is built up.
        Public Sub ChangeGifSource(ByVal path As String)
            StopAnimate()
            mFrames.Clear()
            mDelays.Clear()
            Dim dec As New GifBitmapDecoder(New Uri(path, UriKind.RelativeOrAbsolute), BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
            Dim w As Integer = CInt(Meta(dec.Metadata, "/logscrdesc/Width", dec.Frames(0).PixelWidth))
            Dim h As Integer = CInt(Meta(dec.Metadata, "/logscrdesc/Height", dec.Frames(0).PixelHeight))
            Dim prev As BitmapSource = Nothing
            Dim clear As Rect = Rect.Empty        ' area the previous frame asked to restore to background
            For Each f As BitmapFrame In dec.Frames
                Dim md As BitmapMetadata = TryCast(f.Metadata, BitmapMetadata)
                Dim r As New Rect(CInt(Meta(md, "/imgdesc/Left", 0)), CInt(Meta(md, "/imgdesc/Top", 0)), f.PixelWidth, f.PixelHeight)
                Dim dv As New DrawingVisual
                Using dc As DrawingContext = dv.RenderOpen()
                    If prev IsNot Nothing Then
                        If Not clear.IsEmpty Then dc.PushClip(New CombinedGeometry(GeometryCombineMode.Exclude, New RectangleGeometry(New Rect(0, 0, w, h)), New RectangleGeometry(clear)))
                        dc.DrawImage(prev, New Rect(0, 0, w, h))
                        If Not clear.IsEmpty Then dc.Pop()
                    End If
                    dc.DrawImage(f, r)
                End Using
                Dim rtb As New RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32)
                rtb.Render(dv)
                rtb.Freeze()
                mFrames.Add(rtb)
                Dim delay As Integer = CInt(Meta(md, "/grctlext/Delay", 0)) * 10
                mDelays.Add(If(delay <= 0, 100, delay))
                clear = If(CInt(Meta(md, "/grctlext/Disposal", 0)) = 2, r, Rect.Empty)
                prev = rtb
            Next
            mIndex = 0
            mImage.Source = mFrames(0)
        End Sub

        Public Sub StartAnimate()
            If mFrames.Count < 2 Then Exit Sub
            mTimer.Interval = TimeSpan.FromMilliseconds(mDelays(mIndex))
            mTimer.Start()
        End Sub

        Public Sub StopAnimate()
            mTimer.Stop()
        End Sub

        Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
            mIndex = (mIndex + 1) Mod mFrames.Count
            mImage.Source = mFrames(mIndex)
            mTimer.Interval = TimeSpan.FromMilliseconds(mDelays(mIndex))
        End Sub

        ' A metadata value of the GIF, or dflt when the GIF does not give it.
        Private Shared Function Meta(ByVal md As BitmapMetadata, ByVal query As String, ByVal dflt As Object) As Object
            If md IsNot Nothing AndAlso md.ContainsQuery(query) Then
                Dim v As Object = md.GetQuery(query)
                If v IsNot Nothing Then Return v
            End If
            Return dflt
        End Function

    End Class

End Namespace
