Imports System.ComponentModel
Imports System.Windows.Ink

Partial Public Class WinMain
    Inherits System.Windows.Window

    Private mKeptPages As ArrayList '"Keep in memory"所存的页面

    ''' <summary>
    ''' The mini toolbar has one field, MixTB; MixTBWin is the name some pieces use for it.
    ''' </summary>
    Friend ReadOnly Property MixTBWin As MixToorbar
        Get
            Return MixTB
        End Get
    End Property

#Region "启动与关闭"
    ''' <summary>
    ''' Sets the window going: what the pieces use and nothing else creates, the toolbar, the first
    ''' page with the saved pen, the menus, the tray icon and the pen-hardware hook.
    ''' </summary>
    Private Sub WinMain_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        SetWinLang(Me) '语言: ModLang reads the saved language (strLang) at start
        ScrW = SystemParameters.PrimaryScreenWidth
        ScrH = SystemParameters.PrimaryScreenHeight
        ReDim mPenDownState(MAXPENCOUNT - 1), mPenStrokes(MAXPENCOUNT - 1), mEraserDownState(MAXERASERCOUNT - 1)
        strokesDir = New Dictionary(Of Short, Stroke)
        strAList = New ArrayList
        toolTip1 = New ToolTip
        photos = New ImageItemInfos
        ' The picture search runs through NorvavanImageSearchUlity; nothing fills the local list StrNum.
        IsWebRes = True
        tmClock = New System.Timers.Timer(1000)
        AddHandler tmClock.Elapsed, AddressOf tm_SetClock
        mMism = New CMouseDrivedStateMachine
        mOfficeAnnote = New COfficeFileAnnote
        m_analyzer = New InkAnalyzer '智能笔; EndMe disposes it
        AddHandler m_analyzer.ResultsUpdated, Sub(s, r) m_analyzer_ResultsUpated_sync(m_analyzer, r.Status)
        MixTB = New MixToorbar
        MixTB.MainWin = Me
        MiniBar = New WinToolbar3 With {.CmdWin = Me}
        My.Computer.FileSystem.CreateDirectory(My.Application.Info.DirectoryPath & "\cache")

        GetInitOption()
        CanPages.Visibility = IIf(bolDispPageNum, Visibility.Visible, Visibility.Collapsed)
        SetToolLayout()

        ' The pen of the setup window: colour, width (n gives 2n, as the width menu) and type.
        Dim sys As Hashtable = GetSystemSet()
        mInkColor = ColorConverter.ConvertFromString(sys("PenC"))
        mInkW = Val(sys("PenW")) * 2
        mInkH = mInkW
        labColor.Background = New SolidColorBrush(mInkColor)
        NewDocument()
        Select Case Val(sys("StartP"))
            Case 2 : DoMenuItem("blackbackmode")
            Case 3 : DoMenuItem("transpbackmode")
        End Select
        DoMenuItem(IIf(RepairS, "repair", "unrepair"))
        If sys("PenT") = "1" Then cbMouseLeftButtonUpTB("pen", cbPen) Else cbMouseLeftButtonUpTB("pencil", cbPencil)

        ' The user menu, built as MenuItem_ClickTB builds it for a new user.
        LoadUserName(My.Application.Info.DirectoryPath & "\UserInfo.xml")
        Dim uTags() As String = {"UserSel", "UserEdt", "UserDel"}, uKeys() As String = {"SelectUser", "EditUser", "DelectUser"}
        For Each un As String In oNameList
            Dim menu As New MenuItem With {.Tag = "User", .Header = un}
            AddHandler menu.Click, AddressOf MenuItem_ClickTB
            For i As Integer = 0 To 2
                Dim miUser As New MenuItem With {.Tag = uTags(i) & un, .Header = RES(uKeys(i))}
                AddHandler miUser.Click, AddressOf MenuItem_ClickTB
                menu.Items.Add(miUser)
            Next
            miUserManage.Items.Add(menu)
        Next
        initToolMenu()
        SetNotifyIco()
        SetWndProc()
    End Sub

    ''' <summary>
    ''' Closing goes through EndMe (save prompt, registration reminder, cache), which ends the
    ''' program; Cancel in its save prompt keeps the window open.
    ''' </summary>
    Private Sub WinMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        e.Cancel = True
        EndMe()
    End Sub

    ''' <summary>
    ''' The frame shows only the current page; pages are kept in ArrPages, not in its journal.
    ''' </summary>
    Private Sub MyFrame1_Navigated(ByVal sender As Object, ByVal e As NavigationEventArgs)
        Do While MyFrame1.CanGoBack
            MyFrame1.RemoveBackEntry()
        Loop
    End Sub
