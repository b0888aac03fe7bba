Imports UtilApi
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ServiceProcess
Imports System.Windows.Media.Animation
Imports System.Windows.Forms
Imports Transitionals
Imports System.Printing
Imports System.Runtime.Serialization.Formatters.Binary
Imports pptLib
Imports MILCore
Partial Public Class WinMain
    Inherits System.Windows.Window

End Class
