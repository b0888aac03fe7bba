' Stands in for Pscs.DragCanvas of the outside assembly Pscs: the project's own replacement,
' written from the program's callers. A Canvas whose children the user drags with the mouse.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace Pscs

    Public Class DragCanvas
        Inherits Canvas

        ' Children are draggable until the program says otherwise (the page turns it off for its
        ' ink layers and per tool mode; the rulers rely on the default).
        Public Shared ReadOnly CanBeDraggedProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("CanBeDragged", GetType(Boolean), GetType(DragCanvas), New PropertyMetadata(True))

        Public Shared Function GetCanBeDragged(ByVal el As UIElement) As Boolean
            Return CBool(el.GetValue(CanBeDraggedProperty))
        End Function

        Public Shared Sub SetCanBeDragged(ByVal el As UIElement, ByVal value As Boolean)
            el.SetValue(CanBeDraggedProperty, value)
        End Sub

        ' False stops all dragging on this canvas.
        Public Property AllowDragging As Boolean = True
        ' False keeps a dragged child inside the canvas.
        Public Property AllowDragOutOfView As Boolean = False

        Private mChild As UIElement      ' child under the press, Nothing when no drag can start
        Private mStart As Point          ' press position in canvas coordinates
        Private mX, mY As Double         ' child's Left and Top (or Bottom) at the press
        Private mByBottom As Boolean
        Private mMoving As Boolean

        Protected Overrides Sub OnPreviewMouseLeftButtonDown(ByVal e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonDown(e)
            mChild = Nothing
            mMoving = False
            If Not AllowDragging Then Exit Sub
            Dim el As UIElement = ChildUnder(TryCast(e.OriginalSource, DependencyObject))
            If el Is Nothing OrElse Not GetCanBeDragged(el) Then Exit Sub
            mChild = el
            mStart = e.GetPosition(Me)
            mByBottom = Double.IsNaN(GetTop(el)) AndAlso Not Double.IsNaN(GetBottom(el))
            mX = Num(GetLeft(el))
            mY = Num(If(mByBottom, GetBottom(el), GetTop(el)))
        End Sub

        ' The press itself is left to the child (clicks still work); the drag starts once the
        ' mouse has moved the system drag distance with the button held.
        Protected Overrides Sub OnPreviewMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnPreviewMouseMove(e)
            If mChild Is Nothing Then Exit Sub
            If e.LeftButton <> MouseButtonState.Pressed Then
                EndDrag()
                Exit Sub
            End If
            Dim p As Point = e.GetPosition(Me)
            Dim dx As Double = p.X - mStart.X
            Dim dy As Double = p.Y - mStart.Y
            If Not mMoving Then
                If Math.Abs(dx) < SystemParameters.MinimumHorizontalDragDistance AndAlso
                   Math.Abs(dy) < SystemParameters.MinimumVerticalDragDistance Then Exit Sub
                mMoving = True
                CaptureMouse()
            End If
            Dim x As Double = mX + dx
            Dim y As Double = If(mByBottom, mY - dy, mY + dy)
            If Not AllowDragOutOfView Then
                x = Math.Max(0, Math.Min(x, ActualWidth - mChild.RenderSize.Width))
                y = Math.Max(0, Math.Min(y, ActualHeight - mChild.RenderSize.Height))
            End If
            SetLeft(mChild, x)
            If mByBottom Then SetBottom(mChild, y) Else SetTop(mChild, y)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnPreviewMouseLeftButtonUp(ByVal e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonUp(e)
            If mMoving Then e.Handled = True
            EndDrag()
        End Sub

        ' Only this canvas losing the mouse ends a drag (a child's loss bubbles here too, e.g. when
        ' the drag takes the mouse from a pressed button).
        Protected Overrides Sub OnLostMouseCapture(ByVal e As MouseEventArgs)
            MyBase.OnLostMouseCapture(e)
            If e.OriginalSource IsNot Me Then Exit Sub
            mChild = Nothing
            mMoving = False
        End Sub

        Private Sub EndDrag()
            Dim wasMoving As Boolean = mMoving
            mChild = Nothing
            mMoving = False
            If wasMoving Then ReleaseMouseCapture()
        End Sub

        ' The direct child of this canvas that holds the element under the mouse.
        Private Function ChildUnder(ByVal d As DependencyObject) As UIElement
            Do While d IsNot Nothing
                Dim parent As DependencyObject
                If TypeOf d Is Visual OrElse TypeOf d Is Media3D.Visual3D Then
                    parent = VisualTreeHelper.GetParent(d)
                Else
                    parent = LogicalTreeHelper.GetParent(d)
                End If
                If parent Is Me Then Return TryCast(d, UIElement)
                d = parent
            Loop
            Return Nothing
        End Function

        Private Shared Function Num(ByVal v As Double) As Double
            Return If(Double.IsNaN(v), 0, v)
        End Function

    End Class

End Namespace
