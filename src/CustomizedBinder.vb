Imports System.Runtime.Serialization

''' <summary>
''' Reads a document's records as this program's classes of the same name, whatever assembly and
''' namespace wrote them, so documents saved by an earlier build or under another program name
''' still open. Of the other types only those a document holds (ArrayList, Point, Bitmap) are
''' read; any other type stops the read, so a file cannot make the formatter build what it names.
''' </summary>
Public Class CustomizedBinder
    Inherits SerializationBinder

    Private Shared ReadOnly mDocumentTypes() As Type = {GetType(ArrayList), GetType(Point), GetType(System.Drawing.Bitmap)}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim sName As String = typeName.Substring(typeName.LastIndexOf(".") + 1)
        Dim t As Type = GetType(CustomizedBinder).Assembly.GetType(GetType(CustomizedBinder).Namespace & "." & sName)
        If t IsNot Nothing Then Return t
        For Each t In mDocumentTypes
            If t.FullName = typeName Then Return t
        Next
        Throw New SerializationException("A document holds no " & typeName)
    End Function
End Class
