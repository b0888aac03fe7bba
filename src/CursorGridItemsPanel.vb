''' <summary>
''' Lays its children out in a grid of equal cells, as many per row as the width allows, row after
''' row. The cell is as big as the largest child. Example: cells 40 wide in 130 give 3 per row.
''' </summary>
Public Class CursorGridItemsPanel
    Inherits Panel

    Private cellW, cellH As Double

    Protected Overrides Function MeasureOverride(ByVal availableSize As Size) As Size
        cellW = 0 : cellH = 0
        For Each el As UIElement In InternalChildren
            el.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            cellW = Math.Max(cellW, el.DesiredSize.Width)
            cellH = Math.Max(cellH, el.DesiredSize.Height)
        Next
        Dim n As Integer = InternalChildren.Count
        Dim cols As Integer = ColCount(availableSize.Width)
        Return New Size(Math.Min(n, cols) * cellW, Math.Ceiling(n / cols) * cellH)
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        Dim cols As Integer = ColCount(finalSize.Width)
        For i As Integer = 0 To InternalChildren.Count - 1
            InternalChildren(i).Arrange(New Rect((i Mod cols) * cellW, (i \ cols) * cellH, cellW, cellH))
        Next
        Return finalSize
    End Function

    ' At least one column; with no width limit all children stand in one row.
    Private Function ColCount(ByVal w As Double) As Integer
        If cellW = 0 Or Double.IsInfinity(w) Then Return Math.Max(1, InternalChildren.Count)
        Return Math.Max(1, CInt(Math.Floor(w / cellW)))
    End Function
End Class
