' Draws an axis-aligned ellipse inside the box whose opposite corners are Pt(0) and Pt(1), with
' four SpPoint handles on the canvas for editing it. pts carries four entries: the two defining
' corners plus the other two corners, which DefiningGeometry and the drag handler keep in step.
' Pressing a handle captures the mouse and raises CtrlChangeBegin. Each move rewrites pts and the
' handle centres, then redraws. Release frees the capture, assigns this shape to CuSp, re-shows
' the handles and raises CtrlChangeEnd.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Controls

Public Class spEllipse
    Inherits BaseSp

    ''' <summary>
    ''' True only between a left-button press and release on a handle, so plain mouse movement over
    ''' a handle changes nothing.
    ''' </summary>
    Private bolMoving As Boolean
    ''' <summary>
    ''' VB runs field initializers after MyBase.New, so each handle receives the CanParent value the
    ''' base constructor left behind.
    ''' </summary>
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)
    Private Ctr3 As New SpPoint(CanParent)
    Private Ctr4 As New SpPoint(CanParent)
    ''' <summary>
    ''' Both events pass the live pts list itself, so handlers see later edits to it.
    ''' </summary>
    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Ctr3.Tag = "c3"
        Ctr4.Tag = "c4"
        ' Ctr3 gets distinct colours because dragging it moves the whole ellipse rather than
        ' resizing it.
        Ctr3.Stroke = Brushes.Blue
        Ctr3.Fill = Brushes.LightBlue
        ' Every handle shares the same three handlers, which tell the handles apart by their Tag.
        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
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

    Protected Overrides ReadOnly Property DefiningGeometry() As System.Windows.Media.Geometry
        Get
            ' Pt(0) and Pt(1) are opposite bounding-box corners. For example, (10,20) and (50,80)
            ' give centre (30,50), RadiusX 20 and RadiusY 30, whichever corner lies to the left.
            Dim ellipse As System.Windows.Media.EllipseGeometry = New System.Windows.Media.EllipseGeometry
            Dim p1 As System.Windows.Point = Pt(0)
            Dim p2 As System.Windows.Point = Pt(1)
            ' The getter also rewrites the two remaining corners, here (50,20) and (10,80). It
            ' therefore assumes pts already holds at least four entries.
            pts(2) = New Windows.Point(Pt(1).X, Pt(0).Y)
            pts(3) = New Windows.Point(Pt(0).X, Pt(1).Y)
            ellipse.Center = New System.Windows.Point((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
            ellipse.RadiusX = Math.Abs(p1.X - p2.X) / 2
            ellipse.RadiusY = Math.Abs(p1.Y - p2.Y) / 2
            Return ellipse
        End Get
    End Property

    Public Overrides Sub RemoveCtrlPoint()
        ' Removes only the handles and leaves the ellipse on the canvas, unlike RemoveFromParent.
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
    End Sub

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            ' The handles are positioned from the two defining corners rather than from pts(2) and
            ' pts(3), so they are correct even before the geometry has been built.
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)
            Ctr3.CenterPt = New Windows.Point(Pt(1).X, Pt(0).Y)
            Ctr4.CenterPt = New Windows.Point(Pt(0).X, Pt(1).Y)
            Ctr1.Visibility = Windows.Visibility.Visible
            Ctr2.Visibility = Windows.Visibility.Visible
            Ctr3.Visibility = Windows.Visibility.Visible
            Ctr4.Visibility = Windows.Visibility.Visible
        Else
            Ctr1.Visibility = Windows.Visibility.Hidden
            Ctr2.Visibility = Windows.Visibility.Hidden
            Ctr3.Visibility = Windows.Visibility.Hidden
            Ctr4.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Public Overrides Sub Move(ByVal x As Double, y As Double)
        Dim iPt As Windows.Point
        ' Shifts every stored point by the same offset, so the size is kept. The handles are then
        ' moved onto the shifted points.
        For i As Int16 = 0 To pts.Count - 1
            iPt = New Windows.Point(CDbl(pts(i).x + x), CDbl(pts(i).y + y))
            pts(i) = iPt
        Next
        InvalidateVisual()
        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = Pt(1)
        Ctr3.CenterPt = Pt(2)
        Ctr4.CenterPt = Pt(3)
    End Sub

    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        ' The shape is added before its handles, so the handles come later in Children and draw on
        ' top of it.
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)
        CanParent.Children.Add(Ctr3)
        CanParent.Children.Add(Ctr4)
        If bolShowCtrl Then ShowCtrlPoint(True)
    End Sub


    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
        CanParent.Children.Remove(Me)
    End Sub
    Public Overrides Sub Rota(ByVal A As Double)
        ' A single RotateTransform instance is shared by the shape and all handles. Each call
        ' replaces the previous angle instead of adding to it. The shape pivots on the centre of
        ' its own bounds.
        Dim r As New RotateTransform(A)
        Me.RenderTransformOrigin = New Windows.Point(0.5, 0.5)
        Me.RenderTransform = r
        Ctr1.RenderTransform = r
        Ctr2.RenderTransform = r
        Ctr3.RenderTransform = r
        Ctr4.RenderTransform = r
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = True
        Dim ctr As Shape = sender
        ' Capturing the mouse keeps move events arriving on this small handle even after the
        ' pointer leaves it during a fast drag.
        ctr.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub


    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim ctr As SpPoint = sender
        Dim mPt As Windows.Point = e.GetPosition(CanParent)
        If bolMoving Then
            Select Case ctr.Tag.ToString
                Case "c1"
                    ' Moving corner 0 changes the top edge's y. The corner beside Pt(1) therefore
                    ' takes the new y, while the corner beside Pt(0) keeps its old bottom y from
                    ' Pt(3).
                    pts(0) = mPt
                    P3 = New Windows.Point(Pt(1).X, mPt.Y)
                    P4 = New Windows.Point(Pt(0).X, Pt(3).Y)
                    SetPoint(2, P3)
                    SetPoint(3, P4)
                    ctr.CenterPt = Pt(0)
                    Ctr3.CenterPt = P3
                    Ctr4.CenterPt = P4
                Case "c2"
                    ' Moving corner 1 defines the far corner. Pt(0) is fixed, and the other two
                    ' corners are rebuilt from the pointer and Pt(0).
                    pts(1) = mPt
                    P3 = New Windows.Point(mPt.X, Pt(0).Y)
                    P4 = New Windows.Point(Pt(0).X, mPt.Y)
                    SetPoint(2, P3)
                    SetPoint(3, P4)
                    Ctr3.CenterPt = P3
                    Ctr4.CenterPt = P4
                    ctr.CenterPt = Pt(1)
                Case "c3"
                    ' Translates the whole box so this corner lands on the pointer, keeping its
                    ' width and height. With Pt(0)=(10,20), Pt(1)=(50,80) and the pointer at
                    ' (100,30), the width is 40 and the height 60, so P1=(60,30), P2=(100,90) and
                    ' P4=(60,90).
                    P1 = New Windows.Point(mPt.X - (Pt(1).X - Pt(0).X), mPt.Y)
                    P2 = New Windows.Point(mPt.X, mPt.Y + (Pt(1).Y - Pt(0).Y))
                    P4 = New Windows.Point(mPt.X - (Pt(1).X - Pt(0).X), mPt.Y + (Pt(1).Y - Pt(0).Y))
                    pts(0) = P1
                    pts(1) = P2
                    SetPoint(2, mPt)
                    SetPoint(3, P4)
                    ctr.CenterPt = mPt
                    Ctr1.CenterPt = P1
                    Ctr2.CenterPt = P2
                    Ctr4.CenterPt = P4
                Case "c4"
                    ' Moves Pt(0)'s x and Pt(1)'s y to the pointer, so the opposite corner
                    ' (Pt(1).X, Pt(0).Y) stays put while this corner follows the mouse.
                    P1 = New Windows.Point(mPt.X, Pt(0).Y)
                    P2 = New Windows.Point(Pt(1).X, mPt.Y)
                    pts(0) = P1
                    pts(1) = P2
                    SetPoint(3, mPt)
                    ctr.CenterPt = mPt
                    Ctr1.CenterPt = P1
                    Ctr2.CenterPt = P2
            End Select
            ' Requests a new render so the ellipse is drawn again from the updated points.
            InvalidateVisual()
        End If
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim ctr As Shape = sender
        ctr.ReleaseMouseCapture()
        ' After any drag, this shape becomes CuSp and its handles are re-synchronised with the
        ' final points.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub

End Class
