Imports System.Windows.Ink

''' <summary>
''' The stroke of the ink rectangle mode: the outline of the box between two corners. The first
''' stylus point stays the start corner, which PageNormal reads back as the fixed corner.
''' </summary>
Public Class InkStrokeRect
    Inherits Stroke

    Public Sub New(ByVal pts As StylusPointCollection)
        MyBase.New(pts)
    End Sub

    '矩形边框：s1 → 右上 → s2 → 左下 → s1
    Public Sub Update(ByVal s1 As StylusPoint, ByVal s2 As StylusPoint)
        Me.StylusPoints = New StylusPointCollection(New Point() {
            New Point(s1.X, s1.Y), New Point(s2.X, s1.Y), New Point(s2.X, s2.Y),
            New Point(s1.X, s2.Y), New Point(s1.X, s1.Y)})
    End Sub
End Class
