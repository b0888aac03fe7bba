' Rebuilds one drawing page from a flat ArrayList record: item 0 holds the ink strokes as text,
' item 1 the background mode, item 2 the background image, then the page number, then one entry
' per page object. RestorePage creates a PageNormal, sets up its ink canvas and background, then
' walks the remaining entries and turns each saved shape, text box, link, sound, video, Flash item
' or image list back into a live element on the page's ink canvas or drag canvas. Embedded media
' bytes are first written to new files in the program folder named by GetVideoName, and links are
' built by GetCtrlLink. The page is added to ArrPages and shown through AddVisualToLB only after
' every entry has been restored.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

Partial Public Class WinMain
    Inherits Window

#Region "DeclareVariables"

#End Region

#Region "Page State Management"

    ''' <summary>
    ''' Restore a saved page state to current Ink Canvas from saved arlist
    ''' </summary>
    Private Sub RestorePage(ByVal arList As ArrayList)

        ' One Try covers the whole restore, so an exception from any entry stops the method before
        ' the page is added anywhere.
        Try
            Dim pagemode As Short
            Dim oItem As Object
            Dim oPage As PageNormal
            Dim InkxamlStr As String
            ' MWin gives the new page a reference back to this window.
            oPage = New PageNormal
            oPage.MWin = Me
            'Restore Ink Stroke
            InkxamlStr = arList.Item(0)

            'load ink properties
            oPage.myDrapCan0.AllowDragOutOfView = True
            ' The With block below assigns Color, Width and Height again, so the page ends up with
            ' mInkColor and a square mInkW by mInkW tip, not inkColor, InkW and InkH.
            oPage.BackInkCan0.DefaultDrawingAttributes.Color = inkColor
            oPage.BackInkCan0.DefaultDrawingAttributes.Width = InkW
            oPage.BackInkCan0.DefaultDrawingAttributes.Height = InkH
            oPage.BackInkCan0.ForceCursor = True
            With oPage.BackInkCan0
                ' The name uses CuPageIndex as it is when the restore runs, not the saved page
                ' number; with CuPageIndex 2 the canvas is named "BackInkCan2".
                .Name = "BackInkCan" & CuPageIndex.ToString
                .DefaultDrawingAttributes.Color = mInkColor
                .DefaultDrawingAttributes.Width = mInkW
                .DefaultDrawingAttributes.Height = mInkW
            End With
            ' "NoStrokes" is the marker for a page without ink; any other text is parsed by
            ' StrokeCollectionConverter, and text it can't parse throws into the Catch.
            If Not InkxamlStr = "NoStrokes" Then
                Dim InkC As System.Windows.StrokeCollectionConverter
                InkC = New System.Windows.StrokeCollectionConverter
                oPage.BackInkCan0.Strokes = InkC.ConvertFromString(InkxamlStr)
            End If
            ' The ink canvas itself is marked as not draggable inside the page's DragCanvas.
            Pscs.DragCanvas.SetCanBeDragged(oPage.BackInkCan0, False)

            'load page type
            pagemode = arList.Item(1)

            oItem = arList.Item(2)
            ' In the picture and image modes, item 2 must be a SerImage; any other object makes
            ' CType throw. In every other mode item 2 may be Nothing or a SerImage, and the image is
            ' only kept in CuBackImgS.
            Select Case pagemode
                Case ModMain.BgMode.Picture, ModMain.BgMode.PictureNoChangeAble, ModMain.BgMode.BgImage, ModMain.BgMode.bgImageS
                    Dim bg_Pic As SerImage
                    bg_Pic = CType(oItem, SerImage)

                    ' The stored bitmap is converted with "jpg" as the format argument before it
                    ' becomes the page background.
                    Dim img As BitmapImage
                    img = PublicCls.Bitmap2BitmapImage(bg_Pic.img, "jpg")
                    oPage.setBackPicture(img)
                    ' Only the picture and image modes call setBackPicture and set mBgMode; the
                    ' other modes set CuBgMode instead.
                    oPage.mBgMode = pagemode
                Case Else
                    ' The type is checked by its name string, so only an object whose runtime type
                    ' is named exactly SerImage is kept; Nothing or any other object leaves
                    ' CuBackImgS unset.
                    If Not oItem Is Nothing AndAlso oItem.GetType.Name = "SerImage" Then
                        Dim MsImage As SerImage = DirectCast(oItem, SerImage)
                        oPage.CuBackImgS = PublicCls.Bitmap2BitmapImage(MsImage.img, "jpg")
                    End If

                    oPage.CuBgMode = pagemode
            End Select

            ' A kept picture is followed by the marker "NoBackPicture", which moves the page number
            ' to item 4.
            Dim iNum As Integer = If(TypeOf arList.Item(3) Is String, 4, 3)
            ' Example: with items [strokes, mode, image, "NoBackPicture", 7, ...] iNum is 4,
            ' Number becomes 7 and objects start at item 5; with [strokes, mode, Nothing, 3, ...]
            ' iNum is 3 and objects start at item 4. If item 3 is a String and no item 4 exists,
            ' the Item call throws.
            oPage.Number = arList.Item(iNum)
            ' Restore Object 
            Dim i As Integer
            ' When the list ends at the page number the loop doesn't run and the page keeps only
            ' its ink and background.
            For i = iNum + 1 To arList.Count - 1
                oItem = arList.Item(i)
                ' Entries are dispatched by the short name of their runtime type; a name that
                ' matches no Case is skipped silently, and a Nothing entry throws on GetType and
                ' ends the restore.
                Select Case oItem.GetType.Name
                    Case "SeLine"
                        Dim seL1 As SeLine = CType(oItem, SeLine)

                        ' Each sp shape is built on the ink canvas, receives its saved points in
                        ' stored order, takes its stroke, dash pattern, optional fill and
                        ' thickness, and is then registered with AddspObject.
                        Dim obj1 As spLine = New spLine(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        ' Colors are stored as text that ColorConverter parses, such as
                        ' "#FFFF0000" or "Red"; text it can't read throws.
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        ' The dash pattern is stored as text for DoubleCollection.Parse, such as
                        ' "2 1".
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        ' Fill is set only when a fill string was saved; otherwise the shape keeps
                        ' the Fill it was created with.
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        obj1.StrokeThickness = seL1.thick
                        oPage.AddspObject(obj1)

                    Case "SeRectangle"
                        Dim seL1 As SeRectangle = CType(oItem, SeRectangle)

                        ' Rectangles, ellipses and squares are restored from four stored points,
                        ' circles from two.
                        Dim obj1 As spRectangle = New spRectangle(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.p3)
                        obj1.AddPoint(seL1.p4)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick

                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeEllipse"
                        Dim seL1 As SeEllipse = CType(oItem, SeEllipse)

                        Dim obj1 As spEllipse = New spEllipse(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.p3)
                        obj1.AddPoint(seL1.p4)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeSquare"
                        Dim seL1 As SeSquare = CType(oItem, SeSquare)

                        Dim obj1 As spSquare = New spSquare(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.p3)
                        obj1.AddPoint(seL1.p4)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeCircle"
                        Dim seL1 As SeCircle = CType(oItem, SeCircle)

                        Dim obj1 As spCircle = New spCircle(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeCircle2"
                        Dim seL1 As SeCircle2 = CType(oItem, SeCircle2)

                        Dim obj1 As spCircle2 = New spCircle2(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeCircle3"
                        Dim seL1 As SeCircle3 = CType(oItem, SeCircle3)

                        ' Circle3 and triangle are restored from three stored points.
                        Dim obj1 As spCircle3 = New spCircle3(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.p3)

                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeTriangle"
                        Dim seL1 As SeTriangle = CType(oItem, SeTriangle)

                        Dim obj1 As spTriangle = New spTriangle(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.p3)

                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeParallelogram"
                        Dim seL1 As SeParallelogram = CType(oItem, SeParallelogram)

                        ' Only three points are stored and added for a parallelogram.
                        Dim obj1 As spParallelogram = New spParallelogram(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.p3)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SePolyon"
                        Dim seL1 As SePolyon = CType(oItem, SePolyon)
                        ' A New Point is (0,0), which marks an unused fifth vertex.
                        Dim pointempty As New Point
                        Dim obj1 As spPolyon = New spPolyon(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.AddPoint(seL1.P3)
                        obj1.AddPoint(seL1.P4)

                        ' The polygon always gets four points and a fifth only when P5 isn't
                        ' (0,0), so a real fifth vertex saved at exactly (0,0) is not restored.
                        If seL1.P5 <> pointempty Then obj1.AddPoint(seL1.P5)

                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeRegPolygon"
                        Dim seL1 As SeRegPolygon = CType(oItem, SeRegPolygon)

                        ' Regular polygons and coordinate objects are restored from two stored
                        ' points.
                        Dim obj1 As spRegPolygon = New spRegPolygon(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)

                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SeCooidinate"
                        Dim seL1 As SeCooidinate = CType(oItem, SeCooidinate)

                        Dim obj1 As spCooidinate = New spCooidinate(oPage.BackInkCan0)
                        obj1.AddPoint(seL1.p1)
                        obj1.AddPoint(seL1.p2)
                        obj1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.stk))
                        obj1.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(seL1.dashArray)
                        obj1.StrokeThickness = seL1.thick
                        If Not seL1.fil Is Nothing Then obj1.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(seL1.fil))
                        oPage.AddspObject(obj1)

                    Case "SerRectange"
                        Dim duplicaterec As SerRectange = CType(oItem, SerRectange)
                        ' SerRectange and SerEllipse become plain WPF shapes placed directly in
                        ' the ink canvas's Children at their saved Lft and top, and unlike the sp
                        ' shapes they are not passed to AddspObject.
                        Dim nrect As New Rectangle
                        nrect.Width = duplicaterec.w
                        nrect.Height = duplicaterec.h
                        nrect.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(duplicaterec.stk))
                        nrect.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(duplicaterec.dashArray)
                        nrect.StrokeThickness = duplicaterec.thick
                        If Not duplicaterec.fil Is Nothing Then nrect.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(duplicaterec.fil))
                        ' The saved corner radii round the rectangle's corners; zero radii give
                        ' square corners.
                        nrect.RadiusX = duplicaterec.radx
                        nrect.RadiusY = duplicaterec.rady

                        oPage.BackInkCan0.Children.Add(nrect)
                        InkCanvas.SetLeft(nrect, duplicaterec.Lft)
                        InkCanvas.SetTop(nrect, duplicaterec.top)
                    Case "SerEllipse"
                        Dim duplicaterec As SerEllipse = CType(oItem, SerEllipse)
                        Dim nelp As New Ellipse
                        nelp.Width = duplicaterec.w
                        nelp.Height = duplicaterec.h
                        nelp.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString(duplicaterec.stk))
                        nelp.StrokeDashArray = System.Windows.Media.DoubleCollection.Parse(duplicaterec.dashArray)
                        nelp.StrokeThickness = duplicaterec.thick

                        If Not duplicaterec.fil Is Nothing Then nelp.Fill = New SolidColorBrush(ColorConverter.ConvertFromString(duplicaterec.fil))

                        oPage.BackInkCan0.Children.Add(nelp)

                        InkCanvas.SetLeft(nelp, duplicaterec.Lft)
                        InkCanvas.SetTop(nelp, duplicaterec.top)
                    Case "SerTextbox"
                        Dim sertb As SerTextbox = CType(oItem, SerTextbox)
                        ' GetCtrlTextBox builds the control from the saved data, then it takes the
                        ' window's current ink color and width rather than any values stored with
                        ' it.
                        Dim ctb As CtrlTextBox = oPage.GetCtrlTextBox(sertb)
                        ctb.inkColor = mInkColor
                        ctb.inkW = mInkW
                        ' FocusMe(False) is called before the control joins the drag canvas.
                        ctb.FocusMe(False)
                        oPage.myDrapCan0.Children.Add(ctb)
                        Canvas.SetLeft(ctb, sertb.lft)
                        Canvas.SetTop(ctb, sertb.top)
                        ' Text boxes go on the drag canvas, not the ink canvas, with ZIndex 1000
                        ' before BringToFront(ctb, 2) runs.
                        Canvas.SetZIndex(ctb, 1000)
                        oPage.BringToFront(ctb, 2)

                    Case "SerLink"
                        Dim serLink1 As SerLink = CType(oItem, SerLink)
                        Dim lk As CtrlLink
                        ' GetCtrlLink only builds the control; its position is set here after it
                        ' joins the drag canvas.
                        lk = Me.GetCtrlLink(serLink1)

                        oPage.myDrapCan0.Children.Add(lk)
                        Canvas.SetLeft(lk, serLink1.lft)
                        Canvas.SetTop(lk, serLink1.top)
                        ' Links get ZIndex 2000, above the 1000 given to text boxes, before
                        ' BringToFront(lk, 3) runs.
                        Canvas.SetZIndex(lk, 2000)
                        oPage.BringToFront(lk, 3)

                    Case "SerMp3"
                        Dim seri1 As SerMp3 = CType(oItem, SerMp3)
                        Dim linkfile As String
                        ' Every sound gets a file of its own in the program folder, as videos do.
                        linkfile = GetVideoName(seri1.LinkFile)
                        ' GetVideoName returns a name that didn't exist when it was checked, so
                        ' FileMode.Create makes a new file; if it returned "" because all 51 names
                        ' are taken, the FileStream constructor throws and the Catch reports it.
                        Dim fs As New FileStream(linkfile, FileMode.Create)
                        fs.Write(seri1.data, 0, seri1.data.Length)
                        ' The stream is closed before the file is handed on, so the file is
                        ' complete and released when the player opens it.
                        fs.Close()
                        ' The saved entry's LinkFile is replaced by the extracted path, which is
                        ' the one passed on below.
                        seri1.LinkFile = linkfile

                        Me.AddSound1(oPage, seri1.LinkFile, seri1.lft, seri1.top)

                    Case "SerNewMp3"
                        Dim seri1 As SerNewMp3 = CType(oItem, SerNewMp3)
                        Dim linkfile As String
                        ' SerNewMp3 entries take the same path as SerMp3: extract to a new file,
                        ' then AddSound1.
                        linkfile = GetVideoName(seri1.LinkFile)
                        Dim fs As New FileStream(linkfile, FileMode.Create)
                        fs.Write(seri1.data, 0, seri1.data.Length)
                        fs.Close()
                        seri1.LinkFile = linkfile
                        Me.AddSound1(oPage, seri1.LinkFile, seri1.lft, seri1.top)

                    Case "SerVideo"

                        Dim seri1 As SerVideo = CType(oItem, SerVideo)
                        Dim linkfile As String
                        linkfile = GetVideoName(seri1.LinkFile)
                        Dim fs As New FileStream(linkfile, FileMode.Create)
                        fs.Write(seri1.data, 0, seri1.data.Length)
                        fs.Close()
                        seri1.LinkFile = linkfile
                        ' CInt rounds half values to the nearest even integer, so a saved lft of
                        ' 10.5 becomes 10 and 11.5 becomes 12.
                        AddInkVideo1(oPage, seri1.LinkFile, CInt(seri1.lft), CInt(seri1.top), CInt(seri1.tWidth), CInt(seri1.tHeight))

                    Case "SerFlash"
                        Dim seri1 As SerFlash = CType(oItem, SerFlash)
                        Dim linkfile As String
                        linkfile = GetVideoName(seri1.LinkFile)
                        Dim fs As New FileStream(linkfile, FileMode.Create)
                        fs.Write(seri1.data, 0, seri1.data.Length)
                        fs.Close()
                        seri1.LinkFile = linkfile
                        ' Flash entries are extracted and sized like videos but placed with
                        ' AddInkFlash1.
                        AddInkFlash1(oPage, seri1.LinkFile, CInt(seri1.lft), CInt(seri1.top), CInt(seri1.tWidth), CInt(seri1.tHeight))

                    Case "ArrayList"
                        ' A nested ArrayList entry is passed unchanged to AddInkImage.
                        oPage.AddInkImage(oItem)
                End Select

            Next
            ' Reached only when every entry restored without error; after any exception the half
            ' built page is dropped, though media files written before the failure stay on disk.
            ArrPages.Add(oPage)
            AddVisualToLB(oPage)
        Catch ex As Exception
            ' The user sees only the exception's message, and RestorePage returns normally to its
            ' caller.
            MsgBox(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Returns the first of Video0 to Video50 in the program folder, carrying the extension of
    ''' FileName, that doesn't exist yet, or "" when all 51 are taken.
    ''' </summary>
    Private Function GetVideoName(ByVal FileName As String) As String
        Dim i As Integer
        Dim s As String
        For i = 0 To 50

            ' Example: for "song.mp3" with Video0.mp3 and Video1.mp3 present, the result is the
            ' program folder plus "\Video2.mp3"; files of other extensions don't count, so
            ' Video0.wmv doesn't block Video0.mp3.
            s = My.Application.Info.DirectoryPath & "\Video" & i.ToString & IO.Path.GetExtension(FileName)
            If Not IO.File.Exists(s) Then
                Return s
            End If
        Next
        Return ""

    End Function
    Private Sub RestoreInkcan(ByVal arList As ArrayList, ByVal ParentCan As Pscs.DragCanvas)

    End Sub
    ''' <summary>
    ''' Builds an unplaced CtrlLink from the saved fields; the caller adds it to a canvas and sets
    ''' its position.
    ''' </summary>
    Private Function GetCtrlLink(ByVal SerLnk As SerLink) As CtrlLink
        Dim ctrlink As New CtrlLink
        ctrlink.LinkFile = SerLnk.LinkFile
        ctrlink.TitleText = SerLnk.LinkNaem
        ctrlink.LinkType = SerLnk.LinkType
        ' WMain gives the link control a reference back to this window.
        ctrlink.WMain = Me
        ' The saved tWidth and tHeight become the control's Width and Height.
        ctrlink.Width = SerLnk.tWidth
        ctrlink.Height = SerLnk.tHeight
        Return ctrlink
    End Function

#End Region

#Region "Ink Management"

#End Region

End Class
