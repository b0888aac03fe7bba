''' <summary>
''' 版本信息：程序标题（主窗口标题，幻灯片控制按此标题找回主窗口）、文档扩展名、试用版标志。
''' </summary>
Public Class OemInfo
    Public Const AppTitle As String = "Evtato tBoard"
    ''' <summary>
    ''' Includes the leading dot, so a document is named like Lesson.pts.
    ''' </summary>
    Public Const DocExtName As String = ".pts"
    Public Const bol90 As Boolean = True     '试用版：未注册时退出前显示注册窗口
End Class
