' Turns a PowerPoint file or a PDF into slide images for the window's pages, driving the installed
' Office or Acrobat through COM. convertPPTToImage has PowerPoint export every slide into a fresh
' ConvertToImage folder, then orders the files with SortByNumber, which ranks paths through
' Compare and GetNumbers, and returns them scaled to the screen. pdfToImage copies each PDF page
' through the clipboard and places it as an image on a new page that it adds to ArrPages and makes
' current.
Imports System.IO
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps
Imports System.Windows.Xps.Serialization
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Runtime.CompilerServices
Imports Acrobat
Imports System.Printing

Partial Public Class WinMain
    Inherits System.Windows.Window

    Private Function convertPPTToImage(ByVal strPath As String) As Bitmap()
        Dim ArrAllPics() As Bitmap = Nothing
        Try
            Dim powerpointApp As Object
            Dim presentation As Object
            Dim exportFailed As Boolean
            ' The folder is deleted and recreated on every call, so images left from an earlier
            ' export never mix with this one.
            Dim SaveFolder = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "ConvertToImage")
            Try
                'late binding here so I don't have to add a reference to PowerPoint
                powerpointApp = CreateObject("PowerPoint.Application")
                If System.IO.Directory.Exists(SaveFolder) Then
                    System.IO.Directory.Delete(SaveFolder, True)
                End If
                System.IO.Directory.CreateDirectory(SaveFolder)
                presentation = powerpointApp.Presentations.Open(strPath, True, True, False)
                ' The export writes one image per slide into SaveFolder, and those files are read
                ' back below as *.jpg.
                presentation.SaveAs(SaveFolder, 17, False)
                presentation.Close()
                powerpointApp.Quit()
            Catch ex As Exception
                If Not presentation Is Nothing Then
                    presentation.Close()
                    powerpointApp.Quit()
                End If
                System.Windows.MessageBox.Show("Create PowerPoint Object failed", "Error", System.Windows.MessageBoxButton.OK)
                exportFailed = True
            End Try
            Dim objProcess As Process
            For Each objProcess In Process.GetProcesses()
                If objProcess.ProcessName = "POWERPNT" Then
                    objProcess.Kill()
                End If
            Next
            ' A failed export gives no slides, whatever the folder holds, so the caller keeps its
            ' document.
            If exportFailed Then Return New Bitmap() {}
            Dim PFiles() As String = IO.Directory.GetFiles(SaveFolder,
                                            "*.jpg", IO.SearchOption.AllDirectories)    '后缀名

            ' SortByNumber reorders the paths by the digits in their names, so
            ' ArrAllPics follows slide numbering rather than the order GetFiles returns.
            SortByNumber(PFiles)
            ' With no images found this gives an empty array, since ReDim to -1 leaves zero
            ' elements.
            ReDim ArrAllPics(PFiles.Length - 1)
            For j As Integer = 0 To PFiles.Length - 1
                Using fs As FileStream = File.OpenRead(PFiles(j))
                    Dim img As Bitmap = New Bitmap(fs)
                    ' Each slide is stretched, not cropped, to the screen size less 40 by 80
                    ' pixels and ignores its own aspect ratio; with ScrW 1920 and ScrH 1080 every
                    ' bitmap is 1880 by 1000.
                    Dim SmallImg As Bitmap = New Bitmap(ScrW - 40, ScrH - 80, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim g As Graphics = Graphics.FromImage(SmallImg)
                    g.DrawImage(img, 0, 0, CSng(ScrW - 40), CSng(ScrH - 80))

                    ArrAllPics(j) = SmallImg
                    g.Dispose()
                    img.Dispose()
                End Using
            Next
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message holds the full text of
            ' the original, including its stack trace.
            Throw New Exception(ex.ToString())
        End Try
        Return ArrAllPics
    End Function

    Private Sub SortByNumber(ByRef strFiles As String())

        ' An insertion sort: each name moves back past the earlier names with larger numbers,
        ' which shift up one slot, and stops after the nearest one whose number is not larger.
        For i As Integer = 1 To strFiles.Length - 1
            Dim strFile As String = strFiles(i)
            ' The loop runs down to -1 so that a name smaller than every earlier one reaches the k
            ' < 0 branch and lands in slot 0.
            For k As Integer = i - 1 To -1 Step -1
                ' Compare is true when the earlier number is not larger, so equal numbers keep
                ' their order; for 3, 10, 2 the 2 shifts 10 and 3 up and ends in slot 0, giving 2,
                ' 3, 10.
                If k < 0 OrElse Compare(strFile, strFiles(k)) Then
                    strFiles(k + 1) = strFile
                    Exit For
                End If
                strFiles(k + 1) = strFiles(k)
            Next
        Next
    End Sub

    Private Function Compare(ByVal Str_first As String, ByVal Str_Secend As String) As Boolean
        ' GetNumbers reads the whole path, so digits in folder names are joined in front of the
        ' slide's own digits, the same prefix for every file in the folder.
        Dim NumberFirst As Integer = GetNumbers(Str_first)
        Dim NumberSec As Integer = GetNumbers(Str_Secend)
        If NumberFirst > NumberSec Or NumberFirst = NumberSec = True Then
            Return True '包括相等等于也返回true
        Else
            Return False
        End If
    End Function

    Public Function GetNumbers(ByVal p_str As String) As Integer
        Dim strValue As String = ""
        If (p_str = "") Then
            strValue = 0
        End If
        ' Every character that Char.IsNumber accepts is appended in order, so "Slide12.jpg" gives
        ' "12" and "a1b2" gives "12", not 1 or 2.
        For Each c As Char In p_str
            If Char.IsNumber(c) Then
                strValue = strValue + c.ToString()
            End If
        Next
        ' The digit string becomes the Integer result through Visual Basic's implicit conversion.
        Return strValue
    End Function

    Public Sub pdfToImage(strPdfName As String)
        Dim CanImage As InkCanImage
        Dim m_AcroDoc As CAcroPDDoc = Nothing
        Dim m_AcroPage As CAcroPDPage = Nothing
        Dim m_AcroPoint As CAcroPoint
        Dim m_AcroRect As CAcroRect = Nothing

        Try
            ' Open the file.
            m_AcroDoc = CreateObject("AcroExch.PDDoc")
            If m_AcroDoc.Open(strPdfName) = False Then
                Throw New System.IO.FileNotFoundException()
            End If

            ' Read file attributes.
            Dim numPages As Integer = m_AcroDoc.GetNumPages()

            ' Get each page.
            For i As Integer = 0 To numPages - 1
                ' Pages are acquired by zero-based index, from 0 to numPages - 1.
                m_AcroPage = m_AcroDoc.AcquirePage(i)
                m_AcroPoint = m_AcroPage.GetSize()

                ' A new rectangle is made for each page because each one is released at the end of
                ' its pass, and it spans the page's full size from the origin.
                m_AcroRect = CreateObject("AcroExch.Rect")

                m_AcroRect.Left = 0
                m_AcroRect.right = m_AcroPoint.x
                m_AcroRect.Top = 0
                m_AcroRect.bottom = m_AcroPoint.y

                m_AcroPage.CopyToClipboard(m_AcroRect, 0, 0, 100)
                Dim ido As System.Windows.IDataObject = System.Windows.Clipboard.GetDataObject()
                ' A page that puts no bitmap on the clipboard adds no page here but is still
                ' released below.
                If ido.GetDataPresent(System.Windows.DataFormats.Bitmap) Then
                    Dim pg As New PageNormal
                    pg.MWin = Me
                    pg.inkColor = mInkColor
                    pg.inkColorF = mInkColorF
                    ' With no current page the new page starts with curve fitting off and pressure
                    ' used; otherwise it takes both settings from the current page so imported
                    ' pages match the pen in use.
                    If CuPage Is Nothing Then
                        pg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = False
                        pg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = False
                    Else
                        pg.BackInkCan0.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                        pg.BackInkCan0.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure
                    End If
                    pg.InkW = CShort(mInkW)
                    pg.InkH = CShort(mInkH)
                    pg.SetOpMode(CuMode)
                    pg.CuBgMode = ModMain.BgMode.BgBlack
                    MyFrame1.Content = pg
                    MyFrame1.Visibility = System.Windows.Visibility.Visible
                    ' DoEvents lets the frame process the new content before the page is listed
                    ' and shown.
                    System.Windows.Forms.Application.DoEvents()
                    ArrPages.Add(pg)
                    AddVisualToLB(pg)
                    CuPageIndex += 1
                    ' The new page must be current before AddInkImage, which is called on CuPage.
                    CuPage = pg
                    ShowPage(PageCount - 1, False)
                    tbPages.Foreground = System.Windows.Media.Brushes.White

                    CanImage = CuPage.AddInkImage(GetBitmapSourceFromClipboard()) '添加了位图

                    CanImage.DefaultDrawingAttributes.FitToCurve = CuPage.BackInkCan0.DefaultDrawingAttributes.FitToCurve
                    CanImage.DefaultDrawingAttributes.IgnorePressure = CuPage.BackInkCan0.DefaultDrawingAttributes.IgnorePressure

                    Dim EmfL As Double = System.Windows.Controls.Canvas.GetLeft(CanImage)
                    Dim EmfT As Double = System.Windows.Controls.Canvas.GetTop(CanImage)
                    ' The image is shifted by the page's BeginOP, and RecImgCan gets the same
                    ' shifted position, so the recorded place matches where the image sits.
                    System.Windows.Controls.Canvas.SetLeft(CanImage, CuPage.BeginOP.X + EmfL)
                    System.Windows.Controls.Canvas.SetTop(CanImage, CuPage.BeginOP.Y + EmfT)
                    CuPage.NewCmdCls.RecImgCan(CuPage.myDrapCan0, CanImage, CuPage.BeginOP.X + EmfL, CuPage.BeginOP.Y + EmfT)
                End If
                ' Each page and its rectangle are released once the page is copied.
                Marshal.ReleaseComObject(m_AcroPage)
                Marshal.ReleaseComObject(m_AcroRect)
            Next i

            ' Close the document.
            m_AcroDoc.Close()

            ' Release the document.
            Marshal.ReleaseComObject(m_AcroDoc)
            m_AcroDoc = Nothing

            Dim allProc As Process() = Process.GetProcesses()
            For Each p As Process In allProc
                If p.ProcessName = "Acrobat" Then
                    p.Kill()
                End If
            Next

        Catch ex As Exception
            ' A failure on the way still closes and releases the document.
            If m_AcroDoc IsNot Nothing Then m_AcroDoc.Close() : Marshal.ReleaseComObject(m_AcroDoc)
            Throw New Exception(ex.ToString())
        End Try

    End Sub
End Class
