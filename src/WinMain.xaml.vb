' Holds the shared declarations of the main WPF window. These are Win32 icon imports, the custom
' window-message numbers for colour, coordinates, buttons, pens, erasers and the spotlight, and
' the fields that the window's other partial parts read and write. The message numbers fall in
' separate bands: 1024 to 1026 for colour, coordinate and button messages, 1027 to 1044 for pens,
' and 1057 to 1076 for erasers. Button codes 1 to 27 and 100 to 102 stay well below all of these
' bands. MAXPENCOUNT and MAXERASERCOUNT equal the nine pen letters and ten eraser letters
' declared, so the per-device arrays sized from them line up with the message constants.
#Region " Imports "

Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Ink
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Xml

Imports System.Threading

Imports System.Windows.Interop
Imports System.Timers
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Icon
Imports System.Diagnostics
Imports System.Printing

Imports System.Windows.Resources

Imports GIFAnimatedControlLib

Imports System.Windows.Ink.Stroke

Imports System.Windows.Ink.StrokeCollection

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports GIFAnimatedControlLib.GIFAnimatedControl
Imports System.Windows.Ink.DrawingAttributes


#End Region

Partial Public Class WinMain
    Inherits System.Windows.Window

    ' winAPI Dll begin
    <DllImport("shell32.dll")> _
    Public Shared Function ExtractIconEx(ByVal lpszFile As String, ByVal niconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIcons As Integer) As Integer
    End Function
    ''' <summary>
    ''' Each non-zero icon handle that ExtractIconEx returns through its ByRef arguments needs
    ''' exactly one DestroyIcon call, or the handle stays allocated for the life of the process.
    ''' </summary>
    <DllImport("user32.dll")> _
    Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

#Region "global param declare"

#End Region

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class receive the page's events, and assigning a new
    ''' page to the field moves those handlers from the old page to the new one.
    ''' </summary>
    Friend WithEvents oScrCut As Page1 'Page of screen cut, 集成抓屏和屏幕跟随的功能

    Public IsClickCtrl As Short

    Friend SelectedUies() As System.Windows.UIElement  '选中的图形数组

#Region "Var Declare"
    Private mhTrayWnd As Integer

    '标准的现场变量
    Dim minkAngle As Single 'Trace Angle

    Dim op As Point 'operating point, op1---top left point

    Dim CP As Point ' cuttent point

    Dim CopyCutShp As BaseSp 'the object, having been copied
    Dim CopyInkPt As Point 'top-left corner of the ink last copied or pasted
    Friend IsHighlighter As Boolean 'whether be highlighter 

#End Region

    Friend Opac1 As Double '界面的透明度

    Public Str_Tag As String

    Public ShapeIdx As Integer
    Public EraseIdx As Integer
    Public IsShowPageIdx As Boolean
    Public IsShowPicturePageIdx As Boolean

    Public myicon As System.Drawing.Icon

    Dim CuCtrlBut As CtrlButton

    Private oXmlDocument As XmlDocument
    Private oNameList As ArrayList

    Public oCtrlCanVideo As CtrlCanVideo
    Public oVideoCaptrue As CtrlVideoCap

    Private bolVideoZoom As Boolean
    Dim toolTip1 As ToolTip

    Private MPath As String
    Dim GetInstalledOfficeVersion As String

#Region "HookPen&Eraser"
#Region "Mouse Driven"
    ''' <summary>
    ''' A pen number worked out from the message codes runs 0 to 5, within the MAXPENCOUNT slots
    ''' (upper bound 8) of any array indexed by it.
    ''' </summary>
    Private mPenDownState() As Boolean   '用于设置当时的Flag 可以用在MouseMove中
    Private mPenStrokes() As Stroke
    ''' <summary>
    ''' Keyed by a Short device number; setting an entry through the indexer replaces any existing
    ''' stroke for that key, whereas Add with a key already present throws.
    ''' </summary>
    Private strokesDir As Dictionary(Of Short, Stroke)
    Private deviceCount As Short                  '支持的笔的种数

    Private mEraserDownState() As Boolean   '用于设置当时的Flag 可以用在MouseMove中
#End Region
#Region "Hook Pen"
    Private mCurDownBtn As CtrlButton
#End Region

#End Region

    Private MySPCollect As StylusPointCollection
    Private InitTime As DateTime
    Private fVersion As Single
    Private ReturnValue As Integer
    Private StrNum(,) As String
    Private Num As Short
    Private NumMod As Short

