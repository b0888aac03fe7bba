''' <summary>
''' Pen-width picker of the mini toolbar: a vertical slider from 1 to 12. The chosen width goes to
''' the command window's InkW, which passes it to every page. CmdWin must be set before the slider
''' is moved.
''' </summary>
Public Class CtrlInkW
    Inherits UserControl

    Public CmdWin As WinMain
    Private WithEvents sldInkW As New Slider With {.Orientation = Orientation.Vertical, .Minimum = 1, .Maximum = 12, .Value = 2,
        .IsSnapToTickEnabled = True, .TickFrequency = 1, .TickPlacement = Primitives.TickPlacement.BottomRight, .Height = 80, .ToolTip = "Ink width"}

    Public Sub New()
        Me.Content = sldInkW
    End Sub

    Private Sub sldInkW_ValueChanged(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldInkW.ValueChanged
        CmdWin.InkW = CShort(sldInkW.Value)
    End Sub
End Class
