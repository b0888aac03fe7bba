' Runs an options window whose tree on the left switches between three canvases of settings, and
' writes each change through SaveSettingsA into shared globals. LoadOption copies the stored
' values into the controls first, and only then is bolLoaded set, so change handlers skip the
' events raised during that copy. Some changes are also pushed live to the main window through
' MWin, which must be assigned before the user moves the first opacity slider or clicks the
' page-number box.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls

Partial Public Class WinOption
    ''' <summary>
    ''' Stays False until LoadOption has filled the controls, so handlers ignore the Checked and
    ''' ValueChanged events it causes.
    ''' </summary>
    Private bolLoaded As Boolean = False
    Private mMWin As WinMain
    Property MWin As WinMain
        Get
            Return mMWin
        End Get
        Set(ByVal value As WinMain)
            mMWin = value
        End Set
    End Property

    Private Sub WinOption_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim ti As New TreeViewItem
        ti.Header = "Page Background"
        ti.Tag = "background"
        AddHandler ti.MouseUp, AddressOf ti_Click
        TreeView1.Items.Add(ti)
        ' Selects the first page in the tree when the window opens.
        ti.IsSelected = True
        ti = New TreeViewItem
        ti.Header = "Toolbar Type"
        ti.Tag = "ToolbarType"
        AddHandler ti.MouseUp, AddressOf ti_Click
        TreeView1.Items.Add(ti)
        ti = New TreeViewItem
        ti.Header = "Toolbar Opacity"
        ti.Tag = "ToolbarOpacity"
        AddHandler ti.MouseUp, AddressOf ti_Click
        TreeView1.Items.Add(ti)

        Me.Background = Application.Current.Resources("LineGBG")
        SetWinLang(Me)

        LoadOption()
        bolLoaded = True
    End Sub

    Private Sub ti_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim ttag As String
        Dim ti As TreeViewItem = sender
        ' Lower-casing lets tags such as "ToolbarType" match the case labels; a tag with no match
        ' leaves every canvas as it was.
        ttag = ti.Tag.ToString.ToLower
        Select Case ttag
            Case "background"
                Canvas1.Visibility = Windows.Visibility.Visible
                Canvas2.Visibility = Windows.Visibility.Hidden
                Canvas3.Visibility = Windows.Visibility.Hidden
            Case "toolbaropacity"
                Canvas1.Visibility = Windows.Visibility.Hidden
                Canvas2.Visibility = Windows.Visibility.Visible
                Canvas3.Visibility = Windows.Visibility.Hidden


            Case "toolbartype"
                Canvas1.Visibility = Windows.Visibility.Hidden
                Canvas2.Visibility = Windows.Visibility.Hidden
                Canvas3.Visibility = Windows.Visibility.Visible

        End Select


    End Sub

    Private Sub LoadOption()
        Dim oCheckBox As CheckBox
        ' Each character of sBackMode drives one box, so the string needs at least five
        ' characters; "10100" checks boxes 1 and 3.
        For nn As Int16 = 0 To 4
            oCheckBox = Canvas1.FindName("CheckBox" & (nn + 1))
            oCheckBox.IsChecked = IIf(sBackMode.Substring(nn, 1) = "1", True, False)
        Next
        If isMiniToolBar = 1 Then
            rbMini.IsChecked = True
        Else
            rbStd.IsChecked = True
        End If

        ' A stored value that is not numeric gives 0 through Val.
        sldOpac1.Value = Val(GetSettingsA("ToolbarOpac1", "0.6"))
        chkDisPage.IsChecked = bolDispPageNum
    End Sub

    Private Sub CheckBox_CheckedChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBox1.Checked, CheckBox1.Unchecked, CheckBox2.Checked, CheckBox2.Unchecked, CheckBox3.Checked, CheckBox3.Unchecked, CheckBox4.Checked, CheckBox4.Unchecked, CheckBox5.Checked, CheckBox5.Unchecked
        If bolLoaded = False Then Exit Sub
        Dim SelCheckBox As CheckBox = sender
        Dim CheckedCnt As Int16 = 0
        If CheckBox1.IsChecked Then CheckedCnt += 1
        If CheckBox2.IsChecked Then CheckedCnt += 1
        If CheckBox3.IsChecked Then CheckedCnt += 1
        If CheckBox4.IsChecked Then CheckedCnt += 1
        If CheckBox5.IsChecked Then CheckedCnt += 1
        ' The count already includes this change, so unchecking when only one other box stays
        ' checked re-checks it: at least two boxes always remain checked.
        If SelCheckBox.IsChecked = False And CheckedCnt < 2 Then
            SelCheckBox.IsChecked = True
        End If

        ' Rebuilds the mask in box order; boxes 1, 3 and 5 checked give "10101".
        sBackMode = ""
        sBackMode = IIf(CheckBox1.IsChecked, "1", "0")
        sBackMode &= IIf(CheckBox2.IsChecked, "1", "0")
        sBackMode &= IIf(CheckBox3.IsChecked, "1", "0")
        sBackMode &= IIf(CheckBox4.IsChecked, "1", "0")
        sBackMode &= IIf(CheckBox5.IsChecked, "1", "0")
        SaveSettingsA("BackMode", sBackMode)

    End Sub

    Private Sub sldOpac1_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles sldOpac1.ValueChanged, sldOpac2.ValueChanged
        If bolLoaded = False Then Exit Sub
        ' Late-bound Name lookup; only the first slider updates the main window at once, the
        ' second is just stored.
        If sender.name = "sldOpac1" Then
            SaveSettingsA("ToolbarOpac1", e.NewValue)
            mMWin.Opac1 = e.NewValue
        Else
            SaveSettingsA("ToolbarOpac2", e.NewValue)
        End If
    End Sub

    Private Sub chkDisPage_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles chkDisPage.Click
        Dim c1 As CheckBox = sender
        ' Click comes from the user only, so no bolLoaded check is needed here.
        bolDispPageNum = c1.IsChecked
        mMWin.CanPages.Visibility = IIf(bolDispPageNum, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
        SaveSettingsA("bolDispPageNum", bolDispPageNum)

    End Sub

    Private Sub RadioButton_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim rb As RadioButton = sender
        ' The button's Tag holds the mode number; a Tag that is not numeric gives 0.
        isMiniToolBar = Val(rb.Tag)
        SaveSettingsA("isMiniToolBar", isMiniToolBar.ToString)
    End Sub

End Class
