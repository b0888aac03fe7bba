Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class SspRectangle
    Inherits BaseSSp

    Dim bolMoving As Boolean
    Dim Ctr1 As Point
    Dim Ctr2 As Point
    Dim Ctr3 As Point
    Dim Ctr4 As Point

    Public Event CtrlChangeBegin(Sender As Object, pts As ArrayList)
    Public Event CtrlChangeEnd(Sender As Object, pts As ArrayList)

    Public Sub New(ByRef mCanParent As Canvas)
        MyBase.New(mCanParent)
        Ctr1 = New Point()
        Ctr2 = New Point()
        Ctr3 = New Point()
        Ctr4 = New Point()
    End Sub

    ''' <summary>
    ''' WPF reads this whenever it measures or renders the shape, so the outline always follows the
    ''' current Pt(0) and Pt(1).
    ''' </summary>
    Protected Overrides ReadOnly Property DefiningGeometry() As System.Windows.Media.Geometry
        Get
            Dim myRectangleGeometry As New RectangleGeometry()

            ' Rect(Point, Point) normalizes the corners, so either diagonal order works:
            ' Pt(0)=(50,80) and Pt(1)=(10,20) still give X=10, Y=20, width 40, height 60.
            Dim rect As New Rect(Pt(0), Pt(1))

            myRectangleGeometry.Rect = rect
            ' Zero radii keep the corners square.
            myRectangleGeometry.RadiusX = 0
            myRectangleGeometry.RadiusY = 0

            ' Reading the geometry also rewrites pts(2) and pts(3) as the other two corners, so
            ' pts needs at least four entries. For Pt(0)=(10,20) and Pt(1)=(50,80), these become
            ' (50,20) and (10,80).
            pts(2) = New Point(Pt(1).X, Pt(0).Y)
            pts(3) = New Point(Pt(0).X, Pt(1).Y)

            Return myRectangleGeometry
        End Get
    End Property

    Public Overrides Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        ' The shape becomes a child of the canvas passed to the constructor.
        CanParent.Children.Add(Me)
    End Sub

    Public Overrides Sub RemoveFromParent()
        ' Children.Remove does nothing when the shape is not currently a child.
        CanParent.Children.Remove(Me)
    End Sub
End Class
