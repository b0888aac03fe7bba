' Tracks the mouse for a drawing page and updates whatever the current mode (CuMode) is building.
' While bolDrawing is set, the move handler resizes the text box, moves a point of the shape in
' SpCls, reshapes CuStroke or CuShape, or in Move mode drags the drawing canvas and grows it when
' the drag would expose empty space. The handlers wired to each BaseSp by AddspObject share
' bolMoving, op and CuSp to drag one shape by per-event deltas and to show its control points.
' Control-point edits, ink changes and selection moves are passed to NewCmdCls with their before
' and after state. op is the anchor point that most cases measure from or compare against.
Imports System.Windows.Media
Imports System.Windows.Ink
Imports System.Windows.Shapes
Imports System.Windows.Media.Effects
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Math
Imports Pscs
Partial Public Class PageNormal
    Inherits Page

    '-----------------------------------------

    Private Sub inkCan_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        '---監控滑鼠的移動---------------------------------------------

        Dim p As Point = Mouse.GetPosition(ActInkCan)

        ' The Line, Bezier, Rect and Ellipse cases use this ActInkCan position directly. The other
        ' cases re-read the pointer relative to BackInkCan0 or myDrapCan0.
        Select Case CuMode
            Case opMode.Text
                Try
                    '* 輸入文字模式：滑鼠移動**************************************************************
                    If bolDrawing = True Then
                        ' The box size runs from op to the pointer, raised 3 pixels. For example,
                        ' op (100,50) and a pointer at (180,93) give p (180,90), so the width is
                        ' 80 and the height 40. Dragging above or left of op gives negative
                        ' values, which are passed on unchanged.
                        p = e.GetPosition(BackInkCan0)
                        p.X += 0
                        p.Y -= 3
                        CuTextBox.Wwidth = p.X - op.X
                        CuTextBox.Hhight = p.Y - op.Y
                    End If
                Catch ex As Exception
                    ' Errors are shown in a message box instead of leaving the handler.
                    MessageBox.Show(ex.Message, "TextMove")
                End Try
            Case opMode.ShpLine
                '* 畫線模式：滑鼠移動**************************************************************
                If bolDrawing Then
                    ' Every Shp mode offsets the pointer by (11,3) before moving a point of the
                    ' shape under construction. Here point 1 follows the pointer.
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    SpCls.SetPoint(1, p)

                End If
            Case opMode.ShpEllipse
                '* 畫橢圓形模式：滑鼠移動**************************************************************
                If bolDrawing Then
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    SpCls.SetPoint(1, p)

                End If
            Case opMode.ShpCircle, opMode.ShpCircle2
                '* 畫圓形模式：滑鼠移動**************************************************************
                If bolDrawing Then
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    SpCls.SetPoint(1, p)

                End If
            Case opMode.ShpCircle3, opMode.ShpTriangle
                '* 畫三角形模式：滑鼠移動**************************************************************
                If bolDrawing Then
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    ' These modes move the last point (PtCount - 1), so vertices already placed
                    ' stay where they are.
                    SpCls.SetPoint(SpCls.PtCount - 1, p)

                End If
            Case opMode.ShpRectangle, opMode.ShpRegPolygon, opMode.ShpSquare
                '* 畫三方形模式：滑鼠移動**************************************************************
                If bolDrawing Then
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    ' This is the only shape case that checks SpCls for Nothing before using it.
                    If SpCls Is Nothing = False Then SpCls.SetPoint(1, p)
                End If
            Case opMode.ShpCoordinate
                '* 畫座標模式：滑鼠移動**************************************************************
                If bolDrawing Then
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    SpCls.SetPoint(1, p)

                End If
            Case opMode.ShpParallelogram
                If bolDrawing Then
                    p = e.GetPosition(BackInkCan0)
                    p.X += 11
                    p.Y += 3
                    ' As in the triangle case, only the last point follows the pointer.
                    SpCls.SetPoint(SpCls.PtCount - 1, p)

                End If
            Case opMode.Arrow

                If bolDrawing = True Then
                    ' The position is read relative to myDrapCan0, and an unmoved pointer ends the
                    ' handler. Beyond that, this mode does nothing on a move.
                    p = System.Windows.Input.Mouse.GetPosition(myDrapCan0)
                    If p = op Then Exit Sub
                End If
            Case opMode.Move
                '* 移動模式：滑鼠移動**************************************************************
                If e.LeftButton <> Input.MouseButtonState.Pressed Then bolDrawing = False

                ' Because the preceding check clears bolDrawing when the left button is up, a drag
                ' whose button-up was missed stops here.
                If bolDrawing Then
                    p = System.Windows.Input.Mouse.GetPosition(myDrapCan0)

                    ' With no movement there is no delta to apply.
                    If p = op Then
                        Exit Select
                    End If
                    ' This branch handles a rightward drag. CurCanLeft is the canvas's current
                    ' Left. When the drag would push the left edge past 0, the canvas is instead
                    ' widened by the excess and pinned at 0, and all content is shifted right by
                    ' that excess.
                    If p.X > op.X Then
                        Dim CurCanLeft As Double = Canvas.GetLeft(myDrapCan0)
                        ' Example: Left -30 and a drag of 50 give an excess of 20. The width grows
                        ' by 20, the canvas moves 30 to reach 0, and the content shifts 20, so the
                        ' content moves 50 in total, the same as the pointer.
                        If p.X - op.X + CurCanLeft > 0 Then
                            myDrapCan0.Width = myDrapCan0.Width + p.X - op.X + CurCanLeft
                            BackInkCan0.Width = myDrapCan0.Width
                            Canvas.SetLeft(myDrapCan0, 0)
                            Canvas.SetLeft(BackInkCan0, 0)
                            ' BeginOP.X is 0 whenever the canvas is pinned at the left edge.
                            BeginOP.X = 0
                            Dim s As Stroke
                            Dim sc As StylusPointCollection
                            ' StylusPoint is a structure, so each loop variable is a copy. The
                            ' shifted copies are gathered into a new collection that replaces the
                            ' stroke's points.
                            For Each s In BackInkCan0.Strokes
                                sc = New StylusPointCollection
                                sc.Clear()

                                For Each sp As StylusPoint In s.StylusPoints
                                    sp.X = sp.X + p.X - op.X + CurCanLeft
                                    sc.Add(sp)
                                Next
                                s.StylusPoints = sc
                            Next
                            Dim obCh As Object
                            ' Plain ellipses and rectangles move by their InkCanvas position; every
                            ' other child of BackInkCan0 except SpPoint is cast to BaseSp.
                            For Each obCh In BackInkCan0.Children
                                ' SpPoint children are skipped. Plain ellipses and rectangles are
                                ' shifted through their InkCanvas Left.
                                Select Case obCh.GetType.Name
                                    Case "SpPoint"
                                    Case "Ellipse", "Rectangle"
                                        InkCanvas.SetLeft(obCh, InkCanvas.GetLeft(obCh) + p.X - op.X + CurCanLeft)
                                    Case Else

                                        ' Only X changes. InvalidateVisual makes the shape redraw
                                        ' from its updated pts.
                                        For i As Short = 0 To CType(obCh, BaseSp).pts.Count - 1
                                            Dim ptMoved As New Point(CType(obCh, BaseSp).pts.Item(i).x + p.X - op.X + CurCanLeft, CType(obCh, BaseSp).pts.Item(i).y)
                                            CType(obCh, BaseSp).pts.Item(i) = ptMoved
                                        Next
                                        CType(obCh, BaseSp).InvalidateVisual()
                                End Select
                            Next
                            '2014.12.25影片座標改變
                            Dim obch1 As Object
                            Dim sTypeName As String
                            ' The InkCanvas child is skipped because BackInkCan0 is pinned
                            ' separately. Every other child, image and video included, is shifted
                            ' by the same excess.
                            For Each obch1 In myDrapCan0.Children
                                sTypeName = obch1.GetType.Name
                                Select Case sTypeName
                                    Case "InkCanvas"
                                    Case "InkCanImage"
                                        Canvas.SetLeft(obch1, Canvas.GetLeft(obch1) + p.X - op.X + CurCanLeft)

                                    Case "InkCanVideo"
                                        Canvas.SetLeft(obch1, Canvas.GetLeft(obch1) + p.X - op.X + CurCanLeft)

                                    Case Else
                                        Canvas.SetLeft(obch1, Canvas.GetLeft(obch1) + p.X - op.X + CurCanLeft)

                                End Select
                            Next
                            ' The canvas itself just moved right by -CurCanLeft, so the pointer's
                            ' position relative to it drops by that amount. Storing p.X +
                            ' CurCanLeft keeps op in step; for example, p.X 400 with Left -30
                            ' gives 370.
                            op.X = p.X + CurCanLeft
                        Else
                            ' With no excess, the canvas only slides by the drag delta. Its
                            ' content and size are unchanged.
                            Canvas.SetLeft(myDrapCan0, Canvas.GetLeft(myDrapCan0) + p.X - op.X)
                            Canvas.SetLeft(BackInkCan0, 0)
                            BeginOP.X = Abs(Canvas.GetLeft(myDrapCan0) + p.X - op.X)
                        End If
                    Else
                        '拉往右方
                        Dim hiddenRight As Double = myDrapCan0.Width - System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width + Canvas.GetLeft(myDrapCan0)
                        ' hiddenRight is how far the canvas's right edge reaches past the primary screen.
                        ' Example: width 2000, screen 1920, left -50 gives 30 pixels hidden on the
                        ' right. A leftward drag of 50 exceeds that by 20, so the width grows by
                        ' 20 before the canvas slides.
                        If op.X - p.X - hiddenRight > 0 Then
                            ' The width grows only by the part of the drag beyond the hidden right
                            ' margin. The canvas then still slides left by the full delta.
                            myDrapCan0.Width = myDrapCan0.Width + op.X - p.X - hiddenRight
                            BackInkCan0.Width = myDrapCan0.Width
                            Canvas.SetLeft(myDrapCan0, Canvas.GetLeft(myDrapCan0) - (op.X - p.X))
                            Canvas.SetLeft(BackInkCan0, 0)
                            BeginOP.X = Abs(Canvas.GetLeft(myDrapCan0) - (op.X - p.X))
                        Else
                            ' The hidden margin covers the whole drag, so the canvas only slides.
                            Canvas.SetLeft(myDrapCan0, Canvas.GetLeft(myDrapCan0) - (op.X - p.X))
                            Canvas.SetLeft(BackInkCan0, 0)
                            BeginOP.X = Abs(Canvas.GetLeft(myDrapCan0) - (op.X - p.X))
                        End If
                    End If
                    '------↑上下

                    If p.Y > op.Y Then
                        ' The vertical pass mirrors the horizontal one, using Top, Height and
                        ' CurCanTop in place of Left, Width and CurCanLeft.
                        Dim CurCanTop As Double = Canvas.GetTop(myDrapCan0)
                        If p.Y - op.Y + CurCanTop > 0 Then
                            myDrapCan0.Height = myDrapCan0.Height + p.Y - op.Y + CurCanTop
                            BackInkCan0.Height = myDrapCan0.Height
                            Canvas.SetTop(myDrapCan0, 0)
                            Canvas.SetTop(BackInkCan0, 0)
                            BeginOP.Y = 0
                            Dim s As Stroke
                            Dim sc As StylusPointCollection
                            For Each s In BackInkCan0.Strokes
                                sc = New StylusPointCollection
                                sc.Clear()

                                For Each sp As StylusPoint In s.StylusPoints
                                    sp.Y = sp.Y + p.Y - op.Y + CurCanTop
                                    sc.Add(sp)
                                Next
                                s.StylusPoints = sc
                            Next
                            ' This loop shifts the Canvas Top of every child before the
                            ' type-specific pass below also runs.
                            For Each obChild As Object In BackInkCan0.Children
                                Canvas.SetTop(obChild, Canvas.GetTop(obChild) + p.Y - op.Y + CurCanTop)
                            Next
                            Dim obCh As Object
                            For Each obCh In BackInkCan0.Children
                                Select Case obCh.GetType.Name
                                    Case "SpPoint"
                                    Case "Ellipse", "Rectangle"
                                        InkCanvas.SetTop(obCh, InkCanvas.GetTop(obCh) + p.Y - op.Y + CurCanTop)
                                    Case Else

                                        For i As Short = 0 To CType(obCh, BaseSp).pts.Count - 1
                                            Dim ptMoved As New Point(CType(obCh, BaseSp).pts.Item(i).x, CType(obCh, BaseSp).pts.Item(i).y + p.Y - op.Y + CurCanTop)
                                            CType(obCh, BaseSp).pts.Item(i) = ptMoved
                                        Next
                                        CType(obCh, BaseSp).InvalidateVisual()
                                End Select
                            Next
                            '2014.12.25影片座標改變
                            Dim obch1 As Object
                            Dim sTypeName As String
                            For Each obch1 In myDrapCan0.Children
                                sTypeName = obch1.GetType.Name
                                Select Case sTypeName
                                    Case "InkCanvas"
                                    Case "InkCanImage"
                                        Canvas.SetTop(obch1, Canvas.GetTop(obch1) + p.Y - op.Y + CurCanTop)
                                    Case "InkCanVideo"
                                        Canvas.SetTop(obch1, Canvas.GetTop(obch1) + p.Y - op.Y + CurCanTop)

                                    Case Else
                                        Canvas.SetTop(obch1, Canvas.GetTop(obch1) + p.Y - op.Y + CurCanTop)

                                End Select
                            Next
                            ' The reason matches op.X: the canvas moved down by -CurCanTop, so
                            ' pointer readings relative to it drop by that amount.
                            op.Y = p.Y + CurCanTop
                        Else
                            ' With no excess, the canvas only slides vertically.
                            Canvas.SetTop(myDrapCan0, Canvas.GetTop(myDrapCan0) + p.Y - op.Y)
                            Canvas.SetTop(BackInkCan0, 0)
                            BeginOP.Y = Abs(Canvas.GetTop(myDrapCan0) + p.Y - op.Y)
                        End If
                    Else
                        '拉往下方
                        Dim hiddenBottom As Double = myDrapCan0.Height - System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height + Canvas.GetTop(myDrapCan0)
                        ' hiddenBottom is how far the bottom edge reaches past the primary screen; a drag
                        ' up beyond it enlarges the height by the difference.
                        If op.Y - p.Y - hiddenBottom > 0 Then
                            ' Example: height 1200, screen 1080 and Top -100 leave 20 hidden
                            ' below. An upward drag of 50 grows the height by 30, and the canvas
                            ' then slides up 50.
                            myDrapCan0.Height = myDrapCan0.Height + op.Y - p.Y - hiddenBottom
                            BackInkCan0.Height = myDrapCan0.Height
                            Canvas.SetTop(myDrapCan0, Canvas.GetTop(myDrapCan0) - (op.Y - p.Y))
                            Canvas.SetTop(BackInkCan0, 0)
                            BeginOP.Y = Abs(Canvas.GetTop(myDrapCan0) - (op.Y - p.Y))
                        Else
                            Canvas.SetTop(myDrapCan0, Canvas.GetTop(myDrapCan0) - (op.Y - p.Y))
                            Canvas.SetTop(BackInkCan0, 0)
                            BeginOP.Y = Abs(Canvas.GetTop(myDrapCan0) - (op.Y - p.Y))
                        End If
                        '-----------
                    End If

                End If
            ' Line mode offsets the pointer by (7,7). An unchanged point ends the handler. Only a
            ' CuStroke of type InkStrokeLine is redrawn from op to the pointer.
            Case opMode.Line
                '* 畫線模式：滑鼠移動**************************************************************
                p.X += 7
                p.Y += 7
                If p = op Then
                    Exit Sub
                End If
                If bolDrawing Then
                    If CuStroke.GetType.Name = "InkStrokeLine" Then
                        CType(CuStroke, InkStrokeLine).Update(op, p)
                    End If
                End If
            ' Bezier mode offsets the pointer by (7,6). Only the last stylus point follows the
            ' pointer, so earlier points stay as placed.
            Case opMode.Bezier
                '* 畫曲線模式：滑鼠移動**************************************************************
                p.X += 7
                p.Y += 6
                If p = op Then
                    Exit Sub
                End If

                If CuStroke Is Nothing Then Exit Sub

                If bolDrawing Then
                    Dim mysc As StylusPointCollection = CuStroke.StylusPoints

                    ' The last index is Count - 1, held as a Short.
                    Dim xLastPoint As Short = mysc.Count - 1
                    mysc(xLastPoint) = New StylusPoint(p.X, p.Y)

                    ' Assigning the collection back to StylusPoints applies the change to the
                    ' stroke.
                    CuStroke.StylusPoints = mysc
                End If
            ' Rect mode keeps stylus point 0 as the fixed corner and makes the pointer the
            ' opposite corner. Any exception, including a failed cast when CuStroke is not an
            ' InkStrokeRect, is caught and ignored.
            Case opMode.Rect
                '* 畫矩形模式：滑鼠移動**************************************************************
                p.X += 7
                p.Y += 7
                If p = op Then
                    Exit Sub
                End If

                If CuStroke Is Nothing Then Exit Sub

                If bolDrawing Then
                    Dim mysc As StylusPointCollection = CuStroke.StylusPoints
                    Dim sp0 As StylusPoint = mysc(0)
                    Dim sp1 As StylusPoint = New StylusPoint(p.X, p.Y)
                    Try
                        CType(CuStroke, InkStrokeRect).Update(sp0, sp1)
                    Catch ex As Exception

                    End Try
                End If
            ' The ellipse spans from op to the pointer. When the pointer is left of or above op,
            ' Left or Top moves to the pointer so the size stays positive. Example: op (100,100)
            ' and p (60,130) give Left 60, width 40 and height 30.
            Case opMode.Ellipse
                '* 畫橢圓形模式：滑鼠移動**************************************************************
                p.X += 7
                p.Y += 7
                If p = op Then
                    Exit Sub
                End If

                If CuShape Is Nothing Then Exit Sub

                If bolDrawing Then
                    If p.X < op.X Then InkCanvas.SetLeft(CuShape, p.X)
                    If p.Y < op.Y Then InkCanvas.SetTop(CuShape, p.Y)
                    CuShape.Width = Abs(p.X - op.X)
                    CuShape.Height = Abs(p.Y - op.Y)
                End If
            ' While the left button is held, the pointer position on ActInkCan is hit-tested.
            ' FilterCallback acts on the first element that matches its type test.
            Case opMode.EraseStroke
                If e.LeftButton = Input.MouseButtonState.Pressed Then
                    VisualTreeHelper.HitTest(ActInkCan,
                        AddressOf FilterCallback,
                        AddressOf ResultCallback,
                        New PointHitTestParameters(Mouse.GetPosition(ActInkCan)))

                End If

            ' These modes act only while drawing, and only when the active canvas is an
            ' InkCanImage or InkCanVideo. The work is done by ObjectDoManipulation.
            Case opMode.Zoom, opMode.Rotation, opMode.Rotate
                If bolDrawing Then
                    Select Case ActInkCan.GetType.Name
                        Case "InkCanImage", "InkCanVideo"
                            ObjectDoManipulation()
                    End Select
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' A right-click on an InkCanImage clears the check mark on the first context-menu item. The
    ''' Items entry is an Object, so ischecked is set through late binding.
    ''' </summary>
    Private Sub inkCan_PreviewMouseRightButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

        If sender.GetType.Name = "InkCanImage" Then
            Dim curInkCanImage As InkCanImage = sender
            curInkCanImage.ContextMenu.Items(0).ischecked = False

        End If

    End Sub


    ''' <summary>
    ''' A shape starts dragging only in BlackPointer, Rotate or Arrow mode. Capturing the mouse
    ''' keeps move and up events coming when the pointer leaves the shape. op is stored in
    ''' BackInkCan0 coordinates to match Shp_PreviewMouseMove. All control points are hidden before
    ''' this shape's are shown.
    ''' </summary>
    Sub Shp_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If CuMode = opMode.BlackPointer Or CuMode = opMode.Rotate Or CuMode = opMode.Arrow Then
            bolMoving = True
            Dim thisShp As BaseSp = sender
            CuSp = thisShp
            thisShp.CaptureMouse()
            op = e.GetPosition(BackInkCan0)
            Shp_HideCtr()
            CuSp.ShowCtrlPoint(True)
        End If
    End Sub


    ''' <summary>
    ''' Each event moves the shape by the delta since the previous event, then advances op. Example:
    ''' op (10,10) and p (15,8) give Move(5,-2).
    ''' </summary>
    Sub Shp_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim thisShp As BaseSp = sender
        If bolMoving Then
            Dim p As Point = e.GetPosition(BackInkCan0)
            Dim myoffsetX As Double = p.X - op.X
            Dim myoffsetY As Double = p.Y - op.Y
            thisShp.Move(myoffsetX, myoffsetY)
            op = p
        End If
    End Sub

    ''' <summary>
    ''' Releasing capture ends the drag, and the dropped shape becomes CuSp with its control points
    ''' shown.
    ''' </summary>
    Sub Shp_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If bolMoving Then
            bolMoving = False
            Dim thisShp As BaseSp = sender
            thisShp.ReleaseMouseCapture()
            CuSp = thisShp
            '選中物件顯示控制點
            If Not (CuSp Is Nothing) Then
                CuSp.ShowCtrlPoint(True)
            End If
        End If
    End Sub

    Sub Shp_PreviewMouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

    End Sub
    ''' <summary>
    ''' The clone keeps the starting points even if the shape later changes its own list.
    ''' </summary>
    Sub Shp_CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
        oPts = pts.Clone
    End Sub
    Sub Shp_CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)
        ' A change is recorded only when a Begin snapshot exists and the point count is unchanged.
        ' NewCmdCls receives the old points and a clone of the new ones.
        If oPts Is Nothing Then Exit Sub
        If oPts.Count <> pts.Count Then Exit Sub
        NewCmdCls.RecShpAdj(Sender, oPts, pts.Clone)
    End Sub
    ''' <summary>
    ''' Type names are compared in lower case. SpPoint is skipped, and any other child whose type
    ''' name starts with "sp" is cast to BaseSp and has its control points hidden.
    ''' </summary>
    Private Sub Shp_HideCtr()
        For i As Integer = 0 To BackInkCan0.Children.Count - 1
            Dim mychild As Object = BackInkCan0.Children(i)
            Dim s0 As String = mychild.GetType.Name.ToLower
            Select Case s0
                Case "sppoint"
                Case Else
                    Select Case s0.Substring(0, 2)
                        Case "sp"
                            CType(mychild, BaseSp).ShowCtrlPoint(False)

                    End Select
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Shapes are added with AddtoParent(False) and given the drag handlers above. The two
    ''' control-change events are bound by reflection, with each delegate built from the method name
    ''' "Shp_" plus the event name. Every shape type passed in must therefore declare both events,
    ''' and Shp_CtrlChangeBegin and Shp_CtrlChangeEnd must keep those names and a signature matching
    ''' the events.
    ''' </summary>
    Sub AddspObject(ByVal Shp As BaseSp)
        Shp.AddtoParent(False)
        AddHandler Shp.PreviewMouseLeftButtonDown, AddressOf Shp_PreviewMouseLeftButtonDown
        AddHandler Shp.PreviewMouseMove, AddressOf Shp_PreviewMouseMove
        AddHandler Shp.PreviewMouseLeftButtonUp, AddressOf Shp_PreviewMouseLeftButtonUp
        ' Each shape class declares its own CtrlChangeBegin/End, so they are joined through its type.
        For Each sEv As String In {"CtrlChangeBegin", "CtrlChangeEnd"}
            Dim ev As System.Reflection.EventInfo = Shp.GetType.GetEvent(sEv)
            ev.AddEventHandler(Shp, [Delegate].CreateDelegate(ev.EventHandlerType, Me, "Shp_" & sEv))
        Next
    End Sub

    Private Sub TogShowToolBar(Optional ByVal bolShow As Boolean = False)

    End Sub

    ''' <summary>
    ''' The strokes currently selected are selected again, with Nothing as the element list.
    ''' </summary>
    Private Sub BackInkCan0_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strokeCo As StrokeCollection = BackInkCan0.GetSelectedStrokes
        BackInkCan0.Select(strokeCo, Nothing)

    End Sub


    ''' <summary>
    ''' The added and removed strokes are copied into new collections. They are recorded together
    ''' with the active canvas, its editing mode and intEraseCount.
    ''' </summary>
    Private Sub Strokes_StrokesChanged(ByVal sender As Object, ByVal e As StrokeCollectionChangedEventArgs)
        Dim AddItem As New StrokeCollection(e.Added)
        Dim DelItem As New StrokeCollection(e.Removed)
        NewCmdCls.RecInk(ActInkCan, AddItem, DelItem, ActInkCan.EditingMode, intEraseCount)

    End Sub
    ''' <summary>
    ''' A selection move or resize is recorded with the selected strokes and the old and new
    ''' bounding rectangles.
    ''' </summary>
    Public Sub MyInkCanvas_SelectionMovingOrResizing(ByVal sender As Object, ByVal e As InkCanvasSelectionEditingEventArgs)
        Dim newr As Rect = e.NewRectangle
        Dim oldr As Rect = e.OldRectangle
        Dim curCan As InkCanvas = ActInkCan
        NewCmdCls.RecInkMR(curCan, curCan.GetSelectedStrokes, oldr, newr)

    End Sub

    ''' <summary>
    ''' The test passes when the target's runtime type is Ellipse or a type that Ellipse derives
    ''' from. On a match, the target is kept in mHitShape and is removed from ActInkCan in erase
    ''' mode or filled with mInkColorF in fill mode, and the hit-test walk stops. Otherwise the walk
    ''' continues.
    ''' </summary>
    Public Function FilterCallback(ByVal target As DependencyObject) As HitTestFilterBehavior
        If target.GetType.IsAssignableFrom(GetType(Shapes.Ellipse)) Then
            mHitShape = target
            If CuMode() = opMode.EraseStroke Then

                ActInkCan.Children.Remove(mHitShape)

            ElseIf CuMode() = opMode.Fill Then

                mHitShape.Fill = New SolidColorBrush(mInkColorF)

            Else

            End If
            Return HitTestFilterBehavior.Stop
        Else
            Return HitTestFilterBehavior.Continue

        End If
    End Function
End Class
