Imports System.Windows.Ink
Imports System.Windows.Threading

''' <summary>
''' The page's record of drawing actions, for undo, redo and playback. arrCmd holds the actions in
''' the order they were done; the first intDone of them are in effect on the page, the others were
''' taken back by Undo and wait for Redo. A new action drops those.
''' Fields hold no WPF type, so the order rules also load where WPF does not run.
''' </summary>
Public Class ClsCommand
    ''' <summary>
    ''' The PageNormal this record belongs to.
    ''' </summary>
    Public Pag As Object
    ''' <summary>
    ''' Playback runs while this is True; Pause clears it.
    ''' </summary>
    Public bolPlay As Boolean
    ''' <summary>
    ''' Milliseconds between two replayed actions.
    ''' </summary>
    Public PlaybackSpeed As Double = 500
    Public Event PlayCompleted(ByVal sender As Object)

    Private arrCmd As New ArrayList
    Private intDone As Integer
    ''' <summary>
    ''' True while an action is taken back or put again, so the change events this raises on the
    ''' page record nothing.
    ''' </summary>
    Private bolApplying As Boolean
    Private tmPlay As Object

    ''' <summary>
    ''' Strokes added to and removed from an ink canvas by one change of its strokes. The editing
    ''' mode and erase count are not needed to take the change back.
    ''' </summary>
    Public Sub RecInk(ByVal can As InkCanvas, ByVal added As StrokeCollection, ByVal removed As StrokeCollection, ByVal mode As InkCanvasEditingMode, ByVal n As Integer)
        Record(New CmdInk With {.Can = can, .Added = added, .Removed = removed})
    End Sub

    ''' <summary>
    ''' Selected strokes moved or resized from oldRect to newRect.
    ''' </summary>
    Public Sub RecInkMR(ByVal can As InkCanvas, ByVal strokes As StrokeCollection, ByVal oldRect As Rect, ByVal newRect As Rect)
        Record(New CmdInkMR With {.Strokes = strokes, .OldRect = oldRect, .NewRect = newRect})
    End Sub

    ''' <summary>
    ''' An element added to a canvas and placed at left dx, top dy.
    ''' </summary>
    Public Sub RecImgCan(ByVal can As Canvas, ByVal el As UIElement, ByVal dx As Double, ByVal dy As Double)
        Record(New CmdImgCan With {.Can = can, .El = el, .X = dx, .Y = dy})
    End Sub

    ''' <summary>
    ''' A shape's points changed by its handles from oldPts to newPts.
    ''' </summary>
    Public Sub RecShpAdj(ByVal sender As Object, ByVal oldPts As ArrayList, ByVal newPts As ArrayList)
        Record(New CmdShpAdj With {.Shp = sender, .OldPts = oldPts, .NewPts = newPts})
    End Sub

    Private Sub Record(ByVal cmd As CmdAction)
        If bolApplying Then Exit Sub
        arrCmd.RemoveRange(intDone, arrCmd.Count - intDone)
        arrCmd.Add(cmd)
        intDone = arrCmd.Count
    End Sub

    Public Sub Undo()
        If intDone = 0 Then Exit Sub
        intDone -= 1
        Apply(arrCmd(intDone), False)
    End Sub

    Public Sub Redo()
        If intDone = arrCmd.Count Then Exit Sub
        Apply(arrCmd(intDone), True)
        intDone += 1
    End Sub

    Private Sub Apply(ByVal cmd As CmdAction, ByVal bolRedo As Boolean)
        bolApplying = True
        Try
            If bolRedo Then cmd.Redo() Else cmd.Undo()
        Finally
            bolApplying = False
        End Try
    End Sub

    ''' <summary>
    ''' Takes every action back, so playback starts from the page as it was before the first.
    ''' </summary>
    Public Sub GoFirst()
        Do While intDone > 0
            Undo()
        Loop
    End Sub

    ''' <summary>
    ''' Puts the actions again one by one, PlaybackSpeed apart, from where the record stands.
    ''' </summary>
    Public Sub Play()
        If Not bolPlay Then Exit Sub
        If tmPlay Is Nothing Then
            Dim tm As New DispatcherTimer
            AddHandler tm.Tick, AddressOf tmPlay_Tick
            tmPlay = tm
        End If
        Dim t As DispatcherTimer = tmPlay
        t.Interval = TimeSpan.FromMilliseconds(PlaybackSpeed)
        t.Start()
    End Sub

    Public Sub Pause()
        bolPlay = False
        If tmPlay IsNot Nothing Then CType(tmPlay, DispatcherTimer).Stop()
    End Sub

    Public Sub Playback()
        bolPlay = True
        GoFirst()
        Play()
    End Sub

    Private Sub tmPlay_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim t As DispatcherTimer = tmPlay
        If intDone < arrCmd.Count Then
            Redo()
            t.Interval = TimeSpan.FromMilliseconds(PlaybackSpeed)
        Else
            t.Stop()
            RaiseEvent PlayCompleted(Me)
        End If
    End Sub

    Private MustInherit Class CmdAction
        Public MustOverride Sub Undo()
        Public MustOverride Sub Redo()
    End Class

    Private Class CmdInk
        Inherits CmdAction
        Public Can, Added, Removed As Object

        Public Overrides Sub Undo()
            Swap(Added, Removed)
        End Sub

        Public Overrides Sub Redo()
            Swap(Removed, Added)
        End Sub

        Private Sub Swap(ByVal scOut As StrokeCollection, ByVal scIn As StrokeCollection)
            Dim sc As StrokeCollection = CType(Can, InkCanvas).Strokes
            For Each s As Stroke In scOut
                If sc.Contains(s) Then sc.Remove(s)
            Next
            For Each s As Stroke In scIn
                If Not sc.Contains(s) Then sc.Add(s)
            Next
        End Sub
    End Class

    Private Class CmdInkMR
        Inherits CmdAction
        Public Strokes, OldRect, NewRect As Object

        Public Overrides Sub Undo()
            MapStrokes(NewRect, OldRect)
        End Sub

        Public Overrides Sub Redo()
            MapStrokes(OldRect, NewRect)
        End Sub

        ''' <summary>
        ''' Maps rFrom onto rTo, e.g. (0,0,10,10) onto (5,5,20,20) doubles each stroke's size about
        ''' the corner and moves it by (5,5).
        ''' </summary>
        Private Sub MapStrokes(ByVal rFrom As Rect, ByVal rTo As Rect)
            Dim m As New Matrix
            m.Translate(-rFrom.X, -rFrom.Y)
            m.Scale(rTo.Width / rFrom.Width, rTo.Height / rFrom.Height)
            m.Translate(rTo.X, rTo.Y)
            CType(Strokes, StrokeCollection).Transform(m, False)
        End Sub
    End Class

    Private Class CmdImgCan
        Inherits CmdAction
        Public Can, El As Object
        Public X, Y As Double

        Public Overrides Sub Undo()
            CType(Can, Canvas).Children.Remove(El)
        End Sub

        Public Overrides Sub Redo()
            CType(Can, Canvas).Children.Add(El)
            Canvas.SetLeft(El, X)
            Canvas.SetTop(El, Y)
        End Sub
    End Class

    ''' <summary>
    ''' Shp is reached late-bound (pts, InvalidateVisual, ShowCtrlPoint). Its handles are hidden,
    ''' as they would stand on the points replaced.
    ''' </summary>
    Private Class CmdShpAdj
        Inherits CmdAction
        Public Shp As Object
        Public OldPts, NewPts As ArrayList

        Public Overrides Sub Undo()
            SetPts(OldPts)
        End Sub

        Public Overrides Sub Redo()
            SetPts(NewPts)
        End Sub

        Private Sub SetPts(ByVal p As ArrayList)
            Dim ptsShp As ArrayList = Shp.pts
            For i As Integer = 0 To p.Count - 1
                ptsShp(i) = p(i)
            Next
            Shp.InvalidateVisual()
            Shp.ShowCtrlPoint(False)
        End Sub
    End Class
End Class
