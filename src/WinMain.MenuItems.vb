' Runs the main window's menu and toolbar commands, chosen by a text tag: drawing tools,
' background modes, file handling, ink smoothing, language changes, helper programs and dialogs.
' DoMenuItem is the single entry point. Most cases act on the shared current page CuPage and on
' window-level fields such as strLang, bolEdited, ArrPages and OpenKeyB. Several cases pass the
' tag on unchanged to cbMouseLeftButtonUp. Language cases set strLang, store it with SaveSettingsC
' and hand the same value to Application.ChangeLanguage. The open and new cases ask about saving
' when bolEdited is set, and Cancel returns before anything is opened or replaced.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation
Imports System.Data
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Ports
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data.Common
Imports System.Windows.Media

Partial Public Class WinMain
    Inherits Window

#Region "Menu Definition Panel"

    ''' <summary>
    ''' Runs the menu action named by miTag. The tag is lowered once here, so callers may pass any
    ''' casing of the lower-case tags below. Any exception from an action is caught by the outer Try
    ''' and shown, and the remaining steps of that action are skipped.
    ''' </summary>
    Public Sub DoMenuItem(ByVal miTag As String)

        Try
            ' Drawing is switched off on the current page before any action runs, so an action
            ' never starts while bolDrawing is still set. The Nothing check lets page-independent
            ' actions, such as the dialogs and language changes, run with no page.
            If CuPage IsNot Nothing Then CuPage.bolDrawing = False

            ' A Nothing tag makes ToLower throw here, and the outer Catch shows the message.
            ' Select Case runs only the first Case whose list holds the tag, so a tag that appears
            ' in more than one Case only ever reaches the earlier one.
            Select Case miTag.ToLower

                Case "tooladmin"
                    AddTool()

                Case "tri45"
                    ' Each survey-tool case passes its own tag text unchanged to AddSurveyTool.
                    ' These cases use CuPage without a Nothing check, so with no current page the
                    ' call throws and the outer Catch shows the message.
                    CuPage.AddSurveyTool("tri45")

                Case "tri30"
                    CuPage.AddSurveyTool("tri30")

                Case "angle"
                    CuPage.AddSurveyTool("angle")

                Case "ruler"
                    CuPage.AddSurveyTool("ruler")

                Case "levelruler"
                    CuPage.AddSurveyTool("levelruler")

                Case "pageidx"
                    ' This case only reads IsShowPageIdx and never flips it, so the flag must
                    ' already hold the wanted state when "pageidx" is dispatched. Collapsed,
                    ' unlike Hidden, also gives up the bar's layout space.
                    If IsShowPageIdx Then
                        PageBar.Visibility = Windows.Visibility.Visible
                    Else
                        PageBar.Visibility = Windows.Visibility.Collapsed
                    End If

                Case "pictureidx"
                    ' Same rule as the page index: the visibility follows IsShowPicturePageIdx as
                    ' it stands, and this case does not change the flag.
                    If IsShowPicturePageIdx Then
                        PicturePage.Visibility = Windows.Visibility.Visible
                    Else
                        PicturePage.Visibility = Windows.Visibility.Collapsed
                    End If

                Case "cn"
                    ' The short tags cn, en and taiwan differ from the plain language-name cases
                    ' further down only in calling ModLang.SetWinLang(Me) on this window before
                    ' the choice is saved under the "language" key and passed to ChangeLanguage.
                    strLang = "chinese"     'change lang
                    Call ModLang.SetWinLang(Me)
                    SaveSettingsC("language", "chinese")
                    Call Application.ChangeLanguage(strLang)

                Case "en"
                    strLang = "english"     'change lang
                    Call ModLang.SetWinLang(Me)
                    SaveSettingsC("language", "english")
                    Call Application.ChangeLanguage(strLang)

                Case "taiwan"
                    strLang = "taiwan"     'change lang
                    Call ModLang.SetWinLang(Me)
                    SaveSettingsC("language", "taiwan")
                    Call Application.ChangeLanguage(strLang)
                Case "fill"
                    ' Fill, undo/redo, clipboard and shape tags are forwarded with the tag string
                    ' as sender and Nothing as event args. cbMouseLeftButtonUp must therefore pick
                    ' its action from the sender text alone, without reading the event args.
                    cbMouseLeftButtonUp(miTag, Nothing)

                Case "undo", "redo"
                    cbMouseLeftButtonUp(miTag, Nothing)

                Case "playback"
                    ' The playback toolbar is shown first. NewCmdCls is then rewound with GoFirst
                    ' before Play, so each playback starts from the beginning and not from where
                    ' an earlier one stopped.
                    ShowPlaybackToolbar(True)
                    CuPage.NewCmdCls.GoFirst()
                    CuPage.NewCmdCls.Play()

                Case "cut", "copy", "paste", "delete"
                    cbMouseLeftButtonUp(miTag, Nothing)

                Case "geoline", "georect", "geoelli", "square", "circler", "circled", "circle3", "triangle", "square", "paral", "coordinate", "polygon"
                    cbMouseLeftButtonUp(miTag, Nothing)

                Case "whitebackmode"
                    ' Each background case changes the mode first and then refreshes the mode
                    ' image. The refresh is skipped while CurToorBarIdx is 2, except in the
                    ' semi-transparent case, which calls setModeImg unconditionally.
                    ChangeBackMode(BgMode.BgWhite)
                    If CurToorBarIdx <> 2 Then setModeImg(BgMode.BgWhite)

                Case "semi_transpbackmode"
                    ChangeBackMode(BgMode.BgTransp_semi)
                    setModeImg(BgMode.BgTransp_semi)

                Case "transpbackmode"
                    ChangeBackMode(BgMode.BgTransp)
                    If CurToorBarIdx <> 2 Then setModeImg(BgMode.BgTransp)

                Case "blackbackmode"
                    ChangeBackMode(BgMode.BgBlack)
                    If CurToorBarIdx <> 2 Then setModeImg(BgMode.BgBlack)

                Case "imagebackmode"
                    ' BgPath is emptied before the mode change, so no earlier image path is
                    ' carried into the new image mode.
                    BgPath = ""
                    ChangeBackMode(BgMode.BgImage)
                    If CurToorBarIdx <> 2 Then setModeImg(BgMode.BgImage)

                Case "imagesbackmode"
                    ChangeBackMode(BgMode.bgImageS)
                    If CurToorBarIdx <> 2 Then setModeImg(BgMode.bgImageS)

                Case "othercolor"
                    ' The picker opens at white, in the current interface language. Owner = Me
                    ' keeps the modal dialog tied to the main window. Nothing changes unless
                    ' ShowDialog returns True.
                    Dim colorPicker As New Microsoft.Samples.CustomControls.ColorPickerDialog
                    colorPicker.strLang = strLang
                    colorPicker.StartingColor = Colors.White
                    colorPicker.Owner = Me
                    Dim bRes As Boolean = colorPicker.ShowDialog
                    If bRes = True Then
                        Dim selectColor As Color = colorPicker.SelectedColor
                        ' The picked colour is painted on myDrapCan0, and BackInkCan0 and the
                        ' window background are set to transparent, so only that colour is painted
                        ' as background.
                        CuPage.myDrapCan0.Background = New SolidColorBrush(selectColor)
                        CuPage.BackInkCan0.Background = Brushes.Transparent
                        Background = Brushes.Transparent
                    End If
                Case "insertlink"
                    CuPage.InsertLink()
                Case "minibar"
                    ' The mini bar is shown and made topmost before the main window hides, so some
                    ' window is always on screen. isMiniToolBar = 1 records that the mini-bar mode
                    ' is active.
                    MiniBar.Show()
                    MiniBar.Topmost = True
                    Me.Hide()
                    isMiniToolBar = 1
                    'BASIC-FUNCTION
                Case "float"
                Case "mask"
                    ' A new PageMaskH is built each time and replaces whatever MyFrame2 held, so
                    ' no mask state carries over from the last use.
                    Dim pm As New PageMaskH
                    MyFrame2.Content = pm
                    MyFrame2.Visibility = Windows.Visibility.Visible
                Case "option"
                    ' The options window gets a reference to this window through MWin, and
                    ' ShowDialog blocks until it closes.
                    Dim ops As New WinOption
                    ops.MWin = Me
                    ops.Topmost = True
                    ops.ShowDialog()
                Case "handwrite"

                Case "test"
                    ' XamlWriter serializes the whole myDrapCan0 tree to XAML text. The text is
                    ' shown first and then written to a fixed path, overwriting any file there. If
                    ' the write fails, the outer Catch reports it after the text has already been
                    ' shown.
                    Dim str As String = Windows.Markup.XamlWriter.Save(CuPage.myDrapCan0)
                    MessageBox.Show(str, OemInfo.AppTitle)

                    Dim sw As New StreamWriter("c:\abc.xaml")
                    sw.Write(str)
                    sw.Close()

                    'FILE
                Case "open"
                    ' Yes saves and then opens, and No opens without saving. Cancel leaves the
                    ' method, so the current document stays untouched. Any other result falls
                    ' through to OpenFile like No.
                    If bolEdited = True Then
                        Dim ask As Forms.DialogResult = MessageBox.Show(RES("OpenAskSave"), RES("SaveCaption"), MessageBoxButton.YesNoCancel)
                        Select Case ask
                            Case Forms.DialogResult.Yes
                                SaveFile("")
                            Case Forms.DialogResult.No

                            Case Forms.DialogResult.Cancel
                                Exit Sub
                            Case Forms.DialogResult.Abort
                            Case Forms.DialogResult.Ignore
                            Case Forms.DialogResult.Retry

                        End Select
                    End If

                    OpenFile("")

                Case "save"
                    SaveFile("")

                Case "saveas"
                    SaveAsFile()

                Case "export"
                    ExportFile()

                Case "savepicture"

                Case "new", "newdoc"
                    ' Same save prompt as "open". Only Cancel stops NewDocument from replacing the
                    ' current document.
                    If bolEdited = True Then
                        Dim ask As Forms.DialogResult = MessageBox.Show(RES("AskSave"), RES("SaveCaption"), MessageBoxButton.YesNoCancel)
                        Select Case ask
                            Case Forms.DialogResult.Yes
                                SaveFile("")  'Toolbar new under no save save-task.
                            Case Forms.DialogResult.No

                            Case Forms.DialogResult.Cancel
                                Exit Sub
                            Case Forms.DialogResult.Abort
                            Case Forms.DialogResult.Ignore
                            Case Forms.DialogResult.Retry

                        End Select
                    End If
                    NewDocument()
                Case "print"

                    ' Print and print preview act on the current page only. "printall" goes
                    ' through PrintAll instead.
                    CuPage.Print()

                Case "printshow"
                    CuPage.Printshow()

                Case "printall"
                    PrintAll()

                Case "repair"
                    ' Both menu checks are set every time, but the ink settings are changed only
                    ' when the current page's FitToCurve is off. So the pass over ArrPages runs
                    ' only when the current page is out of step with the request.
                    miRepair.IsChecked = True
                    miUnRepair.IsChecked = False
                    If CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False Then
                        CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True
                        CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = True
                        ' The loop variable is named CuPage and shadows the window's field inside
                        ' the loop. Each page in ArrPages gets the setting, while the field still
                        ' refers to the page set just above.
                        For Each CuPage As PageNormal In ArrPages

                            CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True
                            CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = True
                            ' Children are Object, and DefaultDrawingAttributes is reached by late
                            ' binding. Matching is by type name, so only InkCanImage and
                            ' InkCanVideo are changed, and renaming either class would make them
                            ' be skipped without any error.
                            For Each ox As Object In CuPage.myDrapCan0.Children
                                Dim stype As String = ox.GetType.Name
                                If stype = "InkCanImage" OrElse stype = "InkCanVideo" Then
                                    ox.DefaultDrawingAttributes.FitToCurve = True
                                    ox.DefaultDrawingAttributes.IgnorePressure = True
                                End If
                            Next

                        Next
                    End If

                Case "unrepair"
                    ' Mirror of "repair": it runs only when the current page's FitToCurve is on,
                    ' and it turns curve fitting off and pressure back on across ArrPages and
                    ' their image and video ink children.
                    miRepair.IsChecked = False
                    miUnRepair.IsChecked = True
                    If CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True Then
                        CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                        CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                        For Each CuPage As PageNormal In ArrPages
                            CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                            CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                            For Each ox As Object In CuPage.myDrapCan0.Children
                                Dim stype As String = ox.GetType.Name
                                If stype = "InkCanImage" OrElse stype = "InkCanVideo" Then
                                    ox.DefaultDrawingAttributes.FitToCurve = False
                                    ox.DefaultDrawingAttributes.IgnorePressure = False
                                End If
                            Next
                        Next
                    End If

                    'BASIC-HELP
                Case "register"
                    ' The registration window is made topmost before ShowDialog, so it stays above
                    ' the main window while it blocks.
                    Dim reg As New WinReg
                    reg.Topmost = True
                    reg.ShowDialog()
                Case "about"
                    Dim ab As New WVisionControl
                    ab.ShowDialog()
                Case "exit"
                    EndMe()

                Case "selectall"
                    ' Every stroke on ActInkCan is selected at once by passing its whole Strokes
                    ' collection.
                    CuPage.ActInkCan.Select(CuPage.ActInkCan.Strokes)
                Case "clear"
                    CuPage.ClearPage()
                Case "backpicture"
                    setBackPicture("")
                Case "magnifier"
                    ' Magnifier and spotlight share SldZoom. Its Tag is switched between "zoom"
                    ' and "light", and the group header text comes from RES. CanExit is shown so
                    ' the mode can be left.
                    SetOpMode(opMode.Magnifier)
                    SldZoom.Tag = "zoom" : grpZoom.Header = RES("ZoomOutIn")
                    CanExit.Visibility = Windows.Visibility.Visible
                Case "spotlight"
                    SetOpMode(opMode.Spotlight)
                    SldZoom.Tag = "light" : grpZoom.Header = RES("Brightness")
                    CanExit.Visibility = Windows.Visibility.Visible
                Case "scrcut"
                    ' The window is hidden while MyFrame3 is sized to the screen (ScrW by ScrH)
                    ' and loaded, then shown again. oScrCut is created once and reused, and
                    ' IniPage runs on every use to reset it.
                    Me.Visibility = Windows.Visibility.Hidden
                    MyFrame3.Width = ScrW
                    MyFrame3.Height = ScrH
                    If oScrCut Is Nothing Then oScrCut = New Page1
                    Call oScrCut.IniPage()
                    MyFrame3.Content = oScrCut
                    MyFrame3.Visibility = Windows.Visibility.Visible
                    Me.Visibility = Windows.Visibility.Visible
                    ' Esc reaches the page only once it is shown in the frame.
                    Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.ContextIdle, New Action(Sub() oScrCut.Focus()))
                Case "video"
                    ShowVideo()
                Case "videocap"
                    ShowVideoCap()
                Case "clock"
                    ShowClock(True)
                Case "ppt"
                    ShowPPTbar(True)
                Case "screenshot"
                    DoScreenShot()

                Case "osk"
                    InvokeKeyBoard()

                Case "calc"
                    ' The calculator path depends on the OS. Any WinOS value not listed below
                    ' starts nothing.
                    Dim os = ModMain.getOsName()

                    Select Case os
                        Case WinOS.WinXp, WinOS.Win2003
                            Dim applicationName As String
                            applicationName = System.Environment.SystemDirectory & "\calc.exe"

                            Dim ProcList As Process() = Process.GetProcessesByName("calc")
                            ' When a calc process is already running, nothing is started or moved.
                            If ProcList.Length > 0 Then     '一定要删除该计算器程序进程，否则无法准确定位

                            Else
                                Try
                                    ' The existence check uses the full system path, while
                                    ' Process.Start launches by the bare name, which the shell
                                    ' resolves on its own search path.
                                    If My.Computer.FileSystem.FileExists(applicationName) Then
                                        Dim p As Process = Process.Start("calc.EXE")
                                        ' MainWindowHandle stays IntPtr.Zero until the new process
                                        ' has created its window. Refresh re-reads the process
                                        ' data on each turn, so the loop ends once that window
                                        ' exists and SetWindowPos gets a real handle.
                                        While p.MainWindowHandle = IntPtr.Zero
                                            p.Refresh()
                                        End While

                                        API.SetWindowPos(p.MainWindowHandle, -1, 200, 200, 550, 200, 3)
                                    Else
                                    End If
                                Catch ex As Exception
                                    ' The exception text has "Paintshow" replaced by
                                    ' OemInfo.AppTitle before it is shown, and the same is done in
                                    ' the other helper-launch handlers below.
                                    MessageBox.Show(ex.ToString.Replace("Paintshow", OemInfo.AppTitle), OemInfo.AppTitle)
                                End Try
                            End If
                        Case WinOS.Vista, WinOS.Win2008, WinOS.Win7, WinOS.Win8
                            Dim applicationName As String
                            applicationName = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
                            ' On these systems the ink calculator under Program Files is tried
                            ' first. It is started without waiting for a window or positioning it.
                            applicationName = applicationName & "\Common Files\microsoft shared\ink\calc.exe"

                            Dim ProcList As Process() = Process.GetProcessesByName("calc")
                            If ProcList.Length > 0 Then     '一定要删除该计算器程序进程，否则无法准确定位

                            Else
                                If My.Computer.FileSystem.FileExists(applicationName) Then
                                    Dim p As New Process
                                    p = Process.Start(applicationName)
                                Else
                                    ' If the ink calculator is missing, this branch falls back to
                                    ' the system calculator with the same wait-and-position steps
                                    ' as the XP branch.
                                    Dim applicationName2 As String
                                    applicationName2 = System.Environment.SystemDirectory & "\calc.exe"
                                    Try
                                        If My.Computer.FileSystem.FileExists(applicationName2) Then
                                            Dim p As Process = Process.Start("calc.EXE")
                                            While p.MainWindowHandle = IntPtr.Zero
                                                p.Refresh()
                                            End While

                                            API.SetWindowPos(p.MainWindowHandle, -1, 200, 200, 550, 200, 3)
                                        Else
                                        End If
                                    Catch ex As Exception
                                        MessageBox.Show(ex.ToString.Replace("Paintshow", OemInfo.AppTitle), OemInfo.AppTitle)
                                    End Try
                                End If
                            End If

                    End Select

                Case "write"
                    Try
                        ' A running helper is left as it is.
                        Dim ProcList As Process() = Process.GetProcessesByName("hsxls")
                        If ProcList.Length > 0 Then

                        Else
                            ' hsxls is started from the application folder with no window and all
                            ' three standard streams redirected. UseShellExecute must be False for
                            ' redirection to be allowed. Any failure, including a missing
                            ' executable, shows the fixed message below.
                            Dim myprocess As Process = New Process()
                            myprocess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\hsxls.exe"
                            myprocess.StartInfo.UseShellExecute = False
                            myprocess.StartInfo.RedirectStandardInput = True
                            myprocess.StartInfo.RedirectStandardOutput = True
                            myprocess.StartInfo.RedirectStandardError = True
                            myprocess.StartInfo.CreateNoWindow = True
                            myprocess.Start()
                        End If

                    Catch ex As Exception
                        MessageBox.Show("Please check whether installation handwritten software.", OemInfo.AppTitle)
                    End Try

                Case "recond"
                    Try
                        ' Same launch pattern as "write", for tbRecorder. It starts only when no
                        ' tbRecorder process is running, and failures show the exception text.
                        Dim ProcList As Process() = Process.GetProcessesByName("tbRecorder")
                        If ProcList.Length > 0 Then

                        Else
                            Dim myprocess As Process = New Process()
                            myprocess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\tbRecorder.exe"
                            myprocess.StartInfo.UseShellExecute = False
                            myprocess.StartInfo.RedirectStandardInput = True
                            myprocess.StartInfo.RedirectStandardOutput = True
                            myprocess.StartInfo.RedirectStandardError = True
                            myprocess.StartInfo.CreateNoWindow = True
                            myprocess.Start()
                        End If

                    Catch ex As Exception
                        'Cannot open window's Toolbar recorder
                        MessageBox.Show(ex.ToString.Replace("Paintshow", OemInfo.AppTitle), OemInfo.AppTitle)
                    End Try

                    'change skin function
                Case "defaultskin", "redskin"

                Case "setup"

                    Dim dir As System.Collections.Hashtable
                    ' GetSystemSet returns the stored settings as a Hashtable keyed by names such
                    ' as "Language", "PenT", "PenC", "PenW", "StartP" and "FilePath". The dialog
                    ' is filled from it before it is shown.
                    dir = GetSystemSet()

                    Dim exampleWin As New setup     'show setup window
                    ' strLang is lowered before matching, so "Korean" and "Vietnamese", as stored
                    ' by the later language cases, still check RBKO and RBVNESE. A language with
                    ' no case here, such as "french", leaves the radio buttons as the dialog sets
                    ' them.
                    Select Case strLang.ToLower
                        Case "english"
                            exampleWin.RBEN.IsChecked = True
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False

                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False

                            exampleWin.RBVNESE.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False
                        Case "croatian"
                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = True
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBCN.IsChecked = False

                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "thai"
                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = True
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False

                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "russian"
                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = True
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "polish"
                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = True
                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "chinese"

                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False

                            exampleWin.RBCN.IsChecked = True
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "taiwan"

                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False

                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = True
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "korean"

                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = True
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "spanish"

                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = True
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = False

                        Case "vietnamese"

                            exampleWin.RBEN.IsChecked = False
                            exampleWin.RBCroatian.IsChecked = False
                            exampleWin.RBThai.IsChecked = False
                            exampleWin.RBRussian.IsChecked = False
                            exampleWin.RBPolish.IsChecked = False
                            exampleWin.RBCN.IsChecked = False
                            exampleWin.RBSpanish.IsChecked = False
                            exampleWin.RBTaiWan.IsChecked = False
                            exampleWin.RBKO.IsChecked = False
                            exampleWin.RBVNESE.IsChecked = True
                    End Select

                    ' The repair choice shown in the dialog comes from the current page's
                    ' FitToCurve, not from the stored settings.
                    If CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve = True Then
                        exampleWin.RBRepair.IsChecked = True
                    Else
                        exampleWin.RBUnRepair.IsChecked = True
                    End If
                    ModLang.InitLang(exampleWin, dir.Item("Language"))


                    exampleWin.CB_KeyB.IsChecked = OpenKeyB
                    ' Combo indexes are the stored values minus one. A stored PenT of 1 selects
                    ' index 0. A missing key gives CInt(Nothing) = 0, so the index is -1, meaning
                    ' no selection.
                    exampleWin.CB_PenT.SelectedIndex = CInt(dir.Item("PenT")) - 1
                    ' The stored pen colour text is parsed with ColorConverter. Text it cannot
                    ' parse throws before the dialog opens, and the outer Catch shows the message.
                    exampleWin.LB_PenC1.Background = New SolidColorBrush(ColorConverter.ConvertFromString(dir.Item("PenC")))
                    exampleWin.CB_PenW.SelectedIndex = CInt(dir.Item("PenW")) - 1


                    exampleWin.CB_Page.SelectedIndex = CInt(dir.Item("StartP")) - 1
                    exampleWin.TB_Pic.Text = dir.Item("FilePath")


                    ' Only a True dialog result applies anything. Closing the dialog any other way
                    ' leaves the method with all settings unchanged.
                    If exampleWin.ShowDialog = True Then

                        ' The radio buttons are read in a fixed order. The final Else gives
                        ' "spanish" whenever none of the earlier ones is checked.
                        If exampleWin.RBEN.IsChecked = True Then
                            strLang = "english"
                        ElseIf exampleWin.RBCroatian.IsChecked = True Then
                            strLang = "croatian"
                        ElseIf exampleWin.RBThai.IsChecked = True Then
                            strLang = "thai"
                        ElseIf exampleWin.RBRussian.IsChecked = True Then
                            strLang = "russian"
                        ElseIf exampleWin.RBPolish.IsChecked = True Then
                            strLang = "polish"
                        ElseIf exampleWin.RBCN.IsChecked = True Then
                            strLang = "chinese"
                        ElseIf exampleWin.RBTaiWan.IsChecked = True Then
                            strLang = "taiwan"
                        ElseIf exampleWin.RBKO.IsChecked = True Then
                            strLang = "korean"
                        ElseIf exampleWin.RBVNESE.IsChecked = True Then
                            strLang = "vietnamese"
                        Else
                            strLang = "spanish"
                        End If

                        ' RepairS and OpenKeyB take the dialog's choices before SetSetup applies
                        ' them, and the same values are then stored by SaveSystemSet.
                        RepairS = exampleWin.RBRepair.IsChecked
                        OpenKeyB = exampleWin.CB_KeyB.IsChecked
                        SetSetup(strLang, RepairS, OpenKeyB)
                        ' visualHost is taken out before it is inserted again, because a visual
                        ' can have only one parent. Inserting at index 0 puts it first among the
                        ' children, so later children draw over it.
                        If HardwareNotFound = True Then
                            CuPage.myDrapCan0.Children.Remove(CuPage.visualHost)
                            ' The watermark points are shifted against the canvas's own Left and
                            ' Top, which CInt first rounds to whole numbers. With Left 10 and Top
                            ' 5, the three points are (30, 15), (30, 55) and (30, 85).
                            Dim WaterMarkPoint0 As New Windows.Point(CDbl(40 - CInt(Canvas.GetLeft(CuPage.myDrapCan0))), CDbl(20 - CInt(Canvas.GetTop(CuPage.myDrapCan0))))
                            Dim WaterMarkPoint1 As New Windows.Point(CDbl(40 - CInt(Canvas.GetLeft(CuPage.myDrapCan0))), CDbl(60 - CInt(Canvas.GetTop(CuPage.myDrapCan0))))
                            Dim WaterMarkPoint2 As New Windows.Point(CDbl(40 - CInt(Canvas.GetLeft(CuPage.myDrapCan0))), CDbl(90 - CInt(Canvas.GetTop(CuPage.myDrapCan0))))
                            CuPage.visualHost.ShowWaterMarkInfo(WaterMarkPoint0, WaterMarkPoint1, WaterMarkPoint2)
                            CuPage.myDrapCan0.Children.Insert(0, CuPage.visualHost)
                        End If
                        ' Both colour drop menus are rebuilt after SetSetup, with argument 0 for
                        ' cbcolor and 1 for cbcolorF.
                        cbcolor.ContextMenu = getColorDropMenu(0)
                        cbcolorF.ContextMenu = getColorDropMenu(1)


                        ' Indexes are stored plus one, reversing the minus one used when filling
                        ' the dialog. The brush is stored in its text form, which ColorConverter
                        ' parses on the next setup. The picture path is trimmed.
                        SaveSystemSet(strLang, RepairS, OpenKeyB, exampleWin.CB_PenW.SelectedIndex + 1, exampleWin.LB_PenC1.Background.ToString, exampleWin.CB_PenT.SelectedIndex + 1, (exampleWin.CB_Page.SelectedIndex + 1), exampleWin.TB_Pic.Text.Trim())
                    Else
                        Exit Sub
                    End If
                    ' Exit Select leaves the Select. Since nothing follows it in the method, the
                    ' effect is the same as ending the case.
                    Exit Select

                Case "pep"

                    ' "pep" and "ce100" each open a fixed web address through the shell's default
                    ' handler, with no error handling of their own beyond the outer Catch.
                    Process.Start("http://www.pep.com.cn/")

                Case "ce100"
                    Process.Start("http://down.ce100.com/")

                Case "english"
                    ' The plain language-name cases only store the choice and call ChangeLanguage.
                    ' Unlike cn, en and taiwan, they do not call ModLang.SetWinLang.
                    strLang = "english"             'change lang
                    SaveSettingsC("language", "english")
                    Call Application.ChangeLanguage(strLang)

                Case "croatian"
                    strLang = "croatian"             'change lang

                    SaveSettingsC("language", "croatian")
                    Call Application.ChangeLanguage(strLang)
                Case "thai"
                    strLang = "thai"             'change lang
                    SaveSettingsC("language", "thai")
                    Call Application.ChangeLanguage(strLang)

                Case "chinese"
                    strLang = "chinese"     'change lang
                    SaveSettingsC("language", "chinese")
                    Call Application.ChangeLanguage(strLang)

                Case "taiwan"
                    strLang = "taiwan"     'change lang
                    SaveSettingsC("language", "taiwan")
                    Call Application.ChangeLanguage(strLang)
                Case "spanish"
                    strLang = "spanish"             'change lang

                    SaveSettingsC("language", "spanish")
                    Call Application.ChangeLanguage(strLang)
                Case "french"
                    strLang = "french"             'change lang
                    SaveSettingsC("language", "french")
                    Call Application.ChangeLanguage(strLang)

                Case "japanese"
                    strLang = "japanese"             'change lang
                    SaveSettingsC("language", "japanese")
                    Call Application.ChangeLanguage(strLang)

                Case "german"
                    strLang = "german"             'change lang
                    SaveSettingsC("language", "german")
                    Call Application.ChangeLanguage(strLang)

                Case "korean"
                    ' Korean and Vietnamese are stored capitalized. The setup case matches on the
                    ' lowered strLang, so both casings are found there.
                    strLang = "Korean"             'change lang
                    SaveSettingsC("language", "Korean")
                    Call Application.ChangeLanguage(strLang)

                Case "vietnamese"       'vietnamese language UI change
                    strLang = "Vietnamese"             'change lang
                    SaveSettingsC("language", "Vietnamese")
                    Call Application.ChangeLanguage(strLang)


            End Select
        Catch ex As Exception
            ' Only ex.Message is shown here, without the stack trace, and the failing action's
            ' remaining steps are not run.
            MessageBox.Show(ex.Message, OemInfo.AppTitle)
        End Try
    End Sub
#End Region

End Class
