' Records search keywords in an XML file and gives each one a folder name for saving its images.
' Under the keywords root there is one element per keyword hash. Under that is one TSub element
' per cleaned folder name, and under that one TKey element whose id is the keyword and whose text
' is the folder. AddKeywords loads or creates this tree, reuses or appends an entry, saves it, and
' returns the folder by reference. ClearCookies rewrites the file with an empty root, and both use
' CookiesSavePath.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Xml

 
''' <summary>
''' 关键字 cookies
''' cookies 保存为本地 xml 格式的文件
'''<?xml version="1.0" encoding="utf-8"?>
'''<keywords>
'''  <Key0x31324356>
'''    <Keys0x98765412 id="world">
'''      <Key0x4234324 id="hello"></Key0x4234324>
'''    </Keys0x98765412>
'''  </Key0x31324356>
'''</keywords>
''' 
''' 
''' </summary>
Public Class KeywordsCookies
    ''' <summary>
    ''' Defaults to KeywordsCookies.xml in the folder of the running assembly.
    ''' </summary>
    Private mCookiesFullPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) + "\" + "KeywordsCookies" + ".xml" '保存路径
    Private mIsClearCookies As Boolean = False '每次都清空 所有 cookies
    Private mIsIgnoreCase As Boolean = True '忽略大小写
    Private mImageSaveDir As String
    Private Const KMAXCAP_AUTOCLEAR As Integer = &H20000
    Public Property CookiesSavePath() As String
        Get
            Return Me.mCookiesFullPath
        End Get
        Set(ByVal value As String)
            mCookiesFullPath = value
        End Set
    End Property


    Public Property ImageSaveDir() As String
        Get
            Return Me.mImageSaveDir
        End Get
        Set(ByVal value As String)
            mImageSaveDir = value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing when the file is absent; otherwise overwrites it with only an empty keywords
    ''' root, dropping every stored keyword. Errors while saving are caught and ignored.
    ''' </summary>
    Public Sub ClearCookies(ByVal forceClear As Boolean)
        If (Not (File.Exists(Me.mCookiesFullPath))) Then
            Return
        End If
        Try
            Dim doc As XmlDocument = New XmlDocument
            Dim rootElement As XmlElement = doc.CreateElement("keywords")
            doc.AppendChild(rootElement)
            doc.Save(Me.mCookiesFullPath)
        Catch excp2 As Exception
        End Try
    End Sub

    '增加关键字 返回 0 表示 增加成功 图片的保存路径由参数返回
    Public Function AddKeywords(ByVal keywords As String, ByRef savdir As String) As Integer
        ' Returns -1 for Nothing, empty input or a failure, 1 when the keyword is already stored,
        ' and 0 when it was added; in the last two cases savdir and ImageSaveDir get the folder.
        If (keywords Is Nothing) Then
            Return -1
        End If

        If (keywords.Equals("")) Then
            Return -1
        End If
        ' With case ignored, "Cat" and "cat" map to the same hash, folder and entry.
        If (Me.mIsIgnoreCase) Then
            keywords = keywords.ToLower
        End If

        Dim hashcode As Integer
        Dim hashcodeStr As String
        Dim saveSubDir As String
        hashcode = keywords.GetHashCode
        ' X8 writes the hash as eight hex digits, negatives in two's complement, so a hash of -1
        ' gives the element name TFFFFFFFF; the T prefix keeps it a valid XML name.
        hashcodeStr = String.Format("T{0:X8}", hashcode)
        ' Replaces characters not allowed in Windows folder names with a dash, e.g. "a/b:c"
        ' becomes "a-b-c".
        saveSubDir = Regex.Replace(keywords, "[\\/|:?*<>\""]", "-")
        Try
            Dim doc As XmlDocument = New XmlDocument
            If (Not (File.Exists(mCookiesFullPath))) Then
                Dim keywordsRoot As XmlElement = doc.CreateElement("keywords")
                doc.AppendChild(keywordsRoot)
            Else
                doc.Load(mCookiesFullPath)
            End If
            Dim keywordsNode As XmlNode = doc.SelectSingleNode("keywords") 'keywords根节点
            Dim hashShouldMatchNode As XmlNodeList = keywordsNode.ChildNodes
            Dim thashShouldMatch As XmlElement = Nothing
            Dim tsub As XmlElement = Nothing
            Dim lastkeyword As XmlElement = Nothing

            Dim subcount As Integer = 0
            Dim keywordcount As Integer = 0
            ' Stops at the first hash element with the right name, then the first sub element with
            ' the right folder id, then the keyword; subcount and keywordcount count the elements
            ' visited and number any new tag.
            For Each xn In hashShouldMatchNode ' search hash
                Dim xe As XmlElement = CType(xn, XmlElement)
                If (xe.Name = hashcodeStr) Then
                    Dim subNodes As XmlNodeList = xe.ChildNodes
                    thashShouldMatch = xe
                    For Each subNode In subNodes 'search subcontional
                        Dim xr As XmlElement = CType(subNode, XmlElement)
                        subcount += 1
                        If (xr.GetAttribute("id") = saveSubDir) Then
                            Dim childKeywordNodes As XmlNodeList = xr.ChildNodes
                            tsub = xr
                            For Each childk In childKeywordNodes
                                Dim chk As XmlElement = CType(childk, XmlElement)
                                keywordcount += 1
                                If (chk.GetAttribute("id") = keywords) Then
                                    lastkeyword = chk
                                    savdir = chk.InnerText
                                    Me.mImageSaveDir = savdir
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            If (lastkeyword IsNot Nothing) Then
                Return 1
            End If
            Dim tagkey As String
            tagkey = String.Format("TKey{0}", keywordcount + 1)
            ' The first keyword in a folder group uses the bare folder name; if the group already
            ' holds two keywords, the new one is TKey3 with folder "a-b3".
            If (keywordcount = 0) Then
                savdir = saveSubDir
            Else
                savdir = String.Format("{0}{1}", saveSubDir, keywordcount + 1)
            End If
            Me.mImageSaveDir = savdir

            lastkeyword = doc.CreateElement(tagkey)
            lastkeyword.SetAttribute("id", keywords)
            lastkeyword.InnerText = savdir
            ' With no matching sub element, a new TSub is numbered after the existing siblings,
            ' which gives TSub1 when the hash element is new; the hash element is only created if
            ' it was not found.
            If (tsub Is Nothing) Then
                tagkey = String.Format("TSub{0}", subcount + 1)
                tsub = doc.CreateElement(tagkey)
                tsub.SetAttribute("id", saveSubDir)
                tsub.AppendChild(lastkeyword)
                If (thashShouldMatch Is Nothing) Then
                    thashShouldMatch = doc.CreateElement(hashcodeStr)
                    keywordsNode.AppendChild(thashShouldMatch)
                End If
                thashShouldMatch.AppendChild(tsub)
            Else
                tsub.AppendChild(lastkeyword)
            End If
            doc.Save(mCookiesFullPath)
        Catch ex As Exception
            ' The keyword could not be stored: it is refused as an empty one is.
            MessageBox.Show(ex.Message)
            Return -1
        End Try
        Return 0
    End Function
End Class
