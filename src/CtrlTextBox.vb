''' <summary>
''' A text box on the page with its own ink layer over the text. CurMode "text" lets the user
''' type (the ink layer lets the pointer through); "pen", "select", "earsepoint", "earsestroke"
''' ink, select or erase on the layer; "arrow" and "move" leave both idle so the page can drag
''' the box. The 17 x 17 grip at the bottom-right corner resizes it.
''' </summary>
Public Class CtrlTextBox
    Inherits UserControl

    Public TB1 As New TextBox With {.AcceptsReturn = True, .TextWrapping = TextWrapping.Wrap, .FontSize = 24,
        .Background = New SolidColorBrush(Colors.Transparent), .Foreground = New SolidColorBrush(Colors.Black)}
    Public Ink As New InkCanvas With {.Background = Brushes.Transparent}
    Private Grip As New Primitives.ResizeGrip With {.Width = 17, .Height = 17, .HorizontalAlignment = HorizontalAlignment.Right, .VerticalAlignment = VerticalAlignment.Bottom}
    Private mMode As String

    Public Sub New()
        Dim g As New Grid
        g.Children.Add(TB1)
        g.Children.Add(Ink)
        g.Children.Add(Grip)
        Content = g
        HookGrip(Grip, Me)
        CurMode = "text"
    End Sub

    '拖出文本框时的宽和高
    Public Property Wwidth As Double
        Get
            Return Width
        End Get
        Set(ByVal value As Double)
            Width = Math.Max(20, value)
        End Set
    End Property

    Public Property Hhight As Double
        Get
            Return Height
        End Get
        Set(ByVal value As Double)
            Height = Math.Max(20, value)
        End Set
    End Property

    Public Property CurMode As String
        Get
            Return mMode
        End Get
        Set(ByVal value As String)
            mMode = value
            Ink.EditingMode = InkModeOf(value)
            Ink.IsHitTestVisible = (value <> "text")
        End Set
    End Property

    Public Property inkColor As Color
        Get
            Return Ink.DefaultDrawingAttributes.Color
        End Get
        Set(ByVal value As Color)
            Ink.DefaultDrawingAttributes.Color = value
        End Set
    End Property

    Public Property inkW As Double
        Get
            Return Ink.DefaultDrawingAttributes.Width
        End Get
        Set(ByVal value As Double)
            Ink.DefaultDrawingAttributes.Width = value
            Ink.DefaultDrawingAttributes.Height = value
        End Set
    End Property

    '有焦点时显示边框并可输入；无焦点时只显示文字
    Public Sub FocusMe(ByVal b As Boolean)
        TB1.BorderThickness = New Thickness(If(b, 1, 0))
        If b Then TB1.Focus()
    End Sub
End Class
