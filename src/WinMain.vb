' Main window that keeps the document as an ordered list of pages, shows one of them in a frame,
' and forwards drawing, media and mode requests to the current page. Ink width, height and line
' style live on the window and are pushed to every page whenever they are set. Navigation goes
' through ShowPage, which keeps CuPage and CuPageIndex in step. Printing renders a page range into
' a temporary XPS file by switching through those pages, then shows the page that was current
' again. A tray icon toggles the mini toolbar or ends the program, and an overlay mode makes the
' window transparent so strokes can be drawn on top and passed to mOfficeAnnote.
Imports System.IO
Imports System.IO.Compression
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports GLBoardAnnotePublic
Imports System.Windows.Xps


Imports System.Windows.Xps.Packaging
Imports System.Windows.Documents
Imports System.Windows.Xps.Serialization

Imports System.Printing
Imports System.Windows.Media
Imports System.Windows.Annotations
Imports System.Windows.Ink

Partial Public Class WinMain
    Inherits System.Windows.Window

    '--------------------Page and Paint-relevate ---------
    Friend ArrPages As ArrayList '存储所有页面。存储PageNormal对象引用
    ''' <summary>
    ''' Operation mode most recently applied; ShowPage re-applies it to a page whose own mode
    ''' differs.
    ''' </summary>
    Friend CuMode As ModMain.opMode
    ''' <summary>
    ''' Page shown in MyFrame1; most single-page calls below go to it, so it must be set before they
    ''' run.
    ''' </summary>
    Friend CuPage As PageNormal
    ''' <summary>
    ''' Zero-based position of CuPage in ArrPages, set by ShowPage.
    ''' </summary>
    Friend CuPageIndex As Int16
    Dim CuFileNm As String '当前文件名
    ''' <summary>
    ''' Width used as the reference size when scaling pages for printing and when laying out a page
    ''' that was never shown.
    ''' </summary>
    Dim ScrW As Double
    ''' <summary>
    ''' Late-bound, so Visibility and ThumbWin on it are resolved only at run time.
    ''' </summary>
    Friend MiniBar As Object

    Public WithEvents MixTB As MixToorbar


