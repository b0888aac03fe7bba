Partial Public Class WinMain
    Inherits System.Windows.Window

End Class
