Imports System.IO
Imports Paintshow
Imports Xunit

' One class: the tests share the program's settings file and ModLang.strLang, so they run one by one.
Public Class ModulesTests

    ''' <summary>
    ''' Settings.xml sits in the program folder, so these tests delete and rewrite the settings file
    ''' there.
    ''' </summary>
    Private ReadOnly sFile As String = Path.Combine(ModMain.APPPath, "Settings.xml")

    <Fact>
    Public Sub MissingSettingsFileGivesTheCallersDefaults()
        File.Delete(sFile)
        ' With no file, each getter returns the default the caller passes.
        Assert.Equal("", ModMain.GetSettingsA("BackMode", ""))
        Assert.Equal("0.5", ModMain.GetSettingsC("PlaybackSpeed", "0.5"))
        ' GetSystemSet supplies its own values for a missing file: Language english, PenT 1, PenC
        ' #FFFF0000 and an empty FilePath.
        Dim dir As Hashtable = ModMain.GetSystemSet()
        Assert.Equal("english", dir("Language"))
        Assert.Equal("1", dir("PenT"))
        Assert.Equal("#FFFF0000", dir("PenC"))
        Assert.Equal("", dir("FilePath"))
    End Sub

    <Fact>
    Public Sub SavedSettingsAreReadBackFromTheFile()
        File.Delete(sFile)
        ModMain.SaveSettingsA("bolDispPageNum", False)
        ModMain.SaveSettingsC("PlaybackSpeed", 0.75)
        ModMain.SaveSettingsA("BackMode", "10100")
        ' Only the later value is read back, so saving a key again replaces it.
        ModMain.SaveSettingsA("BackMode", "01100")
        ' As the checks below read them back, these arguments give Language polish, PenW 3, PenC
        ' #FF0000FF, PenT 2 and FilePath pics.
        ModMain.SaveSystemSet("polish", True, False, 3, "#FF0000FF", 2, 1, "pics")
        Assert.True(File.Exists(sFile))

        Assert.Equal("False", ModMain.GetSettingsA("bolDispPageNum", "True"))
        Assert.Equal("0.75", ModMain.GetSettingsC("PlaybackSpeed", "0.5"))
        Assert.Equal("01100", ModMain.GetSettingsA("BackMode", ""))
        Assert.Equal("", ModMain.GetSettingsC("BackMode", ""))    'sections A and C are apart
        ' SaveSystemSet also stores the language where GetSettingsC finds it under language.
        Assert.Equal("polish", ModMain.GetSettingsC("language", "english"))
        Dim dir As Hashtable = ModMain.GetSystemSet()
        Assert.Equal("polish", dir("Language"))
        Assert.Equal("3", dir("PenW"))
        Assert.Equal("#FF0000FF", dir("PenC"))
        Assert.Equal("pics", dir("FilePath"))
        ' SysRES reads the same saved set: PenT is the 2 passed to SaveSystemSet.
        Assert.Equal("2", ModLang.SysRES("PenT"))
        File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub ResFollowsTheChosenLanguage()
        ' strLang is shared, so each language test sets it back to english at its end.
        ModLang.strLang = "english"
        Assert.Equal("Exit", ModLang.RES("Exit"))
        Assert.Equal("Saving the document, please wait...", ModLang.SaveDocMessage)
        ModLang.strLang = "spanish"
        Assert.Equal("Salir", ModLang.RES("Exit"))
        ModLang.strLang = "Korean"
        Assert.Equal("종료", ModLang.RES("Exit"))
        ModLang.strLang = "english"
    End Sub

    <Fact>
    Public Sub ResGivesTheKeyWhenTheLanguageLacksIt()
        ' A key the chosen language's texts lack comes back as the key itself.
        ModLang.strLang = "russian"
        Assert.Equal("NoSuchKey", ModLang.RES("NoSuchKey"))
        ModLang.strLang = "french"         'no file for it: the English texts
        Assert.Equal("Exit", ModLang.RES("Exit"))
        ModLang.strLang = "english"
    End Sub

End Class
