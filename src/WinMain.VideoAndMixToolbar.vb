' Hosts a floating video player and a camera capture panel on MyDragCan, and turns the current
' frame of either into a new page when the control raises its screenshot event. After such a page
' is added, the control is hidden and a small play/exit bar is shown in the lower right so the
' user can bring it back or close it. The player and panel are each created on first use and kept
' in fields for later calls. The mixed-toolbar handlers make the main window visible and then hand
' off to the same page and tool commands the main toolbar uses. The rest applies setup options
' across all pages, takes screen cuts into pages, and hooks the window's message procedure.
Imports System
Imports System.Collections
Imports System.Resources
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Ink
Imports System.Windows.Ink.DrawingAttributes
Imports System.Windows.Media.Imaging
Imports System.Runtime.InteropServices
Imports Pscs

Partial Public Class WinMain
    Inherits System.Windows.Window

    '-------------------------放映屏幕相关参数

#Region "调整视频、动画大小"

    ''' <summary>
    ''' Builds the player only on first call and reuses it afterwards, so every handler below is
    ''' attached exactly once. Every call copies the current pen colour, highlighter flag and size
    ''' onto the player's ink canvas, so changes made while it was hidden take effect. CuPage must
    ''' already exist, because smoothing and pressure are read from its background ink canvas.
    ''' </summary>
    Private Sub ShowVideo()
        If oCtrlCanVideo Is Nothing Then
            oCtrlCanVideo = New CtrlCanVideo
            ' Centres the player by its natural size: with ScrW 1920 and NatW 640, X1 = (1920 -
            ' 640) / 2 = 640.
            Dim X1 As Double = (ScrW - oCtrlCanVideo.NatW) / 2
            Dim Y1 As Double = (ScrH - oCtrlCanVideo.NatH) / 2

            Me.MyDragCan.Children.Add(oCtrlCanVideo)
            Canvas.SetLeft(oCtrlCanVideo, X1)
            Canvas.SetTop(oCtrlCanVideo, Y1)
            DragCanvas.SetCanBeDragged(oCtrlCanVideo, True)

            ' A frame grab from the player goes to AddVideoScr, which makes it a page.
            AddHandler oCtrlCanVideo.ScrShot, AddressOf AddVideoScr
            ' The pen handlers are joined once, with the player.
            AddHandler oCtrlCanVideo.InkCanvas1.MouseEnter, AddressOf inkCanVideo_MouseEnter
            AddHandler oCtrlCanVideo.InkCanvas1.PreviewMouseLeftButtonDown, AddressOf inkCanVideo_PreviewMouseLeftButtonDown
            AddHandler oCtrlCanVideo.InkCanvas1.PreviewMouseMove, AddressOf inkCanVideo_PreviewMouseMove
            AddHandler oCtrlCanVideo.InkCanvas1.PreviewMouseLeftButtonUp, AddressOf inkCanVideo_PreviewMouseLeftButtonUp
        End If
        oCtrlCanVideo.Visibility = Visibility.Visible
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.Color = mInkColor
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.IsHighlighter = IsHighlighter
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.Width = mInkW
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.Height = mInkH

        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure

        oCtrlCanVideo.Tag = 1
    End Sub

    ''' <summary>
    ''' Builds the camera panel once, centred as if it were 400 by 300. On a 1920 by 1080 screen
    ''' that puts it at X1 760, Y1 390. Any failure here is reported in a message box instead of
    ''' being thrown.
    ''' </summary>
    Private Sub ShowVideoCap()

        Try
            If oVideoCaptrue Is Nothing Then
                oVideoCaptrue = New CtrlVideoCap
                Dim X1 As Double = (ScrW - 400) / 2
                Dim Y1 As Double = (ScrH - 300) / 2

                Me.MyDragCan.Children.Add(oVideoCaptrue)
                Canvas.SetLeft(oVideoCaptrue, X1)
                Canvas.SetTop(oVideoCaptrue, Y1)
                DragCanvas.SetCanBeDragged(oVideoCaptrue, True)

                ' A capture from the camera goes to AddVideoCapScr.
                AddHandler oVideoCaptrue.CapScrShot, AddressOf AddVideoCapScr
            End If

            oVideoCaptrue.Visibility = Visibility.Visible

            ' These grip handlers sit outside the creation branch, so they are attached again on
            ' each call.
            AddHandler oVideoCaptrue.ResizeGrip1.MouseEnter, AddressOf VideoCapture_MouseEnter
            AddHandler oVideoCaptrue.ResizeGrip1.MouseLeave, AddressOf VideoCapture_MouseLeave

        Catch ex As Exception
            MessageBox.Show(ex.Message, "显示视频错误")
        End Try
    End Sub

    Private Sub VideoCapture_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' Dragging is turned off while the pointer is over the resize grip, so a press there does
        ' not move the whole panel.
        DragCanvas.SetCanBeDragged(oVideoCaptrue, False)

    End Sub

    Private Sub VideoCapture_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' Dragging is turned back on once the pointer leaves the grip.
        DragCanvas.SetCanBeDragged(oVideoCaptrue, True)

    End Sub

    ''' <summary>
    ''' Pauses playback, collapses the title and tool strips, and shrinks the control to its ink
    ''' canvas height before the bgVideo page is built. It then restores the strips and the full
    ''' height. Any exception is caught and dropped, so whatever step had been reached stays as it
    ''' is.
    ''' </summary>
    Private Sub AddVideoScr()

        Try
            oCtrlCanVideo.Pause()
            oCtrlCanVideo.spTitle.Visibility = Visibility.Collapsed
            oCtrlCanVideo.SPTool.Visibility = Visibility.Collapsed
            oCtrlCanVideo.Height = oCtrlCanVideo.InkCanvas1.Height
            AddVisualToLB(NewPage(BgMode.bgVideo))
            tbPages.Foreground = System.Windows.Media.Brushes.White
            oCtrlCanVideo.Visibility = Visibility.Hidden

            oCtrlCanVideo.spTitle.Visibility = Visibility.Visible
            oCtrlCanVideo.SPTool.Visibility = Visibility.Visible
            ' Full height is the sum of the three parts, for example ink 360 + tool 40 + title 30
            ' = 430.
            oCtrlCanVideo.Height = oCtrlCanVideo.InkCanvas1.Height + oCtrlCanVideo.SPTool.Height + oCtrlCanVideo.spTitle.Height

            ' The player stays hidden, and the bar is shown instead. With a 1080-high screen and a
            ' 50-high bar, its top is 1080 - 50 - 42 = 988.
            CanVideo.Visibility = Windows.Visibility.Visible
            Canvas.SetTop(CanVideo, SystemParameters.PrimaryScreenHeight - CanVideo.Height - 42)
            Canvas.SetLeft(CanVideo, SystemParameters.PrimaryScreenWidth - CanVideo.Width - 2)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does for the camera what AddVideoScr does for the player, with the strips collapsed while
    ''' the page is built.
    ''' </summary>
    Private Sub AddVideoCapScr()

        Try
            Me.oVideoCaptrue.spTitle.Visibility = Visibility.Collapsed
            Me.oVideoCaptrue.spTool.Visibility = Visibility.Collapsed
            Me.oVideoCaptrue.WinFHost.Margin = New Thickness(1)
            ' DoEvents pumps the Windows Forms message queue, so the hosted capture control can
            ' redraw after the layout change before the page is made from it.
            Forms.Application.DoEvents()
            AddVisualToLB(NewPage(BgMode.bgVideo))

            Forms.Application.DoEvents()
            tbPages.Foreground = System.Windows.Media.Brushes.White
            Me.oVideoCaptrue.spTitle.Visibility = Windows.Visibility.Visible
            Me.oVideoCaptrue.spTool.Visibility = Windows.Visibility.Visible
            Me.oVideoCaptrue.WinFHost.Margin = New Thickness(1, 1, 1, 1)

            Forms.Application.DoEvents()
            oVideoCaptrue.Visibility = Windows.Visibility.Hidden

            Me.CanVideoCap.Visibility = Windows.Visibility.Visible
            ' The camera bar is placed by its own size in the lower right corner.
            Canvas.SetTop(Me.CanVideoCap, SystemParameters.PrimaryScreenHeight - CanVideoCap.Height - 42)
            Canvas.SetLeft(Me.CanVideoCap, SystemParameters.PrimaryScreenWidth - CanVideoCap.Width - 2)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "捕获视频批注出错")
        End Try
    End Sub

    ''' <summary>
    ''' Brings the hidden player back, hides the bar and resumes playback.
    ''' </summary>
    Private Sub butPlay_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        oCtrlCanVideo.Visibility = Windows.Visibility.Visible
        CanVideo.Visibility = Windows.Visibility.Hidden
        oCtrlCanVideo.Play()
    End Sub

    ''' <summary>
    ''' Closes the video and drops every stroke drawn on it. The player itself stays hidden, and
    ''' ShowVideo can show it again later.
    ''' </summary>
    Private Sub butExitVideo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        oCtrlCanVideo.CloseVedio()
        oCtrlCanVideo.InkCanvas1.Strokes.Clear()
        Me.CanVideo.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Only visibility is swapped here; the capture interfaces stay open, so the camera continues.
    ''' </summary>
    Private Sub butCapPlay_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        oVideoCaptrue.Visibility = Windows.Visibility.Visible
        CanVideoCap.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub butCapExitVideo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The capture interfaces are closed first, then the panel is collapsed, so it no longer
        ' takes layout space.
        oVideoCaptrue.UCVC.CloseInterfaces()
        oVideoCaptrue.Visibility = Windows.Visibility.Collapsed
        Me.CanVideoCap.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' While the pointer is over a bar button, the bar cannot be dragged, so a click is not read as
    ''' a move.
    ''' </summary>
    Private Sub ButVideo_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles butVideoPlay.MouseEnter, butExitVideo.MouseEnter
        DragCanvas.SetCanBeDragged(CanVideo, False)
    End Sub

    Private Sub ButVideo_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles butVideoPlay.MouseLeave, butExitVideo.MouseLeave
        DragCanvas.SetCanBeDragged(CanVideo, True)
    End Sub

    ''' <summary>
    ''' Same rule for the camera bar and its buttons.
    ''' </summary>
    Private Sub ButVideoCap_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles butCapPlay.MouseEnter, butCapExit.MouseEnter
        DragCanvas.SetCanBeDragged(CanVideoCap, False)
    End Sub

    Private Sub ButVideoCap_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles butCapPlay.MouseLeave, butCapExit.MouseLeave
        DragCanvas.SetCanBeDragged(CanVideoCap, True)
    End Sub

    ''' <summary>
    ''' Each time the pointer enters the player's ink canvas, the global CuMode is mapped to the
    ''' player's string mode and cursor. A mode picked on the main toolbar therefore applies on the
    ''' next entry. Drawing, selecting, erasing and rotating modes lock the player in place so
    ''' strokes are not taken as drags. Arrow and unknown modes leave it draggable.
    ''' </summary>
    Private Sub inkCanVideo_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Select Case CuMode
            Case opMode.Pencil, opMode.Pen, opMode.zineng, opMode.multipen
                oCtrlCanVideo.CurMode = "pen"
                Me.MyDragCan.AllowDragging = True
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, False)

                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.Pen)
            Case opMode.Selection
                oCtrlCanVideo.CurMode = "select"
                Me.MyDragCan.AllowDragging = True
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, False)

                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.Selection)
            Case opMode.EraseStroke
                oCtrlCanVideo.CurMode = "earsestroke"
                Me.MyDragCan.AllowDragging = True
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, False)
                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.EraseStroke)

            Case opMode.ErasePoint
                oCtrlCanVideo.CurMode = "earsepoint"
                Me.MyDragCan.AllowDragging = True
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, False)
                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.ErasePoint)

            Case opMode.Arrow
                oCtrlCanVideo.CurMode = "arrow"
                Me.MyDragCan.AllowDragging = True
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, True)

                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.Hand)
            Case opMode.Rotate
                ' The Rotate mode is stored as "zoom", the value the button-down handler checks to
                ' start the rotate-and-scale gesture.
                oCtrlCanVideo.CurMode = "zoom"
                Me.MyDragCan.AllowDragging = True
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, False)

                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.ScxZoom)
            ' Unlike the other cases, this one leaves MyDragCan.AllowDragging as it was.
            Case Else
                oCtrlCanVideo.CurMode = "arrow"
                DragCanvas.SetCanBeDragged(oCtrlCanVideo, True)
                oCtrlCanVideo.InkCanvas1.Cursor = GetPsCursor(PsCursor.Hand)

        End Select
        ' Ink settings are copied again here so that pen changes made while the player was visible
        ' also apply.
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.Color = mInkColor
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.IsHighlighter = IsHighlighter
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.Width = mInkW
        oCtrlCanVideo.InkCanvas1.DefaultDrawingAttributes.Height = mInkH
    End Sub

    Private Sub inkCanVideo_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Starts the gesture only in "zoom" mode and only when the player is not maximized. It
        ' stores the press point op and the player's centre CP, both in MyDragCan coordinates. The
        ' mouse is captured so move and up events still arrive if the pointer leaves the canvas.
        If oCtrlCanVideo.CurMode = "zoom" And oCtrlCanVideo.isMax = False Then
            op = Mouse.GetPosition(Me.MyDragCan)

            CP.X = Canvas.GetLeft(oCtrlCanVideo) + oCtrlCanVideo.ActualWidth / 2
            CP.Y = Canvas.GetTop(oCtrlCanVideo) + oCtrlCanVideo.ActualHeight / 2

            bolVideoZoom = True
            sender.CaptureMouse()
        End If
    End Sub

    ''' <summary>
    ''' On each move, the angle and the distance from CP are compared between the previous point op
    ''' and the current point p. Because op is then set to p, AngRot and ScXadd/ScYadd get per-move
    ''' increments, not totals from the press. For example, with CP (0,0), op (100,0) and p (0,100),
    ''' dang is 90 and the ratio is 1. With p at (200,0) instead, dang is 0 and the ratio is 2.
    ''' </summary>
    Private Sub inkCanVideo_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim p As Point, ang1, ang2 As Double
        If bolVideoZoom Then
            p = Mouse.GetPosition(Me.MyDragCan)
            Dim dang As Double
            Dim degressPerRadian As Double = 180 / Math.PI
            ' Atan2 gives radians in (-π, π], which are turned into degrees. Screen Y grows
            ' downward, so a positive dang is a clockwise turn.
            ang1 = Math.Atan2(op.Y - CP.Y, op.X - CP.X) * degressPerRadian
            ang2 = Math.Atan2(p.Y - CP.Y, p.X - CP.X) * degressPerRadian
            dang = ang2 - ang1
            oCtrlCanVideo.AngRot = dang
            Dim r1, r2, OrgRatio As Double
            r1 = Math.Sqrt((op.Y - CP.Y) ^ 2 + (op.X - CP.X) ^ 2)
            r2 = Math.Sqrt((p.Y - CP.Y) ^ 2 + (p.X - CP.X) ^ 2)

            ' If op lies exactly on CP, r1 is 0 and Double division gives Infinity or NaN, not an
            ' exception.
            OrgRatio = r2 / r1
            oCtrlCanVideo.ScXadd = OrgRatio
            oCtrlCanVideo.ScYadd = OrgRatio
            op = p
        End If
    End Sub

    ''' <summary>
    ''' Ends the gesture started on button-down and releases the capture taken there.
    ''' </summary>
    Private Sub inkCanVideo_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If bolVideoZoom Then
            bolVideoZoom = False
            sender.ReleaseMouseCapture()
        End If
    End Sub

    ''' <summary>
    ''' Applies language and rebuilds the tool menu. It then sets curve fitting and
    ''' pressure-ignoring either both on (IsRepair) or both off. The change goes to every page's
    ''' background ink canvas and to each InkCanImage or InkCanVideo child. The current page is the
    ''' reference: if it already has the target value, no page is touched. If no page exists, one is
    ''' made through the "new" command first.
    ''' </summary>
    Private Sub SetSetup(ByVal Lang As String, ByVal IsRepair As Boolean, ByVal IsOpenKeyBoard As Boolean)

        strLang = Lang
        SetWinLang(Me)
        initToolMenu()
        If IsRepair = True Then
            If CuPage Is Nothing Then
                cbMouseLeftButtonUp("new", Nothing)
            End If
            If CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False Then
                CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True
                CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = True

                For Each oPg As PageNormal In ArrPages
                    oPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True
                    oPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = True
                    For Each oIm As Object In oPg.myDrapCan0.Children
                        Dim sTypeName As String
                        sTypeName = oIm.GetType.Name
                        ' Children are matched by type name and then accessed late-bound, so other
                        ' element types on the page are left alone.
                        If sTypeName = "InkCanImage" OrElse sTypeName = "InkCanVideo" Then
                            oIm.DefaultDrawingAttributes.FitToCurve = True
                            oIm.DefaultDrawingAttributes.IgnorePressure = True
                        End If
                    Next
                Next
            End If
        Else
            If CuPage Is Nothing Then
                cbMouseLeftButtonUp("new", Nothing)
            End If
            If CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True Then
                CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False

                For Each oPg As PageNormal In ArrPages
                    oPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                    oPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                    For Each oIm As Object In oPg.myDrapCan0.Children
                        Dim sTypeName As String
                        sTypeName = oIm.GetType.Name
                        If sTypeName = "InkCanImage" OrElse sTypeName = "InkCanVideo" Then
                            oIm.DefaultDrawingAttributes.FitToCurve = False
                            oIm.DefaultDrawingAttributes.IgnorePressure = False
                        End If
                    Next
                Next
            End If
        End If

        If IsOpenKeyBoard Then
            OpenKeyB = True
        Else
            OpenKeyB = False
        End If

    End Sub

    ''' <summary>
    ''' Hides the main window so the desktop is usable, and stops annotation on the current page.
    ''' </summary>
    Private Sub MixTB_windows() Handles MixTB.Windows
        Me.Visibility = Windows.Visibility.Hidden

        If Not CuPage Is Nothing Then
            CuPage.IsAnnotating = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the window. During an Office annotation it returns at that point. Otherwise it adds an
    ''' image-background page, marks it as annotating and keeps the mixed toolbar on top.
    ''' </summary>
    Private Sub MixTB_Annotate() Handles MixTB.Annotate
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        If mIsOfficeAnnoting Then Exit Sub
        AddVisualToLB(NewPage(BgMode.bgImageS))
        If Not CuPage Is Nothing Then
            CuPage.IsAnnotating = True
        End If
        setModeImg(BgMode.bgImageS)
        Me.MixTB.Topmost = True
    End Sub

    Private Sub MixTB_Close() Handles MixTB.Quit
        If Not CuPage Is Nothing Then
            CuPage.IsAnnotating = False
        End If
        EndMe()
    End Sub

    Private Sub TixTB_Back() Handles MixTB.Back
        ' An Office annotation in progress is stopped before the main toolbar comes back and the
        ' mixed toolbar window is hidden.
        If mIsOfficeAnnoting Then StopOfficeAnnote()
        If Not CuPage Is Nothing Then
            CuPage.IsAnnotating = False
        End If

        Me.Visibility = Windows.Visibility.Visible
        Me.MainTB.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.MixTBWin.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Adds a white page. The main window drops Topmost so that MixTBWin, set topmost, stays above
    ''' it.
    ''' </summary>
    Private Sub TixTB_White() Handles MixTB.NewWhite
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False
        Me.MixTBWin.Visibility = Windows.Visibility.Visible
        Me.MixTBWin.Topmost = True
        AddVisualToLB(NewPage(BgMode.BgWhite))
        setModeImg(BgMode.BgWhite)

    End Sub


    Private Sub TixTB_Black() Handles MixTB.NewBlack
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False
        Me.MixTBWin.Visibility = Windows.Visibility.Visible
        Me.MixTBWin.Topmost = True
        AddVisualToLB(NewPage(BgMode.BgBlack))
        setModeImg(BgMode.BgBlack)
    End Sub

    ''' <summary>
    ''' Page, import and pencil actions use the same handler as the main toolbar, with the button's
    ''' lower-cased Tag as the command.
    ''' </summary>
    Private Sub TixTB_PrePage() Handles MixTB.PrePage
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False

        cbMouseLeftButtonUpTB(cbPrev.Tag.ToString.ToLower, cbPrev)
    End Sub

    Private Sub TixTB_NextPage() Handles MixTB.NextPage
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False
        cbMouseLeftButtonUpTB(cbNext.Tag.ToString.ToLower, cbNext)
    End Sub

    Private Sub TixTB_Erase() Handles MixTB.EraseByStroke
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False
        ' The Tag is set before the call, and the command is passed as "EraseStroke" without
        ' lower-casing, unlike the other forwards.
        cbErase.Tag = "EraseStroke"
        cbMouseLeftButtonUpTB("EraseStroke", cbErase)
    End Sub

    Private Sub TixTB_import() Handles MixTB.import
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False
        cbMouseLeftButtonUpTB(cbImport.Tag.ToString.ToLower, cbImport)
    End Sub

    Private Sub TixTB_Pencil() Handles MixTB.Pencil
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False

        Me.MixTBWin.Visibility = Windows.Visibility.Visible
        Me.MixTBWin.Topmost = True
        Me.MixTB.Topmost = True
        cbMouseLeftButtonUpTB(cbPencil.Tag.ToString.ToLower, cbPencil)
    End Sub

    ''' <summary>
    ''' Only shows the window; no pen command is sent.
    ''' </summary>
    Private Sub TixTB_Pen() Handles MixTB.Pen
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        Me.Topmost = False
    End Sub

    Private Sub TixTB_ReAnnotate() Handles MixTB.ReAnnotate
        ' During an Office annotation, the annotation is written into the file and nothing else
        ' runs.
        If mIsOfficeAnnoting Then InsertOfficeAnnote2File() : Exit Sub
        If Not CuPage Is Nothing Then
            CuPage.IsAnnotating = True
        End If
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        DoMenuItem("ImageSBackMode")
        Me.MixTB.Topmost = True
    End Sub

    ''' <summary>
    ''' Changes the pen width and resizes the selected strokes on CuPage, which must not be Nothing.
    ''' Round strokes (width equal to height) get PenW for both. Others get width PenW and height
    ''' PenW / 4, so 8 gives 8 by 2. A current shape in CuSp gets the same thickness.
    ''' </summary>
    Private Sub TixTB_ModPenW(ByVal PenW As Integer) Handles MixTB.ModifyPenW
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        InkW = PenW
        Dim iStrokes As StrokeCollection
        iStrokes = CuPage.ActInkCan.GetSelectedStrokes
        For Each ist As Stroke In iStrokes
            If ist.DrawingAttributes.Width = ist.DrawingAttributes.Height Then
                ist.DrawingAttributes.Width = InkW
                ist.DrawingAttributes.Height = InkW
            Else
                ist.DrawingAttributes.Width = InkW
                ist.DrawingAttributes.Height = InkW / 4
            End If
        Next
        If Not CuSp Is Nothing Then
            CuSp.StrokeThickness = InkW
        End If
    End Sub

    Private Sub TixTB_ChangeColor(ByVal oColor As System.Windows.Media.Color) Handles MixTB.ChangeColor
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        ' The swatch on the main toolbar is set from the same colour, so both toolbars show it.
        inkColor = oColor
        labColor.Background = New SolidColorBrush(inkColor)
    End Sub

    Private Sub TixTB_HighLight(ByVal isHL As Boolean) Handles MixTB.HighLight
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        IsHighlighter = isHL
        inkColor = mInkColor
        ' The highlighter check mark is taken to be the last item of the colour menu.
        cbcolor.ContextMenu.Items(cbcolor.ContextMenu.Items.Count - 1).IsChecked = isHL
    End Sub

    ''' <summary>
    ''' The tool sign is passed as is to the main menu's dispatcher.
    ''' </summary>
    Private Sub TixTB_RunTool(ByVal ToolSign As String) Handles MixTB.RunTool
        Me.Visibility = Windows.Visibility.Visible
        Me.MyFrame1.Visibility = Windows.Visibility.Visible
        DoMenuItem(ToolSign)
    End Sub
