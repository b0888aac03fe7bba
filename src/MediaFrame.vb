''' <summary>
''' The frame PlayerElment and CtrlFlash share: a title bar with the maximise/restore button
''' bt_Max and a close button, a body, and the resize grip ResizeGrip1. MPEvent tells the page
''' 1 = maximise, 2 = restore, 3 = close (PageNormal.VideoPEvent / VideoFlashEvent).
''' </summary>
Public MustInherit Class MediaFrame
    Inherits UserControl

    Public Event MPEvent(ByVal flag As Integer)
    Public isMax As Boolean
    Public ResizeGrip1 As New Primitives.ResizeGrip
    Public bt_Max As New Button With {.Content = "□", .Width = 24}
    Protected btClose As New Button With {.Content = "×", .Width = 24}
    Protected Bar As New DockPanel With {.Background = Brushes.DimGray, .LastChildFill = True}
    Protected Title As New TextBlock With {.Foreground = Brushes.White, .Margin = New Thickness(4, 2, 4, 2), .TextTrimming = TextTrimming.CharacterEllipsis}
    Protected Body As New Grid With {.Background = Brushes.Black}

    Protected Sub New()
        Width = 700 : Height = 500
        DockPanel.SetDock(btClose, Dock.Right)
        DockPanel.SetDock(bt_Max, Dock.Right)
        Bar.Children.Add(btClose)
        Bar.Children.Add(bt_Max)
        Dim dp As New DockPanel
        DockPanel.SetDock(Bar, Dock.Top)
        dp.Children.Add(Bar)
        dp.Children.Add(Body)
        Dim g As New Grid
        g.Children.Add(dp)
        ResizeGrip1.HorizontalAlignment = HorizontalAlignment.Right
        ResizeGrip1.VerticalAlignment = VerticalAlignment.Bottom
        ResizeGrip1.Background = Brushes.LightGray
        g.Children.Add(ResizeGrip1)
        Content = g
        HookGrip(ResizeGrip1, Me)
        AddHandler bt_Max.Click, Sub()
                                     isMax = Not isMax
                                     RaiseEvent MPEvent(If(isMax, 1, 2))
                                 End Sub
        AddHandler btClose.Click, Sub() RaiseEvent MPEvent(3)
    End Sub

    ''' <summary>
    ''' Adds an element to the title bar left of the maximise button (e.g. a play button).
    ''' </summary>
    Protected Sub AddToBar(ByVal el As UIElement)
        DockPanel.SetDock(el, Dock.Left)
        Bar.Children.Add(el)
    End Sub
End Class
