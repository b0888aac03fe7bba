' Draws a pair of coordinate axes centred on a first point, with a second point setting how far
' each axis reaches, and lets the user reshape it by dragging two handles on a parent InkCanvas.
' DefiningGeometry rebuilds the lines from pts each time the shape is invalidated. The three mouse
' handlers share bolMoving, so a drag runs down, then moves, then up. Move, drags and
' ShowCtrlPoint all keep the handles' centres on the same points the geometry uses.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class spCooidinate
    Inherits BaseSp
    ''' <summary>
    ''' True only between a left button press on a handle and its release, so mouse moves over a
    ''' handle change nothing unless a drag is under way.
    ''' </summary>
    Private bolMoving As Boolean
    Private Ctr1 As SpPoint
    Private Ctr2 As SpPoint
    Public Event CtrlChangeBegin(Sender As Object, pts As ArrayList)
    Public Event CtrlChangeEnd(Sender As Object, pts As ArrayList)

    Sub New(ByRef mCanParent As InkCanvas)
        MyBase.New(mCanParent)
        Ctr1 = New SpPoint(CanParent)
        Ctr2 = New SpPoint(CanParent)
        ' The shared mouse handlers use these tags to tell the two handles apart.
        Ctr1.Tag = "c1"
        Ctr2.Tag = "c2"

        AddHandler Ctr1.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr1.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr1.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp

        AddHandler Ctr2.PreviewMouseLeftButtonDown, AddressOf ctr_PreviewMouseLeftButtonDown
        AddHandler Ctr2.PreviewMouseMove, AddressOf ctr_PreviewMouseMove
        AddHandler Ctr2.PreviewMouseLeftButtonUp, AddressOf ctr_PreviewMouseLeftButtonUp
    End Sub

    Protected Overrides ReadOnly Property DefiningGeometry() As System.Windows.Media.Geometry
        Get
            Dim myPathGeometry As New PathGeometry()
            Dim Ash As New LineGeometry()
            Dim Asv As New LineGeometry()
            Dim Ash1 As New LineGeometry()
            Dim Ash2 As New LineGeometry()
            Dim AshT1 As New LineGeometry()
            Dim AshT2 As New LineGeometry()
            Dim p1 As Point = pts(0)
            Dim p2 As Point = pts(1)

            ' Math.Abs makes each axis symmetric about p1. For example, p1=(100,100) and
            ' p2=(150,80) give a horizontal axis from x=50 to 150 and a vertical axis from y=80 to
            ' 120.
            Ash.StartPoint = New Point(p1.X - Math.Abs(p1.X - p2.X), p1.Y)
            Ash.EndPoint = New Point(p1.X + Math.Abs(p1.X - p2.X), p1.Y)
            Asv.StartPoint = New Point(p1.X, p1.Y - Math.Abs(p1.Y - p2.Y))
            Asv.EndPoint = New Point(p1.X, p1.Y + Math.Abs(p1.Y - p2.Y))

            ' Arrow arms go 7 down from the top end of the vertical axis, so with the numbers
            ' above they run from (100,80) to (95,87) and (105,87). Because of Math.Abs, the heads
            ' point up and right whichever side p2 is on.
            Ash1.StartPoint = Asv.StartPoint
            Ash1.EndPoint = New Point(Asv.StartPoint.X - 5, Asv.StartPoint.Y + 7)
            Ash2.StartPoint = Asv.StartPoint
            Ash2.EndPoint = New Point(Asv.StartPoint.X + 5, Asv.StartPoint.Y + 7)
            AshT1.StartPoint = Ash.EndPoint
            AshT1.EndPoint = New Point(Ash.EndPoint.X - 7, Ash.EndPoint.Y - 5)
            AshT2.StartPoint = Ash.EndPoint
            AshT2.EndPoint = New Point(Ash.EndPoint.X - 7, Ash.EndPoint.Y + 5)

            myPathGeometry.AddGeometry(Ash)
            myPathGeometry.AddGeometry(Asv)
            myPathGeometry.AddGeometry(Ash1)
            myPathGeometry.AddGeometry(Ash2)
            myPathGeometry.AddGeometry(AshT1)
            myPathGeometry.AddGeometry(AshT2)

            Return myPathGeometry
        End Get
    End Property

    Public Overrides Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        If bolShow Then
            Ctr1.CenterPt = Pt(0)
            Ctr2.CenterPt = Pt(1)
            Ctr1.Visibility = Windows.Visibility.Visible
            Ctr2.Visibility = Windows.Visibility.Visible
        Else
            Ctr1.Visibility = Windows.Visibility.Collapsed
            Ctr2.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Public Overrides Sub RemoveCtrlPoint()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
    End Sub

    Public Overrides Sub Move(ByVal x As Double, ByVal y As Double)
        Dim i As Short
        For i = 0 To pts.Count - 1
            Dim p As New Point(pts(i).x + x, pts(i).y + y)
            pts(i) = p
        Next
        Me.InvalidateVisual()

        Ctr1.CenterPt = Pt(0)
        Ctr2.CenterPt = Pt(1)
    End Sub

    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        CanParent.Children.Add(Me)
        ' The handles are added after the shape, so they sit above it and receive the clicks.
        CanParent.Children.Add(Ctr1)
        CanParent.Children.Add(Ctr2)

        If bolShowCtrl Then
            ShowCtrlPoint(True)
        End If
    End Sub

    Public Overrides Sub RemoveFromParent()
        CanParent.Children.Remove(Ctr1)
        CanParent.Children.Remove(Ctr2)
        CanParent.Children.Remove(Me)
    End Sub

    Public Overrides Sub Rota(ByVal A As Double)
        Dim rotatTransform As New RotateTransform(A)

        ' The rotation origin is relative, so the axes turn about the centre of their rendered
        ' bounds. The same transform instance is then applied to both handles.
        Me.RenderTransformOrigin = New Point(0.5, 0.5)
        Me.RenderTransform = rotatTransform

        Ctr1.RenderTransform = rotatTransform
        Ctr2.RenderTransform = rotatTransform
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolMoving = True
        Dim sh As Shape = CType(sender, Shape)
        ' Capturing the mouse keeps move events coming to this handle even when the cursor outruns
        ' it.
        sh.CaptureMouse()
        RaiseEvent CtrlChangeBegin(Me, pts)
    End Sub

    Private Sub ctr_PreviewMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim ctr As SpPoint = CType(sender, SpPoint)
        Dim p As Point = e.GetPosition(CanParent)

        If bolMoving Then
            Select Case ctr.Tag.ToString()
                Case "c1"
                    ' Dragging c1 moves the whole figure. p2 is worked out before pts(0) changes,
                    ' so the offset comes from the old positions. For example, Pt(0)=(100,100),
                    ' Pt(1)=(150,80) and a drag to (110,120) give p2=(160,100).
                    Dim p2 As New Point(p.X - Pt(0).X + Pt(1).X, p.Y - Pt(0).Y + Pt(1).Y)
                    pts(0) = p
                    SetPoint(1, p2)

                    ctr.CenterPt = p
                    Ctr2.CenterPt = p2
                Case "c2"
                    ' Dragging c2 moves only the second point, which changes both axis lengths and
                    ' leaves the centre where it is.
                    SetPoint(1, p)
                    ctr.CenterPt = p
            End Select

            Me.InvalidateVisual()
        End If
    End Sub

    Private Sub ctr_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        bolMoving = False
        Dim sh As Shape = CType(sender, Shape)
        sh.ReleaseMouseCapture()
        ' Releasing a handle makes this shape the current one in CuSp and shows its handles again.
        CuSp = Me
        ShowCtrlPoint(True)
        RaiseEvent CtrlChangeEnd(Me, pts)
    End Sub
End Class