#Region "  Common Properties, Applied to ALL Pages  "
    Dim mInkW As Double
    ''' <summary>
    ''' The value is stored and then copied to every page, so pages added later do not get it from
    ''' this setter.
    ''' </summary>
    Public Property InkW As Int16
        Set(value As Int16)
            mInkW = value
            For i1 As Int16 = 0 To ArrPages.Count - 1
                Dim ap1 As PageNormal = ArrPages.Item(i1)
                ap1.InkW = mInkW
            Next
        End Set
        Get
            Return mInkW
        End Get
    End Property
    Dim mInkH As Double
    Public Property InkH As Int16
        Set(value As Int16)
            mInkH = value
            ' Heights below 1 are raised to 1: setting 0 stores 1 and gives 1 to every page.
            If mInkH < 1 Then mInkH = 1
            For i1 As Int16 = 0 To ArrPages.Count - 1
                Dim ap1 As PageNormal = ArrPages.Item(i1)
                ap1.InkH = mInkH
            Next
        End Set
        Get
            Return mInkH
        End Get
    End Property

    Dim mLineStyle As System.Windows.Media.DoubleCollection '画笔的形状
    ''' <summary>
    ''' Dash pattern shared by all pages; the same collection object is handed to each page.
    ''' </summary>
    Public Property LineStyle As System.Windows.Media.DoubleCollection
        Set(value As System.Windows.Media.DoubleCollection)
            mLineStyle = value
            For i1 As Int16 = 0 To ArrPages.Count - 1
                Dim ap1 As PageNormal = ArrPages.Item(i1)
                ap1.LineStyle = mLineStyle
            Next
        End Set
        Get
            Return mLineStyle
        End Get
    End Property
#End Region


#Region " 主窗口事件及处理函数 "

    Private Sub WinMain_Loaded0(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    '主窗口处于最小化状态，则添加托盘小图标的单击事件
    Dim pd As Windows.Controls.PrintDialog
    ''' <summary>
    ''' Created by SetNotifyIco; its click and menu handlers act on MiniBar.
    ''' </summary>
    Private NotifyIco As System.Windows.Forms.NotifyIcon '任务栏托盘
    '最小化时，在任务栏显示小图标
    Private Sub SetNotifyIco()
        ' Any failure here, such as a missing embedded icon resource, is caught and ignored,
        ' leaving the window without a tray icon.
        Try
            Dim myCurrentAssembly As Reflection.Assembly
            myCurrentAssembly = Reflection.Assembly.GetExecutingAssembly()
            Dim IcoStream As IO.Stream = Nothing
            IcoStream = myCurrentAssembly.GetManifestResourceStream("Paintshow.EVTATO.ico")
            Dim Ico1 As New System.Drawing.Icon(IcoStream)
            NotifyIco = New System.Windows.Forms.NotifyIcon()
            NotifyIco.BalloonTipText = OemInfo.AppTitle & " is live"
            NotifyIco.Text = OemInfo.AppTitle
            NotifyIco.Icon = Ico1
            NotifyIco.Visible = True
            ' Both menu items below share one handler, which tells them apart by Name.
            AddHandler NotifyIco.Click, AddressOf NotifyIco_Click

            Dim notifyMenu = New System.Windows.Forms.ContextMenuStrip
            Dim toolItem3 As New System.Windows.Forms.ToolStripMenuItem
            toolItem3.Text = ModLang.RES("ShowHideToolbar")
            toolItem3.Name = "miShow"
            AddHandler toolItem3.MouseUp, AddressOf notifyMenu_MouseUp
            notifyMenu.Items.Add(toolItem3)

            Dim toolItem2 As New System.Windows.Forms.ToolStripMenuItem
            toolItem2.Text = ModLang.RES("Exit") '"关闭"
            toolItem2.Name = "miClose"
            AddHandler toolItem2.MouseUp, AddressOf notifyMenu_MouseUp
            notifyMenu.Items.Add(toolItem2)

            NotifyIco.ContextMenuStrip = notifyMenu

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The show item toggles MiniBar only when the mini toolbar is on (isMiniToolBar = 1); any
    ''' other item runs End, which stops the program at once without normal window closing.
    ''' </summary>
    Private Sub notifyMenu_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If sender.name = "miShow" Then
            If ModMain.isMiniToolBar <> 1 Then Exit Sub
            If MiniBar.Visibility = Windows.Visibility.Hidden Then
                MiniBar.Visibility = Windows.Visibility.Visible
            Else
                MiniBar.Visibility = Windows.Visibility.Hidden
            End If
        Else
            End
        End If
    End Sub

    '托盘中的小图标被鼠标单击，则显示或隐藏本Winmain窗口
    Private Sub NotifyIco_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only a left click toggles; right click is left to the context menu.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        If ModMain.isMiniToolBar <> 1 Then Exit Sub

        If MiniBar.Visibility = Windows.Visibility.Hidden Then
            MiniBar.Visibility = Windows.Visibility.Visible
        Else
            MiniBar.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
#End Region

#Region "增加Page到页面缩略图listbox"
    '写文字到当前页编辑框1中
    Public Sub AddToCtrlTextbox(ByVal str As String)
        ' Appends only when the current page has an active text control; otherwise the text is
        ' dropped.
        If Not CuPage.ActCtrltb Is Nothing Then CuPage.ActCtrltb.TB1.AppendText(str)
    End Sub

    ''' <summary>
    ''' Stores the mode so later page switches can re-apply it, gives it to the current page, then
    ''' passes the mode's name and its length to API.SMR_Write.
    ''' </summary>
    Public Sub SetOpMode(NewMode As ModMain.opMode)
        Me.CuMode = NewMode
        CuPage.SetOpMode(NewMode)
        API.SMR_Write("tBoard", "1.0", NewMode.ToString, NewMode.ToString.Length, 0, 0)
    End Sub

