' Stands in for Microsoft.Samples.CustomControls.ColorPickerDialog, an outside colour dialog: the
' project's own replacement, written from the program's callers. A small colour dialog with
' red, green, blue and alpha sliders, a preview and OK/Cancel; ShowDialog gives True on OK.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Microsoft.Samples.CustomControls

    ''' <summary>
    ''' Builds a fixed-width window of four 0–255 sliders, in A, R, G, B order, under a preview
    ''' border that each slider change repaints with SelectedColor, which reads the sliders back.
    ''' StartingColor writes the sliders, so it can only run once the constructor has made them.
    ''' strLang picks the title and button texts, and OK sets DialogResult to True.
    ''' </summary>
    Public Class ColorPickerDialog
        Inherits Window

        Private mSliders(3) As Slider          ' A, R, G, B
        Private mPreview As New Border With {.Height = 40, .Margin = New Thickness(0, 0, 0, 8), .BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(1)}
        Private mOk As New Button With {.Width = 70, .Margin = New Thickness(4), .IsDefault = True}
        Private mCancel As New Button With {.Width = 70, .Margin = New Thickness(4), .IsCancel = True}
        Private mLang As String = ""

        Public Sub New()
            Width = 300
            SizeToContent = SizeToContent.Height
            ResizeMode = ResizeMode.NoResize
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            Dim panel As New StackPanel With {.Margin = New Thickness(10)}
            panel.Children.Add(mPreview)
            Dim names() As String = {"A", "R", "G", "B"}
            For i As Integer = 0 To 3
                Dim row As New DockPanel With {.Margin = New Thickness(0, 2, 0, 2)}
                Dim lab As New TextBlock With {.Text = names(i), .Width = 20}
                Dim val As New TextBlock With {.Width = 30, .TextAlignment = TextAlignment.Right}
                DockPanel.SetDock(lab, Dock.Left)
                DockPanel.SetDock(val, Dock.Right)
                mSliders(i) = New Slider With {.Minimum = 0, .Maximum = 255, .IsSnapToTickEnabled = True, .TickFrequency = 1}
                val.SetBinding(TextBlock.TextProperty, New Data.Binding("Value") With {.Source = mSliders(i)})
                AddHandler mSliders(i).ValueChanged, Sub(s, e) mPreview.Background = New SolidColorBrush(SelectedColor)
                row.Children.Add(lab)
                row.Children.Add(val)
                row.Children.Add(mSliders(i))
                panel.Children.Add(row)
            Next
            Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 8, 0, 0)}
            AddHandler mOk.Click, Sub(s, e) DialogResult = True
            buttons.Children.Add(mOk)
            buttons.Children.Add(mCancel)
            panel.Children.Add(buttons)
            Content = panel
            strLang = ""
            StartingColor = Colors.Black
        End Sub

        ' The program's language name ("chinese", "taiwan", "english" ...) for the dialog's texts.
        Public Property strLang As String
            Get
                Return mLang
            End Get
            Set(ByVal value As String)
                mLang = value
                Select Case LCase(value)
                    Case "chinese"
                        Title = "颜色" : mOk.Content = "确定" : mCancel.Content = "取消"
                    Case "taiwan"
                        Title = "顏色" : mOk.Content = "確定" : mCancel.Content = "取消"
                    Case Else
                        Title = "Color" : mOk.Content = "OK" : mCancel.Content = "Cancel"
                End Select
            End Set
        End Property

        ' The colour the sliders start at.
        Public WriteOnly Property StartingColor As Color
            Set(ByVal value As Color)
                mSliders(0).Value = value.A
                mSliders(1).Value = value.R
                mSliders(2).Value = value.G
                mSliders(3).Value = value.B
            End Set
        End Property

        ' The colour the sliders show now.
        Public ReadOnly Property SelectedColor As Color
            Get
                Return Color.FromArgb(CByte(mSliders(0).Value), CByte(mSliders(1).Value), CByte(mSliders(2).Value), CByte(mSliders(3).Value))
            End Get
        End Property

    End Class

End Namespace
