' Draws a toolbar button as a WPF user control, with an optional drop-down strip to its right. The
' mouse handlers hit-test only the pointer's X position against the button width (36, or 24 when
' small) and the strip width (14). They then repaint Rect1 (button area) and Rect2 (strip) with
' hover, pressed or focused brushes, and a press in the strip opens the control's ContextMenu.
' IsFocus holds a lasting highlighted look that hover and leave handling respect, and BorderColor
' sets the resting border they return to. The enabled state decides which of Img1 and Img2 is
' visible.
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports System.Windows.Media.Effects

Partial Public Class CtrlButton
    Inherits UserControl

    Friend MainWin As WinMain
    Public Event news(ByVal IsDown As Boolean) '按下和起来
    Public Event geoline() '画线
    Private mImage As ImageSource
    Private mImageUnEnable As ImageSource
    Private mIsFocus As Boolean = False
    Private mIsMutiItem As Boolean = False
    Private mWidth As Short = 26
    Private brshTran As Media.Brush = Brushes.Transparent
    ''' <summary>
    ''' Hover fill, also shown again after a release over the button while not focused.
    ''' </summary>
    Private brshEnter As Media.Brush = New LinearGradientBrush(Colors.White, Colors.SkyBlue, 45.0)
    ''' <summary>
    ''' Replaced in the constructor; this initial value is never shown.
    ''' </summary>
    Private brshUp As Media.RadialGradientBrush = New RadialGradientBrush(Colors.Transparent, Colors.DodgerBlue)
    Private brshDown As Media.Brush = New LinearGradientBrush(Colors.White, Color.FromArgb(100, 255, 0, 0), 45.0)
    ''' <summary>
    ''' Resting border that hover, leave and unfocus restore; BorderColor overwrites it.
    ''' </summary>
    Private brshBorderNoFocus As Media.Brush = Brushes.Transparent
    Private mBorderWidth As Short
    Private mBorderBrush As Media.Brush
    Private mIsShow As Boolean = False
    Private mIsSmall As Boolean = False

    ''' <summary>
    ''' Full-size geometry: a 36 by 36 button plus a 14-wide strip, so in this mode the strip covers
    ''' X from just above 36 up to 50.
    ''' </summary>
    Private MyWidth = 36, MyHeight = 36, MenuWidth = 14, MenuHeigth = 36
    ''' <summary>
    ''' Small-mode geometry, used by isSmall and by every hit test once mIsSmall is True.
    ''' </summary>
    Private sMyWidth = 24, sMyHeight = 24, sMenuWidth = 14, sMenuHeigth = 24

    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Dim d As New GradientStopCollection
        d.Add(New GradientStop(Colors.White, 0.93))
        d.Add(New GradientStop(Colors.DodgerBlue, 1.0)) 'shadow

        ' Runs the IsShow setter with the default False, so p2 starts Collapsed rather than
        ' keeping its markup visibility.
        IsShow = mIsShow
        Me.FontFamily = New FontFamily("Microsoft Yahei")
        ' Focused fill: white out to 93% of the radius, then a thin DodgerBlue rim out to the
        ' edge.
        brshUp = New RadialGradientBrush(d)

    End Sub

    Event BT_Click(ByVal sender As Object, ByVal opoint As System.Windows.Point)
    Event CB_Click(ByVal sender As Object, ByVal opoint As System.Windows.Point)


    ''' <summary>
    ''' Setting False does nothing, so sizes and mIsSmall stay as they were.
    ''' </summary>
    Public Property isSmall() As Boolean
        Get
            Return mIsSmall
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.Height = sMyHeight
                ' Reads IsShow at this moment, giving 24 + 14 = 38 with the strip shown or 24
                ' without. A later IsShow change does not resize, so set IsShow first.
                If IsShow Then Me.Width = (sMyWidth + sMenuWidth) Else Me.Width = sMyWidth
                p1.Width = sMyWidth : p1.Height = sMyHeight
                p2.Width = sMenuWidth : p2.Height = sMenuHeigth
                Rect1.Width = sMyWidth : Rect1.Height = sMyHeight
                Rect2.Width = sMenuWidth : Rect2.Height = sMenuHeigth
                Img1.Width = sMyWidth : Img1.Height = sMyHeight
                Img2.Width = sMyWidth : Img2.Height = sMyHeight
                Image1.Width = sMenuWidth : Image1.Height = sMenuHeigth
                mIsSmall = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Makes the control and Rect1 a square of the given side; Rect2 and the hit-test widths keep
    ''' their values.
    ''' </summary>
    Public Property Width_bt() As Short
        Get
            Return mWidth
        End Get
        Set(ByVal value As Short)
            mWidth = value
            Me.Width = mWidth
            Me.Height = mWidth
            Rect1.Width = mWidth
            Rect1.Height = mWidth
            If IsMutiItem Then
                Poly1.Visibility = Visibility.Hidden
                Poly2.Visibility = Visibility.Visible
            End If
        End Set
    End Property

    Public Property ImageSrc() As System.Windows.Media.ImageSource
        Get
            Return mImage
        End Get
        Set(ByVal Value As System.Windows.Media.ImageSource)
            mImage = Value
            Img1.Source = mImage
        End Set
    End Property

    Public Property ImageSrcUnEnable() As System.Windows.Media.ImageSource
        Get
            Return mImageUnEnable
        End Get
        Set(ByVal Value As System.Windows.Media.ImageSource)
            mImageUnEnable = Value
            Img2.Source = mImageUnEnable
        End Set
    End Property

    Public Property BorderWidth() As Short
        Get
            Return mBorderWidth
        End Get
        Set(ByVal value As Short)
            mBorderWidth = value
            Rect1.StrokeThickness = mBorderWidth
        End Set
    End Property

    Public Property BorderColor() As Media.Brush
        Get
            Return mBorderBrush
        End Get
        Set(ByVal Value As Media.Brush)
            ' Kept as the resting border, so hover and unfocus restore it, not just this call.
            mBorderBrush = Value
            brshBorderNoFocus = mBorderBrush
            Rect1.Stroke = mBorderBrush
        End Set
    End Property

    Public Property IsFocus() As Boolean
        Get
            Return mIsFocus
        End Get
        Set(ByVal Value As Boolean)
            mIsFocus = Value
            If mIsFocus Then
                Rect1.Stroke = Brushes.LightSkyBlue
                Rect1.Fill = brshUp
            Else
                Rect1.Stroke = brshBorderNoFocus
                Rect1.Fill = brshTran
            End If
        End Set
    End Property

    Public Property IsShow() As Boolean
        Get
            Return mIsShow
        End Get
        Set(ByVal Value As Boolean)
            mIsShow = Value
            If mIsShow Then
                p2.Visibility = Visibility.Visible
            Else
                ' Collapsed, unlike Hidden, frees p2's layout space.
                p2.Visibility = Visibility.Collapsed
            End If
        End Set
    End Property

    Public Property IsMutiItem() As Boolean
        Get
            Return mIsMutiItem
        End Get
        Set(ByVal Value As Boolean)
            mIsMutiItem = Value
            Poly1.Visibility = IIf(mIsMutiItem, Visibility.Visible, Visibility.Hidden)
        End Set
    End Property

    Private mIcojpg As String
    ' "index:w:h:file.png": the button shows file.png of the program's Image folder.
    Public Property Icojpg() As String
        Get
            Return mIcojpg
        End Get
        Set(ByVal value As String)
            mIcojpg = value
            ImageSrc = New BitmapImage(New Uri("pack://application:,,,/Image/" & value.Split(":"c)(3)))
            ' The disabled image is the same bitmap, so both states look alike unless
            ' ImageSrcUnEnable is set afterwards.
            ImageSrcUnEnable = ImageSrc
        End Set
    End Property

    Public Property ToolContext As String
    Public Property IsCheck As Boolean

    ''' <summary>
    ''' Swaps which image is visible rather than dimming a single image.
    ''' </summary>
    Private Sub CtrlButton_IsEnabledChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsEnabledChanged
        If IsEnabled Then
            Img1.Visibility = Visibility.Visible
            Img2.Visibility = Visibility.Hidden
        Else
            Img1.Visibility = Visibility.Hidden
            Img2.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub CtrlButton_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        ' While focused, entering leaves the focused look untouched.
        If Not mIsFocus Then

            Dim pt As Point = e.GetPosition(Me)
            ' Vertical position is never tested; e.g. in full size X = 40 falls in 36 < X <= 50
            ' and lights only the strip.
            If mIsSmall Then
                If 0 <= pt.X And pt.X <= sMyWidth Then
                    Rect1.Stroke = Brushes.LightSkyBlue
                    Rect1.Fill = brshEnter

                ElseIf sMyWidth < pt.X And pt.X <= sMyWidth + sMenuWidth Then
                    Rect2.Stroke = Brushes.LightSkyBlue
                    Rect2.Fill = brshEnter
                End If
            Else
                If 0 <= pt.X And pt.X <= MyWidth Then
                    Rect1.Stroke = Brushes.LightSkyBlue
                    Rect1.Fill = brshEnter

                ElseIf MyWidth < pt.X And pt.X <= MyWidth + MenuWidth Then
                    Rect2.Stroke = Brushes.LightSkyBlue
                    Rect2.Fill = brshEnter
                End If
            End If
        End If
    End Sub

    Private Sub CtrlButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        If Not mIsFocus Then
            Dim pt As Point = e.GetPosition(Me)
            If mIsSmall Then
                If 0 <= pt.X And pt.X <= sMyWidth Then
                    Rect1.Stroke = Brushes.LightSkyBlue
                    Rect1.Fill = brshEnter
                    Rect2.Stroke = brshBorderNoFocus
                    Rect2.Fill = brshTran

                ElseIf sMyWidth < pt.X And pt.X <= sMyWidth + sMenuWidth Then
                    Rect1.Stroke = Brushes.LightSkyBlue
                    Rect1.Fill = brshEnter
                    Rect2.Stroke = Brushes.LightSkyBlue
                    Rect2.Fill = brshEnter
                Else
                    Rect1.Stroke = brshBorderNoFocus
                    Rect1.Fill = brshTran
                    Rect2.Stroke = brshBorderNoFocus
                    Rect2.Fill = brshTran
                End If
            Else

                If 0 <= pt.X And pt.X <= MyWidth Then
                    Rect1.Stroke = Brushes.LightSkyBlue
                    Rect1.Fill = brshEnter
                    Rect2.Stroke = brshBorderNoFocus
                    Rect2.Fill = brshTran

                ElseIf MyWidth < pt.X And pt.X <= MyWidth + MenuWidth Then
                    Rect1.Stroke = Brushes.LightSkyBlue
                    Rect1.Fill = brshEnter
                    Rect2.Stroke = Brushes.LightSkyBlue
                    Rect2.Fill = brshEnter
                Else
                    Rect1.Stroke = brshBorderNoFocus
                    Rect1.Fill = brshTran
                    Rect2.Stroke = brshBorderNoFocus
                    Rect2.Fill = brshTran
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' A focused button keeps its focused fill on Rect1 when the pointer leaves, while Rect2 always
    ''' returns to rest.
    ''' </summary>
    Private Sub CtrlButton_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If mIsFocus Then
            Rect1.Stroke = Brushes.LightSkyBlue
            Rect1.Fill = brshUp
            Rect2.Stroke = brshBorderNoFocus
            Rect2.Fill = brshTran
        Else
            Rect1.Stroke = brshBorderNoFocus
            Rect1.Fill = brshTran
            Rect2.Stroke = brshBorderNoFocus
            Rect2.Fill = brshTran
        End If
    End Sub

    ''' <summary>
    ''' Preview handling sees the press for the whole control before child elements do, so the hit
    ''' test covers the images too.
    ''' </summary>
    Private Sub CtrlButton_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonDown
        Dim pt As Point = e.GetPosition(Me)
        Dim pBT As CtrlButton = CType(sender, CtrlButton)
        If mIsSmall Then

            If 0 <= pt.X And pt.X <= sMyWidth Then
                Rect1.Stroke = Brushes.LightSkyBlue
                ' The pressed look lasts until the button-up handler or a mouse move repaints
                ' Rect1.
                Rect1.Fill = brshDown
            ElseIf sMyWidth < pt.X And pt.X <= sMyWidth + sMenuWidth Then
                ' Needs a ContextMenu assigned; with none, Me.ContextMenu is Nothing and this line
                ' throws NullReferenceException.
                Me.ContextMenu.IsOpen = True
            End If

        Else
            If 0 <= pt.X And pt.X <= MyWidth Then
                Rect1.Stroke = Brushes.LightSkyBlue
                Rect1.Fill = brshDown
            ElseIf MyWidth < pt.X And pt.X <= MyWidth + MenuWidth Then
                Me.ContextMenu.IsOpen = True
            End If
        End If
    End Sub

    Private Sub CtrlButton_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseLeftButtonUp
        ' Stroke is set before the hit test, so even a release over the strip leaves Rect1
        ' outlined.
        Rect1.Stroke = Brushes.LightSkyBlue
        Dim pt As Point = e.GetPosition(Me)
        If mIsSmall Then
            ' On release over the button, a focused control gets its focused fill back and an
            ' unfocused one shows the hover fill, since the pointer is still over it. A release
            ' elsewhere leaves Rect1's fill as it was.
            If mIsFocus Then
                If 0 <= pt.X And pt.X <= sMyWidth Then
                    Rect1.Fill = brshUp
                End If
            Else
                If 0 <= pt.X And pt.X <= sMyWidth Then
                    Rect1.Fill = brshEnter
                End If
            End If
        Else
            If mIsFocus Then
                If 0 <= pt.X And pt.X <= MyWidth Then
                    Rect1.Fill = brshUp
                End If
            Else
                If 0 <= pt.X And pt.X <= MyWidth Then
                    Rect1.Fill = brshEnter
                End If
            End If
        End If

    End Sub

End Class
