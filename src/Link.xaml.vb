' Dialog that collects a hyperlink target on one of three tabs: a web address, a file path, or a
' page from the main window's page list. OK checks the field of the current tab and closes with
' DialogResult True, while Cancel closes with False. The page tab lists page numbers from
' WMain.ArrPages and paints the chosen page into ListBox2 through a VisualBrush as a preview, so
' WMain must be set before that tab is opened.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Link.xaml 的交互逻辑
''' </summary>
Partial Public Class Link
    Inherits Window
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

    End Sub

    Private mPag As PageNormal
    Property Pag As PageNormal
        Get
            Return mPag
        End Get
        Set(ByVal value As PageNormal)
            mPag = value
        End Set
    End Property
    Dim mWMain As WinMain

    Property WMain As WinMain
        Get
            Return mWMain
        End Get
        Set(ByVal value As WinMain)
            mWMain = value
        End Set
    End Property
    ''' <summary>
    ''' The last branch applies only on the page tab, where a page must be chosen.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button2.Click
        If (TabControl1.SelectedIndex = 0) Then
            If (Me.TBLineAdr.Text.Trim() = "") Then
                MessageBox.Show("Please input the website.", "Hyperlinks error", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.TBLineAdr.Focus()
                Return
            End If
        ElseIf (TabControl1.SelectedIndex = 1) Then
            If (Me.TBFilePath.Text.Trim() = "") Then
                MessageBox.Show("Please input file path.", "Hyperlinks error", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.TBFilePath.Focus()
                Return
            End If
        ElseIf (ListBox1.SelectedIndex = -1) Then
            MessageBox.Show("Please select the link pages.", "Hyperlinks error", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End If

        Me.DialogResult = True
    End Sub

    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Window1.Loaded
        If (TabControl1.SelectedIndex = 0) Then
            TBLineAdr.Focus()
        ElseIf (TabControl1.SelectedIndex = 1) Then
            TBFilePath.Focus()
        End If

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnBrowse.Click
        Dim openFile1 As New System.Windows.Forms.OpenFileDialog()
        Dim strFilter As String

        strFilter = "All Files(*.*)|*.*"

        openFile1.FileName = ""
        openFile1.Filter = strFilter
        openFile1.Title = "Link File"
        openFile1.Multiselect = True
        openFile1.ShowDialog()
        ' Only the first chosen file is used; on cancel FileName stays empty, FileExists fails and
        ' the box keeps its text.
        Dim Filen As String = openFile1.FileName

        If My.Computer.FileSystem.FileExists(Filen) Then
            Me.TBFilePath.Text = Filen
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button3.Click
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' True once the page tab's list is built; it stops rebuilds on repeated events, and while
    ''' False it keeps ListBox1's handler from drawing during the rebuild.
    ''' </summary>
    Private b_Page As Boolean = False

    Private Sub TabControl1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles TabControl1.SelectionChanged
        ' SelectionChanged bubbles up from the list boxes inside the tabs, so only the tab
        ' control's own changes are handled.
        If e.OriginalSource IsNot TabControl1 Then
            Return
        End If
        If (TabControl1.SelectedIndex = 2) Then
            If (Not b_Page) Then
                Me.ListBox1.Items.Clear()

                ' Items are numbered from 1, so list index 0 shows page 1 and maps to ArrPages
                ' item 0.
                For i As Integer = 1 To WMain.ArrPages.Count Step 1
                    Me.ListBox1.Items.Add(i.ToString())
                Next

                Dim brush As VisualBrush = New VisualBrush()
                If (ListBox1.SelectedIndex = -1) Then
                    ListBox1.SelectedIndex = 0
                End If
                brush.Visual = WMain.ArrPages.Item(ListBox1.SelectedIndex)


                Dim _Label As Label = New Label()
                ListBox2.Background = brush

                ListBox2.BorderBrush = Brushes.Green
                ListBox2.BorderThickness = New Thickness(1)
                b_Page = True
            End If
            Return
        End If
        ' Leaving the page tab makes the next visit rebuild the list, picking up pages added
        ' since.
        b_Page = False
    End Sub

    Private Sub ListBox1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBox1.SelectionChanged
        ' Runs only after the page tab is built; if the selection was cleared, index 0 is restored
        ' before the page is picked.
        If (TabControl1.SelectedIndex = 2) Then
            If (b_Page) Then
                Dim brush As VisualBrush = New VisualBrush()
                If (ListBox1.SelectedIndex = -1) Then
                    ListBox1.SelectedIndex = 0
                End If
                brush.Visual = WMain.ArrPages.Item(ListBox1.SelectedIndex)

                Dim _Label As Label = New Label()
                ListBox2.Background = brush

                ListBox2.BorderBrush = Brushes.Green
                ListBox2.BorderThickness = New Thickness(1)
            End If
        End If
    End Sub
    Private Sub Link_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Applies the current language setting to this window's text once it is shown.
        Call InitLang(Me, Paintshow.ModLang.strLang)
    End Sub
End Class
