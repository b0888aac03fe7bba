Public Class NewUser

    ' A profile needs a name: the user menu and UserInfo.xml find it by that name.
    Private Sub butOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If TBUserName.Text.Trim = "" Then
            TBUserName.Focus()
            Exit Sub
        End If
        DialogResult = True
    End Sub

End Class
