' Draws a regular polygon from two stored points, the centre Pt(0) and one vertex Pt(1), with a
' side count that defaults to five. Two tagged handles sit on those points, and dragging either
' one with the left button writes the pointer position into that point and redraws. Moving the
' centre shifts the polygon, while moving the vertex changes its size and turn. GeoPoly rebuilds
' the outline on every invalidation from the two points and the side count, and begin and end
' events report the point list around each drag.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media

Imports System.Windows.Shapes

Public Class spRegPolygon
    Inherits BaseSp
    Private bolMoving As Boolean
    ''' <summary>
    ''' Side count used by GeoPoly, with no check on its value. A value of 0 or less makes the
    ''' drawing loop run zero times, leaving only the figure's start point.
    ''' </summary>
    Private numSides As Short = 5
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)
    Public Property SidesNum() As Short
        Get
            Return numSides
        End Get
        Set(ByVal value As Short)
            ' Invalidating makes the shape rebuild its geometry, so a new side count shows at
            ' once.
            numSides = value
            Me.InvalidateVisual()
        End Set
    End Property
    Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Me.StrokeStartLineCap = PenLineCap.Round
        Me.StrokeEndLineCap = PenLineCap.Round

        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub
    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Dim geo As New PathGeometry()
            ' Needs at least two points: Pt(0) is the centre and Pt(1) the first vertex.
            geo.AddGeometry(GeoPoly(Pt(0), Pt(1)))
            Return geo
        End Get
    End Property

    Private Function GeoPoly(ByVal p1 As Point, ByVal p2 As Point) As Geometry
        Dim pTemp As Point = New Point
        Dim pTemp2 As Point
        Dim ctx As StreamGeometryContext
        Dim geoTemp As StreamGeometry

        Dim bAngle As Double = 0
        pTemp = p1
        ' rad is the radius of the circle the vertices lie on. p2 lies on that circle, so p2
        ' becomes one vertex.
        Dim rad As Double = ModMain.Dist2Point(p1, p2)
        geoTemp = New StreamGeometry
        ctx = geoTemp.Open
        Try
            Dim deltaA As Double 'Góc delta giữa các cạnh
            Dim st As Double
            Dim i As Integer
            ' The step angle is a full turn split over the side count, floored at three sides; for
            ' example, five sides give 2π/5, which is 72 degrees. The floor only limits the step,
            ' and the loop below still counts numSides vertices.
            deltaA = 2 * Math.PI / (Math.Max(numSides, 3))
            pTemp2 = p2
            ' Asin only returns angles from -π/2 to π/2, the right half of the circle, so the X
            ' sign is flipped when p2 is left of the centre. For example, with centre (0, 0), p2
            ' (-3, 4) and rad 5, asin(0.8) has cos 0.6, so X = 0 - 5 × 0.6 = -3 and Y = 4, landing
            ' on p2.
            bAngle = Math.Asin((p2.Y - pTemp.Y) / rad)
            st = bAngle
            If p2.X < pTemp.X Then
                pTemp2.X = pTemp.X - rad * Math.Cos(st)
            Else
                pTemp2.X = pTemp.X + rad * Math.Cos(st)   'bắt đầu vẽ
            End If
            pTemp2.Y = pTemp.Y + rad * Math.Sin(st)
            ctx.BeginFigure(pTemp2, True, True)
            ' The first pass repeats the start point as a zero-length segment, then each later
            ' pass steps st by deltaA. The same X flip keeps every vertex on the circle, and the
            ' closed figure joins the last vertex back to the start.
            Do Until i >= numSides
                If p2.X < pTemp.X Then
                    pTemp2.X = pTemp.X - rad * Math.Cos(st)
                Else
                    pTemp2.X = pTemp.X + rad * Math.Cos(st)
                End If
                pTemp2.Y = pTemp.Y + rad * Math.Sin(st)
                ctx.LineTo(pTemp2, True, False)
                i += 1
                st += deltaA
            Loop
        Finally
            ' The context is closed in Finally even if the drawing code throws, so the
            ' StreamGeometry is finished before it is returned.
            ctx.Close()
        End Try
        Return geoTemp
    End Function

    ''' <summary>
    ''' Shadows hides base members with these names, so only handlers on an spRegPolygon reference
    ''' receive these events.
    ''' </summary>
    Public Shadows Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Shadows Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            Ctr1.CenterPt = Me.Pt(0)
            Ctr2.CenterPt = Me.Pt(1)
            Ctr1.Visibility = Windows.Visibility.Visible
            Ctr2.Visibility = Windows.Visibility.Visible
        Else
            Ctr1.Visibility = Windows.Visibility.Hidden
            Ctr2.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    Public Overrides Sub RemoveCtrlPoint()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
    End Sub

    ''' <summary>
    ''' Both points shift by the same offset, so the polygon moves without changing size or turn,
    ''' and the two handles follow.
    ''' </summary>
    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        Dim i As Int16
        Dim p As Point
        For i = 0 To pts.Count - 1
            p = New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = p 'ko đổi được giá trị dữ liệu collection khi dò đối tượng nên phải làm bước này
        Next
        Me.InvalidateVisual()
        Ctr1.CenterPt = Me.Pt(0)
        Ctr2.CenterPt = Me.Pt(1)
    End Sub
    ''' <summary>
    ''' The shape goes first, then the handles, so the handles come later in the children order and
    ''' sit above the outline.
    ''' </summary>
    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)
        If bolShowCtrl = True Then
            ShowCtrlPoint(True)
        End If
    End Sub
    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Me)
    End Sub
    ''' <summary>
    ''' The shape and both handles share one RotateTransform. The centre origin is set on the shape
    ''' only.
    ''' </summary>
    Public Overrides Sub Rota(ByVal A As Double)
        Dim r As New RotateTransform(A)
        Me.RenderTransformOrigin = New Point(0.5, 0.5)
        Me.RenderTransform = r
        Ctr1.RenderTransform = r
        Ctr2.RenderTransform = r
    End Sub
    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Nếu click vào control thì cho vẽ và di chuyển control đó
        bolMoving = True
        Dim co As Shape
        co = CType(sender, Shape)
        ' Capture keeps move and release events on this handle while it is dragged.
        co.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub

    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim co As SpPoint
        Dim p As Point

        co = CType(sender, SpPoint)
        p = e.GetPosition(CanParent)
        If bolMoving Then
            ' c1 writes the centre at index 0, and c2 writes the vertex at index 1.
            Select Case co.Tag.ToString
                Case "c1"
                    Me.SetPoint(0, p)
                    co.CenterPt = p
                Case "c2"
                    Me.SetPoint(1, p)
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
        ' The dragged shape becomes CuSp and both handles are placed on the points again, then
        ' listeners get the final list.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub
End Class
