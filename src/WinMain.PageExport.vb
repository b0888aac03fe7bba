' Turns a page into a flat list of serializable entries and exports the current page to an image,
' ink or XPS file. getPageList writes the entries in a fixed order: page ink, background mode,
' background image entries, page number, one entry per shape on the first InkCanvas, then one
' entry per media, text or link control on the drag canvas. Each image control becomes its own
' nested list built by getImageCanList. ExportFile asks for a target path and hands off by
' extension to ExportImage or PublicCls. When HardwareNotFound is set, visualHost is taken off the
' drag canvas while the list is built and put back in front at the end.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes


Partial Public Class WinMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds the list for the PageNormal at ArrPages(pIdx); any entry of another type makes the
    ''' CType throw. A reader has to consume the entries in the same order they are added here,
    ''' because entry types vary by position.
    ''' </summary>
    Private Function getPageList(pIdx As Int16) As ArrayList
        Dim ArrPage As ArrayList = New ArrayList
        Dim InkC As StrokeCollectionConverter = New StrokeCollectionConverter
        Dim Pg As PageNormal = CType(ArrPages(pIdx), PageNormal)
        ' visualHost comes off the drag canvas here and goes back in at index 0 at the end, so
        ' while it is out, Children(0) must be the InkCanvas and the later control loop can start
        ' at 1.
        If HardwareNotFound Then
            Pg.myDrapCan0.Children.Remove(Pg.visualHost)
        End If
        Dim Pcc As Pscs.DragCanvas = Pg.myDrapCan0
        Dim obj As Object
        ' DirectCast throws InvalidCastException if the first child is not an InkCanvas.
        Dim inkC0 As InkCanvas = DirectCast(Pcc.Children(0), InkCanvas)

        ' The first entry is always present: the stroke collection in the converter's string form,
        ' or the sentinel "NoStrokes" when the canvas has no ink.
        If inkC0.Strokes.Count > 0 Then
            ArrPage.Add(InkC.ConvertToString(inkC0.Strokes))
        Else
            ArrPage.Add("NoStrokes")
        End If
        ArrPage.Add(Int16.Parse(Pg.CuBgMode))
        Select Case Pg.CuBgMode

            ' Image backgrounds add exactly one SerImage, made from the background brush as a jpg
            ' Bitmap. Other modes add a SerImage only when CuBackImgS is set, and then always add
            ' "NoBackPicture". For example, a non-image mode with CuBackImgS set yields strokes,
            ' mode, SerImage, "NoBackPicture", number, and so on.
            Case ModMain.BgMode.BgImage, ModMain.BgMode.bgImageS
                obj = Pg.Background
                ' Assigning the Object to an ImageBrush fails at run time if the background is
                ' some other brush type.
                Dim ImgBg As ImageBrush = obj
                Dim bx As Bitmap = PublicCls.BitmapImage2Bitmap(ImgBg.ImageSource, "jpg")
                Dim sx As SerImage = New SerImage
                sx.img = bx
                ArrPage.Add(sx)
            Case Else
                If Pg.CuBackImgS IsNot Nothing Then
                    Dim sx As SerImage = New SerImage
                    Dim b As Bitmap = PublicCls.BitmapImage2Bitmap(Pg.CuBackImgS, "jpg")
                    sx.img = b
                    ArrPage.Add(sx)
                End If
                ArrPage.Add("NoBackPicture")
        End Select

        ' The page number closes the header part of the list; every entry after it describes a
        ' shape or a control.
        ArrPage.Add(Pg.Number)
        ' Children are matched on the runtime type's Name string, so derived types with other
        ' names, and any unlisted type, are skipped without adding an entry.
        For idx As Int32 = 0 To inkC0.Children.Count - 1
            obj = inkC0.Children(idx)
            Select Case obj.GetType.Name

                ' Colors are stored as Color.ToString text, such as "#FFFF0000" for opaque red.
                ' The cast needs a SolidColorBrush stroke: another brush type throws, and a null
                ' stroke fails. A null Fill stays Nothing so the reader can tell an unfilled
                ' shape.
                Case "spLine"
                    Dim sp As spLine = obj
                    Dim s As SeLine = New SeLine
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    ' The dash pattern is kept as the DoubleCollection's text form, not as
                    ' numbers.
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)

                ' Rectangle, ellipse and square shapes store four points from Pt, so each must
                ' hold at least four.
                Case "spRectangle"
                    Dim sp As spRectangle = obj
                    Dim s As SeRectangle = New SeRectangle
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.p3 = sp.Pt(2)
                    s.p4 = sp.Pt(3)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                Case "spEllipse"
                    Dim sp As spEllipse = obj
                    Dim s As SeEllipse = New SeEllipse
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.p3 = sp.Pt(2)
                    s.p4 = sp.Pt(3)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                Case "spSquare"
                    Dim sp As spSquare = obj
                    Dim s As SeSquare = New SeSquare
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.p3 = sp.Pt(2)
                    s.p4 = sp.Pt(3)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                ' The circle shapes keep two points (three for spCircle3); spTriangle and
                ' spParallelogram store three points each.
                Case "spCircle"
                    Dim sp As spCircle = obj
                    Dim s As SeCircle = New SeCircle
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                Case "spCircle2"
                    Dim sp As spCircle2 = obj
                    Dim s As SeCircle2 = New SeCircle2
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                Case "spCircle3"
                    Dim sp As spCircle3 = obj
                    Dim s As SeCircle3 = New SeCircle3
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.p3 = sp.Pt(2)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                Case "spTriangle"
                    Dim sp As spTriangle = obj
                    Dim s As SeTriangle = New SeTriangle
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.p3 = sp.Pt(2)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                Case "spParallelogram"
                    Dim sp As spParallelogram = obj
                    Dim s As SeParallelogram = New SeParallelogram
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.p3 = sp.Pt(2)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                ' Four points are always read. The fifth is stored only when PtCount is exactly 5;
                ' otherwise P5 keeps its default value.
                Case "spPolyon"
                    Dim sp As spPolyon = obj
                    Dim s As SePolyon = New SePolyon
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.P3 = sp.Pt(2)
                    s.P4 = sp.Pt(3)
                    If sp.PtCount = 5 Then
                        s.P5 = sp.Pt(4)
                    End If
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)
                ' Only the first two points of a regular polygon and of a coordinate shape are
                ' kept.
                Case "spRegPolygon"
                    Dim sp As spRegPolygon = obj
                    Dim s As SeRegPolygon = New SeRegPolygon
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)

                Case "spCooidinate"
                    Dim sp As spCooidinate = obj
                    Dim s As SeCooidinate = New SeCooidinate
                    s.p1 = sp.Pt(0)
                    s.p2 = sp.Pt(1)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)

                ' Plain WPF Rectangle and Ellipse elements are stored by size and InkCanvas
                ' Left/Top, not by points. GetLeft/GetTop return NaN when no position was set.
                ' Rectangles also keep their corner radii.
                Case "Rectangle"
                    Dim sp As System.Windows.Shapes.Rectangle = obj
                    Dim s As SerRectange = New SerRectange
                    s.w = sp.Width
                    s.h = sp.Height
                    s.Lft = InkCanvas.GetLeft(sp)
                    s.top = InkCanvas.GetTop(sp)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    s.radx = sp.RadiusX
                    s.rady = sp.RadiusY
                    ArrPage.Add(s)
                Case "Ellipse"
                    Dim sp As Ellipse = obj
                    Dim s As SerEllipse = New SerEllipse
                    s.w = sp.Width
                    s.h = sp.Height
                    s.Lft = InkCanvas.GetLeft(sp)
                    s.top = InkCanvas.GetTop(sp)
                    s.stk = CType(sp.Stroke, SolidColorBrush).Color.ToString
                    s.dashArray = sp.StrokeDashArray.ToString
                    s.thick = sp.StrokeThickness
                    If sp.Fill Is Nothing Then
                        s.fil = Nothing
                    Else
                        s.fil = CType(sp.Fill, SolidColorBrush).Color.ToString
                    End If
                    ArrPage.Add(s)

            End Select
        Next

        ' The loop starts at 1 so that the InkCanvas at index 0, already handled above, is not
        ' visited again.
        For idx As Int32 = 1 To Pcc.Children.Count - 1
            obj = Pcc.Children(idx)
            Select Case obj.GetType.Name
                Case "InkCanImage"
                    ' An image control adds a whole ArrayList as one entry, so the page list can
                    ' contain nested lists.
                    ArrPage.Add(getImageCanList(obj))
                Case "InkCanVideo"
                    Dim WangCan As InkCanVideo = obj
                    Dim sp As SerVideo = New SerVideo
                    sp.LinkFile = WangCan.Fname
                    ' The media file at Fname is read fully into memory alongside its path; a
                    ' missing file throws. A zero-length file gives b(-1), which is an empty
                    ' array.
                    Dim fs As FileStream = New FileStream(WangCan.Fname, FileMode.Open, FileAccess.Read)
                    Dim b(fs.Length - 1) As Byte
                    fs.Read(b, 0, b.Length)
                    fs.Close()
                    sp.data = b
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    sp.tWidth = WangCan.Width
                    sp.tHeight = WangCan.Height
                    ArrPage.Add(sp)
                ' PlayerElment is saved with the same SerVideo layout as InkCanVideo, so the saved
                ' entry does not record which control it came from.
                Case "PlayerElment"
                    Dim WangCan As PlayerElment = obj
                    Dim sp As SerVideo = New SerVideo
                    sp.LinkFile = WangCan.Fname
                    Dim fs As FileStream = New FileStream(WangCan.Fname, FileMode.Open, FileAccess.Read)
                    Dim b(fs.Length - 1) As Byte
                    fs.Read(b, 0, b.Length)
                    fs.Close()
                    sp.data = b
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    sp.tWidth = WangCan.Width
                    sp.tHeight = WangCan.Height
                    ArrPage.Add(sp)

                Case "CtrlFlash"
                    Dim WangCan As CtrlFlash = obj
                    Dim sp As SerFlash = New SerFlash
                    sp.LinkFile = WangCan.Fname
                    Dim fs As FileStream = New FileStream(WangCan.Fname, FileMode.Open, FileAccess.Read)
                    Dim b(fs.Length - 1) As Byte
                    fs.Read(b, 0, b.Length)
                    fs.Close()
                    sp.data = b
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    sp.tWidth = WangCan.Width
                    sp.tHeight = WangCan.Height
                    ArrPage.Add(sp)

                ' A text box keeps its text and its own ink, with the same "NoStrokes" sentinel.
                ' Foreground and background must both be SolidColorBrush for the casts to succeed.
                Case "CtrlTextBox"
                    Dim WangCan As CtrlTextBox = obj
                    Dim sp As SerTextbox = New SerTextbox
                    sp.txt = WangCan.TB1.Text
                    If WangCan.Ink.Strokes.Count > 0 Then
                        sp.strokes = InkC.ConvertToString(WangCan.Ink.Strokes)
                    Else
                        sp.strokes = "NoStrokes"
                    End If
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    sp.tHeight = WangCan.Height
                    sp.tWidth = WangCan.Width
                    sp.fSize = WangCan.TB1.FontSize
                    sp.fcolor = CType(WangCan.TB1.Foreground, SolidColorBrush).Color.ToString
                    sp.bcolor = CType(WangCan.TB1.Background, SolidColorBrush).Color.ToString
                    ArrPage.Add(sp)

                ' Links store only the target path, title and type; unlike media entries, no file
                ' bytes are embedded.
                Case "CtrlLink"
                    Dim WangCan As CtrlLink = obj
                    Dim sp As SerLink = New SerLink
                    sp.LinkFile = WangCan.LinkFile
                    sp.LinkNaem = WangCan.TitleText
                    sp.LinkType = WangCan.LinkType
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    sp.tHeight = WangCan.Height
                    sp.tWidth = WangCan.Width
                    ArrPage.Add(sp)

                ' Both MP3 controls embed the file bytes and position but store no width or
                ' height.
                Case "CtrlMp3"
                    Dim WangCan As CtrlMp3 = obj
                    Dim sp As SerMp3 = New SerMp3
                    sp.LinkFile = WangCan.Fname
                    Dim fls As FileStream = New FileStream(WangCan.Fname, FileMode.Open, FileAccess.Read)
                    Dim bt(fls.Length - 1) As Byte
                    fls.Read(bt, 0, bt.Length)
                    fls.Close()
                    sp.data = bt
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    ArrPage.Add(sp)

                Case "CTRLMP3New"
                    Dim WangCan As CTRLMP3New = obj
                    Dim sp As SerNewMp3 = New SerNewMp3
                    sp.LinkFile = WangCan.Fname
                    Dim fls As FileStream = New FileStream(WangCan.Fname, FileMode.Open, FileAccess.Read)
                    Dim bt(fls.Length - 1) As Byte
                    fls.Read(bt, 0, bt.Length)
                    fls.Close()
                    sp.data = bt
                    sp.lft = Canvas.GetLeft(WangCan)
                    sp.top = Canvas.GetTop(WangCan)
                    ArrPage.Add(sp)
            End Select
        Next
        ' Puts visualHost back at index 0, reversing the earlier removal so the drag canvas order
        ' is restored.
        If HardwareNotFound Then
            Pg.myDrapCan0.Children.Insert(0, Pg.visualHost)
        End If
        Return ArrPage
    End Function

    ''' <summary>
    ''' Returns a nested list for one image control. It holds the SerImage first, then the ink
    ''' string or "NoStrokes", then one entry per Rectangle or Ellipse child.
    ''' </summary>
    Private Function getImageCanList(inkCI As InkCanImage) As ArrayList
        Dim Img As Bitmap
        ' The background is cloned and must be an ImageBrush. It is converted using the control's
        ' own Imgtype rather than a fixed jpg.
        Dim ImgBg As ImageBrush = inkCI.Background.Clone
        Img = PublicCls.BitmapImage2Bitmap(ImgBg.ImageSource, inkCI.Imgtype)
        Dim ArrPage As ArrayList = New ArrayList
        Dim sImg As SerImage = New SerImage
        sImg.img = Img
        sImg.ImgType = inkCI.Imgtype
        sImg.lft = Canvas.GetLeft(inkCI)
        sImg.top = Canvas.GetTop(inkCI)
        ' Tag goes into scxM through an implicit conversion, which fails if Tag holds something
        ' not convertible to that field's type.
        sImg.scxM = inkCI.Tag
        sImg.scX = inkCI.ScX
        sImg.scY = inkCI.ScY
        sImg.AngRot = inkCI.AngRot

        ArrPage.Add(sImg)

        Dim inkC As StrokeCollectionConverter
        If inkCI.Strokes.Count > 0 Then
            inkC = New StrokeCollectionConverter
            ArrPage.Add(inkC.ConvertToString(inkCI.Strokes))
        Else
            ArrPage.Add("NoStrokes")
        End If
        ' Shapes here keep only size, position, stroke color, thickness and radii. There is no
        ' dash pattern or fill, unlike the same shapes in getPageList.
        For idx As Int32 = 0 To inkCI.Children.Count - 1
            Dim obj As Object = inkCI.Children(idx)
            Select Case obj.GetType.Name
                Case "Rectangle"
                    Dim sp As System.Windows.Shapes.Rectangle = obj
                    Dim s As SerRectange = New SerRectange

                    s.w = sp.Width
                    s.h = sp.Height
                    s.Lft = InkCanvas.GetLeft(sp)
                    s.top = InkCanvas.GetTop(sp)
                    s.stk = CType(sp.Stroke, System.Windows.Media.SolidColorBrush).Color.ToString
                    s.thick = sp.StrokeThickness
                    s.radx = sp.RadiusX
                    s.rady = sp.RadiusY
                    ArrPage.Add(s)
                Case "Ellipse"
                    Dim sp As Ellipse = obj
                    Dim s As SerEllipse = New SerEllipse
                    s.w = sp.Width
                    s.h = sp.Height
                    s.Lft = InkCanvas.GetLeft(sp)
                    s.top = InkCanvas.GetTop(sp)
                    s.stk = CType(sp.Stroke, System.Windows.Media.SolidColorBrush).Color.ToString
                    s.thick = sp.StrokeThickness
                    ArrPage.Add(s)
                Case ""

            End Select
        Next
        Return ArrPage
    End Function

    ''' <summary>
    ''' Shows a save dialog for the current page and picks the output format from the extension of
    ''' the chosen file.
    ''' </summary>
    Public Sub ExportFile()
        Dim fc As System.Windows.Forms.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        With fc
            ' Date and time parts are joined without zero padding, so a time of 9:05 ends the
            ' suggested name with "_9_5".
            .FileName = "Ps" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute
        End With
        ' With AddExtension on, a name typed without an extension gets ".png" added.
        fc.DefaultExt = ".png"
        fc.AddExtension = True
        fc.Title = ModLang.RES("ExportCaption")
        fc.OverwritePrompt = True
        fc.ValidateNames = True
        fc.CheckPathExists = True
        fc.CreatePrompt = False
        ' The filter has five description/pattern pairs. FilterIndex is left at its default, so
        ' PNG is selected first.
        fc.Filter = "*.PNG|*.png|*.JPG|*.jpg|*.BMP|*.bmp|*.ISF|*.isf|*.XPS|*.xps"
        If OpenKeyB Then
            Call DoMenuItem("osk")
        End If

        Dim res As System.Windows.Forms.DialogResult = fc.ShowDialog()
        If res = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim Path As String = fc.FileName
        If Path = "" Then Exit Sub
        ' Takes the text after the last dot in lower case, so "b.JPG" gives "jpg". A name with no
        ' dot gives LastIndexOf -1 and therefore the whole name, which matches no case, so nothing
        ' is written.
        Dim ext = Path.Substring(Path.LastIndexOf(".") + 1).ToLower
        Select Case ext
            Case "jpg"
                ' The image formats render CuPage at its current laid-out size through the private
                ' overload.
                ExportImage(CType(CuPage, FrameworkElement), Path, "jpg")
            Case "png"
                ExportImage(CType(CuPage, FrameworkElement), Path, "png")
            Case "bmp"
                ExportImage(CType(CuPage, FrameworkElement), Path, "bmp")
            Case "isf"
                ' ISF saves only the active InkCanvas; if there is none, no file is written.
                If CuPage.ActInkCan IsNot Nothing Then
                    PublicCls.SaveInkFile(CuPage.ActInkCan, Path)
                End If
            Case "xps"
                ' XPS is the only format that writes every page in ArrPages rather than just the
                ' current one.
                PublicCls.VisualToXps(ArrPages, Path)
        End Select
    End Sub

    ''' <summary>
    ''' Renders the page to a PNG in the cache folder under the application directory and returns
    ''' that path. A new GUID name keeps each call from overwriting earlier output, and the folder
    ''' must already exist.
    ''' </summary>
    Public Function ExportImage(Can As PageNormal) As String
        Dim Path As String = System.Guid.NewGuid.ToString
        Path = My.Application.Info.DirectoryPath & "\cache\" & Path & ".png"
        Dim fs As FileStream = New FileStream(Path, FileMode.Create)
        Dim intX As Int16
        Dim intY As Int16
        ' Actual sizes are narrowed to Int16 with rounding, so sizes above 32767 overflow.
        intX = Can.ActualWidth
        intY = Can.ActualHeight
        ' A page that has not been laid out reports zero size, so the screen size ScrW by ScrH is
        ' used instead. Without this, the bitmap would be created with zero pixels.
        If intX <= 0 Or intY <= 0 Then
            intX = ScrW
            intY = ScrH
        End If
        ' Measure and Arrange force a layout pass at the chosen size, so the render captures the
        ' element at that size even when it is not shown.
        Can.Measure(New System.Windows.Size(intX, intY))
        Can.Arrange(New Rect(New System.Windows.Size(intX, intY)))

        ' At 96 DPI, one device-independent unit equals one pixel, so the bitmap matches intX by
        ' intY exactly.
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(intX), CInt(intY), 96, 96, PixelFormats.Pbgra32)
        rtb.Render(Can)

        Dim encoder As BitmapEncoder = New PngBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(rtb))
        encoder.Save(fs)
        fs.Close()
        Return Path
    End Function
    ''' <summary>
    ''' Writes the element to fn in the format named by imgtye; any unrecognised name falls back to
    ''' PNG. There is no screen-size fallback here, so an element with zero actual size gives a
    ''' zero-pixel bitmap size, which RenderTargetBitmap rejects.
    ''' </summary>
    Private Sub ExportImage(Can As FrameworkElement, fn As String, imgtye As String)
        Dim fs As FileStream = New FileStream(fn, FileMode.Create)
        Dim intX As Int16
        Dim intY As Int16
        intX = Can.ActualWidth
        intY = Can.ActualHeight
        ' Layout uses the unrounded actual sizes, while the bitmap uses their Int16-rounded
        ' values.
        Can.Measure(New System.Windows.Size(Can.ActualWidth, Can.ActualHeight))
        Can.Arrange(New Rect(New System.Windows.Size(Can.ActualWidth, Can.ActualHeight)))
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(intX), CInt(intY), 96, 96, PixelFormats.Pbgra32)
        rtb.Render(Can)

        Dim encoder As BitmapEncoder
        Select Case imgtye
            Case "png"
                encoder = New PngBitmapEncoder()
            Case "bmp"
                encoder = New BmpBitmapEncoder()
            Case "jpg"
                encoder = New JpegBitmapEncoder()
            Case Else
                encoder = New PngBitmapEncoder()
        End Select
        ' The single rendered frame is encoded straight into the already-open stream, which is
        ' then closed so the file is flushed.
        encoder.Frames.Add(BitmapFrame.Create(rtb))
        encoder.Save(fs)
        fs.Close()
    End Sub
End Class
