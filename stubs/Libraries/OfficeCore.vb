' Stands in for Microsoft.Office.Core of the Office interop assemblies (Office is a host
' program): the project's own plain stand-in, written from the program's callers. The shared
' enums and the line format of a shape.

Namespace Microsoft.Office.Core

    Public Enum MsoEditingType
        msoEditingCorner = 1
    End Enum

    Public Enum MsoSegmentType
        msoSegmentCurve = 1
    End Enum

    Public Class LineFormat
        Public Weight As Single
        Public ForeColor As New ColorFormat
        Public Transparency As Single
    End Class

    Public Class ColorFormat
        Public RGB As Integer
    End Class

End Namespace