#Region "  Picture/Video relevate "
    '设置当前页背景
    Public Sub setBackPicture(Optional ByVal fn As String = "")
        ' An empty file name is passed through to the page unchanged.
        CuPage.setBackPicture(fn)
    End Sub

    '插入一个图片到当前页
    Public Function AddInkImage(ByVal FName As String, Optional ByVal Img As System.Drawing.Image = Nothing) As InkCanImage
        ' This method and the three after it delegate to CuPage and return the element it creates.
        Return CuPage.AddInkImage(FName, Img)
    End Function

    Public Function AddInkVideo(ByVal FName As String) As InkCanVideo
        Return CuPage.AddInkVideo(FName)
    End Function

    Public Function AddInkVideoPlayer(ByVal FName As String) As PlayerElment
        Return CuPage.AddInkVideoPlayer(FName)
    End Function
    Public Function AddInkFlash(ByVal FName As String) As CtrlFlash
        Return CuPage.AddInkFlash(FName)
    End Function

    ''' <summary>
    ''' This variant and AddInkFlash1 target a given page at an explicit position and size instead
    ''' of the current page.
    ''' </summary>
    Public Sub AddInkVideo1(ByVal CPage As PageNormal, ByVal FName As String, ByVal DLeft As Integer, ByVal DTop As Integer, ByVal DWidth As Integer, ByVal DHight As Integer)
        CPage.AddInkVideoPlayer(FName, DLeft, DTop, DWidth, DHight)
    End Sub

    Public Sub AddInkFlash1(ByVal CPage As PageNormal, ByVal FName As String, ByVal DLeft As Integer, ByVal DTop As Integer, ByVal DWidth As Integer, ByVal DHight As Integer)
        CPage.AddInkFlashPlayer(FName, DLeft, DTop, DWidth, DHight)
    End Sub

    ''' <summary>
    ''' Without a position the sound is placed at 200, 200 on the current page.
    ''' </summary>
    Public Sub AddSound(ByVal FName As String, Optional ByVal DLeft As Double = 200, Optional ByVal DTop As Double = 200)
        CuPage.AddSound(FName, DLeft, DTop)
    End Sub

    Public Sub AddSound1(ByVal CPage As PageNormal, ByVal FName As String, Optional ByVal DLeft As Double = 200, Optional ByVal DTop As Double = 200)
        CPage.AddSound(FName, DLeft, DTop)
    End Sub

#End Region



    ''' <summary>
    ''' Shows a print dialog limited to pages 1 to ArrPages.Count, renders the chosen range to a
    ''' temporary XPS file and prints it; any error is shown in a message box.
    ''' </summary>
    Public Sub PrintAll() '整个文档
        Try
            pd = New Windows.Controls.PrintDialog

            ' Landscape is the default orientation offered in the dialog.
            pd.PrintTicket.PageOrientation = PageOrientation.Landscape
            ' The window stays hidden while the dialog is open and is shown again as soon as it
            ' closes.
            Me.Visibility = Windows.Visibility.Hidden
            pd.MaxPage = ArrPages.Count
            pd.MinPage = 1
            pd.UserPageRangeEnabled = True
            pd.PageRangeSelection = PageRangeSelection.AllPages

            Dim print As Boolean = pd.ShowDialog
            Me.Visibility = Windows.Visibility.Visible

            If print Then
                Dim pRange As PageRange
                pRange = pd.PageRange
                Dim iFrom As Int16 = pRange.PageFrom
                Dim iTo As Int16 = pRange.PageTo
                ' A range reported as 1 to 0 is taken as all pages; otherwise both ends are
                ' converted from 1-based to 0-based, so 2 to 4 becomes 1 to 3.
                If iFrom = 1 And iTo = 0 Then
                    iFrom = 0
                    iTo = ArrPages.Count - 1
                Else
                    iFrom -= 1
                    iTo -= 1
                End If

                Dim pwdth As Double = pd.PrintableAreaWidth '打印机的可印区域
                Dim pHei As Double = pd.PrintableAreaHeight
                Dim pMaxSide As Double
                pMaxSide = Math.Max(pwdth, pHei)
                Dim TranFrmGrp As New ScaleTransform  '转型组
                ' Pages are only scaled down, never up: with a printable area of 816 by 1056 and
                ' ScrW of 1920, both scales become 1056 / 1920 = 0.55; if the larger side is at
                ' least ScrW, the scale stays 1.
                If pMaxSide < ScrW Then
                    TranFrmGrp.ScaleX = pMaxSide / ScrW
                    TranFrmGrp.ScaleY = TranFrmGrp.ScaleX
                Else
                    TranFrmGrp.ScaleX = 1
                    TranFrmGrp.ScaleY = 1
                End If

                ' Topmost tip window with a wait cursor, shown while the XPS file is written and
                ' closed afterwards.
                Dim DlgWin As New WinMsgTip
                DlgWin.LabTip = ModLang.PrintDocMessage
                DlgWin.Topmost = True
                DlgWin.Show()
                DlgWin.Cursor = Input.Cursors.Wait

                Dim filepath As String = VisualtoXps(iFrom, iTo, TranFrmGrp)
                DlgWin.Close()
                ' VisualtoXps gives Nothing when the pages could not be written: the Catch below says so.
                If filepath Is Nothing Then Throw New IOException("The pages could not be prepared for printing.")
                Dim xpsDoc As XpsDocument = New XpsDocument(filepath, FileAccess.Read)
                Dim docSequence As FixedDocumentSequence = xpsDoc.GetFixedDocumentSequence()
                ' The job name ends with month, day, hour, minute and second run together with no
                ' separators, so 3 May at 14:07:09 gives 5314 7 9 written as 531479.
                pd.PrintDocument(docSequence.DocumentPaginator, OemInfo.AppTitle & " Print Document_" & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second)
                ' The pages have gone to the printer: the temporary file is closed and removed.
                xpsDoc.Close()
                File.Delete(filepath)
            End If
            Me.Visibility = Windows.Visibility.Visible

        Catch ex As Exception
            MessageBox.Show(ex.Message, OemInfo.AppTitle)
        End Try
    End Sub

    'iFrom，iTo都是以0为起始的页码
    Private Function VisualtoXps(ByVal iFrom As Int16, ByVal iTo As Int16, ByVal TranFrmGrp As ScaleTransform) As String
        ' Any failure is caught and the function returns Nothing, which PrintAll turns into an
        ' error message.
        Try

            ' A new GUID name in the cache folder beside the program keeps each print run in its
            ' own file.
            Dim XPSFileName As String = My.Application.Info.DirectoryPath & "\cache\" & Guid.NewGuid.ToString & ".tmp"
            If My.Computer.FileSystem.FileExists(XPSFileName) Then My.Computer.FileSystem.DeleteFile(XPSFileName)
            Dim myXpsDocument As XpsDocument = New XpsDocument(XPSFileName, FileAccess.ReadWrite)
            Dim writer As XpsDocumentWriter = XpsDocument.CreateXpsDocumentWriter(myXpsDocument)
            Dim visualsControl As VisualsToXpsDocument = writer.CreateVisualsCollator
            ' Kept so the page on screen before printing can be shown again at the end.
            Dim CurPageIdx As Int16 = CuPageIndex
            Dim CPage As PageNormal


            visualsControl.BeginBatchWrite()
            ' First pass shows every page in the range once and gives it the print scale before
            ' any page is written.
            For n1 As Integer = iFrom To iTo
                ShowPage(n1)
                CPage = ArrPages.Item(n1)

                CPage.RenderTransform = TranFrmGrp

            Next
            ' Second pass shows each page again so CuPage is the one being written, then adds it
            ' to the batch as one XPS page.
            For n1 As Integer = iFrom To iTo
                ShowPage(n1)
                CPage = CuPage
                ' A page never shown yet has no layout: it is laid out at screen size first.
                If CPage.ActualWidth = 0 Then
                    CPage.Measure(New Size(ScrW, ScrH))
                    CPage.Arrange(New Rect(New Size(ScrW, ScrH)))
                End If

                CPage.RenderTransform = TranFrmGrp

                visualsControl.Write(CPage)

            Next
            visualsControl.EndBatchWrite()

            ' Third pass puts every printed page back to scale 1 so the screen view is not left
            ' shrunk.
            For n1 As Integer = iFrom To iTo
                CPage = ArrPages.Item(n1)

                CPage.RenderTransform = New ScaleTransform(1, 1)

            Next
            ' The document must be closed before PrintAll can reopen the file for reading.
            myXpsDocument.Close()

            ' Restores the page that was current before printing.
            ShowPage(CurPageIdx)
            Return XPSFileName
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    '根据Index获得某个Page的引用
    Public Function getPage(ByVal pidx As Int16) As PageNormal
        ' Index is zero-based; the ArrayList throws for an index outside the list.
        Return ArrPages.Item(pidx)
    End Function
    ''' <summary>
    ''' Moves the page at idx1 to idx2 and shifts the pages between; only neighbours are truly
    ''' swapped. For idx1 = 4 and idx2 = 1, pages 1 to 3 move up to 2 to 4 and the old page 4 lands
    ''' at 1. Equal indexes change nothing.
    ''' </summary>
    Public Sub SwapPage(ByVal idx1 As Int16, ByVal idx2 As Int16)
        Try
            Dim tPg As PageNormal
            tPg = ArrPages.Item(idx1)
            '只移动一步就是交换
            If Math.Abs(idx1 - idx2) = 1 Then
                ArrPages.Item(idx1) = ArrPages.Item(idx2)
                ArrPages.Item(idx2) = tPg
            ElseIf idx1 - idx2 > 0 Then
                ' Walks downward so each slot is copied before it is overwritten.
                For n1 As Integer = idx1 To idx2 + 1 Step -1
                    ArrPages.Item(n1) = ArrPages.Item(n1 - 1)
                Next
                ArrPages.Item(idx2) = tPg
            ElseIf idx1 - idx2 < 0 Then
                For n1 As Integer = idx1 To idx2 - 1
                    ArrPages.Item(n1) = ArrPages.Item(n1 + 1)
                Next
                ArrPages.Item(idx2) = tPg
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The page's video is cleared before removal; CuPage, CuPageIndex and the thumbnails are not
    ''' updated here.
    ''' </summary>
    Public Sub DelPage(ByVal idx As Int16)
        Dim CPg As PageNormal
        CPg = ArrPages.Item(idx)
        CPg.PageClearVideo()
        ArrPages.RemoveAt(idx)
        CPg = Nothing

    End Sub

    '增加一个Page
    Public Function NewPage(Optional ByVal CurBG As ModMain.BgMode = ModMain.BgMode.BgWhite) As PageNormal
        ' Returns CuPage as it stands after AddNewPage runs.
        AddNewPage(CurBG, 0)
        Return CuPage
    End Function


