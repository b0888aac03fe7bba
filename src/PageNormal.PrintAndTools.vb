' Prints the page, clears ink, passes undo, redo and playback on, drives a magnifier and spotlight
' lens, and adds and pans measuring tools. Print and Printshow both call CaptureScreen before any
' page is produced: it renders the page to a PNG in a cache folder and loads it into img, and
' PrintDocument1_PrintPage draws that img. Lens moves run from OnMoveOverMainUI through
' MoveOverMainUi to setSpotLightVisual, which points magnifierEllipse's VisualBrush at
' CanScreenShot. SurveyTool_PreviewMouseMove shares op, op_pre, bolDrawing and CurTool with the
' rest of the class, and CP is only read here, as the centre for rotation.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Ink
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Printing
Imports System.Windows.Media.Imaging

Partial Public Class PageNormal
    Inherits Page

    ''' <summary>
    ''' Turns the radians from Math.Atan2 into degrees: Atan2 returning π/2 gives 90.
    ''' </summary>
    Private Const mRadiansToDegrees As Double = 180 / Math.PI

    ''' <summary>
    '''打印整个page页
    ''' </summary>
    Public Sub Print()
        ' Any exception from the dialogs, the capture or printing is shown in a message box
        ' instead of being passed up.
        Try
            Dim pd As System.Windows.Forms.PrintDialog
            Dim myPrintDoc As New PrintDocument
            Dim PPDlg As New System.Windows.Forms.PrintPreviewDialog
            Dim result As System.Windows.Forms.DialogResult
            AddHandler myPrintDoc.PrintPage, AddressOf PrintDocument1_PrintPage
            PPDlg.Document = myPrintDoc
            ' Landscape is set on the default page settings before the user picks a printer.
            myPrintDoc.DefaultPageSettings.Landscape = True
            PPDlg.PrintPreviewControl.Dock = Windows.Forms.DockStyle.Fill


            pd = New System.Windows.Forms.PrintDialog()
            ' Only an OK result captures and prints. The capture has to come before Print because
            ' the PrintPage handler draws whatever img holds at that moment.
            result = pd.ShowDialog()
            If result = System.Windows.Forms.DialogResult.OK Then
                myPrintDoc.PrinterSettings = pd.PrinterSettings
                CaptureScreen()
                myPrintDoc.Print()
            End If
            PPDlg.Dispose()
            pd.Dispose()
            myPrintDoc.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub Printshow()
        ' Same flow as Print, but the pages go to an on-screen preview rather than a printer.
        Try
            Dim objPrintPreview As System.Windows.Forms.PrintPreviewDialog
            Dim myPrintDoc As New PrintDocument
            objPrintPreview = New System.Windows.Forms.PrintPreviewDialog
            AddHandler myPrintDoc.PrintPage, AddressOf PrintDocument1_PrintPage
            objPrintPreview.Document = myPrintDoc
            myPrintDoc.DefaultPageSettings.Landscape = True
            ' The capture runs before ShowDialog because the preview raises PrintPage to build its
            ' pages, and that handler needs img to be set.
            CaptureScreen()
            ' A Zoom of 1 shows the preview page at its actual size. The window is maximized so
            ' the landscape page fits.
            objPrintPreview.PrintPreviewControl.Zoom = 1
            objPrintPreview.WindowState = System.Windows.Forms.FormWindowState.Maximized
            objPrintPreview.ShowDialog()
            objPrintPreview.Dispose()
            myPrintDoc.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub ClearPage()
        ' What gets removed depends on the kind of ink canvas. Any kind other than 1, 2 or 3
        ' leaves the page alone and leaves hasEdited untouched.
        Select Case GetInkCanKind(ActInkCan)
            Case 1
                ActInkCan.Children.RemoveRange(0, ActInkCan.Children.Count)
                ActInkCan.Strokes.Clear()
            Case 2
                ' The children are copied to a list first, because removing items from the live
                ' collection while enumerating it would throw. Only children whose runtime type
                ' name is InkStrokeLine or InkStrokeRect are removed; every other element stays.
                For Each locChild In ActInkCan.Children.Cast(Of UIElement)().ToList()
                    If locChild.GetType.Name = "InkStrokeLine" Or locChild.GetType.Name = "InkStrokeRect" Then
                        ActInkCan.Children.Remove(locChild)
                    End If
                Next
                ActInkCan.Strokes.Clear()

            Case 3
                ' Kind 3 keeps its first two children and removes the rest, so the collection must
                ' hold at least two; with fewer, the count becomes negative and RemoveRange
                ' throws.
                ActInkCan.Children.RemoveRange(2, ActInkCan.Children.Count - 2)

                ActInkCan.Strokes.Clear()
            Case Else
                Exit Sub
        End Select
        ' Reached only after one of the three kinds was cleared. Setting this flag marks the page
        ' as changed.
        hasEdited = True
    End Sub

    Public Sub Redo()
        NewCmdCls.Redo()
    End Sub
    Public Sub Undo()
        NewCmdCls.Undo()
    End Sub

    Public Sub playback()
        NewCmdCls.Playback()
    End Sub

    '只负责接受事件
    Private Sub OnMoveOverMainUI(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' The lens follows the pointer only in Magnifier or Spotlight mode, and only while the
        ' left button is held.
        Select Case CuMode
            Case opMode.Magnifier, opMode.Spotlight
                If e.LeftButton = MouseButtonState.Pressed Then
                    ' The position is taken relative to CanScreenShot, the same visual the lens
                    ' brush shows, so the lens centre and the area it shows share one coordinate
                    ' space.
                    Dim pos = e.MouseDevice.GetPosition(CanScreenShot)
                    MoveOverMainUi(pos)
                End If
        End Select
    End Sub

    Private Sub MoveOverMainUi(ByVal p As Point)
        ' The magnifier enlarges by the slider's value. The spotlight passes 1, so it shows the
        ' area under it at its normal size.
        If CuMode = opMode.Magnifier Then
            setSpotLightVisual(p, magnifierEllipse.Width, MWin.SldZoom.Value)
        Else
            setSpotLightVisual(p, magnifierEllipse.Width, 1)
        End If
        ' Centres the lens canvas on p. An ellipse 200 wide at p = (500, 300) puts the canvas at
        ' left 400, top 200.
        Canvas.SetLeft(magnifierCanvas, p.X - magnifierEllipse.Width / 2)
        Canvas.SetTop(magnifierCanvas, p.Y - magnifierEllipse.Height / 2)
    End Sub
    Public Sub OnMoveSpotLight(p As Point)
        ' Only records the point and raises a flag; nothing is moved here.
        PossageSpotLigth = True
        PossagePt = p
    End Sub

    Private Sub setSpotLightVisual(ByVal pos As Point, ByVal W As Double, ByVal zoomTimes As Double)
        '放大镜 放大倍数
        Dim mapRect As Rect
        ' The ellipse's Fill must already be a VisualBrush, or this conversion fails.
        Dim vb As VisualBrush = magnifierEllipse.Fill
        ' The area shown is W / zoomTimes across and is stretched over the W-wide ellipse. With W
        ' = 200 and zoom 2, a 100-wide square centred on pos is shown at twice its size.
        Dim TrueW = W / zoomTimes

        vb.Visual = CanScreenShot   ' 全局视角对象

        mapRect = New Rect(0, 0, TrueW, TrueW)

        Dim deltax = mapRect.Width / 2

        Dim deltay = mapRect.Height / 2

        ' Moves the square back by half its side so that pos sits at its centre: pos (500, 300)
        ' with a side of 100 gives a Viewbox at (450, 250).
        mapRect.X = pos.X - deltax

        mapRect.Y = pos.Y - deltay
        vb.Viewbox = mapRect
    End Sub

    Friend Sub ChangeSpotSize(ByVal NewW As Double, ByVal zoomTimes As Short)
        magnifierEllipse.Width = NewW
        magnifierEllipse.Height = NewW
        ' The current top-left corner, combined with the new width, gives a new centre. Placing
        ' the lens at that centre keeps the top-left corner fixed, so the lens grows or shrinks
        ' towards the right and down.
        Dim l As Double = Canvas.GetLeft(magnifierCanvas)
        Dim t As Double = Canvas.GetTop(magnifierCanvas)
        Dim pos As New Point(l + magnifierEllipse.Width / 2, t + magnifierEllipse.Width / 2)
        ' Rebuilding the Viewbox here keeps the magnified area in step with the new diameter. In
        ' Magnifier mode the slider value is used for the zoom.
        MoveOverMainUi(New Point(pos.X, pos.Y))

    End Sub

    Friend Sub ChangeSpotLight(ByVal lightVal As Double)
        ' Shifts a light value of 1–6 to 0–5. Multiplying by 51 then gives a mask alpha of 0–255;
        ' a value of 3 gives 102. Values outside 1–6 produce an alpha that does not fit in a Byte.
        lightVal = lightVal - 1
        CanMask.Background = New SolidColorBrush(Color.FromArgb(lightVal * 51, 0, 0, 0))
    End Sub

    Friend Sub TogSpotMask(ByVal bolMask As Boolean)
        If bolMask Then
            CanMask.Visibility = Visibility.Visible
        Else
            CanMask.Visibility = Visibility.Collapsed
        End If
    End Sub

#Region "尺子区域的具体操作"
    ''' <summary>
    ''' Each tool style creates its control on myDrapCan0, records it as CurTool and hooks the
    ''' shared mouse handlers. An unrecognised style adds nothing and leaves CurTool unchanged.
    ''' </summary>
    Public Sub AddSurveyTool(ByVal ToolStyle As String)
        '调用图形尺子工具
        Select Case ToolStyle
            Case "tri45"  '直角三角尺
                Dim oTool As New CtrlTriangle45
                myDrapCan0.Children.Add(oTool)
                oTool.RenderTransformOrigin = New Point(0.0, 0.0)
                ' myDrapCan0 may be panned to a negative offset. Placing the tool at the opposite
                ' of that offset puts it at the parent's origin: with the canvas at left -300, the
                ' tool sits at 300 inside it, which is 0 on screen.
                Canvas.SetLeft(oTool, -Canvas.GetLeft(myDrapCan0))
                Canvas.SetTop(oTool, -Canvas.GetTop(myDrapCan0))
                CurTool = oTool
                AddHandler oTool.PreviewMouseLeftButtonDown, AddressOf SurveyTool_PreviewMouseLeftButtonDown
                AddHandler oTool.PreviewMouseMove, AddressOf SurveyTool_PreviewMouseMove
                AddHandler oTool.PreviewMouseLeftButtonUp, AddressOf SurveyTool_PreviewMouseLeftButtonUp

            Case "tri30"
                Dim oTool As New CtrlTriangle30
                myDrapCan0.Children.Add(oTool)
                oTool.RenderTransformOrigin = New Point(0.0, 0.0)
                Canvas.SetLeft(oTool, -Canvas.GetLeft(myDrapCan0))
                Canvas.SetTop(oTool, -Canvas.GetTop(myDrapCan0))
                CurTool = oTool
                AddHandler oTool.PreviewMouseLeftButtonDown, AddressOf SurveyTool_PreviewMouseLeftButtonDown
                AddHandler oTool.PreviewMouseMove, AddressOf SurveyTool_PreviewMouseMove
                AddHandler oTool.PreviewMouseLeftButtonUp, AddressOf SurveyTool_PreviewMouseLeftButtonUp
            Case "angle"
                Dim oTool As New CtrlAngle
                myDrapCan0.Children.Add(oTool)
                oTool.RenderTransformOrigin = New Point(0.0, 0.0)
                Canvas.SetLeft(oTool, -Canvas.GetLeft(myDrapCan0))
                Canvas.SetTop(oTool, -Canvas.GetTop(myDrapCan0))
                CurTool = oTool
                AddHandler oTool.PreviewMouseLeftButtonDown, AddressOf SurveyTool_PreviewMouseLeftButtonDown
                AddHandler oTool.PreviewMouseMove, AddressOf SurveyTool_PreviewMouseMove
                AddHandler oTool.PreviewMouseLeftButtonUp, AddressOf SurveyTool_PreviewMouseLeftButtonUp
            Case "ruler"
                Dim oTool As New CtrlRuler
                myDrapCan0.Children.Add(oTool)
                ' Unlike the other tools, the ruler's transform origin is half its own size above
                ' and to the left of its top-left corner.
                oTool.RenderTransformOrigin = New Point(-0.5, -0.5)
                Canvas.SetLeft(oTool, -Canvas.GetLeft(myDrapCan0))
                Canvas.SetTop(oTool, -Canvas.GetTop(myDrapCan0))
                CurTool = oTool
                AddHandler oTool.PreviewMouseLeftButtonDown, AddressOf SurveyTool_PreviewMouseLeftButtonDown
                AddHandler oTool.PreviewMouseMove, AddressOf SurveyTool_PreviewMouseMove
                AddHandler oTool.PreviewMouseLeftButtonUp, AddressOf SurveyTool_PreviewMouseLeftButtonUp
            Case "levelruler"
                Dim oTool As New CtrlHorizonRuler
                myDrapCan0.Children.Add(oTool)
                oTool.RenderTransformOrigin = New Point(0.0, 0.0)
                Canvas.SetLeft(oTool, -Canvas.GetLeft(myDrapCan0))
                Canvas.SetTop(oTool, -Canvas.GetTop(myDrapCan0))
                CurTool = oTool
                AddHandler oTool.PreviewMouseLeftButtonDown, AddressOf SurveyTool_PreviewMouseLeftButtonDown
                AddHandler oTool.PreviewMouseMove, AddressOf SurveyTool_PreviewMouseMove
                AddHandler oTool.PreviewMouseLeftButtonUp, AddressOf SurveyTool_PreviewMouseLeftButtonUp
        End Select
        ' Tools can be dragged only in Arrow mode. This also runs after an unrecognised style, and
        ' then it applies to the tool added earlier.
        If CurTool IsNot Nothing Then Pscs.DragCanvas.SetCanBeDragged(CurTool, CuMode = opMode.Arrow)
    End Sub
    '工具区域的鼠标事件
    Private Sub SurveyTool_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        '设计到了拖动了和平移事件
        '看看到底是拉动了？还是平移感
        If e.LeftButton <> MouseButtonState.Pressed Then
            Exit Sub
        End If
        ' The position is measured relative to CurTool, whichever tool raised the event.
        Dim p As Point = Mouse.GetPosition(CurTool)
        If e.LeftButton = MouseButtonState.Pressed Then
            Dim opdif As Integer
            ' Moves smaller than 4 pixels on both axes since the last accepted point are ignored.
            ' From (10,10), a move to (12,13) gives 3 and is skipped; a move to (15,11) gives 5
            ' and is handled. A stored (0,0) counts as no previous point.
            If op_pre <> New Point(0, 0) Then
                opdif = Math.Max(Math.Abs(p.X - op_pre.X), Math.Abs(p.Y - op_pre.Y))
                If opdif < 4 Then Exit Sub
            End If
            op_pre = p
        End If

        Select Case CuMode
            Case opMode.Arrow
                If bolDrawing = True Then
                    p = Mouse.GetPosition(myDrapCan0)
                    If p = op Then Exit Sub
                End If

            Case opMode.Move

                #Region "页面整体平移"
                If e.LeftButton <> MouseButtonState.Pressed Then bolDrawing = False
                If bolDrawing = True Then

                    Dim delta As Double
                    Dim deltaY As Double
                    '不论怎么样都是要有一个位移的，
                    p = Mouse.GetPosition(myDrapCan0)
                    ' Pans the whole page canvas by the drag from op to p, with both points in
                    ' myDrapCan0 coordinates.
                    If p = op Then Exit Sub
                    If p.X > op.X Then '向右拖
                        ' delta is the canvas's current left offset. If the drag would push the
                        ' left edge past 0, the canvas is widened by the overshoot and pinned at
                        ' 0, and all content is shifted right by that overshoot. With left -50 and
                        ' a drag of +80, the overshoot is 30.
                        delta = Canvas.GetLeft(myDrapCan0)
                        If p.X - op.X + delta > 0 Then

                            myDrapCan0.Width = myDrapCan0.Width + p.X - op.X + delta
                            BackInkCan0.Width = myDrapCan0.Width
                            Canvas.SetLeft(myDrapCan0, 0)
                            Canvas.SetLeft(BackInkCan0, 0)

                            ' StylusPoint is a structure, so each point is changed as a copy,
                            ' collected into a new collection, and the collection is assigned back
                            ' to the stroke.
                            For Each myStroke In BackInkCan0.Strokes
                                Dim pts As New System.Windows.Input.StylusPointCollection
                                pts.Clear()
                                For Each mypt In myStroke.StylusPoints
                                    mypt.X = mypt.X + p.X - op.X + delta
                                    pts.Add(mypt)
                                Next
                                myStroke.StylusPoints = pts
                            Next
                            ' Plain ellipses and rectangles move by their InkCanvas position; every
                            ' other child except SpPoint is cast to BaseSp.
                            For Each tc In BackInkCan0.Children
                                Select Case tc.GetType.Name
                                    Case "SpPoint"

                                    Case "Ellipse", "Rectangle"
                                        InkCanvas.SetLeft(tc, InkCanvas.GetLeft(tc) + p.X - op.X + delta)
                                    Case Else
                                        ' The Int16 counter limits a shape to 32767 points.
                                        For i As Int16 = 0 To CType(tc, BaseSp).pts.Count - 1
                                            Dim ptMoved As Point
                                            ptMoved.X = CType(tc, BaseSp).pts(i).x + p.X - op.X + delta
                                            ptMoved.Y = CType(tc, BaseSp).pts(i).y
                                            ' Point is a structure too, so the moved copy has to
                                            ' be written back into the list.
                                            CType(tc, BaseSp).pts(i) = ptMoved
                                        Next
                                        CType(tc, BaseSp).ShowCtrlPoint(True)
                                        CType(tc, BaseSp).InvalidateVisual()
                                End Select
                            Next

                            ' Every child except InkCanvas-typed ones moves by the same overshoot.
                            ' The image and video branch does the same as the default branch.
                            For Each ele In myDrapCan0.Children
                                Select Case ele.GetType.Name
                                    Case "InkCanvas"
                                    Case "InkCanImage", "InkCanVideo"
                                        Canvas.SetLeft(ele, Canvas.GetLeft(ele) + p.X - op.X + delta)
                                    Case Else
                                        Canvas.SetLeft(ele, Canvas.GetLeft(ele) + p.X - op.X + delta)
                                End Select
                            Next
                            ' The canvas origin has moved, so op is restated in the new
                            ' coordinates. In the example, the origin moved 50 to the right, so op
                            ' becomes p.X - 50.
                            op.X = p.X + delta
                        Else
                            ' When there is no overshoot, the canvas just slides by the drag
                            ' amount.
                            Canvas.SetLeft(myDrapCan0, Canvas.GetLeft(myDrapCan0) + p.X - op.X)
                            Canvas.SetLeft(BackInkCan0, 0)

                        End If
                    Else
                        '这里考虑到整个桌面的一个宽度问题
                        delta = myDrapCan0.Width - System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width + Canvas.GetLeft(myDrapCan0)
                        '这里的delta必须不大于x的差值
                        If op.X - p.X - delta > 0 Then

                            ' Here delta is how far the canvas's right edge extends past the
                            ' primary screen's width. With width 2000, screen width 1920 and left
                            ' -50, delta is 30. A left drag of 50 widens the canvas by 20 to 2020
                            ' and moves it to -100, so its right edge stays at 1920. Content needs
                            ' no shift because the growth is on the right.
                            myDrapCan0.Width = myDrapCan0.Width + op.X - p.X - delta
                            BackInkCan0.Width = myDrapCan0.Width

                            Canvas.SetLeft(myDrapCan0, Canvas.GetLeft(myDrapCan0) - (op.X - p.X))
                            Canvas.SetLeft(BackInkCan0, 0)

                        Else
                            Canvas.SetLeft(myDrapCan0, Canvas.GetLeft(myDrapCan0) - (op.X - p.X))
                            Canvas.SetLeft(BackInkCan0, 0)
                        End If

                    End If
                    If p.Y > op.Y Then
                        ' Vertical counterpart of the right drag: the overshoot past top 0 grows
                        ' the height, and strokes, shapes and children move down by it.
                        deltaY = Canvas.GetTop(myDrapCan0)
                        If p.Y - op.Y + deltaY > 0 Then

                            myDrapCan0.Height = myDrapCan0.Height + p.Y - op.Y + deltaY
                            BackInkCan0.Height = myDrapCan0.Height
                            Canvas.SetTop(myDrapCan0, 0)
                            Canvas.SetTop(BackInkCan0, 0)

                            For Each myStroke In BackInkCan0.Strokes
                                Dim pts As New System.Windows.Input.StylusPointCollection
                                pts.Clear()
                                For Each mypt In myStroke.StylusPoints
                                    mypt.Y = mypt.Y + p.Y - op.Y + deltaY

                                    pts.Add(mypt)
                                Next
                                myStroke.StylusPoints = pts
                            Next
                            For Each ele In BackInkCan0.Children
                                Canvas.SetTop(ele, Canvas.GetTop(ele) + p.Y - op.Y + deltaY)
                            Next

                            For Each tc In BackInkCan0.Children
                                Select Case tc.GetType.Name
                                    Case "SpPoint"

                                    Case "Ellipse", "Rectangle"
                                        InkCanvas.SetTop(tc, InkCanvas.GetTop(tc) + p.Y - op.Y + deltaY)
                                    Case Else
                                        For i As Int16 = 0 To CType(tc, BaseSp).pts.Count - 1
                                            Dim ptMoved As Point
                                            ptMoved.X = CType(tc, BaseSp).pts(i).x
                                            ptMoved.Y = CType(tc, BaseSp).pts(i).y + p.Y - op.Y + deltaY
                                            CType(tc, BaseSp).pts(i) = ptMoved
                                        Next
                                        CType(tc, BaseSp).ShowCtrlPoint(True)
                                        CType(tc, BaseSp).InvalidateVisual()
                                End Select
                            Next
                            For Each ele In myDrapCan0.Children

                                Select Case ele.GetType.Name
                                    Case "InkCanvas"
                                    Case "InkCanImage", "InkCanVideo"
                                        Canvas.SetTop(ele, Canvas.GetTop(ele) + p.Y - op.Y + deltaY)
                                    Case Else
                                        Canvas.SetTop(ele, Canvas.GetTop(ele) + p.Y - op.Y + deltaY)
                                End Select
                            Next


                            ' op.Y is restated in the moved canvas's coordinates, as op.X is for
                            ' the horizontal pan.
                            op.Y = p.Y + deltaY
                        Else
                            Canvas.SetTop(myDrapCan0, Canvas.GetTop(myDrapCan0) + p.Y - op.Y)
                            Canvas.SetTop(BackInkCan0, 0)
                        End If
                    Else
                        ' Vertical counterpart of the left drag, measured against the primary
                        ' screen's height.
                        deltaY = myDrapCan0.Height - System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height + Canvas.GetTop(myDrapCan0)
                        '这里的delta必须不大于x的差值
                        If op.Y - p.Y - deltaY > 0 Then

                            myDrapCan0.Height = myDrapCan0.Height + op.Y - p.Y - deltaY
                            BackInkCan0.Height = myDrapCan0.Height

                            Canvas.SetTop(myDrapCan0, Canvas.GetTop(myDrapCan0) - (op.Y - p.Y))
                            Canvas.SetTop(BackInkCan0, 0)
                        Else
                            Canvas.SetTop(myDrapCan0, Canvas.GetTop(myDrapCan0) - (op.Y - p.Y))
                            Canvas.SetTop(BackInkCan0, 0)
                        End If
                    End If
                End If

                #End Region

            Case opMode.Rotate
                p = Mouse.GetPosition(myDrapCan0)
                ' 30 \ 4 is integer division, so both coordinates are offset by 7.
                p.X = p.X + 30 \ 4
                p.Y = p.Y + 30 \ 4
                If bolDrawing Then


                    ' The rotation step is the difference between the angles of op and p around
                    ' CP. With CP at (0,0), op at (10,0) gives 0° and p at (0,10) gives 90°, so
                    ' nAngRot is 90.
                    Dim angleOP1 As Double = Math.Atan2(op.Y - CP.Y, op.X - CP.X) * mRadiansToDegrees

                    Dim angleOP As Double = Math.Atan2(p.Y - CP.Y, p.X - CP.X) * mRadiansToDegrees

                    nAngRot = angleOP - angleOP1
                    CurTool.AngRot = nAngRot
                    ' Storing p as op makes the next move measure only the angle swept since this
                    ' one.
                    op = p

                End If
        End Select

    End Sub
#End Region

#Region "抓取屏幕"

    Private Sub CaptureScreen()

        Dim ScreenWidth As Integer = ScrW
        Dim ScreenHeight As Integer = ScrH

        ' The page is rendered at ScrW by ScrH pixels, at 96 DPI, in premultiplied BGRA.
        Dim bmpRender As New RenderTargetBitmap(ScreenWidth, ScreenHeight, 96, 96, PixelFormats.Pbgra32)

        bmpRender.Render(Me)

        Dim myBitmapEncoder As BitmapEncoder

        Dim filepath, guid_name As String
        ' A GUID name keeps each capture in its own file. The cache folder under the application
        ' directory must exist, or File.Create throws; Print and Printshow show that error in a
        ' message box.
        guid_name = Guid.NewGuid().ToString() + ".tmp"
        filepath = My.Application.Info.DirectoryPath + "\cache\" + guid_name
        myBitmapEncoder = New PngBitmapEncoder '创建方式
        myBitmapEncoder.Frames.Add(BitmapFrame.Create(bmpRender))
        Dim fs As FileStream = File.Create(filepath)
        myBitmapEncoder.Save(fs) '保存
        ' The stream is closed before the Bitmap opens the same file.
        fs.Close()

        ' A Bitmap loaded from a file keeps that file open for as long as the Bitmap lives, so the
        ' one of the last capture is let go first.
        If img IsNot Nothing Then img.Dispose()
        img = New System.Drawing.Bitmap(filepath)


    End Sub


    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Draws the captured image once from the page's top-left corner. HasMorePages is never
        ' set, so each job has one page.
        e.Graphics.DrawImage(img, 0, 0)
    End Sub


#End Region


End Class
