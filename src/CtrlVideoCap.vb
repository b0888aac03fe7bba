''' <summary>
''' Camera view on the main window's drag canvas: a title bar (spTitle), the camera picture (UCVC
''' in WinFHost) and a tool bar (spTool) with Shot and Close; ResizeGrip1 in the tool bar's corner
''' resizes the view. Shot raises CapScrShot for the owner to take the frame. The camera runs from
''' the time the view is shown until CloseInterfaces.
''' </summary>
Public Class CtrlVideoCap
    Inherits UserControl

    Public Event CapScrShot()
    Public spTitle As New StackPanel With {.Orientation = Orientation.Horizontal, .Height = 24, .Background = Brushes.SteelBlue}
    Public spTool As New StackPanel With {.Orientation = Orientation.Horizontal, .Height = 32, .Background = Brushes.LightSteelBlue}
    Public WinFHost As New System.Windows.Forms.Integration.WindowsFormsHost With {.Margin = New Thickness(1)}
    Public ResizeGrip1 As New Primitives.Thumb With {.Width = 14, .Height = 14, .Cursor = Cursors.SizeNWSE, .HorizontalAlignment = HorizontalAlignment.Right, .VerticalAlignment = VerticalAlignment.Bottom}
    Public UCVC As New VideoCapture.CameraControl
    ' The board window is layered (AllowsTransparency), where a WinForms child is not drawn, so
    ' the camera's pictures are shown over it in WPF.
    Private ImgFrame As New Image With {.Margin = New Thickness(1), .Stretch = Stretch.Fill}
    Private WithEvents tmFrame As New System.Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(200)}

    Public Sub New()
        spTitle.Children.Add(New TextBlock With {.Text = "Camera", .Foreground = Brushes.White, .Margin = New Thickness(6, 3, 6, 3)})
        For Each s As String In New String() {"Shot", "Close"}
            Dim bt As New Button With {.Content = s, .Tag = s, .Width = 50, .Margin = New Thickness(3)}
            AddHandler bt.Click, AddressOf butTool_Click
            spTool.Children.Add(bt)
        Next
        WinFHost.Child = UCVC
        AddHandler ResizeGrip1.DragDelta, AddressOf ResizeGrip1_DragDelta
        ' The grip stays out of the camera's area, which a WinForms picture would cover.
        Dim gd As New Grid With {.Background = Brushes.LightSteelBlue}
        gd.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        gd.RowDefinitions.Add(New RowDefinition)
        gd.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Grid.SetRow(WinFHost, 1)
        Grid.SetRow(ImgFrame, 1)
        Grid.SetRow(spTool, 2)
        Grid.SetRow(ResizeGrip1, 2)
        gd.Children.Add(spTitle)
        gd.Children.Add(WinFHost)
        gd.Children.Add(ImgFrame)
        gd.Children.Add(spTool)
        gd.Children.Add(ResizeGrip1)
        Me.Content = gd
        Me.Width = 400
        Me.Height = 300
    End Sub

    Private Sub CtrlVideoCap_IsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible Then UCVC.OpenInterfaces() : tmFrame.Start()
    End Sub

    Private Sub tmFrame_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmFrame.Tick
        If Not IsVisible Then tmFrame.Stop() : Exit Sub
        ImgFrame.Source = Bitmap2BitmapImage(UCVC.GetFrame(), "png")
    End Sub

    Private Sub ResizeGrip1_DragDelta(ByVal sender As Object, ByVal e As Primitives.DragDeltaEventArgs)
        Me.Width = Math.Max(160, Me.Width + e.HorizontalChange)
        Me.Height = Math.Max(120, Me.Height + e.VerticalChange)
    End Sub

    Private Sub butTool_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If CStr(sender.Tag) = "Shot" Then
            RaiseEvent CapScrShot()
        Else
            UCVC.CloseInterfaces()
            Me.Visibility = Visibility.Collapsed
        End If
    End Sub
End Class
