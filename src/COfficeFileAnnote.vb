' Finds which running Office application (Excel, Word or PowerPoint) the user is looking at, and
' draws a captured ink stroke into its active document as a freeform line shape.
' DetectOfficeFileExistedState attaches to each running instance through COM and ignores minimized
' ones. If more than one stays visible, it picks the one whose caption appears highest in the
' desktop Z-order, and it stores the choice in mEffectiveAppType. AddAnnote2OfficeFile then sends
' a stroke to the matching per-application method, which reads the window's screen origin and
' zoom, converts each stylus point from screen pixels to document points and builds the shape.
' Detection must run first, because the application references and the chosen type are only set
' there.
Imports System.Text
Imports System.Windows.Input

Public Class COfficeFileAnnote
    ''' <summary>
    ''' Holds which application DetectOfficeFileExistedState chose; APP_NONE makes
    ''' AddAnnote2OfficeFile draw nothing.
    ''' </summary>
    Enum EffectiveAppType
        APP_NONE = 0
        APP_EXCEL = 1
        APP_WORD = 2
        APP_PPT = 3
    End Enum

    ''' <summary>
    ''' Set only by DetectOfficeFileExistedState and read by AddAnnote2OfficeFile to pick the
    ''' target; reset to APP_NONE at the start of every detection.
    ''' </summary>
    Dim mEffectiveAppType As EffectiveAppType = EffectiveAppType.APP_NONE

    ''' <summary>
    ''' COM references to running instances, filled by the Detect*FileExistedState methods; Nothing
    ''' means no instance was found.
    ''' </summary>
    Dim mWordApp As Microsoft.Office.Interop.Word.Application = Nothing
    Dim mExcelApp As Microsoft.Office.Interop.Excel.Application = Nothing
    Dim mPPTApp As Microsoft.Office.Interop.PowerPoint.Application = Nothing

    ''' <summary>
    ''' Returns True when a visible Office window was chosen, and False when none is running, all
    ''' are minimized, or the Z-order walk matches no caption. References from an earlier call are
    ''' dropped first, so each call reflects only what is running now.
    ''' </summary>
    Public Function DetectOfficeFileExistedState() As Boolean
        Dim bIsExcelActive As Boolean
        Dim bIsWordActive As Boolean
        Dim bIsPPTActive As Boolean
        Dim strExcelCaption As String
        Dim strWordCaption As String
        Dim strPPTCaption As String
        Dim bIsExcelHidden, bIsWordHidden, bIsPPTHidden As Boolean
        Dim iThreeAppsCaptions() As String
        Dim iRet As Integer
        Dim appTypeArry() As EffectiveAppType

        ResetMembers()

        DetectExcelFileExistedState()
        DetectWordFileExistedState()
        DetectPPTFileExistedState()

        bIsExcelActive = (mExcelApp Is Nothing = False)
        bIsWordActive = (mWordApp Is Nothing = False)
        bIsPPTActive = (mPPTApp Is Nothing = False)

        If bIsExcelActive = False And bIsWordActive = False And bIsPPTActive = False Then
            Return False
        End If

        ' A minimized or absent app keeps this placeholder caption, so the three-entry caption
        ' array built below stays aligned with appTypeArry.
        strExcelCaption = "**??"
        bIsExcelHidden = True
        If bIsExcelActive = True Then
            ' The empty minimized case leaves the placeholder in place; any other window state
            ' counts as visible and supplies the real caption for the Z-order match.
            Select Case mExcelApp.WindowState
                Case = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
                Case Else
                    strExcelCaption = mExcelApp.Caption
                    bIsExcelHidden = False
            End Select
        End If

        strWordCaption = "**??"
        bIsWordHidden = True
        If bIsWordActive = True Then
            Select Case mWordApp.WindowState
                Case = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateMinimize
                Case Else
                    strWordCaption = mWordApp.Caption
                    bIsWordHidden = False
            End Select
        End If

        strPPTCaption = "**??"
        bIsPPTHidden = True
        If bIsPPTActive = True Then
            Select Case mPPTApp.WindowState
                Case = Microsoft.Office.Interop.PowerPoint.PpWindowState.ppWindowMinimized
                Case Else
                    strPPTCaption = mPPTApp.Caption
                    bIsPPTHidden = False
            End Select
        End If

        ' A minimized or absent app has its Hidden flag set to True. With exactly one visible app it is
        ' chosen directly; with two or three the Z-order decides.
        If bIsExcelHidden = True And bIsWordHidden = True And bIsPPTHidden = True Then
            Return False
        ElseIf bIsExcelHidden = False And (bIsWordHidden = True And bIsPPTHidden = True) Then
            mEffectiveAppType = EffectiveAppType.APP_EXCEL
            Return True
        ElseIf bIsWordHidden = False And (bIsExcelHidden = True And bIsPPTHidden = True) Then
            mEffectiveAppType = EffectiveAppType.APP_WORD
            Return True
        ElseIf bIsPPTHidden = False And (bIsWordHidden = True And bIsExcelHidden = True) Then
            mEffectiveAppType = EffectiveAppType.APP_PPT
            Return True
        Else

            ' Entries 0, 1 and 2 must line up with appTypeArry below; for example, if Word's
            ' caption is found first in the Z-order walk, iRet is 1 and APP_WORD is chosen.
            ReDim iThreeAppsCaptions(0 To 2)
            iThreeAppsCaptions(0) = strExcelCaption
            iThreeAppsCaptions(1) = strWordCaption
            iThreeAppsCaptions(2) = strPPTCaption
            iRet = GetRelativeTopWindow(iThreeAppsCaptions)

            ' GetRelativeTopWindow returns -1 when no top-level window title contains any of the
            ' captions.
            If iRet < 0 Or iRet > 2 Then
                Return False
            End If

            ReDim appTypeArry(0 To 2)
            appTypeArry(0) = EffectiveAppType.APP_EXCEL
            appTypeArry(1) = EffectiveAppType.APP_WORD
            appTypeArry(2) = EffectiveAppType.APP_PPT

            mEffectiveAppType = appTypeArry(iRet)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Dispatch point for a finished stroke; the per-application result is discarded, and nothing
    ''' is drawn when detection found no app.
    ''' </summary>
    Public Sub AddAnnote2OfficeFile(ByVal ptCollection As System.Windows.Input.StylusPointCollection, ByVal clr As GLBAnoteColor, ByVal lineWidth As Integer)
        If mEffectiveAppType = EffectiveAppType.APP_EXCEL Then
            AddAnnote2ExcelFile(ptCollection, clr, lineWidth)
        ElseIf mEffectiveAppType = EffectiveAppType.APP_WORD Then
            AddAnnote2WordFile(ptCollection, clr, lineWidth)
        ElseIf mEffectiveAppType = EffectiveAppType.APP_PPT Then
            AddAnnote2PPTFile(ptCollection, clr, lineWidth)
        End If
    End Sub

    Private Sub ResetMembers()
        mEffectiveAppType = EffectiveAppType.APP_NONE

        mWordApp = Nothing
        mExcelApp = Nothing
        mPPTApp = Nothing
    End Sub
    ''' <summary>
    ''' GetActiveObject attaches to an instance registered in the COM Running Object Table and
    ''' throws when none is running, which the Catch turns into Nothing.
    ''' </summary>
    Private Sub DetectExcelFileExistedState()
        Try
            mExcelApp = System.Runtime.InteropServices.Marshal.GetActiveObject("Excel.Application")
        Catch ex As Exception
            mExcelApp = Nothing
        End Try
    End Sub
    Private Sub DetectWordFileExistedState()
        Try
            mWordApp = System.Runtime.InteropServices.Marshal.GetActiveObject("Word.Application")
        Catch ex As Exception
            mWordApp = Nothing
        End Try
    End Sub
    Private Sub DetectPPTFileExistedState()
        Try
            mPPTApp = System.Runtime.InteropServices.Marshal.GetActiveObject("PowerPoint.Application")
        Catch ex As Exception
            mPPTApp = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Gives the screen pixel position of the active window's point (0,0) and the zoom as a factor,
    ''' e.g. Zoom 150 gives 1.5. On any COM failure the outputs fall back to 0, 0 and 1.0 and the
    ''' result is False, which makes the caller skip drawing.
    ''' </summary>
    Private Function GetExcelFileTopLeftAndPercentage(ByRef left As Integer, ByRef top As Integer, ByRef percentage As Double) As Boolean
        percentage = 1.0
        Try
            left = mExcelApp.ActiveWindow.PointsToScreenPixelsX(0)
            top = mExcelApp.ActiveWindow.PointsToScreenPixelsY(0)
            percentage = mExcelApp.ActiveWindow.Zoom / 100.0
            Return True
        Catch ex As Exception
            left = 0
            top = 0
            percentage = 1.0
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Places a zero-length line at document position (0,0) and asks the window for that shape's
    ''' screen position, giving the pixel origin the stroke is measured from. GetPoint writes left
    ''' and top by reference; the page and line numbers are not used further.
    ''' </summary>
    Private Function GetWordFileTopLeftAndPercentage(ByRef left As Integer, ByRef top As Integer, ByRef percentage As Double) As Boolean
        Dim oLine As Microsoft.Office.Interop.Word.Shape
        Dim pageNo As Integer
        Dim lineNo As Integer

        Try
            With mWordApp.ActiveDocument.Shapes
                oLine = .AddLine(0.0F, 0.0F, 0.0F, 0.0F)
            End With

            mWordApp.ActiveDocument.ActiveWindow.GetPoint(left, top, pageNo, lineNo, oLine)

            percentage = mWordApp.ActiveWindow.ActivePane.View.Zoom.Percentage / 100.0
            Return True
        Catch ex As Exception
            left = 0
            top = 0
            percentage = 1.0
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Tries the editing window first. When that throws, it falls back to the running slide show
    ''' window and reports this through isSlideFullScreen, so the caller draws on the slide shown
    ''' there.
    ''' </summary>
    Private Function GetPPTFileTopLeftAndPercentage(ByRef left As Integer, ByRef top As Integer, ByRef percentage As Double,
                                                    ByRef isSlideFullScreen As Boolean) As Boolean
        percentage = 1.0
        Try
            left = mPPTApp.ActiveWindow.PointsToScreenPixelsX(0)
            top = mPPTApp.ActiveWindow.PointsToScreenPixelsY(0)
            percentage = mPPTApp.ActiveWindow.View.Zoom / 100.0
            isSlideFullScreen = False
            Return True
        Catch ex As Exception
            Try
                ' Adding 0.5 before truncating rounds a positive coordinate to the nearest
                ' integer, e.g. 12.6 becomes 13.
                left = Math.Truncate(mPPTApp.ActivePresentation.SlideShowWindow.Left + 0.5)
                top = Math.Truncate(mPPTApp.ActivePresentation.SlideShowWindow.Top + 0.5)
                percentage = mPPTApp.ActivePresentation.SlideShowWindow.View.Zoom / 100.0
                isSlideFullScreen = True
                Return True
            Catch ex0 As Exception

            End Try

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns False for a null or empty stroke, when the window origin cannot be read, or when any
    ''' shape call throws.
    ''' </summary>
    Private Function AddAnnote2ExcelFile(ByVal ptCollection As System.Windows.Input.StylusPointCollection, ByVal clr As GLBAnoteColor, ByVal lineWidth As Integer) As Boolean
        Dim xlsLeft, xlsTop As Integer
        Dim xpercentage As Double
        Dim ptx, pty As Single
        Dim ptInex As Integer
        Dim getXlsPercentageSuccessed As Boolean
        Dim iptCollectionOKState As Boolean
        Dim xlsFreeformBuilder As Microsoft.Office.Interop.Excel.FreeformBuilder
        Dim bIs1stPt As Boolean

        If ptCollection Is Nothing Then
            Return False
        End If

        If ptCollection.Count <= 0 Then
            Return False
        End If

        xlsLeft = 0
        xlsTop = 0
        xpercentage = 1.0
        getXlsPercentageSuccessed = False
        getXlsPercentageSuccessed = GetExcelFileTopLeftAndPercentage(xlsLeft, xlsTop, xpercentage)
        If getXlsPercentageSuccessed = False Then
            Return False
        End If

        ptx = 0.0
        pty = 0.0

        bIs1stPt = False
        xlsFreeformBuilder = Nothing
        Try

            For Each sp As StylusPoint In ptCollection
                ' Subtracts the window origin and multiplies by 3/4, converting pixels to points
                ' at 96 pixels per inch. Example: point (500, 300) with origin (100, 60) gives
                ' (300, 180).
                ptx = (sp.X - xlsLeft) * (3.0 / 4.0)
                pty = (sp.Y - xlsTop) * (3.0 / 4.0)

                ' The first point creates the builder at its position; every later point appends a
                ' curve segment to it.
                If bIs1stPt = True Then
                    xlsFreeformBuilder.AddNodes(Microsoft.Office.Core.MsoSegmentType.msoSegmentCurve,
                                                Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                Else
                    xlsFreeformBuilder = mExcelApp.ActiveSheet.Shapes.BuildFreeform(Microsoft.Office.Core.MsoEditingType.msoEditingCorner,
                                                                                    ptx, pty)
                    ' A one-point stroke gets a second node one point right and down, so the shape
                    ' has a segment to draw and shows as a dot.
                    If ptCollection.Count = 1 Then
                        ptx = ptx + 1.0
                        pty = pty + 1.0
                        xlsFreeformBuilder.AddNodes(Microsoft.Office.Core.MsoSegmentType.msoSegmentCurve,
                                                Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                    End If
                    bIs1stPt = True
                End If
            Next

            If xlsFreeformBuilder Is Nothing = False Then
                Dim xlsShape As Microsoft.Office.Interop.Excel.Shape
                xlsShape = xlsFreeformBuilder.ConvertToShape()
                ' Weight scales with zoom, so width 4 at 150% becomes 6. Transparency inverts the
                ' alpha channel: A=255 gives 0 (opaque) and A=0 gives 1 (fully transparent).
                xlsShape.Line.Weight = CSng(lineWidth * xpercentage)
                xlsShape.Line.ForeColor.RGB = RGB(clr.R, clr.G, clr.B)
                xlsShape.Line.Transparency = CSng(1.0 - clr.A / 255.0)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Follows the Excel flow, but positions are also divided by the zoom factor so the shape is
    ''' placed in unzoomed document points.
    ''' </summary>
    Private Function AddAnnote2WordFile(ByVal ptCollection As System.Windows.Input.StylusPointCollection, ByVal clr As GLBAnoteColor, ByVal lineWidth As Integer) As Boolean
        Dim wrdLeft, wrdTop As Integer
        Dim wpercentage As Double
        Dim ptx, pty As Single
        Dim wrdFreeformBuilder As Microsoft.Office.Interop.Word.FreeformBuilder
        Dim ptInex As Integer

        Dim iptCollectionOKState As Boolean

        Dim getWrdPercentageSuccessed As Boolean

        Dim bIs1stPt As Boolean

        If ptCollection Is Nothing Then
            Return False
        End If

        If ptCollection.Count <= 0 Then
            Return False
        End If

        wrdLeft = 0
        wrdTop = 0
        wpercentage = 1.0
        getWrdPercentageSuccessed = False
        getWrdPercentageSuccessed = GetWordFileTopLeftAndPercentage(wrdLeft, wrdTop, wpercentage)
        If getWrdPercentageSuccessed = False Then
            Return False
        End If


        ptx = 0.0
        pty = 0.0

        bIs1stPt = False

        wrdFreeformBuilder = Nothing
        Try

            For Each sp As StylusPoint In ptCollection
                ' Example: point (500, 300), origin (100, 60) and zoom 1.5 give (400×0.75/1.5,
                ' 240×0.75/1.5) = (200, 120).
                ptx = (sp.X - wrdLeft) * (3.0 / 4.0) / wpercentage
                pty = (sp.Y - wrdTop) * (3.0 / 4.0) / wpercentage

                If bIs1stPt = True Then
                    wrdFreeformBuilder.AddNodes(Microsoft.Office.Core.MsoSegmentType.msoSegmentCurve, Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                Else
                    wrdFreeformBuilder = mWordApp.ActiveDocument.Shapes.BuildFreeform(Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                    bIs1stPt = True

                    If ptCollection.Count = 1 Then
                        ptx = ptx + 1.0
                        pty = pty + 1.0
                        wrdFreeformBuilder.AddNodes(Microsoft.Office.Core.MsoSegmentType.msoSegmentCurve, Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                    End If

                End If
            Next

            If wrdFreeformBuilder Is Nothing = False Then
                Dim wrdShape As Microsoft.Office.Interop.Word.Shape
                wrdShape = wrdFreeformBuilder.ConvertToShape()

                wrdShape.Line.Weight = CSng(lineWidth * wpercentage)
                wrdShape.Line.ForeColor.RGB = RGB(clr.R, clr.G, clr.B)
                wrdShape.Line.Transparency = CSng(1.0 - clr.A / 255.0)

            End If

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Uses the same conversion as the Word version. The target Shapes collection is the slide in
    ''' the slide show window when the fallback origin was used, otherwise the slide in the editing
    ''' view.
    ''' </summary>
    Private Function AddAnnote2PPTFile(ByVal ptCollection As System.Windows.Input.StylusPointCollection, ByVal clr As GLBAnoteColor, ByVal lineWidth As Integer) As Boolean
        Dim pptLeft, pptTop As Integer
        Dim pptpercentage As Double
        Dim ptx, pty As Single
        Dim ptInex As Integer
        Dim pptShapes As Microsoft.Office.Interop.PowerPoint.Shapes
        Dim getPPTPercentageSuccessed As Boolean

        Dim iptCollectionOKState As Boolean

        Dim isSlideFullScreen As Boolean

        Dim bIs1stPt As Boolean

        If ptCollection Is Nothing Then
            Return False
        End If

        If ptCollection.Count <= 0 Then
            Return False
        End If

        pptLeft = 0
        pptTop = 0
        pptpercentage = 1.0
        isSlideFullScreen = False
        getPPTPercentageSuccessed = False
        getPPTPercentageSuccessed = GetPPTFileTopLeftAndPercentage(pptLeft, pptTop, pptpercentage, isSlideFullScreen)

        If getPPTPercentageSuccessed = False Then
            Return False
        End If


        ptx = 0.0
        pty = 0.0

        bIs1stPt = False

        Try
            Dim pptFreeformBuilder As Microsoft.Office.Interop.PowerPoint.FreeformBuilder
            pptFreeformBuilder = Nothing
            For Each sp As StylusPoint In ptCollection
                ptx = (sp.X - pptLeft) * (3.0 / 4.0) / pptpercentage
                pty = (sp.Y - pptTop) * (3.0 / 4.0) / pptpercentage

                If bIs1stPt = True Then
                    pptFreeformBuilder.AddNodes(Microsoft.Office.Core.MsoSegmentType.msoSegmentCurve, Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                Else
                    ' isSlideFullScreen comes from GetPPTFileTopLeftAndPercentage, so the shape
                    ' goes to the same window whose origin was used for the conversion.
                    If isSlideFullScreen = True Then
                        pptFreeformBuilder = mPPTApp.ActivePresentation.SlideShowWindow.View.Slide.Shapes.BuildFreeform(Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                    Else
                        pptFreeformBuilder = mPPTApp.ActiveWindow.View.Slide.Shapes.BuildFreeform(Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                    End If

                    If ptCollection.Count = 1 Then
                        ptx = ptx + 1.0
                        pty = pty + 1.0
                        pptFreeformBuilder.AddNodes(Microsoft.Office.Core.MsoSegmentType.msoSegmentCurve, Microsoft.Office.Core.MsoEditingType.msoEditingCorner, ptx, pty)
                    End If

                    bIs1stPt = True
                End If
            Next

            If pptFreeformBuilder Is Nothing = False Then
                Dim pptShape As Microsoft.Office.Interop.PowerPoint.Shape
                pptShape = pptFreeformBuilder.ConvertToShape()
                pptShape.Line.Weight = CSng(lineWidth * pptpercentage)
                pptShape.Line.ForeColor.RGB = RGB(clr.R, clr.G, clr.B)
                pptShape.Line.Transparency = CSng(1.0 - clr.A / 255.0)
            End If


        Catch ex As Exception
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Win32 GetWindow command that returns the window below the given one in Z-order.
    ''' </summary>
    Const GW_HWNDNEXT As Integer = 2

    ''' <summary>
    ''' Walks top-level windows from the top of the Z-order down and returns the index in capArry of
    ''' the first caption contained in a window title. It returns -1 for a null or empty array or
    ''' when nothing matches. When one title contains several captions, the lowest index wins,
    ''' because the inner loop stops at the first hit.
    ''' </summary>
    Private Shared Function GetRelativeTopWindow(ByVal capArry As String()) As Integer
        Dim tmpRetIndex As Integer
        Dim retIndex As Integer
        Dim hWnd As IntPtr
        Dim nxtHWnd As IntPtr

        Dim buf As StringBuilder

        If capArry Is Nothing = True Then
            Return (-1)
        End If

        If capArry.Length = 0 Then
            Return (-1)
        End If

        retIndex = (-1)

        hWnd = IntPtr.Zero

        hWnd = GetTopWindow(IntPtr.Zero)
        ' Capacity 256 with at most 255 characters read leaves room for the terminating null;
        ' longer titles are cut off, so a caption past that point is not found.
        buf = New StringBuilder(256)

        Do
            If hWnd = IntPtr.Zero Then
                Exit Do
            End If

            GetWindowText(hWnd, buf, 255)

            ' Starts at -1 so the increment before each comparison makes it the current element's
            ' index.
            tmpRetIndex = (-1)
            Dim bIsFind As Boolean = False
            bIsFind = False
            For Each itmCap As String In capArry
                tmpRetIndex = tmpRetIndex + 1
                If buf.ToString.IndexOf(itmCap) <> (-1) Then
                    bIsFind = True
                    Exit For
                End If
            Next

            ' Stops at the first matching window, so the highest matching window in the Z-order
            ' decides the result.
            If bIsFind = True Then
                retIndex = tmpRetIndex
                Exit Do
            End If

            hWnd = GetWindow(hWnd, GW_HWNDNEXT)
        Loop While (True)

        Return (retIndex)
    End Function

End Class
