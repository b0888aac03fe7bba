' Draws a circle through three points on an InkCanvas and lets the user reshape it by dragging
' three handles. The geometry depends on how many points exist: one point gives a zero-length
' line, two give a line, and three give a circle. The circle's centre comes from Circle3p_Cp and
' its radius is the distance from that centre to the first point. Each handle is tagged with the
' point it edits. Mouse down captures the pointer and sets bolMoving, each move rewrites that
' point and redraws, and mouse up releases capture; CtrlChangeBegin and CtrlChangeEnd mark the
' start and end of the drag.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class spCircle3
    Inherits BaseSp

    ''' <summary>
    ''' True only between a mouse down and the next mouse up on a handle; move events outside a drag
    ''' are ignored.
    ''' </summary>
    Dim bolMoving As Boolean
    Private Ctr1 As SpPoint
    Private Ctr2 As SpPoint
    Private Ctr3 As SpPoint

    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As System.Collections.ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As System.Collections.ArrayList)

    Public Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)

        Ctr1 = New SpPoint(CanParent)
        Ctr2 = New SpPoint(CanParent)
        Ctr3 = New SpPoint(CanParent)

        ' The tag is how the shared mouse handlers know which point a handle edits: c1, c2 and c3
        ' map to indexes 0, 1 and 2.
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Ctr3.Tag = "c3"

        ' All three handles share the same three handlers, so a new handle also needs a matching
        ' tag case in ctr_PreviewMouseMove.
        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr3.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr3.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr3.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub
    Protected Overrides ReadOnly Property DefiningGeometry() As System.Windows.Media.Geometry
        Get
            ' The case follows how many points are in the list, so the shape can be drawn while
            ' its points are still being placed.
            Select Case pts.Count
                Case 1
                    Dim line1 As LineGeometry = New LineGeometry()

                    line1.StartPoint = Pt(0)
                    line1.EndPoint = Pt(0)
                    DefiningGeometry = line1
                Case 2
                    Dim line2 As LineGeometry = New LineGeometry()

                    line2.StartPoint = Pt(0)
                    line2.EndPoint = Pt(1)
                    DefiningGeometry = line2
                Case Else
                    Dim Ellipse As New System.Windows.Media.EllipseGeometry
                    Dim p1 As Point
                    Dim R1 As Double
                    p1 = Circle3p_Cp(Pt(0), Pt(1), Pt(2))
                    ' The radius is measured to the unrounded first point, while the centre is
                    ' computed from rounded coordinates.
                    R1 = Dist2Point(Pt(0), p1)
                    Ellipse.Center = p1
                    Ellipse.RadiusX = R1
                    Ellipse.RadiusY = R1
                    DefiningGeometry = Ellipse

            End Select
        End Get
    End Property
    ''' <summary>
    ''' Finds the centre where two perpendicular bisectors cross, one for p1-p2 and one for p2-p3,
    ''' each written as y = m*x + c after rounding coordinates to whole numbers. Example: p1 (0,2),
    ''' p2 (2,0) and p3 (4,2) give midpoints (1,1) and (3,1), slopes m1 = 1 and m2 = -1, and
    ''' intercepts c1 = 0 and c2 = 4. Then x = (4-0)/(1+1) = 2 and y = 2, so the centre is (2,2).
    ''' </summary>
    Private Function Circle3p_Cp(ByVal p1 As Point, ByVal p2 As Point, ByVal p3 As Point) As Point
        Dim x1 As Integer = CInt(p1.X)
        Dim Y1 As Integer = CInt(p1.Y)
        Dim x2 As Integer = CInt(p2.X)
        Dim y2 As Integer = CInt(p2.Y)
        Dim x3 As Integer = CInt(p3.X)
        Dim y3 As Integer = CInt(p3.Y)

        ' Midpoint of p1 and p2, taken as the lower coordinate plus half the span and rounded back
        ' to an integer.
        Dim cx1 As Integer = CInt(Math.Min(x1, x2) + (Math.Max(x1, x2) - Math.Min(x1, x2)) / 2)
        Dim cy1 As Integer = CInt(Math.Min(Y1, y2) + (Math.Max(Y1, y2) - Math.Min(Y1, y2)) / 2)

        Dim cx2 As Integer = CInt(Math.Min(x3, x2) + (Math.Max(x3, x2) - Math.Min(x3, x2)) / 2)
        Dim cy2 As Integer = CInt(Math.Min(y3, y2) + (Math.Max(y3, y2) - Math.Min(y3, y2)) / 2)

        ' A point level with its midpoint would make the slope below divide by zero, so y2 or y3
        ' is moved by one unit and the centre is then found for the moved point. After these two
        ' lines both differences are nonzero, so the test below always passes.
        If y2 = cy1 Then y2 = y2 + 1
        If y3 = cy2 Then y3 = y3 + 1

        If y2 <> cy1 And y3 <> cy2 Then
            ' Slope of the perpendicular bisector: the negative reciprocal of the slope from the
            ' midpoint to the point.
            Dim m1 As Double = (cx1 - x2) / (y2 - cy1)
            Dim m2 As Double = (cx2 - x3) / (y3 - cy2)

            ' Intercept chosen so the bisector passes through its midpoint, that is c = cy - m*cx
            ' expanded over the common denominator.
            Dim c1 = (cx1 * x2 + (cy1 * y2) - (cy1 ^ 2) - (cx1 ^ 2)) / (y2 - cy1)
            Dim c2 = (cx2 * x3 + (cy2 * y3) - (cy2 ^ 2) - (cx2 ^ 2)) / (y3 - cy2)

            ' Equal slopes mean the bisectors are parallel, which happens when the three rounded
            ' points lie on one line.
            If Not m1 = m2 Then
                Dim x = (c2 - c1) / (m1 - m2)
                Dim y = m1 * x + c1
                Return New Point(x, y)
            End If
        End If
        ' Points on one line have no circle through them: the circle is drawn on p1-p3 instead.
        Return New Point((x1 + x3) / 2, (Y1 + y3) / 2)
    End Function
    ''' <summary>
    ''' Handles are placed on the current points before they are shown; Collapsed hides them and
    ''' also drops them from layout.
    ''' </summary>
    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)
            Ctr3.CenterPt = Pt(2)
            Ctr1.Visibility = Visibility.Visible
            Ctr2.Visibility = Visibility.Visible
            Ctr3.Visibility = Visibility.Visible
        Else
            Ctr1.Visibility = Visibility.Collapsed
            Ctr2.Visibility = Visibility.Collapsed
            Ctr3.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Overrides Sub RemoveCtrlPoint()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
    End Sub

    ''' <summary>
    ''' Shifts every point by the same offset and redraws; the three handles are moved to follow
    ''' even while hidden.
    ''' </summary>
    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        Dim i As Short
        Dim ptNew As Point
        For i = 0 To pts.Count - 1
            ptNew = New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = ptNew
        Next i
        Me.InvalidateVisual()
        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = Pt(1)
        Ctr3.CenterPt = Pt(2)
    End Sub


    ''' <summary>
    ''' The shape is added before its handles so they come later in the child list and draw on top
    ''' of it.
    ''' </summary>
    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)
        CanParent.Children.Add(Ctr3)
        If bolShowCtrl = True Then ShowCtrlPoint(True)
    End Sub

    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Me)
    End Sub

    ''' <summary>
    ''' Rotation is applied only through a render transform, so the stored points keep their
    ''' unrotated positions. The shape turns about its centre, while each handle gets the same
    ''' transform object with its own default origin.
    ''' </summary>
    Public Overrides Sub Rota(ByVal A As Double)
        Dim rotater As New RotateTransform(A)
        Me.RenderTransformOrigin = New Point(0.5, 0.5)
        Me.RenderTransform = rotater
        Ctr1.RenderTransform = rotater
        Ctr2.RenderTransform = rotater
        Ctr3.RenderTransform = rotater
    End Sub
    ''' <summary>
    ''' Capturing the mouse keeps move and up events coming to this handle even when a fast drag
    ''' leaves it.
    ''' </summary>
    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolMoving = True
        Dim shp As Shape = CType(sender, Shape)

        shp.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)

    End Sub
    ''' <summary>
    ''' Only the dragged handle's point changes; the handle is kept under the pointer and the whole
    ''' shape redraws.
    ''' </summary>
    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim ctr As SpPoint = CType(sender, SpPoint)
        Dim ptMouse As Point = e.GetPosition(CanParent)
        If bolMoving Then
            Select Case ctr.Tag.ToString
                Case "c1"
                    SetPoint(0, ptMouse)
                    ctr.CenterPt = ptMouse
                Case "c2"
                    SetPoint(1, ptMouse)
                    ctr.CenterPt = ptMouse
                Case "c3"
                    SetPoint(2, ptMouse)
                    ctr.CenterPt = ptMouse
            End Select

            Me.InvalidateVisual()
        End If
    End Sub

    ''' <summary>
    ''' Ending a drag makes this shape the current one in CuSp and reshows the handles at the
    ''' updated points before CtrlChangeEnd is raised.
    ''' </summary>
    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolMoving = False
        Dim shp As Shape = CType(sender, Shape)

        shp.ReleaseMouseCapture()
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub

End Class
