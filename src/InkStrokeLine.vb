Imports System.Windows.Ink

''' <summary>
''' The stroke of the ink line mode: PageNormal stretches it from the press point to the pointer.
''' </summary>
Public Class InkStrokeLine
    Inherits Stroke

    Public Sub New(ByVal pts As StylusPointCollection)
        MyBase.New(pts)
    End Sub

    '两点间的直线
    Public Sub Update(ByVal p1 As Point, ByVal p2 As Point)
        Me.StylusPoints = New StylusPointCollection(New Point() {p1, p2})
    End Sub
End Class
