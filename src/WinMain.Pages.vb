' Handles the main window's page and input chores. It starts a touch or on-screen keyboard that
' suits the Windows version, and keeps the LBPageShot thumbnail list in step with ArrPages through
' ShowPage, SwapPage and DelPage. It pages through picture search results, either from the web
' helper or from the local StrNum table. It builds page backgrounds from screen captures, turns
' clipboard or PDF bitmaps into images, and creates pages whose ink settings follow the current
' page. EndMe runs the shutdown sequence and ends the process.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Runtime.InteropServices

Partial Public Class WinMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns True only when it started a TabTip process. A False result also comes back when
    ''' TabTip is already running, so InvokeKeyBoard then tries the common keyboard as well.
    ''' </summary>
    Private Function InvokeTabPCKeyboard() As Boolean
        Dim tabpath As String
        Dim systabpath As String
        Dim hProcesses As Process()
        Dim winProgramFiles As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles

        ' GetProcessesByName takes the name without ".exe", so any running TabTip instance counts.
        hProcesses = Process.GetProcessesByName("TabTip")
        If hProcesses.Length > 0 Then
            Return False
        End If

        tabpath = winProgramFiles & "\Common Files\Microsoft Shared\Ink\TabTip.exe"
        If My.Computer.FileSystem.FileExists(tabpath) Then
            ' A failed start is swallowed and the method falls through to Return False.
            Try
                Dim mywork As New Process()
                mywork = Process.Start(tabpath)
                Return True
            Catch ex As Exception
            End Try
        Else
            ' This branch runs only when the first path is missing. It drops everything from the
            ' last '(' in the Program Files path, if there is one, and looks again under what remains.
            If winProgramFiles.LastIndexOf("(") > 0 Then winProgramFiles = winProgramFiles.Substring(0, winProgramFiles.LastIndexOf("("))
            Dim ostabpath As String = winProgramFiles & "\Common Files\Microsoft Shared\Ink\TabTip.exe"

            If My.Computer.FileSystem.FileExists(ostabpath) Then
                Try
                    Dim mywork As New Process()
                    mywork = Process.Start(ostabpath)
                    Return True
                Catch ex As Exception
                End Try
            Else
                ' This is the last place checked, the system directory. The start below passes the
                ' bare file name, so the process is found through the normal executable search
                ' rather than through systabpath itself.
                systabpath = System.Environment.SystemDirectory & "\TabTip.exe"
                Try
                    If My.Computer.FileSystem.FileExists(systabpath) Then
                        Process.Start("TabTip.exe")
                        Return True
                    End If
                Catch ex As Exception
                End Try

            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Starts nothing if osk is already running. If osk.exe is simply absent, nothing starts
    ''' either, because the bundled keyboard is tried only when the check or start of osk throws.
    ''' </summary>
    Private Sub InvokeCommonKeyboard()

        Dim oskpath As String = System.Environment.SystemDirectory & "\osk.exe"

        Dim hProcesses As Process()
        hProcesses = Process.GetProcessesByName("osk")
        If hProcesses.Length > 0 Then
            Return
        End If

        Try
            If My.Computer.FileSystem.FileExists(oskpath) Then
                Process.Start("osk.exe")
            End If
        Catch ex As Exception
            ' This fallback runs only after an exception, and skips the start if ScreenKeyboard is
            ' already running.
            Try
                hProcesses = Process.GetProcessesByName("ScreenKeyboard")
                If hProcesses.Length > 0 Then
                    Return
                End If
                Dim proKb As New Process
                ' The bundled keyboard is looked for next to the application executable. It starts
                ' without a shell and without a console window, with its standard streams
                ' redirected.
                proKb.StartInfo.FileName = My.Application.Info.DirectoryPath & "\ScreenKeyboard.exe"
                proKb.StartInfo.UseShellExecute = False
                proKb.StartInfo.RedirectStandardInput = True
                proKb.StartInfo.RedirectStandardOutput = True
                proKb.StartInfo.RedirectStandardError = True

                proKb.StartInfo.CreateNoWindow = True
                proKb.Start()
            Catch ex2 As Exception
                ' When the fallback also fails, the first exception, from the osk attempt, is the
                ' one shown.
                MessageBox.Show(ex.ToString().Replace("Paintshow", OemInfo.AppTitle), OemInfo.AppTitle)
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' XP through Server 2008 get osk directly, and Windows 7 and 8 try TabTip first. Any other
    ''' WinOS value opens no keyboard.
    ''' </summary>
    Private Sub InvokeKeyBoard()
        Dim myOS As WinOS = ModMain.getOsName()
        Select Case myOS
            Case WinOS.WinXp, WinOS.Win2003, WinOS.Vista, WinOS.Win2008
                InvokeCommonKeyboard()

            Case WinOS.Win7, WinOS.Win8
                If InvokeTabPCKeyboard() = False Then
                    InvokeCommonKeyboard()
                End If

            Case Else
        End Select
    End Sub


    ''' <summary>
    ''' Adds a 160 by 120 thumbnail whose background is a VisualBrush of the page, so the thumbnail
    ''' follows later changes to that visual. Selecting the new label raises SelectionChanged, which
    ''' shows the page at the label's index. Any exception is swallowed and the label is not added.
    ''' </summary>
    Sub AddVisualToLB(ByVal vis As Visual)
        Try
            Dim brush As New VisualBrush
            brush.Visual = vis
            Dim lb As New Label
            lb.Width = 160
            lb.Height = 120
            lb.Background = brush
            lb.BorderBrush = Brushes.Green
            lb.BorderThickness = New Thickness(1)
            ' Shows the last page in ArrPages before its label exists, so the page and its
            ' thumbnail share the final index.
            UpdatePageIndex(PageCount - 1)
            SetCtrlBEnable()

            LBPageShot.Items.Add(lb)
            LBPageShot.SelectedItem = lb
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ClearLBPageShot()
        LBPageShot.Items.Clear()
    End Sub

    ''' <summary>
    ''' A thin wrapper over ShowPage with False as the second argument. The index is a list
    ''' position, not a page Number.
    ''' </summary>
    Public Sub UpdatePageIndex(ByVal iPage As Short)
        ShowPage(iPage, False)
    End Sub

    ''' <summary>
    ''' Uses the list position as the page index. This only works while LBPageShot's order matches
    ''' ArrPages, which PageIdxcb_Click keeps by calling SwapPage or DelPage for every list move.
    ''' </summary>
    Private Sub LBPageShot_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LBPageShot.SelectionChanged
        LBPageShot.ScrollIntoView(LBPageShot.SelectedItem)
        ShowPage(LBPageShot.SelectedIndex, False)
        setModeImg(CuPage.CuBgMode)
        SetCtrlBEnable()
    End Sub

    ''' <summary>
    ''' Toggles the picture panel. Opening it empties the tree and the shared photos collection and
    ''' rebinds the detail list. Closing it stops any search that is still running.
    ''' </summary>
    Private Sub PicturePageIdx_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            If PicturePage.Visibility = System.Windows.Visibility.Hidden Then
                PicturePage.Visibility = System.Windows.Visibility.Visible
                TreeViewPic.Items.Clear()
                photos.Clear()

                LBPicPageShotDetail.ItemsSource = photos
            Else
                PicturePage.Visibility = System.Windows.Visibility.Hidden
                If mImageSearchUlity IsNot Nothing Then
                    mImageSearchUlity.StopSearch()
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' bol_Searing blocks a second search while one is pending. The worker thread only posts RunUrl
    ''' back to the UI dispatcher, and RunUrl clears the flag when it finishes.
    ''' </summary>
    Private Sub but_ClickKeyOk(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim mydel As ThreadStart
        If bol_Searing = True Then
            Return
        End If

        mydel = New ThreadStart(AddressOf StartRunUrlThread)
        Dim mythread As Thread
        bol_Searing = True
        mythread = New Thread(mydel)
        mythread.Start()
    End Sub

    Public Sub StopRunUrl()
        If mImageSearchUlity IsNot Nothing Then
            mImageSearchUlity.StopSearch()
        End If
    End Sub

    Public Sub StartRunUrlThread()
        ' The posted call runs RunUrl on the UI thread, so it can read TBInsertKey and show
        ' message boxes directly.
        Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New DispatcherOperationCallback(AddressOf RunUrl), Nothing)
    End Sub

    ''' <summary>
    ''' The search helper is built once, on the first non-empty key, and reused later with the same
    ''' b_pro and b_next buttons. bol_Searing is cleared after the Try, so an empty key or a failure
    ''' still lets a new search start. No value is returned, so the dispatcher callback gets
    ''' Nothing.
    ''' </summary>
    Private Function RunUrl() As Object
        Try

            If TBInsertKey.Text = "" Then
                MessageBox.Show(ModLang.UrlEmptyInfo)
            Else
                If mImageSearchUlity Is Nothing Then
                    mImageSearchUlity = New NorvavanImageSearchUlity(Me, b_pro, b_next)
                End If

                mImageSearchUlity.StartSearch(TBInsertKey.Text)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "打开网页网址是失败的")
        End Try
        bol_Searing = False
    End Function

    ''' <summary>
    ''' Web results page through the search helper. Local results use PageId.Text as a 1-based page
    ''' number, and the table behind StrNum is read by zero-based page and slot.
    ''' </summary>
    Private Sub Button_Previous_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If IsWebRes = True Then
                If mImageSearchUlity IsNot Nothing Then
                    mImageSearchUlity.ShowPrePage()
                End If

            Else
                ' Page 1 is the floor. For example, going from page 3 to page 2 reloads slots 0 to
                ' 9 of StrNum(1, ·).
                Dim i As Short
                Sv2P.ScrollToTop()
                If PageId.Text = 1 Then
                    Exit Sub
                Else
                    PageId.Text = PageId.Text - 1
                End If
                photos.Clear()

                ' Every page before the last holds a full 10 entries, so 10 slots are reloaded
                ' without checking a count.
                For i = 0 To 9
                    photo.FullPath = StrNum(PageId.Text - 1, i)
                    photos.Add(photo)
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "翻动上一页时出现错误")
        End Try
    End Sub
    Private Sub Button_Next_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If IsWebRes = True Then
                If mImageSearchUlity IsNot Nothing Then
                    mImageSearchUlity.ShowNextPage()
                End If

            Else

                ' Scrolls back to the top first, so a new page starts from its first row.
                Sv2P.ScrollToTop()

                ' Local results come in pages of 10, and page Num + 1 holds the NumMod left over.
                ' For example, Num = 2 and NumMod = 3 show 10, 10 and 3 items. On the last page
                ' the shown pictures stay.
                If PageId.Text = Num + 1 OrElse (NumMod = 0 AndAlso PageId.Text = Num) Then
                    Exit Sub
                Else
                    PageId.Text = PageId.Text + 1
                End If
                photos.Clear()

                If PageId.Text = Num + 1 Then
                    If NumMod = 0 Then
                        PageId.Text = PageId.Text - 1
                    Else
                        ' After the step, PageId.Text - 1 equals Num here, so a NumMod of 3 loads
                        ' slots 0 to 2 of StrNum(Num, ·).
                        For i As Short = 0 To NumMod - 1
                            photo.FullPath = StrNum(PageId.Text - 1, i)
                            photos.Add(photo)
                        Next
                    End If
                Else
                    ' A middle page always loads the full 10 slots.
                    For i As Short = 0 To 9
                        photo.FullPath = StrNum(PageId.Text - 1, i)
                        photos.Add(photo)
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "翻动下一页时出现错误")
        End Try

    End Sub

    ''' <summary>
    ''' The clicked button's Tag chooses the action, and idx is the selected thumbnail's position.
    ''' Each move relocates the label and calls SwapPage with the same old and new positions.
    ''' Setting SelectedIndex afterwards raises SelectionChanged, which shows the moved page.
    ''' </summary>
    Private Sub PageIdxcb_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim btn As CtrlButton = sender
        Dim idx As Short = LBPageShot.SelectedIndex
        Dim iCnt As Short = LBPageShot.Items.Count
        Select Case btn.Tag.ToString.ToLower
            Case "up"
                If idx > 0 Then
                    Dim plab As Label = CType(LBPageShot.Items(idx), Label)
                    LBPageShot.Items.Remove(plab)
                    LBPageShot.Items.Insert(idx - 1, plab)
                    SwapPage(idx, idx - 1)
                    LBPageShot.SelectedIndex = idx - 1
                End If
            Case "down"
                ' The last item cannot move down, so idx must be below iCnt - 1.
                If idx < iCnt - 1 Then
                    Dim plab As Label = CType(LBPageShot.Items(idx), Label)
                    LBPageShot.Items.Remove(plab)
                    LBPageShot.Items.Insert(idx + 1, plab)
                    SwapPage(idx, idx + 1)
                    LBPageShot.SelectedIndex = idx + 1
                End If
            ' The last remaining page can never be deleted. Otherwise the label and the page at
            ' idx are removed together, and the selection goes to the previous page, or to 0 when
            ' the first page went. For example, idx 3 selects 2, and idx 0 selects 0.
            Case "del"
                If (iCnt <= 1) Then
                    Exit Select
                End If
                LBPageShot.Items.RemoveAt(idx)
                DelPage(idx)
                UpdatePageIndex(IIf(idx = 0, 0, idx - 1))
                LBPageShot.SelectedIndex = IIf(idx = 0, 0, idx - 1)
                setModeImg(CuPage.CuBgMode)
            Case "first"
                If idx > 0 Then
                    Dim plab As Label = CType(LBPageShot.Items(idx), Label)
                    LBPageShot.Items.Remove(plab)
                    LBPageShot.Items.Insert(0, plab)
                    SwapPage(idx, 0)
                    LBPageShot.SelectedIndex = 0
                End If
            ' After Remove the list holds iCnt - 1 items, so Insert at iCnt - 1 appends. For
            ' example, with 5 items and idx 1, the list shrinks to 4 and the label goes in at
            ' index 4, the end.
            Case "last"
                If idx < iCnt - 1 Then
                    Dim plab As Label = CType(LBPageShot.Items(idx), Label)
                    LBPageShot.Items.Remove(plab)
                    LBPageShot.Items.Insert(iCnt - 1, plab)
                    SwapPage(idx, iCnt - 1)
                    LBPageShot.SelectedIndex = iCnt - 1
                End If
            Case "back"
                '背景复位
                Canvas.SetLeft(CuPage.myDrapCan0, 0)
                ' Puts both canvases of the current page back at horizontal offset 0.
                Canvas.SetLeft(CuPage.BackInkCan0, 0)
            ' Hides the page bar and records that in IsShowPageIdx. The menu check mark is left
            ' alone while toolbar index 2 is active.
            Case "hide"
                PageBar.Visibility = Visibility.Hidden
                IsShowPageIdx = False
                If CurToorBarIdx <> 2 Then
                    miShowIdx.IsChecked = False
                End If
        End Select

        ' Runs after every action, including ones whose guards stopped them, so the button states
        ' always reflect the current selection and count.
        SetCtrlBEnable()
    End Sub

    ''' <summary>
    ''' Shutdown sequence. It first shows the mhTrayWnd window again on Windows 8. When there are
    ''' unsaved edits in a non-TRIAL build, it asks whether to save. Cancel leaves the method and
    ''' the application keeps running.
    ''' </summary>
    Public Sub EndMe()
        Try
            Dim curOS As WinOS = ModMain.getOsName()
            Select Case curOS
                Case WinOS.Win8
                    API.ShowWindow(mhTrayWnd, 1)
            End Select


            Select Case ModMain.bolEdited
                Case True
#If TRIAL <> 1 Then
                    Dim m As String = ModLang.RES("AskSave")
                    Select Case MessageBox.Show(m, ModLang.RES("SaveCaption"), System.Windows.MessageBoxButton.YesNoCancel)
                        Case MessageBoxResult.Yes
                            ' visualHost is taken off the current page's canvas before SaveFile
                            ' runs.
                            CuPage.myDrapCan0.Children.Remove(CuPage.visualHost)
                            SaveFile("")
                        Case MessageBoxResult.No
                        Case MessageBoxResult.Cancel
                            Exit Sub
                    End Select
#End If

            End Select
            ' Any running picture search is stopped before the application exits.
            StopRunUrl()

            ' When bol90 is set and no registration number is stored, the registration window
            ' opens modally before exit, with its button relabelled as Exit.
            If OemInfo.bol90 = True Then
                If ModMain.RegNo = "" Then
                    Dim mywin As WinReg = New WinReg
                    mywin.ButExit.Content = ModLang.RES("Exit")
                    mywin.Topmost = True

                    mywin.ShowDialog()
                End If
            End If

            '*****************************************************************
            '* 同时删除掉cache中的文件
            If m_analyzer IsNot Nothing Then
                m_analyzer.Dispose()
            End If

            ' Deletes each file directly inside the cache folder under APPPath. Subfolders are not
            ' touched.
            Dim minfo As New DirectoryInfo(APPPath & "\cache")
            For Each fi As FileInfo In minfo.GetFiles
                My.Computer.FileSystem.DeleteFile(fi.FullName)
            Next
            '*****************************************************************
        Catch ex As Exception
        End Try
        End
    End Sub

    ''' <summary>
    ''' Returns at once without doing anything.
    ''' </summary>
    Private Sub DoScreenShot()
        Exit Sub
    End Sub


    ''' <summary>
    ''' Hides the main window and the New button's menu, then pumps messages and waits 500 ms so the
    ''' screen repaints without them. It then captures the full screen as the page background,
    ''' stretched to fit. Any exception is swallowed.
    ''' </summary>
    Public Sub setBackSPicture(ByRef NewPage As PageNormal)

        Try

            cbNew.ContextMenu.Visibility = Visibility.Hidden
            Me.Visibility = Visibility.Hidden
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(500)
            Dim mscr As Pscs.ScreenCapture = New Pscs.ScreenCapture
            Dim img As System.Drawing.Image = mscr.CaptureScreen()
            Dim bgBrush As ImageBrush = New ImageBrush(PublicCls.Bitmap2BitmapImage(img, "png"))
            bgBrush.Stretch = Stretch.Fill
            NewPage.myDrapCan0.Background = Brushes.Transparent
            ' The ink canvas gets a white brush with alpha 3 of 255, which barely shows over the
            ' captured image.
            NewPage.BackInkCan0.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#03ffffff"))
            NewPage.Background = bgBrush
            Me.Visibility = Windows.Visibility.Visible
            cbNew.ContextMenu.Visibility = Visibility.Visible
            ' The background is recorded in mBgMode rather than CuBgMode.
            NewPage.mBgMode = ModMain.BgMode.bgImageS

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Does the same as setBackSPicture, but hides only MainTB and waits 200 ms before the capture.
    ''' </summary>
    Public Sub setBackSVideo(ByRef NewPage As PageNormal)
        Try
            MainTB.Visibility = Visibility.Hidden
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(200)
            Dim mscr As Pscs.ScreenCapture = New Pscs.ScreenCapture
            Dim img As System.Drawing.Image = mscr.CaptureScreen()
            Dim bgBrush As ImageBrush = New ImageBrush(PublicCls.Bitmap2BitmapImage(img, "png"))
            bgBrush.Stretch = Stretch.Fill
            NewPage.myDrapCan0.Background = Brushes.Transparent
            NewPage.BackInkCan0.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#03ffffff"))
            NewPage.Background = bgBrush
            MainTB.Visibility = Windows.Visibility.Visible
            NewPage.mBgMode = ModMain.BgMode.bgImageS
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing when the clipboard is empty or holds no bitmap. Otherwise it converts the
    ''' bitmap through GetBitmapSourceFromBitmap.
    ''' </summary>
    Public Function GetBitmapSourceFromClipboard() As BitmapSource
        Dim idata As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
        If idata IsNot Nothing AndAlso idata.GetDataPresent(System.Windows.Forms.DataFormats.Bitmap) Then
            Dim Dbitmap As System.Drawing.Bitmap = CType(idata.GetData(System.Windows.Forms.DataFormats.Bitmap), System.Drawing.Bitmap)
            Return GetBitmapSourceFromBitmap(Dbitmap)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Opens the PDF through the AcroExch COM objects and renders each page through the clipboard.
    ''' It builds one bitmap per page and also saves each one as a PNG in the current working
    ''' directory. Any failure is rethrown as a new Exception that carries the full text of the
    ''' original.
    ''' </summary>
    Public Function pdfToImages(ByVal strPdfName As String) As System.Drawing.Bitmap()

        Dim pdfDoc As Acrobat.CAcroPDDoc = Nothing
        Dim pdfDocPage As Acrobat.CAcroPDPage = Nothing
        Dim pdfDocPageSize As Acrobat.CAcroPoint
        Dim pdfDocPageSizeRect As Acrobat.CAcroRect = Nothing

        Dim docPageSum As Integer
        Dim docpageItem As System.Drawing.Bitmap()
        Try

            pdfDoc = CType(CreateObject("AcroExch.PDDoc", ""), Acrobat.CAcroPDDoc)
            ' A False from Open is turned into FileNotFoundException, which the Catch below
            ' rethrows wrapped.
            If Not pdfDoc.Open(strPdfName) Then
                Throw New System.IO.FileNotFoundException
            End If
            docPageSum = pdfDoc.GetNumPages()

            ' The array has one slot per page. A document with 0 pages gives ReDim(-1), an empty
            ' array.
            ReDim docpageItem(docPageSum - 1)

            For i As Integer = 0 To docPageSum - 1
                pdfDocPage = pdfDoc.AcquirePage(i)

                pdfDocPageSize = pdfDocPage.GetSize()
                pdfDocPageSizeRect = CType(CreateObject("AcroExch.Rect", ""), Acrobat.CAcroRect)
                pdfDocPageSizeRect.Left = 0
                pdfDocPageSizeRect.right = pdfDocPageSize.x
                pdfDocPageSizeRect.Top = 0
                pdfDocPageSizeRect.bottom = pdfDocPageSize.y

                ' Copies the whole page rectangle to the clipboard at zoom 100. The bitmap is then
                ' read back from the clipboard, so this also replaces whatever the clipboard held
                ' before.
                pdfDocPage.CopyToClipboard(pdfDocPageSizeRect, 0, 0, 100)

                Dim pdfiData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()

                ' A page whose copy leaves no bitmap on the clipboard keeps Nothing in its slot.
                If pdfiData.GetDataPresent(System.Windows.DataFormats.Bitmap) Then

                    Dim Dbitmap As System.Drawing.Bitmap
                    Dbitmap = CType(pdfiData.GetData(System.Windows.Forms.DataFormats.Bitmap), System.Drawing.Bitmap)

                    Dim width As Integer
                    Dim height As Integer
                    Dim par As Double

                    width = pdfDocPageSize.x
                    height = pdfDocPageSize.y
                    ' The three XORs swap width and height when the page is landscape or square.
                    ' For example, an 800 by 600 page gives a 600 by 800 image, so output is
                    ' always portrait or square.
                    If pdfDocPageSize.x >= pdfDocPageSize.y Then
                        width = width Xor height
                        height = height Xor width
                        width = width Xor height

                    End If

                    Dim Dbitmap2 As New System.Drawing.Bitmap(width, height)
                    Dim Dbitmap3 As System.Drawing.Image = Dbitmap.GetThumbnailImage(width, height, Nothing, Nothing)
                    ' The output bitmap is 7 pixels larger each way, and the page is drawn at
                    ' offset (2, 2), which leaves a margin.
                    Dim Dbitmap4 As New System.Drawing.Bitmap(width + 7, height + 7, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dbitmap2.MakeTransparent()
                    Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Dbitmap4)
                    Try

                        gr.DrawImage(Dbitmap3, 2, 2, width, height)
                        gr.DrawImage(Dbitmap2, 0, 0)
                        ' Names follow the page index, such as imaaage0.png, so each call
                        ' overwrites the files written by the previous one.
                        Dim pngName As String = "imaaage" & i.ToString & ".png"
                        docpageItem(i) = Dbitmap4
                        Dbitmap4.Save(pngName, System.Drawing.Imaging.ImageFormat.Png)

                    Finally
                        If gr IsNot Nothing Then gr.Dispose()
                    End Try
                    Dbitmap2.Dispose()
                    Dbitmap3.Dispose()
                End If

            Next

            pdfDoc.Close()
            Marshal.ReleaseComObject(pdfDocPage)
            Marshal.ReleaseComObject(pdfDocPageSizeRect)
            Marshal.ReleaseComObject(pdfDoc)

            ' Once the COM references are released, every process named Acrobat is killed, whether
            ' or not this method started it.
            Dim ps() As Process = Process.GetProcesses

            For Each p As Process In ps
                If p.ProcessName = "Acrobat" Then p.Kill()
            Next

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return (docpageItem)
    End Function

    Public Function GetBitmapSourceFromBitmap(ByVal Dbitmap As System.Drawing.Bitmap) As BitmapSource
        ' The copy owns its pixels, so the GDI bitmap made for it is deleted at once.
        Dim hBitmap As IntPtr = Dbitmap.GetHbitmap()
        ' Int32Rect.Empty takes the whole bitmap, and IntPtr.Zero means no palette.
        Dim Wbitmap As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
        API.DeleteObject(hBitmap)
        Return Wbitmap
    End Function
    ''' <summary>
    ''' When a page is already showing, it hides CanExit and reselects the pen or pencil tool
    ''' according to SysRES("PenT"). The new page copies the window's ink colors and sizes and the
    ''' current page's FitToCurve and IgnorePressure. The first page gets False for both.
    ''' </summary>
    Public Sub AddNewPage(Optional ByVal CurBG As ModMain.BgMode = BgMode.BgWhite, Optional ByVal Flag As Integer = 0)
        Try
            If CuPage IsNot Nothing Then
                CanExit.Visibility = Windows.Visibility.Collapsed
                If (ModLang.SysRES("PenT") = "1") Then
                    cbMouseLeftButtonUpTB("pen", cbPen)
                Else
                    cbMouseLeftButtonUpTB("pencil", cbPencil)
                End If
            End If
            Dim newpage As New PageNormal
            newpage.MWin = Me
            newpage.inkColor = Me.mInkColor
            newpage.inkColorF = Me.mInkColorF
            If CuPage Is Nothing Then
                newpage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = Not True
                newpage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = Not True
            Else
                newpage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = Me.CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                newpage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = Me.CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
            End If
            newpage.InkW = mInkW
            newpage.InkH = mInkH
            ' iPageNumber only ever increases here, so each page keeps a Number different from any
            ' other page made by this method. GetIndexOfArray relies on that to find a page after
            ' the list is reordered.
            newpage.Number = Me.iPageNumber
            newpage.SetOpMode(Me.CuMode) '默认全局模式
            newpage.CuBgMode = CurBG
            MyFrame1.Content = newpage
            MyFrame1.Visibility = Windows.Visibility.Visible

            ' Messages are pumped after the frame shows the new page and before it is added to
            ' ArrPages and made the current page.
            System.Windows.Forms.Application.DoEvents()
            ArrPages.Add(newpage)
            iPageNumber += 1
            CuPageIndex += 1
            CuPage = newpage
            ' The new page sits at the end of ArrPages, so it is shown at PageCount - 1.
            ShowPage(PageCount - 1, False)
            tbPages.Foreground = Brushes.White
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A linear search by page Number, not by position. A missing key returns PageList.Count, one
    ''' past the last index. For example, 4 pages and an unknown key give 4, so callers must check
    ''' the result before indexing.
    ''' </summary>
    Public Function GetIndexOfArray(ByVal PageList As ArrayList, ByVal iKey As Integer) As Integer
        Dim i As Integer
        For i = 0 To PageList.Count - 1
            Dim pp As PageNormal = PageList.Item(i)
            If pp.Number = iKey Then
                Return (i)
            End If
        Next
        Return (PageList.Count)
    End Function
    Public Sub ChangeBackMode(Optional ByVal bgmod As ModMain.BgMode = ModMain.BgMode.BgMode_888)
        ' Switching to BgImage from another mode, while a stored image exists, reapplies that
        ' image and sets only mBgMode. In every other case CuBgMode takes the new mode.
        If bgmod = BgMode.BgImage AndAlso (CuPage.CuBgMode <> BgMode.BgImage) AndAlso (CuPage.CuBackImgS IsNot Nothing) Then
            CuPage.setBackPicture(CuPage.CuBackImgS)
            CuPage.mBgMode = BgMode.BgImage
        Else
            CuPage.CuBgMode = bgmod
            Select Case bgmod
                ' The page counter turns black only for a fully transparent background. The listed
                ' modes turn it white, and any other mode leaves its color as it was.
                Case BgMode.BgTransp_semi, BgMode.BgWhite, BgMode.BgBlack, BgMode.BgImage, BgMode.bgImageS
                    tbPages.Foreground = Brushes.White
                Case BgMode.BgTransp
                    tbPages.Foreground = Brushes.Black
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Returns ArrPages.Count as a Short. CShort throws OverflowException above 32767 pages.
    ''' </summary>
    Public ReadOnly Property PageCount() As Short
        Get
            Return CShort(ArrPages.Count)
        End Get
    End Property
    Public ReadOnly Property PageNumber() As Short
        Get
            Return CShort(iPageNumber)
        End Get
    End Property

    ''' <summary>
    ''' Setting the color pushes it to every page in ArrPages, so all pages share one ink color.
    ''' Pages added later copy it in AddNewPage.
    ''' </summary>
    Public Property inkColor() As Color
        Get
            Return (mInkColor)
        End Get
        Set(ByVal value As Color)
            mInkColor = value
            For i As Short = 0 To (ArrPages.Count - 1)
                Dim myPage As PageNormal = ArrPages.Item(i)
                myPage.inkColor = mInkColor
            Next
        End Set
    End Property

    ''' <summary>
    ''' Works like inkColor, but for the second ink color, mInkColorF.
    ''' </summary>
    Public Property inkColorF() As Color
        Get
            Return (mInkColorF)
        End Get
        Set(ByVal value As Color)
            mInkColorF = value
            For i As Short = 0 To (ArrPages.Count - 1)
                Dim myPage As PageNormal = ArrPages.Item(i)
                myPage.inkColorF = mInkColorF
            Next
        End Set
    End Property

End Class
