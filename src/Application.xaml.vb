Imports System.Windows.Threading

Class Application

    ' The start picture stays up while the main window loads.
    Private mCompPic As CompPic

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)
        mCompPic = New CompPic
        mCompPic.Show()
        Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, New Action(AddressOf mCompPic.Close))
    End Sub

    ''' <summary>
    ''' Switches the running program to another language: the texts of every open window are
    ''' set again from that language's file.
    ''' </summary>
    Public Shared Sub ChangeLanguage(ByVal lang As String)
        ModLang.strLang = lang
        For Each win As Window In Current.Windows
            SetWinLang(win)
        Next
    End Sub

End Class
