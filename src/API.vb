Imports System.IO.MemoryMappedFiles

''' <summary>
''' user32 函数与共享内存写入。
''' </summary>
Public Class API
    ''' <summary>
    ''' Auto marshals the string arguments as Unicode or ANSI to suit the platform. The window
    ''' handles found come back as Integer, so they must be made IntPtr before they go to the calls
    ''' below that take one.
    ''' </summary>
    Public Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Public Declare Auto Function FindWindowEx Lib "user32" (ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As Integer
    Public Declare Auto Function PostMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer

    ''' <summary>
    ''' Made on the first SMR_Write and kept for the program's life; later calls reuse it whatever
    ''' sName and sVer they pass.
    ''' </summary>
    Private Shared mSmr As MemoryMappedFile

    ''' <summary>
    ''' 把文字（如当前工作模式名）写入名为 sName &amp; sVer 的共享内存，供其他程序读取；iOffset 为写入位置。
    ''' </summary>
    Public Shared Function SMR_Write(ByVal sName As String, ByVal sVer As String, ByVal sText As String, ByVal iLen As Integer, ByVal iOffset As Integer, ByVal iFlag As Integer) As Integer
        If mSmr Is Nothing Then mSmr = MemoryMappedFile.CreateOrOpen(sName & sVer, 1024)
        ' UTF-16 text plus a closing null: at most iLen characters, two bytes each. For example,
        ' "Pen" with iLen 10 gives 8 bytes, written from byte iOffset of the 1024-byte map.
        Dim b() As Byte = System.Text.Encoding.Unicode.GetBytes(Left(sText, iLen) & vbNullChar)
        Using v As MemoryMappedViewAccessor = mSmr.CreateViewAccessor()
            v.WriteArray(iOffset, b, 0, b.Length)
        End Using
        Return iLen
    End Function
End Class