#Region "MyWM Define"
    ''' <summary>
    ''' &amp;H400 is 1024, the WM_USER value where Windows leaves message numbers free for a
    ''' window's own use, and MyWM_XY and MyWM_But take the next two numbers, 1025 and 1026.
    ''' </summary>
    Const MyWM_COLOR As Int32 = &H400
    Const MyWM_XY As Int32 = &H400 + &H1
    Const MyWM_But As Int32 = &H400 + &H2
#End Region

#Region "Max Pent Number Define"

    ''' <summary>
    ''' Equals the nine Down/Up pairs, lettered A to I, declared in the Pen Define region.
    ''' </summary>
    Const MAXPENCOUNT As Short = 9

#End Region

#Region "Pen Define"

    ''' <summary>
    ''' Pen messages start at 1027 (&amp;H3EB + &amp;H18). MessageHookHandler reads a message m in
    ''' MyWM_PEN_BASE..MYWM_PEN_TOP in threes: (m - base) \ 3 gives the pen number 0 to 5, and
    ''' (m - base) Mod 3 gives Down, Move or Up. For example, 1031 gives 4: pen 1, Move.
    ''' </summary>
    Const MyWM_PEN_BASE As Int32 = &H3EB + &H18
    ''' <summary>
    ''' Each pen letter takes two consecutive numbers, Down and then Up, so letter k (A = 0) has its
    ''' Down at 1027 + 2k; for example, PENB_Down is &amp;H3EB + &amp;H1A = 1003 + 26 = 1029.
    ''' </summary>
    Const MyWM_PENA_Down As Int32 = &H3EB + &H18
    Const MyWM_PENA_Up As Int32 = &H3EB + &H19
    Const MyWM_PENB_Down As Int32 = &H3EB + &H1A
    Const MyWM_PENB_Up As Int32 = &H3EB + &H1B
    Const MyWM_PENC_Down As Int32 = &H3EB + &H1C
    Const MyWM_PENC_Up As Int32 = &H3EB + &H1D
    Const MyWM_PEND_Down As Int32 = &H3EB + &H1E
    Const MyWM_PEND_Up As Int32 = &H3EB + &H1F
    Const MyWM_PENE_Down As UInt32 = &H3EB + &H20
    Const MyWM_PENE_Up As UInt32 = &H3EB + &H21
    Const MyWM_PENF_Down As Int32 = &H3EB + &H22
    Const MyWM_PENF_Up As Int32 = &H3EB + &H23
    Const MyWM_PENG_Down As Int32 = &H3EB + &H24
    Const MyWM_PENG_Up As Int32 = &H3EB + &H25
    Const MyWM_PENH_Down As Int32 = &H3EB + &H26
    Const MyWM_PENH_Up As Int32 = &H3EB + &H27
    Const MyWM_PENI_Down As Int32 = &H3EB + &H28
    Const MyWM_PENI_Up As Int32 = &H3EB + &H29
    ''' <summary>
    ''' Equals PENI_Up, so the inclusive range 1027 to 1044 holds exactly the 18 pen messages.
    ''' </summary>
    Const MYWM_PEN_TOP As Int32 = &H3EB + &H29

#End Region

#Region "Max Eraser Number Define"
    ''' <summary>
    ''' Equals the ten Down/Up pairs, lettered A to J, declared in the Eraser Define region.
    ''' </summary>
    Const MAXERASERCOUNT As Short = 10
#End Region

