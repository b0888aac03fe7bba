''' <summary>
''' Base of the shapes drawn on a plain Canvas (SspRectangle). pts holds four boxed Points from the
''' start: the two corners a shape is set by and the two its geometry derives.
''' </summary>
Public MustInherit Class BaseSSp
    Inherits System.Windows.Shapes.Shape

    Protected CanParent As Canvas
    Public pts As New ArrayList From {New Point, New Point, New Point, New Point}

    Public Sub New(ByRef mCanParent As Canvas)
        CanParent = mCanParent
        Stroke = Brushes.Black
    End Sub

    Public Function Pt(ByVal i As Integer) As Point
        Return CType(pts(i), Point)
    End Function

    Public Overridable Sub AddtoParent(Optional ByVal bolShowCtrl As Boolean = True)
        CanParent.Children.Add(Me)
    End Sub

    Public Overridable Sub RemoveFromParent()
        CanParent.Children.Remove(Me)
    End Sub
End Class
