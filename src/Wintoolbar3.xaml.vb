' A WPF toolbar window that passes each button's command tag on to the main window and shows an
' owned ToolWin beside itself. On load it gives the main window to cbInkW, shows ToolWin and sends
' "new". Closing is cancelled and sent as "windows". Button0 drags the bar: a press stores the
' start positions, each move adds the cursor's offset, and a release stops the drag.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Resources
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls


Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Paintshow.Win32Api
Imports WinToolBarCmd = Paintshow.WinMain ' the command window of the toolbar is the main window
Partial Public Class WinToolbar3
    Inherits System.Windows.Window

    ''' <summary>
    ''' Set this through CmdWin before the window loads, because Loaded and every forwarded click
    ''' use it.
    ''' </summary>
    Friend mCmdWin As WinToolBarCmd
    Public ThumbWin As New ToolWin
    Public Property CmdWin() As WinToolBarCmd
        Get
            Return mCmdWin
        End Get
        Set(ByVal value As WinToolBarCmd)
            Me.mCmdWin = value
        End Set
    End Property
    Private Sub WinToolbar3_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.cbInkW.CmdWin = mCmdWin
        ThumbWin.Owner = Me
        ThumbWin.Show()
        cbMouseLeftButtonUp("new")
    End Sub

    ' Closing only hides the bar, and the board comes back, as the bar's Windows button does.
    Private Sub WinToolbar3_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        cbMouseLeftButtonUp("windows")
    End Sub

    Private op As System.Drawing.Point
    Private op1 As System.Drawing.Point
    Private bolMove As Boolean = False
    Private bolNeedTrans As Boolean = True
    Private HW As Int16 = 35
    Private Opac1 As Double
    Private Opac2 As Double

    Public Sub New()
        InitializeComponent()
        ' Button0 is wired here instead of with a Handles clause. The press handler starts the
        ' drag that the move and release handlers use.
        AddHandler Button0.PreviewMouseLeftButtonDown, AddressOf Button0_PreviewMouseLeftButtonDown
    End Sub

    Private Sub Button0_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Both points are in screen pixels from the WinForms cursor. For example, with the window
        ' at (100,50) and a press at (120,60), moving to (150,70) puts the window at Left 130, Top
        ' 60.
        op = New System.Drawing.Point(CInt(Me.Left), CInt(Me.Top))
        op1 = System.Windows.Forms.Control.MousePosition
        bolMove = True
    End Sub

    Private Sub Button0_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Button0.PreviewMouseLeftButtonUp
        Dim op2 As System.Drawing.Point = System.Windows.Forms.Control.MousePosition
        ' Once bolMove is cleared, mouse moves no longer reposition the window.
        bolMove = False
    End Sub

    Private Sub Button0_PreviewMouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Button0.PreviewMouseMove
        If bolMove Then

            Dim op2 As System.Drawing.Point = System.Windows.Forms.Control.MousePosition
            Me.Left = op.X + (op2.X - op1.X)
            Me.Top = op.Y + (op2.Y - op1.Y)

        End If
    End Sub

    Private Sub cb_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim cb As CtrlButton = CType(sender, CtrlButton)
        ' Every button but Windows acts on the board, so the board is shown under the bar.
        If CStr(cb.Tag) <> "windows" Then mCmdWin.Show() : Topmost = False : Topmost = True
        cbMouseLeftButtonUp(CStr(cb.Tag), cb)
    End Sub
    Private Sub cbMouseLeftButtonUp(ByVal cbTag As String, Optional ByVal cb As CtrlButton = Nothing)
        ' Only the tag string is passed on, so the main window decides the command from it alone;
        ' cb is not sent.
        mCmdWin.cbMouseLeftButtonUp(cbTag, Nothing)
    End Sub

    Private Sub cb_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

    Private Sub cbMouseLeftButtonDown(ByVal cbTag As String, ByVal cb As CtrlButton)

    End Sub

    Private Sub cbEraseStroke_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles _
        cbEraseStroke.Loaded
    End Sub

    Private Sub Window1_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles _
        Window1.Loaded
    End Sub
End Class
