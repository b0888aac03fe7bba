Imports System.Xml.Linq

''' <summary>
''' 全局枚举、全局变量与设置。设置保存在程序目录下的 Settings.xml 中（A、C、S 三组），下次启动时读回。
''' </summary>
Public Module ModMain

    ' PageNormal.CuBgMode 用 += 1 轮换背景：BgTransp_semi → BgWhite → BgBlack，顺序不可改
    Public Enum BgMode
        ''' <summary>
        ''' BgTransp_semi is 0, the value a BgMode field holds before it is assigned.
        ''' </summary>
        BgTransp_semi
        BgWhite
        BgBlack
        BgTransp
        BgImage
        bgImageS
        bgVideo
        Picture
        PictureNoChangeAble
        BgMode_888 = 888
    End Enum

    ' 名称会被 ToString 写出，不可改名
    Public Enum opMode
        ''' <summary>
        ''' NonMode is 0, so an opMode field that is never assigned reads as NonMode.
        ''' </summary>
        NonMode
        Arrow
        Selection
        Pen
        Pencil
        PenHL
        Bezier
        Ellipse
        Line
        Rect
        ErasePoint
        EraseStroke
        EraseObject
        Fill
        Rotate
        Rotation
        Move
        Zoom
        Text
        Magnifier
        Spotlight
        BlackPointer
        multipen
        zineng
        ShpLine
        ShpRectangle
        ShpEllipse
        ShpCircle
        ShpCircle2
        ShpCircle3
        ShpRegPolygon
        ShpCoordinate
        ShpParallelogram
        ShpSquare
        ShpTriangle
    End Enum

    Public Enum WindowShowMode
        WS_Full
        WS_Left
        WS_Right
    End Enum

    Public Enum PsCursor
        Cross
        Curve
        Ellipse
        ErasePoint
        EraseStroke
        Fill
        Hand
        Line
        MoveObj
        Pen
        PenHL
        Pencil
        Rect
        ScxZoom
        Selection
    End Enum

    ''' <summary>
    ''' getOsName returns each member except Win2008, since version 6.0 always maps to Vista.
    ''' </summary>
    Public Enum WinOS
        WinXp
        Win2003
        Vista
        Win2008
        Win7
        Win8
    End Enum

    ''' <summary>
    ''' BaseDirectory normally ends with a separator. Trimming it lets callers append "\cache\" or
    ''' use Path.Combine without doubling it, e.g. C:\App\ becomes C:\App.
    ''' </summary>
    Public APPPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)  '程序目录
    Public BgPath As String = ""     '背景图片文件
    ' 机器码：由本机名、处理器数与系统版本算出，同一台机器不变
    Public Cup As String = BitConverter.ToString(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(Environment.MachineName & "|" & Environment.ProcessorCount & "|" & Environment.OSVersion.VersionString))).Replace("-", "").Substring(0, 20)
    Public RegNo As String = ""      '注册号
    ''' <summary>
    ''' This is read once, when the module is first used. Only the exact text "True", which is what
    ''' SaveSetting writes for a Boolean, turns it on.
    ''' </summary>
    Public OpenKeyB As Boolean = GetSetting("S", "OpenKeyB", "False") = "True"
    Public RepairS As Boolean = GetSetting("S", "Repair", "False") = "True"
    Public bolDispPageNum As Boolean = True
    Public bolEdited As Boolean = False
    ''' <summary>
    ''' Val takes the leading number of the stored text, so "1" gives 1 and text without digits
    ''' gives 0.
    ''' </summary>
    Public isMiniToolBar As Integer = Val(GetSettingsA("isMiniToolBar", "0"))
    Public sBackMode As String = "11010"
    Public m_analyzer As System.Windows.Ink.InkAnalyzer

    ''' <summary>
    ''' Straight-line distance, e.g. (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function Dist2Point(ByVal p1 As Point, ByVal p2 As Point) As Double
        Return Math.Sqrt((p1.X - p2.X) ^ 2 + (p1.Y - p2.Y) ^ 2)
    End Function

    ''' <summary>
    ''' Major and minor are folded into one number, e.g. 6.1 gives 61 and Win7. Any value not
    ''' matched, such as 62 or 100, gives Win8.
    ''' </summary>
    Public Function getOsName() As WinOS
        Dim v As Version = Environment.OSVersion.Version
        Select Case v.Major * 10 + v.Minor
            Case Is <= 51
                Return WinOS.WinXp
            Case 52
                Return WinOS.Win2003
            Case 60
                Return WinOS.Vista
            Case 61
                Return WinOS.Win7
            Case Else
                Return WinOS.Win8
        End Select
    End Function

    ''' <summary>
    ''' Cross, Ellipse, ErasePoint, EraseStroke, Line and Rect have no case of their own and get the
    ''' cross cursor.
    ''' </summary>
    Public Function GetPsCursor(ByVal c As PsCursor) As Cursor
        Select Case c
            Case PsCursor.Pen, PsCursor.Pencil, PsCursor.PenHL, PsCursor.Curve
                Return Cursors.Pen
            Case PsCursor.Hand, PsCursor.Fill
                Return Cursors.Hand
            Case PsCursor.MoveObj
                Return Cursors.SizeAll
            Case PsCursor.ScxZoom
                Return Cursors.ScrollAll
            Case PsCursor.Selection
                Return Cursors.Arrow
            Case Else
                Return Cursors.Cross
        End Select
    End Function

#Region "Settings"
    Private Function SettingsFile() As String
        Return IO.Path.Combine(APPPath, "Settings.xml")
    End Function

    ''' <summary>
    ''' Every call loads and parses the whole file. With no file, or no set element whose s and k
    ''' match, def comes back. A matching element without a v attribute returns Nothing, not def.
    ''' </summary>
    Private Function GetSetting(ByVal sec As String, ByVal key As String, ByVal def As String) As String
        If Not IO.File.Exists(SettingsFile) Then Return def
        Dim el As XElement = XDocument.Load(SettingsFile).Root.Elements("set").FirstOrDefault(Function(x) x.@s = sec AndAlso x.@k = key)
        If el Is Nothing Then Return def
        Return el.@v
    End Function

    ''' <summary>
    ''' Loads the file or starts an empty settings root, then updates the first element that matches
    ''' section and key or appends a new one. The whole file is written back on every call.
    ''' </summary>
    Private Sub SaveSetting(ByVal sec As String, ByVal key As String, ByVal value As Object)
        Dim doc As XDocument = If(IO.File.Exists(SettingsFile), XDocument.Load(SettingsFile), New XDocument(<settings/>))
        Dim el As XElement = doc.Root.Elements("set").FirstOrDefault(Function(x) x.@s = sec AndAlso x.@k = key)
        If el Is Nothing Then
            el = <set s=<%= sec %> k=<%= key %>/>
            doc.Root.Add(el)
        End If
        ' Invariant culture writes numbers and Booleans the same way on every locale, e.g. True
        ' becomes "True", which is the text the comparisons above expect.
        el.@v = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        doc.Save(SettingsFile)
    End Sub

    Public Function GetSettingsA(ByVal key As String, ByVal def As String) As String
        Return GetSetting("A", key, def)
    End Function

    Public Function GetSettingsC(ByVal key As String, ByVal def As String) As String
        Return GetSetting("C", key, def)
    End Function

    Public Sub SaveSettingsA(ByVal key As String, ByVal value As Object)
        SaveSetting("A", key, value)
    End Sub

    Public Sub SaveSettingsC(ByVal key As String, ByVal value As Object)
        SaveSetting("C", key, value)
    End Sub

    ' 设置窗口的各项；语言与菜单所存的 "language" 为同一项
    Public Function GetSystemSet() As Hashtable
        ' The Hashtable keys differ from the stored keys; for example, Language here is language
        ' in group C. All values come back as strings.
        Dim dir As New Hashtable
        dir("Language") = GetSettingsC("language", "english")
        dir("PenT") = GetSetting("S", "PenT", "1")
        dir("PenC") = GetSetting("S", "PenC", "#FFFF0000")
        dir("PenW") = GetSetting("S", "PenW", "1")
        dir("StartP") = GetSetting("S", "StartP", "1")
        dir("FilePath") = GetSetting("S", "FilePath", "")
        Return dir
    End Function

    ''' <summary>
    ''' Each value is a separate load and save, so one call rewrites the file eight times. RepairS
    ''' and OpenKeyB are not updated here; the saved values are read only when the module starts.
    ''' </summary>
    Public Sub SaveSystemSet(ByVal lang As String, ByVal repair As Boolean, ByVal openKey As Boolean, ByVal penW As Integer, ByVal penC As String, ByVal penT As Integer, ByVal startP As Integer, ByVal filePath As String)
        SaveSettingsC("language", lang)
        SaveSetting("S", "Repair", repair)
        SaveSetting("S", "OpenKeyB", openKey)
        SaveSetting("S", "PenW", penW)
        SaveSetting("S", "PenC", penC)
        SaveSetting("S", "PenT", penT)
        SaveSetting("S", "StartP", startP)
        SaveSetting("S", "FilePath", filePath)
    End Sub
#End Region

End Module
