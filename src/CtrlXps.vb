Imports System.Windows.Xps.Packaging

''' <summary>
''' An XPS document dropped on a page: a DocumentViewer with an ink layer over it. The page's pen
''' setters give the layer its pen (InkW, InkColor, IsHighLight). When the pointer comes over
''' the control, the layer follows the mode of ParentPag: it inks, erases or selects in those
''' modes; in Arrow mode the page may drag the control; in any other mode the viewer takes the
''' pointer (scrolling, zooming the document).
''' </summary>
Public Class CtrlXps
    Inherits UserControl

    Public XpsFile As String
    Public ParentPag As PageNormal
    Private Viewer As New DocumentViewer
    Private Ink As New InkCanvas With {.Background = Brushes.Transparent}
    Private mDoc As XpsDocument

    Public Sub New()
        Width = 600 : Height = 750
        Dim g As New Grid
        g.Children.Add(Viewer)
        g.Children.Add(Ink)
        Content = g
    End Sub

    Public Sub LoadXps()
        ' The document stays open: the viewer reads its pages as they are shown.
        mDoc = New XpsDocument(XpsFile, IO.FileAccess.Read)
        Viewer.Document = mDoc.GetFixedDocumentSequence()
    End Sub

    Public Property InkW As Double
        Get
            Return Ink.DefaultDrawingAttributes.Width
        End Get
        Set(ByVal value As Double)
            Ink.DefaultDrawingAttributes.Width = value
            Ink.DefaultDrawingAttributes.Height = value
        End Set
    End Property

    Public Property InkColor As Color
        Get
            Return Ink.DefaultDrawingAttributes.Color
        End Get
        Set(ByVal value As Color)
            Ink.DefaultDrawingAttributes.Color = value
        End Set
    End Property

    Public Property IsHighLight As Boolean
        Get
            Return Ink.DefaultDrawingAttributes.IsHighlighter
        End Get
        Set(ByVal value As Boolean)
            Ink.DefaultDrawingAttributes.IsHighlighter = value
        End Set
    End Property

    Private Sub CtrlXps_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseEnter
        If ParentPag Is Nothing Then Exit Sub
        Dim m As InkCanvasEditingMode = InkCanvasEditingMode.None
        Select Case ParentPag.CuMode
            Case ModMain.opMode.Pen, ModMain.opMode.Pencil, ModMain.opMode.zineng
                m = InkCanvasEditingMode.Ink
            Case ModMain.opMode.ErasePoint
                m = InkCanvasEditingMode.EraseByPoint
            Case ModMain.opMode.EraseStroke
                m = InkCanvasEditingMode.EraseByStroke
            Case ModMain.opMode.Selection
                m = InkCanvasEditingMode.Select
        End Select
        Ink.EditingMode = m
        Ink.IsHitTestVisible = (m <> InkCanvasEditingMode.None)
        Pscs.DragCanvas.SetCanBeDragged(Me, ParentPag.CuMode = ModMain.opMode.Arrow)
    End Sub
End Class
