' A clock control whose Start/Stop button creates or disposes a one-second System.Timers.Timer.
' Each tick is posted to the UI dispatcher to write the current time into tbTime. A thumb changes
' the number in txtTime by vertical drag, and hovering any of the control's inputs turns dragging
' of CanClock off until the pointer leaves.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Pscs

Public Class CtrlClock

    ' The running clock's timer; Nothing while the clock is stopped.
    Private timer As System.Timers.Timer

    Private Sub ButBegin_Click(sender As Object, e As RoutedEventArgs) Handles ButBegin.Click
        ' A click while the clock runs (the button reads Stop) stops it.
        If timer IsNot Nothing Then
            ' Clearing the field after disposal lets the next click build a new timer.
            timer.Dispose()
            timer = Nothing
            ButBegin.Content = "Start"
            Exit Sub
        End If
        timer = New System.Timers.Timer
        timer.Interval = 1000
        ' tm_SetClock takes no parameters; VB's relaxed delegate conversion lets it handle
        ' Elapsed.
        AddHandler timer.Elapsed, AddressOf Me.tm_SetClock
        timer.Start()
        ButBegin.Content = "Stop"
    End Sub

    Public Sub tm_SetClock()
        ' Elapsed fires on a thread-pool thread, so the tbTime update is queued on the application
        ' dispatcher.
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New DispatcherOperationCallback(AddressOf SetClock1), Nothing)
    End Sub

    Private Function SetClock1(ByVal arg As Object) As Int16 'SetClock1: Writes current time To tbTime textbox
        Dim sSecond As String = Now.Second.ToString
        If sSecond.Length < 2 Then sSecond = "0" + sSecond
        ' Minutes and seconds are padded to two digits but the hour is not, giving 9:05:07.
        tbTime.Text = Now.Hour & ":" & Now.Minute.ToString("00") & ":" & sSecond
        Return 0
    End Function

    Private Sub Thumb1_DragDelta(sender As Object, e As Primitives.DragDeltaEventArgs) Handles Thumb1.DragDelta
        ' Val returns 0 for non-numeric text; dragging 3 pixels down from "10" gives 13.
        Dim iVal = Val(txtTime.Text) + e.VerticalChange
        txtTime.Text = iVal
    End Sub

    Private Sub ButBegin_MouseEnter(sender As Object, e As MouseEventArgs) Handles ButBegin.MouseEnter, RadioButton1.MouseEnter, RadioButton2.MouseEnter, txtTime.MouseEnter, Thumb1.MouseEnter
        DragCanvas.SetCanBeDragged(CanClock, False)
    End Sub

    Private Sub ButBegin_MouseLeave(sender As Object, e As MouseEventArgs) Handles ButBegin.MouseLeave, RadioButton1.MouseLeave, RadioButton2.MouseLeave, txtTime.MouseLeave, Thumb1.MouseLeave
        DragCanvas.SetCanBeDragged(CanClock, True)
    End Sub
End Class
