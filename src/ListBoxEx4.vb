' List box whose items are ListBoxExItem containers, so a touch on an item selects it through the
' parent. While the left mouse button is held, mouse moves keep the selection fixed at the index
' seen on the first move, so dragging across items does not change it. Mouse-up resets this. Touch
' input is captured on touch down and released on touch up.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public Class ListBoxSelect
    Inherits ListBox

    ''' <summary>
    ''' -1 means no drag is in progress; otherwise it holds the index kept during the current
    ''' left-button drag.
    ''' </summary>
    Private mCurSelectIndexByMouse As Integer = -1
    Private mCurSelectIndexByTouch As Integer = 0

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New ListBoxExItem()
    End Function

    ''' <summary>
    ''' Items that are already ListBoxExItem serve as their own containers instead of being wrapped.
    ''' </summary>
    Protected Overrides Function IsItemItsOwnContainerOverride(ByVal item As Object) As Boolean
        Return TypeOf item Is ListBoxExItem
    End Function

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If Mouse.LeftButton = MouseButtonState.Pressed Then
            If mCurSelectIndexByMouse = -1 Then
                mCurSelectIndexByMouse = Me.SelectedIndex
            Else
                Me.SelectedIndex = mCurSelectIndexByMouse
            End If
        Else
            Me.ReleaseMouseCapture()
        End If

        mCurSelectIndexByTouch = Me.SelectedIndex

    End Sub

    ' 在 ListBoxEx 中： 
    Protected Overrides Sub OnMouseUp(ByVal e As MouseButtonEventArgs)
        MyBase.OnMouseLeftButtonUp(e)
        mCurSelectIndexByMouse = -1
    End Sub

    ' 在 ListBoxEx 中： 
    Protected Overrides Sub OnTouchDown(ByVal e As TouchEventArgs)
        MyBase.OnTouchDown(e)
        Me.CaptureTouch(e.TouchDevice)
    End Sub

    ' 在 ListBoxEx 中： 
    Protected Overrides Sub OnTouchUp(ByVal e As TouchEventArgs)
        MyBase.OnTouchUp(e)
        Me.ReleaseTouchCapture(e.TouchDevice)
    End Sub
End Class

Public Class ListBoxExItem
    Inherits ListBoxItem

    Private Property ParentSelector() As Selector
        Get
            Return ItemsControl.ItemsControlFromItemContainer(Me)
        End Get

        Set(ByVal value As Selector)
            ' NOP - required to prevent exception in OnPropertyChanged.
        End Set
    End Property

    Protected Overrides Sub OnTouchDown(ByVal e As TouchEventArgs)
        MyBase.OnTouchDown(e)

        Dim selector As ListBoxSelect = CType(Me.ParentSelector, ListBoxSelect)
        If selector IsNot Nothing Then
            ' Selection is set only when it changes, which avoids a redundant SelectionChanged
            ' event.
            Dim newIndex As Integer = selector.ItemContainerGenerator.IndexFromContainer(Me)
            If newIndex <> selector.SelectedIndex Then
                selector.SelectedIndex = newIndex
            End If
        End If
    End Sub


    Protected Overrides Sub OnMouseLeftButtonDown(ByVal e As MouseButtonEventArgs)
        MyBase.OnMouseLeftButtonDown(e)
    End Sub
End Class
