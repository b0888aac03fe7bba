''' <summary>
''' Small picture button of the main window's tool box. Icojpg is "index:w:h:file.png"; the picture
''' shown is file.png of the program's Image folder. A click raises OnClick with this control as
''' sender, so the handler can read its Tag.
''' </summary>
Public Class ToorbarButton
    Inherits UserControl

    Public Event OnClick As RoutedEventHandler
    Private mIcojpg As String
    Private Img1 As New Image

    Public Sub New()
        Dim bt As New Button With {.Content = Img1, .Background = Brushes.Transparent, .BorderThickness = New Thickness(0)}
        AddHandler bt.Click, AddressOf bt_Click
        Me.Content = bt
    End Sub

    Public Property Icojpg() As String
        Get
            Return mIcojpg
        End Get
        Set(ByVal value As String)
            mIcojpg = value
            Img1.Source = New BitmapImage(New Uri("pack://application:,,,/Image/" & value.Split(":"c)(3)))
        End Set
    End Property

    Private Sub bt_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        RaiseEvent OnClick(Me, e)
    End Sub
End Class
