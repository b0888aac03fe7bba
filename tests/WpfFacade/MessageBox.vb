' Test-only stand-in for WPF's MessageBox (see PresentationFramework.vbproj): records the last
' message so a test can see that an error branch reached the user.
Namespace System.Windows
    Public Enum MessageBoxResult
        None = 0
        OK = 1
    End Enum

    Public Class MessageBox
        Public Shared LastMessage As String

        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            LastMessage = messageBoxText
            Return MessageBoxResult.OK
        End Function
    End Class
End Namespace
