' Keeps a user-chosen list of outside programs and files as items in the miTool menu, and drives
' the playback toolbar and the main drawing toolbar. AddTool, ReadTool and WriteTool share
' strAList, which is saved one path per line as UTF-16 in tool.txt beside the executable. Each
' menu item's Tag holds only a file name, so the delete menu from getToolMenu and the launch
' handler find their list entry by comparing file names. The playback buttons pause, rewind and
' play the current page's command object, and the speed slider stores its value in the settings.
' SetToolLayout sends every toolbar button to one click handler, which picks the action from the
' button's tag.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Markup
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.IO
Partial Public Class WinMain
    Inherits System.Windows.Window


    ''' <summary>
    ''' Lets the user pick a file and adds it to the tool list, tool.txt and the menu. An exe gets
    ''' its own icon saved as Icon\&lt;name&gt;.ico, while any other file is added with no icon.
    ''' </summary>
    Public Sub AddTool()

        Dim ofd As New Forms.OpenFileDialog()
        ofd.FileName = ""
        ofd.Filter = "All Files|*.*"
        ofd.Title = "Please Select"
        ofd.Multiselect = True
        If ofd.ShowDialog() <> Forms.DialogResult.OK Then Exit Sub

        If ofd.FileName.Substring(ofd.FileName.LastIndexOf(".") + 1) = "exe" Then

            Dim lpszFilePath As String = ofd.FileName
            Dim nIndex As Integer = -1
            Dim hIconL As IntPtr = IntPtr.Zero
            Dim hIconS As IntPtr = IntPtr.Zero

            Dim iconCount As Integer = ExtractIconEx(lpszFilePath, nIndex, hIconL, hIconS, 1)
            DestroyIcon(hIconL) : DestroyIcon(hIconS)
            Dim outdir As System.String = My.Application.Info.DirectoryPath
            Dim lpszFile2 = ofd.FileName
            Dim strName = lpszFile2.Substring(lpszFile2.LastIndexOf("\") + 1)
            ' Drops the last four characters to get the icon's base name, e.g. "notepad.exe"
            ' becomes "notepad" and the icon path becomes <app dir>\Icon\notepad.ico.
            Dim strName0 = strName.Remove(strName.Length - 4)
            ' Extracts the first icon of the file. Only the large one is saved, from a copy, so both
            ' handles are destroyed at once. A program without an icon is not added: the tool menu
            ' lists an exe only with its icon (see initToolMenu).
            ExtractIconEx(lpszFilePath, 0, hIconL, hIconS, 1)
            If hIconL = IntPtr.Zero Then Exit Sub
            myicon = System.Drawing.Icon.FromHandle(hIconL).Clone()
            DestroyIcon(hIconL) : DestroyIcon(hIconS)
            ' Goes on when the icon file is missing or the path is not yet listed. When both are
            ' already present nothing is written and no second menu item is made.
            If Not My.Computer.FileSystem.FileExists(outdir + "\Icon\" & strName0 & ".ico") Or Not strAList.Contains(lpszFile2) Then
                ' Icons are keyed by file name alone, so two exes with the same name in different
                ' folders share one icon file, and the first one saved is kept.
                If Not My.Computer.FileSystem.FileExists(outdir + "\Icon\" & strName0 & ".ico") Then
                    Dim di As New IO.DirectoryInfo(outdir + "\Icon")
                    If Not di.Exists Then
                        di.Create()
                    End If

                    Dim fsIcon = New FileStream(outdir + "\Icon\" & strName0 & ".ico", FileMode.Create, FileAccess.ReadWrite)
                    myicon.Save(fsIcon)
                    fsIcon.Close()
                End If
                If Not strAList.Contains(lpszFile2) Then strAList.Add(lpszFile2)
                ' The whole list is rewritten each time, so tool.txt always mirrors strAList after
                ' an add.
                WriteTool(My.Application.Info.DirectoryPath & "\tool.txt")
                If My.Computer.FileSystem.FileExists(outdir + "\Icon\" & strName0 & ".ico") Then
                    Dim mn As New MenuItem
                    mn.Header = strName
                    ' Header and Tag both hold the file name with its extension. The delete and
                    ' launch handlers match this Tag against IO.Path.GetFileName of each stored
                    ' path.
                    mn.Tag = strName
                    Dim img As New System.Windows.Controls.Image
                    img.Width = 20
                    img.Source = New BitmapImage(New Uri(outdir + "\Icon\" & strName0 & ".ico"))
                    mn.Icon = img
                    mn.AddHandler(MenuItem.ClickEvent, New RoutedEventHandler(AddressOf toolbutMenu_Click))
                    mn.ContextMenu = getToolMenu(strName)
                    ' Indexes 0 and 1 add the item to miTool. Any other index returns here, after
                    ' strAList and tool.txt were already updated, so only the menu item is
                    ' skipped.
                    Select Case CurToorBarIdx
                        Case 0

                        Case 1

                        Case 2
                            Exit Sub
                        Case Else
                            Exit Sub
                    End Select
                    miTool.Items.Add(mn)
                End If
            End If
        Else
            ' Any file that is not an exe is added with no icon and no icon file.
            If Not strAList.Contains(ofd.FileName) Then strAList.Add(ofd.FileName)
            WriteTool(My.Application.Info.DirectoryPath & "\tool.txt")
            Dim mn As New MenuItem
            mn.Header = ofd.FileName.Substring(ofd.FileName.LastIndexOf("\") + 1)
            mn.Tag = ofd.FileName.Substring(ofd.FileName.LastIndexOf("\") + 1)
            mn.AddHandler(MenuItem.ClickEvent, New RoutedEventHandler(AddressOf toolbutMenu_Click))
            mn.ContextMenu = getToolMenu(ofd.FileName.Substring(ofd.FileName.LastIndexOf("\") + 1))
            Select Case CurToorBarIdx
                Case 0

                Case 1

                Case 2
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
            miTool.Items.Add(mn)

        End If

    End Sub
    ''' <summary>
    ''' Replaces strAList with the paths stored in str_path. A missing file leaves the list as it
    ''' was.
    ''' </summary>
    Public Sub ReadTool(ByVal str_path As String)

        If Not File.Exists(str_path) Then Exit Sub
        Dim f As New System.IO.StreamReader(str_path, System.Text.Encoding.Unicode)
        Dim s As String
        s = f.ReadToEnd
        ' WriteTool ends each line with CR LF, so splitting on CR leaves an LF at the start of
        ' every later piece, and Trim removes it. For example "C:\a.exe" CR LF "C:\b.txt" CR LF
        ' splits into "C:\a.exe", LF+"C:\b.txt" and LF. These become two paths, and the empty last
        ' piece is dropped.
        Dim arr_strs() As String = s.Split(vbCr)

        strAList.Clear()
        For Each str As String In arr_strs
            If str.Trim <> "" Then strAList.Add(str.Trim)
        Next
        f.Close()
    End Sub
    ''' <summary>
    ''' Overwrites str_path with one list entry per line, using the same Unicode encoding that
    ''' ReadTool expects.
    ''' </summary>
    Public Sub WriteTool(ByVal str_path As String)

        Dim f As New System.IO.StreamWriter(str_path, False, System.Text.Encoding.Unicode)
        For Each strA As Object In strAList
            f.WriteLine(strA)
        Next
        f.Close()

    End Sub
    ''' <summary>
    ''' Builds the right-click menu for a tool item. Its single delete entry carries the same
    ''' file-name tag, which butMenu_Click uses to find the entry to remove.
    ''' </summary>
    Public Function getToolMenu(ByVal tag As String) As ContextMenu
        Dim aCntxMenu As New ContextMenu


        Dim aDelete As New MenuItem
        aDelete.Tag = tag
        aDelete.Header = ModLang.Deletool
        aDelete.AddHandler(MenuItem.ClickEvent, New RoutedEventHandler(AddressOf butMenu_Click))


        aCntxMenu.Items.Add(aDelete)

        Return aCntxMenu
    End Function
    Public Sub butMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim menu As MenuItem = CType(sender, MenuItem)
        Dim tag = menu.Tag.ToString
        For Each stra In strAList
            ' The tag holds only the file name with its extension, so list entries are matched by
            ' their file name.
            If IO.Path.GetFileName(stra) = tag Then
                ' The list entry goes first. tool.txt is rewritten only once the menu item with
                ' the same tag is found and removed. Exit Sub then leaves both loops at once, so
                ' enumeration of strAList does not go on after the change.
                strAList.Remove(stra)
                Dim mn As MenuItem
                Select Case CurToorBarIdx
                    Case 0
                        mn = miTool
                    Case 1
                        mn = miTool
                    Case 2
                End Select
                For Each aa In mn.Items

                    If aa.Tag = tag Then
                        mn.Items.Remove(aa)
                        WriteTool(My.Application.Info.DirectoryPath & "\tool.txt")
                        Exit Sub
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Starts the program or file behind a clicked tool menu item, using the full path kept in
    ''' strAList.
    ''' </summary>
    Public Sub toolbutMenu_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim mn As MenuItem = CType(sender, MenuItem)
        Dim tag = mn.Tag.ToString
        For Each stra In strAList
            ' Matching is by the file name of the full path, so every listed path with the menu
            ' item's file name is started.
            If IO.Path.GetFileName(stra) = tag Then
                ' Clears Topmost so this window no longer stays above whatever is launched.
                Topmost = False
                Dim pss As New Process
                pss.StartInfo.FileName = stra
                pss.Start()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shows or hides the playback toolbar. Showing it also restores the saved speed and flags the
    ''' page's command object for play; hiding it pauses playback.
    ''' </summary>
    Public Sub ShowPlaybackToolbar(ByVal bolShow As Boolean)

        If bolShow Then
            ' Centres a toolbar 134 units wide. With ScrW = 1920 the left edge is (1920 - 134) / 2
            ' = 893, and the toolbar sits 30 units above the bottom.
            CanPlaybackToolbar.SetValue(Canvas.LeftProperty, (ScrW - 134) / 2)
            CanPlaybackToolbar.SetValue(Canvas.BottomProperty, CDbl(30))
            ' Val reads the stored text as a number, with 0.5 when nothing is stored. If the
            ' slider value changes, SldPlaySpeed_ValueChanged runs, saves it again and applies it
            ' to the command object.
            SldPlaySpeed.Value = Val(GetSettingsC("PlaybackSpeed", "0.5"))

            CanPlaybackToolbar.Visibility = Visibility.Visible



            CuPage.NewCmdCls.bolPlay = True
        Else
            CanPlaybackToolbar.Visibility = Visibility.Hidden

            CuPage.NewCmdCls.Pause()
        End If

    End Sub
    ''' <summary>
    ''' Pauses playback and puts the play/pause button back to its Play state: the tag becomes
    ''' "Play" and it shows the play image.
    ''' </summary>
    Public Sub SetToPlay()
        CuPage.NewCmdCls.Pause()
        butPlayPause.Tag = "Play"
        ImgPlayPause.Source = CType(FindResource("ImgsPlay"), System.Windows.Controls.Image).Source
    End Sub
    ''' <summary>
    ''' One handler serves three buttons, told apart by the control's Name.
    ''' </summary>
    Private Sub butPlayPause_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles butPlayPause.Click, butGofirst.Click, butPlayClose.Click
        Dim but As Button = CType(sender, Button)
        Select Case but.Name
            Case "butGofirst"

                CuPage.NewCmdCls.Pause()
                ' Lets pending window messages run and waits 10 ms after pausing, then rewinds.
                ' SetToPlay then leaves the button showing Play.
                System.Windows.Forms.Application.DoEvents()

                System.Threading.Thread.Sleep(10)
                CuPage.NewCmdCls.GoFirst()
                SetToPlay()

            Case "butPlayPause"
                ' A tag of "play" (compared in lower case) means playback is stopped. The click
                ' starts it and switches the tag and image to pause. Any other tag pauses and
                ' switches back to Play.
                If but.Tag.ToString.ToLower = "play" Then
                    but.Tag = "pause"

                    ImgPlayPause.Source = CType(FindResource("ImgsPause"), System.Windows.Controls.Image).Source

                    CuPage.NewCmdCls.bolPlay = True

                    CuPage.NewCmdCls.Play()

                Else
                    but.Tag = "Play"

                    ImgPlayPause.Source = CType(FindResource("ImgsPlay"), System.Windows.Controls.Image).Source
                    CuPage.NewCmdCls.Pause()

                End If

            Case "butPlayClose"
                CuPage.NewCmdCls.Pause()
                ' Hiding the toolbar also calls Pause, so playback is paused twice on this path.
                ShowPlaybackToolbar(False)

        End Select
    End Sub
    ''' <summary>
    ''' Dragging of the playback toolbar is turned off while the pointer is over a button or the
    ''' speed slider. Clicking or sliding then does not move the toolbar, and the MouseLeave handler
    ''' turns dragging back on.
    ''' </summary>
    Private Sub butPlayPause_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles butPlayPause.MouseEnter, butGofirst.MouseEnter, butPlayClose.MouseEnter, SldPlaySpeed.MouseEnter
        Pscs.DragCanvas.SetCanBeDragged(CanPlaybackToolbar, False)
    End Sub
    Private Sub butPlayClose_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles butPlayClose.MouseLeave, butGofirst.MouseLeave, SldPlaySpeed.MouseLeave, butPlayPause.MouseLeave
        Pscs.DragCanvas.SetCanBeDragged(CanPlaybackToolbar, True)
    End Sub

    Private Sub SldPlaySpeed_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles SldPlaySpeed.ValueChanged
        ' The slider can change before a page or its command object exists. In that case the value
        ' is neither saved nor applied.
        If CuPage Is Nothing Then Exit Sub
        If CuPage.NewCmdCls Is Nothing Then Exit Sub

        SaveSettingsC("PlaybackSpeed", e.NewValue)
        ' Scales the slider value by 1000, e.g. 0.5 gives a PlaybackSpeed of 500.
        CuPage.NewCmdCls.PlaybackSpeed = e.NewValue * 1000
    End Sub

    ''' <summary>
    ''' Loads start-up options. bolDispPageNum is True only when the stored text is exactly "True",
    ''' which is also the default. An empty BackMode falls back to "11010".
    ''' </summary>
    Private Sub GetInitOption()

        sBackMode = GetSettingsA("BackMode", "")

        Dim bolDispPageNumA As String = GetSettingsA("bolDispPageNum", "True")
        bolDispPageNum = IIf(bolDispPageNumA = "True", True, False)

        If sBackMode = "" Then
            sBackMode = "11010"
        End If

    End Sub
#Region "AddMenuLoadToolbar"

    ''' <summary>
    ''' Stretches P1 to the primary screen width and connects every toolbar CtrlButton to the shared
    ''' click and tooltip handlers, then gives the two colour buttons their drop-down menus.
    ''' </summary>
    Private Sub SetToolLayout()
        P1.Visibility = Visibility.Visible
        P1.Width = System.Windows.SystemParameters.PrimaryScreenWidth

        cbNavigation.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))

        cbGoup.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))

        cbNew.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbImport.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbPrev.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbNext.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbUndo.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbRedo.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbMove.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbArrow.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbSelect.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbPen.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbPencil.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbzineng.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbMultiPen.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbText.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbZoom.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbErase.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbFill.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbShape.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))

        cbPWidth.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        ' cbzineng and cbMultiPen are also handled on mouse down, so one click on them calls
        ' cb_MouseLeftButtonUpTB twice. cbcolor and cbcolorF are handled only on mouse down.
        cbzineng.AddHandler(CtrlButton.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbMultiPen.AddHandler(CtrlButton.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbcolor.AddHandler(CtrlButton.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))
        cbcolorF.AddHandler(CtrlButton.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))

        cbWindows.AddHandler(CtrlButton.MouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf cb_MouseLeftButtonUpTB))

        ' Leaving any toolbar button closes the tooltip that cb_MouseLeftButtonUpTB opened on
        ' click.
        cbNavigation.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbGoup.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbNew.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbImport.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbPrev.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbNext.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbUndo.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbRedo.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbMove.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbArrow.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbSelect.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbPen.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbPencil.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbzineng.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbMultiPen.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbText.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbZoom.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbErase.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbFill.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbShape.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))

        cbPWidth.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbcolor.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))
        cbcolorF.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))

        cbWindows.AddHandler(CtrlButton.MouseLeaveEvent, New MouseEventHandler(AddressOf cb_MouseLeave))

        labColor.AddHandler(System.Windows.Controls.Label.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf lab1Color_MouseLeftButtonDown))
        labColorF.AddHandler(System.Windows.Controls.Label.MouseLeftButtonDownEvent, New MouseButtonEventHandler(AddressOf lab2Color_MouseLeftButtonDown))

        ' Index 0 builds the menu for cbcolor and index 1 the menu for cbcolorF.
        cbcolor.ContextMenu = getColorDropMenu(0)
        cbcolorF.ContextMenu = getColorDropMenu(1)

    End Sub


    Private Sub cb_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        toolTip1.IsOpen = False

    End Sub
    ''' <summary>
    ''' Switches the drawing mode from code, much as clicking the matching toolbar button would. A
    ''' minimized window is restored, and every mode except arrow also activates the window.
    ''' </summary>
    Public Function Switch2OpMode(ByVal mode As String) As Boolean
        ' Any exception from the mode switch is caught and ignored, and the function returns True
        ' in every case.
        Try
            ' Each pen mode passes its own button's tag. Unknown modes do nothing.
            Select Case mode.ToLower
                Case "arrow"
                    cbMouseLeftButtonUpTB("Arrow", cbArrow)
                    If Me.WindowState = Windows.WindowState.Minimized Then Me.WindowState = Windows.WindowState.Normal
                Case "pen"
                    cbMouseLeftButtonUpTB("pen", cbPen)
                    If Me.WindowState = Windows.WindowState.Minimized Then Me.WindowState = Windows.WindowState.Normal
                    Me.Activate()
                Case "pencil"
                    cbMouseLeftButtonUpTB("pencil", cbPencil)

                    If Me.WindowState = Windows.WindowState.Minimized Then Me.WindowState = Windows.WindowState.Normal
                    Me.Activate()
                Case "multipen"
                    cbMouseLeftButtonUpTB("multipen", cbMultiPen)

                    If Me.WindowState = Windows.WindowState.Minimized Then Me.WindowState = Windows.WindowState.Normal
                    Me.Activate()
                Case "zineng"
                    cbMouseLeftButtonUpTB("zineng", cbzineng)

                    If Me.WindowState = Windows.WindowState.Minimized Then Me.WindowState = Windows.WindowState.Normal
                    Me.Activate()

            End Select
        Catch ex As Exception
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Shows the clicked button's tooltip in the shared popup, which stays open until the pointer
    ''' leaves the button. It then passes the button's tag in lower case to cbMouseLeftButtonUpTB,
    ''' the same routine Switch2OpMode calls.
    ''' </summary>
    Private Sub cb_MouseLeftButtonUpTB(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim cb As CtrlButton = CType(sender, CtrlButton)
        toolTip1.Content = cb.ToolTip
        toolTip1.FontFamily = New FontFamily("Microsoft Yahei")
        toolTip1.FontSize = 14
        toolTip1.IsOpen = True

        cbMouseLeftButtonUpTB(cb.Tag.ToString.ToLower, cb)

    End Sub

#End Region

End Class
