' Draws a watermark of three text lines at caller-given points as one half-transparent drawing
' visual hosted inside this element. WPF reaches that visual through the child-count and
' child-lookup overrides. Each ShowWaterMarkInfo call replaces the previous visual. The colour
' depends on the stored page mode, so set the mode before drawing.
Imports System.Windows
Imports System.Windows.Media

Public Class MyVisualHost
    Inherits FrameworkElement

    Private _children As VisualCollection
    Public CuPageMade As ModMain.BgMode

    Public Sub New()
        ' Passing Me as parent attaches every added visual to this element's visual tree.
        _children = New VisualCollection(Me)
        CuPageMade = ModMain.BgMode.BgTransp_semi
    End Sub
    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return _children.Count
        End Get
    End Property


    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return _children(index)
    End Function


    Public Sub SetCuPageMode(ByVal mode As ModMain.BgMode)
        ' Changing the mode does not redraw; it affects only the next ShowWaterMarkInfo call.
        CuPageMade = mode

    End Sub

    Public Sub ShowWaterMarkInfo(p1 As Point, p2 As Point, p3 As Point)
        ' Clearing first keeps at most one child, so the child count is 0 or 1.
        _children.Clear()
        Dim dwg As DrawingContext
        Dim drawingVisual As New DrawingVisual()
        dwg = drawingVisual.RenderOpen()

        Dim ft As New FormattedText("", System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, New Typeface("Verdana"), 56, System.Windows.Media.Brushes.Gray)
        Dim ft2 As New FormattedText(ModLang.WaterMark1, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, New Typeface("Verdana"), 20, System.Windows.Media.Brushes.Gray)
        Dim ft3 As New FormattedText(ModLang.WaterMark2, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, New Typeface("Verdana"), 20, System.Windows.Media.Brushes.Gray)
        ' This opacity applies to all three texts together.
        drawingVisual.Opacity = 0.5
        ' Only BgBlack switches to Snow; every other mode keeps the gray brushes.
        Select Case CuPageMade
            Case ModMain.BgMode.BgBlack
                ft.SetForegroundBrush(System.Windows.Media.Brushes.Snow)
                ft2.SetForegroundBrush(System.Windows.Media.Brushes.Snow)
                ft3.SetForegroundBrush(System.Windows.Media.Brushes.Snow)
        End Select

        dwg.DrawText(ft, p1)
        dwg.DrawText(ft2, p2)
        dwg.DrawText(ft3, p3)

        ' Content is committed on Close, so closing must come before the visual is added.
        dwg.Close()

        _children.Add(drawingVisual)
    End Sub

End Class
