' Declares the main window's named controls as WithEvents fields so handlers in the partial
' WinMain class can bind with Handles clauses. It also defines a tip window whose text is set
' through a write-only property, which works only after the constructor has run
' InitializeComponent.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class WinMain : Inherits Window

    ''' <summary>
    ''' Window1 is typed as WinMain itself; reassigning any WithEvents field detaches handlers from
    ''' the old object.
    ''' </summary>
    Friend WithEvents Window1 As WinMain
    Friend WithEvents tbMinu As TextBlock
    Friend WithEvents borplayb As Border
    Friend WithEvents ImgGoFirst As Image
    Friend WithEvents borPPT As Border
    Friend WithEvents borVideo As Border
    Friend WithEvents borVideoCap As Border
    Friend WithEvents pageRect As Shapes.Rectangle
    Friend WithEvents PageIdxBar As DockPanel
    Friend WithEvents Sv2Title As Grid
    Friend WithEvents TBPageList As TextBlock
    Friend WithEvents Sv2Tool As WrapPanel
    Friend WithEvents SPpage As StackPanel
    Friend WithEvents Sv2 As ScrollViewer
    Friend WithEvents ButtonIndex As Grid
    Friend WithEvents ButtonIndexId As DockPanel
    Friend WithEvents cbRes As Button
    Friend WithEvents ImageName As Image
    Friend WithEvents PicturePageId As DockPanel
    Friend WithEvents Sv2PictureTitle As Grid
    Friend WithEvents TBPicturePageList As TextBlock
    Friend WithEvents Sv2PTool As WrapPanel
    Friend WithEvents cbLocalRes As Button
    Friend WithEvents cbWebRes As Button
    Friend WithEvents SPicPage As StackPanel
    Friend WithEvents Sv2Pic As ScrollViewer
    Friend WithEvents SPicturepage As StackPanel
    Friend WithEvents s As StackPanel
    Friend WithEvents miStart As MenuItem
    Friend WithEvents tbStart As TextBlock
    Friend WithEvents RectColor As Shapes.Rectangle
    Friend WithEvents RectColorF As Shapes.Rectangle
    Friend WithEvents P11 As StackPanel

End Class

''' <summary>
''' The class name and namespace must match x:Class="WinMsgTip" in winmsgtip.xaml. If
''' either is renamed without the other, the markup no longer binds to this class and Label1 will
''' not exist.
''' </summary>
Public Class WinMsgTip
    Inherits System.Windows.Window
    Public Sub New()
        ' Loads the markup and creates Label1; without this call, setting LabTip would find no
        ' label.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Write-only, so callers cannot read the tip back; Label1.Content is its only store.
    ''' </summary>
    WriteOnly Property LabTip() As String

        Set(ByVal value As String)
            ' Each assignment replaces the previous tip text.
            Label1.Content = value
        End Set

    End Property
End Class
