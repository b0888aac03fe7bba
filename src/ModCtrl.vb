''' <summary>
''' Helpers shared by the controls the page holds (players, text boxes): the resize grip and the
''' ink layer's editing mode for a CurMode string.
''' </summary>
Friend Module ModCtrl

    ''' <summary>
    ''' Dragging the grip sizes ctl so that its bottom-right corner follows the pointer.
    ''' </summary>
    Friend Sub HookGrip(ByVal grip As FrameworkElement, ByVal ctl As FrameworkElement)
        AddHandler grip.PreviewMouseLeftButtonDown, Sub(s, e)
                                                         grip.CaptureMouse()
                                                         e.Handled = True
                                                     End Sub
        AddHandler grip.PreviewMouseMove, Sub(s, e)
                                              If Not grip.IsMouseCaptured Then Exit Sub
                                              Dim p As Point = e.GetPosition(ctl)
                                              ctl.Width = Math.Max(60, p.X)
                                              ctl.Height = Math.Max(40, p.Y)
                                          End Sub
        AddHandler grip.PreviewMouseLeftButtonUp, Sub(s, e) grip.ReleaseMouseCapture()
    End Sub

    ''' <summary>
    ''' CurMode strings of PlayerElment ("EraseByPoint") and CtrlTextBox ("earsepoint") both map
    ''' here; "arrow", "move", "text" and anything else give None.
    ''' </summary>
    Friend Function InkModeOf(ByVal mode As String) As InkCanvasEditingMode
        Select Case LCase(mode)
            Case "pen" : Return InkCanvasEditingMode.Ink
            Case "select" : Return InkCanvasEditingMode.Select
            Case "earsepoint", "erasebypoint" : Return InkCanvasEditingMode.EraseByPoint
            Case "earsestroke", "erasebystroke" : Return InkCanvasEditingMode.EraseByStroke
            Case Else : Return InkCanvasEditingMode.None
        End Select
    End Function
End Module
