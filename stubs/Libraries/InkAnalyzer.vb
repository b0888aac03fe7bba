' Stands in for InkAnalyzer, AnalysisStatus and ResultsUpdatedEventArgs of the Tablet PC ink
' analysis library (IAWinFX, namespace System.Windows.Ink): the project's own plain stand-in,
' written from the program's callers. Handwriting recognition is not rebuilt: the analyzer keeps
' the strokes it is given and reports a finished analysis with no recognised results. It holds no
' WPF-typed field.
Imports System.Collections

Namespace System.Windows.Ink

    Public Class InkAnalyzer

        Private mStrokes As New ArrayList

        ' Raised when a background analysis ends, with its status.
        Public Event ResultsUpdated As ResultsUpdatedEventHandler

        Public Sub AddStroke(ByVal s As Stroke)
            mStrokes.Add(s)
        End Sub

        ' Analysis "runs" at once, so its end is reported before this returns.
        Public Function BackgroundAnalyze() As Boolean
            RaiseEvent ResultsUpdated(Me, New ResultsUpdatedEventArgs(Analyze()))
            Return True
        End Function

        Public Function Analyze() As AnalysisStatus
            Return New AnalysisStatus(True)
        End Function

        Public Sub Dispose()
            mStrokes.Clear()
        End Sub

        ' Nothing is recognised here, so the recognised text is always empty.
        Public Function GetRecognizedString() As String
            Return ""
        End Function

        ' The root of the analysis holds every stroke given so far.
        Public ReadOnly Property RootNode As ContextNode
            Get
                Return New ContextNode(mStrokes)
            End Get
        End Property

        Public Sub RemoveStrokes(ByVal strokes As StrokeCollection)
            For Each s As Stroke In strokes
                mStrokes.Remove(s)
            Next
        End Sub

    End Class

    Public Class ContextNode

        Public ReadOnly Strokes As New StrokeCollection

        Public Sub New(ByVal strokeList As ArrayList)
            For Each s As Stroke In strokeList
                Strokes.Add(s)
            Next
        End Sub

    End Class

    Public Delegate Sub ResultsUpdatedEventHandler(ByVal sender As Object, ByVal e As ResultsUpdatedEventArgs)

    Public Class ResultsUpdatedEventArgs
        Inherits EventArgs

        Public ReadOnly Status As AnalysisStatus

        Public Sub New(ByVal status As AnalysisStatus)
            Me.Status = status
        End Sub

    End Class

    Public Class AnalysisStatus

        Private mSuccessful As Boolean

        Public Sub New(ByVal successful As Boolean)
            mSuccessful = successful
        End Sub

        Public ReadOnly Property Successful As Boolean
            Get
                Return mSuccessful
            End Get
        End Property

    End Class

End Namespace
