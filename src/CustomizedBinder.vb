Imports System.Runtime.Serialization

''' <summary>
''' Reads a document's records as this program's classes of the same name, whatever assembly and
''' namespace wrote them, so documents saved by an earlier build or under another program name
''' still open. Any other type (ArrayList, String, Point, Bitmap ...) is left to the formatter.
''' </summary>
Public Class CustomizedBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim sName As String = typeName.Substring(typeName.LastIndexOf(".") + 1)
        Return GetType(CustomizedBinder).Assembly.GetType(GetType(CustomizedBinder).Namespace & "." & sName)
    End Function
End Class
