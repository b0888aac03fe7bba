' Handles the toolbar's drop-down menu commands for a drawing window. One click handler reads the
' clicked menu item's Tag and, depending on its value, adds a page with a chosen background, sets
' ink or fill colour, highlighter mode, pen width or dash pattern, picks a shape or eraser tool,
' or changes screen layout. getColorDropMenu builds the colour menus whose items route back to
' that handler. The handler shares window state (inkColor, inkColorF, InkW, LineStyle, the current
' shape CuSp and page CuPage) with the rest of the class. FocusButton and SetFocusButton keep
' toolbar highlighting in step with the active tool, setModeImg keeps the new-page icon matching
' the background, and LoadUserName fills a name list from an XML file.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Ink

Imports System.Xml

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports Microsoft.Samples.CustomControls


Partial Public Class WinMain
    Inherits System.Windows.Window


#Region "====工具栏 鼠标现颜色===="

#End Region

#Region "=====Highlighter==="

#End Region

    ''' <summary>
    ''' Shared Click handler for toolbar menu items, including every item created by
    ''' getColorDropMenu. Any exception, such as a null Tag or an Icon that is not an Image, ends
    ''' the handler silently, and steps already applied stay applied.
    ''' </summary>
    Private Sub butMenu_ClickTB(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Try
            Dim mmi As MenuItem
            mmi = sender
            ' Tags are compared in lower case, so mixed-case tags like "NamedColor" or
            ' "EraseStroke" still match these lower-case labels.
            Select Case mmi.Tag.ToString().ToLower
                Case "translucence"
                    ' Each background case builds a new page in that mode, adds it through
                    ' AddVisualToLB, then updates the new-page button icon to match.
                    AddVisualToLB(NewPage(ModMain.BgMode.BgTransp_semi))
                    setModeImg(BgMode.BgTransp_semi)
                Case "white"
                    AddVisualToLB(NewPage(ModMain.BgMode.BgWhite))
                    setModeImg(BgMode.BgWhite)
                Case "black"
                    AddVisualToLB(NewPage(ModMain.BgMode.BgBlack))
                    setModeImg(BgMode.BgBlack)
                Case "transparence"
                    AddVisualToLB(NewPage(ModMain.BgMode.BgTransp))
                    setModeImg(BgMode.BgTransp)
                Case "backimg"
                    CuPage.sImportOrBackImg = "background"
                    ' BgPath is emptied before the dialog opens, so a cancelled dialog cannot
                    ' leave an earlier image path behind.
                    BgPath = ""   'NewPage()中使用此参数

                    Dim objDlg As New Pscs.OpenFileDialogEx
                    Dim sFilter, sInitPath As String
                    If OpenKeyB = True Then
                        DoMenuItem("osk")
                    End If
                    ' The dialog starts in the Background folder beside the application
                    ' executable.
                    sInitPath = My.Application.Info.DirectoryPath & "\Background"
                    sFilter = "*.jpg;*.bmp;*.gif;*.png|*.jpg;*.bmp;*.gif;*.png;|All Files(*.*)|*.*"
                    objDlg.InitialDirectory = sInitPath
                    objDlg.FileName = ""
                    objDlg.Filter = sFilter

                    objDlg.Title = RES("OpenCaption")
                    objDlg.Multiselect = False
                    ' The dialog's return value is ignored; a cancel leaves FileName empty, which
                    ' the FileExists check below rejects.
                    objDlg.ShowDialog()

                    BgPath = objDlg.FileName
                    ' Only an existing file creates a page; cancel or a bad path returns with no
                    ' page added and the icon unchanged.
                    If My.Computer.FileSystem.FileExists(BgPath) Then
                        AddVisualToLB(NewPage(ModMain.BgMode.BgImage))
                        setModeImg(BgMode.BgImage)
                    Else
                        Return
                    End If

                Case "backimgs" '九格图片背景
                    AddVisualToLB(NewPage(ModMain.BgMode.bgImageS))
                    setModeImg(BgMode.bgImageS)
                Case "namedcolor"
                    ' The colour comes from the clicked item's own Background, which
                    ' getColorDropMenu set to a SolidColorBrush; a non-solid brush would fail the
                    ' cast and be absorbed by the Catch.
                    inkColor = CType(CType(sender, MenuItem).Background, SolidColorBrush).Color
                    labColor.Background = New SolidColorBrush(inkColor)
                    ' The new ink colour is also pushed onto any strokes selected on the active
                    ' ink canvas and onto the outline of the current shape.
                    Dim strokes As StrokeCollection = CuPage.ActInkCan.GetSelectedStrokes()
                    For Each stroke As Stroke In strokes
                        stroke.DrawingAttributes.Color = inkColor
                    Next
                    If CuSp IsNot Nothing Then CuSp.Stroke = New SolidColorBrush(inkColor)
                Case "highlighter"
                    ' WPF toggles a checkable MenuItem before raising Click, so IsChecked already
                    ' holds the new highlighter state here.
                    IsHighlighter = CType(sender, MenuItem).IsChecked
                    inkColor = mInkColor

                    ' The highlighter flag is applied to the selected strokes only; their colour
                    ' is not changed here.
                    Dim strokes As StrokeCollection = CuPage.ActInkCan.GetSelectedStrokes()
                    For Each stroke As Stroke In strokes
                        stroke.DrawingAttributes.IsHighlighter = IsHighlighter
                    Next
                Case "othercolor"
                    Dim dialog As New ColorPickerDialog
                    dialog.strLang = strLang
                    dialog.StartingColor = inkColor
                    dialog.Owner = Me
                    Dim dlgResult As Boolean = dialog.ShowDialog()
                    ' The colour is applied only when the picker returns True; otherwise ink
                    ' colour, label and strokes keep their previous values.
                    If dlgResult = True Then
                        Me.inkColor = dialog.SelectedColor
                        labColor.Background = New SolidColorBrush(inkColor)
                        Dim strokes As StrokeCollection = CuPage.ActInkCan.GetSelectedStrokes()
                        For Each stroke As Stroke In strokes
                            stroke.DrawingAttributes.Color = inkColor
                        Next
                        If CuSp IsNot Nothing Then CuSp.Stroke = New SolidColorBrush(inkColor)
                    End If
                ' Fill cases change only the fill label and the current shape's Fill; ink strokes
                ' are not touched.
                Case "namedcolorf"
                    Me.inkColorF = CType(CType(sender, MenuItem).Background, SolidColorBrush).Color
                    labColorF.Background = New SolidColorBrush(inkColorF)
                    If CuSp IsNot Nothing Then CuSp.Fill = New SolidColorBrush(inkColorF)

                Case "namedcolorf_tranp"
                    Me.inkColorF = Colors.Transparent
                    labColorF.Background = New SolidColorBrush(inkColorF)
                    If CuSp IsNot Nothing Then CuSp.Fill = New SolidColorBrush(inkColorF)

                Case "othercolorf"
                    Dim dialog As New ColorPickerDialog
                    dialog.strLang = strLang
                    dialog.StartingColor = inkColorF
                    dialog.Owner = Me
                    Dim dlgResult As Boolean = dialog.ShowDialog()
                    If dlgResult = True Then
                        Me.inkColorF = dialog.SelectedColor
                        labColorF.Background = New SolidColorBrush(inkColorF)
                        If CuSp IsNot Nothing Then CuSp.Fill = New SolidColorBrush(inkColorF)
                    End If
                ' Each shape case copies the item's icon onto cbShape, stores the shape tag on it
                ' and activates it; these tags are the same ones SetFocusButton maps to cbShape.
                Case "geoline"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "geoline"
                    cbMouseLeftButtonUpTB("geoline", cbShape)
                Case "georect"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "georect"
                    cbMouseLeftButtonUpTB("georect", cbShape)
                Case "square"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "square"
                    cbMouseLeftButtonUpTB("square", cbShape)
                Case "geoelli"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "geoelli"
                    cbMouseLeftButtonUpTB("geoelli", cbShape)
                Case "triangle"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "triangle"
                    cbMouseLeftButtonUpTB("triangle", cbShape)
                Case "circler"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "circler"
                    cbMouseLeftButtonUpTB("circler", cbShape)
                Case "circled"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "circled"
                    cbMouseLeftButtonUpTB("circled", cbShape)
                Case "circle3"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "circle3"
                    cbMouseLeftButtonUpTB("circle3", cbShape)
                Case "paral"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "paral"
                    cbMouseLeftButtonUpTB("paral", cbShape)
                Case "polygon"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "polygon"
                    cbMouseLeftButtonUpTB("polygon", cbShape)
                Case "coordinate"
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbShape.ImageSrc = img.Source
                    cbShape.Tag = "coordinate"
                    cbMouseLeftButtonUpTB("coordinate", cbShape)
                Case "1", "2", "3", "4", "5", "6"
                    ' Tags "1" to "6" give widths 2 to 12; for example "3" sets InkW to 6.
                    InkW = Convert.ToInt32(mmi.Tag) * 2

                    Dim strokes As StrokeCollection = CuPage.ActInkCan.GetSelectedStrokes()
                    For Each stroke As Stroke In strokes
                        ' Round nibs (width equal to height) stay round; any other nib keeps a
                        ' flat 4:1 shape, so InkW 8 gives width 8 and height 2.
                        If stroke.DrawingAttributes.Width = stroke.DrawingAttributes.Height Then
                            stroke.DrawingAttributes.Width = InkW
                            stroke.DrawingAttributes.Height = InkW
                        Else
                            stroke.DrawingAttributes.Width = InkW
                            stroke.DrawingAttributes.Height = InkW / 4
                        End If
                    Next
                    ' The current shape's outline thickness follows the same width.
                    If CuSp IsNot Nothing Then CuSp.StrokeThickness = InkW



                ' The tooltip is read from the eraser's context menu by position, so that menu
                ' must list stroke, point and object erasers in items 0, 1 and 2.
                Case "erasestroke"
                    cbErase.Tag = "EraseStroke"
                    cbErase.ToolTip = cbErase.ContextMenu.Items(0).Header
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbErase.ImageSrc = img.Source
                    cbMouseLeftButtonUpTB("EraseStroke", cbErase)
                Case "erasepoint"
                    cbErase.Tag = "ErasePoint"
                    cbErase.ToolTip = cbErase.ContextMenu.Items(1).Header
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbErase.ImageSrc = img.Source
                    cbMouseLeftButtonUpTB("ErasePoint", cbErase)
                Case "eraseobject"
                    cbErase.Tag = "EraseObject"
                    cbErase.ToolTip = cbErase.ContextMenu.Items(2).Header
                    Dim img As Image = CType(mmi.Icon, Image)
                    cbErase.ImageSrc = img.Source
                    cbMouseLeftButtonUpTB("EraseObject", cbErase)
                Case "line1"
                    ' StrokeDashArray values alternate dash and gap lengths measured in stroke
                    ' thicknesses: {1,0} draws a solid line, {1,1} equal dots and gaps, and
                    ' {3,1,1,1} a dash-dot. Each case builds a new collection, so a shape already
                    ' given the old LineStyle keeps it.
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(1)
                    DCollection.Add(0)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle
                Case "line2"
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(1)
                    DCollection.Add(1)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle
                Case "line3"
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(2)
                    DCollection.Add(1)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle
                Case "line4"
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(3)
                    DCollection.Add(1)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle
                Case "line5"
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(3)
                    DCollection.Add(1)
                    DCollection.Add(1)
                    DCollection.Add(1)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle
                Case "line6"
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(10)
                    DCollection.Add(1)
                    DCollection.Add(1)
                    DCollection.Add(1)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle
                Case "line7"
                    Dim DCollection As New DoubleCollection
                    DCollection.Clear()
                    DCollection.Add(15)
                    DCollection.Add(1)
                    DCollection.Add(1)
                    DCollection.Add(1)
                    Me.LineStyle = DCollection
                    If CuSp IsNot Nothing Then CuSp.StrokeDashArray = LineStyle

                ' Screen layout commands pass straight through to the window's layout routines.
                Case "showfull"
                    ShowFullScreen()
                Case "showleft"
                    ShowLeftScreen()
                Case "showright"
                    ShowRightScreen()
            End Select
        Catch ex As Exception
            Return
        End Try

    End Sub


    ''' <summary>
    ''' Builds a colour drop-down: iColorType 0 gives ink-colour items, any other value gives
    ''' fill-colour items. The menu holds 14 named colours, then a custom-colour item, then a
    ''' highlighter toggle (type 0) or a transparent-fill item (type 1). A value other than 0 or 1
    ''' gets fill tags but neither extra item.
    ''' </summary>
    Public Overloads Function getColorDropMenu(ByVal iColorType As Int16) As ContextMenu
        Dim ColorList As New ArrayList
        ColorList.Add(Brushes.Red)
        ColorList.Add(Brushes.Fuchsia)
        ColorList.Add(Brushes.Orange)
        ColorList.Add(Brushes.Yellow)
        ColorList.Add(Brushes.Blue)
        ColorList.Add(Brushes.DeepSkyBlue)
        ColorList.Add(Brushes.BlueViolet)

        ColorList.Add(Brushes.Green)
        ColorList.Add(Brushes.SpringGreen)
        ColorList.Add(Brushes.Cyan)
        ColorList.Add(Brushes.White)
        ColorList.Add(Brushes.Gray)
        ColorList.Add(Brushes.Black)
        ColorList.Add(Brushes.Olive)

        Dim colorDropMenu As New ContextMenu
        For i As Int16 = 0 To ColorList.Count - 1
            Dim colorDropMenuItem As New MenuItem
            ' The tag selects which branch of butMenu_ClickTB handles the item; the handler
            ' lower-cases it before matching.
            colorDropMenuItem.Tag = IIf(iColorType = 0, "NamedColor", "NamedColorF") '命令标识
            ' The colour is stored only as the item's Background brush; the handler reads it back
            ' from there, so nothing else identifies the colour.
            colorDropMenuItem.Background = ColorList(i)
            AddHandler colorDropMenuItem.Click, AddressOf butMenu_ClickTB
            colorDropMenu.Items.Add(colorDropMenuItem)
        Next
        Dim colorDropMenuItem1 As New MenuItem
        colorDropMenuItem1.Tag = IIf(iColorType = 0, "OtherColor", "OtherColorF")
        Dim img6 As New Image
        ' The "ImgsCustom" resource must be an Image; the new Image created above is replaced by
        ' it.
        img6 = Resources("ImgsCustom")
        colorDropMenuItem1.Background = New ImageBrush(img6.Source)
        AddHandler colorDropMenuItem1.Click, AddressOf butMenu_ClickTB
        colorDropMenu.Items.Add(colorDropMenuItem1)

        If iColorType = 0 Then
            Dim colorDropMenuItem_Highlighter As New MenuItem  'Highlighter
            ' The highlighter item is checkable and starts unchecked, so the handler reads its
            ' toggled state on each click.
            colorDropMenuItem_Highlighter.Name = "miHighlighter"
            colorDropMenuItem_Highlighter.Header = RES("Highlighter")

            colorDropMenuItem_Highlighter.Tag = "Highlighter"
            colorDropMenuItem_Highlighter.IsCheckable = True
            colorDropMenuItem_Highlighter.IsChecked = False
            AddHandler colorDropMenuItem_Highlighter.Click, AddressOf butMenu_ClickTB
            colorDropMenu.Items.Add(colorDropMenuItem_Highlighter)
        End If

        If iColorType = 1 Then
            Dim colorDropMenuItem2 As New MenuItem
            colorDropMenuItem2.Tag = "NamedColorF_Tranp"
            Dim img7 As New Image
            ' The transparent-fill item takes its picture from the "ImgsTranpno" resource, which
            ' must be an Image.
            img7 = Resources("ImgsTranpno")
            colorDropMenuItem2.Background = New ImageBrush(img7.Source)
            AddHandler colorDropMenuItem2.Click, AddressOf butMenu_ClickTB
            colorDropMenu.Items.Add(colorDropMenuItem2)
        End If

        ' The string "80" is converted implicitly by VB to a width of 80.
        colorDropMenu.Width = ("80")
        ' Focusable False stops the menu itself from taking keyboard focus.
        colorDropMenu.Focusable = False

        Return colorDropMenu
    End Function


    ''' <summary>
    ''' Makes the frame, current page and its drag canvas visible, clears the highlight on all 13
    ''' toolbar buttons, then highlights the given one and records it in CuCtrlBut and its tag in
    ''' Str_Tag. Passing Nothing leaves every button unhighlighted and clears CuCtrlBut but keeps
    ''' Str_Tag.
    ''' </summary>
    Public Sub FocusButton(ByRef cb As CtrlButton)
        MyFrame1.Visibility = Visibility.Visible
        CuPage.Visibility = Visibility.Visible
        CuPage.myDrapCan0.Visibility = Windows.Visibility.Visible
        cbPen.IsFocus = False
        cbPencil.IsFocus = False
        cbzineng.IsFocus = False
        cbShape.IsFocus = False
        cbText.IsFocus = False
        cbFill.IsFocus = False
        cbSelect.IsFocus = False
        cbArrow.IsFocus = False
        cbZoom.IsFocus = False
        cbErase.IsFocus = False
        cbMove.IsFocus = False
        cbWindows.IsFocus = False
        cbMultiPen.IsFocus = False
        If cb IsNot Nothing Then
            cb.IsFocus = True
            CuCtrlBut = cb
            Me.Str_Tag = cb.Tag
        Else
            CuCtrlBut = Nothing
        End If

    End Sub

#Region "=====选择画笔标识"
    ''' <summary>
    ''' Highlights the toolbar button matching a tool tag after clearing 10 buttons; a tag not
    ''' listed leaves all of them unhighlighted. CuCtrlBut and Str_Tag are not changed here.
    ''' </summary>
    Public Sub SetFocusButton(ByRef tag As String)
        cbPen.IsFocus = False
        cbPencil.IsFocus = False
        cbArrow.IsFocus = False
        cbSelect.IsFocus = False
        cbFill.IsFocus = False
        cbErase.IsFocus = False
        cbZoom.IsFocus = False 'Magnifier
        cbText.IsFocus = False
        cbMove.IsFocus = False
        cbShape.IsFocus = False
        Select Case tag.ToLower
            Case "selection"
                cbSelect.IsFocus = True
            Case "arrow"
                cbArrow.IsFocus = True
            Case "pen"
                cbPen.IsFocus = True
            Case "pencil"
                cbPencil.IsFocus = True
            ' Both the point and stroke eraser tags highlight the single eraser button.
            Case "erasepoint", "erasestroke"
                cbErase.IsFocus = True
            Case "fill"
                cbFill.IsFocus = True
            Case "scxzoom", "zoom", "rotation" 'Magnifier
                cbZoom.IsFocus = True
            Case "textbox"
                cbText.IsFocus = True
            Case "move"
                cbMove.IsFocus = True
            ' Every shape tag, plus "pointer", highlights the shape button, mirroring the shape
            ' cases in butMenu_ClickTB.
            Case "pointer", "geoline", "geoelli", "georect", "square", "circler", "circled", "circle3", "triangle", "polygon", "coordinate", "paral"
                cbShape.IsFocus = True
        End Select
    End Sub
#End Region

#Region "====设置背景图标===="

    ''' <summary>
    ''' Maps a background mode to its icon resource and shows it on the new-page button; a mode not
    ''' listed falls back to the black-background icon. FindResource throws if a key is missing.
    ''' </summary>
    Public Sub setModeImg(ByVal i As BgMode)
        Dim img As Image
        Select Case i
            Case BgMode.BgBlack
                img = FindResource("ImgsBlack")
            Case BgMode.BgImage
                img = FindResource("ImgsBackImg")
            Case BgMode.bgImageS
                img = FindResource("ImgsBackImgS")
            Case BgMode.BgWhite
                img = FindResource("ImgsWhite")
            Case BgMode.BgTransp
                img = FindResource("ImgsTranpr")
            Case BgMode.BgTransp_semi
                img = FindResource("ImgsTranpr_semi")
            Case Else
                img = FindResource("ImgsBlack")
        End Select
        cbNew.Img1.Source = img.Source
    End Sub
#End Region


#Region "菜单隐藏与显示切换"

    ''' <summary>
    ''' Records which toolbar is current: 1 after moving right, 0 after moving left.
    ''' </summary>
    Public Sub cbGoright_Up()
        CurToorBarIdx = 1
    End Sub

    Public Sub cbGoleft_Up()
        CurToorBarIdx = 0
    End Sub

