' Routes custom window messages from other processes or helper windows into actions on the main
' whiteboard window, and sizes and places that window on screen. MessageHookHandler reads the
' message number and its wParam and lParam to draw multi-pen strokes, erase ink, move the
' spotlight, and press toolbar buttons. Most button commands first show the window and its frame,
' run the same toolbar handler a mouse click would, restore the window if it is minimized, and
' activate it. The mouse and touch handlers raise the floating toolbar again while annotating. The
' Show*Screen methods place the window over the full, left or right part of the screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media

Imports Paintshow.ModMain
Imports Pscs

Partial Public Class WinMain
    Inherits System.Windows.Window

    ''MessageHook
    Public Function MessageHookHandler(ByVal hwnd As IntPtr, ByVal msg As Int32, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr, ByRef handled As Boolean) As IntPtr
        ' Returns IntPtr.Zero on every path. Pen and eraser messages only take effect while the
        ' current page is in multipen mode. handled is set only for the colour and button
        ' messages, so the window's own handling still sees the other messages.
        Try
            ' The pen and eraser blocks are separate If statements, not part of the Select below.
            ' After a pen or eraser message is drawn, control still reaches the Select on msg.
            If CuPage.CuMode = opMode.multipen And msg >= MyWM_PEN_BASE And msg <= MYWM_PEN_TOP Then
                '1027多笔 左笔在Down   1030 多笔 右笔在Down 1033 3笔在Down 1036 4笔在Down 1039 5笔在Down
                '1028多笔 左笔在Move   1031 多笔 右笔在Move 1034 3笔在Move 1037 4笔在Move 1040 5笔在Move
                '1029多笔 左笔在Up     1032 多笔 右笔在Up   1035 3笔在Up   1038 4笔在Up   1041 5笔在Up
                Dim x As Short = msg - MyWM_PEN_BASE '0-17   0-1多笔 左笔在Down 右笔在Down,2-3 3笔在Down
                ' Codes come in threes per pen x \ 3: down and move add a point, up lifts the pen.
                ' For example, 1031 gives x = 4, which is pen 1 moving, and 1032 gives x = 5,
                ' which lifts pen 1. Offsets 0 to 17 give pens 0 to 5, so mPenDownState and
                ' mPenStrokes need at least six entries.
                Dim i As Short = x \ 3
                Select Case x Mod 3
                    Case 0, 1
                        ' The first point after a lift starts a new stroke. Later points extend it
                        ' until the up code for the same pen arrives. A lift with no earlier
                        ' point only clears the flag.
                        If Not mPenDownState(i) Then
                            ' wParam and lParam carry the point. The left and top of myDrapCan0
                            ' are taken off to turn it into canvas coordinates. For example, a
                            ' point of (500, 300) with the canvas at (100, 50) becomes (400, 250).
                            Dim sc As New StylusPointCollection
                            sc.Clear()
                            Dim xL As Double = wParam.ToInt32 - CInt(Canvas.GetLeft(CuPage.myDrapCan0))
                            Dim yT As Double = lParam.ToInt32 - CInt(Canvas.GetTop(CuPage.myDrapCan0))
                            sc.Add(New StylusPoint(xL, yT))
                            ' The width, height and colour are copied when the stroke starts. A
                            ' later change to InkW or inkColor affects the next stroke, not one
                            ' already being drawn.
                            mPenStrokes(i) = New Stroke(sc)
                            mPenStrokes(i).DrawingAttributes.Width = InkW
                            mPenStrokes(i).DrawingAttributes.Height = InkW
                            mPenStrokes(i).DrawingAttributes.Color = inkColor
                            ' The stroke is added to BackInkCan0 at once, so it shows while points
                            ' are still being appended.
                            CuPage.BackInkCan0.Strokes.Add(mPenStrokes(i))
                            mPenDownState(i) = True
                        Else
                            Dim sc As New StylusPointCollection
                            sc.Clear()
                            Dim ll As Integer = CInt(Canvas.GetLeft(CuPage.myDrapCan0))
                            Dim tt As Integer = CInt(Canvas.GetTop(CuPage.myDrapCan0))
                            Dim xL As Double = wParam.ToInt32 - ll
                            Dim yT As Double = lParam.ToInt32 - tt
                            sc.Add(New StylusPoint(xL, yT))
                            ' Appends one point to this pen's open stroke. The pen's down flag
                            ' guarantees that mPenStrokes(i) was created by an earlier point.
                            mPenStrokes(i).StylusPoints.Add(sc)
                        End If
                    Case 2
                        ' Clearing the flag closes the stroke. The next down or move for this pen
                        ' starts a new Stroke object.
                        mPenDownState(i) = False
                End Select
            End If
            ' Eraser points use the same canvas offset as the pen points. They remove strokes from
            ' ActInkCan, while the multi-pen strokes above go into BackInkCan0.
            If CuPage.CuMode = opMode.multipen And msg >= MyWM_ERASER_BASE And msg <= MYWM_ERASER_TOP Then
                Dim x As Short = msg - MyWM_ERASER_BASE
                ' Eraser codes come in pairs. Offsets 0 to 19 give erasers 0 to 9, so
                ' mEraserDownState needs at least ten entries.
                Dim i As Short = x \ 2
                ' Even offsets carry the contact: the first one only marks the eraser down, and
                ' later ones erase. Odd offsets lift the eraser.
                Select Case x And 1
                    Case 0
                        If Not mEraserDownState(i) Then
                            ' Dragging is switched off on both ink canvases, so an eraser contact
                            ' does not move them.
                            DragCanvas.SetCanBeDragged(CuPage.ActInkCan, False)
                            DragCanvas.SetCanBeDragged(CuPage.BackInkCan0, False)
                            mEraserDownState(i) = True
                        Else
                            DragCanvas.SetCanBeDragged(CuPage.ActInkCan, False)
                            DragCanvas.SetCanBeDragged(CuPage.BackInkCan0, False)
                            '橡皮时大小
                            Dim iEraserSize As Long = ((System.Windows.SystemParameters.PrimaryScreenWidth * 40 + 1023) \ 1024)
                            ' HitTest returns a new collection of every stroke that touches a
                            ' circle of diameter iEraserSize around the contact point.
                            Dim mSc As StrokeCollection = CuPage.ActInkCan.Strokes.HitTest(New StylusPoint(wParam.ToInt32 - CInt(Canvas.GetLeft(CuPage.myDrapCan0)),
                                                                                                            lParam.ToInt32 - CInt(Canvas.GetTop(CuPage.myDrapCan0))) _
                                                                                                            , iEraserSize)
                            ' The loop walks the separate HitTest result, so removing strokes from
                            ' ActInkCan.Strokes does not change the list being walked.
                            For ii As Short = 0 To mSc.Count - 1
                                CuPage.ActInkCan.Strokes.Remove(mSc(ii))
                            Next
                        End If
                    Case 1
                        ' Lifting only clears the flag. The next even offset is treated as a fresh
                        ' contact and erases nothing on that message.
                        mEraserDownState(i) = False
                End Select
            End If
            ' The message number picks the command group, and wParam picks the command within it.
            Select Case msg
                Case MyWM_COLOR
                    Select Case wParam
                        Case 0
                        Case 1, 2, 3
                        Case 4
                    End Select
                    handled = True
                ' wParam and lParam are passed as a point to move the spotlight before the
                ' spotlight menu item runs.
                Case MyWM_SpotLight
                    Visibility = Windows.Visibility.Visible
                    MyFrame1.Visibility = Windows.Visibility.Visible
                    Dim ptt As Point = New Point(wParam.ToInt32, lParam.ToInt32)
                    CuPage.OnMoveSpotLight(ptt)
                    DoMenuItem("spotlight")
                    If Me.WindowState = System.Windows.WindowState.Minimized Then
                        Me.WindowState = System.Windows.WindowState.Normal
                    End If
                ' Each button code is turned into the same call the toolbar makes on a click. The
                ' tag or name string passed along picks the tool.
                Case MyWM_But
                    Select Case wParam
                        ' The command string is the button's own Tag in lower case, so it follows
                        ' whatever the Tag holds at run time.
                        Case MyBut_Prev
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB(cbPrev.Tag.ToString.ToLower, cbPrev)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Next
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB(cbNext.Tag.ToString.ToLower, cbNext)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Select '指针
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            ' cbErase.Tag is set to the tool being picked before the toolbar call,
                            ' as the pen and eraser cases also do.
                            cbErase.Tag = "Arrow"
                            cbMouseLeftButtonUpTB("Arrow", cbArrow)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Pen '铅笔
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_SmartPen
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB("zineng", cbzineng)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_SoftPen '笔
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbErase.Tag = "Pen"
                            cbMouseLeftButtonUpTB("Pen", cbPen)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_MultiPen
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB("multipen", cbMultiPen)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Zoom
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB("scxzoom", cbZoom)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Rotation
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB("scxzoom", cbZoom)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Selection
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB("selection", cbSelect)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_NonMode
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            ' Sets no mode directly through a button. Instead it clears the
                            ' pressed button, so no toolbar button stays shown as focused.
                            SetOpMode(ModMain.opMode.NonMode)
                            If mCurDownBtn IsNot Nothing = True Then
                                mCurDownBtn.IsFocus = False
                                mCurDownBtn = Nothing
                            End If
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        ' Runs the same steps as the soft pen, then turns on highlighter mode. It
                        ' also sets inkColor from mInkColor after the pen is selected.
                        Case MyBut_HighlightPen '荧光笔
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbErase.Tag = "Pen"
                            cbMouseLeftButtonUpTB("Pen", cbPen)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            IsHighlighter = True
                            inkColor = mInkColor
                            Me.Activate()
                        ' Each new-page code builds a page with its background mode. It adds the
                        ' page to the page list and updates the mode image to match.
                        Case MyBut_NewWhite '空白
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            AddVisualToLB(NewPage(ModMain.BgMode.BgWhite))
                            setModeImg(ModMain.BgMode.BgWhite)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_NewBlack '空白
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            AddVisualToLB(NewPage(ModMain.BgMode.BgBlack))
                            setModeImg(ModMain.BgMode.BgBlack)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_NewWindows '壁纸
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            AddVisualToLB(NewPage(ModMain.BgMode.bgImageS))
                            setModeImg(ModMain.BgMode.bgImageS)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        ' Toggles the page bar alone. It does not show, restore or activate the
                        ' window.
                        Case MyBut_PageList
                            IsShowPageIdx = Not IsShowPageIdx
                            If IsShowPageIdx = True Then
                                PageBar.Visibility = Windows.Visibility.Visible
                            Else
                                PageBar.Visibility = Windows.Visibility.Collapsed
                            End If
                        Case MyBut_KeyBoard
                            DoMenuItem("osk")
                        ' The three size codes set InkW to 2, 4 or 6 before selecting the pencil.
                        ' The multi-pen strokes above also use InkW for each new stroke.
                        Case MyBut_PenSmall '笔 1
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            InkW = 2
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_PenMiddle '笔 2
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            InkW = 4
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_PenBig '笔 3
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            InkW = 6
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Save
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            DoMenuItem("save")
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Mask '遮罩
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            DoMenuItem("mask")
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        ' The colour codes set inkColor and then select the pencil. New multi-pen
                        ' strokes also take their colour from inkColor.
                        Case MyBut_BluePen '蓝色
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            inkColor = Colors.Blue
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_RedPen '红色
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            inkColor = Colors.Red
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        ' Same as the blue and red cases with black ink.
                        Case 102 '黑色
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            inkColor = Colors.Black
                            cbMouseLeftButtonUpTB("Pencil", cbPencil)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Undo
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB(cbUndo.Tag.ToString.ToLower, cbUndo)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        Case MyBut_Redo
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbMouseLeftButtonUpTB(cbRedo.Tag.ToString.ToLower, cbRedo)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        ' The eraser button takes its tooltip and image from the first item of its
                        ' context menu, so it shows the stroke-erase choice it is switching to.
                        Case MyBut_Eraser
                            Visibility = Windows.Visibility.Visible
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            cbErase.Tag = "EraseStroke"
                            cbErase.ToolTip = cbErase.ContextMenu.Items(0).Header
                            cbErase.ImageSrc = cbErase.ContextMenu.Items(0).Icon.Source
                            cbMouseLeftButtonUpTB("EraseStroke", cbErase)
                            If Me.WindowState = System.Windows.WindowState.Minimized Then
                                Me.WindowState = System.Windows.WindowState.Normal
                            End If
                            Me.Activate()
                        ' If the floating toolbar window is showing, it is hidden and the main
                        ' window, its toolbar and its frame are shown. Otherwise the windows
                        ' button runs its normal click handler.
                        Case MyBut_Windows '窗口
                            If MixTBWin IsNot Nothing Then
                                If MixTBWin.Visibility = Windows.Visibility.Visible Then
                                    Me.Visibility = Windows.Visibility.Visible
                                    MainTB.Visibility = Windows.Visibility.Visible
                                    MyFrame1.Visibility = Windows.Visibility.Visible
                                    MixTBWin.Visibility = Windows.Visibility.Hidden
                                Else
                                    cbMouseLeftButtonUpTB(cbWindows.Tag.ToString.ToLower, cbWindows)
                                End If
                            Else
                                cbMouseLeftButtonUpTB(cbWindows.Tag.ToString.ToLower, cbWindows)
                            End If
                    End Select
                    ' Every button code is marked handled, including codes that match no case.
                    handled = True
                ' Begin selects the move tool. End returns to the pen only if the mode is still
                ' Move, so a tool picked in between is kept.
                Case MyWM_XY
                    Select Case wParam
                        Case MyXY_Begin
                            cbMouseLeftButtonUpTB(cbMove.Tag.ToString.ToLower, cbMove)
                        Case MyXY_End
                            If CuMode = opMode.Move Then
                                cbMouseLeftButtonUpTB("Pen", cbPen)
                            End If
                    End Select
                ' Returns early without setting handled. This also covers the pen and eraser
                ' messages after they are drawn.
                Case Else
                    Return IntPtr.Zero
            End Select
        Catch ex As Exception
            ' Any error in a command is shown to the user rather than passed back into the message
            ' loop.
            MessageBox.Show(ex.Message)
        End Try
        Return IntPtr.Zero
    End Function

    Private Sub LBPicPageShotDetail_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles LBPicPageShotDetail.MouseDown
        Try
            If e.LeftButton = MouseButtonState.Pressed Then
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Inserts the list's selected file into the whiteboard as an image ink canvas, centred where
    ''' the mouse button was released.
    ''' </summary>
    Private Sub LBPicPageShotDetail_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles LBPicPageShotDetail.MouseUp
        Dim pp1 = e.GetPosition(CuPage.myDrapCan0)
        Dim tmpFullFileName As String
        Dim mItm As ListBoxSelect
        mItm = sender
        If mItm.SelectedItem IsNot Nothing Then
            tmpFullFileName = mItm.SelectedItem.FullPath
        Else
            Return
        End If
        ' Nothing is inserted if the pointer is still over the list, or if it is less than 200
        ' units from the canvas's left edge. Both tests are evaluated because Or does not
        ' short-circuit.
        If mItm.IsMouseOver = True Or pp1.X < 200 Then Return
        If tmpFullFileName IsNot Nothing Then
            '插入白板
            Dim myInkCan As InkCanImage = AddInkImage(tmpFullFileName, Nothing)
            ' The new canvas copies curve fitting and pressure handling from the background ink
            ' canvas, so ink drawn on the image matches the page.
            myInkCan.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
            myInkCan.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure

            ' Half the image size is taken off to centre it on the drop point. A 400 by 300 image
            ' dropped at (800, 500) gets left 600 and top 350.
            Dim xL As Double = pp1.X - myInkCan.Width / 2
            Dim yT As Double = pp1.Y - myInkCan.Height / 2

            myInkCan.FocusMe(True)

            Canvas.SetLeft(myInkCan, xL)
            Canvas.SetTop(myInkCan, yT)
            ' The placement is recorded with the page's command object after the canvas is
            ' positioned, so the recorded left and top match the ones set.
            CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, myInkCan, xL, yT)


        End If
        ' e.Handled is set only when an image was inserted. The early returns leave the event
        ' unhandled.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Makes the window borderless and puts its corner at the virtual screen origin, sized to the
    ''' primary screen.
    ''' </summary>
    Private Sub WinMain_SourceInitialized(sender As Object, e As EventArgs)
        Me.WindowStyle = Windows.WindowStyle.None
        Me.WindowStartupLocation = Windows.WindowStartupLocation.Manual
        Me.Left = API.GetSystemMetrics(76) 'SM_XVIRTUALSCREEN
        Me.Top = API.GetSystemMetrics(77) 'SM_YVIRTUALSCREEN
        Me.Width = System.Windows.SystemParameters.PrimaryScreenWidth
        Me.Height = System.Windows.SystemParameters.PrimaryScreenHeight
        Dim wndHandle As Integer
        ' The window handle exists once the source is initialized, so the handle can be read here.
        wndHandle = New WindowInteropHelper(Me).Handle.ToInt32
        Dim m_hwndSource As HwndSource = HwndSource.FromHwnd(wndHandle)
        ' Hooks NativeMethods.MaximizedSizeWindowProc into this window's message processing, not
        ' MessageHookHandler.
        m_hwndSource.AddHook(New HwndSourceHook(AddressOf NativeMethods.MaximizedSizeWindowProc))
    End Sub


    ''' <summary>
    ''' While annotating, clicks can bring other windows forward. Setting Topmost to False and back
    ''' to True is a real change of value each time, so the floating toolbar goes back to the top of
    ''' the topmost windows. Setting it to True alone when it is already True changes nothing.
    ''' </summary>
    Private Sub Window1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        If (CuPage IsNot Nothing) Then
            If (CuPage.IsAnnotating AndAlso MixTB IsNot Nothing) Then
                MixTB.Topmost = False
                MixTB.Topmost = True
            End If
        End If
    End Sub

    Private Sub WinMain_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs)
    End Sub

    ''' <summary>
    ''' The same raise of the floating toolbar for touch input.
    ''' </summary>
    Private Sub Window1_TouchUp(sender As Object, e As TouchEventArgs)
        If (CuPage IsNot Nothing) Then
            If (CuPage.IsAnnotating AndAlso MixTB IsNot Nothing) Then
                MixTB.Topmost = False
                MixTB.Topmost = True
            End If
        End If
    End Sub

    '满屏显示
    Private Sub ShowFullScreen()
        ' A repeated call for the current mode does nothing. The mode is recorded before the
        ' window is moved.
        If (mWndShowMode = ModMain.WindowShowMode.WS_Full) Then
            Return
        End If
        mWndShowMode = ModMain.WindowShowMode.WS_Full
        Dim scrAllWidth As Integer = API.GetSystemMetrics(0) 'SM_CXSCREEN
        Dim scrAllHeight As Integer = API.GetSystemMetrics(1) 'SM_CYSCREEN
        '得到窗口尺寸，包括边框等
        Dim cxFrame As Integer = API.GetSystemMetrics(32) '边缘宽度
        Dim cyFrame As Integer = API.GetSystemMetrics(33) '边缘高度
        '计算修正的窗口尺寸
        Dim scrWindowLeft As Integer = -cxFrame
        Dim scrWindowTop As Integer = -cyFrame
        ' The size is the screen plus one frame on each side. A 1920 x 1080 screen with frames of
        ' 4 gives 1928 x 1088, placed at -4, -4 so the frames lie off screen.
        Dim scrWindowWidth As Integer = scrAllWidth + 2 * cxFrame
        Dim scrWindowHeight As Integer = scrAllHeight + 2 * cyFrame
        '定位窗口
        Dim wndHandle As Integer = New WindowInteropHelper(Me).Handle.ToInt32
        ' The window is placed topmost and shown. With its frame pushed off screen, the client
        ' area covers the whole primary screen.
        API.SetWindowPos(wndHandle, -1, scrWindowLeft, scrWindowTop, scrWindowWidth, scrWindowHeight, 64) 'HWND_TOPMOST, SWP_SHOWWINDOW
    End Sub
    '显示左屏区域
    Private Sub ShowLeftScreen()
        If (mWndShowMode = ModMain.WindowShowMode.WS_Left) Then
            Return
        End If
        mWndShowMode = ModMain.WindowShowMode.WS_Left
        Dim scrAllWidth As Integer = API.GetSystemMetrics(0) 'SM_CXSCREEN
        Dim scrAllHeight As Integer = API.GetSystemMetrics(1) 'SM_CYSCREEN

        ' Half the width is rounded up, so a 1921-pixel screen gives 961. Unlike the full and
        ' right layouts, the frame is not pushed off screen here.
        Dim scrHalfWidth As Integer = (scrAllWidth + 1) \ 2
        Dim wndHandle As Integer = New WindowInteropHelper(Me).Handle.ToInt32
        API.SetWindowPos(wndHandle, -1, 0, 0, scrHalfWidth, scrAllHeight, 64) 'HWND_TOPMOST, SWP_SHOWWINDOW
    End Sub
    '显示右屏区域
    Private Sub ShowRightScreen()
        If (mWndShowMode = ModMain.WindowShowMode.WS_Right) Then
            Return
        End If
        mWndShowMode = ModMain.WindowShowMode.WS_Right
        Dim scrAllWidth As Integer = API.GetSystemMetrics(0) 'SM_CXSCREEN
        Dim scrAllHeight As Integer = API.GetSystemMetrics(1) 'SM_CYSCREEN
        '得到窗口尺寸，包括边框等
        Dim cxFrame As Integer = API.GetSystemMetrics(32) '边缘宽度
        Dim cyFrame As Integer = API.GetSystemMetrics(33) '边缘高度
        ' The right half starts at the rounded-up half width. For a 1920 by 1080 screen with
        ' frames of 4, the window is at (956, -4) and is 968 by 1088.
        Dim scrHalfWidth As Integer = (scrAllWidth + 1) \ 2
        '计算修正的窗口尺寸
        Dim scrWindowLeft As Integer = scrHalfWidth - cxFrame
        Dim scrWindowTop As Integer = -cyFrame
        Dim scrWindowWidth As Integer = scrHalfWidth + 2 * cxFrame
        Dim scrWindowHeight As Integer = scrAllHeight + 2 * cyFrame
        '定位窗口
        Dim wndHandle As Integer = New WindowInteropHelper(Me).Handle.ToInt32
        API.SetWindowPos(wndHandle, -1, scrWindowLeft, scrWindowTop, scrWindowWidth, scrWindowHeight, 64) 'HWND_TOPMOST, SWP_SHOWWINDOW
    End Sub
End Class
