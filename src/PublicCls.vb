Imports System.IO
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging

''' <summary>
''' 图片格式转换与导出（ISF、XPS）。为模块，故也可不加 PublicCls. 直接调用。
''' </summary>
Public Module PublicCls

    ' System.Drawing 图片 → WPF BitmapImage，经 fmt（jpg/png/bmp/gif）编码
    Public Function Bitmap2BitmapImage(ByVal bmp As System.Drawing.Image, ByVal fmt As String) As BitmapImage
        ' Save writes the encoded picture into ms, so the stream is rewound before BitmapImage
        ' reads it; with CacheOption OnLoad the whole picture is decoded during EndInit, so the
        ' returned image does not depend on ms later.
        Dim ms As New MemoryStream
        bmp.Save(ms, DrawingFormat(fmt))
        ms.Position = 0
        Dim img As New BitmapImage
        img.BeginInit()
        img.CacheOption = BitmapCacheOption.OnLoad
        img.StreamSource = ms
        img.EndInit()
        Return img
    End Function

    ' WPF 图片 → System.Drawing.Bitmap，经 fmt 编码
    Public Function BitmapImage2Bitmap(ByVal src As BitmapSource, ByVal fmt As String) As System.Drawing.Bitmap
        Dim enc As BitmapEncoder
        ' fmt is compared lower-cased, as in DrawingFormat; "png", an unknown name or an empty
        ' string all fall through to PNG.
        Select Case LCase(fmt)
            Case "jpg", "jpeg"
                enc = New JpegBitmapEncoder
            Case "bmp"
                enc = New BmpBitmapEncoder
            Case "gif"
                enc = New GifBitmapEncoder
            Case Else
                enc = New PngBitmapEncoder
        End Select
        enc.Frames.Add(BitmapFrame.Create(src))
        Dim ms As New MemoryStream
        enc.Save(ms)
        ' The Bitmap is built on ms, which holds the single encoded frame, and ms is left open
        ' because a System.Drawing.Bitmap made from a stream reads from it for its lifetime.
        Return New System.Drawing.Bitmap(ms)
    End Function

    Private Function DrawingFormat(ByVal fmt As String) As System.Drawing.Imaging.ImageFormat
        Select Case LCase(fmt)
            Case "jpg", "jpeg"
                Return System.Drawing.Imaging.ImageFormat.Jpeg
            Case "bmp"
                Return System.Drawing.Imaging.ImageFormat.Bmp
            Case "gif"
                Return System.Drawing.Imaging.ImageFormat.Gif
            Case Else
                Return System.Drawing.Imaging.ImageFormat.Png
        End Select
    End Function

    ' 笔迹存为 ISF 文件
    Public Sub SaveInkFile(ByVal ink As InkCanvas, ByVal path As String)
        Using fs As New FileStream(path, FileMode.Create)
            ink.Strokes.Save(fs)
        End Using
    End Sub

    ' 所有页面写入一个 XPS 文件，每页一张；未显示过的页按主屏大小排版
    Public Sub VisualToXps(ByVal pages As ArrayList, ByVal path As String)
        ' The old file is deleted first so the package is created fresh instead of opened with its
        ' old parts.
        If File.Exists(path) Then File.Delete(path)
        Dim doc As New XpsDocument(path, FileAccess.ReadWrite)
        Dim vc As VisualsToXpsDocument = XpsDocument.CreateXpsDocumentWriter(doc).CreateVisualsCollator()
        ' BeginBatchWrite and EndBatchWrite bracket the loop so each Write becomes one page of a
        ' single fixed document.
        vc.BeginBatchWrite()
        For Each pg As FrameworkElement In pages
            ' A page never shown has ActualWidth 0 and no layout. Measuring and arranging it at
            ' screen size gives it one, for example Rect(0, 0, 1920, 1080) on a 1920×1080 screen.
            If pg.ActualWidth = 0 Then
                Dim sz As New Size(SystemParameters.PrimaryScreenWidth, SystemParameters.PrimaryScreenHeight)
                pg.Measure(sz)
                pg.Arrange(New Rect(sz))
            End If
            vc.Write(pg)
        Next
        vc.EndBatchWrite()
        doc.Close()
    End Sub

End Module
