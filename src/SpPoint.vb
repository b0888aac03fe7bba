''' <summary>
''' A handle of a shape: a small square centred on CenterPt, in the coordinates of the canvas the
''' shape is on. It starts hidden; the owning shape adds it to the canvas, places and shows it, and
''' handles its mouse events.
''' </summary>
Public Class SpPoint
    Inherits System.Windows.Shapes.Shape

    Private Const HalfSide As Double = 4
    Private mCenterPt As Point

    Public Sub New(ByRef can As InkCanvas)
        Stroke = Brushes.Black
        Fill = Brushes.White
        Visibility = Windows.Visibility.Hidden
    End Sub

    Public Property CenterPt As Point
        Get
            Return mCenterPt
        End Get
        Set(ByVal value As Point)
            mCenterPt = value
            InvalidateVisual()
        End Set
    End Property

    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Return New RectangleGeometry(New Rect(mCenterPt.X - HalfSide, mCenterPt.Y - HalfSide, 2 * HalfSide, 2 * HalfSide))
        End Get
    End Property
End Class
