Imports System.Runtime.InteropServices

''' <summary>
''' 主窗口的消息钩子：最大化时窗口占满整个主屏幕。
''' </summary>
Public Class NativeMethods
    ''' <summary>
    ''' Windows sends this message to ask a window for its maximized size and position and its
    ''' tracking limits.
    ''' </summary>
    Private Const WM_GETMINMAXINFO As Integer = &H24

    <StructLayout(LayoutKind.Sequential)>
    Private Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure

    ''' <summary>
    ''' The five POINT fields follow the Win32 MINMAXINFO order, and Sequential layout keeps that
    ''' order for marshaling.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure MINMAXINFO
        Public ptReserved As POINTAPI
        Public ptMaxSize As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public ptMinTrackSize As POINTAPI
        Public ptMaxTrackSize As POINTAPI
    End Structure

    ''' <summary>
    ''' This has the shape of a WPF HwndSourceHook. It edits only WM_GETMINMAXINFO and returns zero
    ''' for every message.
    ''' </summary>
    Public Shared Function MaximizedSizeWindowProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean) As IntPtr
        If msg = WM_GETMINMAXINFO Then
            ' lParam points at a structure that Windows reads back, so it is copied out, changed,
            ' and written back below.
            Dim mmi As MINMAXINFO = Marshal.PtrToStructure(lParam, GetType(MINMAXINFO))
            mmi.ptMaxPosition.x = 0
            mmi.ptMaxPosition.y = 0
            mmi.ptMaxSize.x = API.GetSystemMetrics(0)   'SM_CXSCREEN
            mmi.ptMaxSize.y = API.GetSystemMetrics(1)   'SM_CYSCREEN
            Marshal.StructureToPtr(mmi, lParam, True)
            handled = True
        End If
        Return IntPtr.Zero
    End Function
End Class
