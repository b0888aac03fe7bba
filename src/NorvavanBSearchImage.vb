' Runs a keyword image search against a web image search service on a background thread, saves
' each batch of results as numbered .jpg files and shows them page by page in a preview list.
' NorvavanImageSearchUlity starts a thread that calls NorvavanBSearchImage.Search. Search waits on
' a shared wait handle and, each time it is signalled, requests up to 50 results with a randomly
' chosen account key and downloads them. Download and failure events arrive on worker threads and
' are queued to the UI dispatcher, where UpdatePreview and DeleteImageDownloadFailed count the
' batch; once the count reaches the batch size, the loading tip ends and SearchMore may signal the
' handle again. StopSearch clears KeepWaitMore and then signals the handle, so the waiting loop
' exits.
Imports Paintshow.Bing
Imports System.Reflection
Imports System.Data.Services.Client

''' <summary>
''' Fetches result URLs for one keyword in batches of KMAXREQUEST and downloads them into the
''' keyword's folder. It reports progress only through its four events.
''' </summary>
Public Class NorvavanBSearchImage
    Public Shared gBSearchConfig As New BingSearchConfig
    Public Shared gKeywordsCookies As New KeywordsCookies
    Private Const INSUFFICIENT_FAILTIPS1 As String = "Insufficient balance for the subscribed offer in user's account\r\n"
    Private Const INSUFFICIENT_FAILTIPS2 As String = "Insufficient balance for the subscribed offer in user's account"
    ''' <summary>
    ''' Shared by all instances and created lazily by the ESearchmoreFlag setter. It is
    ''' manual-reset, so Search resets it after each wake-up in order to block again until the next
    ''' request.
    ''' </summary>
    Private Shared mESearchmore As System.Threading.EventWaitHandle
    ''' <summary>
    ''' One generator for every key pick, so tries made close together draw different keys.
    ''' </summary>
    Private Shared mRandom As New System.Random()

    Private mDownloadSavePath As String         'NorvavanBSearchImage输出图片存储路径
    Private mQueryKeywords As String            '查询关键字
    Private mCurSelectedAccountKey As Short     '当前使用的AccountKey在配置中存储的序号
    Private mEverdownloads As Integer           '之前已下载的数目
    Private mESearchmoreFlag As Boolean
    Private mKeepWaitMore As Boolean

    Private mCurRequestCount As Short
    ''' <summary>
    ''' ReDim in InitMembers gives it KMAXREQUEST slots, which MakeRequest fills from index 0. Only
    ''' the first mCurActualUrlCount entries belong to the current batch.
    ''' </summary>
    Private mImgSearchUrls() As NorvavanSearchUrl = Nothing
    Private mCurActualUrlCount As Byte
    ''' <summary>
    ''' Batch size: it is the $top of each query, the cap on stored results and the step by which
    ''' mEverdownloads advances.
    ''' </summary>
    Private Const KMAXREQUEST As Byte = 50

    Private Declare Auto Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal procHandle As IntPtr, ByVal min As Integer, ByVal max As Integer) As Boolean

    Public Event mEOnLoadingTips()          '正在加载图片的事件
    Public Event mELoadFailureTips()        '加载未成功或无更多图片查询到
    Public Event mAImageDownloadCompleted(ByVal imgsavfullpath As String)
    Public Event mAImageDownloadFailed(ByVal imgsavfullpath As String)

    Public Shared Sub CustomGC()
        ' Passing -1 for both sizes asks Windows to trim the working set. The collect,
        ' wait-for-finalizers, collect sequence also reclaims objects released by finalizers.
        SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
        GC.Collect()
        System.GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    Public Property DownloadSavePath() As String
        Set(ByVal value As String)
            mDownloadSavePath = value
        End Set
        Get
            Return mDownloadSavePath
        End Get
    End Property

    Public Property QueryKeywords() As String
        Set(ByVal value As String)
            mQueryKeywords = value
        End Set
        Get
            Return mQueryKeywords
        End Get
    End Property

    Public Property CurSelectedAccountKey() As Short
        Set(ByVal value As Short)
            mCurSelectedAccountKey = value
        End Set
        Get
            Return mCurSelectedAccountKey
        End Get
    End Property

    Public Property ESearchmoreFlag() As Boolean
        Set(ByVal value As Boolean)
            mESearchmoreFlag = value
            ' The handle starts in the state of the first value assigned; later assignments only
            ' set or reset it.
            If mESearchmore Is Nothing Then
                mESearchmore = New System.Threading.EventWaitHandle(value, System.Threading.EventResetMode.ManualReset)
            End If

            If mESearchmoreFlag = True Then
                mESearchmore.Set()
            Else
                mESearchmore.Reset()
            End If
        End Set
        Get
            Return mESearchmoreFlag
        End Get
    End Property

    Public Property KeepWaitMore() As Boolean
        Set(ByVal value As Boolean)
            mKeepWaitMore = value
        End Set
        Get
            Return mKeepWaitMore
        End Get
    End Property

    Public Property CurRequsetCount() As Short
        Set(ByVal value As Short)
            mCurRequestCount = value
        End Set
        Get
            Return mCurRequestCount
        End Get
    End Property

    Public Property CurActualUrlCount() As Byte
        Set(ByVal value As Byte)
            mCurActualUrlCount = value
        End Set
        Get
            Return mCurActualUrlCount
        End Get
    End Property

    Public Sub New()
        Me.InitMembers()
    End Sub

    Public Shared Function GetImageSavePath() As String
        Return (gBSearchConfig.Get_imageSavePath() + "\" + gKeywordsCookies.ImageSaveDir)
    End Function

    Public Function Search() As Boolean
        Dim retTips As String = ""
        ' Once the configured maximum is reached no loop starts and False is returned. Every other
        ' path returns True, including an exception that leaves the loop.
        If (mEverdownloads >= gBSearchConfig.Get_maxDownloads()) Then
            Return False
        End If
        Try
            ' Each pass blocks until ESearchmoreFlag is set True by the thread start, SearchMore
            ' or StopSearch. It then clears the signal so that the next pass blocks until the next
            ' request.
            While (mKeepWaitMore = True)
                mESearchmore.WaitOne()
                mESearchmore.Reset()
                ' StopSearch clears KeepWaitMore before signalling, so a wake-up meant to stop
                ' leaves here without making a request.
                If (mKeepWaitMore = False) Or (mEverdownloads >= gBSearchConfig.Get_maxDownloads()) Then
                    Exit While
                End If
                RaiseEvent mEOnLoadingTips()
                MakeRequest()
            End While

        Catch ex As Exception
        End Try
        Return True
    End Function

    Private Function DownLoadImagesSync() As Boolean
        Dim imgdlcount As Integer
        Dim imgsaveDir As String = mDownloadSavePath + "\" + gKeywordsCookies.ImageSaveDir
        Dim imgdlcountLimit As Integer
        Dim imgsavefullfile As String
        Dim i As Integer

        ' Files are numbered from the count already fetched: with mEverdownloads at 50, this batch
        ' writes 51.jpg, 52.jpg and so on.
        imgdlcount = mEverdownloads + 1
        imgdlcountLimit = mCurActualUrlCount - 1
        ' The sync path always fetches thumbnails and raises the completed event itself after each
        ' file, on the calling thread.
        For i = 0 To imgdlcountLimit
            Using webclient As New BSWebClient()
                imgsavefullfile = String.Format("{0}\{1}.jpg", imgsaveDir, imgdlcount)
                webclient.ImageSaveFullPath() = imgsavefullfile
                webclient.DownloadFile(mImgSearchUrls(i).thumbnailUrl, webclient.ImageSaveFullPath)
                imgdlcount += 1
                RaiseEvent mAImageDownloadCompleted(webclient.ImageSaveFullPath)
            End Using
        Next
        Return False
    End Function

    Private Function DownLoadImagesASync() As Boolean
        Dim imgdlcount As Integer
        Dim imgsaveDir As String = mDownloadSavePath + "\" + gKeywordsCookies.ImageSaveDir
        Dim imgdlcountLimit As Integer
        Dim imgsavefullfile As String
        Dim i As Integer
        Dim delaysec As Byte
        Dim imgsizeType As Byte

        imgdlcount = mEverdownloads + 1
        delaysec = gBSearchConfig.Get_imageDownloadTimeout()
        imgsizeType = gBSearchConfig.Get_imageSizeType()
        ' Size type 1 is treated as thumbnail, as in MakeRequest. Types 0 and 1 therefore download
        ' thumbnail URLs, and the other types download the full media URL.
        If imgsizeType = 1 Then
            imgsizeType = 0
        End If

        If imgsizeType = 0 Then
            imgdlcountLimit = mCurActualUrlCount - 1
            For i = 0 To imgdlcountLimit
                Using webclient As New BSWebClient()
                    imgsavefullfile = String.Format("{0}\{1}.jpg", imgsaveDir, imgdlcount)
                    webclient.ImageSaveFullPath() = imgsavefullfile
                    ' DownloadImageCompleted reports each file as completed or failed once its
                    ' transfer ends.
                    AddHandler webclient.DownloadFileCompleted, AddressOf DownloadImageCompleted
                    webclient.DownloadFileAsyncWithTimeout(New Uri(mImgSearchUrls(i).thumbnailUrl), webclient.ImageSaveFullPath)
                    imgdlcount += 1
                End Using
            Next
        Else
            If (delaysec < 5) And (imgsizeType <> 1) Then
                delaysec = 5
            End If

            imgdlcountLimit = mCurActualUrlCount - 1
            For i = 0 To imgdlcountLimit
                Using webclient As New BSWebClient()
                    imgsavefullfile = String.Format("{0}\{1}.jpg", imgsaveDir, imgdlcount)
                    webclient.ImageSaveFullPath() = imgsavefullfile
                    AddHandler webclient.DownloadFileCompleted, AddressOf DownloadImageCompleted
                    webclient.DownloadFileAsyncWithTimeout(New Uri(mImgSearchUrls(i).mediaUrl), webclient.ImageSaveFullPath)
                    imgdlcount += 1
                End Using
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fetches one batch: it picks a key, queries with $top 50 and $skip equal to the images
    ''' already fetched, copies the media and thumbnail URLs, and hands them to a downloader. Up to
    ''' ten attempts are made. A key whose error reports no balance is flagged and another key is
    ''' tried; any other error or an empty result raises mELoadFailureTips.
    ''' </summary>
    Private Function MakeRequest() As Boolean
        Dim retTips As String = ""
        Dim imgSizeOption As String
        ' An empty keyword returns False before any request. Every other outcome, success or
        ' failure, returns True.
        If mQueryKeywords.Equals("") Then
            Return False
        End If

        Dim imgTypeOption As Byte
        imgTypeOption = gBSearchConfig.Get_imageSizeType()

        imgSizeOption = Nothing
        ' Types 2 and 3 add a size filter. Types 0 and 1 leave imgSizeOption as Nothing, so the
        ' query has no size filter and the result is handled as a thumbnail.
        Select Case imgTypeOption
            Case 1
                imgTypeOption = 0   '当设置为原图时，缩略图缓存作为原图，实际上按缩略图处理
            Case 2
                imgSizeOption = "Size:Medium"
            Case 3
                imgSizeOption = "Size:Large"
        End Select

        Dim keySelectFailureThreshold As Byte = 0
        Dim keySelectFailureMaxCount As Byte = 10
        Dim accountKey As String

        Try
            Dim container As BingSearchContainer = New BingSearchContainer(New Uri(gBSearchConfig.Get_rootUrl()))
            While (keySelectFailureThreshold < keySelectFailureMaxCount)
                keySelectFailureThreshold += 1
                ' An empty key still uses one of the ten attempts; the last one ends the session as a
                ' failed request does.
                accountKey = GetAccountKeyByRandom()
                If accountKey = "" Then
                    If keySelectFailureThreshold = keySelectFailureMaxCount Then RaiseEvent mELoadFailureTips()
                    Continue While
                End If

                Try
                    Dim imageDownloadMode As Byte
                    imageDownloadMode = gBSearchConfig.Get_imageDownloadMode()
                    ' Only thumbnail requests use the configured download mode; sized requests
                    ' always download asynchronously.
                    If imgTypeOption <> 0 Then  'For  thumbnail imageDownloadMode=ASync otherwise = Sync
                        imageDownloadMode = 1
                    End If

                    ' The same key is passed as both user name and password.
                    container.Credentials = New System.Net.NetworkCredential(accountKey, accountKey)
                    Dim query As DataServiceQuery(Of ImageResult) = container.Image(mQueryKeywords, Nothing, Nothing, Nothing, Nothing, Nothing, imgSizeOption)
                    query = query.AddQueryOption("$top", 50)
                    query = query.AddQueryOption("$skip", mEverdownloads)
                    Dim results As IEnumerable(Of ImageResult) = query.Execute()
                    Dim searchresult As ImageResult
                    mCurActualUrlCount = 0
                    For Each searchresult In results
                        mImgSearchUrls(mCurActualUrlCount).mediaUrl = searchresult.MediaUrl
                        mImgSearchUrls(mCurActualUrlCount).thumbnailUrl = searchresult.Thumbnail.MediaUrl
                        mCurActualUrlCount += CByte(1)
                        ' Stops at 50 so the index never goes past the array's last slot.
                        If mCurActualUrlCount >= KMAXREQUEST Then
                            Exit For
                        End If
                    Next

                    ' No results for this offset ends the session through the failure event, which
                    ' leads to StopSearch on the UI side.
                    If mCurActualUrlCount = 0 Then
                        RaiseEvent mELoadFailureTips()
                        Exit While
                    End If
                    If imageDownloadMode = 0 Then
                        DownLoadImagesSync()
                    Else
                        DownLoadImagesASync()
                    End If
                    ' Advances by a full batch whatever the result count. The new value becomes
                    ' the next request's $skip and the base for its file numbers.
                    mEverdownloads += KMAXREQUEST
                    Exit While
                Catch ex As Exception
                    Dim innerMessage As String
                    If ex IsNot Nothing AndAlso ex.InnerException IsNot Nothing Then
                        innerMessage = ex.InnerException.Message
                        ' The balance message is matched at the start of the inner exception's
                        ' text. On the tenth attempt the failure event is raised before the loop
                        ' ends.
                        If innerMessage.StartsWith(INSUFFICIENT_FAILTIPS2) Then
                            gBSearchConfig.Set_accountKey(mCurSelectedAccountKey, True)
                            If keySelectFailureThreshold = keySelectFailureMaxCount Then RaiseEvent mELoadFailureTips()
                            Continue While
                        End If
                    End If
                    ' Any other error, including one with no inner exception, ends the session.
                    RaiseEvent mELoadFailureTips()
                    Exit While
                End Try
            End While
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Loads the configuration first so that the save path read next comes from it.
    ''' mCurActualUrlCount starts at a full batch.
    ''' </summary>
    Private Sub InitMembers()
        gBSearchConfig.LoadConfig()
        mDownloadSavePath = gBSearchConfig.Get_imageSavePath()
        mQueryKeywords = ""
        mCurSelectedAccountKey = -1
        mEverdownloads = 0

        mCurRequestCount = KMAXREQUEST

        mESearchmoreFlag = False
        mKeepWaitMore = False
        ReDim mImgSearchUrls(KMAXREQUEST - 1)
        mCurActualUrlCount = KMAXREQUEST
    End Sub

    ''' <summary>
    ''' Returns the key at a random configured index and leaves that index in
    ''' mCurSelectedAccountKey, so MakeRequest can flag it. A True result from Get_accountKey is
    ''' treated as an unusable key. With one key there is no draw: index 0 is used, or an empty
    ''' string is returned.
    ''' </summary>
    Private Function GetAccountKeyByRandom() As String
        Dim keyCount As Short = gBSearchConfig.Get_accountKeyCount()
        Dim keySelectFailureThreshold As Byte
        Dim keySelectFailureMaxCount As Byte
        Dim keySelectedAccountKey As String

        If keyCount <= 0 Then
            Return ""
        End If

        keySelectedAccountKey = ""
        If keyCount = 1 Then
            mCurSelectedAccountKey = 0
            If gBSearchConfig.Get_accountKey(mCurSelectedAccountKey, keySelectedAccountKey) Then
                keySelectedAccountKey = ""
            End If
            Return keySelectedAccountKey
        End If

        keySelectFailureThreshold = 0
        ' The number of random tries is keyCount, at most 10. When no try hits a usable key the
        ' result stays empty and MakeRequest counts a failed attempt.
        keySelectFailureMaxCount = CByte(Math.Min(keyCount, 10))
        While (keySelectFailureThreshold < keySelectFailureMaxCount)
            keySelectFailureThreshold += 1
            ' Draws from 0 to keyCount-1 with replacement, so with 3 keys and 3 tries one index
            ' can come up more than once.
            mCurSelectedAccountKey = CShort(mRandom.Next(keyCount))
            Dim readAccountKey As String = ""
            If Not gBSearchConfig.Get_accountKey(mCurSelectedAccountKey, readAccountKey) Then
                keySelectedAccountKey = readAccountKey
                Exit While
            End If
        End While

        Return keySelectedAccountKey
    End Function

    Private Sub DownloadImageCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        ' A cancelled or failed transfer is reported as failed, so the UI side still counts it
        ' toward the batch.
        If (e.Cancelled = True) Or (e.Error IsNot Nothing) Then
            RaiseEvent mAImageDownloadFailed(TryCast(sender, BSWebClient).ImageSaveFullPath)
        Else
            RaiseEvent mAImageDownloadCompleted(TryCast(sender, BSWebClient).ImageSaveFullPath)
        End If
    End Sub
End Class

''' <summary>
''' Links a NorvavanBSearchImage to the preview window. It starts and stops searches, keeps
''' downloaded file paths in order, and pages them into mPhotos, which is the list box's items
''' source.
''' </summary>
Public Class NorvavanImageSearchUlity

    Friend mImagePreview As WinMain
    Friend mPrePageBtn As System.Windows.Controls.Button
    Friend mNextPageBtn As System.Windows.Controls.Button

    Private mIsDownloading As Boolean
    Private mIsShowingLoadingTips As Boolean
    Private mTotalDownloads As Short '目前已下载的图片总数
    ''' <summary>
    ''' File paths in display order. Page k, counted from 1, covers indexes (k-1)*imagesPerPage
    ''' through k*imagesPerPage-1.
    ''' </summary>
    Private mValidImageNameList As New ArrayList()
    ''' <summary>
    ''' Paths of failed downloads; they are deleted from disk and the list is cleared when a batch
    ''' finishes.
    ''' </summary>
    Private mInvalidImageNameList As New ArrayList()
    ''' <summary>
    ''' Files reported in the current batch, successes and failures alike; compared with
    ''' CurActualUrlCount to detect the end of the batch.
    ''' </summary>
    Private mDownloadsCurRequest As Short
    Private mCurPageIndex As Short
    ''' <summary>
    ''' Number of items the current page shows, from 0 up to imagesPerPage.
    ''' </summary>
    Private mCurPageShows As Short
    Private mKeywords As String
    Private mSearchThread As System.Threading.Thread
    Private mPhotos As New ImageItemInfos()
    ''' <summary>
    ''' Assigning this WithEvents field moves the Handles handlers below to the new object;
    ''' assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents mNorvavanBSearchImage As NorvavanBSearchImage

    Public Property IsDownloading() As Boolean
        Set(ByVal value As Boolean)
            mIsDownloading = value
        End Set
        Get
            Return mIsDownloading
        End Get
    End Property

    Public Property TotalDownloads() As Short
        Set(ByVal value As Short)
            mTotalDownloads = value
        End Set
        Get
            Return mTotalDownloads
        End Get
    End Property

    Public Property CurPageIndex() As Short
        Set(ByVal value As Short)
            mCurPageIndex = value
        End Set
        Get
            Return mCurPageIndex
        End Get
    End Property

    Public Property CurPageShows() As Short
        Set(ByVal value As Short)
            mCurPageShows = value
        End Set
        Get
            Return mCurPageShows
        End Get
    End Property

    Public Property Keywords() As String
        Set(ByVal value As String)
            mKeywords = value
        End Set
        Get
            Return mKeywords
        End Get
    End Property

    Public Sub New(ByVal preview As WinMain, ByVal preButton As System.Windows.Controls.Button, ByVal nextButton As System.Windows.Controls.Button)
        Me.ResetMembers()
        mImagePreview = preview
        mPrePageBtn = preButton
        mNextPageBtn = nextButton
        If mImagePreview IsNot Nothing Then
            mImagePreview.LBPicPageShotDetail.ItemsSource = mPhotos
        End If
    End Sub

    Public Sub New()

    End Sub

    Public Function StartSearch(ByVal keywords As String) As Boolean
        ' The comparison is ordinal and ignores case; a matching keyword starts nothing and
        ' returns False.
        If keywords.Equals(mKeywords, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        'SE2015R4-3754将StopSearch暂时放在此处调用，因为StartSearch函数在WinMain.vb中的调用是一个异步调用，
        'Mouse Down事件调用完 500ms左右 会调用StartSearch，所以在 mKeywords 赋值之前调用StopSearch，StopSearch中
        ' 会调用到ResetMembers将mKeywords赋值为"",因此 mKeywords 始终为"",在调用 StartSearch(PhotoWelcome.xaml.vb)
        ' 时使用一个全局变量记下上一次的输入，便于 StartSearch 当中判断关键字是否有更新。当解决异步调用后可以将
        ' StopSearch 这行代码还原到WinMain.vb中。
        StopSearch()
        ' Assigned after StopSearch, because StopSearch clears it through ResetMembers.
        mKeywords = keywords
        If mImagePreview IsNot Nothing Then
            mImagePreview.PageId.Text = CStr(1)
        End If
        Return StartSearch()
    End Function

    Public Function StopSearch() As Boolean
        mKeywords = ""
        If mNorvavanBSearchImage Is Nothing Then
            ResetMembers()
            Return True
        End If
        ' Clearing KeepWaitMore before setting the flag lets the waiting Search loop wake and exit
        ' without another request. The 500 ms sleep gives that thread time to do so before the
        ' lists are reset.
        StopOnLoadingTips()
        mNorvavanBSearchImage.KeepWaitMore = False
        mNorvavanBSearchImage.ESearchmoreFlag = True
        Threading.Thread.Sleep(500)
        NorvavanBSearchImage.CustomGC()
        ResetMembers()
        Return True
    End Function

    Private Sub ResetMembers()
        mIsDownloading = False
        mIsShowingLoadingTips = False
        mTotalDownloads = 0
        mCurPageIndex = 1
        mCurPageShows = 0
        mKeywords = ""
        mDownloadsCurRequest = 0
        mValidImageNameList.Clear()
        mInvalidImageNameList.Clear()
        mPhotos.Clear()
        mSearchThread = Nothing
    End Sub

    ''' <summary>
    ''' Shows the page after the current one from mValidImageNameList. If nothing lies past the
    ''' current page and a search can fetch more, it asks for another batch instead. Example with 20
    ''' per page: page 1 full and 35 files gives page 2 with indexB 20 and 15 remaining, so items 20
    ''' to 34 are shown. If page 1 shows only 12 of 30 files, it is redrawn from index 0 with
    ''' min(30, 20) = 20 items.
    ''' </summary>
    Public Sub ShowNextPage()
        Dim prePageCount As Integer
        Dim indexB As Integer
        Dim isPageShotsCompleted As Boolean
        Dim imagesPerPage As Byte
        Dim nextindex As Integer
        Dim restimages As Integer
        Dim isMoreToDownload As Boolean

        imagesPerPage = NorvavanBSearchImage.gBSearchConfig.Get_imagesPerPage()
        prePageCount = mCurPageIndex - 1
        If prePageCount < 0 Then
            prePageCount = 0
        End If

        ' A page counts as complete once it shows imagesPerPage items. Only then does the page
        ' index advance; otherwise the same page is refilled.
        isPageShotsCompleted = (imagesPerPage - mCurPageShows) <= 0
        indexB = prePageCount * imagesPerPage + mCurPageShows

        If isPageShotsCompleted = True Then
            mCurPageIndex += CShort(1)
        End If

        nextindex = mValidImageNameList.Count
        restimages = nextindex - indexB
        If isPageShotsCompleted = False Then
        End If

        ' True while a search runs and total downloads are below the configured maximum. An
        ' exhausted list then asks for another batch instead of disabling the next button; a
        ' keyword shown from its folder alone has no search to ask.
        isMoreToDownload = mNorvavanBSearchImage IsNot Nothing AndAlso (mTotalDownloads < NorvavanBSearchImage.gBSearchConfig.Get_maxDownloads())
        ' Moving from page 1 to page 2 is the point at which going back becomes possible.
        If mCurPageIndex = 2 Then
            EnablePrePageButton(True)
        End If

        If restimages <= 0 Then
            If isMoreToDownload Then
                ' A full page gives way to the next one, which the new batch fills as it arrives.
                If isPageShotsCompleted Then
                    mPhotos.Clear()
                    mCurPageShows = 0
                End If
                SearchMore()
            Else
                EnableNextPageButton(False)
            End If
        Else
            Dim showpagecount As Integer = restimages
            If isPageShotsCompleted = False Then
                showpagecount = showpagecount + mCurPageShows
                indexB = indexB - mCurPageShows
            End If

            ' A partial last page with nothing more to fetch disables the next button.
            If showpagecount > imagesPerPage Then
                showpagecount = imagesPerPage
            Else
                If isMoreToDownload = False Then
                    EnableNextPageButton(False)
                End If
            End If
            mPhotos.Clear()
            For i As Integer = indexB To indexB + showpagecount - 1
                mPhotos.Add(New ImageItemInfo(mValidImageNameList.Item(i)))
            Next
            mCurPageShows = CShort(showpagecount)
        End If
        mImagePreview.PageId.Text = CStr(CurPageIndex)
    End Sub

    ''' <summary>
    ''' Steps back one page and always redraws it in full. With 20 per page, going from page 3 to
    ''' page 2 shows indexes 20 to 39 and sets mCurPageShows to 20.
    ''' </summary>
    Public Sub ShowPrePage()
        Dim indexB As Integer
        If mCurPageIndex > 1 Then
            mCurPageIndex -= CShort(1)
            Dim preindex As Integer = mCurPageIndex - 1
            If preindex < 0 Then
                preindex = 0
            End If
            mPhotos.Clear()
            Dim imagesPerPage As Byte
            imagesPerPage = NorvavanBSearchImage.gBSearchConfig.Get_imagesPerPage()
            Dim preindexE As Short = mCurPageIndex * imagesPerPage
            Dim preindexB As Integer = preindex * imagesPerPage
            indexB = preindexE - 1
            For i As Integer = preindexB To indexB
                mPhotos.Add(New ImageItemInfo(mValidImageNameList.Item(i)))
            Next
            mCurPageShows = imagesPerPage

            EnableNextPageButton(True)
        End If
        ' Reaching page 1 disables the previous button.
        If mCurPageIndex <= 1 Then
            EnablePrePageButton(False)
        End If
        mImagePreview.PageId.Text = CStr(CurPageIndex)
    End Sub

    ''' <summary>
    ''' AddKeywords returning -1 aborts. A return of 1, an existing folder and more than 100 .jpg
    ''' files shows those files without searching. Otherwise a new search object is created, the
    ''' folder is made if missing, and the search thread is started. An exception shows a message
    ''' box, and the function then returns False by default.
    ''' </summary>
    Private Function StartSearch() As Boolean
        Try
            Dim tmpRet As String = ""
            Dim keywordCheckRet As Integer = NorvavanBSearchImage.gKeywordsCookies.AddKeywords(mKeywords, tmpRet)
            Dim errorTips As String = ""
            If keywordCheckRet = -1 Then
                Return False
            End If
            Dim saveImagePath As String = NorvavanBSearchImage.GetImageSavePath
            If mImagePreview IsNot Nothing Then
                mPhotos.Clear()
                mImagePreview.LBPicPageShotDetail.ItemsSource = mPhotos
            Else
                Return False
            End If

            If (keywordCheckRet = 1) AndAlso System.IO.Directory.Exists(saveImagePath) Then
                Dim imageList() As String = System.IO.Directory.GetFiles(saveImagePath, "*.jpg")
                mTotalDownloads = CType(imageList.Length, Short)
                If mTotalDownloads > 100 Then
                    For Each Str As String In imageList
                        mValidImageNameList.Add(Str)
                    Next
                    ' No search runs for these pictures, so paging past them asks for no more.
                    mNorvavanBSearchImage = Nothing
                    ShowNextPage()
                    Return True
                End If
                ' A folder with 100 or fewer stored files is ignored, and the search starts
                ' counting from zero.
                mTotalDownloads = 0
            End If

            mNorvavanBSearchImage = New NorvavanBSearchImage()
            If Not (System.IO.Directory.Exists(saveImagePath)) Then
                System.IO.Directory.CreateDirectory(saveImagePath)
            End If
            mNorvavanBSearchImage.QueryKeywords = mKeywords
            mSearchThread = New Threading.Thread(AddressOf StartNewSearchThread)
            mSearchThread.Start(Me)
            Return True
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, OemInfo.AppTitle)
        End Try
    End Function

    ''' <summary>
    ''' Runs on the search thread. KeepWaitMore is set before the flag so that Search enters its
    ''' loop, and setting the flag True creates the shared handle already signalled, so the first
    ''' batch starts at once. Search blocks this thread until the session stops.
    ''' </summary>
    Private Shared Function StartNewSearchThread(ByVal obj As Object) As Object
        Dim retTips As String = ""
        Dim searchUlity As NorvavanImageSearchUlity = CType(obj, NorvavanImageSearchUlity)

        If searchUlity Is Nothing Then
            Return False
        End If

        If searchUlity.mNorvavanBSearchImage Is Nothing Then
            Return False
        End If

        searchUlity.mIsDownloading = True
        searchUlity.mNorvavanBSearchImage.KeepWaitMore = True
        searchUlity.mNorvavanBSearchImage.ESearchmoreFlag = True
        searchUlity.mNorvavanBSearchImage.Search()
        Return True
    End Function

    ''' <summary>
    ''' Signals one more batch only when none is in progress. mIsDownloading is cleared when the
    ''' batch's last file is reported.
    ''' </summary>
    Private Function SearchMore() As Boolean
        If mIsDownloading = False Then
            mIsDownloading = True
            mNorvavanBSearchImage.KeepWaitMore = True
            mNorvavanBSearchImage.ESearchmoreFlag = True
            mDownloadsCurRequest = 0
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs on the UI thread for each saved file. It appends the file to the list and adds it to
    ''' the visible page while that page has room. At the batch's last file it hides the tip,
    ''' deletes failed files, allows the next batch and saves the configuration.
    ''' </summary>
    Private Function UpdatePreview(ByVal imgFullPath As String) As Boolean
        mTotalDownloads += CShort(1)
        mDownloadsCurRequest += CShort(1)
        mValidImageNameList.Add(imgFullPath)
        If mCurPageShows < NorvavanBSearchImage.gBSearchConfig.Get_imagesPerPage() Then
            mCurPageShows += CShort(1)
            mPhotos.Add(New ImageItemInfo(imgFullPath))
        End If

        Dim retTips As String = ""
        ' The batch ends when successes plus failures reach the request's URL count, for example
        ' 48 saved plus 2 failed out of 50.
        If mDownloadsCurRequest >= mNorvavanBSearchImage.CurActualUrlCount Then
            TipLoadingCompleted()
            DeleteInvalidImages()
            mIsDownloading = False
            NorvavanBSearchImage.gBSearchConfig.SaveConfig()
        End If
    End Function

    Private Sub EnablePrePageButton(ByVal enable As Boolean)
        If mPrePageBtn Is Nothing Then
            Return
        End If
        mPrePageBtn.IsEnabled = enable
    End Sub

    Private Sub EnableNextPageButton(ByVal enable As Boolean)
        If mNextPageBtn Is Nothing Then
            Return
        End If
        mNextPageBtn.IsEnabled = enable
    End Sub

    ''' <summary>
    ''' The next button stays disabled while a batch loads; TipLoadingCompleted enables it again.
    ''' </summary>
    Private Function TipOnLoading() As Boolean
        StartOnLoadingTips()
        Me.EnableNextPageButton(False)
        Return True
    End Function

    Private Function TipLoadingCompleted() As Boolean
        If mIsShowingLoadingTips = True Then
            mIsShowingLoadingTips = False
            mImagePreview.LoadingTips.StopAnimate()
            mImagePreview.LoadingTips.Visibility = System.Windows.Visibility.Hidden
        End If

        NorvavanBSearchImage.CustomGC()
        Me.EnableNextPageButton(True)
        Return True
    End Function

    ''' <summary>
    ''' A failed request stops the whole search, which clears the keyword, the lists and the shown
    ''' photos.
    ''' </summary>
    Private Function TipLoadFailure() As Boolean
        StopOnLoadingTips()
        StopSearch()
        Return True
    End Function

    Private Sub StartOnLoadingTips()
        mIsShowingLoadingTips = True
        Dim loadingTipsGifPath As String = String.Format("{0}\Icon\{1}", System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location()), "loading.gif")
        ' Without the gif no tip is shown, though mIsShowingLoadingTips is already True.
        If System.IO.File.Exists(loadingTipsGifPath) = False Then
        Else
            mImagePreview.LoadingTips.ChangeGifSource(loadingTipsGifPath)
            mImagePreview.LoadingTips.StartAnimate()
            mImagePreview.LoadingTips.Visibility = System.Windows.Visibility.Visible
        End If
    End Sub

    Private Sub StopOnLoadingTips()
        If mIsShowingLoadingTips = True Then
            mIsShowingLoadingTips = False
            mImagePreview.LoadingTips.StopAnimate()
            mImagePreview.LoadingTips.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Counts a failed file toward the batch as UpdatePreview does, but records its path for
    ''' deletion instead of listing it. This path does not save the configuration.
    ''' </summary>
    Private Function DeleteImageDownloadFailed(ByVal imgFullPath As String) As Boolean
        mInvalidImageNameList.Add(imgFullPath)
        mDownloadsCurRequest += CShort(1)
        Dim retTips As String = ""
        If mDownloadsCurRequest >= mNorvavanBSearchImage.CurActualUrlCount Then
            TipLoadingCompleted()
            DeleteInvalidImages()
            mIsDownloading = False
            mIsDownloading = False
        End If
        Return True
    End Function

    Private Sub DeleteInvalidImages()
        Dim imgFullPath As Object
        For Each imgFullPath In mInvalidImageNameList
            If System.IO.File.Exists(CStr(imgFullPath)) Then
                System.IO.File.Delete(CStr(imgFullPath))
            End If
        Next
        mInvalidImageNameList.Clear()
    End Sub

    ''' <summary>
    ''' These four handlers receive events from the search and download threads. They queue the real
    ''' work on the WPF dispatcher, so the lists and controls are changed only on the UI thread.
    ''' </summary>
    Private Sub ImageOnLoading() Handles mNorvavanBSearchImage.mEOnLoadingTips
        System.Windows.Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Threading.DispatcherOperationCallback(AddressOf TipOnLoading), Nothing)
    End Sub

    Private Sub CancleImageOnLoadingTips() Handles mNorvavanBSearchImage.mELoadFailureTips
        System.Windows.Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Threading.DispatcherOperationCallback(AddressOf TipLoadFailure), Nothing)
    End Sub

    Private Sub OneImgDownloadCompleted(ByVal imgSaveFullPath As String) Handles mNorvavanBSearchImage.mAImageDownloadCompleted
        System.Windows.Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Threading.DispatcherOperationCallback(AddressOf UpdatePreview), imgSaveFullPath)
    End Sub

    Private Sub OneImgDownloadFailed(ByVal imgSaveFullPath As String) Handles mNorvavanBSearchImage.mAImageDownloadFailed
        System.Windows.Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Threading.DispatcherOperationCallback(AddressOf DeleteImageDownloadFailed), imgSaveFullPath)
    End Sub
End Class
