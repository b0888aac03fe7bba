' Keeps image file paths in an observable collection, so bound lists update when entries are added
' or removed.
Imports System.Collections.ObjectModel

Public Class ImageItemInfos
    Inherits ObservableCollection(Of ImageItemInfo)

End Class

Public Structure ImageItemInfo
    Public Property FullPath As String
    Public Sub New(ByVal fullPathValue As Object)
        Me.FullPath = fullPathValue
    End Sub
End Structure