#Region "Eraser Define"
    ''' <summary>
    ''' Eraser numbers start at 1057, leaving 1045 to 1056 between the pen and eraser bands unused
    ''' by these constants. Eraser letter k has its Down at 1057 + 2k, so ERASERC_Down is 1003 + 58
    ''' = 1061.
    ''' </summary>
    Const MyWM_ERASER_BASE As Int32 = &H3EB + &H36
    Const MyWM_ERASERA_Down As Int32 = &H3EB + &H36
    Const MyWM_ERASERA_Up As Int32 = &H3EB + &H37
    Const MyWM_ERASERB_Down As Int32 = &H3EB + &H38
    Const MyWM_ERASERB_Up As Int32 = &H3EB + &H39
    Const MyWM_ERASERC_Down As Int32 = &H3EB + &H3A
    Const MyWM_ERASERC_Up As Int32 = &H3EB + &H3B
    Const MyWM_ERASERD_Down As Int32 = &H3EB + &H3C
    Const MyWM_ERASERD_Up As Int32 = &H3EB + &H3D
    Const MyWM_ERASERE_Down As UInt32 = &H3EB + &H3E
    Const MyWM_ERASERE_Up As UInt32 = &H3EB + &H3F
    Const MyWM_ERASERF_Down As Int32 = &H3EB + &H40
    Const MyWM_ERASERF_Up As Int32 = &H3EB + &H41
    Const MyWM_ERASERG_Down As Int32 = &H3EB + &H42
    Const MyWM_ERASERG_Up As Int32 = &H3EB + &H43
    Const MyWM_ERASERH_Down As Int32 = &H3EB + &H44
    Const MyWM_ERASERH_Up As Int32 = &H3EB + &H45
    Const MyWM_ERASERI_Down As Int32 = &H3EB + &H46
    Const MyWM_ERASERI_Up As Int32 = &H3EB + &H47
    Const MyWM_ERASERJ_Down As Int32 = &H3EB + &H48
    Const MyWM_ERASERJ_Up As Int32 = &H3EB + &H49
    ''' <summary>
    ''' Equals ERASERJ_Up, so the inclusive range 1057 to 1076 holds exactly the 20 eraser messages.
    ''' </summary>
    Const MYWM_ERASER_TOP As Int32 = &H3EB + &H49
#End Region

#Region "MyWM_XY Define"
    Const MyXY_Begin As Int32 = 1
    Const MyXY_End As Int32 = 2
#End Region

#Region "MyWM_but Define"
    ''' <summary>
    ''' The public button codes run from 1 to 27 without a gap, with 22 taken by MyWM_SpotLight, and
    ''' every one of them is far below the 1024 start of the message bands.
    ''' </summary>
    Public Const MyBut_Prev As Short = 1        'when the button refer to Click the follows.
    Public Const MyBut_Next As Short = 2
    Public Const MyBut_Select As Short = 3
    Public Const MyBut_NewWhite As Short = 4
    Public Const MyBut_NewBlack As Short = 5
    Public Const MyBut_NewWindows As Short = 6
    Public Const MyBut_PenSmall As Short = 7
    Public Const MyBut_PenMiddle As Short = 8
    Public Const MyBut_PenBig As Short = 9
    Public Const MyBut_Pen As Short = 10      '这个是教学笔
    Public Const MyBut_SoftPen As Short = 11
    Public Const MyBut_HighlightPen As Short = 12
    Public Const MyBut_Eraser As Short = 13
    Public Const MyBut_Save As Short = 14
    Public Const MyBut_PageList As Short = 15
    Public Const MyBut_KeyBoard As Short = 16
    Public Const MyBut_Undo As Short = 17
    Public Const MyBut_Redo As Short = 18
    Public Const MyBut_Windows As Short = 19

    Public Const MyBut_SmartPen As Short = 20
    Public Const MyBut_MultiPen As Short = 21
    ''' <summary>
    ''' Its value lies in the 1..27 button series, but MessageHookHandler takes it as a message
    ''' number: message 22 moves the spotlight to the point in wParam and lParam and switches it on.
    ''' </summary>
    Public Const MyWM_SpotLight As Short = 22
    Public Const MyBut_Zoom As Short = 23
    Public Const MyBut_Rotation As Short = 24
    Public Const MyBut_Mask As Short = 25
    Public Const MyBut_Selection As Short = 26

    Public Const MyBut_NonMode As Short = 27 '控制面板按钮
    ''' <summary>
    ''' These private colour-pen codes start at 100, outside the public range 1 to 27, so they
    ''' cannot collide with any public button code.
    ''' </summary>
    Private Const MyBut_RedPen As Short = 100
    Private Const MyBut_BluePen As Short = 101
    Private Const MyBut_WhitePen As Short = 102
#End Region

    Private mImageSearchUlity As NorvavanImageSearchUlity
    Dim IsWebRes As Boolean

    Dim photos As ImageItemInfos
    Dim photo As ImageItemInfo
    Dim bol_Searing As Boolean

    Private mWndShowMode As ModMain.WindowShowMode

    ''' <summary>
    ''' HwndSource wraps the Win32 handle of this WPF window; it is the WPF type through which a
    ''' hook can receive raw window messages such as the custom numbers above.
    ''' </summary>
    Private m_source As HwndSource

End Class
