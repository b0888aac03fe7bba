' Draws a closed, filled polygon through four or five stored vertices and lets the user reshape it
' by dragging one handle per vertex on the parent InkCanvas. Each handle carries a tag from c1 to
' c5 that maps to vertex index 0 to 4. The shared mouse handlers capture the pointer on press,
' write the pointer position into that vertex while the press flag is on, and release the pointer
' on button up. The geometry is rebuilt from the vertex list on each invalidation. The fifth
' handle is only positioned, shown, added or removed when the shape holds five points, and
' observers get the vertex list through the begin and end events around each drag.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media

Imports System.Windows.Shapes

Public Class spPolyon
    Inherits BaseSp
    ''' <summary>
    ''' Set on a handle's button press and cleared on release, and mouse moves only change a vertex
    ''' while it is True. One flag serves all five handles, which works because the pressed handle
    ''' holds mouse capture until release.
    ''' </summary>
    Private bolMoving As Boolean
    ''' <summary>
    ''' Handles for vertices 0 to 4. In VB, field initializers run after the MyBase.New call, so
    ''' they receive the CanParent value the base constructor leaves.
    ''' </summary>
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)
    Private Ctr3 As New SpPoint(CanParent)
    Private Ctr4 As New SpPoint(CanParent)
    Private Ctr5 As New SpPoint(CanParent)

    Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        ' These tags are what ctr_PreviewMouseMove switches on to pick a vertex index, so c1 to c5
        ' must stay in step with indices 0 to 4.
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Ctr3.Tag = "c3"
        Ctr4.Tag = "c4"
        Ctr5.Tag = "c5"
        Me.StrokeStartLineCap = PenLineCap.Round
        Me.StrokeEndLineCap = PenLineCap.Round

        ' All five handles share the same three handlers, and the sender tells them apart.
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

        AddHandler Ctr5.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr5.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr5.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

    End Sub
    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            ' The vertex count picks the outline: four points give a quadrilateral and five a
            ' pentagon, each as one filled, closed figure wrapped in a PathGeometry. Any other
            ' count returns Nothing, so the shape renders no outline.
            Dim geo As New PathGeometry()
            Dim ctx As StreamGeometryContext
            Dim geoTemp As StreamGeometry
            If Me.PtCount = 4 Then
                Dim p1, p2, p3, p4 As Point
                p1 = pts(0)
                p2 = pts(1)
                p3 = pts(2)
                p4 = pts(3)
                geoTemp = New StreamGeometry
                ctx = geoTemp.Open()

                ' BeginFigure with True, True makes the figure filled and closed, so Close draws
                ' the edge from the last vertex back to p1. Each LineTo is stroked with no smooth
                ' join.
                ctx.BeginFigure(p1, True, True)
                ctx.LineTo(p2, True, False)
                ctx.LineTo(p3, True, False)
                ctx.LineTo(p4, True, False)
                ctx.Close()
                geo.AddGeometry(geoTemp)
                Return geo
            End If
            If Me.PtCount = 5 Then
                Dim p1, p2, p3, p4, p5 As Point
                p1 = pts(0)
                p2 = pts(1)
                p3 = pts(2)
                p4 = pts(3)
                p5 = pts(4)
                geoTemp = New StreamGeometry
                ctx = geoTemp.Open()

                ctx.BeginFigure(p1, True, True)
                ctx.LineTo(p2, True, False)
                ctx.LineTo(p3, True, False)
                ctx.LineTo(p4, True, False)
                ctx.LineTo(p5, True, False)
                ctx.Close()
                geo.AddGeometry(geoTemp)
                Return geo
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides any base members with these names, so only subscribers holding an spPolyon
    ''' reference receive these events. Both events pass the vertex list pts.
    ''' </summary>
    Public Shadows Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Shadows Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            ' Handles 1 to 4 are read from Pt(0) to Pt(3) with no count check, so the shape must
            ' hold at least four points before its handles are shown.
            Ctr1.CenterPt = Me.Pt(0)
            Ctr2.CenterPt = Me.Pt(1)
            Ctr3.CenterPt = Me.Pt(2)
            Ctr4.CenterPt = Me.Pt(3)
            Ctr1.Visibility = Windows.Visibility.Visible
            Ctr2.Visibility = Windows.Visibility.Visible
            Ctr3.Visibility = Windows.Visibility.Visible
            Ctr4.Visibility = Windows.Visibility.Visible
            If Me.PtCount = 5 Then
                Ctr5.CenterPt = Me.Pt(4)
                Ctr5.Visibility = Windows.Visibility.Visible
            End If
        Else
            Ctr1.Visibility = Windows.Visibility.Hidden
            Ctr2.Visibility = Windows.Visibility.Hidden
            Ctr3.Visibility = Windows.Visibility.Hidden
            Ctr4.Visibility = Windows.Visibility.Hidden
            If Me.PtCount = 5 Then
                Ctr5.Visibility = Windows.Visibility.Hidden
            End If
        End If
    End Sub
    ''' <summary>
    ''' Detaches the handles from the canvas but leaves the shape itself in place.
    ''' </summary>
    Public Overrides Sub RemoveCtrlPoint()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
        If Me.PtCount = 5 Then
            CanParent.Children.Remove(Ctr5)
        End If
    End Sub


    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        Dim i As Int16
        Dim p As Point
        ' Shifts every vertex by the same offset; for example, vertex (10, 20) with x = 5 and y =
        ' -3 becomes (15, 17). The handles are then moved onto the new vertices so they stay on
        ' the outline.
        For i = 0 To pts.Count - 1
            p = New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = p 'ko đổi được giá trị dữ liệu collection khi dò đối tượng nên phải làm bước này
        Next
        Me.InvalidateVisual()
        Ctr1.CenterPt = Me.Pt(0)
        Ctr2.CenterPt = Me.Pt(1)
        Ctr3.CenterPt = Me.Pt(2)
        Ctr4.CenterPt = Me.Pt(3)
        If Me.PtCount = 5 Then
            Ctr5.CenterPt = Me.Pt(4)
        End If
    End Sub
    ''' <summary>
    ''' The shape is added before its handles, so the handles come later in the children order and
    ''' sit above the outline.
    ''' </summary>
    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)
        CanParent.Children.Add(Ctr3)
        CanParent.Children.Add(Ctr4)
        If Me.PtCount = 5 Then
            CanParent.Children.Add(Ctr5)
        End If
        If bolShowCtrl = True Then
            ShowCtrlPoint(True)
        End If
    End Sub
    ''' <summary>
    ''' Handles go first, then the shape. Ctr5 is only removed when five points exist, matching what
    ''' AddtoParent added.
    ''' </summary>
    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
        If Me.PtCount = 5 Then
            CanParent.Children.Remove(Ctr5)
        End If
        CanParent.Children.Remove(Me)
    End Sub
    ''' <summary>
    ''' One RotateTransform instance is shared by the shape and all five handles, including Ctr5
    ''' when the shape has four points. The centre origin is set on the shape only.
    ''' </summary>
    Public Overrides Sub Rota(ByVal A As Double)
        Dim r As New RotateTransform(A)
        Me.RenderTransformOrigin = New Point(0.5, 0.5)
        Me.RenderTransform = r
        Ctr1.RenderTransform = r
        Ctr2.RenderTransform = r
        Ctr3.RenderTransform = r
        Ctr4.RenderTransform = r
        Ctr5.RenderTransform = r
    End Sub
    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Nếu click vào control thì cho vẽ và di chuyển control đó
        bolMoving = True
        Dim co As Shape
        co = CType(sender, Shape)
        ' Capturing the mouse keeps move and button-up events flowing to this handle even when the
        ' pointer leaves its small area during a fast drag.
        co.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub

    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim co As SpPoint
        Dim p As Point

        co = CType(sender, SpPoint)
        ' The position is taken relative to the canvas, the same space the vertices are stored in,
        ' so it can be written straight into the vertex list.
        p = e.GetPosition(CanParent)
        If bolMoving Then
            Select Case co.Tag.ToString
                Case "c1"
                    ' SetPoint updates the vertex and CenterPt moves the handle under the pointer.
                    ' The redraw below then rebuilds the geometry from the new vertex.
                    Me.SetPoint(0, p)
                    co.CenterPt = p
                Case "c2"
                    Me.SetPoint(1, p)
                    co.CenterPt = p
                Case "c3"
                    Me.SetPoint(2, p)
                    co.CenterPt = p
                Case "c4"
                    Me.SetPoint(3, p)
                    co.CenterPt = p
                Case "c5"
                    Me.SetPoint(4, p)
                    co.CenterPt = p
            End Select
            Me.InvalidateVisual()
        End If
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim co As Shape
        co = CType(sender, Shape)
        co.ReleaseMouseCapture()
        ' The dragged shape becomes CuSp, and all handles are placed on the current vertices again
        ' before listeners get the final list.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub
End Class
