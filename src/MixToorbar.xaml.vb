' Floating tool window for an ink board that turns button, menu, slider and window events into its
' own events, leaving all drawing work to whoever subscribes. Buttons are dispatched by their Tag
' text. Colours come from a context menu that is built in code and attached to labColor when the
' window loads, and pen width comes from SliderInkW. The window also manages its own placement: it
' starts near the right edge, can be dragged, tucks mostly out of view at the top on mouse leave
' and drops back into view on mouse enter. Closing is intercepted and turned into the Quit event.
Imports System.Windows.Media
Public Class MixToorbar
    Friend MainWin As WinMain

    ''' <summary>
    ''' These events are the toolbar's only output; apart from what its own controls display, it
    ''' keeps no pen, page or colour state.
    ''' </summary>
    Public Event Pencil()
    Public Event Pen()
    Public Event NewWhite()
    Public Event NewBlack()
    Public Event PrePage()
    Public Event NextPage()
    Public Event EraseByStroke()
    Public Event import()
    Public Event Windows()
    Public Event Annotate()
    Public Event Back()
    Public Event Quit()
    Public Event ReAnnotate()
    Public Event ModifyPenW(ByVal Penw As Integer)
    Public Event ChangeColor(ByVal ocolor As System.Windows.Media.Color)
    Public Event HighLight(ByVal isHL As Boolean)
    Public Event otherclolr()
    Public Event RunTool(ByVal ToolSign As String)
    Public Event OfficeAnnote()

    Private Sub MixToorbar_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling keeps the window alive, so whether the program really ends is left to the
        ' Quit subscriber.
        e.Cancel = True
        RaiseEvent Quit()
    End Sub

    Private Sub MixToorbar_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        WinTitle.Text = "GLBoard"
        ' Left is 90 px in from the right edge of the primary screen. For Top, with a 1080 px
        ' screen and Height 545, the middle position 420 beats 535; with a 768 px screen, 223
        ' beats 264.
        Me.Left = System.Windows.SystemParameters.PrimaryScreenWidth - 90
        ' On a smaller screen it is raised so that its lowest buttons stay on screen.
        Me.Top = Math.Min(System.Windows.SystemParameters.PrimaryScreenHeight / 2 - 120, System.Windows.SystemParameters.PrimaryScreenHeight - Me.Height)

        ' Type 0 builds the text variant, which has the highlighter entry and no transparent
        ' entry.
        labColor.ContextMenu = getColorDropMenu(0)
    End Sub


    ''' <summary>
    ''' Shared button handler that picks the event by the Tag compared in lower case, so "PrePage"
    ''' and "prepage" behave alike; unknown tags do nothing.
    ''' </summary>
    Private Sub cb_MouseLeftButtonUp(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim cb As System.Windows.Controls.Button = sender

        Select Case cb.Tag.ToString.ToLower
            Case "windows"
                RaiseEvent Windows()
            Case "close"
                RaiseEvent Quit()
            Case "back"
                RaiseEvent Back()
            Case "annotate"
                ' Events are raised in order, so OfficeAnnote subscribers finish before Annotate
                ' subscribers run.
                RaiseEvent OfficeAnnote()
                RaiseEvent Annotate()
            Case "white"
                RaiseEvent NewWhite()
                ' Re-activates the toolbar after the subscriber has handled the event; the
                ' windows, close, back, annotate and import cases skip this.
                Me.Activate()
            Case "black"
                RaiseEvent NewBlack()
                Me.Activate()
            Case "prepage"
                RaiseEvent PrePage()
                Me.Activate()
            Case "nextpage"
                RaiseEvent NextPage()
                Me.Activate()
            Case "erase"
                RaiseEvent EraseByStroke()
                Me.Activate()
            Case "import"
                RaiseEvent import()
            Case "pencil"
                RaiseEvent Pencil()
                Me.Activate()
            Case "pen"
                RaiseEvent Pen()
                Me.Activate()
            Case "reannotate"
                RaiseEvent ReAnnotate()
                Me.Activate()
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Builds the colour drop-down in this order: 14 fixed brushes, a transparent entry for type 1,
    ''' a custom-colour entry, and a checkable highlighter for type 0. Types 0 and 1 therefore both
    ''' yield 16 items. Tags carry the type through an F suffix for type 1, and every item routes to
    ''' butMenu_Click.
    ''' </summary>
    Function getColorDropMenu(ByVal iColorType As Int16) As System.Windows.Controls.ContextMenu

        '彩色附加图标
        Dim ary As New ArrayList
        ary.Add(System.Windows.Media.Brushes.Red)
        ary.Add(System.Windows.Media.Brushes.Fuchsia)
        ary.Add(System.Windows.Media.Brushes.Orange)
        ary.Add(System.Windows.Media.Brushes.Yellow)
        ary.Add(System.Windows.Media.Brushes.Blue)
        ary.Add(System.Windows.Media.Brushes.DeepSkyBlue)
        ary.Add(System.Windows.Media.Brushes.BlueViolet)
        ary.Add(System.Windows.Media.Brushes.Green)
        ary.Add(System.Windows.Media.Brushes.SpringGreen)
        ary.Add(System.Windows.Media.Brushes.Cyan)
        ary.Add(System.Windows.Media.Brushes.White)
        ary.Add(System.Windows.Media.Brushes.Gray)
        ary.Add(System.Windows.Media.Brushes.Black)
        ary.Add(System.Windows.Media.Brushes.Olive)

        Dim cmColorMenu As New System.Windows.Controls.ContextMenu
        Dim iEach As Int16

        '插入标准颜色
        With cmColorMenu
            For iEach = 0 To CShort(ary.Count - 1)
                Dim miItem As New System.Windows.Controls.MenuItem()
                miItem.Tag = IIf(iColorType = 0, "NamedColor", "NamedColorF")
                ' The brush itself serves as the swatch, and butMenu_Click later reads its Color
                ' back from it.
                miItem.Background = ary.Item(iEach)
                AddHandler miItem.Click, AddressOf butMenu_Click
                .Items.Add(miItem)
            Next

            '画笔才显示透明
            If iColorType = 1 Then
                Dim miItem As New System.Windows.Controls.MenuItem()
                miItem.Tag = "NamedColorF_Tranp"
                Dim img As System.Windows.Controls.Image
                img = New System.Windows.Controls.Image
                img = Me.Resources.Item("ImgsTranpno")
                miItem.Background = New ImageBrush(img.Source)
                AddHandler miItem.Click, AddressOf butMenu_Click
                .Items.Add(miItem)
            End If

            '插入自定颜色
            Dim miItem0 As New System.Windows.Controls.MenuItem()
            miItem0.Tag = IIf(iColorType = 0, "OtherColor", "OtherColorF")
            Dim imgCustom As System.Windows.Controls.Image
            imgCustom = New System.Windows.Controls.Image
            imgCustom = Me.Resources.Item("ImgsCustom")
            miItem0.Background = New ImageBrush(imgCustom.Source)
            AddHandler miItem0.Click, AddressOf butMenu_Click
            .Items.Add(miItem0)

            '只有文字是显示荧光笔
            If iColorType = 0 Then
                Dim miHighlighter As New System.Windows.Controls.MenuItem
                miHighlighter.Name = "miHighlighter"
                miHighlighter.Header = RES("Highlighter")
                miHighlighter.Tag = "Highlighter"
                miHighlighter.IsCheckable = True
                miHighlighter.IsChecked = False
                AddHandler miHighlighter.Click, AddressOf butMenu_Click
                .Items.Add(miHighlighter)
            End If

            ' The string is converted to a Double width at run time. Focusable False keeps the
            ' menu from taking keyboard focus.
            .Width = "80"
            .Focusable = False
        End With

        Return cmColorMenu

    End Function

    Private Sub butMenu_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim item As System.Windows.Controls.MenuItem = sender

        '功能菜单项被点击，判断是哪一项选择
        Select Case item.Tag.ToString.ToLower
            Case "namedcolor"
                labColor.Background = item.Background
                ' The cast holds because each named-colour item's background is one of the
                ' SolidColorBrush values from Brushes.
                RaiseEvent ChangeColor(CType(item.Background, SolidColorBrush).Color)
            Case "highlighter"
                ' A checkable MenuItem toggles IsChecked before Click fires, so the event carries
                ' the new state.
                RaiseEvent HighLight(item.IsChecked)
            Case "othercolor"
                ' otherclolr goes out before the dialog opens. The colour itself is sent only
                ' through ChangeColor, and only when the dialog returns True.
                RaiseEvent otherclolr()
                Dim dlg As New Microsoft.Samples.CustomControls.ColorPickerDialog
                dlg.strLang = ModLang.strLang
                ' Owning the modal dialog keeps it above the toolbar while it is open.
                dlg.Owner = Me
                Dim res As Boolean = dlg.ShowDialog
                If res = True Then
                    labColor.Background = New SolidColorBrush(dlg.SelectedColor)
                    RaiseEvent ChangeColor(dlg.SelectedColor)

                End If
        End Select

    End Sub

    Private Sub labColor_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles labColor.PreviewMouseLeftButtonDown
        '彩色菜单的焦点处理
        Dim lab As System.Windows.Controls.Label = sender
        lab.BorderBrush = System.Windows.Media.Brushes.Red
        ' Opens the colour menu on a left press, where a ContextMenu otherwise opens only on a
        ' right click; the red border marks the swatch as active.
        lab.ContextMenu.IsOpen = True

    End Sub

    ''' <summary>
    ''' Handler for the tool menu items, where the Tag names the tool to run.
    ''' </summary>
    Private Sub MenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim mnu As System.Windows.Controls.MenuItem = sender

        ' Tool names go out in lower case, for example "scrcut".
        RaiseEvent RunTool(mnu.Tag.ToString.ToLower)

    End Sub

    Private Sub closeButtonRectangle_Click()
        MainWin.EndMe()

    End Sub

    Protected Overrides Sub OnMouseLeftButtonDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        MyBase.OnMouseLeftButtonDown(e)
        ' DragMove lets the whole window be dragged by any left press that reaches it, which is
        ' how the bar gets moved to an edge for docking.
        DragMove()
    End Sub

    Protected Overrides Sub OnTouchDown(e As System.Windows.Input.TouchEventArgs)
        MyBase.OnTouchDown(e)
        ' Capturing the touch device keeps its events coming to this window until the finger
        ' lifts, when OnTouchUp releases it.
        CaptureTouch(e.TouchDevice)
    End Sub

    Protected Overrides Sub OnTouchUp(e As System.Windows.Input.TouchEventArgs)
        MyBase.OnTouchUp(e)
        ReleaseTouchCapture(e.TouchDevice)
    End Sub

    Private mCurMoveTouchDevice As System.Windows.Input.TouchDevice = Nothing
    Private Sub SliderInkW_ValueChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles SliderInkW.ValueChanged
        ' CInt rounds half to even, so a slider value of 2.5 gives 2 and 3.5 gives 4.
        RaiseEvent ModifyPenW(CInt(SliderInkW.Value))

    End Sub

    Private Sub Window1_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub

    ''' <summary>
    ''' Undoes the docking done in MouseLeave. A negative Top means the bar is tucked above the
    ''' screen, so it is pulled down to 0 and Left is clamped. For example, on a 1920 px screen with
    ''' Width 80, any Left above 1840 becomes 1840.
    ''' </summary>
    Private Sub MixToorbar_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If Me.Top < 0 Then
            Me.Top = 0
            If Me.Left < 0 Then Me.Left = 0
            If Me.Left + Me.Width > System.Windows.SystemParameters.PrimaryScreenWidth Then Me.Left = System.Windows.SystemParameters.PrimaryScreenWidth - Me.Width
        End If
    End Sub


    ''' <summary>
    ''' Docks the bar at the top edge when it is left at or above the top, or within 60 px of the
    ''' bottom. Only 5 px stay visible: with Height 545, Top becomes -540. Left is clamped so the
    ''' bar stays on screen.
    ''' </summary>
    Private Sub MixToorbar_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        ' On a 1080 px screen any Top above 1020 counts as the bottom edge, yet the bar still
        ' docks at the top.
        If Me.Top <= 0 Or Me.Top > System.Windows.SystemParameters.PrimaryScreenHeight - 60 Then
            Me.Top = 5 - Me.Height
            If Me.Left < 0 Then Me.Left = 0
            If Me.Left + Me.Width > System.Windows.SystemParameters.PrimaryScreenWidth Then Me.Left = System.Windows.SystemParameters.PrimaryScreenWidth - Me.Width
        End If
    End Sub

End Class
