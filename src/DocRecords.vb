' The records a document is saved as (getPageList) and opened from (RestorePage, AddInkImage): a
' document is an ArrayList of pages, each an ArrayList of these and of plain values. Points are
' the shapes' own System.Windows.Point values; colours are "#AARRGGBB" strings, fil Nothing meaning
' no fill; dashArray is the DoubleCollection text; strokes are the StrokeCollectionConverter text
' or "NoStrokes"; data is the whole media file.

<Serializable> Public Class SeLine
    Public p1, p2 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeRectangle
    Public p1, p2, p3, p4 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeEllipse
    Public p1, p2, p3, p4 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeSquare
    Public p1, p2, p3, p4 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeCircle
    Public p1, p2 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeCircle2
    Public p1, p2 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeCircle3
    Public p1, p2, p3 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeTriangle
    Public p1, p2, p3 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeParallelogram
    Public p1, p2, p3 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

''' <summary>
''' P5 stays (0,0) for a four-corner polygon.
''' </summary>
<Serializable> Public Class SePolyon
    Public p1, p2, P3, P4, P5 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeRegPolygon
    Public p1, p2 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SeCooidinate
    Public p1, p2 As Point
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

''' <summary>
''' A plain WPF Rectangle placed by InkCanvas Left/Top.
''' </summary>
<Serializable> Public Class SerRectange
    Public w, h, Lft, top, radx, rady As Double
    Public stk, dashArray, fil As String
    Public thick As Double
End Class

<Serializable> Public Class SerEllipse
    Public w, h, Lft, top As Double
    Public stk, dashArray, fil As String
    Public thick As Double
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
