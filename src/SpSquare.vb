' Draws an axis-aligned square on an InkCanvas from two stored points. Point 0 is one corner, and
' point 1 sets the side length through its horizontal distance from point 0 and the direction
' through whether it lies below or above. DefiningGeometry, ShowCtrlPoint, Move and the drag
' handler repeat the same calculation, putting the far corner at (Pt(1).X, Pt(0).Y ± dx) so height
' always equals width. Two handles tagged "c1" and "c2" drive edits through shared mouse handlers
' that capture on press, recompute points while moving and raise CtrlChangeEnd on release.
' DefiningGeometry also writes the other two corners into pts(2) and pts(3), so pts must hold at
' least four entries.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows.Input

Public Class spSquare
    Inherits BaseSp
#Region "Define sub procedures, functions, classes, properties,...."

    ''' <summary>
    ''' Set by a press on a handle and cleared on release, and the move handler does nothing while
    ''' it is False.
    ''' </summary>
    Dim bolMoving As Boolean
    Private Ctr1, Ctr2, Ctr3, Ctr4 As SpPoint

    Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        Ctr1 = New SpPoint(CanParent)
        Ctr2 = New SpPoint(CanParent)
        Ctr3 = New SpPoint(CanParent)
        Ctr4 = New SpPoint(CanParent)
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"
        ' Ctr1 gets blue colours so the anchor corner stands apart from the other handles.
        Ctr1.Stroke = Brushes.Blue
        Ctr1.Fill = Brushes.LightBlue
        StrokeStartLineCap = PenLineCap.Round
        StrokeEndLineCap = PenLineCap.Round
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
            Dim sg As New RectangleGeometry()
            Dim dx As New Double
            Dim sqrEnd As New Point
            ' Example: Pt(0)=(10,10) and Pt(1)=(40,25) give dx=30. Since 25>10, sqrEnd=(40,40),
            ' and the rectangle is 30 by 30 from (10,10).
            dx = Math.Abs(Pt(1).X - Pt(0).X)
            If Pt(1).Y > Pt(0).Y Then
                sqrEnd = New Point(Pt(1).X, Pt(0).Y + dx)
            Else
                sqrEnd = New Point(Pt(1).X, Pt(0).Y - dx)
            End If
            Dim Rec As New Rect(Pt(0), sqrEnd)
            sg.Rect = Rec
            sg.RadiusX = 0
            sg.RadiusY = 0
            ' Stores the two remaining corners, (40,10) and (10,40) in the example above, as a
            ' side effect of every geometry request.
            pts(2) = New Point(sqrEnd.X, Pt(0).Y)
            pts(3) = New Point(Pt(0).X, sqrEnd.Y)
            Return sg
        End Get
    End Property

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            Dim p2 As Point
            Ctr1.CenterPt = Pt(0)
            Dim dx As Double = Math.Abs(Pt(1).X - Pt(0).X)
            ' Equal Y values fall to the Else branch, so the square grows upward. When both X
            ' values match, dx is 0 and the square collapses to a single point.
            If Pt(1).Y > Pt(0).Y Then
                p2 = New Point(Pt(1).X, Pt(0).Y + dx)
            Else
                p2 = New Point(Pt(1).X, Pt(0).Y - dx)
            End If
            Ctr2.CenterPt = p2
            Ctr3.CenterPt = New Point(p2.X, Pt(0).Y)
            Ctr4.CenterPt = New Point(Pt(0).X, p2.Y)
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
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
    End Sub
    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Ctr3)
        CanParent.Children.Remove(Ctr4)
        CanParent.Children.Remove(Me)
    End Sub
    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        ' pts holds Objects, so the .x and .y reads here are bound at run time. Every stored
        ' point, including the derived corners, gets the same offset.
        For i As Int16 = 0 To pts.Count - 1
            Dim p As New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = p
        Next
        Me.InvalidateVisual()
        Dim dx As Double = Math.Abs(Pt(1).X - Pt(0).X)
        Dim p1 As Point
        If Pt(1).Y > Pt(0).Y Then
            p1 = New Point(Pt(1).X, Pt(0).Y + dx)
        Else
            p1 = New Point(Pt(1).X, Pt(0).Y - dx)
        End If
        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = p1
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
        Me.RenderTransform = rt
        Ctr1.RenderTransform = rt
        Ctr2.RenderTransform = rt
        Ctr3.RenderTransform = rt
    End Sub
#End Region

#Region "Events for SpPoint"
    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = True
        Dim s As Shape = CType(sender, Shape)
        s.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub
    Private Sub ctr_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim btn As SpPoint = CType(sender, SpPoint)
        Dim curPt As Point = e.GetPosition(CanParent)
        If bolMoving Then
            Select Case btn.Tag.ToString
                Case "c1"
                    ' Built before pts(0) is overwritten, so it uses the old points. It carries
                    ' the old horizontal gap between the corners along with the drag, which keeps
                    ' the side length while the anchor moves.
                    Dim p1 As New Point(curPt.X + Pt(1).X - Pt(0).X, Pt(1).Y)
                    pts(0) = curPt
                    pts(1) = p1
                    Dim dx1 As Double = Math.Abs(Pt(1).X - Pt(0).X)
                    Dim p2 As Point
                    If Pt(1).Y > Pt(0).Y Then
                        p2 = New Point(Pt(1).X, Pt(0).Y + dx1)
                    Else
                        p2 = New Point(Pt(1).X, Pt(0).Y - dx1)
                    End If
                    ' Point 1 is kept as the snapped corner rather than the raw position, so both
                    ' handles sit on the square.
                    pts(1) = p2
                    Ctr1.CenterPt = Pt(0)
                    Ctr2.CenterPt = p2
                Case "c2"
                    ' Dragging c2 leaves the anchor fixed. The cursor only sets the width and the
                    ' up or down direction before snapping.
                    pts(1) = curPt
                    Dim dx1 As Double = Math.Abs(Pt(1).X - Pt(0).X)
                    Dim p2 As Point
                    If Pt(1).Y > Pt(0).Y Then
                        p2 = New Point(Pt(1).X, Pt(0).Y + dx1)
                    Else
                        p2 = New Point(Pt(1).X, Pt(0).Y - dx1)
                    End If
                    pts(1) = p2
                    Ctr1.CenterPt = Pt(0)
                    Ctr2.CenterPt = p2
            End Select
            Me.InvalidateVisual()
        End If
    End Sub
    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        bolMoving = False
        Dim s As Shape = CType(sender, Shape)
        s.ReleaseMouseCapture()
        ' Records this square as CuSp, re-centres the handles, and passes the pts list to
        ' CtrlChangeEnd listeners.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub
#End Region
    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

End Class
