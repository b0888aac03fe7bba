Imports System.IO
Imports Xunit

''' <summary>
''' Each test passes its own fresh temp folder, so the keyword file starts absent.
''' </summary>
Public Class KeywordsCookiesTests

    Private Function NewCookies(dir As String) As Paintshow.KeywordsCookies
        Dim kc As New Paintshow.KeywordsCookies
        kc.CookiesSavePath = Path.Combine(dir, "KeywordsCookies.xml")
        Return kc
    End Function

    <Fact>
    Public Sub StoredKeywordIsFoundAgainByANewInstance()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim first As String = Nothing
        ' A new keyword returns 0 and gives back its lower-cased form as the folder name.
        Assert.Equal(0, NewCookies(dir).AddKeywords("Blue Sky", first))
        Assert.Equal("blue sky", first)

        Dim again As String = Nothing
        ' A second instance on the same path finds the keyword, so AddKeywords wrote it to the
        ' file. The match ignores case, and ImageSaveDir is set to the stored name.
        Dim kc As Paintshow.KeywordsCookies = NewCookies(dir)
        Assert.Equal(1, kc.AddKeywords("BLUE sky", again))
        Assert.Equal(first, again)
        Assert.Equal(first, kc.ImageSaveDir)
    End Sub

    <Fact>
    Public Sub EmptyKeywordIsRefusedWithoutAFile()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim kc As Paintshow.KeywordsCookies = NewCookies(dir)
        Dim d As String = Nothing
        ' Empty and Nothing are both refused with -1, and no file is created.
        Assert.Equal(-1, kc.AddKeywords("", d))
        Assert.Equal(-1, kc.AddKeywords(Nothing, d))
        Assert.False(File.Exists(kc.CookiesSavePath))
    End Sub

End Class
