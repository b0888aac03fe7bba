Imports System.IO

''' <summary>
''' A picture on the page that the user can ink on: the image is the canvas's Background (an
''' ImageBrush, which the page save reads back), the strokes are its own. The page moves it
''' (Canvas.Left/Top), zooms it (ScX, ScY) and rotates it (AngRot, degrees) about its centre.
''' </summary>
Public Class InkCanImage
    Inherits InkCanvas

    Public WWidth As Double
    Public HHeight As Double
    Public Imgtype As String
    Private mScale As New ScaleTransform(1, 1)
    Private mRotate As New RotateTransform(0)

    Public Sub New(ByVal brush As VisualBrush, ByVal w As Double, ByVal h As Double)
        Background = brush
        SetSize(w, h)
    End Sub

    Public Sub New(ByVal src As BitmapSource, ByVal imgType As String)
        Background = New ImageBrush(src)
        Imgtype = imgType
        ' A picture larger than the screen is shown fitted to it.
        Dim k As Double = Math.Min(1, Math.Min(SystemParameters.PrimaryScreenWidth / src.Width, SystemParameters.PrimaryScreenHeight / src.Height))
        SetSize(src.Width * k, src.Height * k)
    End Sub

    Public Sub New(ByVal img As System.Drawing.Image, ByVal imgType As String)
        Me.New(ToSource(img), imgType)
    End Sub

    Public Sub New(ByVal fname As String)
        Me.New(LoadFile(fname), Path.GetExtension(fname).TrimStart("."c).ToLower)
    End Sub

    Private Sub SetSize(ByVal w As Double, ByVal h As Double)
        WWidth = w : HHeight = h
        Width = w : Height = h
        RenderTransformOrigin = New Point(0.5, 0.5)
        Dim tg As New TransformGroup
        tg.Children.Add(mScale)
        tg.Children.Add(mRotate)
        RenderTransform = tg
        Focusable = True
        '右键菜单：第一项把这张图片（连同墨迹）另存为图片文件
        Dim mi As New MenuItem With {.Header = ModLang.RES("SaveCaption"), .IsCheckable = True}
        AddHandler mi.Click, AddressOf SaveMe
        ContextMenu = New ContextMenu
        ContextMenu.Items.Add(mi)
    End Sub

    Private Shared Function ToSource(ByVal img As System.Drawing.Image) As BitmapSource
        Dim ms As New MemoryStream
        img.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        ms.Position = 0
        Dim bmp As New BitmapImage
        bmp.BeginInit()
        bmp.CacheOption = BitmapCacheOption.OnLoad
        bmp.StreamSource = ms
        bmp.EndInit()
        Return bmp
    End Function

    Private Shared Function LoadFile(ByVal fname As String) As BitmapSource
        Dim bmp As New BitmapImage
        bmp.BeginInit()
        ' OnLoad reads the file at once, so the file is not kept locked.
        bmp.CacheOption = BitmapCacheOption.OnLoad
        bmp.UriSource = New Uri(Path.GetFullPath(fname))
        bmp.EndInit()
        Return bmp
    End Function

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

    '取得键盘焦点，成为当前选中的图片
    Public Sub FocusMe(ByVal b As Boolean)
        If b Then Me.Focus()
    End Sub

    Private Sub SaveMe(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim dlg As New System.Windows.Forms.SaveFileDialog With {.Filter = "*.png|*.png", .DefaultExt = ".png"}
        If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        ' Drawn through a VisualBrush, so the layer's place on the page does not shift the picture.
        Dim dv As New DrawingVisual
        Using dc As DrawingContext = dv.RenderOpen()
            dc.DrawRectangle(New VisualBrush(Me), Nothing, New Rect(0, 0, ActualWidth, ActualHeight))
        End Using
        Dim rtb As New RenderTargetBitmap(CInt(ActualWidth), CInt(ActualHeight), 96, 96, PixelFormats.Pbgra32)
        rtb.Render(dv)
        Dim enc As New PngBitmapEncoder
        enc.Frames.Add(BitmapFrame.Create(rtb))
        Using fs As New FileStream(dlg.FileName, FileMode.Create)
            enc.Save(fs)
        End Using
    End Sub
End Class
