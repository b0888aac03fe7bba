' Creates and manages the media items on the page's drag canvas myDrapCan0: flash controls,
' ink-enabled video canvases, video players and one shared sound control. Each Add method names
' the new child from the page index and current child count, positions it, marks it draggable and
' raises it into its z-index band. Preview mouse-down handlers store the clicked player or flash
' control in ActMP or ActFlash, and the MPEvent handlers then maximize, restore or close that
' stored item. Mouse-enter and mouse-leave on a control's resize grip and maximize button turn
' dragging off and back on. The page background image and several edit flags are also set here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Ink
Imports Pscs

Partial Public Class PageNormal
    Inherits System.Windows.Controls.Page

#Region "变量"
#End Region

    ''' <summary>
    ''' Centres an 800x500 area on the screen, clamped at 0: with ScrW 1024 DLeft is 112, and with
    ''' ScrW 700 it would be -50 and becomes 0. The name uses the child count before the add, so
    ''' page 2 with 5 children gives "InkCanVideoF_2_5". ActFlash is not set here; it is set only
    ''' when the control is clicked.
    ''' </summary>
    Public Function AddInkFlash(ByVal FName As String) As CtrlFlash

        Dim NewIF = New CtrlFlash
        NewIF.Name = "InkCanVideoF_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString
        Dim DLeft As Double, DTop As Double
        NewIF.Fname = FName
        DLeft = (ScrW - 800) / 2
        DTop = (ScrH - 500) / 2
        If DLeft < 0 Then DLeft = 0
        If DTop < 0 Then DTop = 0
        myDrapCan0.Children.Add(NewIF)
        DragCanvas.SetCanBeDragged(NewIF, True)

        Canvas.SetLeft(NewIF, DLeft)
        Canvas.SetTop(NewIF, DTop)
        ' The grip and maximize-button handlers act on ActFlash, not on the sender, so they affect
        ' whichever flash control was last clicked.
        AddHandler NewIF.PreviewMouseLeftButtonDown, AddressOf VFlash_PreviewMouseLeftButtonDown
        AddHandler NewIF.ResizeGrip1.MouseEnter, AddressOf VFlash_MouseEnter
        AddHandler NewIF.ResizeGrip1.MouseLeave, AddressOf VFlash_MouseLeave
        AddHandler NewIF.bt_Max.MouseEnter, AddressOf VFlash_MouseEnter
        AddHandler NewIF.bt_Max.MouseLeave, AddressOf VFlash_MouseLeave
        ' 3000 is the bottom of the z-index band that UpdateZOrder uses for flag 4.
        Panel.SetZIndex(NewIF, 3000)

        BringToFront(NewIF, 4)
        SetControlCursor()
        Return NewIF
    End Function
    ''' <summary>
    ''' Only in Arrow mode, dragging is switched off while the pointer is over the grip or maximize
    ''' button, so that pressing them does not move the control.
    ''' </summary>
    Private Sub VPlayer_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If (ActMP IsNot Nothing) Then If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActMP, False)
    End Sub
    Private Sub VFlash_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If (ActFlash IsNot Nothing) Then If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActFlash, False)
    End Sub
    ''' <summary>
    ''' A maximized player stays undraggable whatever the mode; otherwise dragging is restored only
    ''' in Arrow mode.
    ''' </summary>
    Private Sub VPlayer_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If (ActMP IsNot Nothing) Then
            If ActMP.isMax Then
                DragCanvas.SetCanBeDragged(ActMP, False)
            Else
                If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActMP, True)
            End If

        End If

    End Sub
    Private Sub VFlash_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If (ActFlash IsNot Nothing) Then
            If ActFlash.isMax Then
                DragCanvas.SetCanBeDragged(ActFlash, False)
            Else
                If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActFlash, True)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Because the handler is bound through Handles on ActMP, it listens only to whichever player
    ''' ActMP currently holds. Flag 1 maximizes, 2 restores and 3 closes; other values do nothing.
    ''' </summary>
    Private Sub VideoPEvent(ByVal flag As Integer) Handles ActMP.MPEvent
        Select Case flag
            Case 1
                ' Maximize fills the screen width and the height less 36, offset by BeginOP, and
                ' hides the resize grip.
                Canvas.SetLeft(ActMP, 0 + BeginOP.X)
                Canvas.SetTop(ActMP, 0 + BeginOP.Y)
                ActMP.Width = ScrW
                ActMP.Height = ScrH - 36
                ActMP.ResizeGrip1.Visibility = Windows.Visibility.Hidden
                If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActMP, False)
            Case 2
                ActMP.Width = 700
                ActMP.Height = 500
                ActMP.ResizeGrip1.Visibility = Windows.Visibility.Visible

                ' The restored width is 700 but the centring uses 800: with ScrW 1024, ScrH 768
                ' and BeginOP at the origin, the player lands at (112, 134).
                Canvas.SetLeft(ActMP, (ScrW - 800) / 2 + BeginOP.X)
                Canvas.SetTop(ActMP, (ScrH - 500) / 2 + BeginOP.Y)
                If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActMP, True)
            Case 3
                ActMP.CloseVedio()
                myDrapCan0.Children.Remove(ActMP)
                ' Clearing the field also detaches the Handles binding, so no later event from the
                ' closed player reaches this method.
                ActMP = Nothing
        End Select

    End Sub
    ''' <summary>
    ''' Flash counterpart of VideoPEvent, using the same flag meanings and sizes, driven by
    ''' ActFlash.
    ''' </summary>
    Private Sub VideoFlashEvent(ByVal flag As Integer) Handles ActFlash.MPEvent
        Select Case flag
            Case 1
                Canvas.SetLeft(ActFlash, 0 + BeginOP.X)
                Canvas.SetTop(ActFlash, 0 + BeginOP.Y)
                ActFlash.Width = ScrW
                ActFlash.Height = ScrH - 36
                ActFlash.ResizeGrip1.Visibility = Windows.Visibility.Hidden
                If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActFlash, False)
            Case 2
                ActFlash.Width = 700
                ActFlash.Height = 500
                ActFlash.ResizeGrip1.Visibility = Windows.Visibility.Visible

                Canvas.SetLeft(ActFlash, (ScrW - 800) / 2 + BeginOP.X)
                Canvas.SetTop(ActFlash, (ScrH - 500) / 2 + BeginOP.Y)
                If CuMode = opMode.Arrow Then DragCanvas.SetCanBeDragged(ActFlash, True)
            Case 3
                ActFlash.CloseVedio()
                myDrapCan0.Children.Remove(ActFlash)
                ActFlash = Nothing
        End Select
    End Sub