#End Region '对象处理


#Region " Office Annoting "
    ''' <summary>
    ''' State machine started by StartOfficeAnnote with AlterAnnoteLayerTransparency as its callback
    ''' and stopped by StopOfficeAnnote.
    ''' </summary>
    Dim mMism As CMouseDrivedStateMachine
    Dim mOfficeAnnote As COfficeFileAnnote
    Dim mIsOfficeAnnoting As Boolean
    Public Sub StartOfficeAnnote()
        Dim CurPg As PageNormal
        ' Calling this again while the overlay is active does nothing.
        If mIsOfficeAnnoting = True Then Exit Sub
        Try
            ' The old brushes are saved first so StopOfficeAnnote can restore them.
            mOldFrame1Background = Me.MyFrame1.Background
            mOldWinmainBackground = Me.Background
            ' The machine is started before the new semi-transparent page is made; its callback
            ' ignores calls until mIsOfficeAnnoting is set at the end.
            mMism.StartMachine(AddressOf AlterAnnoteLayerTransparency)
            CurPg = NewPage(ModMain.BgMode.BgTransp_semi)
            AddVisualToLB(CurPg)
            Me.Background = Brushes.Transparent
            Me.MyFrame1.Background = Brushes.Transparent
            mIsOfficeAnnoting = True
            Me.Topmost = True
        Catch ex As Exception
            MessageBox.Show("StartOfficeAnnote Filed")
        End Try

    End Sub


    Private mOldFrame1Background As System.Windows.Media.Brush
    Private mOldWinmainBackground As System.Windows.Media.Brush
    ''' <summary>
    ''' Restores the saved backgrounds and stops the machine; the flag is cleared even if these
    ''' steps fail.
    ''' </summary>
    Public Sub StopOfficeAnnote()
        Try
            Me.Background = mOldWinmainBackground
            Me.MyFrame1.Background = Me.mOldFrame1Background
            mMism.StopMachine()
        Catch ex As Exception

        End Try
        mIsOfficeAnnoting = False
    End Sub

    '由锁定引发的调用
    Public Sub AlterAnnoteLayerTransparency(ByVal toComp As Boolean)
        ' Does nothing unless the overlay is active and a page is current.
        If mIsOfficeAnnoting = False Or CuPage Is Nothing Then Exit Sub
        ' True makes the page fully transparent; false makes it semi-transparent again.
        If toComp Then
            CuPage.CuBgMode = ModMain.BgMode.BgTransp
        Else
            CuPage.CuBgMode = ModMain.BgMode.BgTransp_semi
            ' Turning Topmost off and on again brings the toolbar back above other topmost
            ' windows.
            Me.MixTB.Topmost = False
            Me.MixTB.Topmost = True
        End If
    End Sub

    ''' <summary>
    ''' Copies every stroke on the current page's back ink canvas to mOfficeAnnote, with its points,
    ''' ARGB colour and width; any error shows a not-found message.
    ''' </summary>
    Public Sub InsertOfficeAnnote2File()
        Dim strk1 As Ink.Stroke
        Dim aColor As GLBoardAnnotePublic.GLBAnoteColor
        Try
            ' Nothing is copied unless mOfficeAnnote reports that its file is present.
            If Not mOfficeAnnote.DetectOfficeFileExistedState Then Exit Sub
            For Each strk1 In CuPage.BackInkCan0.Strokes
                ' The stroke colour is split into separate A, R, G and B bytes in the shared
                ' colour structure.
                aColor.R = strk1.DrawingAttributes.Color.R
                aColor.G = strk1.DrawingAttributes.Color.G
                aColor.B = strk1.DrawingAttributes.Color.B
                aColor.A = strk1.DrawingAttributes.Color.A

                mOfficeAnnote.AddAnnote2OfficeFile(strk1.StylusPoints, aColor, strk1.DrawingAttributes.Width)
            Next

        Catch ex As Exception
            MessageBox.Show("Not Found Office File(word, excel, ppt), Or they are minized!")
        End Try

    End Sub

