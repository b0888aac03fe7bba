Imports System.IO
Imports System.Reflection

''' <summary>
''' Image search settings: service root, account keys with their "exhausted" flags, paths, limits.
''' Kept in BingSearchConfig.xml beside the program (ConfigFile).
''' </summary>
Public Class BingSearchConfig
    Public ConfigFile As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), "BingSearchConfig.xml")
    Private mDoc As XDocument

    Public Sub LoadConfig()
        mDoc = XDocument.Load(ConfigFile)
    End Sub

    ' Keeps the flags set by Set_accountKey.
    Public Sub SaveConfig()
        mDoc.Save(ConfigFile)
    End Sub

    ' Also loads on first use: the keyword folder is asked for before the first search loads it.
    Private Function Root() As XElement
        If mDoc Is Nothing Then LoadConfig()
        Return mDoc.Root
    End Function

    Private Function Item(ByVal name As String) As String
        Return Root.Element(name).Value
    End Function

    ' A relative path is taken from the settings file's folder.
    Public Function Get_imageSavePath() As String
        Return Path.Combine(Path.GetDirectoryName(ConfigFile), Item("imageSavePath"))
    End Function

    Public Function Get_rootUrl() As String
        Return Item("rootUrl")
    End Function

    Public Function Get_maxDownloads() As Integer
        Return CInt(Item("maxDownloads"))
    End Function

    Public Function Get_imagesPerPage() As Byte
        Return CByte(Item("imagesPerPage"))
    End Function

    ' 0 thumbnail, 1 original (handled as thumbnail), 2 medium, 3 large
    Public Function Get_imageSizeType() As Byte
        Return CByte(Item("imageSizeType"))
    End Function

    ' 0 sync, 1 async
    Public Function Get_imageDownloadMode() As Byte
        Return CByte(Item("imageDownloadMode"))
    End Function

    ' seconds
    Public Function Get_imageDownloadTimeout() As Byte
        Return CByte(Item("imageDownloadTimeout"))
    End Function

    Public Function Get_accountKeyCount() As Short
        Return CShort(Root.<accountKey>.Count)
    End Function

    ' Returns True when the key is flagged exhausted (not to be used).
    Public Function Get_accountKey(ByVal idx As Short, ByRef key As String) As Boolean
        Dim e As XElement = Root.<accountKey>(idx)
        key = e.Value
        Return CBool(e.@exhausted)
    End Function

    Public Sub Set_accountKey(ByVal idx As Short, ByVal exhausted As Boolean)
        Root.<accountKey>(idx).@exhausted = exhausted.ToString.ToLower
    End Sub
End Class
