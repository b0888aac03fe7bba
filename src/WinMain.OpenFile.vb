Imports System
Imports System.IO
Imports System.IO.Packaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Ink
Imports System.Collections
Imports System.Windows.Input
Imports System.Printing
Imports System.Windows.Xps.Packaging
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Serialization.Formatters
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports Microsoft.Samples.CustomControls


Partial Public Class WinMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' Colour given to the inkColor of each page built by the Excel, PDF, PowerPoint and Word
    ''' imports in OpenFile.
    ''' </summary>
    Private mInkColor As System.Windows.Media.Color
    ''' <summary>
    ''' Colour given to the inkColorF of each imported page, alongside mInkColor.
    ''' </summary>
    Private mInkColorF As System.Windows.Media.Color
    ''' <summary>
    ''' Height passed to the Word converter together with ScrW. ExportImage also uses it as the
    ''' fallback height for a page that has not been laid out.
    ''' </summary>
    Private ScrH As Double


    ''' <summary>
    ''' Number for the next page being built. It is reset to 0 at the start of each load and goes up
    ''' by one per page, so pages are numbered 0, 1, 2 and so on.
    ''' </summary>
    Private iPageNumber As Integer

    ''' <summary>
    ''' With an empty fn the user picks a file in a dialog; otherwise fn is used as given. The
    ''' branch is chosen by extension. Each branch empties the page list, builds new pages, and puts
    ''' the previous pages back through KeepPages if nothing was loaded.
    ''' </summary>
    Public Sub OpenFile(Optional ByVal fn As String = "") 'fn với đường dẫn đầy đủ

        ' The outer handler catches errors raised outside the per-type Try blocks, such as those
        ' from the dialog, and shows only the message.
        Try
            Dim tFileName As String

            If fn <> "" Then
                tFileName = fn
            Else
                If ModMain.OpenKeyB Then DoMenuItem("osk")
                Dim odlg As New Forms.OpenFileDialog
                With odlg
                    ' Entries alternate label and pattern, separated by "|", and patterns within
                    ' one entry are separated by ";". The first entry combines the program's own
                    ' extension from OemInfo with the Office and PDF types.
                    .Filter = "All Support File|*" + OemInfo.DocExtName + ";*.xls;*.doc;*.ppt;*.xlsx;*.docx;*.pptx;*.pdf|" + OemInfo.AppTitle + " Files (*" + OemInfo.DocExtName + ")|*" + OemInfo.DocExtName + "|Office Files(*.xls,*.doc,*.ppt,*.xlsx,*.docx,*.pptx)|*.xls;*.doc;*.ppt;*.xlsx;*.docx;*pptx|Adobe PDF Files(*.pdf)|*.pdf"
                    .FileName = ""
                    .DefaultExt = OemInfo.DocExtName
                    .Title = RES("OpenCaption")
                    .Multiselect = True
                    .ShowDialog()
                    ' With multiselect on, FileName holds the first selected file, so only that
                    ' one is opened.
                    tFileName = .FileName
                End With
            End If

            ' A cancelled dialog leaves FileName empty, which fails this check, so the method
            ' returns before anything is cleared.
            If My.Computer.FileSystem.FileExists(tFileName) = False Then Exit Sub
            Dim EditType As String
            Dim DlgWin As New WinMsgTip
            ' The open document comes back when the file cannot be opened.
            Dim oldPages As ArrayList = ArrPages

            DlgWin.LabTip = OpenDocMessage

            ' Takes the text after the last dot, lowercased, so "Lesson.Final.PTS" gives "pts". A
            ' name with no dot yields the whole name, which matches no case, so nothing is loaded.
            EditType = tFileName.Substring(tFileName.LastIndexOf(".") + 1).ToLower ' La Ext

            Select Case EditType
                ' All four extensions share one binary page-list format read with BinaryFormatter.
                Case "pts", "vns", "abu", "eps" ' tệp chương trình riêng
                    Try
                        DlgWin.Topmost = True
                        DlgWin.Show()

                        ' Runs on the pages still in the old list. If loading fails, KeepPages
                        ' brings back these same page objects, with PageClearVideo already
                        ' applied.
                        For Each Page As PageNormal In ArrPages
                            Page.PageClearVideo()
                        Next

                        DlgWin.Cursor = System.Windows.Input.Cursors.Wait
                        ' Lets the tip window and wait cursor paint before the load blocks the UI
                        ' thread.
                        System.Windows.Forms.Application.DoEvents()
                        ' oldPages still refers to the previous list, so this new list is what
                        ' KeepPages later checks for emptiness.
                        ArrPages = New ArrayList()
                        Dim ArrPageLists As ArrayList
                        Using stream As New FileStream(tFileName, FileMode.Open)
                            Dim bs As New Binary.BinaryFormatter()
                            ' During deserialization this binder decides which types the stored
                            ' type names resolve to.
                            bs.Binder = New CustomizedBinder() ' áp dụng chuyển đổi từ binder này
                            ' The result must be an ArrayList. Any other type fails the late-bound
                            ' assignment, and the Catch below then restores the old pages.
                            ArrPageLists = bs.Deserialize(stream)
                        End Using
                        ' Both counters start at 0 and advance in step with each RestorePage call.
                        ' RestorePage therefore sees the index and number of the page it is
                        ' adding.
                        CuPageIndex = 0
                        iPageNumber = 0
                        ClearLBPageShot()

                        ' The mini toolbar's thumbnail list is only cleared when that toolbar is
                        ' in use (isMiniToolBar = 1).
                        If ModMain.isMiniToolBar = 1 Then MiniBar.ThumbWin.ClearLBPageShot()

                        ' Items are restored in stored order. An empty list adds no pages. The
                        ' Short counter limits a file to 32767 pages.
                        For i As Short = 0 To ArrPageLists.Count - 1
                            RestorePage(ArrPageLists.Item(i))
                            CuPageIndex = CuPageIndex + 1
                            iPageNumber = iPageNumber + 1
                        Next
                        ShowFirstPage()
                        ' Only this branch records the file name; the import branches leave
                        ' CuFileNm as it was.
                        CuFileNm = tFileName

                        inkColor = inkColor
                        inkColorF = inkColorF
                        InkW = InkW
                        ' A document that has just been opened starts out unedited.
                        bolEdited = False

                        Me.Visibility = Windows.Visibility.Visible
                        MyFrame1.Visibility = Windows.Visibility.Visible
                        SetCtrlBEnable()
                    Catch ex As System.Exception
                        ' KeepPages only restores when ArrPages is still empty. If some pages were
                        ' restored before the error, those partial pages stay.
                        KeepPages(oldPages)
                        ' lỗi nhập tức là tệp bị sử dụng hoặc hỏng
                        System.Windows.MessageBox.Show(ex.ToString.Replace("Paintshow", OemInfo.AppTitle), "Error", MessageBoxButton.OK)
                    Finally
                        ' Finally also runs when a branch leaves through Exit Sub, so the tip
                        ' window closes on every path.
                        DlgWin.Close()
                    End Try

                Case "xls", "xlsx"

                    Try
                        DlgWin.Topmost = True
                        DlgWin.Show()

                        For Each Page As PageNormal In ArrPages
                            Page.PageClearVideo()
                        Next

                        DlgWin.Cursor = System.Windows.Input.Cursors.Wait
                        System.Windows.Forms.Application.DoEvents()
                        ArrPages = New ArrayList()
                        CuPageIndex = 0
                        iPageNumber = 0
                        ClearLBPageShot()
                        ' Late-bound COM automation needs Excel to be installed. If it is not,
                        ' CreateObject throws and the Catch restores the old pages.
                        Dim oExcel = CreateObject("Excel.Application")
                        oExcel.Workbooks.Open(tFileName)
                        oExcel.Visible = True
                        ' Excel worksheet indexes start at 1, so the loop runs from 1 to Count.
                        For i As Short = 1 To oExcel.Worksheets.Count
                            Dim newPgX As New PageNormal()
                            newPgX.MWin = Me

                            newPgX.inkColor = mInkColor
                            newPgX.inkColorF = mInkColorF
                            ' On the first pass CuPage is the page that was current before the
                            ' import. After that it is the page just built, so every new page
                            ' inherits the original page's FitToCurve and IgnorePressure, or False
                            ' when there was none.
                            If CuPage Is Nothing Then
                                newPgX.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                                newPgX.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                            Else
                                newPgX.BackInkCan0.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                                newPgX.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                            End If

                            newPgX.InkW = mInkW
                            newPgX.InkH = mInkH
                            newPgX.SetOpMode(CuMode)
                            newPgX.CuBgMode = BgMode.BgWhite
                            ' Number is read before iPageNumber is incremented, so the first sheet
                            ' becomes page 0.
                            newPgX.Number = iPageNumber
                            MyFrame1.Content = newPgX

                            MyFrame1.Visibility = Windows.Visibility.Visible

                            System.Windows.Forms.Application.DoEvents()
                            ' The page is added to ArrPages and the thumbnail list before
                            ' ShowPage. PageCount - 1 then points at this new page.
                            ArrPages.Add(newPgX)
                            AddVisualToLB(newPgX)
                            CuPageIndex = CuPageIndex + 1
                            iPageNumber = iPageNumber + 1
                            ' Later steps in this pass add the image through CuPage, so CuPage
                            ' must already be the new page.
                            CuPage = newPgX
                            ShowPage(PageCount - 1, False)
                            tbPages.Foreground = Windows.Media.Brushes.White
                            Dim excel_sheet1 = oExcel.Worksheets(i)
                            Dim usedrange
                            usedrange = excel_sheet1.UsedRange
                            ' Excel's constants 1 and 2 mean "as shown on screen" and "bitmap", so
                            ' the used range goes to the clipboard as a bitmap.
                            usedrange.CopyPicture(1, 2)
                            ' When no image reached the clipboard, the sheet's page is kept but
                            ' stays blank.
                            If Clipboard.ContainsImage() = True Then

                                Dim newImage = CuPage.AddInkImage(GetBitmapSourceFromClipboard()) ' thêm vào canvas

                                newImage.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                                newImage.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                                ' AddInkImage gives the image a position, and BeginOP is added to
                                ' it. For example, a left of 10 with BeginOP.X = 200 places the
                                ' image at 210. RecImgCan receives the same shifted coordinates.
                                Dim op01 = Canvas.GetLeft(newImage)
                                Dim op02 = Canvas.GetTop(newImage)
                                Canvas.SetLeft(newImage, CuPage.BeginOP.X + op01)
                                Canvas.SetTop(newImage, CuPage.BeginOP.Y + op02)
                                CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, newImage, CuPage.BeginOP.X + op01, CuPage.BeginOP.Y + op02)
                            End If
                        Next i

                        oExcel.Quit()
                        ' A workbook with no worksheets produces no pages, so the previous
                        ' document is put back. Finally still closes the tip window.
                        If ArrPages.Count = 0 Then KeepPages(oldPages) : Exit Sub

                        ShowFirstPage()


                        SetCtrlBEnable()

                    Catch ex As System.Exception
                        KeepPages(oldPages)
                        ' Tệp bị hỏng.nhập
                        System.Windows.MessageBox.Show(ex.Message, "Error", MessageBoxButton.OK)
                    Finally
                        DlgWin.Close()
                    End Try

                Case "pdf"
                    Try
                        DlgWin.Topmost = True
                        DlgWin.Show()

                        For Each Page As PageNormal In ArrPages
                            Page.PageClearVideo()
                        Next

                        DlgWin.Cursor = System.Windows.Input.Cursors.Wait
                        System.Windows.Forms.Application.DoEvents()
                        ArrPages = New ArrayList()
                        CuPageIndex = 0
                        iPageNumber = 0
                        ClearLBPageShot()
                        Dim oPdfAno As Acrobat.CAcroPDDoc = Nothing
                        Dim oPdfAno_page As Acrobat.CAcroPDPage = Nothing
                        Dim oPdfAno_size As Acrobat.CAcroPoint
                        Dim oPdfNo_rect As Acrobat.CAcroRect = Nothing

                        ' Needs Acrobat's COM server. If it is missing, the error lands in the
                        ' Catch, which shows the AdobeAcrobat resource text rather than the
                        ' exception.
                        oPdfAno = CreateObject("AcroExch.PDDoc")
                        ' Open returns False for a file Acrobat cannot open. Throwing sends that
                        ' case to the same Catch and the old pages are restored.
                        If (oPdfAno.Open(tFileName) = False) Then
                            Throw New IO.FileNotFoundException()
                        End If

                        Dim nPages As Integer
                        nPages = oPdfAno.GetNumPages()

                        ' Acrobat page indexes start at 0, so the loop runs to nPages - 1.
                        For nPageIndex As Integer = 0 To nPages - 1

                            oPdfAno_page = oPdfAno.AcquirePage(nPageIndex)
                            oPdfAno_size = oPdfAno_page.GetSize()
                            ' The rectangle spans the whole page, from (0, 0) to the page size
                            ' that GetSize reports.
                            oPdfNo_rect = CreateObject("AcroExch.Rect")
                            oPdfNo_rect.Left = 0
                            oPdfNo_rect.right = oPdfAno_size.x
                            oPdfNo_rect.Top = 0
                            oPdfNo_rect.bottom = oPdfAno_size.y
                            ' Copies the rectangle to the clipboard from origin (0, 0) at zoom
                            ' 100, i.e. at the page's own size.
                            oPdfAno_page.CopyToClipboard(oPdfNo_rect, 0, 0, 100)
                            Dim bd As IDataObject = Clipboard.GetDataObject()
                            ' A PDF page that leaves no bitmap on the clipboard gets no page at
                            ' all, unlike the Excel branch, which keeps a blank page.
                            If bd.GetDataPresent(DataFormats.Bitmap) Then
                                ' The bitmap is read from the clipboard before the page is
                                ' created, so later steps cannot replace the clipboard contents
                                ' first.
                                Dim bmpSrc As BitmapSource = GetBitmapSourceFromClipboard()
                                Dim newPg As New PageNormal

                                newPg.MWin = Me
                                newPg.inkColor = mInkColor
                                newPg.inkColorF = mInkColorF
                                If CuPage Is Nothing Then
                                    newPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                                    newPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                                Else
                                    newPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                                    newPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                                End If

                                newPg.InkW = mInkW
                                newPg.InkH = mInkH
                                newPg.SetOpMode(CuMode)
                                newPg.CuBgMode = BgMode.BgWhite
                                newPg.Number = iPageNumber
                                MyFrame1.Content = newPg
                                MyFrame1.Visibility = Windows.Visibility.Visible
                                System.Windows.Forms.Application.DoEvents()
                                ArrPages.Add(newPg)
                                AddVisualToLB(newPg)
                                CuPageIndex = CuPageIndex + 1
                                iPageNumber = iPageNumber + 1
                                CuPage = newPg
                                ShowPage(PageCount - 1, False)
                                tbPages.Foreground = Windows.Media.Brushes.White
                                Dim newImage = CuPage.AddInkImage(bmpSrc)
                                newImage.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                                newImage.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                                Dim op01 = Canvas.GetLeft(newImage)
                                Dim op02 = Canvas.GetTop(newImage)
                                Canvas.SetLeft(newImage, CuPage.BeginOP.X + op01)
                                Canvas.SetTop(newImage, CuPage.BeginOP.Y + op02)
                                CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, newImage, CuPage.BeginOP.X + op01, CuPage.BeginOP.Y + op02)

                            End If

                        Next nPageIndex
                        ShowFirstPage()


                        SetCtrlBEnable()
                    Catch ex As System.Exception
                        ' Every failure here, whether a bad file or a missing Acrobat, shows the
                        ' same localized message.
                        KeepPages(oldPages)
                        ' Tệp bị hỏng.nhập
                        System.Windows.MessageBox.Show(RES("AdobeAcrobat") + " ！")
                    Finally
                        DlgWin.Close()
                    End Try
                Case "ppt", "pptx"
                    Try
                        DlgWin.Topmost = True
                        DlgWin.Show()

                        For Each Page As PageNormal In ArrPages
                            Page.PageClearVideo()
                        Next

                        DlgWin.Cursor = System.Windows.Input.Cursors.Wait
                        System.Windows.Forms.Application.DoEvents()
                        ArrPages = New ArrayList()
                        CuPageIndex = 0
                        iPageNumber = 0
                        ClearLBPageShot()

                        ' A Nothing result makes the Length check throw. The Catch then restores
                        ' the old pages just as an empty array does.
                        Dim imgs() As System.Drawing.Bitmap = convertPPTToImage(tFileName)
                        ' No slides means no pages, so the previous document is restored. Finally
                        ' still closes the tip window.
                        If imgs.Length = 0 Then KeepPages(oldPages) : Exit Sub

                        For i As Integer = 0 To imgs.Length - 1
                            Dim newPg As New PageNormal

                            newPg.MWin = Me
                            newPg.inkColor = mInkColor
                            newPg.inkColorF = mInkColorF
                            If CuPage Is Nothing Then
                                newPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                                newPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                            Else
                                newPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                                newPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                            End If

                            newPg.InkW = mInkW
                            newPg.InkH = mInkH
                            newPg.SetOpMode(CuMode)
                            newPg.CuBgMode = BgMode.BgWhite
                            newPg.Number = iPageNumber
                            MyFrame1.Content = newPg
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            System.Windows.Forms.Application.DoEvents()
                            ArrPages.Add(newPg)
                            AddVisualToLB(newPg)
                            CuPageIndex = CuPageIndex + 1
                            iPageNumber = iPageNumber + 1
                            CuPage = newPg
                            ShowPage(PageCount - 1, False)
                            tbPages.Foreground = Windows.Media.Brushes.White
                            ' Slide i becomes page i, so slide order is page order.
                            Dim newImage = CuPage.AddInkImage(GetBitmapSourceFromBitmap(imgs(i))) ' thêm vào canvas
                            ' The converted BitmapSource is what the canvas keeps. Each GDI+
                            ' bitmap is disposed inside the loop instead of all of them after it.
                            imgs(i).Dispose()
                            Dim op01 = Canvas.GetLeft(newImage)
                            Dim op02 = Canvas.GetTop(newImage)
                            Canvas.SetLeft(newImage, CuPage.BeginOP.X + op01)
                            Canvas.SetTop(newImage, CuPage.BeginOP.Y + op02)
                            CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, newImage, CuPage.BeginOP.X + op01, CuPage.BeginOP.Y + op02)
                        Next

                        ShowFirstPage()


                        SetCtrlBEnable()
                    Catch ex As System.Exception
                        KeepPages(oldPages)
                        ' Tệp bị hỏng.nhập
                        System.Windows.MessageBox.Show(ex.Message, "Error", MessageBoxButton.OK)
                    Finally
                        DlgWin.Close()
                    End Try
                Case "doc", "docx"
                    Try
                        DlgWin.Topmost = True
                        DlgWin.Show()

                        For Each Page As PageNormal In ArrPages
                            Page.PageClearVideo()
                        Next

                        DlgWin.Cursor = System.Windows.Input.Cursors.Wait
                        System.Windows.Forms.Application.DoEvents()
                        ArrPages = New ArrayList()
                        CuPageIndex = 0
                        iPageNumber = 0
                        ClearLBPageShot()
                        ' The main window's native handle is passed to the Word converter along
                        ' with the screen size.
                        Dim h As IntPtr = (New WindowInteropHelper(Me)).Handle
                        Dim imgs() As System.Drawing.Bitmap = ConvertToImage.ConvertWordToImageWithClipBoard(tFileName, ScrW, ScrH, h)
                        ' A document that yields no images restores the previous pages and exits,
                        ' as in the PowerPoint branch.
                        If imgs.Length = 0 Then KeepPages(oldPages) : Exit Sub
                        For i As Integer = 0 To imgs.Length - 1
                            Dim newPg As New PageNormal

                            newPg.MWin = Me
                            newPg.inkColor = mInkColor
                            newPg.inkColorF = mInkColorF
                            If CuPage Is Nothing Then
                                newPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                                newPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                            Else
                                newPg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                                newPg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                            End If

                            newPg.InkW = mInkW
                            newPg.InkH = mInkH
                            newPg.SetOpMode(CuMode)
                            newPg.CuBgMode = BgMode.BgWhite
                            newPg.Number = iPageNumber
                            MyFrame1.Content = newPg
                            MyFrame1.Visibility = Windows.Visibility.Visible
                            System.Windows.Forms.Application.DoEvents()
                            ArrPages.Add(newPg)
                            AddVisualToLB(newPg)
                            CuPageIndex = CuPageIndex + 1
                            iPageNumber = iPageNumber + 1
                            CuPage = newPg
                            ShowPage(PageCount - 1, False)
                            tbPages.Foreground = Windows.Media.Brushes.White
                            ' The same placement as the other branches: AddInkImage's position
                            ' plus BeginOP, recorded through RecImgCan.
                            Dim newImage = CuPage.AddInkImage(GetBitmapSourceFromBitmap(imgs(i))) ' thêm vào canvas
                            imgs(i).Dispose()
                            Dim op01 = Canvas.GetLeft(newImage)
                            Dim op02 = Canvas.GetTop(newImage)
                            Canvas.SetLeft(newImage, CuPage.BeginOP.X + op01)
                            Canvas.SetTop(newImage, CuPage.BeginOP.Y + op02)
                            CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, newImage, CuPage.BeginOP.X + op01, CuPage.BeginOP.Y + op02)
                        Next
                        ShowFirstPage()


                        SetCtrlBEnable()
                    Catch ex As System.Exception
                        KeepPages(oldPages)
                        ' Tệp bị hỏng.nhập
                        System.Windows.MessageBox.Show(ex.Message, "Error", MessageBoxButton.OK)
                    Finally
                        DlgWin.Close()
                    End Try
            End Select

        Catch ex As System.Exception
            ' Only errors that escape the branch handlers reach here, so no page restore is
            ' attempted.
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Used after a failed or empty load. It puts back the list captured before loading, rebuilds
    ''' the thumbnail list from those pages, and shows the first one.
    ''' </summary>
    Private Sub KeepPages(ByVal oldPages As ArrayList)
        ' Pages that were loaded before a failure are kept as they are. For example, if an Excel
        ' error hits on sheet 3, the two pages already built remain and the old document is not
        ' restored.
        If ArrPages.Count > 0 Then Exit Sub
        ArrPages = oldPages
        ' The thumbnail list still shows whatever the failed load added, so it is cleared and
        ' refilled from the old pages in their order.
        ClearLBPageShot()
        For Each pg As PageNormal In ArrPages
            AddVisualToLB(pg)
        Next
        ShowFirstPage()
    End Sub
End Class ' WinMain
