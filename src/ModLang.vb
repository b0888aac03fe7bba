Imports System.Xml.Linq

''' <summary>
''' 多语言：每种语言一个文件 Lang\&lt;strLang&gt;.xml（&lt;s k="键"&gt;文字&lt;/s&gt;）。
''' 键为 "[窗口类名:]元素名.属性"（如 miFile.Header、Link:Button2.Content）的项由 InitLang/SetWinLang 放到窗口上；
''' 带 "窗口类名:" 的只用于该窗口；元素名为窗口类名时指窗口本身。
''' 没有文件的语言用 english.xml；文件中没有的键，RES 返回键本身。
''' </summary>
Public Module ModLang

    ''' <summary>
    ''' Read once when the module starts; changing it later makes the next RES call reload the
    ''' texts.
    ''' </summary>
    Public strLang As String = GetSettingsC("language", "english")  '启动时读回所存的语言

    ''' <summary>
    ''' Which language mTexts currently holds; RES compares it with strLang to decide whether to
    ''' reload.
    ''' </summary>
    Private mLang As String
    Private mTexts As Dictionary(Of String, String)

    ''' <summary>
    ''' The name is lower-cased before the lookup, so "English" finds english.xml; a key that
    ''' appears twice keeps its last text.
    ''' </summary>
    Private Function LoadLang(ByVal lang As String) As Dictionary(Of String, String)
        Dim f As String = IO.Path.Combine(APPPath, "Lang", LCase(lang) & ".xml")
        If Not IO.File.Exists(f) Then f = IO.Path.Combine(APPPath, "Lang", "english.xml")
        Dim d As New Dictionary(Of String, String)
        For Each el As XElement In XDocument.Load(f).Root.Elements("s")
            d(el.@k) = el.Value
        Next
        Return d
    End Function

    ''' <summary>
    ''' Texts are reloaded only when strLang differs from the loaded language; a key with no text
    ''' comes back unchanged, e.g. RES("Deletool") gives "Deletool".
    ''' </summary>
    Public Function RES(ByVal key As String) As String
        If mLang <> strLang Then
            mTexts = LoadLang(strLang)
            mLang = strLang
        End If
        Dim s As String = Nothing
        If mTexts.TryGetValue(key, s) Then Return s
        Return key
    End Function

    ' 系统设置项（设置窗口所存），如 "PenT"
    Public Function SysRES(ByVal key As String) As String
        Return GetSystemSet().Item(key)
    End Function

    ''' <summary>
    ''' Reads the file afresh on every call, using lang rather than strLang. Example: the key
    ''' "Link:Button2.Content" on a window of class Link becomes "Button2.Content", so Button2's
    ''' Content is set; on any other window it is skipped.
    ''' </summary>
    Public Sub InitLang(ByVal win As Object, ByVal lang As String)
        Dim wName As String = win.GetType().Name
        For Each kv As KeyValuePair(Of String, String) In LoadLang(lang)
            Dim k As String = kv.Key
            Dim c As Integer = k.IndexOf(":"c)
            If c > 0 Then
                If k.Substring(0, c) <> wName Then Continue For
                k = k.Substring(c + 1)
            End If
            Dim i As Integer = k.IndexOf("."c)
            ' A key with no dot names no property and is passed over.
            If i < 0 Then Continue For
            Dim sName As String = k.Substring(0, i)
            Dim target As Object = If(sName = wName, win, win.FindName(sName))
            ' Names that FindName cannot find are ignored; the text is assigned through late
            ' binding as a string.
            If target IsNot Nothing Then CallByName(target, k.Substring(i + 1), CallType.Let, kv.Value)
        Next
    End Sub

    Public Sub SetWinLang(ByVal win As Object)
        InitLang(win, strLang)
    End Sub

#Region "Messages"
    ''' <summary>
    ''' Each message goes through RES, so it follows a language change.
    ''' </summary>
    Public ReadOnly Property Deletool As String
        Get
            Return RES("Deletool")
        End Get
    End Property

    Public ReadOnly Property PrintDocMessage As String
        Get
            Return RES("PrintDocMessage")
        End Get
    End Property

    Public ReadOnly Property SaveDocMessage As String
        Get
            Return RES("SaveDocMessage")
        End Get
    End Property

    Public ReadOnly Property OpenDocMessage As String
        Get
            Return RES("OpenDocMessage")
        End Get
    End Property

    Public ReadOnly Property UrlEmptyInfo As String
        Get
            Return RES("UrlEmptyInfo")
        End Get
    End Property

    Public ReadOnly Property WaterMark1 As String
        Get
            Return RES("WaterMark1")
        End Get
    End Property

    Public ReadOnly Property WaterMark2 As String
        Get
            Return RES("WaterMark2")
        End Get
    End Property
#End Region

End Module
