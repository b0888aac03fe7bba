Imports System.Windows.Ink
Imports UtilApi
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ServiceProcess
Imports System.Windows.Media.Animation
Imports System.Windows.Forms
Imports Transitionals
Imports System.Printing
Imports System.Runtime.Serialization.Formatters.Binary
Imports pptLib
Imports MILCore
Partial Public Class WinMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' The tool dispatcher: turns a toolbar, menu, mini toolbar or pen-hardware tag into its
    ''' action. Tags are matched in lower case; the menu's tags go on to DoMenuItem.
    ''' </summary>
    Public Sub cbMouseLeftButtonUp(ByVal cbTag As String, ByVal sender As Object)
        Select Case cbTag.ToLower
            ' Drawing and editing modes
            Case "pen" : SetOpMode(opMode.Pen)
            Case "pencil" : SetOpMode(opMode.Pencil)
            Case "penhl" : SetOpMode(opMode.PenHL)
            Case "zineng" : SetOpMode(opMode.zineng)
            Case "multipen" : SetOpMode(opMode.multipen)
            Case "line" : SetOpMode(opMode.Line)
            Case "rect" : SetOpMode(opMode.Rect)
            Case "elli" : SetOpMode(opMode.Ellipse)
            Case "curl" : SetOpMode(opMode.Bezier)
            Case "geoline" : SetOpMode(opMode.ShpLine)
            Case "georect" : SetOpMode(opMode.ShpRectangle)
            Case "geoelli" : SetOpMode(opMode.ShpEllipse)
            Case "circler" : SetOpMode(opMode.ShpCircle)
            Case "circled" : SetOpMode(opMode.ShpCircle2)
            Case "circle3" : SetOpMode(opMode.ShpCircle3)
            Case "paral" : SetOpMode(opMode.ShpParallelogram)
            Case "triangle" : SetOpMode(opMode.ShpTriangle)
            Case "square" : SetOpMode(opMode.ShpSquare)
            Case "coordinate" : SetOpMode(opMode.ShpCoordinate)
            Case "polygon" : SetOpMode(opMode.ShpRegPolygon)
            Case "textbox" : SetOpMode(opMode.Text)
            Case "fill" : SetOpMode(opMode.Fill)
            Case "arrow" : SetOpMode(opMode.Arrow)
            Case "pointer" : SetOpMode(opMode.BlackPointer)
            Case "selection" : SetOpMode(opMode.Selection)
            Case "move" : SetOpMode(opMode.Move)
            Case "zoom" : SetOpMode(opMode.Zoom)
            Case "rotation" : SetOpMode(opMode.Rotation)
            Case "scxzoom" : SetOpMode(opMode.Rotate)
            Case "erasepoint" : SetOpMode(opMode.ErasePoint)
            Case "erasestroke" : SetOpMode(opMode.EraseStroke)
            Case "eraseobject" : SetOpMode(opMode.EraseObject)
            Case "magnifier", "spotlight"
                DoMenuItem(cbTag)

            Case "undo" : CuPage.Undo()
            Case "redo" : CuPage.Redo()

            ' Pages: the thumbnail list follows the page shown.
            Case "prev"
                ShowPrevPage()
                LBPageShot.SelectedIndex = CuPageIndex
            Case "next"
                ShowNextPage()
                LBPageShot.SelectedIndex = CuPageIndex
            Case "first"
                ShowFirstPage()
            Case "last"
                ShowLastPage()
                LBPageShot.SelectedIndex = CuPageIndex
            Case "new"
                AddVisualToLB(NewPage())

            Case "cut", "copy", "paste", "delete"
                EditSelection(cbTag.ToLower)

            Case "import"
                ImportFiles()

            Case "windows"
                ' The board hides behind the floating toolbar, or behind the mini toolbar when
                ' that is the chosen toolbar type; from the mini toolbar it comes back.
                If isMiniToolBar <> 1 Then
                    MixTB.Show()
                    MixTB.Topmost = True
                    MixTB_windows()
                ElseIf IsVisible Then
                    DoMenuItem("minibar")
                Else
                    Show()
                    MiniBar.Hide()
                End If
            Case "pageidx"
                IsShowPageIdx = Not IsShowPageIdx
                miShowIdx.IsChecked = IsShowPageIdx
                DoMenuItem("pageidx")
            Case "pageup"
                CuPage.PageUp("Up")

            Case "modewhite"
                ChangeBackMode(BgMode.BgWhite)
                setModeImg(BgMode.BgWhite)
            Case "modeblack"
                ChangeBackMode(BgMode.BgBlack)
                setModeImg(BgMode.BgBlack)
            Case "modeimg"
                ChangeBackMode(BgMode.BgImage)
                setModeImg(BgMode.BgImage)
            Case "modetranpr_semi"
                ChangeBackMode(BgMode.BgTransp_semi)
                setModeImg(BgMode.BgTransp_semi)
            Case Else
                ' A colour tag (#AARRGGBB) picks the pen colour; other tags are menu actions.
                If cbTag.StartsWith("#") Then
                    inkColor = System.Windows.Media.ColorConverter.ConvertFromString(cbTag)
                Else
                    DoMenuItem(cbTag)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Cut, copy, paste and delete work on the lasso selection of the active layer, or else on
    ''' the current shape, which CopyCutShp keeps for the paste.
    ''' </summary>
    Private Sub EditSelection(ByVal sCmd As String)
        Dim ink As InkCanvas = CuPage.ActInkCan
        Dim bolSelected As Boolean = ink.GetSelectedStrokes.Count > 0 Or ink.GetSelectedElements.Count > 0
        Select Case sCmd
            Case "cut", "copy"
                If bolSelected Then
                    CopyInkPt = ink.GetSelectionBounds.TopLeft
                    If sCmd = "cut" Then ink.CutSelection() Else ink.CopySelection()
                    CopyCutShp = Nothing
                ElseIf CuSp IsNot Nothing Then
                    CopyCutShp = CuSp
                    If sCmd = "cut" Then
                        CuSp.RemoveFromParent()
                        CuSp = Nothing
                    End If
                End If
            Case "paste"
                ' The copy lands a little beside the original.
                If CopyCutShp Is Nothing Then
                    CopyInkPt += New Vector(20, 20)
                    If ink.CanPaste Then ink.Paste(CopyInkPt)
                Else
                    Dim shp As BaseSp = Activator.CreateInstance(CopyCutShp.GetType, CuPage.BackInkCan0)
                    For i As Integer = 0 To CopyCutShp.PtCount - 1
                        shp.AddPoint(CopyCutShp.Pt(i) + New Vector(20, 20))
                    Next
                    shp.Stroke = CopyCutShp.Stroke
                    shp.Fill = CopyCutShp.Fill
                    shp.StrokeThickness = CopyCutShp.StrokeThickness
                    shp.StrokeDashArray = CopyCutShp.StrokeDashArray
                    CuPage.AddspObject(shp)
                    CopyCutShp = shp
                End If
            Case "delete"
                If bolSelected Then
                    ink.Strokes.Remove(ink.GetSelectedStrokes)
                    For Each el As UIElement In ink.GetSelectedElements
                        ink.Children.Remove(el)
                    Next
                ElseIf CuSp IsNot Nothing Then
                    CuSp.RemoveFromParent()
                    CuSp = Nothing
                End If
        End Select
        SetCtrlBEnable()
    End Sub

    ''' <summary>
    ''' Puts pictures, videos, Flash and sound files on the visible part of the current page;
    ''' Undo takes a picture, video or Flash panel back.
    ''' </summary>
    Private Sub ImportFiles()
        Dim odlg As New Forms.OpenFileDialog
        odlg.Filter = "Media Files|*.jpg;*.jpeg;*.gif;*.png;*.bmp;*.wmv;*.avi;*.asf;*.mpg;*.swf;*.mp3;*.wma;*.wav;*.mid"
        odlg.Multiselect = True
        If odlg.ShowDialog <> Forms.DialogResult.OK Then Exit Sub
        For Each fn As String In odlg.FileNames
            Dim el As UIElement = Nothing
            Select Case IO.Path.GetExtension(fn).ToLower
                Case ".jpg", ".jpeg", ".gif", ".png", ".bmp" : el = AddInkImage(fn)
                Case ".wmv", ".avi", ".asf", ".mpg" : el = AddInkVideoPlayer(fn)
                Case ".swf" : el = AddInkFlash(fn)
                Case ".mp3", ".wma", ".wav", ".mid" : AddSound(fn, CuPage.BeginOP.X + 200, CuPage.BeginOP.Y + 200)
            End Select
            If el IsNot Nothing Then
                Dim x As Double = CuPage.BeginOP.X + Canvas.GetLeft(el)
                Dim y As Double = CuPage.BeginOP.Y + Canvas.GetTop(el)
                Canvas.SetLeft(el, x)
                Canvas.SetTop(el, y)
                CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, el, x, y)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Enables the buttons whose action depends on the document: previous and next at the
    ''' ends of the document, and the page bar's move and delete buttons.
    ''' </summary>
    Public Sub SetCtrlBEnable()
        Dim idx As Integer = LBPageShot.SelectedIndex
        Dim iCnt As Integer = LBPageShot.Items.Count
        cbPrev.IsEnabled = CuPageIndex > 0
        cbNext.IsEnabled = CuPageIndex < PageCount - 1
        cbup.IsEnabled = idx > 0
        cbfirst.IsEnabled = idx > 0
        cbdown.IsEnabled = idx < iCnt - 1
        cblast.IsEnabled = idx < iCnt - 1
        cbdel.IsEnabled = iCnt > 1
    End Sub

    ''' <summary>
    ''' Dispatcher callbacks of the page: the tool button of the given mode is clicked.
    ''' </summary>
    Public Function SwClick(ByVal arg As Object) As Object
        Return Switch2OpMode(CStr(arg))
    End Function

    Public Function SwitchPen(ByVal arg As Object) As Object
        Return Switch2OpMode(CStr(arg))
    End Function

    ''' <summary>
    ''' The smart pen's result: strokes the analyzer recognised as writing become a text box
    ''' holding what they were recognised as, where they were written.
    ''' </summary>
    Public Sub m_analyzer_ResultsUpated_sync(ByVal analyzer As InkAnalyzer, ByVal status As AnalysisStatus)
        If Not status.Successful Then Exit Sub
        Dim sText As String = analyzer.GetRecognizedString()
        If sText = "" Then Exit Sub
        Dim strks As StrokeCollection = analyzer.RootNode.Strokes
        Dim rc As Rect = strks.GetBounds
        Dim pt As Windows.Point = CuPage.BackInkCan0.TranslatePoint(rc.TopLeft, CuPage.myDrapCan0)
        Dim tb As New SerTextbox With {.txt = sText, .strokes = "NoStrokes", .fcolor = mInkColor.ToString, .bcolor = Colors.Transparent.ToString,
                                       .tWidth = rc.Width, .tHeight = rc.Height, .fSize = Math.Max(rc.Height * 0.6, 12)}
        Dim ctb As CtrlTextBox = CuPage.GetCtrlTextBox(tb)
        CuPage.myDrapCan0.Children.Add(ctb)
        Canvas.SetLeft(ctb, pt.X)
        Canvas.SetTop(ctb, pt.Y)
        CuPage.BackInkCan0.Strokes.Remove(strks)
        analyzer.RemoveStrokes(strks)
    End Sub

    ''' <summary>
    ''' The mini toolbar's Annotate over a running Office document turns the board into a
    ''' transparent annotation layer on it; Re-annotate writes the strokes into the document and
    ''' Back ends the annotation.
    ''' </summary>
    Private Sub MixTB_OfficeAnnote() Handles MixTB.OfficeAnnote
        If mOfficeAnnote.DetectOfficeFileExistedState Then StartOfficeAnnote()
    End Sub

End Class
