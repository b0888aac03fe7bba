' Switches one canvas between interaction modes according to the page's current CuMode. For each
' mode it sets three things together: the InkCanvas editing mode, whether SetCanBeDragged allows
' dragging, and a cursor, most of them from GetPsCursor. Pen-type modes let the InkCanvas collect
' ink itself, and Selection uses its built-in selection.
Imports IACore
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shell
Imports IAWinFX
Imports IACore.WPFPublicClass.ImageAnalysis
Imports Pscs.DragCanvas
Imports System.Windows.Media.Effects
Imports Shapes

Partial Public Class PageNormal
    Inherits Page

    ''' <summary>
    ''' obj must be an InkCanvas, because every branch except Fill casts it with CType, which throws
    ''' InvalidCastException for any other type. The cursor is assigned through late binding on the
    ''' Object parameter. A mode not listed here leaves obj unchanged.
    ''' </summary>
    Private Sub SetControlCursor(obj As Object)
        Select Case CuMode
            ' Arrow is the only mode that enables dragging. EditingMode None stops the canvas from
            ' taking ink or selection gestures while objects are moved.
            Case ModMain.opMode.Arrow
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, True)
                obj.cursor = GetPsCursor(PsCursor.MoveObj)
            ' This mode relies on InkCanvas's own lasso selection rather than on dragging.
            Case ModMain.opMode.Selection
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.Select
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Selection)
            ' Pen, Pencil and PenHL all use Ink mode and differ here only in cursor. Stroke
            ' appearance is not set by this method.
            Case ModMain.opMode.Pen
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.Ink
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Pen)
            Case ModMain.opMode.Pencil
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.Ink
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Pencil)
            Case ModMain.opMode.PenHL
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.Ink
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.PenHL)
            ' From Bezier through Rect, EditingMode None means the InkCanvas neither collects
            ' strokes nor selects.
            Case ModMain.opMode.Bezier
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Curve)
            Case ModMain.opMode.Ellipse
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Ellipse)
            Case ModMain.opMode.Line
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Line)
            Case ModMain.opMode.Rect
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Rect)
            ' Both erase modes use None rather than InkCanvas's EraseByPoint or EraseByStroke, so
            ' this method only changes the cursor for erasing.
            Case ModMain.opMode.ErasePoint
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.ErasePoint)
            Case ModMain.opMode.EraseStroke
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.EraseStroke)
            ' Fill has an empty branch, so the editing mode, drag flag and cursor from the
            ' previous mode stay in place, and obj is not cast.
            Case ModMain.opMode.Fill

            ' Rotate uses the ScxZoom cursor.
            Case ModMain.opMode.Rotate
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.ScxZoom)
            ' Every shape mode and Text share the cross cursor.
            Case ModMain.opMode.ShpLine, ModMain.opMode.ShpRectangle, ModMain.opMode.ShpEllipse, ModMain.opMode.ShpCircle, ModMain.opMode.ShpCircle2, ModMain.opMode.ShpCircle3, ModMain.opMode.ShpRegPolygon, ModMain.opMode.ShpCoordinate, ModMain.opMode.ShpParallelogram, ModMain.opMode.ShpSquare, ModMain.opMode.ShpTriangle, ModMain.opMode.Text
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = GetPsCursor(PsCursor.Cross)

            ' BlackPointer uses the standard WPF arrow instead of a GetPsCursor cursor.
            Case ModMain.opMode.BlackPointer
                CType(obj, InkCanvas).EditingMode = InkCanvasEditingMode.None
                SetCanBeDragged(obj, False)
                obj.cursor = Cursors.Arrow
        End Select
    End Sub



End Class
