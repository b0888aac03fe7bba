' Draws a triangle from three points on an InkCanvas and lets the user reshape it by dragging
' three handles. While exactly two points exist it draws a single line; otherwise it builds a
' closed, filled figure from the first three points. Each handle carries a tag naming the point it
' edits. The shared mouse handlers capture the pointer on mouse down and move that point on each
' move while bolMoving is set. On mouse up they release capture and announce the change.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class spTriangle
    Inherits BaseSp

    ''' <summary>
    ''' Set on mouse down over a handle and cleared on mouse up; moves are applied only while it is
    ''' true.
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

        ' Tags c1, c2 and c3 tell the shared handlers which of points 0, 1 and 2 a handle edits.
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        Ctr3.Tag = "c3"

        ' Round caps shape the ends of the open line drawn while the triangle has only two points.
        Me.StrokeStartLineCap = PenLineCap.Round
        Me.StrokeEndLineCap = PenLineCap.Round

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
            ' With exactly two points the preview is a line from the first point to the second.
            If PtCount() = 2 Then
                Dim line1 As LineGeometry = New LineGeometry()

                line1.StartPoint = Pt(0)
                line1.EndPoint = Pt(1)
                DefiningGeometry = line1
            Else
                Dim PG As New PathGeometry
                Dim Pt1 As Point = CType(pts(0), Point)
                Dim Pt2 As Point = CType(pts(1), Point)
                Dim Pt3 As Point = CType(pts(2), Point)
                Dim StreamLine1 As New StreamGeometry
                Dim ctx As StreamGeometryContext = StreamLine1.Open()
                ' The figure starts filled and closed, so the side from the third point back to
                ' the first is drawn without a third LineTo.
                ctx.BeginFigure(Pt1, True, True)
                ' Each side is stroked, and smooth joins are turned off so the corners stay sharp.
                ctx.LineTo(Pt2, True, False)
                ctx.LineTo(Pt3, True, False)
                ctx.Close()
                ' The stream is wrapped in a PathGeometry, which is what the property returns.
                PG.AddGeometry(StreamLine1)
                Return PG
            End If
        End Get
    End Property

    ''' <summary>
    ''' Handles are moved onto the current points before they become visible; Collapsed hides them
    ''' and removes them from layout.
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
    ''' <summary>
    ''' Only the handles are removed; the triangle stays on the canvas.
    ''' </summary>
    Public Overrides Sub RemoveCtrlPoint()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
    End Sub

    ''' <summary>
    ''' Every point is shifted by the same x and y, then the shape redraws and the handles follow
    ''' the new positions.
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
    ''' Adding the triangle before its handles places them later in the child list, so they draw
    ''' over it.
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
    ''' Only the rendering turns: the points stay where they were, the triangle spins about its
    ''' centre, and the handles share the same transform with their own origin.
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
    ''' Mouse capture keeps later move and up events on this handle during a fast drag. Listeners
    ''' hear of the change before any point moves.
    ''' </summary>
    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolMoving = True
        Dim shp As Shape = CType(sender, Shape)
        shp.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub
    ''' <summary>
    ''' The tag picks which point follows the pointer, with the position taken relative to the
    ''' canvas.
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
    ''' After the drag ends, the triangle becomes CuSp and its handles are reshown at the final
    ''' points before CtrlChangeEnd is raised.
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
