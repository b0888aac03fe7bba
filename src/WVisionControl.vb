''' <summary>
''' The About window: the program's title and version.
''' </summary>
Public Class WVisionControl
    Inherits Window

    Public Sub New()
        Title = OemInfo.AppTitle
        ' The window is built in code, and SizeToContent fits it to the stack panel with its
        ' 20-unit margin.
        SizeToContent = SizeToContent.WidthAndHeight
        ResizeMode = ResizeMode.NoResize
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        Dim sp As New StackPanel With {.Margin = New Thickness(20)}
        sp.Children.Add(New TextBlock With {.Text = OemInfo.AppTitle, .FontSize = 20})
        sp.Children.Add(New TextBlock With {.Text = "Version " & My.Application.Info.Version.ToString})
        sp.Children.Add(New TextBlock With {.Text = My.Application.Info.Copyright})
        ' IsDefault and IsCancel together let both Enter and Esc click OK, which closes the
        ' window.
        Dim butOK As New Button With {.Content = "OK", .Width = 70, .Margin = New Thickness(0, 12, 0, 0), .IsDefault = True, .IsCancel = True}
        AddHandler butOK.Click, Sub() Close()
        sp.Children.Add(butOK)
        Content = sp
    End Sub
End Class