#End Region

#Region "菜单"
    ''' <summary>
    ''' A menu item (or tool-box button) that does a toolbar button's job carries that button's name
    ''' as its Tag.
    ''' </summary>
    Private Sub MenuItemP_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim cb As CtrlButton = FindName(sender.Tag)
        cbMouseLeftButtonUpTB(cb.Tag.ToString.ToLower, cb)
    End Sub

    ''' <summary>
    ''' Keep in memory: a copy of all pages, kept as a document file keeps them. Restore from
    ''' memory: the pages are built again from that copy, which stays for the next restore.
    ''' </summary>
    Private Sub MenuItemD_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            If sender Is miRem Then
                mKeptPages = ArrPagesClone()
            ElseIf mKeptPages IsNot Nothing Then
                For Each pg As PageNormal In ArrPages
                    pg.PageClearVideo()
                Next
                ClearLBPageShot()
                ArrPages = New ArrayList
                CuPageIndex = 0
                iPageNumber = 0
                For Each pl As ArrayList In mKeptPages
                    RestorePage(pl)
                    CuPageIndex += 1
                    iPageNumber += 1
                Next
                ShowFirstPage()
                ' The rebuilt pages take the current pen, as after Open.
                inkColor = inkColor
                inkColorF = inkColorF
                InkW = InkW
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' First, previous, next and last go to the tool dispatcher; goto opens popPage.
    ''' </summary>
    Private Sub MenuItemN_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Select Case sender.Tag
            Case "goto"
                lblMax.Content = "/ " & PageCount
                tPage.Text = CuPageIndex + 1
                popPage.IsOpen = True
            Case "del"
                PageIdxcb_Click(cbdel, e)
            Case Else
                cbMouseLeftButtonUpTB(sender.Tag)
        End Select
    End Sub

    ''' <summary>
    ''' popPage: Go shows the typed page (a number outside 1..PageCount does nothing); Previous and
    ''' Next step one page.
    ''' </summary>
    Private Sub GoPage_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If sender.Tag = "go" Then
            Dim n As Integer = Val(tPage.Text) - 1
            If n >= 0 And n < PageCount Then LBPageShot.SelectedIndex = n
            popPage.IsOpen = False
        Else
            cbMouseLeftButtonUpTB(sender.Tag)
        End If
        tPage.Text = CuPageIndex + 1
    End Sub

    ''' <summary>
    ''' Tool-box buttons whose Tag is a DoMenuItem tag (clock, ppt).
    ''' </summary>
    Private Sub ToorbarButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        DoMenuItem(sender.Tag)
    End Sub

    '回到铅笔
    Private Sub ExitButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        cbMouseLeftButtonUpTB(cbPencil.Tag.ToString.ToLower, cbPencil)
    End Sub
#End Region

    ''' <summary>
    ''' The typed minutes show on the clock at once, as a drag of Thumb1 does.
    ''' </summary>
    Private Sub txtTime_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        tbTime.Text = TimeToTextStr(DateAdd(DateInterval.Minute, Val(txtTime.Text), DateTime.Parse("00:00:00")))
    End Sub

    ''' <summary>
    ''' The Delete key deletes the selected page, as the page bar's delete button does.
    ''' </summary>
    Private Sub LB_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Delete Then PageIdxcb_Click(cbdel, e)
    End Sub

End Class
