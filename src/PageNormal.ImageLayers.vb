' Creates, fills, erases and exports the layers of a drawing page. Images, videos and a video
' player are placed on the myDrapCan0 drag canvas, and each is named, positioned, given the
' current pen and wired to the page's shared mouse, selection and stroke handlers. The layer added
' last becomes ActInkCan, which the other methods act on: ResultCallback erases or fills shapes
' inside it according to CuMode, and SavePicture exports it. getScreenShot lays a render of the
' page over a capture of the screen and shows the result on CanScreenShot.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Ink
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Windows.Media.Imaging
Imports System.IO
Imports Pscs

Partial Public Class PageNormal
    Inherits System.Windows.Controls.Page

    '画page大小

    '画笔颜色
    '画笔宽度

    '当前画布

    Public Function ResultCallback(ByVal result As HitTestResult) As HitTestResultBehavior
        ' Hit-test callback. Each branch matches the exact type of the visual that was hit. In
        ' EraseStroke mode the shape is removed from ActInkCan. In Fill mode it gets a new brush
        ' in mInkColorF.
        Dim visual As DependencyObject = result.VisualHit
        ' IsAssignableFrom is called on the hit's type, so the test passes only when that type is
        ' Ellipse itself or a type Ellipse derives from.
        If visual.GetType.IsAssignableFrom(GetType(Ellipse)) Then
            ' Add the visual hit to our list of hit results.
            mHitShape = CType(visual, Shape)

            ' mHitShape keeps the last Ellipse hit, even after it has been removed from ActInkCan.
            If CuMode = opMode.EraseStroke Then
                ' Removal targets ActInkCan's children, so a hit shape that lives in another
                ' container stays where it is.
                ActInkCan.Children.Remove(mHitShape)
            ElseIf CuMode = opMode.Fill Then
                ' Every fill makes a new SolidColorBrush, so shapes filled earlier keep their
                ' colour when mInkColorF changes later.
                mHitShape.Fill = New SolidColorBrush(mInkColorF)
            End If
            ' Only the Ellipse branch and the final Else return an explicit value. Every other
            ' branch runs to End Function and returns the enum's default of 0, which is
            ' HitTestResultBehavior.Stop.
            Return CType(8, HitTestResultBehavior)
        ElseIf visual.GetType.IsAssignableFrom(GetType(Line)) Then
            ' A Line is removed only by the eraser; a line has nothing to fill. The spLine branch
            ' below behaves the same way.
            If CuMode = opMode.EraseStroke Then ActInkCan.Children.Remove(CType(visual, UIElement))
        ElseIf visual.GetType.IsAssignableFrom(GetType(spLine)) Then
            If CuMode = opMode.EraseStroke Then
                ' For each sp* shape, its control points are removed first, while the shape is
                ' still a child of ActInkCan, and then the shape itself is removed.
                CType(visual, spLine).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spEllipse)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spEllipse).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spEllipse).Fill = New SolidColorBrush(mInkColorF)
            End If

        ElseIf visual.GetType.IsAssignableFrom(GetType(spCircle)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spCircle).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spCircle).Fill = New SolidColorBrush(mInkColorF)
            End If

        ElseIf visual.GetType.IsAssignableFrom(GetType(spCircle2)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spCircle2).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spCircle2).Fill = New SolidColorBrush(mInkColorF)
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spCircle3)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spCircle3).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spCircle3).Fill = New SolidColorBrush(mInkColorF)
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spCooidinate)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spCooidinate).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spCooidinate).Fill = New SolidColorBrush(mInkColorF)
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spParallelogram)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spParallelogram).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spParallelogram).Fill = New SolidColorBrush(mInkColorF)
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spRegPolygon)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spRegPolygon).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spRegPolygon).Fill = New SolidColorBrush(mInkColorF)
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spPolyon)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spPolyon).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spPolyon).Fill = New SolidColorBrush(mInkColorF)
            End If

        ElseIf visual.GetType.IsAssignableFrom(GetType(spSquare)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spSquare).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spSquare).Fill = New SolidColorBrush(mInkColorF)
            End If

        ElseIf visual.GetType.IsAssignableFrom(GetType(spRectangle)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spRectangle).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spRectangle).Fill = New SolidColorBrush(mInkColorF)
            End If
        ElseIf visual.GetType.IsAssignableFrom(GetType(spTriangle)) Then
            If CuMode = opMode.EraseStroke Then
                CType(visual, spTriangle).RemoveCtrlPoint()
                ActInkCan.Children.Remove(CType(visual, UIElement))
            ElseIf CuMode = opMode.Fill Then
                CType(visual, spTriangle).Fill = New SolidColorBrush(mInkColorF)
            End If
        Else
            ' Any visual that is not one of the listed shape types is left untouched.
            Return CType(6, HitTestResultBehavior)
        End If
    End Function

    ''' <summary>
    ''' Builds a snapshot of what is on screen, with the page drawn over the desktop. The page's
    ''' transparent pixels let the screen capture show through, because the PNG keeps the Pbgra32
    ''' alpha.
    ''' </summary>
    Private Sub getScreenShot()

        Dim bmpPoint As System.Drawing.Point = New System.Drawing.Point(0, 0)
        ' The bitmap is ScrW by ScrH. The capture copies the full primary screen size into it
        ' starting at the origin.
        Dim bmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(CInt(ScrW), CInt(ScrH))
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)

        g.CopyFromScreen(bmpPoint, bmpPoint, My.Computer.Screen.Bounds.Size)
        Dim bmpImg As RenderTargetBitmap
        ' The page is rendered at 96 DPI, so one pixel equals one device-independent unit,
        ' matching ScrW and ScrH.
        bmpImg = New RenderTargetBitmap(CInt(Me.ScrW), CInt(Me.ScrH), 96, 96, PixelFormats.Pbgra32)
        'me是你昨窗体名，主要用于呈现你制做
        bmpImg.Render(Me)
        ' A GUID file name under the cache folder keeps repeated screenshots from colliding.
        Dim s As String = ModMain.APPPath + "\cache\" + Guid.NewGuid().ToString + ".tmp"
        Dim encoder As BitmapEncoder = New PngBitmapEncoder
        '创建一帧
        encoder.Frames.Add(BitmapFrame.Create(bmpImg))
        '保存
        Dim fs As Stream = System.IO.File.Create(s)
        encoder.Save(fs)
        fs.Close()
        ' The WPF render goes through a PNG file so that GDI+ can load it as a
        ' System.Drawing.Bitmap and draw it onto the screen capture.
        Dim b2 As System.Drawing.Bitmap = New System.Drawing.Bitmap(s)
        g.DrawImage(b2, 0, 0)
        g.Dispose()
        ' A GDI+ Bitmap loaded from a file keeps that file locked until it is disposed, so b2 must
        ' be disposed before the delete on the next line.
        b2.Dispose()
        System.IO.File.Delete(s)
        ' The composite is converted with the "jpg" type and becomes the background of
        ' CanScreenShot. bmp can then be disposed.
        CanScreenShot.Background = New ImageBrush(PublicCls.Bitmap2BitmapImage(bmp, "jpg"))
        bmp.Dispose()

        CanScreenShot.Visibility = Visibility.Visible

    End Sub

    ''' <summary>
    ''' Rebuilds a Rectangle from its serialized size, stroke, fill and corner radii. Position is
    ''' not set here; the caller sets it. ColorConverter throws if stk or fil is not a colour string
    ''' it can parse.
    ''' </summary>
    Private Function GetRectange(ByVal SerRect As SerRectange) As Rectangle
        Dim R As Rectangle = New Rectangle
        R.Width = SerRect.w
        R.Height = SerRect.h
        R.Stroke = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SerRect.stk), Color))
        R.StrokeThickness = SerRect.thick
        R.Fill = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SerRect.fil), Color))
        R.RadiusX = SerRect.radx
        R.RadiusY = SerRect.rady
        Return R
    End Function
    ''' <summary>
    ''' Same as GetRectange for an Ellipse, which has no corner radii.
    ''' </summary>
    Private Function GetEllipse(ByVal SerElli As SerEllipse) As Ellipse
        Dim R As Ellipse = New Ellipse
        R.Width = SerElli.w
        R.Height = SerElli.h
        R.Stroke = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SerElli.stk), Color))
        R.StrokeThickness = SerElli.thick
        R.Fill = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SerElli.fil), Color))
        Return R
    End Function
    '添加用户载入的新图片
    Public Function AddInkImage(ByVal brush As VisualBrush, ByVal iwidth As Integer, ByVal iheigh As Integer) As InkCanImage
        ' Builds an image layer from a VisualBrush. The steps after this line are the same in
        ' every AddInkImage overload except the xml one.
        Dim MyInkCan As InkCanImage = New InkCanImage(brush, iwidth, iheigh)
        ' The suffix is the child count before adding. For example, on page 2 with two children
        ' already present, the name is InkCanImage_2_2.
        MyInkCan.Name = "InkCanImage_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString

        myDrapCan0.Children.Add(MyInkCan)
        ' Centers the layer on the screen. With ScrW 1920 and WWidth 800, left = 560. A layer
        ' wider than the screen gets a negative left and overhangs both sides equally.
        Dim tmpLeft = (ScrW - MyInkCan.WWidth) / 2
        Dim tmpTop = (ScrH - MyInkCan.HHeight) / 2

        Canvas.SetLeft(MyInkCan, tmpLeft)
        Canvas.SetTop(MyInkCan, tmpTop)

        DragCanvas.SetCanBeDragged(MyInkCan, True)

        ' New strokes on this layer start with the page's current pen colour and size.
        MyInkCan.DefaultDrawingAttributes.Color = mInkColor
        MyInkCan.DefaultDrawingAttributes.Width = mInkW
        MyInkCan.DefaultDrawingAttributes.Height = mInkH

        AddHandler MyInkCan.PreviewMouseLeftButtonDown, AddressOf inkCan_PreviewMouseLeftButtonDown
        AddHandler MyInkCan.PreviewMouseMove, AddressOf inkCan_PreviewMouseMove
        AddHandler MyInkCan.PreviewMouseLeftButtonUp, AddressOf inkCan_PreviewMouseLeftButtonUp
        AddHandler MyInkCan.PreviewMouseRightButtonDown, AddressOf inkCan_PreviewMouseRightButtonDown


        AddHandler MyInkCan.SelectionChanged, AddressOf BackInkCan0_SelectionChanged

        AddHandler MyInkCan.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged

        MyInkCan.Tag = 1
        ' Makes the new layer the active one, which ResultCallback and SavePicture then use.
        ActInkCan = MyInkCan

        ' Z-index starts at 0, and BringToFront then orders the layer with argument 1.
        Panel.SetZIndex(MyInkCan, 0)

        BringToFront(ActInkCan, 1)
        SetControlCursor(ActInkCan)
        Return MyInkCan
    End Function
    '添加用户载入的新图片
    Public Function AddInkImage(ByVal imgs As BitmapSource) As InkCanImage
        ' Same steps as the VisualBrush overload, but the layer is built from a bitmap whose type
        ' is given as "jpg".
        Dim MyInkCan As InkCanImage = New InkCanImage(imgs, "jpg")
        MyInkCan.Name = "InkCanImage_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString

        myDrapCan0.Children.Add(MyInkCan)
        Dim tmpLeft = (ScrW - MyInkCan.WWidth) / 2
        Dim tmpTop = (ScrH - MyInkCan.HHeight) / 2

        Canvas.SetLeft(MyInkCan, tmpLeft)
        Canvas.SetTop(MyInkCan, tmpTop)

        DragCanvas.SetCanBeDragged(MyInkCan, True)

        MyInkCan.DefaultDrawingAttributes.Color = mInkColor
        MyInkCan.DefaultDrawingAttributes.Width = mInkW
        MyInkCan.DefaultDrawingAttributes.Height = mInkH


        AddHandler MyInkCan.PreviewMouseLeftButtonDown, AddressOf inkCan_PreviewMouseLeftButtonDown
        AddHandler MyInkCan.PreviewMouseMove, AddressOf inkCan_PreviewMouseMove
        AddHandler MyInkCan.PreviewMouseLeftButtonUp, AddressOf inkCan_PreviewMouseLeftButtonUp
        AddHandler MyInkCan.PreviewMouseRightButtonDown, AddressOf inkCan_PreviewMouseRightButtonDown


        AddHandler MyInkCan.SelectionChanged, AddressOf BackInkCan0_SelectionChanged

        AddHandler MyInkCan.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged


        MyInkCan.Tag = 1
        ActInkCan = MyInkCan

        Panel.SetZIndex(MyInkCan, 0)

        BringToFront(ActInkCan, 1)
        SetControlCursor(ActInkCan)
        Return MyInkCan
    End Function
    '添加xml中的新图片
    Public Sub AddInkImage(ByVal ArList As ArrayList)

        ' Restores an image layer from a loaded list. Element 0 must be a SerImage; if it is any
        ' other type, nothing is added. An empty list throws on this index.
        Dim ob = ArList(0)
        Dim mIk As InkCanImage
        Select Case ob.GetType.Name
            Case "SerImage"
                Dim sc As SerImage = ob
                ' Unlike the other overloads, the layer is placed at its saved lft and top instead
                ' of being centered.
                mIk = New InkCanImage(sc.img, sc.ImgType)

                mIk.Imgtype = sc.ImgType
                ' CP is set to the saved position shifted by half of the drag canvas's current
                ' size.
                CP.X = sc.lft + myDrapCan0.ActualWidth / 2
                CP.Y = sc.top + myDrapCan0.ActualHeight / 2
                ' Rotation and scaling of this layer pivot around its center.
                mIk.RenderTransformOrigin = New Point(0.5, 0.5)

                mIk.Name = "InkCanImage_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString
                Dim val As String
                ' Elements after the first hold the layer's content: a stroke string, or
                ' serialized rectangles and ellipses. Elements of any other type are skipped.
                For sc2 As Int32 = 1 To ArList.Count - 1
                    ob = ArList(sc2)
                    Select Case ob.GetType.Name
                        Case "String"
                            val = CStr(ob)
                            ' "NoStrokes" marks a layer saved without ink, so its stroke
                            ' collection is left as built.
                            If val <> "NoStrokes" Then
                                Dim st As New StrokeCollectionConverter
                                ' This replaces the whole Strokes collection. That is why the
                                ' StrokesChanged handler is attached only after the loop: attached
                                ' earlier, it would sit on the discarded collection.
                                mIk.Strokes = st.ConvertFromString(val)
                            End If

                        Case "SerRectange"
                            Dim sr As SerRectange = ob
                            Dim Ra = GetRectange(sr)
                            mIk.Children.Add(Ra)
                            ' Shapes are positioned inside the image layer using InkCanvas
                            ' coordinates, separate from the layer's own position on myDrapCan0.
                            InkCanvas.SetLeft(Ra, sr.Lft)
                            InkCanvas.SetTop(Ra, sr.top)
                        Case "SerEllipse"
                            Dim sr As SerEllipse = ob
                            Dim El = GetEllipse(sr)
                            mIk.Children.Add(El)
                            InkCanvas.SetLeft(El, sr.Lft)
                            InkCanvas.SetTop(El, sr.top)

                    End Select

                Next

                myDrapCan0.Children.Add(mIk)

                Canvas.SetLeft(mIk, sc.lft)
                Canvas.SetTop(mIk, sc.top)

                DragCanvas.SetCanBeDragged(mIk, True)

                mIk.DefaultDrawingAttributes.Color = mInkColor
                mIk.DefaultDrawingAttributes.Width = mInkW
                mIk.DefaultDrawingAttributes.Height = mInkH

                AddHandler mIk.PreviewMouseLeftButtonDown, AddressOf inkCan_PreviewMouseLeftButtonDown
                AddHandler mIk.PreviewMouseMove, AddressOf inkCan_PreviewMouseMove
                AddHandler mIk.PreviewMouseLeftButtonUp, AddressOf inkCan_PreviewMouseLeftButtonUp
                AddHandler mIk.PreviewMouseRightButtonDown, AddressOf inkCan_PreviewMouseRightButtonDown


                AddHandler mIk.SelectionChanged, AddressOf BackInkCan0_SelectionChanged

                AddHandler mIk.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged

                ' Tag, scale and rotation come from the saved record instead of the fixed Tag = 1
                ' the other overloads use. This overload does not change ActInkCan or the cursor.
                mIk.Tag = sc.scxM
                mIk.ScX = sc.scX
                mIk.ScY = sc.scY
                mIk.AngRot = sc.AngRot

                Panel.SetZIndex(mIk, 0)

                BringToFront(mIk, 1)

        End Select
    End Sub
    '添加SVG等文件图片
    Public Function AddInkImage(ByVal FName As String, Optional Img As System.Drawing.Image = Nothing) As InkCanImage

        ' Loads a layer from a file when FName is not empty, otherwise from the given
        ' System.Drawing image as "jpg".
        Dim mIk As InkCanImage
        If FName <> "" Then
            mIk = New InkCanImage(FName)
            ' The type is the lower-cased text after the last dot, so "Logo.SVG" gives "svg". A
            ' name with no dot gives LastIndexOf = -1, so the whole name is used.
            mIk.Imgtype = FName.Substring(FName.LastIndexOf(".") + 1).ToLower
        Else
            mIk = New InkCanImage(Img, "jpg")
        End If

        mIk.Name = "InkCanImage_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString
        ' This overload turns off touch manipulation on the layer and also hooks StrokeCollected,
        ' unlike the overloads above.
        mIk.IsManipulationEnabled = False

        myDrapCan0.Children.Add(mIk)
        Dim tmpLeft = (ScrW - mIk.WWidth) / 2
        Dim tmpTop = (ScrH - mIk.HHeight) / 2


        Canvas.SetLeft(mIk, tmpLeft)
        Canvas.SetTop(mIk, tmpTop)

        DragCanvas.SetCanBeDragged(mIk, True)

        mIk.DefaultDrawingAttributes.Color = mInkColor
        mIk.DefaultDrawingAttributes.IsHighlighter = MWin.IsHighlighter
        mIk.DefaultDrawingAttributes.Width = mInkW
        mIk.DefaultDrawingAttributes.Height = mInkH

        AddHandler mIk.PreviewMouseLeftButtonDown, AddressOf inkCan_PreviewMouseLeftButtonDown
        AddHandler mIk.PreviewMouseMove, AddressOf inkCan_PreviewMouseMove
        AddHandler mIk.PreviewMouseLeftButtonUp, AddressOf inkCan_PreviewMouseLeftButtonUp
        AddHandler mIk.PreviewMouseRightButtonDown, AddressOf inkCan_PreviewMouseRightButtonDown


        AddHandler mIk.SelectionChanged, AddressOf BackInkCan0_SelectionChanged
        AddHandler mIk.StrokeCollected, AddressOf BackInkCan0_StrokeCollected
        AddHandler mIk.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged

        mIk.Tag = 1
        mIk.FocusMe(True)
        ActInkCan = mIk

        Panel.SetZIndex(mIk, 0)

        BringToFront(ActInkCan, 1)
        SetControlCursor(ActInkCan)
        ' The switch to the Arrow tool is queued at SystemIdle, so it runs after the current input
        ' and layout work has finished.
        System.Windows.Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New System.Windows.Threading.DispatcherOperationCallback(AddressOf mMWin.SwClick), "Arrow")

        Me.mPreSelectedImage = mIk.Name
        ' The earlier pen mode is saved only when it is not already Arrow, so a second image added
        ' in a row does not overwrite the remembered pen with Arrow.
        If CuMode <> opMode.Arrow Then Me.PrePenMode = CuMode
        Me.CuMode = ModMain.opMode.Arrow

        Return mIk
    End Function

    ''' <summary>
    ''' Dispatches on the menu item's Tag, compared in lower case. An item without a Tag would throw
    ''' on ToString.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        Dim mi As MenuItem = CType(sender, MenuItem)
        Select Case mi.Tag.ToString.ToLower
            Case "showtoolbar"

                TogShowToolBar(False)
            Case "saveas"
                SavePicture()

        End Select

    End Sub

    Private Sub SavePicture()

        Dim savefile = New System.Windows.Forms.SaveFileDialog
        ' The default name joins the date and time parts without zero padding; for example, 9:05
        ' becomes _9_5.
        savefile.FileName = "Ps" & "_" & Now.Year.ToString & "_" & Now.Month.ToString & "_" & Now.Day.ToString & "_" & Now.Hour.ToString & "_" & Now.Minute.ToString

        savefile.DefaultExt = ".png"
        savefile.AddExtension = True
        savefile.Title = ModLang.RES("SaveCaption")
        savefile.OverwritePrompt = True
        savefile.ValidateNames = True

        savefile.CheckPathExists = True
        savefile.CreatePrompt = False
        ' Only the file extension picks the format. Any extension other than these four saves
        ' nothing.
        savefile.Filter = "*.png|*.png|*.jpg|*.jpg|*.bmp|*.bmp|*.isf|*.isf"
        savefile.ShowDialog()
        Dim tmpPhoto As String = savefile.FileName


        If tmpPhoto <> "" Then
            ' CShort rounds the canvas position and throws OverflowException outside -32768 to
            ' 32767.
            Dim x As Short = CShort(Canvas.GetLeft(ActInkCan))
            Dim y As Short = CShort(Canvas.GetTop(ActInkCan))
            Dim imgtype As String = tmpPhoto.Substring(tmpPhoto.LastIndexOf(".") + 1).ToLower

            Select Case imgtype
                Case "jpg"
                    ExportImage(ActInkCan, tmpPhoto, "jpg", x, y)

                Case "png"
                    ExportImage(ActInkCan, tmpPhoto, "png", x, y)
                Case "bmp"
                    ExportImage(ActInkCan, tmpPhoto, "bmp", x, y)
                Case "isf"
                    If ActInkCan IsNot Nothing Then
                        ' ISF keeps the strokes as ink data, not as pixels, and goes through
                        ' PublicCls instead of ExportImage.
                        PublicCls.SaveInkFile(ActInkCan, tmpPhoto)
                    End If

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Renders an InkCanvas to a bitmap file in the format named by imgtye. Any name other than
    ''' png, bmp or jpg falls back to PNG.
    ''' </summary>
    Private Sub ExportImage(ByVal Can As InkCanvas, ByVal fn As String, ByVal imgtye As String, ByVal x As Short, ByVal y As Short)

        ' The pixel size is the canvas's actual size converted to Short, with the same rounding
        ' and overflow rule as in SavePicture.
        Dim w As Short = CShort(Can.ActualWidth)
        Dim h As Short = CShort(Can.ActualHeight)
        Dim sz As New Windows.Size(Can.ActualWidth, Can.ActualHeight)

        ' Measuring and arranging the canvas at its own size with its origin at (0,0) makes
        ' RenderTargetBitmap draw it from the top-left of the bitmap instead of offset by its
        ' position.
        Can.Measure(sz)
        Can.Arrange(New Rect(sz))

        Dim bmpImg As RenderTargetBitmap
        bmpImg = New RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32)
        'me是你昨窗体名，主要用于呈现你制做
        bmpImg.Render(Can)
        Dim encoder As BitmapEncoder
        Select Case imgtye
            Case "png"
                encoder = New PngBitmapEncoder
            Case "bmp"
                encoder = New BmpBitmapEncoder
            Case "jpg"
                encoder = New JpegBitmapEncoder
            Case Else
                encoder = New PngBitmapEncoder
        End Select

        '创建一帧
        encoder.Frames.Add(BitmapFrame.Create(bmpImg))
        '保存
        ' The file is made only once the picture is ready, and closed whatever the encoder does.
        Using fs As New FileStream(fn, FileMode.Create)
            encoder.Save(fs)
        End Using

    End Sub
    '添加新视频
    Public Function AddInkVideo(ByVal FName As String) As InkCanVideo
        ' Builds a video layer bound to myDrapCan0 and places it like an image. Centering uses the
        ' video's natural size, which is read before the layer is added.
        Dim MyInkCan As InkCanVideo = New InkCanVideo(FName, myDrapCan0)

        MyInkCan.Name = "InkCanVideo_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString

        Dim tmpLeft = (ScrW - MyInkCan.NatW) / 2
        Dim tmpTop = (ScrH - MyInkCan.NatH) / 2
        myDrapCan0.Children.Add(MyInkCan)

        Canvas.SetLeft(MyInkCan, tmpLeft)
        Canvas.SetTop(MyInkCan, tmpTop)

        DragCanvas.SetCanBeDragged(MyInkCan, True)
        MyInkCan.DefaultDrawingAttributes.Color = mInkColor
        MyInkCan.DefaultDrawingAttributes.IsHighlighter = MWin.IsHighlighter
        MyInkCan.DefaultDrawingAttributes.Width = mInkW
        MyInkCan.DefaultDrawingAttributes.Height = mInkH
        AddHandler MyInkCan.PreviewMouseLeftButtonDown, AddressOf inkCan_PreviewMouseLeftButtonDown
        AddHandler MyInkCan.PreviewMouseMove, AddressOf inkCan_PreviewMouseMove
        ' Video layers get no right-button handler, unlike image layers.
        AddHandler MyInkCan.PreviewMouseLeftButtonUp, AddressOf inkCan_PreviewMouseLeftButtonUp

        AddHandler MyInkCan.SelectionChanged, AddressOf BackInkCan0_SelectionChanged
        AddHandler MyInkCan.StrokeCollected, AddressOf BackInkCan0_StrokeCollected
        AddHandler MyInkCan.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged
        MyInkCan.Tag = 1
        ActInkCan = MyInkCan

        Panel.SetZIndex(MyInkCan, 0)
        ' Video layers are brought forward with argument 4 instead of the 1 used for images.
        BringToFront(ActInkCan, 4)
        SetControlCursor(ActInkCan)
        Return MyInkCan
    End Function

    '添加新视频
    Public Function AddInkVideoPlayer(ByVal FName As String) As PlayerElment
        ' The player has a fixed 800 by 500 footprint for placement. It is centered on the screen,
        ' and the offset is clamped at 0 so it never starts off screen. For example, ScrW 1024
        ' gives left 112, and ScrW 700 gives -50, which becomes 0.
        Dim MyPlayer As PlayerElment = New PlayerElment(FName)

        MyPlayer.Name = "InkCanVideo_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString

        Dim tmpLeft = (ScrW - 800) / 2
        Dim tmpTop = (ScrH - 500) / 2
        If tmpLeft < 0 Then tmpLeft = 0
        If tmpTop < 0 Then tmpTop = 0

        ' An identity MatrixTransform gives later moves and scaling a matrix to change.
        MyPlayer.RenderTransform = New MatrixTransform()
        myDrapCan0.Children.Add(MyPlayer)

        DragCanvas.SetCanBeDragged(MyPlayer, True)
        Canvas.SetLeft(MyPlayer, tmpLeft)
        Canvas.SetTop(MyPlayer, tmpTop)

        ' Only the pen colour and width are passed to the player, not a height.
        MyPlayer.inkColor = mInkColor
        MyPlayer.inkW = mInkW


        AddHandler MyPlayer.PreviewMouseLeftButtonDown, AddressOf VPlayer_PreviewMouseLeftButtonDown
        ' The hover handlers sit on the resize grip and the maximize button, not on the whole
        ' player.
        AddHandler MyPlayer.ResizeGrip1.MouseEnter, AddressOf VPlayer_MouseEnter
        AddHandler MyPlayer.ResizeGrip1.MouseLeave, AddressOf VPlayer_MouseLeave
        AddHandler MyPlayer.bt_Max.MouseEnter, AddressOf VPlayer_MouseEnter
        AddHandler MyPlayer.bt_Max.MouseLeave, AddressOf VPlayer_MouseLeave

        ' Z-index 3000 keeps the player above image and video layers, which start at 0.
        Panel.SetZIndex(MyPlayer, 3000)
        BringToFront(MyPlayer, 4)
        ' Called with no layer, unlike the other add methods, which pass ActInkCan. The player
        ' does not become ActInkCan.
        SetControlCursor()
        Return MyPlayer
    End Function


End Class
