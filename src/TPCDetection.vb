''' <summary>
''' 检测 Tablet PC 输入服务（手写输入面板 TabTip 或 wisptis）是否在运行。
''' </summary>
Public Class TPCDetection
    Public Shared Function IsTPCOpened() As Boolean
        Return Process.GetProcessesByName("TabTip").Length > 0 OrElse Process.GetProcessesByName("wisptis").Length > 0
    End Function
End Class