#Region "多媒体--音频"
    ''' <summary>
    ''' Closes the shared sound control, takes it off the canvas and clears CuNewSound, so the next
    ''' AddSound call builds a new one.
    ''' </summary>
    Private Sub CloseMP3Event() Handles CuNewSound.CloseEvent
        CuNewSound.CloseVedio()
        myDrapCan0.Children.Remove(CuNewSound)
        CuNewSound = Nothing
    End Sub
#End Region
    Private Sub VPlayer_PreviewMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

        ' The cast throws if the sender is not a PlayerElment; in the code shown, this handler is
        ' attached only to players.
        ActMP = CType(sender, PlayerElment)
        If Not (ActMP Is Nothing) Then
            ' Copies the page's current ink colour and width to the clicked player, so pen changes
            ' made after it was created take effect.
            ActMP.inkColor = inkColor
            ActMP.inkW = InkW
        End If

    End Sub
    Private Sub VFlash_PreviewMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' Assigning the sender re-targets VideoFlashEvent to this control's MPEvent.
        ActFlash = CType(sender, CtrlFlash)


    End Sub
    ''' <summary>
    ''' Builds an InkCanvas-style video surface bound to myDrapCan0, copies the current pen settings
    ''' to it, and routes its ink events to the same handlers the page uses for ink. It becomes
    ''' ActInkCan. On any exception the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function AddInkVideo(ByVal FName As String, ByVal DLeft As Integer, ByVal DTop As Integer) As InkCanVideo
        Try
            Dim NewIV = New InkCanVideo(FName, myDrapCan0)

            NewIV.Name = "InkCanVideo_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString
            myDrapCan0.Children.Add(NewIV)

            Canvas.SetLeft(NewIV, DLeft)
            Canvas.SetTop(NewIV, DTop)
            DragCanvas.SetCanBeDragged(NewIV, True)
            NewIV.DefaultDrawingAttributes.Color = mInkColor
            NewIV.DefaultDrawingAttributes.IsHighlighter = MWin.IsHighlighter
            NewIV.DefaultDrawingAttributes.Width = mInkW
            NewIV.DefaultDrawingAttributes.Height = mInkH
            AddHandler NewIV.PreviewMouseLeftButtonDown, AddressOf inkCan_PreviewMouseLeftButtonDown
            AddHandler NewIV.PreviewMouseMove, AddressOf inkCan_PreviewMouseMove
            AddHandler NewIV.PreviewMouseLeftButtonUp, AddressOf inkCan_PreviewMouseLeftButtonUp
            AddHandler NewIV.SelectionChanged, AddressOf BackInkCan0_SelectionChanged
            ' The stroke handler runs analysis only when ActInkCan is BackInkCan0, so strokes
            ' drawn on this video surface are only flagged as edits.
            AddHandler NewIV.StrokeCollected, AddressOf BackInkCan0_StrokeCollected
            AddHandler NewIV.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged
            NewIV.Tag = 1
            ActInkCan = NewIV
            Panel.SetZIndex(NewIV, 3000)
            BringToFront(ActInkCan, 4)
            SetControlCursor(ActInkCan)
            Return NewIV
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like AddInkFlash but with caller-given bounds, and it hands the player the current pen
    ''' colour and width. It returns Nothing after showing the message if construction fails; ActMP
    ''' is set only later, by a click.
    ''' </summary>
    Public Function AddInkVideoPlayer(ByVal FName As String, ByVal DLeft As Integer, ByVal DTop As Integer, ByVal DWidth As Integer, ByVal DHeight As Integer) As PlayerElment

        Try
            Dim NewIV = New PlayerElment(FName)

            NewIV.Name = "InkCanVideo_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString

            myDrapCan0.Children.Add(NewIV)
            DragCanvas.SetCanBeDragged(NewIV, True)
            NewIV.Width = CDbl(DWidth)
            NewIV.Height = CDbl(DHeight)
            Canvas.SetLeft(NewIV, DLeft)
            Canvas.SetTop(NewIV, DTop)
            NewIV.inkColor = mInkColor
            NewIV.inkW = mInkW
            AddHandler NewIV.PreviewMouseLeftButtonDown, AddressOf VPlayer_PreviewMouseLeftButtonDown
            AddHandler NewIV.ResizeGrip1.MouseEnter, AddressOf VPlayer_MouseEnter
            AddHandler NewIV.ResizeGrip1.MouseLeave, AddressOf VPlayer_MouseLeave
            AddHandler NewIV.bt_Max.MouseEnter, AddressOf VPlayer_MouseEnter
            AddHandler NewIV.bt_Max.MouseLeave, AddressOf VPlayer_MouseLeave
            Panel.SetZIndex(NewIV, 3000)
            BringToFront(NewIV, 4)
            SetControlCursor()
            Return NewIV
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Flash version of AddInkVideoPlayer with explicit bounds; it returns Nothing after showing
    ''' the message on failure.
    ''' </summary>
    Public Function AddInkFlashPlayer(ByVal FName As String, ByVal DLeft As Integer, ByVal DTop As Integer, ByVal DWidth As Integer, ByVal DHeight As Integer) As CtrlFlash
        Try
            Dim NewIF As New CtrlFlash
            NewIF.Fname = FName

            NewIF.Name = "InkCanVideo_" & CuPageIndex.ToString & "_" & myDrapCan0.Children.Count.ToString
            myDrapCan0.Children.Add(NewIF)
            DragCanvas.SetCanBeDragged(NewIF, True)
            NewIF.Width = CDbl(DWidth)
            NewIF.Height = CDbl(DHeight)
            Canvas.SetLeft(NewIF, DLeft)
            Canvas.SetTop(NewIF, DTop)
            AddHandler NewIF.PreviewMouseLeftButtonDown, AddressOf VFlash_PreviewMouseLeftButtonDown
            AddHandler NewIF.ResizeGrip1.MouseEnter, AddressOf VFlash_MouseEnter
            AddHandler NewIF.ResizeGrip1.MouseLeave, AddressOf VFlash_MouseLeave
            AddHandler NewIF.bt_Max.MouseEnter, AddressOf VFlash_MouseEnter
            AddHandler NewIF.bt_Max.MouseLeave, AddressOf VFlash_MouseLeave
            Panel.SetZIndex(NewIF, 3000)
            BringToFront(NewIF, 4)
            SetControlCursor()
            Return NewIF
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only one sound control is kept. If one exists, its file is swapped and playback restarts,
    ''' and it is re-added if it was removed; DLeft and DTop are then ignored. Otherwise a new
    ''' control plays at (DLeft, DTop), by default (200, 200).
    ''' </summary>
    Public Sub AddSound(ByVal fn As String, Optional ByVal DLeft As Double = 200, Optional ByVal DTop As Double = 200)
        If (CuNewSound IsNot Nothing) Then
            CuNewSound.Fname = fn : CuNewSound.play()
            If Not (myDrapCan0.Children.Contains(CuNewSound)) Then myDrapCan0.Children.Add(CuNewSound)
            Exit Sub
        End If
        Dim NewCuNewSound = New CTRLMP3New(fn)
        NewCuNewSound.play()
        myDrapCan0.Children.Add(NewCuNewSound)

        Canvas.SetLeft(NewCuNewSound, DLeft)
        Canvas.SetTop(NewCuNewSound, DTop)
        DragCanvas.SetCanBeDragged(NewCuNewSound, True)


        ' Assigning the field last binds CloseMP3Event to the new control's CloseEvent.
        CuNewSound = NewCuNewSound
    End Sub
    ''' <summary>
    ''' In Arrow mode, decides whether a text box can be dragged: its 17x17 bottom-right corner is
    ''' treated as a resize area and dragging is off there.
    ''' </summary>
    Private Sub Ctb_PreviewMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If CuMode <> opMode.Arrow Then Exit Sub
        Try
            Dim ctb As CtrlTextBox
            ctb = CType(sender, CtrlTextBox)
            Dim pt As Point = e.GetPosition(ctb)
            If e.LeftButton = Input.MouseButtonState.Pressed Then
                ' op_pre at (0, 0) counts as "no previous point". While the button is held, moves
                ' under 4 px in both axes are ignored: from (10, 10) to (12, 13) the larger offset
                ' is 3, so the method returns early.
                If op_pre <> New Point(0, 0) Then
                    Dim tempL As Integer = Math.Max(Math.Abs(pt.X - op_pre.X), Math.Abs(pt.Y - op_pre.Y))
                    If tempL < 4 Then Exit Sub
                End If
                op_pre = pt
            End If

            ' With a 200x100 box, dragging is off only when X > 183 and Y > 83. If Width or Height
            ' is NaN, the comparison is false and the box stays draggable.
            If pt.X > (ctb.Width - 17) And pt.Y > (ctb.Height - 17) Then
                DragCanvas.SetCanBeDragged(ctb, False)
            Else
                DragCanvas.SetCanBeDragged(ctb, True)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Ctb_PreviewMouseMove")

        End Try
    End Sub

    Public Sub BringToFront(ByVal element As UIElement, ByVal flag As Integer)
        Me.UpdateZOrder(element, True, flag)
    End Sub
    ''' <summary>
    ''' Reorders z-indexes only among children whose lowercase type name matches the band for flag:
    ''' 1 is 0/"inkcanimage", 2 is 1000/"ctrltextbox", 3 is 2000/"ctrllink" and 4 is
    ''' 3000/"playerelment". For any other flag, type stays Nothing, which compares as an empty
    ''' string, so no child matches.
    ''' </summary>
    Public Sub UpdateZOrder(ByVal element As UIElement, ByVal bringToFront As Boolean, ByVal flag As Integer)
        If (element Is Nothing) Then Return

        If myDrapCan0.Children.Contains(element) = False Then Return

        Dim start As Integer
        Dim depStart As Integer
        Dim topOrBottom As Integer

        Dim type As String


        If (flag = 1) Then
            start = 0
            depStart = start - 1
            type = "inkcanimage"

        ElseIf (flag = 2) Then
            start = 1000
            depStart = start - 1
            type = "ctrltextbox"

        ElseIf (flag = 3) Then
            start = 2000
            depStart = start - 1
            type = "ctrllink"


        ElseIf (flag = 4) Then
            start = 3000
            depStart = start - 1
            type = "playerelment"

        End If

        ' Determine the new z-order to use for the element.
        If (bringToFront) Then
            ' Get the current element that has the highest z-order
            ' (the element in front of all others in the Zindex)

            Dim ele As UIElement

            ' The front position is start-1 plus the number of non-collapsed children of that
            ' type: three visible players give 2999+3 = 3002.
            For Each ele In myDrapCan0.Children
                If (ele.GetType.Name.ToLower = type) Then
                    If ele.Visibility <> Visibility.Collapsed Then depStart += 1
                End If

            Next ele
        Else
            ' Use the minimum z-order of any element
            depStart = start
        End If

        ' Determine how to compare z-orders when comparing siblings.
        ' 1 means that a has a z-order higher than does b.
        If (depStart = start) Then
            ' topOrBottom is +1 when sending to back or when only one matching child is visible;
            ' otherwise it is -1, so siblings above the element each shift down one.
            topOrBottom = 1
        Else
            topOrBottom = -1
        End If

        ' Get the z-order of the element.
        Dim elementZ As Int32
        ' The old z-index is read before the loop, because the loop overwrites the element's own
        ' value.
        elementZ = Panel.GetZIndex(element)

        ' Set the new z-order for the element and adjust the z-order
        ' of any sibling element if needed.
        Dim zSibling As Int32
        Dim sibling As UIElement
        For Each sibling In myDrapCan0.Children

            If (sibling.GetType.Name.ToLower <> type) Then
                Continue For
            End If

            If sibling Is element Then
                'Set the z-order of the element to the new value.
                Panel.SetZIndex(element, depStart)
            Else
                zSibling = Panel.GetZIndex(sibling)

                ' Determine whether the z-order of the sibling needs
                ' to be adjusted.
                If (bringToFront And elementZ < zSibling) Or _
                   (bringToFront = False And zSibling < elementZ) Then

                    ' Example: players at 3000, 3001 and 3002, with the first brought to front. It
                    ' gets 3002 and the others drop to 3000 and 3001, so the band stays packed.
                    Panel.SetZIndex(sibling, zSibling + topOrBottom)
                End If
            End If
        Next sibling

    End Sub


    Private Sub Ctb_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Records the most recently focused text box in ActCtrltb; losing focus does not clear it.
        ActCtrltb = CType(sender, CtrlTextBox)
    End Sub

    Private Sub Ctb_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    End Sub




    ''' <summary>
    ''' If the background mode isn't image but an earlier image is stored, that image is reapplied
    ''' and fn is ignored. Otherwise an empty fn opens a picker in the application's Background
    ''' folder. A cancelled or missing file exits with no change, and fname must be absolute because
    ''' the Uri uses UriKind.Absolute.
    ''' </summary>
    Public Sub setBackPicture(Optional ByVal fn As String = "")
        Dim fname As String
        Dim ib As System.Windows.Media.ImageBrush
        Dim myDialog As Pscs.OpenFileDialogEx
        Dim Filt As String
        Dim dirstr As String
        If (CuBgMode <> BgMode.BgImage AndAlso CuBackImgS IsNot Nothing) Then
            setBackPicture(Me.CuBackImgS)
            mBgMode = BgMode.BgImage
            Exit Sub
        End If
        sImportOrBackImg = "background"
        myDialog = New Pscs.OpenFileDialogEx
        If (fn = "") Then
            ' When OpenKeyB is set, the main window's "osk" menu action runs before the dialog
            ' opens.
            If (OpenKeyB) Then mMWin.DoMenuItem("osk")
            dirstr = My.Application.Info.DirectoryPath & "\Background"
            Filt = "*.jpg;*.bmp;*.gif;*.png|*.jpg;*.bmp;*.gif;*.png;|All Files(*.*)|*.*"
            myDialog.InitialDirectory = dirstr
            myDialog.FileName = ""
            myDialog.Filter = Filt
            myDialog.Title = ModLang.RES("OpenCaption")
            myDialog.Multiselect = False

            myDialog.ShowDialog()
            fname = myDialog.FileName
        Else
            fname = fn
        End If

        If Not (My.Computer.FileSystem.FileExists(fname)) Then Exit Sub
        ib = New System.Windows.Media.ImageBrush(New System.Windows.Media.Imaging.BitmapImage(New Uri(fname, UriKind.Absolute)))
        ib.Stretch = System.Windows.Media.Stretch.Fill
        ' The drag canvas is made transparent and the ink canvas nearly transparent white (alpha 3
        ' of 255), so the page's image brush shows through both.
        myDrapCan0.Background = Windows.Media.Brushes.Transparent
        Me.BackInkCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#03ffffff"), Color))
        Me.Background = ib
        ' Stores the loaded bitmap so the BitmapImage overload can reapply it when returning to
        ' image mode.
        CuBackImgS = CType(ib.ImageSource, System.Windows.Media.Imaging.BitmapImage)
        mBgMode = BgMode.BgImage
    End Sub
    ''' <summary>
    ''' Applies an already loaded bitmap with the same layering and mode change as the file-based
    ''' overload.
    ''' </summary>
    Public Sub setBackPicture(ByVal bmpImg As System.Windows.Media.Imaging.BitmapImage)
        Dim ib As System.Windows.Media.ImageBrush
        ib = New System.Windows.Media.ImageBrush(bmpImg)
        ib.Stretch = System.Windows.Media.Stretch.Fill
        myDrapCan0.Background = Windows.Media.Brushes.Transparent
        Me.BackInkCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#03ffffff"), Color))
        Me.Background = ib
        CuBackImgS = CType(ib.ImageSource, System.Windows.Media.Imaging.BitmapImage)
        mBgMode = BgMode.BgImage
    End Sub

    Private Sub BackInkCan0_SelectionMoved(ByVal sender As Object, ByVal e As System.EventArgs)
        hasEdited = True
    End Sub

    Private Sub BackInkCan0_SelectionResized(ByVal sender As Object, ByVal e As System.EventArgs)
        hasEdited = True
    End Sub

    ''' <summary>
    ''' Sets bolEdited, a different flag from the hasEdited used by the other ink handlers. Strokes
    ''' are fed to m_analyzer only in zineng mode on the background canvas. Analysis runs in the
    ''' background if TPCDetection.IsTPCOpened reports true; otherwise it runs synchronously and the
    ''' results go to the main window. Any exception is swallowed.
    ''' </summary>
    Private Sub BackInkCan0_StrokeCollected(ByVal sender As System.Object, ByVal e As System.Windows.Controls.InkCanvasStrokeCollectedEventArgs)
        bolEdited = True
        If mCuMode = opMode.zineng AndAlso (ActInkCan Is Me.BackInkCan0) Then
            Try
                If Not (m_analyzer Is Nothing) Then
                    m_analyzer.AddStroke(e.Stroke)
                    If TPCDetection.IsTPCOpened() Then
                        m_analyzer.BackgroundAnalyze()
                    Else
                        Dim results As AnalysisStatus = m_analyzer.Analyze()
                        mMWin.m_analyzer_ResultsUpated_sync(m_analyzer, results)
                    End If

                End If
            Catch ex As Exception
            End Try
        End If

    End Sub


    Private Sub BackInkCan0_StrokeErased(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        hasEdited = True
    End Sub

    Private Sub BackInkCan0_DataContextChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        hasEdited = True

    End Sub

End Class
