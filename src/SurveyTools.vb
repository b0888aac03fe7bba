Imports System.Linq
Imports System.Globalization

''' <summary>
''' The survey tools the page adds (PageNormal.AddSurveyTool): set squares of 45° and 30°, a
''' protractor, a ruler and a level ruler, drawn in code with a centimetre scale.
''' AngRot turns the tool: the page passes the angle (degrees) swept since its last pointer move
''' (PageNormal.PrintAndTools.vb), so each value set is added to the tool's rotation; reading gives
''' the whole rotation. The page chooses the pivot through RenderTransformOrigin.
''' </summary>
Public MustInherit Class SurveyTool
    Inherits UserControl

    ''' <summary>
    ''' WPF units are 1/96 inch, so one millimetre is 96 / 25.4 ≈ 3.78 units and a 10-tick
    ''' centimetre spans about 37.8 units.
    ''' </summary>
    Protected Const MM As Double = 96 / 25.4
    Protected Shared LinePen As New Pen(Brushes.Black, 1)
    ''' <summary>
    ''' Alpha 110 of 255 makes the light-blue body translucent, so the page stays visible under the
    ''' tool.
    ''' </summary>
    Protected Shared Glass As New SolidColorBrush(Color.FromArgb(110, 173, 216, 230))
    ''' <summary>
    ''' A single RotateTransform per tool: the constructor makes it the RenderTransform and AngRot
    ''' only changes its Angle.
    ''' </summary>
    Private mRotate As New RotateTransform(0)

    Protected Sub New(ByVal w As Double, ByVal h As Double)
        Width = w : Height = h
        RenderTransform = mRotate
    End Sub

    Public Property AngRot As Double
        Get
            Return mRotate.Angle
        End Get
        Set(ByVal value As Double)
            ' The setter adds rather than assigns. Setting 5 and then -2 leaves Angle at 3, and
            ' reading returns 3. To reach an absolute angle, pass its difference from the current
            ' one.
            mRotate.Angle += value
        End Set
    End Property

    ''' <summary>
    ''' n millimetre ticks from (x0, y0) along the unit direction (dx, dy), drawn towards the
    ''' normal (nx, ny): 5 long, 8 at half centimetres, 12 with the number at centimetres.
    ''' </summary>
    Protected Sub Ticks(ByVal dc As DrawingContext, ByVal x0 As Double, ByVal y0 As Double, ByVal dx As Double, ByVal dy As Double,
                        ByVal nx As Double, ByVal ny As Double, ByVal n As Integer)
        ' 0 To n is inclusive, so n + 1 ticks are drawn. n = 70 covers 0..70 mm and labels 0 to 7.
        For i As Integer = 0 To n
            ' Examples: i = 10 gives 12, i = 15 gives 8, i = 3 gives 5.
            Dim L As Double = If(i Mod 10 = 0, 12, If(i Mod 5 = 0, 8, 5))
            Dim p As New Point(x0 + dx * i * MM, y0 + dy * i * MM)
            dc.DrawLine(LinePen, p, New Point(p.X + nx * L, p.Y + ny * L))
            ' The number sits 20 units out along the normal, past the longest 12-unit tick.
            ' Integer division turns millimetres into centimetres, so i = 30 is labelled "3".
            If i Mod 10 = 0 Then Label(dc, (i \ 10).ToString, New Point(p.X + nx * 20, p.Y + ny * 20))
        Next
    End Sub

    Protected Sub Label(ByVal dc As DrawingContext, ByVal s As String, ByVal c As Point)
        ' PixelsPerDip comes from the DPI of the monitor showing this control, so the text renders
        ' sharply at that scale.
        Dim ft As New FormattedText(s, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"), 10, Brushes.Black,
                                    VisualTreeHelper.GetDpi(Me).PixelsPerDip)
        dc.DrawText(ft, New Point(c.X - ft.Width / 2, c.Y - ft.Height / 2))
    End Sub

    Protected Sub Poly(ByVal dc As DrawingContext, ByVal ParamArray pts() As Point)
        Dim g As New StreamGeometry
        Using c As StreamGeometryContext = g.Open()
            ' The figure is filled and closed, so the last point joins back to the first and
            ' callers list each corner once. pts needs at least one point.
            c.BeginFigure(pts(0), True, True)
            c.PolyLineTo(pts.Skip(1).ToList(), True, False)
        End Using
        dc.DrawGeometry(Glass, LinePen, g)
    End Sub
End Class

'直角三角尺（45°）：直角在左上角
Public Class CtrlTriangle45
    Inherits SurveyTool

    Public Sub New()
        MyBase.New(320, 320)
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        ' Each leg is 320 units ≈ 84.7 mm, so 70 mm of ticks fit along both legs.
        Poly(dc, New Point(0, 0), New Point(320, 0), New Point(0, 320))
        Ticks(dc, 0, 0, 1, 0, 0, 1, 70)
        Ticks(dc, 0, 0, 0, 1, 1, 0, 70)
    End Sub
End Class

'30°三角尺：直角在左上角，长边水平
Public Class CtrlTriangle30
    Inherits SurveyTool

    Public Sub New()
        ' Height = 340 · tan 30° ≈ 196.3 units, which puts 30° at the right-hand corner. The 80 mm
        ' (≈ 302 units) and 40 mm (≈ 151 units) scales fit the two legs.
        MyBase.New(340, 340 * Math.Tan(Math.PI / 6))
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        Poly(dc, New Point(0, 0), New Point(Width, 0), New Point(0, Height))
        Ticks(dc, 0, 0, 1, 0, 0, 1, 80)
        Ticks(dc, 0, 0, 0, 1, 1, 0, 40)
    End Sub
End Class

'量角器：半圆，圆心在底边中点，每度一刻，每10度标数
Public Class CtrlAngle
    Inherits SurveyTool

    Private Const R As Double = 200

    Public Sub New()
        ' The extra 10 units below the centre line make room for the lower half of the centre mark
        ' drawn last.
        MyBase.New(2 * R, R + 10)
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        Dim c As New Point(R, R)
        Dim g As New StreamGeometry
        Using sc As StreamGeometryContext = g.Open()
            sc.BeginFigure(New Point(0, R), True, True)
            ' From (0, R) to (2R, R), clockwise and not the large arc, this is the upper
            ' half-circle. Closing the figure adds the diameter along y = R.
            sc.ArcTo(New Point(2 * R, R), New Size(R, R), 0, False, SweepDirection.Clockwise, True, False)
        End Using
        dc.DrawGeometry(Glass, LinePen, g)
        For a As Integer = 0 To 180
            Dim rad As Double = a * Math.PI / 180
            ' The unit vector (−cos a, −sin a) points left at a = 0, up at 90 and right at 180, so
            ' degrees increase left to right over the top.
            Dim ux As Double = -Math.Cos(rad), uy As Double = -Math.Sin(rad)
            Dim L As Double = If(a Mod 10 = 0, 12, If(a Mod 5 = 0, 8, 5))
            ' Each tick runs inward from the rim by L, and its label sits 22 units inside the rim.
            dc.DrawLine(LinePen, New Point(c.X + ux * R, c.Y + uy * R), New Point(c.X + ux * (R - L), c.Y + uy * (R - L)))
            If a Mod 10 = 0 Then Label(dc, a.ToString, New Point(c.X + ux * (R - 22), c.Y + uy * (R - 22)))
        Next
        dc.DrawLine(LinePen, New Point(c.X, c.Y - 10), New Point(c.X, c.Y + 10))
    End Sub
End Class

'直尺：20厘米
Public Class CtrlRuler
    Inherits SurveyTool

    Public Sub New()
        ' Width is 200 mm of scale plus 10 units at each end; Ticks starts at x = 10 to match.
        MyBase.New(200 * MM + 20, 60)
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        Poly(dc, New Point(0, 0), New Point(Width, 0), New Point(Width, Height), New Point(0, Height))
        Ticks(dc, 10, 0, 1, 0, 0, 1, 200)
    End Sub
End Class

'水平尺：带水准泡的直尺，刻度从中间的0向两边
Public Class CtrlHorizonRuler
    Inherits SurveyTool

    Public Sub New()
        MyBase.New(300 * MM + 20, 50)
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        Poly(dc, New Point(0, 0), New Point(Width, 0), New Point(Width, Height), New Point(0, Height))
        Dim mid As Double = Width / 2
        ' Two scales start at the middle of the bottom edge and run right and left, with normal
        ' (0, −1) so ticks point up. Each side covers 150 mm, 300 mm in all, and both label the
        ' shared 0.
        Ticks(dc, mid, Height, 1, 0, 0, -1, 150)
        Ticks(dc, mid, Height, -1, 0, 0, -1, 150)
        ' The vial and bubble are drawn at fixed positions about mid. The two lines at ±12 bracket
        ' the 18-unit-wide bubble.
        dc.DrawRoundedRectangle(Brushes.LightYellow, LinePen, New Rect(mid - 40, 4, 80, 14), 7, 7)
        dc.DrawEllipse(Brushes.YellowGreen, Nothing, New Point(mid, 11), 9, 5)
        dc.DrawLine(LinePen, New Point(mid - 12, 4), New Point(mid - 12, 18))
        dc.DrawLine(LinePen, New Point(mid + 12, 4), New Point(mid + 12, 18))
    End Sub
End Class
