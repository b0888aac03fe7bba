Imports System.Windows
Imports System.Windows.Controls

Partial Public Class WinMain : Inherits Window

    ''' <summary>
    ''' Each control is declared WithEvents so that methods in the other parts of this partial class
    ''' can attach to it with a Handles clause. Assigning a different control to one of these fields
    ''' moves those handlers to the new control. Assigning Nothing detaches them, so these fields
    ''' should not be reassigned casually.
    ''' </summary>
    Friend WithEvents Window1 As WinMain
    ''' <summary>
    ''' Friend access lets any class in the assembly reach these controls directly. Renaming a field
    ''' therefore affects code outside this window, and the field must also keep the same name as
    ''' the control it refers to.
    ''' </summary>
    Friend WithEvents myGrid0 As Grid
    Friend WithEvents MyDragCan As Pscs.DragCanvas
    Friend WithEvents CanClock As Canvas
    Friend WithEvents tbTime As TextBlock
    Friend WithEvents ButBegin As Button
    Friend WithEvents ButClose As Button
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents txtTime As TextBox
    Friend WithEvents Thumb1 As Primitives.Thumb
    Friend WithEvents tbMinu As TextBlock
    Friend WithEvents CanExit As Canvas
    Friend WithEvents borExit As Border
    Friend WithEvents grpSize As GroupBox
    Friend WithEvents SldSize As Slider
    Friend WithEvents grpZoom As GroupBox
    Friend WithEvents SldZoom As Slider
    Friend WithEvents butExit As Button
    Friend WithEvents butExp As Button
    Friend WithEvents ImgExp As Image
    Friend WithEvents CanPlaybackToolbar As Canvas
    Friend WithEvents borplayb As Border
    Friend WithEvents SldPlaySpeed As Slider
    Friend WithEvents butGofirst As Button
    Friend WithEvents ImgGoFirst As Image
    Friend WithEvents butPlayPause As Button
    Friend WithEvents ImgPlayPause As Image
    Friend WithEvents butPlayClose As Button
    Friend WithEvents MyFrame2 As Frame
    Friend WithEvents CanPPT As Canvas
    Friend WithEvents borPPT As Border
    Friend WithEvents butPre As Button
    Friend WithEvents butNext As Button
    Friend WithEvents butExitppt As Button
    Friend WithEvents CanVideo As Canvas
    Friend WithEvents borVideo As Border
    Friend WithEvents butVideoPlay As Button
    Friend WithEvents butExitVideo As Button
    Friend WithEvents CanVideoCap As Canvas
    Friend WithEvents borVideoCap As Border
    Friend WithEvents butCapPlay As Button
    Friend WithEvents butCapExit As Button
    Friend WithEvents CanPages As Canvas
    Friend WithEvents PageBar As Grid
    Friend WithEvents pageRect As Shapes.Rectangle
    Friend WithEvents PageIdxBar As DockPanel
    Friend WithEvents Sv2Title As Grid
    Friend WithEvents TBPageList As TextBlock
    Friend WithEvents Sv2Tool As WrapPanel
    Friend WithEvents cbup As CtrlButton
    Friend WithEvents cbdown As CtrlButton
    Friend WithEvents cbfirst As CtrlButton
    Friend WithEvents cblast As CtrlButton
    Friend WithEvents cbdel As CtrlButton
    Friend WithEvents cbhide As CtrlButton
    Friend WithEvents SPpage As StackPanel
    Friend WithEvents Sv2 As ScrollViewer
    Friend WithEvents ButtonIndex As Grid
    Friend WithEvents ButtonIndexId As DockPanel
    Friend WithEvents cbRes As Button
    Friend WithEvents ImageName As Image
    Friend WithEvents PicturePage As Grid
    Friend WithEvents PicturePageId As DockPanel
    Friend WithEvents Sv2PictureTitle As Grid
    Friend WithEvents TBPicturePageList As TextBlock
    Friend WithEvents Sv2PTool As WrapPanel
    Friend WithEvents cbLocalRes As Button
    Friend WithEvents cbWebRes As Button
    Friend WithEvents TBInsertKey As ComboBox
    Friend WithEvents TBKeyOk As Button
    Friend WithEvents SPicPage As StackPanel
    Friend WithEvents Sv2Pic As ScrollViewer
    Friend WithEvents TreeViewPic As TreeView
    Friend WithEvents SPicturepage As StackPanel
    Friend WithEvents LoadingTips As GIFAnimatedControlLib.GIFAnimatedControl
    Friend WithEvents Sv2P As ScrollViewer
    Friend WithEvents LBPicPageShotDetail As ListBoxSelect
    Friend WithEvents s As StackPanel
    Friend WithEvents b_pro As Button
    Friend WithEvents PageId As TextBlock
    Friend WithEvents b_next As Button
    Friend WithEvents MainTB As Grid
    Friend WithEvents P1 As DockPanel
    Friend WithEvents miStart As MenuItem
    Friend WithEvents tbStart As TextBlock
    Friend WithEvents miFile As MenuItem
    Friend WithEvents miNew As MenuItem
    Friend WithEvents miOpen As MenuItem
    Friend WithEvents miSave As MenuItem
    Friend WithEvents miSaveAs As MenuItem
    Friend WithEvents miExport As MenuItem
    Friend WithEvents miPrintPre As MenuItem
    Friend WithEvents miPrint As MenuItem
    Friend WithEvents miPrintAll As MenuItem
    Friend WithEvents miScreemCut As MenuItem
    Friend WithEvents miLanguage As MenuItem
    Friend WithEvents miCN As MenuItem
    Friend WithEvents miTaiWan As MenuItem
    Friend WithEvents miEN As MenuItem
    Friend WithEvents miBackMode As MenuItem
    Friend WithEvents miBackWhite As MenuItem
    Friend WithEvents miBackBlack As MenuItem
    Friend WithEvents miBackImage As MenuItem
    Friend WithEvents miBackImageS As MenuItem
    Friend WithEvents miOtherColor As MenuItem
    Friend WithEvents miinsertlink As MenuItem
    Friend WithEvents miCut As MenuItem
    Friend WithEvents miCopy As MenuItem
    Friend WithEvents miPaste As MenuItem
    Friend WithEvents miDelete As MenuItem
    Friend WithEvents miUserManage As MenuItem
    Friend WithEvents miNewUser As MenuItem
    Friend WithEvents miDeaultUser As MenuItem
    Friend WithEvents miTool As MenuItem
    Friend WithEvents miAngle As MenuItem
    Friend WithEvents miTri45 As MenuItem
    Friend WithEvents miTri30 As MenuItem
    Friend WithEvents miRuler As MenuItem
    Friend WithEvents miLevelRuler As MenuItem
    Friend WithEvents miClock As MenuItem
    Friend WithEvents miVideo As MenuItem
    Friend WithEvents miVideoCap As MenuItem
    Friend WithEvents miMask As MenuItem
    Friend WithEvents miMagnifier As MenuItem
    Friend WithEvents miSpotlight As MenuItem
    Friend WithEvents miosk As MenuItem
    Friend WithEvents micalc As MenuItem
    Friend WithEvents miRecond As MenuItem
    Friend WithEvents mitooladmin As MenuItem
    Friend WithEvents miSetup As MenuItem
    Friend WithEvents miSelectAll As MenuItem
    Friend WithEvents miIsRepair As MenuItem
    Friend WithEvents miRepair As MenuItem
    Friend WithEvents miUnRepair As MenuItem
    Friend WithEvents miClear As MenuItem
    Friend WithEvents miShowIdx As MenuItem
    Friend WithEvents mippt As MenuItem
    Friend WithEvents miPlayback As MenuItem
    Friend WithEvents miOnlineResources As MenuItem
    Friend WithEvents mipep As MenuItem
    Friend WithEvents mice100 As MenuItem
    Friend WithEvents miAbout As MenuItem
    Friend WithEvents miExit As MenuItem
    Friend WithEvents cbNew As CtrlButton
    Friend WithEvents cbPrev As CtrlButton
    Friend WithEvents cbNext As CtrlButton
    Friend WithEvents cbPencil As CtrlButton
    Friend WithEvents cbPen As CtrlButton
    Friend WithEvents cbzineng As CtrlButton
    Friend WithEvents cbMultiPen As CtrlButton
    Friend WithEvents CanColor As Canvas
    Friend WithEvents cbcolor As CtrlButton
    Friend WithEvents RectColor As Shapes.Rectangle
    Friend WithEvents labColor As Label
    Friend WithEvents cbPWidth As CtrlButton
    Friend WithEvents cbShape As CtrlButton
    Friend WithEvents cbImport As CtrlButton
    Friend WithEvents cbText As CtrlButton
    Friend WithEvents cbFill As CtrlButton
    Friend WithEvents cbSelect As CtrlButton
    Friend WithEvents cbArrow As CtrlButton
    Friend WithEvents cbZoom As CtrlButton
    Friend WithEvents CanColorF As Canvas
    Friend WithEvents cbcolorF As CtrlButton
    Friend WithEvents RectColorF As Shapes.Rectangle
    Friend WithEvents labColorF As Label
    Friend WithEvents cbUndo As CtrlButton
    Friend WithEvents cbRedo As CtrlButton
    Friend WithEvents cbMove As CtrlButton
    Friend WithEvents cbWindows As CtrlButton
    Friend WithEvents P11 As StackPanel
    Friend WithEvents cbNavigation As CtrlButton
    Friend WithEvents cbGoup As CtrlButton
    Friend WithEvents MyFrame3 As Frame

End Class

''' <summary>
''' The class name and namespace must match x:Class="WinMsgTip" in winmsgtip.xaml. If
''' either is renamed without the other, the markup no longer binds to this class and Label1 will
''' not exist.
''' </summary>
Public Class WinMsgTip
    Inherits System.Windows.Window
    Public Sub New()
        ' InitializeComponent loads winmsgtip.xaml and creates Label1. Label1 stays Nothing until
        ' this runs, so it must remain the first statement, before anything in the constructor
        ' sets LabTip.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' There is no getter, so callers can only push text in and cannot read the current tip back.
    ''' Each set replaces the previous text, which lets one window instance be reused for several
    ''' tips.
    ''' </summary>
    WriteOnly Property LabTip() As String

        Set(ByVal value As String)
            ' The string becomes the label's content as it is, with no trimming or wrapping.
            ' Passing Nothing or an empty string leaves the label blank rather than raising an
            ' error.
            Label1.Content = value
        End Set

    End Property
End Class
