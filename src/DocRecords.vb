' The records a document is saved as (getPageList) and opened from (RestorePage, AddInkImage): a
' document is an ArrayList of pages, each an ArrayList of these and of plain values. Points are
' the shapes' own System.Windows.Point values; colours are "#AARRGGBB" strings, fil Nothing meaning
' no fill; dashArray is the DoubleCollection text; strokes are the StrokeCollectionConverter text
' or "NoStrokes"; data is the whole media file.

' The stroke, dash, fill and thickness every shape keeps.
<Serializable> Public MustInherit Class SeShape
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeLine
    Inherits SeShape
    Public p1, p2 As Point
End Class

<Serializable> Public Class SeRectangle
    Inherits SeShape
    Public p1, p2, p3, p4 As Point
End Class

<Serializable> Public Class SeEllipse
    Inherits SeShape
    Public p1, p2, p3, p4 As Point
End Class

<Serializable> Public Class SeSquare
    Inherits SeShape
    Public p1, p2, p3, p4 As Point
End Class

<Serializable> Public Class SeCircle
    Inherits SeShape
    Public p1, p2 As Point
End Class

<Serializable> Public Class SeCircle2
    Inherits SeShape
    Public p1, p2 As Point
End Class

<Serializable> Public Class SeCircle3
    Inherits SeShape
    Public p1, p2, p3 As Point
End Class

<Serializable> Public Class SeTriangle
    Inherits SeShape
    Public p1, p2, p3 As Point
End Class

<Serializable> Public Class SeParallelogram
    Inherits SeShape
    Public p1, p2, p3 As Point
End Class

''' <summary>
''' P5 stays (0,0) for a four-corner polygon.
''' </summary>
<Serializable> Public Class SePolyon
    Inherits SeShape
    Public p1, p2, P3, P4, P5 As Point
End Class

<Serializable> Public Class SeRegPolygon
    Inherits SeShape
    Public p1, p2 As Point
End Class

<Serializable> Public Class SeCooidinate
    Inherits SeShape
    Public p1, p2 As Point
End Class

''' <summary>
''' A plain WPF Rectangle placed by InkCanvas Left/Top.
''' </summary>
<Serializable> Public Class SerRectange
    Inherits SeShape
    Public w, h, Lft, top, radx, rady As Double
End Class

<Serializable> Public Class SerEllipse
    Inherits SeShape
    Public w, h, Lft, top As Double
End Class

''' <summary>
''' A page background (img only) or a picture layer; scxM is the layer's Tag.
''' </summary>
<Serializable> Public Class SerImage
    Public img As System.Drawing.Bitmap
    Public ImgType As String
    Public lft, top, scX, scY, AngRot As Double
    Public scxM As Object
End Class

<Serializable> Public Class SerTextbox
    Public txt, strokes, fcolor, bcolor As String
    Public lft, top, tWidth, tHeight, fSize As Double
End Class

<Serializable> Public Class SerLink
    Public LinkFile, LinkNaem, LinkType As String
    Public lft, top, tWidth, tHeight As Double
End Class

<Serializable> Public Class SerMp3
    Public LinkFile As String
    Public data As Byte()
    Public lft, top As Double
End Class

<Serializable> Public Class SerNewMp3
    Public LinkFile As String
    Public data As Byte()
    Public lft, top As Double
End Class

<Serializable> Public Class SerVideo
    Public LinkFile As String
    Public data As Byte()
    Public lft, top, tWidth, tHeight As Double
End Class

<Serializable> Public Class SerFlash
    Public LinkFile As String
    Public data As Byte()
    Public lft, top, tWidth, tHeight As Double
End Class
