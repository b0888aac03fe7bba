' Stands in for Microsoft.Office.Interop.Word and the late-bound CreateObject("Word.Application")
' (Word is a host program): the project's own plain stand-in, written from the program's callers.
' A document only keeps the pictures added to it; SaveAs writes a plain text file listing them.
' No Word document is read or laid out: an opened document has no pages, and copying a page as a
' picture puts nothing on the clipboard.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word

    Public Enum WdWindowState
        wdWindowStateMinimize = 2
    End Enum

    <ProgId("Word.Application")>
    Public Class Application
        Public WindowState As WdWindowState
        Public Caption As String
        Public ActiveWindow As Object
        Public Visible As Boolean
        Public ReadOnly Documents As New Documents(Me)
        Friend Active As Document

        Public ReadOnly Property ActiveDocument As Object
            Get
                Return Active
            End Get
        End Property

        ' The insertion point: pictures go into the active document.
        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(Me)
            End Get
        End Property

        Public Sub Quit()
            Active = Nothing
        End Sub
    End Class

    Public Class Documents
        Private mApp As Application

        Friend Sub New(ByVal app As Application)
            mApp = app
        End Sub

        Public Function Add(Optional ByVal Template As Object = Nothing, Optional ByVal NewTemplate As Object = Nothing,
                            Optional ByVal DocumentType As Object = Nothing, Optional ByVal Visible As Object = Nothing) As Document
            mApp.Active = New Document(mApp)
            Return mApp.Active
        End Function

        Public Function Open(ByVal FileName As Object) As Document
            Return Add()
        End Function
    End Class

    Public Class Document
        Private mApp As Application
        Friend Pictures As New List(Of String)

        Friend Sub New(ByVal app As Application)
            mApp = app
        End Sub

        Public Sub Activate()
            mApp.Active = Me
        End Sub

        ' Statistic 2 is the page count; nothing is laid out, so every count is 0.
        Public Function ComputeStatistics(ByVal Statistic As Integer) As Integer
            Return 0
        End Function

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            If mApp.Active Is Me Then mApp.Active = Nothing
        End Sub

        ' The other arguments (format, passwords ...) mean nothing to a text file.
        Public Sub SaveAs(ByVal FileName As Object, Optional o1 As Object = Nothing, Optional o2 As Object = Nothing, Optional o3 As Object = Nothing,
                          Optional o4 As Object = Nothing, Optional o5 As Object = Nothing, Optional o6 As Object = Nothing, Optional o7 As Object = Nothing,
                          Optional o8 As Object = Nothing, Optional o9 As Object = Nothing, Optional o10 As Object = Nothing, Optional o11 As Object = Nothing,
                          Optional o12 As Object = Nothing, Optional o13 As Object = Nothing, Optional o14 As Object = Nothing, Optional o15 As Object = Nothing)
            IO.File.WriteAllLines(CStr(FileName), Pictures)
        End Sub
    End Class

    Public Class Selection
        Public ReadOnly InlineShapes As InlineShapes

        Friend Sub New(ByVal app As Application)
            InlineShapes = New InlineShapes(app)
        End Sub

        ' Moves to a page; there are no pages to move between.
        Public Sub [GoTo](ByVal What As Integer, ByVal Which As Integer, ByVal Count As Integer)
        End Sub

        Public Function Bookmarks(ByVal Name As String) As Bookmark
            Return New Bookmark
        End Function
    End Class

    Public Class Bookmark
        Public ReadOnly Range As New Range
    End Class

    Public Class Range
        Public Sub CopyAsPicture()
        End Sub
    End Class

    Public Class InlineShapes
        Private mApp As Application

        Friend Sub New(ByVal app As Application)
            mApp = app
        End Sub

        Public Sub AddPicture(ByVal FileName As String, Optional ByVal LinkToFile As Object = Nothing,
                              Optional ByVal SaveWithDocument As Object = Nothing, Optional ByVal Range As Object = Nothing)
            mApp.Active.Pictures.Add(FileName)
        End Sub
    End Class

    Public Class FreeformBuilder
        Public Sub AddNodes(ByVal SegmentType As MsoSegmentType, ByVal EditingType As MsoEditingType, ByVal X1 As Single, ByVal Y1 As Single)
        End Sub

        Public Function ConvertToShape() As Shape
            Return New Shape
        End Function
    End Class

    Public Class Shape
        Public ReadOnly Line As New LineFormat
    End Class

End Namespace
