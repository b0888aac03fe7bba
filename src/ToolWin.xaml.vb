''' <summary>
''' Namespace and name must match x:Class in ToolWin.xaml, which declares Viewbox1.
''' It is the mini toolbar's page view (WinToolbar3.ThumbWin): it shows the current page.
''' </summary>
Public Class ToolWin

    Public Sub ClearLBPageShot()
        Viewbox1.Child = Nothing
    End Sub

    Public Sub AddVisualToLB(ByVal vis As Visual)
        Viewbox1.Child = New Rectangle With {.Width = 160, .Height = 120, .Fill = New VisualBrush(vis)}
    End Sub

End Class
