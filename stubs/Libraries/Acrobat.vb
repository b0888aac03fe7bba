' Stands in for the Acrobat interop types (Adobe Acrobat, a host program, reached through
' CreateObject "AcroExch.PDDoc" / "AcroExch.Rect"): the project's own plain stand-in, written
' from the program's callers. Acrobat is not here, so no PDF opens: Open gives False, which the
' program reports as a file it cannot read.
Imports System.Runtime.InteropServices

Namespace Acrobat

    <ProgId("AcroExch.PDDoc")>
    Public Class CAcroPDDoc

        Public Function Open(ByVal f As String) As Boolean
            Return False
        End Function

        Public Function GetNumPages() As Integer
            Return 0
        End Function

        Public Function AcquirePage(ByVal i As Integer) As CAcroPDPage
            Return Nothing
        End Function

        Public Function Close() As Boolean
            Return True
        End Function

    End Class

    Public Class CAcroPDPage

        Public Function GetSize() As CAcroPoint
            Return New CAcroPoint
        End Function

        ' Nothing is rendered, so nothing goes to the clipboard.
        Public Function CopyToClipboard(ByVal r As CAcroRect, ByVal x As Short, ByVal y As Short, ByVal zoom As Short) As Boolean
            Return False
        End Function

    End Class

    Public Class CAcroPoint
        Public x As Short
        Public y As Short
    End Class

    <ProgId("AcroExch.Rect")>
    Public Class CAcroRect
        Public Left As Short
        Public Top As Short
        Public Right As Short
        Public Bottom As Short
    End Class

End Namespace
