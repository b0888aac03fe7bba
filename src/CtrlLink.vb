''' <summary>
''' A link on the page, made by PageNormal.InsertLink from the Link dialog and by file load.
''' LinkType says what LinkFile holds: "web" an address and "file" a path (both opened with
''' Process.Start), "page" a page number as the dialog lists it (1 = the first page), shown
''' through WMain's thumbnail list, which shows the page. The link shows TitleText, or LinkFile when there is no title.
''' </summary>
Public Class CtrlLink
    Inherits UserControl

    Public LinkType As String
    Public WMain As WinMain
    Private mLinkFile As String = ""
    Private mTitle As String = ""
    Private Run1 As New Run
    Private HL As New Hyperlink(Run1)

    Public Sub New()
        Dim tb As New TextBlock(HL) With {.FontSize = 20, .Background = Brushes.Transparent}
        Content = tb
        AddHandler HL.Click, AddressOf OpenLink
    End Sub

    Public Property LinkFile As String
        Get
            Return mLinkFile
        End Get
        Set(ByVal value As String)
            mLinkFile = value
            ShowText()
        End Set
    End Property

    Public Property TitleText As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
            ShowText()
        End Set
    End Property

    Private Sub ShowText()
        Run1.Text = If(String.IsNullOrEmpty(mTitle), mLinkFile, mTitle)
        HL.ToolTip = mLinkFile
    End Sub

    '按链接类型打开：网址、文件或本文档的某一页
    Private Sub OpenLink(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Select Case LinkType
                Case "page"
                    WMain.LBPageShot.SelectedIndex = CShort(mLinkFile) - 1
                Case Else
                    Process.Start(mLinkFile)
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, TitleText)
        End Try
    End Sub
End Class
