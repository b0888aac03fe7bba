''' <summary>
''' Draws a straight line between the first two stored points on an InkCanvas and lets the user
''' reshape it by dragging two handle shapes, one per endpoint. AddtoParent and the removal methods
''' add or drop the handles together with the line, and ShowCtrlPoint snaps them onto the endpoints.
''' Both handles share one set of preview mouse handlers. Pressing sets a moving flag and captures
''' the mouse, each move writes the cursor position into the matching point and redraws, and release
''' clears the flag, makes this line current and raises CtrlChangeEnd.
''' </summary>
Public Class spLine
    Inherits BaseSp
    Public Sub New(ByRef mCanParent As System.Windows.Controls.InkCanvas)
        MyBase.New(mCanParent)

        ' The tags are how the shared handlers tell the handles apart: "c1" edits point 0, and any
        ' other tag edits point 1.
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"

        StrokeStartLineCap = System.Windows.Media.PenLineCap.Round
        StrokeEndLineCap = System.Windows.Media.PenLineCap.Round

        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub
    Private bolMoving As Boolean
    ''' <summary>
    ''' VB runs field initializers after the MyBase.New call, so CanParent is already set when the
    ''' handles are created.
    ''' </summary>
    Private Ctr1 As New SpPoint(CanParent)
    Private Ctr2 As New SpPoint(CanParent)

    ''' <summary>
    ''' Both events pass the live point list, not a copy, so a listener that wants the starting
    ''' points must copy them at CtrlChangeBegin.
    ''' </summary>
    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

    Protected Overrides ReadOnly Property DefiningGeometry As System.Windows.Media.Geometry
        Get
            Dim myLineGeometry As New System.Windows.Media.LineGeometry
            myLineGeometry.StartPoint = Pt(0)
            myLineGeometry.EndPoint = Pt(1)
            Return myLineGeometry
        End Get
    End Property

    Public Overrides Sub RemoveCtrlPoint()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
    End Sub
    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Me)
    End Sub
    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)
            Ctr1.Visibility = System.Windows.Visibility.Visible
            Ctr2.Visibility = System.Windows.Visibility.Visible
        Else
            Ctr1.Visibility = System.Windows.Visibility.Hidden
            Ctr2.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Shifts every point by the offset, so x=5, y=-2 moves (10,10) to (15,8), then re-snaps the
    ''' handles and redraws.
    ''' </summary>
    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        Dim myPt As System.Windows.Point
        For i As Int16 = 0 To pts.Count - 1
            myPt = New System.Windows.Point(pts(i).x + x, pts(i).y + y)
            pts(i) = myPt
        Next
        ShowCtrlPoint(True)
        Me.InvalidateVisual()
    End Sub
    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        CanParent.Children.Add(Me)
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)
        If bolShowCtrl Then ShowCtrlPoint(True)
    End Sub
    Public Overrides Sub Rota(ByVal A As Double)
        Dim RT As System.Windows.Media.RotateTransform = New System.Windows.Media.RotateTransform(A)
        ' The line turns about the centre of its own bounds. The handles share the same transform
        ' object but keep their own RenderTransformOrigin.
        Me.RenderTransformOrigin = New System.Windows.Point(0.5, 0.5)
        Me.RenderTransform = RT
        Ctr1.RenderTransform = RT
        Ctr2.RenderTransform = RT
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = True
        Dim shp As System.Windows.Shapes.Shape = sender
        ' Capturing keeps move and up events coming to this handle even when a fast drag leaves
        ' its small area.
        shp.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub
    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim ctr As SpPoint = sender
        If bolMoving Then
            If ctr.Tag = "c1" Then
                pts(0) = e.GetPosition(CanParent)
                ctr.CenterPt = Pt(0)
            Else
                pts(1) = e.GetPosition(CanParent)
                ctr.CenterPt = Pt(1)
            End If
            ' DefiningGeometry is rebuilt from the points on each render, so this redraws the line
            ' to follow the drag.
            Me.InvalidateVisual()
        End If
    End Sub
    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim shp As System.Windows.Shapes.Shape = sender
        shp.ReleaseMouseCapture()
        CuSp = Me
        ' Re-snaps both handles to the final endpoints before listeners see the finished change.
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub
End Class
