' Draws a parallelogram from three stored vertices, deriving the fourth as Pt(2) minus (Pt(1)
' minus Pt(0)) each time it is needed. It also draws a dot for one stored point and a segment for
' two. Four SpPoint handles edit it. Dragging one of the first three moves that vertex and
' re-derives the fourth. Dragging the fourth, blue handle translates all three stored vertices by
' the pointer's step since the last event. As in the ellipse, a press starts a drag and raises
' CtrlChangeBegin, and release ends it, sets CuSp, re-shows the handles and raises CtrlChangeEnd.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Controls

Public Class spParallelogram
    Inherits BaseSp

    Private bolMoving As Boolean
    ''' <summary>
    ''' Pointer position in canvas coordinates from the previous press or move. It is used only to
    ''' compute incremental steps when dragging Ctr4.
    ''' </summary>
    Private op As Windows.Point
    ''' <summary>
    ''' VB runs these initializers after MyBase.New, so they see the CanParent value the base
    ''' constructor left.
    ''' </summary>
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)
    Private Ctr3 As New SpPoint(CanParent)
    Private Ctr4 As New SpPoint(CanParent)
    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        ' Round caps make the one-point case, a zero-length line, render as a visible dot and
        ' round the ends of the two-point segment.
        Me.StrokeStartLineCap = PenLineCap.Round
        Me.StrokeEndLineCap = PenLineCap.Round
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Ctr3.Tag = "c3"
        Ctr4.Tag = "c4"
        ' Ctr4 has distinct colours because it is the translate handle, not a vertex handle.
        Ctr4.Stroke = Brushes.Blue
        Ctr4.Fill = Brushes.LightSteelBlue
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
            Dim streamGeometryContext As StreamGeometryContext


            Dim g As PathGeometry = New PathGeometry
            ' Covers only one, two or three points. For zero points or more than three, an empty
            ' PathGeometry is returned and nothing is drawn.
            Select Case pts.Count
                Case 1
                    Dim p1 As System.Windows.Point = Pt(0)
                    g.AddGeometry(New LineGeometry(p1, p1))
                Case 2
                    Dim p1 As System.Windows.Point = Pt(0)
                    Dim p2 As System.Windows.Point = Pt(1)
                    g.AddGeometry(New LineGeometry(p1, p2))
                Case 3
                    Dim p1 As System.Windows.Point = CType(pts(0), System.Windows.Point)
                    Dim p2 As System.Windows.Point = CType(pts(1), System.Windows.Point)
                    Dim p3 As System.Windows.Point = CType(pts(2), System.Windows.Point)
                    ' For p1=(0,0), p2=(40,0) and p3=(60,30), p4 is (20,30), so the edge p4→p3
                    ' runs parallel to and as long as p1→p2.
                    Dim p4 As New System.Windows.Point(p3.X - (p2.X - p1.X), p3.Y - (p2.Y - p1.Y))
                    Dim streamGeometry As StreamGeometry = New StreamGeometry
                    streamGeometryContext = streamGeometry.Open()
                    ' Starts a filled, closed figure so the edge back from p4 to p1 is drawn. Each
                    ' LineTo is stroked without smooth joins.
                    streamGeometryContext.BeginFigure(p1, True, True)
                    streamGeometryContext.LineTo(p2, True, False)
                    streamGeometryContext.LineTo(p3, True, False)
                    streamGeometryContext.LineTo(p4, True, False)
                    streamGeometryContext.Close()
                    g.AddGeometry(streamGeometry)
            End Select
            Return g
        End Get
    End Property

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)
            Ctr3.CenterPt = Pt(2)
            ' The fourth handle is placed at the derived vertex, not a stored one, and this needs
            ' at least three stored points.
            Ctr4.CenterPt = New Windows.Point(Pt(2).X - (Pt(1).X - Pt(0).X), Pt(2).Y - (Pt(1).Y - Pt(0).Y))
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

    Public Overrides Sub RemoveCtrlPoint()
        ' Removes only the handles, leaving the shape on the canvas.
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
    End Sub

    Public Overrides Sub Move(ByVal x As Double, y As Double)
        Dim iPt As Windows.Point
        ' Adds the offset to every stored point. The derived fourth corner is then recomputed from
        ' the moved points, so it moves by the same amount.
        For i As Int16 = 0 To pts.Count - 1
            iPt = New Windows.Point(CDbl(pts(i).x + x), CDbl(pts(i).y + y))
            pts(i) = iPt
        Next
        InvalidateVisual()
        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = Pt(1)
        Ctr3.CenterPt = Pt(2)
        Ctr4.CenterPt = New Windows.Point(Pt(2).X - (Pt(1).X - Pt(0).X), Pt(2).Y - (Pt(1).Y - Pt(0).Y))
    End Sub


    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        ' The shape goes in first, so its handles, added after it, are drawn above it.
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
        ' One RotateTransform is shared by the shape and its handles. Each call replaces the
        ' previous angle rather than adding to it, and the shape turns about the centre of its
        ' bounds.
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
        ' Capture keeps move and release events coming to this handle even when the pointer leaves
        ' it.
        ctr.CaptureMouse()
        ' Storing the press position lets the first Ctr4 move compute its step from here rather
        ' than from a stale position.
        op = e.GetPosition(CanParent)
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub


    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim ctr As SpPoint = sender
        Dim mPt As Windows.Point = e.GetPosition(CanParent)
        Dim x, y As Double
        If bolMoving Then
            Select Case ctr.Tag.ToString
                    'Pt4= Pt3-(Pt2-Pt1)
                Case "c1"
                    ' Moving any of the first three vertices changes the parallelogram's shape, so
                    ' only that handle and the derived fourth handle need repositioning.
                    SetPoint(0, mPt)
                    P4 = New Windows.Point(Pt(2).X - (Pt(1).X - Pt(0).X), Pt(2).Y - (Pt(1).Y - Pt(0).Y))
                    ctr.CenterPt = Pt(0)
                    Ctr4.CenterPt = P4
                Case "c2"
                    SetPoint(1, mPt)
                    P4 = New Windows.Point(Pt(2).X - (Pt(1).X - Pt(0).X), Pt(2).Y - (Pt(1).Y - Pt(0).Y))
                    ctr.CenterPt = Pt(1)
                    Ctr4.CenterPt = P4
                Case "c3"
                    SetPoint(2, mPt)
                    P4 = New Windows.Point(Pt(2).X - (Pt(1).X - Pt(0).X), Pt(2).Y - (Pt(1).Y - Pt(0).Y))
                    ctr.CenterPt = Pt(2)
                    Ctr4.CenterPt = P4
                Case "c4"
                    ' The step since the last event is used, not the step from the press. With
                    ' op=(100,100) and the pointer at (105,97), every vertex shifts by (5,-3).
                    x = mPt.X - op.X
                    y = mPt.Y - op.Y
                    P1 = New Windows.Point(pts(0).X + x, pts(0).y + y)
                    pts(0) = P1
                    P2 = New Windows.Point(pts(1).X + x, pts(1).y + y)
                    pts(1) = P2
                    P3 = New Windows.Point(pts(2).X + x, pts(2).y + y)
                    SetPoint(2, P3)
                    ' Updating op makes the next step incremental, so no movement is counted
                    ' twice.
                    op = mPt
                    ' The translate handle sits exactly on the pointer, and the other handles
                    ' follow the shifted vertices.
                    ctr.CenterPt = mPt
                    Ctr1.CenterPt = P1
                    Ctr2.CenterPt = P2
                    Ctr3.CenterPt = P3
            End Select
            ' Requests a new render so the outline is redrawn from the changed points.
            InvalidateVisual()
        End If
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim ctr As Shape = sender
        ctr.ReleaseMouseCapture()
        ' When a drag ends, this shape becomes CuSp and all handles are re-placed from the final
        ' points, including the derived fourth one.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub

End Class
