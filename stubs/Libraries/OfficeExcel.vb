' Stands in for Microsoft.Office.Interop.Excel and the late-bound CreateObject("Excel.Application")
' (Excel is a host program): the project's own plain stand-in, written from the program's callers.
' Nothing is rendered and no workbook is read: an opened workbook has no worksheets to import,
' and CopyPicture puts nothing on the clipboard.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlWindowState
        xlMinimized = -4140
    End Enum

    <ProgId("Excel.Application")>
    Public Class Application
        Public WindowState As XlWindowState
        Public Caption As String
        Public ActiveWindow As Object
        Public ActiveSheet As Object
        Public Visible As Boolean
        Public ReadOnly Workbooks As New Workbooks

        ' The worksheets of the workbook opened last.
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Workbooks.Active.Worksheets
            End Get
        End Property

        Public Sub Quit()
            Workbooks.Active = Nothing
        End Sub
    End Class

    Public Class Workbooks
        Friend Active As Workbook

        Public Function Open(ByVal Filename As String) As Workbook
            Active = New Workbook
            Return Active
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Worksheets As New Sheets
    End Class

    Public Class Sheets
        Private mItems As New List(Of Worksheet)

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        ' Index counts from 1.
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                Return mItems(Index - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public ReadOnly UsedRange As New Range
    End Class

    Public Class Range
        Public Sub CopyPicture(ByVal Appearance As Integer, ByVal Format As Integer)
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
