' Draws a circle whose diameter runs between Pt(0) and Pt(1), so the two draggable SpPoint handles
' sit at opposite ends of it rather than at a centre and a rim. Handles follow the same cycle as
' the other shapes. A press sets bolMoving, captures the mouse and raises CtrlChangeBegin. Each
' move writes the pointer into point 0 or 1, chosen by the handle's tag, and redraws. Release
' clears the flag, stores the shape in CuSp, re-places the handles and raises CtrlChangeEnd, while
' Move, Rota and the add and remove methods keep the shape and its two handles together on
' CanParent.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Public Class spCircle2
    Inherits BaseSp

    ''' <summary>
    ''' Set by a handle press and cleared on release; pointer moves outside that window are ignored.
    ''' </summary>
    Private bolMoving As Boolean

    ''' <summary>
    ''' Initialised after MyBase.New returns, so each handle gets the CanParent set up by the base
    ''' constructor.
    ''' </summary>
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)

    Public Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        'Khởi tạo 2 Points: 1 điểm chính + 1 điểm phụ
        Ctr1.Tag = "c1"
        ' Tags c1 and c2 map a handle to point index 0 or 1 in the move handler.
        Ctr2.Tag = "c2"

        'Thêm sự kiện cho 2 point
        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        ' One set of handlers serves both handles; the sender identifies which one is being
        ' dragged.
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub

    Protected Overrides ReadOnly Property DefiningGeometry() As Geometry
        Get
            '------------------------đoạn code xác định các nét vẽ
            Dim gmtCircle As New EllipseGeometry()
            ' Half of Dist2Point between the two ends.
            Dim r As Double = Dist2Point(Pt(0), Pt(1)) / 2
            ' The centre is the exact midpoint, so the circle passes through both ends: (10,10)
            ' and (15,20) give centre (12.5,15).
            Dim ctr As Point = New Point((Pt(1).X + Pt(0).X) / 2, (Pt(1).Y + Pt(0).Y) / 2)
            ' Moving either end shifts the centre as well as the size: with the first end at
            ' (10,10), dragging the second from (15,20) to (20,30) moves the centre from (12.5,15)
            ' to (15,20).
            gmtCircle.Center = ctr
            gmtCircle.RadiusX = r
            gmtCircle.RadiusY = r

            Return gmtCircle
        End Get
    End Property

    Public Overrides Sub RemoveCtrlPoint()
        ' Takes only the handles off the canvas; the circle itself stays.
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
    End Sub

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            ' Handles are put back on the two ends before being shown, since the points may have
            ' moved while they were hidden.
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)

            Ctr1.Visibility = Visibility.Visible
            Ctr2.Visibility = Visibility.Visible
        Else
            ' Hidden leaves the handles in the canvas children, so a later show needs no re-add.
            Ctr1.Visibility = Visibility.Hidden
            Ctr2.Visibility = Visibility.Hidden
        End If
    End Sub
    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)

        ' Shifts every stored point by the same offset, so the two ends keep their relative
        ' position; the handles are then moved onto the new ends.
        For i As Int16 = 0 To pts.Count - 1
            Dim ptNew As New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = ptNew
        Next
        InvalidateVisual()
        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = Pt(1)
    End Sub

    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        ' Adding the shape first puts its handles later in the children, so they draw above it at
        ' equal ZIndex.
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)

        If bolShowCtrl Then ShowCtrlPoint(True)
    End Sub

    Public Overrides Sub RemoveFromParent()

        ' Handles go first, then the shape itself.
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Me)
    End Sub

    Public Overrides Sub Rota(ByVal A As Double)
        ' Each call swaps in a fresh transform, so the angle does not accumulate, and the stored
        ' points themselves are not rotated.
        Dim rotation As New RotateTransform(A)
        ' Only the shape rotates about its own centre; the handles share the transform but keep
        ' their own origin.
        Me.RenderTransformOrigin = New Point(0.5, 0.5)

        Me.RenderTransform = rotation
        Ctr1.RenderTransform = rotation
        Ctr2.RenderTransform = rotation
    End Sub


#Region "Sự kiện xử lý trên các ctrl point"

    Public Delegate Sub CtrlChangeBeginEventHandler(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Delegate Sub CtrlChangeEndEventHandler(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Event CtrlChangeBegin As CtrlChangeBeginEventHandler
    Public Event CtrlChangeEnd As CtrlChangeEndEventHandler

    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = True
        Dim myShape As Shape = CType(sender, Shape)
        ' Capture keeps the drag's move and release events on this handle even if the pointer
        ' outruns it.
        myShape.CaptureMouse()
        ' Listeners get the live pts object, so any copy of the starting points must be taken
        ' here.
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub

    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim ctr As SpPoint = CType(sender, SpPoint)
        ' Canvas-relative position, so it can go straight into a point and a handle centre.
        Dim ptMouse As Point = e.GetPosition(CanParent)

        If bolMoving Then
            Select Case ctr.Tag.ToString
                Case "c1"
                    SetPoint(0, ptMouse)
                    ctr.CenterPt = ptMouse

                Case "c2"
                    SetPoint(1, ptMouse)
                    ctr.CenterPt = ptMouse

                Case Else
            End Select
            ' Triggers a new render that re-reads DefiningGeometry, recomputing centre and radius
            ' from both ends.
            InvalidateVisual()
        End If
    End Sub


    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim myShape As Shape = CType(sender, Shape)
        myShape.ReleaseMouseCapture()

        CuSp = Me
        ' This also snaps both handles back onto the stored ends after the drag.
        ShowCtrlPoint(True) 'Thêm vào để giữ khoi đang chọn khi nhả chuột
        RaiseEvent CtrlChangeEnd(Me, pts)

    End Sub

#End Region


End Class
