' Draws a straight line between two stored points on an InkCanvas and lets the user reshape it by
' dragging two SpPoint handles placed on its ends. The constructor wires both handles to one
' shared set of mouse handlers. On press the handler captures the mouse, while dragging it
' overwrites the matching point and redraws, and on release it raises CtrlChangeEnd. AddtoParent
' puts the line and both handles on the canvas, which they need before they can be shown or
' dragged, and RemoveFromParent takes all three off again.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows.Input

Public Class spPolyLine
    Inherits BaseSp
    ''' <summary>
    ''' True only between a left press on a handle and its release, and mouse moves outside that
    ''' window are ignored.
    ''' </summary>
    Dim bolMoving As Boolean

    Private Ctr1, Ctr2 As SpPoint

    Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        Ctr1 = New SpPoint(CanParent)
        Ctr2 = New SpPoint(CanParent)
        ' The tags let the shared move handler tell which end is being dragged: "c1" edits point
        ' 0, and any other tag edits point 1.
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub
    Protected Overrides ReadOnly Property DefiningGeometry() As  _
        Geometry
        Get
            ' Rebuilt from the first two points each time the shape is measured or rendered, so a
            ' change to pts only shows after InvalidateVisual.
            Dim PolyLine As New LineGeometry
            PolyLine.StartPoint = Pt(0)
            PolyLine.EndPoint = Pt(1)
            Return PolyLine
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
            Ctr1.Visibility = Windows.Visibility.Visible
            Ctr2.Visibility = Windows.Visibility.Visible
        Else
            Ctr1.Visibility = Windows.Visibility.Hidden
            Ctr2.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        ' Shifts every stored point by the same offset, so (10,20) moved by (5,-5) becomes
        ' (15,15). The handles are then re-centred to match.
        For i As Int16 = 0 To pts.Count - 1
            Dim p As New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = p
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
        Dim rt As New RotateTransform(A)
        Me.RenderTransformOrigin = New Point(0.5, 0.5)
        ' One RotateTransform instance is shared by the line and both handles, so all three take
        ' the same angle A in degrees.
        Me.RenderTransform = rt
        Ctr1.RenderTransform = rt
        Ctr2.RenderTransform = rt

    End Sub
    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = True
        Dim s As Shape = CType(sender, Shape)
        ' Capturing keeps move events flowing to this handle even when a fast drag leaves its
        ' small area.
        s.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub
    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim btn As SpPoint = CType(sender, SpPoint)
        If bolMoving Then
            If btn.Tag = "c1" Then
                ' The position is read relative to the canvas, the same space the points are
                ' stored in.
                pts(0) = e.GetPosition(CanParent)
                btn.CenterPt = Pt(0)
            Else
                pts(1) = e.GetPosition(CanParent)
                btn.CenterPt = Pt(1)
            End If
            Me.InvalidateVisual()
        End If
    End Sub
    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim s As Shape = CType(sender, Shape)
        s.ReleaseMouseCapture()
        ' Marks this line as CuSp before re-showing the handles. It then tells listeners the edit
        ' is done, passing the pts list object itself.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub
    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)
End Class
