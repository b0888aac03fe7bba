' Draws an axis-aligned rectangle from two opposite corners, Pt(0) and Pt(1), and keeps the other
' two corners in pts(2) and pts(3), each with a draggable SpPoint handle. Dragging c1 or c2 moves
' that corner with the other defining corner fixed and recomputes the derived corners. Dragging c3
' moves the whole rectangle at its current size, and dragging c4 moves the corner at Pt(0).X and
' Pt(1).Y. All four handles share one drag cycle: a press sets bolMoving, captures the mouse and
' raises CtrlChangeBegin; each move rewrites points and handle centres, then redraws; release
' clears the flag, stores the shape in CuSp, re-places the handles and raises CtrlChangeEnd.
' Because the geometry getter assigns pts(2) and pts(3), pts must already hold four entries.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class spRectangle
    Inherits BaseSp

    ''' <summary>
    ''' True from a handle press to its release; moves outside that window leave the points alone.
    ''' </summary>
    Private bolMoving As Boolean

    ''' <summary>
    ''' Built after MyBase.New returns, so each handle receives the CanParent the base constructor
    ''' left.
    ''' </summary>
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)
    Private Ctr3 As New SpPoint(CanParent)
    Private Ctr4 As New SpPoint(CanParent)

    Public Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        '------------------------đoạn code khởi tạo
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Ctr3.Tag = "c3"
        ' Tags c1 to c4 choose the branch in the move handler; c1 and c2 are the defining corners,
        ' c3 and c4 the derived ones.
        Ctr4.Tag = "c4"

        ' Ctr3 gets its own colours; it is the handle whose drag moves the rectangle without
        ' resizing it.
        Ctr3.Stroke = Brushes.Blue
        Ctr3.Fill = Brushes.LightBlue

        'Thêm sự kiện cho 4 điểm vẽ
        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        ' All four handles share these handlers and are told apart by their tag.
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr3.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr3.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr3.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr4.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr4.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr4.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub

    Protected Overrides ReadOnly Property DefiningGeometry() As Geometry
        Get
            '------------------------đoạn code xác định các nét vẽ
            Dim gmtRectangle As New RectangleGeometry()
            ' Rect(Point, Point) builds the smallest rectangle holding both points, so either
            ' corner may lie left of or above the other; radii of 0 give square corners.
            gmtRectangle.Rect = New Rect(Pt(0), Pt(1))
            gmtRectangle.RadiusX = 0
            gmtRectangle.RadiusY = 0
            ' Rendering also rewrites the two derived corners. With Pt(0) at (10,20) and Pt(1) at
            ' (50,60), pts(2) becomes (50,20) and pts(3) becomes (10,60), so they follow any
            ' change to the defining corners by the next render.
            pts(2) = New Point(Pt(1).X, Pt(0).Y)
            pts(3) = New Point(Pt(0).X, Pt(1).Y)

            Return gmtRectangle
        End Get
    End Property

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            ' Ctr3 and Ctr4 are placed from Pt(0) and Pt(1) directly, matching the corners
            ' DefiningGeometry derives.
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)
            Ctr3.CenterPt = New Point(Pt(1).X, Pt(0).Y)
            Ctr4.CenterPt = New Point(Pt(0).X, Pt(1).Y)

            Ctr1.Visibility = Visibility.Visible
            Ctr2.Visibility = Visibility.Visible
            Ctr3.Visibility = Visibility.Visible
            Ctr4.Visibility = Visibility.Visible

        Else
            ' Hidden keeps all four handles on the canvas for a later show.
            Ctr1.Visibility = Visibility.Hidden
            Ctr2.Visibility = Visibility.Hidden
            Ctr3.Visibility = Visibility.Hidden
            Ctr4.Visibility = Visibility.Hidden

        End If
    End Sub

    Public Overrides Sub RemoveCtrlPoint()
        ' Removes only the handles; the rectangle stays on the canvas.
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
    End Sub

    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)

        ' Shifts all stored points, derived corners included, by one offset, then puts each handle
        ' on its point.
        For i As Int16 = 0 To pts.Count - 1
            Dim ptNew As New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = ptNew
        Next
        InvalidateVisual()
        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = Pt(1)
        Ctr3.CenterPt = Pt(2)
        Ctr4.CenterPt = Pt(3)
    End Sub

    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        ' The rectangle goes in first, so its handles follow it in the children and draw above it
        ' at equal ZIndex.
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)
        CanParent.Children.Add(Ctr3)
        CanParent.Children.Add(Ctr4)

        If bolShowCtrl Then ShowCtrlPoint(True)
    End Sub

    Public Overrides Sub RemoveFromParent()
        ' Handles are removed before the rectangle itself.
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
        CanParent.Children.Remove(Me)

    End Sub

    Public Overrides Sub Rota(ByVal A As Double)
        ' A new transform replaces the last one, so A is an absolute angle. The points are not
        ' rotated, so later drags work in unrotated coordinates.
        Dim rotation As New RotateTransform(A)
        ' The centre origin is set on the rectangle only; the handles turn about their own origin.
        Me.RenderTransformOrigin = New Point(0.5, 0.5)

        Me.RenderTransform = rotation
        Ctr1.RenderTransform = rotation
        Ctr2.RenderTransform = rotation
        Ctr3.RenderTransform = rotation
        Ctr4.RenderTransform = rotation
    End Sub


#Region "Sự kiện xử lý trên các ctrl point"

    Public Delegate Sub CtrlChangeBeginEventHandler(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Delegate Sub CtrlChangeEndEventHandler(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Event CtrlChangeBegin As CtrlChangeBeginEventHandler

    Public Event CtrlChangeEnd As CtrlChangeEndEventHandler  'thêm

    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = True
        Dim myShape As Shape = CType(sender, Shape)
        ' Capture keeps move and release events on the pressed handle while the pointer is outside
        ' it.
        myShape.CaptureMouse()

        ' pts is passed as the same object the drag then changes, so a listener must copy it here
        ' to keep the starting corners.
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub

    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim ctr As SpPoint = CType(sender, SpPoint)
        ' Canvas-relative position, used directly as a point and as a handle centre.
        Dim ptMouse As Point = e.GetPosition(CanParent)

        If bolMoving Then
            Select Case ctr.Tag.ToString
                Case "c1"
                    ' For c1 the pointer becomes pts(0) while Pt(1) stays put. P3 takes Pt(1).X
                    ' with the pointer's Y, and P4 takes Pt(0).X with Pt(3).Y.
                    pts(0) = ptMouse
                    P3 = New Point(Pt(1).X, ptMouse.Y)
                    P4 = New Point(Pt(0).X, Pt(3).Y)

                    SetPoint(2, P3)
                    SetPoint(3, P4)

                    ctr.CenterPt = Pt(0)
                    Ctr3.CenterPt = P3
                    Ctr4.CenterPt = P4

                Case "c2"
                    ' For c2 the pointer becomes pts(1) with Pt(0) fixed, and the derived corners
                    ' are rebuilt from Pt(0) and the pointer: with Pt(0) at (10,20) and the
                    ' pointer at (70,90), P3 is (70,20) and P4 is (10,90).
                    pts(1) = ptMouse

                    P3 = New Point(ptMouse.X, Pt(0).Y)
                    P4 = New Point(Pt(0).X, ptMouse.Y)

                    SetPoint(2, P3)
                    SetPoint(3, P4)

                    Ctr3.CenterPt = P3
                    Ctr4.CenterPt = P4

                    ctr.CenterPt = Pt(1)

                Case "c3"
                    ' For c3 the whole rectangle moves with its width and height kept, and Pt(0)
                    ' and Pt(1) are read before being overwritten. With Pt(0) at (10,20), Pt(1) at
                    ' (50,60) and the pointer at (100,100), P1 is (60,100), P2 is (100,140) and P4
                    ' is (60,140).
                    P1 = New Point(ptMouse.X - (Pt(1).X - Pt(0).X), ptMouse.Y)
                    P2 = New Point(ptMouse.X, ptMouse.Y + (Pt(1).Y - Pt(0).Y))
                    P4 = New Point(ptMouse.X - (Pt(1).X - Pt(0).X), ptMouse.Y + (Pt(1).Y - Pt(0).Y))

                    pts(0) = P1
                    pts(1) = P2
                    SetPoint(2, ptMouse)
                    SetPoint(3, P4)

                    ctr.CenterPt = ptMouse
                    Ctr1.CenterPt = P1
                    Ctr2.CenterPt = P2
                    Ctr4.CenterPt = P4
                Case "c4"
                    ' For c4 the pointer's X replaces the X of pts(0) and its Y replaces the Y of
                    ' pts(1), while Pt(1).X and Pt(0).Y stay. With Pt(0) at (10,20), Pt(1) at
                    ' (50,60) and the pointer at (0,80), P1 is (0,20) and P2 is (50,80).
                    P1 = New Point(ptMouse.X, Pt(0).Y)
                    P2 = New Point(Pt(1).X, ptMouse.Y)

                    pts(0) = P1
                    pts(1) = P2

                    ' pts(2) and Ctr3 are not touched here; DefiningGeometry rewrites pts(2) on
                    ' the redraw, and the release handler re-places Ctr3.
                    SetPoint(3, ptMouse)
                    ctr.CenterPt = ptMouse
                    Ctr1.CenterPt = P1
                    Ctr2.CenterPt = P2
            End Select
            ' The redraw re-reads DefiningGeometry, which rebuilds the rectangle from Pt(0) and
            ' Pt(1) and rewrites pts(2) and pts(3).
            InvalidateVisual()
        End If
    End Sub


    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim myShape As Shape = CType(sender, Shape)
        myShape.ReleaseMouseCapture()

        CuSp = Me

        ShowCtrlPoint(True) 'Thêm vào để giữ khoi đang chọn khi nhả chuột

        ' Raised last, after the handles are resynced, with the same pts object passed at the
        ' start of the drag.
        RaiseEvent CtrlChangeEnd(Me, pts)

    End Sub

#End Region

End Class