#End Region


#Region "==========载入用户名XML文件============"
    '读取XML文件
    Public Sub LoadUserName(ByVal XmlPath As String)
        ' Rebuilds oNameList from the file at XmlPath. The list is cleared first, so each call
        ' replaces earlier names, and a missing file leaves it empty. Any error is swallowed,
        ' which keeps whatever names were added before it.
        Try
            If oNameList Is Nothing Then
                oNameList = New ArrayList
            End If
            oNameList.Clear()
            oXmlDocument = New XmlDocument
            ' With no resolver, external DTDs or entities referenced by the file are not fetched.
            oXmlDocument.XmlResolver = Nothing
            If My.Computer.FileSystem.FileExists(XmlPath) Then
                oXmlDocument.Load(XmlPath)
                Dim oUserNodes As XmlNodeList
                ' The document's root element must be named User; otherwise SelectSingleNode
                ' returns Nothing and the access throws into the Catch.
                oUserNodes = oXmlDocument.SelectSingleNode("User").ChildNodes
                Dim oNode As XmlNode
                Dim oElement As XmlElement
                For Each oNode In oUserNodes
                    ' Each child must be an element; a comment or text node fails this cast and
                    ' stops the loop, keeping names read so far.
                    oElement = oNode
                    ' Children with an empty or missing UserName attribute are skipped, because
                    ' GetAttribute returns an empty string for an absent attribute.
                    If Not oElement.GetAttribute("UserName") = "" Then
                        oNameList.Add(oElement.GetAttribute("UserName"))
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Str_Tag"
#End Region

End Class
