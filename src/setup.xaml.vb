Public Class setup

    ' The pen colour is chosen with the colour dialog and kept as the label's background.
    Private Sub LB_PenC1_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim colorPicker As New Microsoft.Samples.CustomControls.ColorPickerDialog
        colorPicker.strLang = strLang
        colorPicker.StartingColor = CType(LB_PenC1.Background, SolidColorBrush).Color
        colorPicker.Owner = Me
        If colorPicker.ShowDialog = True Then LB_PenC1.Background = New SolidColorBrush(colorPicker.SelectedColor)
    End Sub

    Private Sub butOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        DialogResult = True
    End Sub

End Class
