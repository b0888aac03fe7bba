''' <summary>
''' WebClient that remembers the file it downloads to and cancels an async download still running
''' after KTIMEOUT seconds; a cancelled download completes as Cancelled.
''' </summary>
Public Class BSWebClient
    Inherits System.Net.WebClient
    Private Const KTIMEOUT As Integer = 10

    Public Property ImageSaveFullPath As String

    Public Sub DownloadFileAsyncWithTimeout(ByVal address As Uri, ByVal fileName As String)
        DownloadFileAsync(address, fileName)
        Threading.Tasks.Task.Delay(KTIMEOUT * 1000).ContinueWith(Sub(t) CancelAsync())
    End Sub
End Class
