' Shows the machine code and stored registration number, and sets its tip, colours and editability
' from whether RegNo is empty. It also reads the current text of the exit button to pick among an
' expiry notice, no change, or a "Try" label. The OK button never registers anything and the exit
' button only hides the window.
Imports System.Windows

Partial Public Class WinReg
    Dim RegStateOk As Boolean = False

    Private Sub WinReg_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Title = RES("RegWinTitle")
        txtMcode.Text = Cup
        txtRegNo.Text = RegNo
        ' An empty number means unregistered: the number box stays editable and the exit button
        ' stays visible.
        If RegNo = "" Then
            LabRegTip.Text = RES("RegTipNot")
            LabRegTip.Foreground = Media.Brushes.Red

            ButExit.Visibility = Windows.Visibility.Visible
            txtRegNo.IsReadOnly = False

        Else
            LabRegTip.Text = RES("RegTip")
            LabRegTip.Foreground = Media.Brushes.Green
            RegStateOk = True
            txtRegNo.IsReadOnly = True
            txtRegNo.Background = New Media.SolidColorBrush(Media.Color.FromArgb(255, 240, 240, 240))
            ButExit.Visibility = Windows.Visibility.Collapsed
            Me.Title = Me.Title & " (Registered)"
        End If
        LabMcode.Content = RES("MachineCode")
        LabRegNo.Content = RES("RegNo")
        ButReg.Content = RES("OK")
        ' Compares the button's text with localized strings; text equal to the Cancel string shows
        ' a large expiry notice.
        If ButExit.Content.ToString = RES("Cancel") Then
            LabRegTip.Text = "Evaluate version is expired already."
            LabRegTip.Foreground = Media.Brushes.Red
            LabRegTip.Visibility = Windows.Visibility.Visible
            LabRegTip.HorizontalAlignment = HorizontalAlignment.Center
            LabRegTip.FontSize = 18

        ElseIf ButExit.Content.ToString = RES("Exit") Then

        Else
            ButExit.Content = RES("Try")
        End If

        Me.Background = Application.Current.Resources("LineGBG")
    End Sub


    Private Sub ButExit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButExit.Click
        ' Hides rather than closes, so the same window instance can be shown again.
        Me.Hide()
    End Sub


    ' No registration number is accepted here: nothing is stored and the window says so in
    ' its tip.
    Private Sub ButReg_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButReg.Click
        LabRegTip.Text = RES("RegTipNot")
        LabRegTip.Foreground = Media.Brushes.Red
    End Sub

End Class
