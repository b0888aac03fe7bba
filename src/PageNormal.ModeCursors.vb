' Reconfigures every layer on the page's drawing canvas whenever the current tool changes, so that
' ink layers, media players, text boxes and shapes react to input the way that tool needs.
' SetControlCursor reads the shared CuMode field and walks the children of myDrapCan0 (or
' BackInkCan0 for Fill). For each child it may set whether DragCanvas may drag it, set the
' InkCanvas editing mode, pick a cursor through GetPsCursor, and pass a mode string to the custom
' controls. Children are told apart by their runtime type name, so a type renamed or subclassed
' under another name takes the default branch. The method only applies the mode already stored in
' CuMode, so it has to run after CuMode is changed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Math
Imports System.Printing
Imports System.Windows.Automation
Imports System.Windows.Automation.Peers
Imports Pscs
Imports System.ComponentModel ‘规范和控制组件行为的特性。
Imports System.Windows.Interop
Imports System.Media
Imports ST = System.Threading
Imports IAWinFX
Partial Public Class PageNormal
    Inherits System.Windows.Controls.Page
    ''' <summary>
    ''' 改变视窗下的，活动的容器的画笔形状
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetControlCursor()
        ' Each mode has its own loop counter, and all of them are Short, so a canvas with more
        ' than 32767 children would overflow them. A For loop to Count - 1 runs zero times on an
        ' empty canvas.
        Dim tempInk As InkCanvas
        Dim ob As Object
        Dim j As Short
        Dim i As Short
        Dim PenNum As Short
        Dim PointEraseNum As Short
        Dim StrokeEraseNum As Short
        Dim ObjectEraseNum As Short
        Dim zinengNum As Short
        Dim FillNum As Short
        Dim curveNum As Short
        Dim elipseNum As Short
        Dim lineNum As Short
        Dim rectNum As Short
        Dim scxzoomNum As Short
        Dim BlackpointerNum As Short
        Dim TextNum As Short

        ' sBrush and cc are used only by the Fill branch.
        Dim sBrush As SolidColorBrush
        Dim cc As Color
        ' A CuMode value with no matching Case changes nothing, so the layers keep whatever the
        ' previous call set.
        Select Case CuMode
            Case ModMain.opMode.Arrow
                ' The base ink layer is child 1 when MWin.HardwareNotFound is set and child 0
                ' otherwise. The canvas must hold at least that many children or the indexer
                ' throws.
                If MWin.HardwareNotFound Then
                    tempInk = myDrapCan0.Children(1)
                Else
                    tempInk = myDrapCan0.Children(0)
                End If

                ' In arrow mode the base layer takes no ink and shows the plain arrow.
                tempInk.EditingMode = InkCanvasEditingMode.None
                tempInk.Cursor = Cursors.Arrow
                ' The loop starts at 1, so child 0 is never changed here. When HardwareNotFound is
                ' set, the base layer is child 1 and is visited again; if its type is exactly
                ' InkCanvas, its cursor ends as the hand, not the arrow.
                For j = 1 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(j)
                    ' Matching is on the exact runtime type name, so a derived class with another
                    ' name takes Case Else.
                    Select Case ob.GetType.Name
                        Case "InkCanvas"
                            ' Plain ink layers stay fixed in place, while image and video layers
                            ' may be dragged with the hand cursor.
                            DragCanvas.SetCanBeDragged(ob, False)
                            CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                            ' ob is Object, so cursor is resolved by late binding at run time; a
                            ' child without a Cursor property would throw here.
                            ob.cursor = GetPsCursor(PsCursor.Hand)
                        Case "InkCanImage", "InkCanVideo"
                            DragCanvas.SetCanBeDragged(ob, True)
                            CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                            ob.cursor = GetPsCursor(PsCursor.Hand)
                        Case "CtrlTextBox"
                            DragCanvas.SetCanBeDragged(ob, True)
                            CType(ob, CtrlTextBox).CurMode = "arrow"
                        ' Select Case stops at the first matching Case, so a CtrlTextBox is
                        ' handled by the branch above. This branch serves the two MP3 controls,
                        ' keeping them draggable with the hand cursor.
                        Case "CtrlTextBox", "CtrlMp3", "CTRLMP3New"
                            DragCanvas.SetCanBeDragged(ob, True)
                            ob.cursor = GetPsCursor(PsCursor.Hand)
                        Case "PlayerElment"
                            ' Dragging is set on ActMP, the active player, not on ob: a maximized
                            ' player is pinned, otherwise it can be dragged. The mode string still
                            ' goes to ob.
                            If ActMP IsNot Nothing Then
                                If ActMP.isMax Then
                                    DragCanvas.SetCanBeDragged(ActMP, False)
                                Else
                                    DragCanvas.SetCanBeDragged(ActMP, True)
                                End If
                            End If
                            CType(ob, PlayerElment).CurMode = "arrow"
                        ' The same rule applies to the active Flash control; its cursor is left
                        ' unchanged.
                        Case "CtrlFlash"
                            If ActFlash IsNot Nothing Then
                                If ActFlash.isMax Then
                                    DragCanvas.SetCanBeDragged(ActFlash, False)
                                Else
                                    DragCanvas.SetCanBeDragged(ActFlash, True)
                                End If
                            End If

                        Case Else
                            ' Any other child only shows the arrow and keeps its drag flag.
                            ob.cursor = Cursors.Arrow
                    End Select
                Next
            Case ModMain.opMode.Move
                ' Unlike arrow mode, this loop includes child 0. No child may be dragged by
                ' DragCanvas here; each one instead shows the move cursor or gets a mode string.
                For i = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(i)
                    Select Case ob.GetType.Name
                        Case "InkCanvas"
                            DragCanvas.SetCanBeDragged(ob, False)
                            CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                            ob.cursor = GetPsCursor(PsCursor.MoveObj)
                        Case "CtrlTextBox"
                            DragCanvas.SetCanBeDragged(ob, False)
                            CType(ob, CtrlTextBox).CurMode = "move"
                        ' As in arrow mode, CtrlTextBox never reaches this branch. Image and video
                        ' layers get the move cursor but keep whatever EditingMode they had.
                        Case "CtrlTextBox", "CtrlMp3", "InkCanImage", "InkCanVideo", "CTRLMP3New"
                            DragCanvas.SetCanBeDragged(ob, False)
                            ob.cursor = GetPsCursor(PsCursor.MoveObj)
                        ' The player receives "arrow", not a move string.
                        Case "PlayerElment"
                            DragCanvas.SetCanBeDragged(ob, False)
                            CType(ob, PlayerElment).CurMode = "arrow"
                        Case "CtrlFlash"
                            DragCanvas.SetCanBeDragged(ob, False)

                        Case Else
                            ob.cursor = GetPsCursor(PsCursor.MoveObj)
                    End Select

                Next
            Case ModMain.opMode.Selection
                For i = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(i)
                    ' IndexOf("Ink") is case-sensitive and matches any type name containing Ink,
                    ' such as InkCanvas, InkCanImage and InkCanVideo. The CType that follows needs
                    ' each of them to be an InkCanvas.
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        ' Each ink layer switches to stroke selection and is pinned so a drag
                        ' selects instead of moving the layer.
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.Select
                        ob.cursor = GetPsCursor(PsCursor.Selection)
                    ElseIf ob.GetType.Name = "PlayerElment" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, PlayerElment).CurMode = "select"
                    ElseIf ob.GetType.Name = "CtrlFlash" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                    ElseIf ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        ' The player and the text box both receive "select", while the Flash
                        ' control is only pinned.
                        CType(ob, CtrlTextBox).CurMode = "select"
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
            Case ModMain.opMode.Pen
                ' Ink layers collect strokes with the pen cursor; their drag flag is left as the
                ' previous mode set it.
                For PenNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(PenNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.Ink
                        ob.cursor = GetPsCursor(PsCursor.Pen)
                    ElseIf ob.GetType.Name = "PlayerElment" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, PlayerElment).CurMode = "pen"
                    ElseIf ob.GetType.Name = "CtrlFlash" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                    ElseIf ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, CtrlTextBox).CurMode = "pen"
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
                ' oCtrlCanVideo on the main window sits outside this canvas, so when it exists it
                ' is told about the pen separately.
                If mMWin.oCtrlCanVideo IsNot Nothing Then
                    mMWin.oCtrlCanVideo.CurMode = "pen"
                End If
            ' Pencil repeats the pen setup with only a different cursor; players and text boxes
            ' still receive "pen".
            Case ModMain.opMode.Pencil
                For PenNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(PenNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.Ink
                        ob.cursor = GetPsCursor(PsCursor.Pencil)
                    ElseIf ob.GetType.Name = "PlayerElment" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, PlayerElment).CurMode = "pen"
                    ElseIf ob.GetType.Name = "CtrlFlash" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                    ElseIf ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, CtrlTextBox).CurMode = "pen"
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
                If mMWin.oCtrlCanVideo IsNot Nothing Then
                    mMWin.oCtrlCanVideo.CurMode = "pen"
                End If
            ' zineng also inks but shows the highlighter cursor, and unlike pen and pencil it does
            ' not update oCtrlCanVideo.
            Case ModMain.opMode.zineng
                For zinengNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(zinengNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.Ink
                        ob.cursor = GetPsCursor(PsCursor.PenHL)
                    ElseIf ob.GetType.Name = "PlayerElment" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, PlayerElment).CurMode = "pen"
                    ElseIf ob.GetType.Name = "CtrlFlash" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                    ElseIf ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, CtrlTextBox).CurMode = "pen"
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next

            Case ModMain.opMode.PenHL, ModMain.opMode.ShpLine, ModMain.opMode.ShpRectangle, ModMain.opMode.ShpEllipse, ModMain.opMode.ShpCircle, ModMain.opMode.ShpCircle2, ModMain.opMode.ShpCircle3, ModMain.opMode.ShpRegPolygon, ModMain.opMode.ShpCoordinate, ModMain.opMode.ShpParallelogram, ModMain.opMode.ShpSquare, ModMain.opMode.ShpTriangle
                ' Each ink layer inks with the highlighter, or stops inking for a shape tool.
                For Each ob In myDrapCan0.Children
                    ' Children whose type name lacks "Ink" are skipped and keep their previous
                    ' drag flag and cursor.
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then SetControlCursor(ob)
                Next
            Case ModMain.opMode.multipen

            Case ModMain.opMode.Bezier
                ' Bezier, ellipse and line turn ink collection off, so the ink layers record no
                ' strokes while the tool cursor is shown. Other children only get the arrow and
                ' keep their drag flags.
                For curveNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(curveNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                        ob.cursor = GetPsCursor(PsCursor.Curve)
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
            Case ModMain.opMode.Ellipse
                For elipseNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(elipseNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                        ob.cursor = GetPsCursor(PsCursor.Ellipse)
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
            Case ModMain.opMode.Line
                For lineNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(lineNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                        ob.cursor = GetPsCursor(PsCursor.Line)
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
            Case ModMain.opMode.Rect
                ' Rect matches those three tools but also pins each ink layer against dragging.
                For rectNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(rectNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                        ob.cursor = GetPsCursor(PsCursor.Rect)
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
            Case ModMain.opMode.ErasePoint
                ' For point erasing, ink layers use EraseByPoint. The mode strings differ by
                ' control, "EraseByPoint" for the player and "earsepoint" for the text box, and
                ' are passed exactly as written.
                For PointEraseNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(PointEraseNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.EraseByPoint
                        ob.cursor = GetPsCursor(PsCursor.ErasePoint)

                    ElseIf ob.GetType.Name = "PlayerElment" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, PlayerElment).CurMode = "EraseByPoint"

                    ElseIf ob.GetType.Name = "CtrlFlash" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                    ElseIf ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, CtrlTextBox).CurMode = "earsepoint"
                    Else
                        ob.cursor = Cursors.Arrow
                    End If

                Next


            Case ModMain.opMode.EraseStroke
                ' Stroke erasing mirrors point erasing, with "EraseByStroke" for the player and
                ' "earsestroke" for the text box.
                For StrokeEraseNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(StrokeEraseNum)
                    If ob.GetType.Name.IndexOf("Ink") >= 0 Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.EraseByStroke
                        ob.cursor = GetPsCursor(PsCursor.EraseStroke)

                    ElseIf ob.GetType.Name = "PlayerElment" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, PlayerElment).CurMode = "EraseByStroke"


                    ElseIf ob.GetType.Name = "CtrlFlash" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                    ElseIf ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, CtrlTextBox).CurMode = "earsestroke"
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next

                ' As with the pen, the video control outside the canvas gets the stroke-erase
                ' string.
                If mMWin.oCtrlCanVideo IsNot Nothing Then
                    mMWin.oCtrlCanVideo.CurMode = "earsestroke"
                End If


            Case ModMain.opMode.EraseObject
                ' The loop starts at 1, so child 0 keeps its previous state. Every other child
                ' shows the stroke-erase cursor; ink, image and video layers stop inking, and the
                ' listed types may not be dragged.
                For ObjectEraseNum = 1 To myDrapCan0.Children.Count - 1

                    ob = myDrapCan0.Children.Item(ObjectEraseNum)

                    Select Case ob.GetType.Name
                        Case "InkCanvas"
                            DragCanvas.SetCanBeDragged(ob, False)
                            CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                            ob.cursor = GetPsCursor(PsCursor.EraseStroke)
                        Case "InkCanImage", "InkCanVideo"
                            DragCanvas.SetCanBeDragged(ob, False)
                            CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                            ob.cursor = GetPsCursor(PsCursor.EraseStroke)
                        Case "CtrlTextBox", "CtrlMp3", "CTRLMP3New"
                            DragCanvas.SetCanBeDragged(ob, False)
                            ob.cursor = GetPsCursor(PsCursor.EraseStroke)
                        Case Else
                            ob.cursor = GetPsCursor(PsCursor.EraseStroke)
                    End Select


                Next
            Case ModMain.opMode.Fill
                ' Fill works on the background layer BackInkCan0 rather than myDrapCan0, and sets
                ' its cursor once for the whole layer.
                BackInkCan0.Cursor = GetPsCursor(PsCursor.Fill)
                For FillNum = 0 To BackInkCan0.Children.Count - 1
                    ob = BackInkCan0.Children.Item(FillNum)
                    ' Children whose type name starts with "sp" (position 0, case-sensitive) are
                    ' treated as BaseSp shapes. Assigning Fill to a SolidColorBrush variable needs
                    ' the shape's brush to be Nothing or a SolidColorBrush.
                    If ob.GetType.Name.IndexOf("sp") = 0 Then
                        sBrush = CType(ob, BaseSp).Fill
                        If sBrush Is Nothing Then
                            ' In WPF a shape with a null Fill is not hit inside its outline.
                            ' Giving it a brush with alpha 3 out of 255 keeps it almost invisible
                            ' while its interior can take clicks.
                            CType(ob, BaseSp).Fill = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(3, 10, 9, 8))
                        Else
                            cc = sBrush.Color
                            ' Color equality compares all four channels, so only exactly
                            ' Colors.Transparent (#00FFFFFF) is replaced. A zero-alpha color with
                            ' other RGB values, or any partly visible fill, is kept.
                            If cc = Colors.Transparent Then
                                CType(ob, BaseSp).Fill = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(3, 10, 9, 8))
                            End If
                        End If
                    Else
                        ' Children that are not shapes only get the arrow.
                        ob.cursor = Cursors.Arrow
                    End If

                Next

            Case ModMain.opMode.Zoom, ModMain.opMode.Rotation, ModMain.opMode.Rotate
                ' Zoom and both rotation modes act only on image and video layers, which stop
                ' inking, are pinned and show the zoom cursor. Every other child shows the arrow,
                ' with its editing mode and drag flag left untouched.
                For scxzoomNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(scxzoomNum)
                    If ob.GetType.Name = "InkCanImage" Or ob.GetType.Name = "InkCanVideo" Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                        DragCanvas.SetCanBeDragged(ob, False)
                        ob.cursor = GetPsCursor(PsCursor.ScxZoom)
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next
            Case ModMain.opMode.BlackPointer
                ' Every child ends with the arrow cursor; image and video layers are also pinned
                ' and stop inking.
                For BlackpointerNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(BlackpointerNum)
                    If ob.GetType.Name = "InkCanImage" Or ob.GetType.Name = "InkCanVideo" Then
                        CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                        DragCanvas.SetCanBeDragged(ob, False)
                        ob.cursor = Cursors.Arrow
                    Else
                        ob.cursor = Cursors.Arrow
                    End If
                Next

            Case ModMain.opMode.Text
                ' Text mode touches only text boxes, pinning them and putting them into "text"
                ' mode; every other child keeps the state the previous mode gave it.
                For TextNum = 0 To myDrapCan0.Children.Count - 1
                    ob = myDrapCan0.Children.Item(TextNum)
                    If ob.GetType.Name = "CtrlTextBox" Then
                        DragCanvas.SetCanBeDragged(ob, False)
                        CType(ob, CtrlTextBox).CurMode = "text"
                    End If
                Next
        End Select
    End Sub
End Class
