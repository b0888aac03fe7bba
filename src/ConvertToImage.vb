''' <summary>
''' 用 Word（CreateObject）把文档逐页复制为图片到剪贴板，再取出为位图。
''' </summary>
Public Class ConvertToImage
    Private Declare Function OpenClipboard Lib "user32" (ByVal hWndNewOwner As IntPtr) As Boolean
    Private Declare Function CloseClipboard Lib "user32" () As Boolean
    Private Declare Function GetClipboardData Lib "user32" (ByVal uFormat As Integer) As IntPtr
    ''' <summary>
    ''' The standard clipboard format number for an enhanced metafile.
    ''' </summary>
    Private Const CF_ENHMETAFILE As Integer = 14

    ' 每页一张位图，按比例缩放到 w × h 之内
    Public Shared Function ConvertWordToImageWithClipBoard(ByVal fileName As String, ByVal w As Double, ByVal h As Double, ByVal hwnd As IntPtr) As System.Drawing.Bitmap()
        Dim imgs As New List(Of System.Drawing.Bitmap)
        ' Word is driven late-bound through COM, so it must be installed, and each call on it is
        ' checked only at run time.
        Dim wordApp As Object = CreateObject("Word.Application")
        wordApp.Visible = False
        Dim aDoc As Object = wordApp.Documents.Open(fileName)
        Try
            Dim n As Integer = aDoc.ComputeStatistics(2)     'wdStatisticPages
            For i As Integer = 1 To n
                wordApp.Selection.GoTo(1, 1, i)             'wdGoToPage, wdGoToAbsolute
                ' "\Page" is Word's built-in bookmark for the page holding the selection, which
                ' GoTo has just put at the start of page i.
                wordApp.Selection.Bookmarks("\Page").Range.CopyAsPicture()
                If OpenClipboard(hwnd) Then
                    Try
                        Dim hEmf As IntPtr = GetClipboardData(CF_ENHMETAFILE)
                        If hEmf <> IntPtr.Zero Then
                            ' False leaves the handle undeleted on Dispose, as the clipboard owns
                            ' it.
                            Using mf As New System.Drawing.Imaging.Metafile(hEmf, False)
                                ' The smaller ratio keeps the page's shape: 800 x 1000 into 400 x
                                ' 400 gives k 0.4 and a 320 x 400 bitmap.
                                Dim k As Double = Math.Min(w / mf.Width, h / mf.Height)
                                Dim bmp As New System.Drawing.Bitmap(CInt(mf.Width * k), CInt(mf.Height * k))
                                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                                    g.Clear(System.Drawing.Color.White)
                                    g.DrawImage(mf, 0, 0, bmp.Width, bmp.Height)
                                End Using
                                imgs.Add(bmp)
                            End Using
                        End If
                    Finally
                        ' Closed even when drawing throws, so the clipboard is free for the next
                        ' page.
                        CloseClipboard()
                    End Try
                End If
            Next
        Finally
            aDoc.Close(0)                                   'wdDoNotSaveChanges
            wordApp.Quit()
        End Try
        ' A page whose picture could not be read is skipped, so the array can be shorter than the
        ' page count.
        Return imgs.ToArray()
    End Function
End Class
