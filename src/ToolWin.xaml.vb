''' <summary>
''' Namespace and name must match x:Class in ToolWin.xaml, which declares Viewbox1.
''' </summary>
Public Class ToolWin

End Class
