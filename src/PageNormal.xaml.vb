' Runs one full-screen drawing page: the drag canvas myDrapCan0 holds the page's own ink canvas
' BackInkCan0, plus dropped or inserted image and video ink layers, text boxes, links, sound and
' video players, XPS controls and survey tools. SetOpMode stores the tool in CuMode and readies
' every child for it. The press and release handlers then start and end each drag, sharing state
' through the fields op, bolDrawing, ActInkCan, CuStroke, SpCls and bolSpOpen. The pen width,
' height and colour properties push drawing attributes to BackInkCan0, the active layer and XPS
' children. Added elements go into the undo record through NewCmdCls.RecImgCan.
#Region "Imports Statements"
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Ink
Imports System.Windows.Controls.InkCanvasEditingMode
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports Pscs
#End Region
Partial Public Class PageNormal
	Inherits System.Windows.Controls.Page
#Region "Variables Declaration"

    ''' <summary>
    ''' Set by every write to CuBgMode, even one that leaves the mode as it was.
    ''' </summary>
    Private hasEdited As Boolean = False
    ''' <summary>
    ''' Starts on the semi-transparent background. Writing this field directly skips the brush
    ''' changes that the CuBgMode setter makes.
    ''' </summary>
    Friend mBgMode As BgMode = BgMode.BgTransp_semi
    ''' <summary>
    ''' Backing field of CuMode. The pen-width setter, the mouse handlers and the inking-layer setup
    ''' all branch on it.
    ''' </summary>
    Private mCuMode As opMode

    ''' <summary>
    ''' Restore2PenMode maps this value to a pen name and switches back to it.
    ''' </summary>
    Private mPrePenMode As opMode
    ''' <summary>
    ''' 获取或设置一个值，说明上个非图片、EVA、视频的模式
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
   Public Property PrePenMode() As opMode
        Get
            Return mPrePenMode
        End Get
        Set(ByVal value As opMode)
            mPrePenMode = value
        End Set
    End Property
    ''' <summary>
    ''' The screen size is read once, when the page is built. Initialized sizes the page and both
    ''' canvases to it, PageUp limits scrolling to one screen height, and InsertLink centres new
    ''' links with it.
    ''' </summary>
    Private ScrW As Double = SystemParameters.PrimaryScreenWidth
    Private ScrH As Double = SystemParameters.PrimaryScreenHeight
    ''' <summary>
    ''' Alpha 10 out of 255 over pure blue: the faint tint that BgTransp_semi gives the drag canvas.
    ''' </summary>
    Private bshTranSemi As New SolidColorBrush(Color.FromArgb(CType(10, Byte), CType(0, Byte), CType(0, Byte), CType(255, Byte))) '半透明，有底色兰色
    Dim mHitShape As System.Windows.Shapes.Shape
    Dim CuShape As System.Windows.Shapes.Shape
    ''' <summary>
    ''' Stroke being built by the Line, Rect or Bezier tool. SetOpMode clears it, and so does a
    ''' double click in Bezier mode.
    ''' </summary>
    Dim CuStroke As Windows.Ink.Stroke
    ''' <summary>
    ''' Text box created on a press in Text mode and put into the undo record on release.
    ''' </summary>
    Dim CuTextBox As CtrlTextBox
    ''' <summary>
    ''' Declared without a type, so it is Object, and its members (RenderTransformOrigin,
    ''' ActualWidth) are bound late. Holds the survey tool last pressed.
    ''' </summary>
    Friend CurTool
    Friend CuBackImgS As BitmapImage
    ''' <summary>
    ''' Centre of rotation of CurTool in myDrapCan0 coordinates, taken from its
    ''' RenderTransformOrigin on the press.
    ''' </summary>
    Private CP As Point
    Private AngRota As Double = 0.0
    ''' <summary>
    ''' True from a press that starts a drag until its release. The release handler does nothing
    ''' while it is False.
    ''' </summary>
    Public bolDrawing As Boolean
    Private bolMoving As Boolean
    Private beginTimeTicks As Long
    Private CuPageIndex As Integer

    Private mInkColor As Color = Colors.Red
    Private mInkColorF As Color = Colors.Transparent
    Private mInkW As Double = 5.0
    Private mInkH As Double = 5.0
    Private minkAngle As Single = 45.0
    ''' <summary>
    ''' Not empty after a picture was placed. A press on BackInkCan0 in Arrow mode clears it and
    ''' restores the previous pen.
    ''' </summary>
    Private mPreSelectedImage As String
    ''' <summary>
    ''' op is the press point of the current drag. op_pre is reset to (0,0) on every survey-tool
    ''' press.
    ''' </summary>
    Private op, op_pre As Point
    Private PtsLine As StylusPointCollection
    Private mMWin As WinMain

    Friend CuSound As CtrlMp3

    Friend WithEvents CuNewSound As CTRLMP3New

    Friend LineStyle As DoubleCollection

    ''' <summary>
    ''' Layer that takes the current drag. It is BackInkCan0 after Initialized, becomes the sender
    ''' of every ink press, and falls back to BackInkCan0 when the erased layer was the active one.
    ''' </summary>
    Friend ActInkCan As InkCanvas
    Friend ActCtrltb As CtrlTextBox
    ''' <summary>
    ''' Win32 BitBlt: copies a block of pixels from one device context to another, using the raster
    ''' operation dwRop.
    ''' </summary>
    Public Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Int32, ByVal nYDest As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hdcSrc As IntPtr, ByVal nXSrc As Int32, ByVal nYSrc As Int32, ByVal dwRop As Int32) As Boolean 'GDI.dll中的一个函数
    Friend BeginOP As Point
    Public SpCls As BaseSp
    Private bolSpOpen As Boolean 'SpCls still waits for its third point (circle3, triangle, parallelogram)


    Friend sImportOrBackImg As String = "import" 'is the pic set as background or imported

    Private _editingOperationCount As Integer

    ''' <summary>
    ''' Undo record of the page. RecImgCan is called with each added element and its position, and
    ''' its PlayCompleted event passes control back to the main window.
    ''' </summary>
    Friend WithEvents NewCmdCls As New ClsCommand
    Private intEraseCount As Integer

    'scale ANGLE
    Private oScx, oScy, oAngRot As Double
    Private nScx, nScy, nAngRot As Double
    Private oPts As ArrayList, mPtCenter As Point
    ''' <summary>
    ''' Pointer distance from the object centre, and pointer direction in degrees, both taken at the
    ''' press.
    ''' </summary>
    Private mLastScaleLength As Double, mLastAngRot As Double
    Private mCanManObject As Boolean = False
    Private test As Integer = 0
    Private t0 As Long

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Property"
    Dim dt As DispatcherTimer
    Dim img As System.Drawing.Image

    Dim miNumber As Integer

    Property Number() As Integer

        Get
            Return miNumber
        End Get
        Set(ByVal value As Integer)
            miNumber = value
        End Set
    End Property


    Public WithEvents ActMP As PlayerElment
    Public WithEvents ActFlash As CtrlFlash

    Private PossageSpotLigth As Boolean = False
    Public PossagePt As Point


    ''' <summary>
    ''' Inserted once, at index 0 of myDrapCan0, by the Loaded handler. The object eraser skips it.
    ''' </summary>
    Public visualHost As MyVisualHost = New MyVisualHost()
    ''' <summary>
    ''' Loaded can fire each time the page enters the visual tree, so this flag keeps visualHost
    ''' from being inserted twice.
    ''' </summary>
    Public IsShowed As Boolean = False


    Public Property IsAnnotating() As Boolean
        Get
            Return mIsAnnotating
        End Get
        Set(ByVal value As Boolean)
            mIsAnnotating = value
        End Set
    End Property
    Private mIsAnnotating As Boolean = False

    Public Property MWin() As WinMain
        Get
            Return mMWin
        End Get
        Set(ByVal value As WinMain)
            mMWin = value
        End Set
    End Property


    Public Property CuMode() As opMode
        Get
            Return mCuMode
        End Get
        Set(ByVal value As opMode)
            mCuMode = value
        End Set
    End Property


    ''' <summary>
    ''' If set BgMode to BgMode.888 means shift from current BgMode to another BgMode; otherwise got BgMode enum number
    ''' You should do the Read action first and then do the Write action
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CuBgMode() As BgMode
        Get
            Return mBgMode
        End Get
        Set(ByVal value As BgMode)
            ' BgMode_888 means "advance". Any mode other than BgTransp, BgImage and BgBlack moves
            ' to the next enum value, and those three wrap back to BgTransp_semi, so the enum's
            ' order decides the cycle.
            If value = BgMode.BgMode_888 Then
                If mBgMode = BgMode.BgTransp Or mBgMode = BgMode.BgImage Or mBgMode = BgMode.BgBlack Then
                    mBgMode = BgMode.BgTransp_semi
                Else
                    mBgMode += 1
                End If
            Else
                mBgMode = value
            End If

            ' Only myDrapCan0 takes the colour in the plain modes. The page and BackInkCan0 stay
            ' transparent so that brush is the only one that shows.
            Select Case (mBgMode)
                Case BgMode.BgTransp_semi
                    Me.myDrapCan0.Background = bshTranSemi
                    Me.BackInkCan0.Background = Brushes.Transparent
                    Me.Background = Brushes.Transparent

                Case BgMode.BgWhite
                    Me.myDrapCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFFFFFF"), Color))
                    Me.BackInkCan0.Background = Brushes.Transparent
                    Me.Background = Brushes.Transparent

                Case BgMode.BgBlack
                    Me.myDrapCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FF000000"), Color))
                    Me.BackInkCan0.Background = Brushes.Transparent
                    Me.Background = Brushes.Transparent

                Case BgMode.BgTransp
                    Me.myDrapCan0.Background = New SolidColorBrush(Colors.Transparent)
                    Me.BackInkCan0.Background = Brushes.Transparent
                    Me.Background = Brushes.Transparent

                ' In the image and video modes the picture or video comes from setBackPicture or
                ' the main window. BackInkCan0 gets white at alpha 3 of 255 over it.
                Case BgMode.BgImage
                    Me.setBackPicture(BgPath)
                    Me.BackInkCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#03ffffff"), Color))

                Case BgMode.bgImageS
                    ' Lets pending Windows Forms messages run before the main window sets the
                    ' background picture.
                    System.Windows.Forms.Application.DoEvents()
                    Me.mMWin.setBackSPicture(Me)
                    Me.BackInkCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#03ffffff"), Color))

                Case BgMode.bgVideo
                    Me.mMWin.setBackSVideo(Me)
                    Me.BackInkCan0.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#03ffffff"), Color))

            End Select
            hasEdited = True
        End Set
    End Property


    Public Property InkW() As Short
        Get
            Return CType(Me.mInkW, Short)
        End Get
        Set(ByVal value As Short)
            'example code: set back cavans's drawing attributes (new white brush for new strokes in erase mode)
            Me.mInkW = value
            ' In Pen mode the tip is flat and slanted: height is a third of the width, turned 45°.
            ' Other modes use a round tip of equal sides. For example, InkW = 9 in Pen mode gives
            ' a 9×3 tip.
            If Me.CuMode = opMode.Pen Then
                Me.mInkH = Me.mInkW / 3
                Me.minkAngle = 45
            Else
                Me.mInkH = Me.mInkW
                Me.minkAngle = 0
            End If
            ' Height is derived before the clamps run, so small values still end at 1. For
            ' example, InkW = 2 in Pen mode gives mInkH = 0.67, which is clamped to 1.
            If Me.mInkW < 1 Then Me.mInkW = 1
            If Me.mInkH < 1 Then Me.mInkH = 1

            ' BackInkCan0 takes only the width here. Its height and tip angle change only when it
            ' is also ActInkCan.
            Me.BackInkCan0.DefaultDrawingAttributes.Width = Me.mInkW

            ' On the active layer the angle is always 45°, and in Pen mode the height is
            ' recomputed as a quarter of the width. For example, InkW = 12 gives 4, then 3, and
            ' mInkH keeps 3. With equal sides, the 45° turn leaves a round tip unchanged.
            If Not Me.ActInkCan Is Nothing Then
                minkAngle = 45
                Me.ActInkCan.DefaultDrawingAttributes.Width = Me.mInkW
                If Me.CuMode = opMode.Pen Then Me.mInkH = Me.mInkW / 4
                Me.ActInkCan.DefaultDrawingAttributes.Height = Me.mInkH
                Me.ActInkCan.DefaultDrawingAttributes.StylusTipTransform = New System.Windows.Media.RotateTransform(minkAngle).Value
            End If

            Dim ob As Object
            ' XPS controls are found by exact type name and get the same width.
            For i As Short = 0 To Me.myDrapCan0.Children.Count - 1
                ob = Me.myDrapCan0.Children.Item(i)
                If ob.GetType.Name = "CtrlXps" Then
                    DirectCast(ob, CtrlXps).InkW = Me.mInkW
                    If Me.CuMode = opMode.Pen Then Me.mInkH = Me.mInkW / 4
                    Me.ActInkCan.DefaultDrawingAttributes.Height = Me.mInkH
                    Me.ActInkCan.DefaultDrawingAttributes.StylusTipTransform = New System.Windows.Media.RotateTransform(minkAngle).Value
                End If
            Next
        End Set
    End Property

    Public Property InkH() As Short
        Get
            Return CType(Me.mInkH, Short)
        End Get
        Set(ByVal value As Short)
            'example code: set back cavans's drawing attributes (new white brush for new strokes in erase mode)
            Me.mInkH = value
            ' InkH changes only the height. The tip angle stays as InkW last set it.
            If Me.mInkH < 1 Then Me.mInkH = 1

            Me.BackInkCan0.DefaultDrawingAttributes.Height = Me.mInkH
            If Not Me.ActInkCan Is Nothing Then
                Me.ActInkCan.DefaultDrawingAttributes.Height = Me.mInkH
            End If

        End Set
    End Property

    Public Property inkColor() As Color
        Get
            Return Me.mInkColor
        End Get
        Set(ByVal value As Color)
            Me.mInkColor = value
            Me.BackInkCan0.DefaultDrawingAttributes.Color = Me.mInkColor
            ' Every colour change also turns pressure on and curve fitting off for BackInkCan0.
            Me.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
            Me.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
            If Not Me.ActInkCan Is Nothing Then
                Me.ActInkCan.DefaultDrawingAttributes.Color = Me.mInkColor
                ' A stroke becomes a highlighter when the main window's highlighter flag is on or
                ' the tool is PenHL.
                Me.ActInkCan.DefaultDrawingAttributes.IsHighlighter = Me.MWin.IsHighlighter Or Me.CuMode = opMode.PenHL

            End If


            Dim ob As Object
            For i As Short = 0 To Me.myDrapCan0.Children.Count - 1
                ob = Me.myDrapCan0.Children.Item(i)
                If ob.GetType.Name = "CtrlXps" Then
                    DirectCast(ob, CtrlXps).InkColor = Me.mInkColor
                    ' With isMiniToolBar = 1, XPS children never highlight. Otherwise they follow
                    ' the main window's flag.
                    If isMiniToolBar = 1 Then
                        DirectCast(ob, CtrlXps).IsHighLight = False
                    Else
                        DirectCast(ob, CtrlXps).IsHighLight = Me.MWin.IsHighlighter
                    End If

                End If
            Next
        End Set
    End Property


    Public Property inkColorF() As Color
        Get
            Return Me.mInkColorF
        End Get
        Set(ByVal value As Color)
            Me.mInkColorF = value
        End Set
    End Property
#End Region


    Private Sub PageNormal_Drop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles Me.Drop

        ' FileDrop data is an array of paths. It is Nothing when the drag carries no files, and
        ' the handler then does nothing.
        Dim strs() As String = e.Data.GetData(System.Windows.DataFormats.FileDrop)
        If strs Is Nothing Then Exit Sub
        Dim ptDragCurr As Point
        ptDragCurr = e.GetPosition(myDrapCan0)


        Dim strFileExt As String
        For Each Filename As String In strs
            ' Text after the last dot, lower-cased: "a.PNG" gives "png". A name with no dot gives
            ' the whole name, which matches no case and is skipped.
            strFileExt = Filename.Substring(Filename.LastIndexOf(".") + 1).ToLower
            Select Case strFileExt
                Case "jpg", "gif", "png", "bmp", "jpeg"
                    '                          pic 绘制在画布上
                    If sImportOrBackImg = "import" Then

                        Dim newInkImage As InkCanImage = Me.AddInkImage(Filename, Nothing)
                        newInkImage.DefaultDrawingAttributes.FitToCurve = BackInkCan0.DefaultDrawingAttributes.FitToCurve
                        newInkImage.DefaultDrawingAttributes.IgnorePressure = BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                        ' Centres the layer on the drop point. A 400-wide image dropped at x = 500
                        ' gets left = 300.
                        Dim dx As Double = ptDragCurr.X - newInkImage.Width / 2
                        Dim dy As Double = ptDragCurr.Y - newInkImage.Height / 2
                        Canvas.SetLeft(newInkImage, dx)
                        Canvas.SetTop(newInkImage, dy)
                        ' Recorded with its position so the undo record can take it back.
                        NewCmdCls.RecImgCan(Me.myDrapCan0, newInkImage, dx, dy)
                    Else
                        Me.setBackPicture(Filename)
                        ' One picture becomes the background; later drops are imported again.
                        sImportOrBackImg = "import"
                    End If
                ' Videos are placed like imported pictures: centred on the drop point and
                ' recorded.
                Case "wmv", "avi", "asf", "mpg"
                    Dim newInkVideo As InkCanVideo = Me.AddInkVideo(Filename)
                    newInkVideo.DefaultDrawingAttributes.FitToCurve = BackInkCan0.DefaultDrawingAttributes.FitToCurve
                    newInkVideo.DefaultDrawingAttributes.IgnorePressure = BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                    Dim dx As Double = ptDragCurr.X - newInkVideo.Width / 2
                    Dim dy As Double = ptDragCurr.Y - newInkVideo.Height / 2
                    Canvas.SetLeft(newInkVideo, dx)
                    Canvas.SetTop(newInkVideo, dy)
                    NewCmdCls.RecImgCan(Me.myDrapCan0, newInkVideo, dx, dy)

                Case "mp3", "wma", "wav", "mid"
                    ' Sounds are placed at the fixed point (200, 200), wherever the drop happened.
                    AddSound(Filename, 200, 200)
                Case "eps", "pts", "abu"
                    ' These document formats are opened by the main window instead of being placed
                    ' on the page.
                    Me.MWin.OpenFile(Filename)
                Case "xps"
                    ' An XPS control is loaded and added, but not placed at the drop point and not
                    ' recorded for undo.
                    Dim xpsctl As CtrlXps = New CtrlXps
                    xpsctl.XpsFile = Filename
                    xpsctl.LoadXps()
                    xpsctl.ParentPag = Me
                    myDrapCan0.Children.Add(xpsctl)
            End Select

        Next
        ' Reports that no drag-drop effect took place on the source.
        e.Effects = DragDropEffects.None
    End Sub

    Private Sub PageNormal_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        ' Page, drag canvas and BackInkCan0 all take the screen size, so the page covers the
        ' screen.
        Me.myDrapCan0.Height = ScrH
        Me.myDrapCan0.Width = ScrW
        Me.BackInkCan0.Width = Me.myDrapCan0.Width
        Me.BackInkCan0.Height = Me.myDrapCan0.Height
        Canvas.SetLeft(Me.BackInkCan0, 0)
        ' The page's own ink canvas stays fixed while other children of the drag canvas can be
        ' dragged.
        DragCanvas.SetCanBeDragged(Me.BackInkCan0, False)
        Me.myDrapCan0.AllowDragOutOfView = True
        ' ActInkCan must not be Nothing before the first press, since the property setters and
        ' handlers use it.
        Me.ActInkCan = Me.BackInkCan0
        Me.Width = ScrW
        Me.Height = ScrH
        Me.IsShowed = False
        ' The handler follows the Strokes collection when a loaded page replaces it.
        AddHandler Me.BackInkCan0.Strokes.StrokesChanged, AddressOf Strokes_StrokesChanged
        AddHandler Me.BackInkCan0.StrokesReplaced, Sub(s, ev) AddHandler ev.NewStrokes.StrokesChanged, AddressOf Strokes_StrokesChanged
    End Sub

    ''' <summary>
    ''' Calls CloseVedio on every Flash, player and ink-video child. The children stay on the
    ''' canvas.
    ''' </summary>
    Public Sub PageClearVideo()
        Dim c As Object
        For Each c In Me.myDrapCan0.Children
            ' Told apart by type: ink video layers and Flash players carry the InkCanVideo name
            ' prefix too.
            If TypeOf c Is CtrlFlash Then
                CType(c, CtrlFlash).CloseVedio()
            ElseIf TypeOf c Is PlayerElment Then
                CType(c, PlayerElment).CloseVedio()
            ElseIf TypeOf c Is InkCanVideo Then
                CType(c, InkCanVideo).CloseVedio()

            End If
        Next
    End Sub


    Private Sub NewCmdCls_PlayCompleted(ByVal sender As Object) Handles NewCmdCls.PlayCompleted
        ' When the undo record finishes playing back, the main window switches back to play.
        Me.MWin.SetToPlay()
    End Sub

    Private Sub PageNormal_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Set on every load so the undo record acts on this page.
        NewCmdCls.Pag = Me

        ' The watermark is shown only when the main window reports HardwareNotFound.
        If Me.MWin.HardwareNotFound = False Then
            Return
        End If

        If IsShowed Then
            Exit Sub
        End If

        ' The watermark layer takes the page's background mode and three fixed text anchor points.
        visualHost.SetCuPageMode(NewCmdCls.Pag.CuBgMode)
        Dim ptOrg As New Point(40, 20)
        Dim ptCentor As New Point(40, 60)
        Dim ptOrg2 As New Point(40, 90)
        visualHost.ShowWaterMarkInfo(ptOrg, ptCentor, ptOrg2)
        ' Index 0 puts it under every other child when z-indices are equal.
        Me.myDrapCan0.Children.Insert(0, visualHost)
        IsShowed = True

        Return
    End Sub

    ''' <summary>
    ''' Set the canvas 0's up and down
    ''' </summary>
    ''' <param name="n"></param>
    ''' <remarks></remarks>
    Public Sub PageUp(ByVal n As String)
        ' "Up" moves the canvas down by 30 and shows content above, but never past top = 0. Any
        ' other string moves it up by 30, never past -ScrH. For example, top -20 with "Up" gives
        ' 10, which is clamped to 0.
        If n = "Up" Then

            Dim newTop As Double = Canvas.GetTop(Me.BackInkCan0) + 30.0
            If newTop > 0 Then newTop = 0.0
            Canvas.SetTop(Me.BackInkCan0, newTop)

        Else
            Dim newTop As Double = Canvas.GetTop(Me.BackInkCan0) - 30.0
            If newTop < -ScrH Then newTop = -ScrH
            Canvas.SetTop(Me.BackInkCan0, newTop)
        End If

    End Sub

    Private Sub BackInkCan0_Gesture(ByVal sender As System.Object, ByVal e As System.Windows.Controls.InkCanvasGestureEventArgs)
        Dim mInkCan As System.Windows.Controls.InkCanvas = CType(sender, System.Windows.Controls.InkCanvas)
        ' Only the first recognition result is used, and only when its confidence is Strong.
        Dim result As System.Windows.Ink.GestureRecognitionResult = e.GetGestureRecognitionResults(0)
        If result.RecognitionConfidence = System.Windows.Ink.RecognitionConfidence.Strong Then
            Select Case result.ApplicationGesture
                Case System.Windows.Ink.ApplicationGesture.ScratchOut
                    ' Removes the strokes that have at least 10 percent of their length inside the
                    ' scratch-out's bounds.
                    Dim hitStrokes As System.Windows.Ink.StrokeCollection = mInkCan.Strokes.HitTest(e.Strokes.GetBounds(), 10)
                    If hitStrokes.Count > 0 Then
                        mInkCan.Strokes.Remove(hitStrokes)
                    End If
                ' These gestures are recognised but do nothing.
                Case System.Windows.Ink.ApplicationGesture.Square
                Case System.Windows.Ink.ApplicationGesture.Triangle
                Case System.Windows.Ink.ApplicationGesture.Right
                Case System.Windows.Ink.ApplicationGesture.Left
                Case System.Windows.Ink.ApplicationGesture.Up
                Case System.Windows.Ink.ApplicationGesture.Down
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Restore the pen mode in OffScreenImage pages
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Restore2PenMode()
        ' Any mode not listed, such as PenHL, falls back to "pen".
        Dim strPenMode As String = "pen"
        Select Case Me.PrePenMode
            Case opMode.Pencil
                strPenMode = "pencil"
            Case opMode.Pen
                strPenMode = "pen"
            Case opMode.multipen
                strPenMode = "multipen"
            Case opMode.zineng
                strPenMode = "zineng"
        End Select
        ' The pen switch is queued at Render priority and runs after this method returns, while
        ' CuMode changes at once.
        Me.MWin.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Render, New System.Windows.Threading.DispatcherOperationCallback(AddressOf MWin.SwitchPen), strPenMode)
        Me.CuMode = Me.PrePenMode
    End Sub

    ''' <summary>
    ''' Puts the page in a tool mode. The ink layers first stop inking and being dragged, then
    ''' SetControlCursor gives every child what the mode needs; survey tools drag only in Arrow
    ''' mode, so Move can pan and Rotate can turn them. Magnifier and spotlight start on a fresh
    ''' screenshot of the page.
    ''' </summary>
    Public Sub SetOpMode(ByVal mode As ModMain.opMode)
        CuMode = mode
        bolDrawing = False
        ' A three-point shape still waiting for its last point is thrown away when the tool
        ' changes.
        If bolSpOpen Then SpCls.RemoveFromParent()
        bolSpOpen = False
        CuStroke = Nothing
        For Each ob As UIElement In myDrapCan0.Children
            Select Case ob.GetType.Name
                ' Matched by exact type name, so ink layers of other type names are left as they
                ' are.
                Case "InkCanvas", "InkCanImage", "InkCanVideo"
                    CType(ob, InkCanvas).EditingMode = InkCanvasEditingMode.None
                    CType(ob, InkCanvas).DefaultDrawingAttributes.IsHighlighter = MWin.IsHighlighter Or mode = opMode.PenHL
                    DragCanvas.SetCanBeDragged(ob, False)
                Case "CtrlTriangle45", "CtrlTriangle30", "CtrlAngle", "CtrlRuler", "CtrlHorizonRuler"
                    DragCanvas.SetCanBeDragged(ob, mode = opMode.Arrow)
            End Select
        Next
        SetControlCursor()

        CanMagn.Visibility = Visibility.Collapsed
        CanScreenShot.Visibility = Visibility.Collapsed
        TogSpotMask(False)
        ' Magnifier and spotlight both show the magnifier canvas. Only spotlight turns the mask
        ' on.
        If mode = opMode.Magnifier Or mode = opMode.Spotlight Then
            getScreenShot()
            TogSpotMask(mode = opMode.Spotlight)
            CanMagn.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Asks for a web address, a file or a page of this document (the Link dialog) and puts a
    ''' link to it in the middle of the visible part of the page.
    ''' </summary>
    Public Sub InsertLink()
        Dim dlg As New Link
        dlg.Pag = Me
        dlg.WMain = MWin
        dlg.Owner = MWin
        If dlg.ShowDialog() <> True Then Exit Sub

        Dim lk As New CtrlLink
        ' The selected tab picks the link kind: 0 web address, 1 file, any other a page.
        Select Case dlg.TabControl1.SelectedIndex
            Case 0
                lk.LinkType = "web"
                lk.LinkFile = dlg.TBLineAdr.Text.Trim
            Case 1
                lk.LinkType = "file"
                lk.LinkFile = dlg.TBFilePath.Text.Trim
            Case Else
                ' The page number as the list shows it, counted from 1.
                lk.LinkType = "page"
                lk.LinkFile = dlg.ListBox1.SelectedItem.ToString
        End Select
        lk.TitleText = dlg.TBLinkName.Text.Trim
        ' An empty title falls back to the link target, so the link always shows some text.
        If lk.TitleText = "" Then lk.TitleText = lk.LinkFile
        lk.WMain = MWin

        ' The screen centre in canvas coordinates. With ScrW = 1920 and the canvas left at -100, x
        ' = 1060.
        Dim x As Double = ScrW / 2 - Canvas.GetLeft(myDrapCan0)
        Dim y As Double = ScrH / 2 - Canvas.GetTop(myDrapCan0)
        myDrapCan0.Children.Add(lk)
        Canvas.SetLeft(lk, x)
        Canvas.SetTop(lk, y)
        Canvas.SetZIndex(lk, 2000)
        BringToFront(lk, 3)
        NewCmdCls.RecImgCan(myDrapCan0, lk, x, y)
    End Sub

    ''' <summary>
    ''' A text box of a saved page, as it was saved; the caller places it.
    ''' </summary>
    ''' <summary>
    ''' The object eraser on the page's other controls (text boxes, players, sounds, links, XPS,
    ''' survey tools): the one clicked is removed. Ink layers erase through their own handler.
    ''' </summary>
    Private Sub myDrapCan0_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If CuMode <> opMode.EraseObject Then Exit Sub
        For Each ob As UIElement In myDrapCan0.Children
            ' Takes the first child under the pointer that is neither an ink layer nor the
            ' watermark. Exit For is needed because removing from Children during For Each would
            ' break the enumeration.
            If ob.IsMouseOver AndAlso Not TypeOf ob Is InkCanvas AndAlso ob IsNot visualHost Then
                ' A sound control is stopped before it leaves the canvas.
                If TypeOf ob Is CTRLMP3New Then CType(ob, CTRLMP3New).CloseVedio()
                myDrapCan0.Children.Remove(ob)
                bolEdited = True
                e.Handled = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The colours are saved as strings that ColorConverter reads, such as "#FF000000". The size is
    ''' set last, on the control and not on TB1.
    ''' </summary>
    Public Function GetCtrlTextBox(ByVal SerCtrtb As SerTextbox) As CtrlTextBox
        Dim ctb As CtrlTextBox = NewCtrlTextBox()
        ctb.TB1.Text = SerCtrtb.txt
        ' "NoStrokes" marks a text box saved without ink. The box then keeps the empty stroke set
        ' of a new control.
        If SerCtrtb.strokes <> "NoStrokes" Then
            Dim st As New StrokeCollectionConverter
            ctb.Ink.Strokes = st.ConvertFromString(SerCtrtb.strokes)
        End If
        ctb.TB1.FontSize = SerCtrtb.fSize
        ctb.TB1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(SerCtrtb.fcolor))
        ctb.TB1.Background = New SolidColorBrush(ColorConverter.ConvertFromString(SerCtrtb.bcolor))
        ctb.Width = SerCtrtb.tWidth
        ctb.Height = SerCtrtb.tHeight
        Return ctb
    End Function

    ''' <summary>
    ''' Every text box, new or loaded, is kept from dragging and gets the same move and focus
    ''' handlers.
    ''' </summary>
    Private Function NewCtrlTextBox() As CtrlTextBox
        Dim ctb As New CtrlTextBox
        DragCanvas.SetCanBeDragged(ctb, False)
        AddHandler ctb.PreviewMouseMove, AddressOf Ctb_PreviewMouseMove
        AddHandler ctb.GotFocus, AddressOf Ctb_GotFocus
        AddHandler ctb.LostFocus, AddressOf Ctb_LostFocus
        Return ctb
    End Function

    ''' <summary>
    ''' Kind of ink layer, for ClearPage: 1 clears children and strokes, 2 only the strokes, 3
    ''' keeps the first two children. The page's canvas, images and videos hold their picture or
    ''' video as Background, so every child on them was drawn there (1); any other layer keeps its
    ''' children (2).
    ''' </summary>
    Private Function GetInkCanKind(ByVal can As InkCanvas) As Short
        ' Matched by exact type name. Any other InkCanvas type, derived ones included, gets kind
        ' 2.
        Select Case can.GetType.Name
            Case "InkCanvas", "InkCanImage", "InkCanVideo"
                Return 1
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Zooms (Zoom), turns (Rotation) or both (Rotate) the active image or video while the
    ''' pointer moves about its centre: the scale follows the pointer's distance from the centre,
    ''' the angle its direction, both against the press.
    ''' </summary>
    Private Sub ObjectDoManipulation()
        Dim p As Point = Mouse.GetPosition(myDrapCan0)
        Dim ob As Object = ActInkCan
        ' A press at the centre gives a length of 0, and the scale is then left alone. For
        ' example, a press 100 from the centre at scale 1, then the pointer at 150, gives scale
        ' 1.5.
        If CuMode <> opMode.Rotation AndAlso mLastScaleLength > 0 Then
            nScx = oScx * Dist2Point(p, mPtCenter) / mLastScaleLength
            nScy = oScy * Dist2Point(p, mPtCenter) / mLastScaleLength
            ob.ScX = nScx
            ob.ScY = nScy
        End If
        If CuMode <> opMode.Zoom Then
            ' The turn since the press is added to the starting angle. Pressed at 0° on an object
            ' at 10°, with the pointer now at 30°, the angle becomes 40°.
            nAngRot = oAngRot + Math.Atan2(p.Y - mPtCenter.Y, p.X - mPtCenter.X) * mRadiansToDegrees - mLastAngRot
            ob.AngRot = nAngRot
        End If
    End Sub

    ''' <summary>
    ''' Starts the drag of the current tool on an ink layer (BackInkCan0, an image or a video),
    ''' which becomes ActInkCan: the press point op and the shape, stroke, text box, pan or
    ''' zoom that inkCan_PreviewMouseMove then follows. Object eraser and fill act at once.
    ''' </summary>
    Private Sub inkCan_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Back on the page's own canvas after placing a picture, the pen used before comes back.
        If sender Is BackInkCan0 AndAlso CuMode = opMode.Arrow AndAlso mPreSelectedImage <> "" Then
            mPreSelectedImage = ""
            Restore2PenMode()
        End If
        ' The pressed layer becomes the one that all later steps of this drag act on.
        ActInkCan = sender
        Select Case CuMode
            Case opMode.Text
                ' The text box goes onto the drag canvas at the press point, using BackInkCan0
                ' coordinates.
                op = e.GetPosition(BackInkCan0)
                CuTextBox = NewCtrlTextBox()
                CuTextBox.inkColor = mInkColor
                CuTextBox.inkW = mInkW
                CuTextBox.TB1.Foreground = New SolidColorBrush(mInkColor)
                myDrapCan0.Children.Add(CuTextBox)
                Canvas.SetLeft(CuTextBox, op.X)
                Canvas.SetTop(CuTextBox, op.Y)
                BringToFront(CuTextBox, 2)
            Case opMode.ShpLine, opMode.ShpRectangle, opMode.ShpEllipse, opMode.ShpCircle, opMode.ShpCircle2, opMode.ShpCircle3, opMode.ShpRegPolygon, opMode.ShpCoordinate, opMode.ShpParallelogram, opMode.ShpSquare, opMode.ShpTriangle
                ' A press on a handle reshapes that shape instead.
                If TypeOf e.OriginalSource Is SpPoint Then Exit Sub
                op = e.GetPosition(BackInkCan0)
                op.X += 11
                op.Y += 3
                If bolSpOpen Then
                    ' Second drag of a three-point shape: its last point follows the pointer.
                    SpCls.AddPoint(op)
                Else
                    ' All points start at the press; the move handler drags point 1 (or the last).
                    Dim n As Integer = 2
                    Select Case CuMode
                        Case opMode.ShpLine : SpCls = New spLine(BackInkCan0)
                        Case opMode.ShpRectangle : SpCls = New spRectangle(BackInkCan0) : n = 4
                        Case opMode.ShpEllipse : SpCls = New spEllipse(BackInkCan0) : n = 4
                        Case opMode.ShpSquare : SpCls = New spSquare(BackInkCan0) : n = 4
                        Case opMode.ShpCircle : SpCls = New spCircle(BackInkCan0)
                        Case opMode.ShpCircle2 : SpCls = New spCircle2(BackInkCan0)
                        Case opMode.ShpCircle3 : SpCls = New spCircle3(BackInkCan0)
                        Case opMode.ShpTriangle : SpCls = New spTriangle(BackInkCan0)
                        Case opMode.ShpParallelogram : SpCls = New spParallelogram(BackInkCan0)
                        Case opMode.ShpRegPolygon : SpCls = New spRegPolygon(BackInkCan0)
                        Case opMode.ShpCoordinate : SpCls = New spCooidinate(BackInkCan0)
                    End Select
                    For i As Integer = 1 To n
                        SpCls.AddPoint(op)
                    Next
                    ' Shape style comes from the current pen colour and width, and from the dash
                    ' pattern if one is set.
                    SpCls.Stroke = New SolidColorBrush(mInkColor)
                    SpCls.StrokeThickness = mInkW
                    If LineStyle IsNot Nothing Then SpCls.StrokeDashArray = LineStyle
                    Shp_HideCtr()
                    AddspObject(SpCls)
                End If
                ' Paired with Shp_CtrlChangeEnd in the release handler around each edit of the
                ' shape's points.
                Shp_CtrlChangeBegin(SpCls, SpCls.pts)
            Case opMode.Line, opMode.Rect
                op = Mouse.GetPosition(ActInkCan)
                op.X += 7
                op.Y += 7
                ' The stroke starts with zero length, as two equal points. The attributes are
                ' cloned so that later pen changes do not alter it.
                Dim spc As New StylusPointCollection(New Point() {op, op})
                If CuMode = opMode.Line Then CuStroke = New InkStrokeLine(spc) Else CuStroke = New InkStrokeRect(spc)
                CuStroke.DrawingAttributes = ActInkCan.DefaultDrawingAttributes.Clone
                ActInkCan.Strokes.Add(CuStroke)
            Case opMode.Bezier
                op = Mouse.GetPosition(ActInkCan)
                op.X += 7
                op.Y += 6
                ' Each press adds a point that the pointer then drags; a double click ends the curve.
                If e.ClickCount > 1 Then
                    CuStroke = Nothing
                    Exit Sub
                End If
                ' If the stroke was erased or the layer changed, the press starts a new curve
                ' instead of extending it.
                If CuStroke IsNot Nothing AndAlso ActInkCan.Strokes.Contains(CuStroke) Then
                    CuStroke.StylusPoints.Add(New StylusPoint(op.X, op.Y))
                Else
                    CuStroke = New Stroke(New StylusPointCollection(New Point() {op, op}), ActInkCan.DefaultDrawingAttributes.Clone)
                    ' Curve fitting makes the stroke pass smoothly through the added points.
                    CuStroke.DrawingAttributes.FitToCurve = True
                    ActInkCan.Strokes.Add(CuStroke)
                End If
            Case opMode.Ellipse
                op = Mouse.GetPosition(ActInkCan)
                op.X += 7
                op.Y += 7
                ' An Ellipse shape is added as a child of the active layer at the press point.
                CuShape = New Ellipse
                CuShape.Stroke = New SolidColorBrush(mInkColor)
                CuShape.StrokeThickness = mInkW
                ActInkCan.Children.Add(CuShape)
                InkCanvas.SetLeft(CuShape, op.X)
                InkCanvas.SetTop(CuShape, op.Y)
            Case opMode.Move
                op = Mouse.GetPosition(myDrapCan0)
            Case opMode.Zoom, opMode.Rotation, opMode.Rotate
                ' Only image and video layers can be scaled or turned. Any other layer exits
                ' before bolDrawing is set, so no drag starts.
                Select Case ActInkCan.GetType.Name
                    Case "InkCanImage", "InkCanVideo"
                        Dim ob As Object = ActInkCan
                        op = Mouse.GetPosition(myDrapCan0)
                        mPtCenter = ActInkCan.TranslatePoint(New Point(ActInkCan.ActualWidth / 2, ActInkCan.ActualHeight / 2), myDrapCan0)
                        mLastScaleLength = Dist2Point(op, mPtCenter)
                        mLastAngRot = Math.Atan2(op.Y - mPtCenter.Y, op.X - mPtCenter.X) * mRadiansToDegrees
                        oScx = ob.ScX
                        oScy = ob.ScY
                        oAngRot = ob.AngRot
                    Case Else
                        Exit Sub
                End Select
            Case opMode.EraseObject
                ' An image or video goes with its ink; on the page's own canvas, the shape hit.
                If sender IsNot BackInkCan0 Then
                    If TypeOf sender Is InkCanVideo Then CType(sender, InkCanVideo).CloseVedio()
                    myDrapCan0.Children.Remove(sender)
                    ActInkCan = BackInkCan0
                ElseIf TypeOf e.OriginalSource Is BaseSp Then
                    CType(e.OriginalSource, BaseSp).RemoveFromParent()
                ElseIf TypeOf e.OriginalSource Is Shape AndAlso Not TypeOf e.OriginalSource Is SpPoint Then
                    BackInkCan0.Children.Remove(e.OriginalSource)
                End If
                bolEdited = True
                Exit Sub
            Case opMode.Fill
                ' Fill acts through a hit test at the press point and returns without capturing
                ' the mouse.
                VisualTreeHelper.HitTest(ActInkCan, AddressOf FilterCallback, AddressOf ResultCallback, New PointHitTestParameters(e.GetPosition(ActInkCan)))
                bolEdited = True
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' Capturing the mouse keeps move and release events coming to the layer even when the
        ' pointer leaves it.
        bolDrawing = True
        CType(sender, UIElement).CaptureMouse()
    End Sub

    ''' <summary>
    ''' Ends the drag begun by inkCan_PreviewMouseLeftButtonDown: a new text box or shape goes
    ''' into the undo record (ink strokes are recorded as they are added) and a finished shape
    ''' shows its handles.
    ''' </summary>
    Private Sub inkCan_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' A release with no drag in progress, such as after fill or erase, is ignored.
        If Not bolDrawing Then Exit Sub
        bolDrawing = False
        bolEdited = True
        CType(sender, UIElement).ReleaseMouseCapture()
        Select Case CuMode
            Case opMode.Text
                ' A text box is recorded at the place it was put, then gets focus for typing.
                NewCmdCls.RecImgCan(myDrapCan0, CuTextBox, Canvas.GetLeft(CuTextBox), Canvas.GetTop(CuTextBox))
                CuTextBox.FocusMe(True)
            Case opMode.ShpLine, opMode.ShpRectangle, opMode.ShpEllipse, opMode.ShpCircle, opMode.ShpCircle2, opMode.ShpCircle3, opMode.ShpRegPolygon, opMode.ShpCoordinate, opMode.ShpParallelogram, opMode.ShpSquare, opMode.ShpTriangle
                ' Open only while a circle3, triangle or parallelogram has fewer than 3 points.
                ' For example, a triangle after its first drag has 2, so the next press adds its
                ' third.
                bolSpOpen = SpCls.PtCount < 3 AndAlso (CuMode = opMode.ShpCircle3 Or CuMode = opMode.ShpTriangle Or CuMode = opMode.ShpParallelogram)
                Shp_CtrlChangeEnd(SpCls, SpCls.pts)
                CuSp = SpCls
                If Not bolSpOpen Then SpCls.ShowCtrlPoint(True)
        End Select
    End Sub

    ''' <summary>
    ''' A press on a ruler, set square or protractor makes it CurTool; in Move mode the drag then
    ''' pans the page, in Rotate mode it turns the tool about its transform origin CP.
    ''' </summary>
    Private Sub SurveyTool_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Set on every press, whatever the mode. The drag state is set only in Move and Rotate.
        CurTool = sender
        If CuMode <> opMode.Move And CuMode <> opMode.Rotate Then Exit Sub
        op = Mouse.GetPosition(myDrapCan0)
        ' Integer division: 30 \ 4 = 7, so in Rotate the press point moves 7 right and 7 down.
        If CuMode = opMode.Rotate Then op.X += 30 \ 4 : op.Y += 30 \ 4
        Dim o As Point = CurTool.RenderTransformOrigin
        ' CP is the origin in canvas coordinates. With left 100, top 50, origin (0.5, 0.5) and a
        ' size of 200×40, CP = (200, 70).
        CP = New Point(Canvas.GetLeft(CurTool) + o.X * CurTool.ActualWidth, Canvas.GetTop(CurTool) + o.Y * CurTool.ActualHeight)
        op_pre = New Point(0, 0)
        bolDrawing = True
        CType(sender, UIElement).CaptureMouse()
    End Sub

    Private Sub SurveyTool_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Releases the capture on every release, even when no drag was started.
        bolDrawing = False
        CType(sender, UIElement).ReleaseMouseCapture()
    End Sub

End Class
