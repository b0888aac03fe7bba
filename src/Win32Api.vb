Imports System.Text

''' <summary>
''' 遍历顶层窗口所用的 user32 函数。
''' </summary>
Public Module Win32Api
    Public Declare Function GetTopWindow Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    ''' <summary>
    ''' GetTopWindow returns the top child in z-order. GetWindow with a relation command steps from
    ''' a window to a related one.
    ''' </summary>
    Public Declare Function GetWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal uCmd As Integer) As IntPtr
    ''' <summary>
    ''' Auto selects the ANSI or Unicode entry point. nMaxCount caps the characters copied into
    ''' lpString, and the return is the copied length.
    ''' </summary>
    Public Declare Auto Function GetWindowText Lib "user32" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
End Module
