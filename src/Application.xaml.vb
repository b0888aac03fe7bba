Imports System.Windows.Threading

Class Application

    ' The start picture stays up while the main window loads.
    Private mCompPic As CompPic

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)
        mCompPic = New CompPic
        mCompPic.Show()
        Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, New Action(AddressOf mCompPic.Close))
    End Sub

End Class