#End Region

#Region "显示某页"

    ''' <summary>
    ''' Indexes outside the list are ignored, so callers may pass -1 or Count without a check.
    ''' </summary>
    Public Sub ShowPage(ByVal iPage As Int16, Optional ByVal bolAniPrevPage As Boolean = False)
        If iPage < 0 Or iPage > ArrPages.Count - 1 Then Exit Sub
        ' Shows a 1-based position, so index 2 of 10 pages reads 3/10.
        tbPages.Text = iPage + 1 & "/" & ArrPages.Count

        CuPage = ArrPages.Item(iPage)
        MyFrame1.Content = CuPage
        ' The window's mode is applied only when the page's own mode differs from it.
        If CuMode <> CuPage.CuMode Then CuPage.SetOpMode(CuMode)
        CuPageIndex = iPage
    End Sub

    '显示第一页
    Public Sub ShowFirstPage()
        ' Sets the index and selects the first thumbnail; this method does not call ShowPage.
        CuPageIndex = 0
        LBPageShot.SelectedIndex = CuPageIndex
    End Sub
    '显示上一页
    Public Sub ShowPrevPage()
        ' On the first page nothing happens.
        Dim CurPageIdx As Int16 = CuPageIndex - 1
        If CurPageIdx < 0 Then
            CurPageIdx = 0
            Exit Sub
        Else
            ShowPage(CurPageIdx, True)
        End If
    End Sub
    '显示最后一页
    Public Sub ShowLastPage()
        ' With no pages this asks for index -1, which ShowPage ignores.
        Dim CurPageIdx As Int16 = ArrPages.Count
        ShowPage(CurPageIdx - 1)
    End Sub
    '显示下一页
    Public Sub ShowNextPage()
        ' On the last page nothing happens.
        Dim CurPageIdx As Int16 = CuPageIndex + 1
        If CurPageIdx > ArrPages.Count - 1 Then
            CurPageIdx = ArrPages.Count - 1
            Exit Sub
        Else
            ShowPage(CurPageIdx, True)
        End If
    End Sub
#End Region

    '新建（清空所有内容）
    Public Sub NewDocument()
        ' Builds a fresh one-page document: thumbnails cleared, file name reset, a new page list
        ' with one white page, and the first page made current and added to the thumbnails.
        ClearLBPageShot()
        CuFileNm = ""
        ArrPages = New ArrayList
        AddNewPage(ModMain.BgMode.BgWhite, 0)
        CuPageIndex = 0

        setModeImg(ModMain.BgMode.BgWhite)
        AddVisualToLB(CuPage)
        UpdatePageIndex(CuPageIndex)
        ' With the mini toolbar on, its thumbnail window is reset to the same single page.
        If isMiniToolBar = 1 Then
            MiniBar.ThumbWin.ClearLBPageShot()
            MiniBar.ThumbWin.AddVisualToLB(CuPage)
        End If

        ' A new document starts with no unsaved changes.
        bolEdited = False
    End Sub

End Class
