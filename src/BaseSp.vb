''' <summary>
''' Base of the drawn shapes (spLine, spRectangle, ...). A shape keeps its points in pts, in the
''' coordinates of the InkCanvas it is drawn on, and builds its geometry from them on every render,
''' so a change to pts shows after InvalidateVisual. Each shape makes, places and drags its own
''' handles (SpPoint).
''' </summary>
Public MustInherit Class BaseSp
    Inherits System.Windows.Shapes.Shape

    Protected CanParent As InkCanvas
    ''' <summary>
    ''' Boxed Points, read late-bound (pts(i).x) by the shapes and the page.
    ''' </summary>
    Public pts As New ArrayList
    ''' <summary>
    ''' Work points of the shapes' handle drags.
    ''' </summary>
    Protected P1, P2, P3, P4 As Point

    ''' <summary>
    ''' Every shape declares and raises its own events of these names, so a handler must be
    ''' attached through the shape's own class to be called.
    ''' </summary>
    Public Event CtrlChangeBegin(ByVal Sender As Object, ByVal pts As ArrayList)
    Public Event CtrlChangeEnd(ByVal Sender As Object, ByVal pts As ArrayList)

    ''' <summary>
    ''' CanParent is set before the shape's field initialisers run, so they can make their handles
    ''' on it. The stroke is black until the page sets another.
    ''' </summary>
    Public Sub New(ByRef mCanParent As InkCanvas)
        CanParent = mCanParent
        Stroke = Brushes.Black
    End Sub

    Public Function Pt(ByVal i As Integer) As Point
        Return CType(pts(i), Point)
    End Function

    Public ReadOnly Property PtCount As Integer
        Get
            Return pts.Count
        End Get
    End Property

    Public Sub AddPoint(ByVal p As Point)
        pts.Add(p)
        InvalidateVisual()
    End Sub

    Public Sub SetPoint(ByVal i As Integer, ByVal p As Point)
        pts(i) = p
        InvalidateVisual()
    End Sub

    Public MustOverride Sub ShowCtrlPoint(ByVal bolShow As Boolean)
    ''' <summary>
    ''' Takes the handles off the canvas; the shape stays.
    ''' </summary>
    Public MustOverride Sub RemoveCtrlPoint()
    ''' <summary>
    ''' x and y are offsets added to every point.
    ''' </summary>
    Public MustOverride Sub Move(ByVal x As Double, ByVal y As Double)
    ''' <summary>
    ''' Adds the shape, then its handles, so the handles draw on top.
    ''' </summary>
    Public MustOverride Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
    Public MustOverride Sub RemoveFromParent()
    Public MustOverride Sub Rota(ByVal A As Double)
End Class

''' <summary>
''' The shape last chosen or edited on the current page; colour, width and dash changes apply to
''' it.
''' </summary>
Public Module ModShape
    Public CuSp As BaseSp
End Module
