' Handles toolbar and menu clicks for the main window in one part of the partial WinMain class.
' cbMouseLeftButtonUpTB takes a button tag and opens the width and colour drop-downs directly. For
' drawing tools it moves the page out of a fully transparent background, hands the tag to
' cbMouseLeftButtonUp and then focuses the clicked button. MenuItem_ClickTB handles the
' page-number toggles and the user-profile menu. It builds the per-user items at run time with
' tags it later parses back, and stores profiles in UserInfo.xml in the application directory.
' Each menu click that does not throw ends in DoMenuItem with the item's tag, and the two label
' handlers reuse the colour-button path.
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Animation
Imports System.Windows.Interop
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Imaging
Imports System.Windows.Ink
Imports System.Data.OleDb
Imports System.CodeDom.Compiler
Imports Microsoft.Win32

Partial Public Class WinMain

    Inherits System.Windows.Window



    ''' <summary>
    ''' Tags are compared in lower case, so callers may pass any casing. Three Select blocks run in
    ''' order: the first runs before the shared handler, and the other two run only when a button
    ''' object is given. Any exception leaves the method without a message.
    ''' </summary>
    Private Sub cbMouseLeftButtonUpTB(ByVal cbTag As String, Optional ByVal cb As CtrlButton = Nothing)
        Try
            Select Case cbTag.ToLower

                ''打开颜色菜单

                Case "pwidth"
                    ' The width and colour tags only open the button's drop-down and return before
                    ' cbMouseLeftButtonUp. They never change the tool or the focused button.
                    cbPWidth.ContextMenu.IsOpen = True
                    Exit Sub
                Case "color"
                    cbcolor.ContextMenu.IsOpen = True
                    Exit Sub
                Case "colorf"
                    cbcolorF.ContextMenu.IsOpen = True
                    Exit Sub

                ' For drawing, shape and display-mode tags, the frame is shown and a fully
                ' transparent page is switched by setting the property directly, before the shared
                ' handler runs. For example, tag "rect" on a BgTransp page leaves CuBgMode =
                ' BgTransp_semi.
                Case "fill", "textbox", "import", "pen", "pencil", "figure", "line", "rect", "elli", "penhl", "geo", "pointer", "geoline", "georect", "geoelli", "circler", "circled", "circle3", "paral", "triangle", "square", "coordinate", "polygon", "magnifier", "spotlight", "modetranpr_semi", "modeblack", "modewhite", "modeimg"
                    MyFrame1.Visibility = Windows.Visibility.Visible
                    If CuPage.CuBgMode = ModMain.BgMode.BgTransp Then
                        CuPage.CuBgMode = ModMain.BgMode.BgTransp_semi
                    End If
                    tbPages.Foreground = Brushes.White
                Case Else
            End Select

            ' This runs with no button for every tag that gets this far, even when cb is Nothing.
            ' Only the steps below need cb.
            cbMouseLeftButtonUp(cbTag, Nothing)
            If cb Is Nothing Then Exit Sub

            ' Any click that comes with a button drops out of magnifier or spotlight mode into
            ' Arrow. This check runs after cbMouseLeftButtonUp, so it sees the mode as that call
            ' left it.
            If CuMode = ModMain.opMode.Magnifier Or CuMode = ModMain.opMode.Spotlight Then
                SetOpMode(ModMain.opMode.Arrow)
            End If

            Select Case cbTag.ToLower

                ' Pen, eraser and selection tags go through ChangeBackMode instead of the direct
                ' property set above. A page already made semi-transparent by the first block is
                ' not changed again here.
                Case "pen", "pencil", "zineng", "multipen", "figure", "penhl", "elli", "rect", "curl", "erasepoint", "eraseobject", "erasestroke", "line", "selection"
                    MyFrame1.Visibility = Windows.Visibility.Visible
                    If CuPage.CuBgMode = ModMain.BgMode.BgTransp Then
                        ChangeBackMode(ModMain.BgMode.BgTransp_semi)
                    End If
            End Select

            ' This block reads the button's own Tag, not cbTag, so the two can differ. A
            ' "screenshot" button matches no focus action and leaves the focus as it was.
            Select Case cb.Tag.ToString.ToLower

                Case "screenshot"

                Case "fill", "textbox", "geo", "pointer", "geoline", "georect", "geoelli", "circler", "circled", "circle3", "paral", "triangle", "square", "coordinate", "polygon", "arrow", "selection", "pen", "pencil", "zineng", "multipen", "figure", "penhl", "line", "rect", "elli", "erasepoint", "erasestroke", "eraseobject", "scxzoom", "rotation", "zoom", "curl", "spotlight", "magnifier", "move"
                    FocusButton(cb)



                    ' mCurDownBtn keeps the last tool button that received focus.
                    mCurDownBtn = cb
            End Select
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Handles every menu item wired to it, including the per-user items created below, by
    ''' switching on the item's Tag in lower case.
    ''' </summary>
    Private Sub MenuItem_ClickTB(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Every exception is shown; a failure in a case also skips DoMenuItem at the end.
        Try
            Dim mi As MenuItem = DirectCast(sender, MenuItem)

            Select Case mi.Tag.ToString.ToLower

                Case "pageidx"
                    ' Each of the two display flags simply mirrors the item's check state at the
                    ' time of the click.
                    If mi.IsChecked Then
                        IsShowPageIdx = True
                    Else
                        IsShowPageIdx = False
                    End If


                Case "pictureidx"
                    If mi.IsChecked Then
                        IsShowPicturePageIdx = True
                    Else
                        IsShowPicturePageIdx = False
                    End If

                Case "newuser"
                    Dim uNewUser As New NewUser
                    uNewUser.Title = RES("AddUser")
                    uNewUser.TBUserName.Focus()
                    uNewUser.Topmost = True
                    ' The on-screen keyboard is requested before ShowDialog because the dialog is
                    ' modal and blocks this method until it closes.
                    If OpenKeyB Then
                        DoMenuItem("osk")
                    End If

                    Dim dlgRes As Boolean? = uNewUser.ShowDialog()

                    ' A Nothing dialog result counts as False here, so only an accepted dialog
                    ' creates the user.
                    If dlgRes Then
                        ' The name is trimmed. Each of the 22 check boxes maps to one permission
                        ' in a fixed order, ChB1 to NewPage through ChB22 to MultiPen, and the
                        ' edit case below uses the same mapping in both directions.
                        Dim ui As New UserInfo(uNewUser.TBUserName.Text.Trim)
                        ui.NewPage = uNewUser.ChB1.IsChecked
                        ui.PrevPage = uNewUser.ChB2.IsChecked
                        ui.NextPage = uNewUser.ChB3.IsChecked
                        ui.Pen = uNewUser.ChB4.IsChecked
                        ui.SoftPen = uNewUser.ChB5.IsChecked
                        ui.SmartPen = uNewUser.ChB6.IsChecked
                        ui.Shape = uNewUser.ChB7.IsChecked
                        ui.Video = uNewUser.ChB8.IsChecked
                        ui.Text = uNewUser.ChB9.IsChecked
                        ui.Fill = uNewUser.ChB10.IsChecked
                        ui.SelStroke = uNewUser.ChB11.IsChecked
                        ui.SelObj = uNewUser.ChB12.IsChecked
                        ui.Rotate = uNewUser.ChB13.IsChecked
                        ui.PenColor = uNewUser.ChB14.IsChecked
                        ui.FillColor = uNewUser.ChB15.IsChecked
                        ui.PenWidth = uNewUser.ChB16.IsChecked
                        ui.Earse = uNewUser.ChB17.IsChecked
                        ui.Undo = uNewUser.ChB18.IsChecked
                        ui.Redo = uNewUser.ChB19.IsChecked
                        ui.Move = uNewUser.ChB20.IsChecked
                        ui.GoBack = uNewUser.ChB21.IsChecked
                        ui.MultiPen = uNewUser.ChB22.IsChecked

                        ' The menu is built only when AddUser reports success, so a failed add
                        ' leaves the menu unchanged.
                        If AddUser(ui, My.Application.Info.DirectoryPath & "\UserInfo.xml") Then
                            Dim menu As New MenuItem
                            menu.Tag = "User"
                            menu.Header = ui.UserName
                            AddHandler menu.Click, AddressOf MenuItem_ClickTB

                            ' Builds three child items whose Tag is a seven-character prefix plus
                            ' the user name. For example, "UserDel" & "abc" gives "UserDelabc",
                            ' which Case Else splits back at character 7.
                            For i As Int16 = 0 To 2

                                Dim miUser As New MenuItem
                                If i = 0 Then
                                    miUser.Tag = "UserSel" & ui.UserName
                                    miUser.Header = RES("SelectUser")

                                ElseIf i = 1 Then
                                    miUser.Tag = "UserEdt" & ui.UserName
                                    miUser.Header = RES("EditUser")
                                ElseIf i = 2 Then
                                    miUser.Tag = "UserDel" & ui.UserName
                                    miUser.Header = RES("DelectUser")
                                End If
                                miUser.IsCheckable = False
                                AddHandler miUser.Click, AddressOf MenuItem_ClickTB
                                menu.Items.Add(miUser)
                            Next

                            Me.miUserManage.Items.Add(menu)
                        End If
                    End If

                Case "deaultuser"
                    For Each uM As Object In Me.miUserManage.Items
                        ' Only items tagged "User" are unchecked; this item is then checked, and
                        ' the toolbar is set with no profile and mode 0.
                        If DirectCast(uM, MenuItem).Tag = "User" Then
                            DirectCast(uM, MenuItem).IsChecked = False
                        End If
                    Next

                    mi.IsChecked = True
                    SetUserTB(Nothing, 0)


                Case Else
                    Dim miTag As String = mi.Tag
                    ' A tag shorter than eight characters cannot hold a prefix and a name, so it
                    ' goes straight to DoMenuItem. This also keeps Substring from failing on short
                    ' tags.
                    If miTag.Length < 8 Then GoTo L
                    Dim tagPrefix, strUser As String
                    ' Example: "UserSelabc" gives tagPrefix "UserSel" and strUser "abc"; a name is at
                    ' least one character.
                    tagPrefix = miTag.Substring(0, 7)
                    strUser = miTag.Substring(7, miTag.Length - 7)
                    ' The prefix match ignores case, but strUser keeps the tag's own casing for
                    ' the lookups in UserInfo.xml.
                    Select Case tagPrefix.ToLower
                        Case "usersel"
                            Dim selUser As UserInfo = LoadUserInfo(strUser, My.Application.Info.DirectoryPath & "\UserInfo.xml")

                            For Each uM As Object In Me.miUserManage.Items

                                ' Every item in the user menu is unchecked, the default-user item
                                ' included, before the chosen user's parent menu is checked.
                                DirectCast(uM, MenuItem).IsChecked = False

                            Next

                            DirectCast(mi.Parent, MenuItem).IsChecked = True
                            SetUserTB(selUser, 1)
                        Case "useredt"
                            Dim ui As UserInfo = LoadUserInfo(strUser, My.Application.Info.DirectoryPath & "\UserInfo.xml")

                            Dim uNewUser As New NewUser
                            uNewUser.Title = RES("EditUser")
                            uNewUser.TBUserName.Text = strUser
                            ' The name is what the menu tags and LoadUserInfo use to find this
                            ' profile, so it stays fixed while editing.
                            uNewUser.TBUserName.IsReadOnly = True
                            uNewUser.ChB1.IsChecked = ui.NewPage
                            uNewUser.ChB2.IsChecked = ui.PrevPage
                            uNewUser.ChB3.IsChecked = ui.NextPage
                            uNewUser.ChB4.IsChecked = ui.Pen
                            uNewUser.ChB5.IsChecked = ui.SoftPen
                            uNewUser.ChB6.IsChecked = ui.SmartPen
                            uNewUser.ChB7.IsChecked = ui.Shape
                            uNewUser.ChB8.IsChecked = ui.Video
                            uNewUser.ChB9.IsChecked = ui.Text
                            uNewUser.ChB10.IsChecked = ui.Fill
                            uNewUser.ChB11.IsChecked = ui.SelStroke
                            uNewUser.ChB12.IsChecked = ui.SelObj
                            uNewUser.ChB13.IsChecked = ui.Rotate
                            uNewUser.ChB14.IsChecked = ui.PenColor
                            uNewUser.ChB15.IsChecked = ui.FillColor
                            uNewUser.ChB16.IsChecked = ui.PenWidth
                            uNewUser.ChB17.IsChecked = ui.Earse
                            uNewUser.ChB18.IsChecked = ui.Undo
                            uNewUser.ChB19.IsChecked = ui.Redo
                            uNewUser.ChB20.IsChecked = ui.Move
                            uNewUser.ChB21.IsChecked = ui.GoBack
                            uNewUser.ChB22.IsChecked = ui.MultiPen
                            uNewUser.Topmost = True
                            Dim dlgRes As Boolean? = uNewUser.ShowDialog


                            If dlgRes Then
                                ui.NewPage = uNewUser.ChB1.IsChecked
                                ui.PrevPage = uNewUser.ChB2.IsChecked
                                ui.NextPage = uNewUser.ChB3.IsChecked
                                ui.Pen = uNewUser.ChB4.IsChecked
                                ui.SoftPen = uNewUser.ChB5.IsChecked
                                ui.SmartPen = uNewUser.ChB6.IsChecked
                                ui.Shape = uNewUser.ChB7.IsChecked
                                ui.Video = uNewUser.ChB8.IsChecked
                                ui.Text = uNewUser.ChB9.IsChecked
                                ui.Fill = uNewUser.ChB10.IsChecked
                                ui.SelStroke = uNewUser.ChB11.IsChecked
                                ui.SelObj = uNewUser.ChB12.IsChecked
                                ui.Rotate = uNewUser.ChB13.IsChecked
                                ui.PenColor = uNewUser.ChB14.IsChecked
                                ui.FillColor = uNewUser.ChB15.IsChecked
                                ui.PenWidth = uNewUser.ChB16.IsChecked
                                ui.Earse = uNewUser.ChB17.IsChecked
                                ui.Undo = uNewUser.ChB18.IsChecked
                                ui.Redo = uNewUser.ChB19.IsChecked
                                ui.Move = uNewUser.ChB20.IsChecked
                                ui.GoBack = uNewUser.ChB21.IsChecked
                                ui.MultiPen = uNewUser.ChB22.IsChecked
                                ' Changes are written only on an accepted dialog. The menu needs
                                ' no update because the name cannot change.
                                ModefyUserInfo(ui, My.Application.Info.DirectoryPath & "\UserInfo.xml")
                            End If

                        Case "userdel"
                            ' The profile is removed from the file first. Then its whole parent
                            ' menu, with all three child items, is taken out of the user menu.
                            DelUser(strUser, My.Application.Info.DirectoryPath & "\UserInfo.xml")
                            miUserManage.Items.Remove(DirectCast(mi.Parent, MenuItem))
                    End Select

            End Select
L:
            ' Every case that finishes reaches here, the user cases included, and DoMenuItem gets
            ' the tag in its original casing.
            DoMenuItem(mi.Tag)

        Catch ex As Exception
            MessageBox.Show(ex.Message, OemInfo.AppTitle)
        End Try


    End Sub
    Private Sub lab1Color_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' A click on the colour label takes the same path as the pen colour button, which only
        ' opens that button's colour menu.
        cbMouseLeftButtonUpTB("color", cbcolor)
    End Sub
    Private Sub lab2Color_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' A click on the fill colour label likewise only opens the fill colour button's menu.
        cbMouseLeftButtonUpTB("colorf", cbcolorF)
    End Sub

End Class
