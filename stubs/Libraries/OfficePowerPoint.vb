' Stands in for Microsoft.Office.Interop.PowerPoint and the late-bound
' CreateObject("PowerPoint.Application") (PowerPoint is a host program): the project's own plain
' stand-in, written from the program's callers. A presentation only keeps its slides and the
' pictures put on them; SaveAs writes a plain text file listing the pictures, one line per
' picture (no slide is rendered, so a picture export writes no images).
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpWindowState
        ppWindowMinimized = 2
    End Enum

    <ProgId("PowerPoint.Application")>
    Public Class Application
        Public WindowState As PpWindowState
        Public Caption As String
        Public ActiveWindow As Object
        Public ActivePresentation As Object
        ' Size in points: that of a standard 4:3 slide, as there is no window.
        Public Width As Single = 720
        Public Height As Single = 540
        Public ReadOnly Presentations As New Presentations

        Public Sub Quit()
        End Sub
    End Class

    Public Class Presentations
        Public Function Add() As Presentation
            Return New Presentation
        End Function

        ' The file is not read: the presentation has no slides.
        Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As Object = Nothing,
                             Optional ByVal Untitled As Object = Nothing, Optional ByVal WithWindow As Object = Nothing) As Presentation
            Return New Presentation
        End Function
    End Class

    Public Class Presentation
        Public ReadOnly Slides As New Slides

        ' FileFormat 17 (pictures of the slides) only makes the folder, as nothing is rendered.
        Public Sub SaveAs(ByVal FileName As String, Optional ByVal FileFormat As Integer = 1, Optional ByVal EmbedTrueTypeFonts As Object = Nothing)
            If FileFormat = 17 Then
                IO.Directory.CreateDirectory(FileName)
                Exit Sub
            End If
            Dim lines As New List(Of String)
            For Each sl As Slide In Slides.Items
                For Each sh As Shape In sl.Shapes.Items
                    If sh.PictureFile IsNot Nothing Then lines.Add(sh.PictureFile)
                Next
            Next
            IO.File.WriteAllLines(FileName, lines)
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Slides
        Friend Items As New List(Of Slide)

        ' Index counts from 1. Every layout gets a title and a body placeholder.
        Public Function Add(ByVal Index As Integer, ByVal Layout As Integer) As Slide
            Dim sl As New Slide
            sl.Shapes.Items.Add(New Shape)
            sl.Shapes.Items.Add(New Shape)
            Items.Insert(Index - 1, sl)
            Return sl
        End Function
    End Class

    Public Class Slide
        Public ReadOnly Shapes As New Shapes
    End Class

    Public Class Shapes
        Friend Items As New List(Of Shape)

        Public ReadOnly Property Title As Shape
            Get
                Return Items(0)
            End Get
        End Property

        ' Index counts from 1.
        Public Function Item(ByVal Index As Integer) As Shape
            Return Items(Index - 1)
        End Function

        Public Function AddPicture(ByVal FileName As String, ByVal LinkToFile As Object, ByVal SaveWithDocument As Object,
                                   ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Dim sh As New Shape With {.PictureFile = FileName}
            Items.Add(sh)
            Return sh
        End Function
    End Class

    Public Class Shape
        Public ReadOnly Line As New LineFormat
        Public ReadOnly TextFrame As New TextFrame
        Friend PictureFile As String
    End Class

    Public Class TextFrame
        Public ReadOnly TextRange As New TextRange
    End Class

    Public Class TextRange
        Public Text As String
    End Class

    Public Class FreeformBuilder
        Public Sub AddNodes(ByVal SegmentType As MsoSegmentType, ByVal EditingType As MsoEditingType, ByVal X1 As Single, ByVal Y1 As Single)
        End Sub

        Public Function ConvertToShape() As Shape
            Return New Shape
        End Function
    End Class

End Namespace
