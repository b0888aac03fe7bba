Imports System.Drawing
Imports System.IO
Imports Paintshow
Imports Xunit

' The web image search as WinMain.RunUrl drives it (NorvavanImageSearchUlity.StartSearch and
' StartNewSearchThread, without the WPF list), against the search stand-in on a free loopback port.
Public Class ImageSearchTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder, server and
    ''' port. The folder holds the image library, the settings copy, the keyword cookies and the
    ''' downloads, and Dispose deletes it with everything in it.
    ''' </summary>
    Private mDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private mServer As New SearchService.SearchServer
    ''' <summary>
    ''' Remaining calls per account key, shared with the server. A test sets a key's count before
    ''' searching and reads it afterwards: 100 becomes 99 after one search.
    ''' </summary>
    Private mBalance As New Dictionary(Of String, Integer)
    Private mPort As Integer

    ''' <summary>
    ''' What one search reported. Known is AddKeywords' result for the keyword, Loading counts
    ''' loading tips, FailTip marks the failure tip, and Done holds the paths of finished downloads.
    ''' </summary>
    Private Class Run
        Public Known As Integer
        Public Loading As Integer
        Public FailTip As Boolean
        Public Done As New List(Of String)
    End Class

    Public Sub New()
        Dim library As String = Path.Combine(mDir, "library")
        Directory.CreateDirectory(library)
        ' Two names contain apple and one contains sky. The sizes are what the thumbnail and
        ' medium checks below measure.
        For Each img In {New With {.Name = "green apple.jpg", .W = 100, .H = 80},
                         New With {.Name = "red apple.png", .W = 300, .H = 200},
                         New With {.Name = "blue sky.png", .W = 800, .H = 600}}
            Using bmp As New Bitmap(img.W, img.H)
                bmp.Save(Path.Combine(library, img.Name), If(img.Name.EndsWith(".png"), Imaging.ImageFormat.Png, Imaging.ImageFormat.Jpeg))
            End Using
        Next
        ' Port 0 lets the system pick a free loopback port. The listener is stopped at once so the
        ' server can then bind that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        mPort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        mServer.Start(mPort, library, mBalance)
        ' The keyword cookies file goes into the test folder, which Dispose removes.
        NorvavanBSearchImage.gKeywordsCookies.CookiesSavePath = Path.Combine(mDir, "KeywordsCookies.xml")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mServer.Stop()
        Directory.Delete(mDir, True)
    End Sub

    ' The shipped settings (copied beside the tests), pointed at the stand-in and the temp folder.
    Private Sub Configure(ByVal sizeType As Integer, ByVal ParamArray keys() As String)
        ' Only rootUrl, imageSavePath, imageSizeType and the account keys are replaced, so every
        ' other setting stays as shipped.
        Dim doc As XDocument = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BingSearchConfig.xml"))
        doc.Root.<rootUrl>.Value = String.Format("http://127.0.0.1:{0}/Bing/Search/", mPort)
        doc.Root.<imageSavePath>.Value = Path.Combine(mDir, "images")
        doc.Root.<imageSizeType>.Value = CStr(sizeType)
        doc.Root.<accountKey>.Remove()
        ' The given keys are added in order, each marked not exhausted, so key index 0 is the
        ' first name passed.
        doc.Root.Add(From k In keys Select <accountKey exhausted="false"><%= k %></accountKey>)
        Dim cfg As String = Path.Combine(mDir, "BingSearchConfig.xml")
        doc.Save(cfg)
        ' gBSearchConfig is shared static state, so each test calls Configure before searching to
        ' point it at that test's own file.
        NorvavanBSearchImage.gBSearchConfig.ConfigFile = cfg
        NorvavanBSearchImage.gBSearchConfig.LoadConfig()
    End Sub

    ' One batch: waits for every download of it to report, or for the failure tip.
    Private Function Search(ByVal keyword As String) As Run
        Dim r As New Run
        Dim dir As String = Nothing
        ' Known is 0 for a keyword not seen before and 1 for one already stored.
        r.Known = NorvavanBSearchImage.gKeywordsCookies.AddKeywords(keyword, dir)
        Directory.CreateDirectory(NorvavanBSearchImage.GetImageSavePath())
        Dim s As New NorvavanBSearchImage()
        Dim ended As New Threading.ManualResetEvent(False)
        ' Each completed or failed download counts once. The batch ends when the count reaches
        ' CurActualUrlCount, which is read at every report.
        Dim reported As Integer = 0
        Dim report = Sub()
                         reported += 1
                         If reported >= s.CurActualUrlCount Then ended.Set()
                     End Sub
        AddHandler s.mEOnLoadingTips, Sub() r.Loading += 1
        ' The failure tip ends the wait at once, however many downloads have reported.
        AddHandler s.mELoadFailureTips, Sub()
                                            r.FailTip = True
                                            ended.Set()
                                        End Sub
        AddHandler s.mAImageDownloadCompleted, Sub(p)
                                                   ' Download events can arrive on several threads.
                                                   ' Locking r keeps Done and the reported count from
                                                   ' being updated by two at once.
                                                   SyncLock r
                                                       r.Done.Add(p)
                                                       report()
                                                   End SyncLock
                                               End Sub
        AddHandler s.mAImageDownloadFailed, Sub(p)
                                                SyncLock r
                                                    report()
                                                End SyncLock
                                            End Sub
        s.QueryKeywords = keyword
        s.KeepWaitMore = True
        s.ESearchmoreFlag = True
        ' Search runs on its own thread while the test waits on the end events.
        Dim worker As New Threading.Thread(Sub() s.Search())
        worker.Start()
        Try
            ' The wait is bounded at twenty seconds, so a search that raises no end event fails
            ' the test instead of hanging it.
            Assert.True(ended.WaitOne(20000), "the search raised no end event")
        Finally
            ' As StopSearch: the worker leaves its loop (the wait handle is shared by all workers).
            s.KeepWaitMore = False
            s.ESearchmoreFlag = True
            ' The join comes after the flags are set, so the worker has left Search before the
            ' settings are saved and the next search or Dispose runs.
            worker.Join()
        End Try
        ' Writes back into the test's settings file the key flags the search may have changed.
        NorvavanBSearchImage.gBSearchConfig.SaveConfig()
        Return r
    End Function

    Private Function PixelSize(ByVal file As String) As Size
        ' Image.FromFile keeps the file open until the image is disposed. Using releases it so
        ' Dispose can delete the folder.
        Using img As Image = Image.FromFile(file)
            Return img.Size
        End Using
    End Function

    <Fact>
    Public Sub KeywordSearchDownloadsTheMatchingThumbnailsIntoTheKeywordFolder()
        ' One search uses one call of the key, so 99 of the 100 remain.
        mBalance("k1") = 100
        Configure(0, "k1")
        Dim r As Run = Search("Apple")
        Assert.Equal(0, r.Known)
        Assert.Equal(1, r.Loading)
        Assert.False(r.FailTip)
        Dim folder As String = Path.Combine(mDir, "images", "apple")
        ' Separators are normalised before taking the name. Files are numbered in download order
        ' and saved as .jpg, whether the source was jpg or png.
        Assert.Equal({"1.jpg", "2.jpg"}, r.Done.Select(Function(p) Path.GetFileName(p.Replace("\", "/"))).ToArray())
        Assert.Equal(New Size(100, 80), PixelSize(Path.Combine(folder, "1.jpg")))
        ' Size type 0 gives thumbnails. The 100 by 80 image comes back unchanged, and the 300 by
        ' 200 one at 160 by 107 (200 × 160/300 ≈ 106.7, rounded).
        Assert.Equal(New Size(160, 107), PixelSize(Path.Combine(folder, "2.jpg")))
        Assert.Equal(99, mBalance("k1"))

        Dim again As String = Nothing
        ' The folder name is the lower-cased keyword. A second AddKeywords of it returns 1 and
        ' hands back the same name.
        Assert.Equal(1, NorvavanBSearchImage.gKeywordsCookies.AddKeywords("apple", again))
        Assert.Equal("apple", again)
    End Sub

    <Fact>
    Public Sub MediumSizeDownloadsOnlyMediumOriginalsAsynchronously()
        mBalance("k1") = 100
        ' With size type 2, only the 300 by 200 apple image is downloaded, and it is saved at its
        ' full size.
        Configure(2, "k1")
        Dim r As Run = Search("apple")
        Assert.Single(r.Done)
        Assert.Equal(New Size(300, 200), PixelSize(Path.Combine(mDir, "images", "apple", "1.jpg")))
    End Sub

    <Fact>
    Public Sub ExhaustedKeyIsFlaggedAndTheNextKeyUsed()
        mBalance("spent") = 0
        mBalance("k1") = 100
        Configure(0, "spent", "k1")
        Dim key As String = Nothing
        ' The key is picked at random: search until the spent one has been tried.
        For i As Integer = 1 To 30
            Assert.Equal(1, Search("sky").Done.Count)
            ' Get_accountKey returns the key's exhausted flag and passes its name out. At the end,
            ' key 0 must be flagged and key 1 not, and the last call gives back k1.
            If NorvavanBSearchImage.gBSearchConfig.Get_accountKey(0, key) Then Exit For
        Next
        Assert.True(NorvavanBSearchImage.gBSearchConfig.Get_accountKey(0, key))
        Assert.False(NorvavanBSearchImage.gBSearchConfig.Get_accountKey(1, key))
        Assert.Equal("k1", key)
    End Sub

    <Fact>
    Public Sub KeywordWithNoMatchOrNoUsableKeyRaisesTheFailureTip()
        mBalance("k1") = 100
        Configure(0, "k1")
        ' No library image matches zebra, so the batch ends with the failure tip and no download.
        Dim r As Run = Search("zebra")
        Assert.True(r.FailTip)
        Assert.Empty(r.Done)

        ' Once the only key is spent, every try is used up without a key to search with.
        mBalance("spent") = 0
        ' The only key has a balance of 0, so the search ends in the failure tip without
        ' downloading.
        Configure(0, "spent")
        r = Search("apple")
        Assert.True(r.FailTip)
        Assert.Empty(r.Done)
    End Sub

    <Fact>
    Public Sub TheOneUsableKeyOfTenIsFound()
        Dim keys = Enumerable.Range(0, 10).Select(Function(i) "k" & i).ToArray()
        mBalance("k7") = 100
        Configure(0, keys)
        For i As Short = 0 To 9
            ' Nine of the ten keys are flagged exhausted before searching, leaving k7, the only
            ' key with calls.
            If i <> 7 Then NorvavanBSearchImage.gBSearchConfig.Set_accountKey(i, True)
        Next
        NorvavanBSearchImage.gBSearchConfig.SaveConfig()
        Assert.Equal(2, Search("apple").Done.Count)
    End Sub
End Class