#End Region
    ''' <summary>
    ''' Pumps pending messages, captures the whole screen, converts it to a PNG-encoded image and
    ''' sets it as the stretched background of the given page's Canv1.
    ''' </summary>
    Private Sub ScrPage_Scr(ByVal oPage As Page1) Handles oScrCut.Scr

        Forms.Application.DoEvents()
        Dim ss As New Pscs.ScreenCapture
        Dim mBitmap As System.Drawing.Image = ss.CaptureScreen()

        Dim bmpScr = Bitmap2BitmapImage(mBitmap, "png")

        Dim iBrush1 As New System.Windows.Media.ImageBrush(bmpScr)
        iBrush1.Stretch = Stretch.Fill

        oPage.Canv1.Background = iBrush1

    End Sub
    Private Sub ScrPage_Hide() Handles oScrCut.PageHide
        Me.MyFrame3.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Turns a cut bitmap into an ink image on the current page, with the page's smoothing and
    ''' pressure settings. The image is moved by CuPage.BeginOP: an image at (10,20) with BeginOP
    ''' (100,50) ends up at (110,70). That final position is also passed to RecImgCan. The
    ''' screen-cut frame is hidden afterwards.
    ''' </summary>
    Private Sub ScrPage_GetVB(ByVal bitmap As System.Drawing.Bitmap) Handles oScrCut.GetVB

        Dim bmapSource As System.Windows.Media.Imaging.BitmapSource = GetBitmapSourceFromBitmap(bitmap)
        Dim oImage As InkCanImage = CuPage.AddInkImage(bmapSource)
        oImage.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
        oImage.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
        Dim X1, Y1 As Double
        X1 = Canvas.GetLeft(oImage)
        Y1 = Canvas.GetTop(oImage)
        Canvas.SetLeft(oImage, CuPage.BeginOP.X + X1)
        Canvas.SetTop(oImage, CuPage.BeginOP.Y + Y1)
        CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, oImage, CuPage.BeginOP.X + X1, CuPage.BeginOP.Y + Y1)

        Me.MyFrame3.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Hooks MessageHookHandler into this window's message procedure. The handle is zero until the
    ''' window's native source exists, so a call before then hooks nothing. The source is kept in
    ''' m_source.
    ''' </summary>
    Private Sub SetWndProc()
        Dim interopHelper As System.Windows.Interop.WindowInteropHelper = New System.Windows.Interop.WindowInteropHelper(Me)
        Dim hwnd As IntPtr = interopHelper.Handle

        If (hwnd <> IntPtr.Zero) Then
            m_source = System.Windows.Interop.HwndSource.FromHwnd(hwnd)
            m_source.AddHook(New System.Windows.Interop.HwndSourceHook(AddressOf MessageHookHandler))
        End If

    End Sub

End Class
