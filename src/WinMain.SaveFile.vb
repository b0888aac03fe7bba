Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input

Partial Public Class WinMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' When set, each PowerPoint, Word and PDF export takes the page's visualHost out of myDrapCan0
    ''' before ExportImage and puts it back at index 0 afterwards, so the image is rendered without
    ''' it and the host returns to the front of the child order.
    ''' </summary>
    Public HardwareNotFound As Boolean
    ''' <summary>
    ''' When true, SaveAsFile skips the dialog and writes a .pts file under savepath_shutdown
    ''' instead.
    ''' </summary>
    Public bol_Shutdown As Boolean
    ''' <summary>
    ''' Folder for the dialog-free save; SaveAsFile creates it first if it does not exist.
    ''' </summary>
    Private savepath_shutdown As String

#Region "Save File"
    ''' <summary>
    ''' An empty fn falls back to CuFileNm, and then to SaveAsFile. SaveAsFile calls back into
    ''' SaveFile with the chosen name, so the outer call ends up with fn still empty and skips the
    ''' export block.
    ''' </summary>
    Public Sub SaveFile(Optional ByVal fn As String = "")

        If fn = "" Then
            fn = CuFileNm
            If fn = "" Then
                SaveAsFile()
            End If
        End If

        If fn <> "" Then

            ' The format is chosen by the text after the last dot, so "C:\a\b.PPTX" gives "pptx"
            ' after ToLower. A name with no dot yields the whole name, because LastIndexOf returns
            ' -1 and Substring(0) keeps everything; such a name falls through every case unless
            ' the name itself is an extension.
            Dim ext As String = fn.Substring(fn.LastIndexOf(".") + 1)

            Dim Msg As New WinMsgTip
            Msg.LabTip = ModLang.SaveDocMessage

            Select Case ext.ToLower
                ' Native formats store one getPageList result per page, in ArrPages order, as a
                ' single ArrayList graph.
                Case "pts", "abu", "eps"

                    Msg.Topmost = True
                    Msg.Show()
                    ' A failed write closes the file and the tip; the error goes on to the caller.
                    Try
                        Dim ArrPagesOne As ArrayList
                        Dim HpagesAll As New ArrayList

                        For i As Int16 = 0 To ArrPages.Count - 1
                            ArrPagesOne = getPageList(i)
                            HpagesAll.Add(ArrPagesOne)
                        Next

                        Dim bf As New BinaryFormatter
                        ' The binder is assigned before Serialize so that it governs how types are
                        ' written into the file.
                        bf.Binder = New CustomizedBinder
                        ' FileMode.Create replaces any existing file, and the Using block closes
                        ' the stream before CuFileNm and bolEdited are updated.
                        Using fs As New FileStream(fn, FileMode.Create)
                            bf.Serialize(fs, HpagesAll)
                        End Using
                        CuFileNm = fn
                        bolEdited = False
                    Finally
                        Msg.Close()
                    End Try

                Case "ppt", "pptx"
                    Try

                        Msg.Topmost = True
                        Msg.Show()
                        ' DoEvents lets the tip window paint before the long late-bound COM work
                        ' blocks the UI thread.
                        System.Windows.Forms.Application.DoEvents()

                        Msg.Cursor = Cursors.Wait

                        Dim pptApp As Object
                        pptApp = CreateObject("PowerPoint.Application")
                        Dim pptpresentation As Object

                        pptpresentation = pptApp.Presentations.Add
                        Dim slidepic As Object

                        Dim DpageOne As PageNormal

                        ' i counts only slides actually added, so a page whose ExportImage returns
                        ' "" leaves no gap. For example, if pages 0 and 2 export but page 1 does
                        ' not, the slides go to positions 1 and 2.
                        Dim i As Int16 = 0

                        For p As Int16 = 0 To ArrPages.Count - 1
                            DpageOne = ArrPages(p)
                            If HardwareNotFound Then
                                DpageOne.myDrapCan0.Children.Remove(DpageOne.visualHost)
                            End If

                            Dim strImgFile As String = ExportImage(DpageOne)
                            If strImgFile <> "" Then
                                slidepic = pptpresentation.Slides.Add(i + 1, 2)
                                ' Both placeholders of the new slide get a single space, and the
                                ' picture is then placed at 0,0 sized to the application's Width
                                ' and Height.
                                slidepic.Shapes.Title.TextFrame.TextRange.Text = " "
                                slidepic.Shapes.Item(2).TextFrame.TextRange.Text = " "

                                slidepic.Shapes.AddPicture(strImgFile, False, True, 0, 0, pptApp.Width, pptApp.Height)
                                i += 1
                            End If

                            If HardwareNotFound Then
                                DpageOne.myDrapCan0.Children.Insert(0, DpageOne.visualHost)
                            End If
                        Next

                        pptpresentation.SaveAs(fn, 1, True)
                        pptApp.Quit()
                        GC.Collect()

                        CuFileNm = fn
                        bolEdited = False
                        Msg.Close()
                    Catch ex As Exception
                        Dim tempstr As String = ex.ToString
                        ' The exception text is searched in order: the two codes first, then the
                        ' COMException type name, and otherwise the full text is shown. Because
                        ' the test is > 1, a match at index 0 or 1 does not count.
                        If tempstr.IndexOf("0x800706BE") > 1 Or tempstr.IndexOf("0x80004005") > 1 Then
                            MessageBox.Show("Operating is progress,please try to save again after one minute.", OemInfo.AppTitle)
                        ElseIf tempstr.IndexOf("COMException") > 1 Then
                            MessageBox.Show("Not found the Powerpoint program.", OemInfo.AppTitle)
                        Else
                            ' The full exception text is shown, with the product name "Paintshow"
                            ' swapped for the current AppTitle.
                            MessageBox.Show(tempstr.Replace("Paintshow", OemInfo.AppTitle), OemInfo.AppTitle)
                        End If
                        Msg.Close()
                    End Try


                Case "doc", "docx"
                    Try

                        Msg.Topmost = True
                        Msg.Show()
                        System.Windows.Forms.Application.DoEvents()

                        Msg.Cursor = Cursors.Wait

                        Dim wordApp As Object
                        wordApp = CreateObject("Word.Application")
                        '//Creates the word Application

                        Dim aDoc As Object
                        wordApp.Visible = False
                        ' Missing.Value fills the optional parameters of the late-bound Word
                        ' calls.
                        Dim nullobj As System.Reflection.Missing = System.Reflection.Missing.Value
                        aDoc = wordApp.Documents.Add(nullobj, nullobj, nullobj, nullobj)
                        aDoc.Activate()


                        Dim Dpage As PageNormal
                        Dim i As Int16 = 0

                        For p As Int16 = 0 To ArrPages.Count - 1
                            Dpage = ArrPages(p)
                            If HardwareNotFound Then
                                Dpage.myDrapCan0.Children.Remove(Dpage.visualHost)
                            End If

                            Dim strImgFile As String = ExportImage(Dpage)


                            If strImgFile <> "" Then
                                ' Each exported page is inserted as an inline picture at the
                                ' current selection, one after another in page order.
                                wordApp.Selection.InlineShapes.AddPicture(strImgFile, False, True, nullobj)
                                i += 1
                            End If

                            If HardwareNotFound Then
                                Dpage.myDrapCan0.Children.Insert(0, Dpage.visualHost)
                            End If
                        Next


                        aDoc.SaveAs(fn, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj, nullobj)

                        wordApp.Quit()
                        ' The COM reference is released after Quit so the Word process is not held
                        ' by this runtime wrapper.
                        If System.Runtime.InteropServices.Marshal.IsComObject(wordApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wordApp)
                        wordApp = Nothing
                        bolEdited = False

                        Msg.Close()

                    Catch ex As Exception
                        Dim tempstr As String = ex.ToString
                        If tempstr.IndexOf("0x800706BE") > 1 Or tempstr.IndexOf("0x80004005") > 1 Then
                            MessageBox.Show("Operating is progress,please try to save again after one minute.", OemInfo.AppTitle)
                        ElseIf tempstr.IndexOf("COMException") > 1 Then
                            MessageBox.Show("Not found the Word program.", OemInfo.AppTitle)
                        Else
                            MessageBox.Show(tempstr.Replace("Paintshow", OemInfo.AppTitle), OemInfo.AppTitle)
                        End If
                        Msg.Close()
                    End Try


                Case "pdf"
                    ' The stream is declared outside Try so the Catch block can reach it.
                    Dim pdfStream As FileStream = Nothing
                    Try
                        Msg.Topmost = True
                        Msg.Show()
                        System.Windows.Forms.Application.DoEvents()
                        Msg.Cursor = Cursors.Wait

                        Dim document = New iTextSharp.text.Document()
                        pdfStream = New FileStream(fn, FileMode.Create)
                        iTextSharp.text.pdf.PdfWriter.GetInstance(document, pdfStream)


                        ' The page size is the primary screen size plus 40 in each dimension, so a
                        ' 1920x1080 screen gives 1960x1120 pages for every image.
                        document.SetPageSize(New iTextSharp.text.Rectangle(SystemParameters.PrimaryScreenWidth + 40, SystemParameters.PrimaryScreenHeight + 40))
                        document.Open()


                        Dim Dpage As PageNormal
                        Dim i As Int16 = 0

                        For p As Int16 = 0 To ArrPages.Count - 1
                            Dpage = ArrPages(p)
                            If HardwareNotFound Then
                                Dpage.myDrapCan0.Children.Remove(Dpage.visualHost)
                            End If

                            Dim strImgFile As String = ExportImage(Dpage)
                            If strImgFile <> "" Then
                                ' Each exported page waits one second before its image file is
                                ' read, so ten exported pages add at least ten seconds to the
                                ' save.
                                Thread.Sleep(1000)
                                Dim image = iTextSharp.text.Image.GetInstance(strImgFile)
                                document.Add(image)
                            End If

                            If HardwareNotFound Then
                                Dpage.myDrapCan0.Children.Insert(0, Dpage.visualHost)
                            End If
                        Next

                        document.Close()
                        GC.Collect()


                        CuFileNm = fn
                        bolEdited = False
                        Msg.Close()
                    Catch ex As Exception
                        ' The unfinished file is let go, so it can be written again or deleted.
                        If pdfStream IsNot Nothing Then pdfStream.Close()
                        Msg.Close()
                        ' The tip is closed before the error text is shown.
                        MsgBox(ex.Message)
                    End Try
                Case "xps"

            End Select

        End If
        ' Each format marks the document saved once its file is written; a cancelled dialog or
        ' a failed save leaves it unsaved.

    End Sub

    Public Sub SaveAsFile()
        ' The file name prefix depends on AppTitle; any title not listed keeps "Ps".
        Dim tfname As String = "Ps"

        Select Case (OemInfo.AppTitle)
            Case "Paintshow"
                tfname = "Ps"
            Case "AbuBoard"
                tfname = "abu"
            Case "eBoard"
                tfname = "eB"
            Case "eKing"
                tfname = "eKing Document"
        End Select

        ' Date parts are appended without zero padding. For example, prefix "abu" with month 3,
        ' day 7, hour 9 and minute 5 gives "abu", then the year, then "_3_7_9_5". Two saves within
        ' the same minute produce the same suggested name.
        tfname = tfname & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute


        Dim fname As String

        If bol_Shutdown = True Then
            If Not Directory.Exists(savepath_shutdown) Then
                Directory.CreateDirectory(savepath_shutdown)
            End If
            ' The whole shutdown path is lowercased, and its ".pts" extension sends SaveFile down
            ' the native serialization branch.
            tfname = savepath_shutdown & "\" & tfname & ".pts"
            fname = tfname.ToLower

        Else
            Dim Dia As New System.Windows.Forms.SaveFileDialog

            Dia.FileName = tfname
            Dia.DefaultExt = OemInfo.DocExtName
            ' With AddExtension and DefaultExt set, a name typed without an extension gets
            ' DocExtName, which keeps the extension switch in SaveFile working.
            Dia.AddExtension = True
            Dia.Title = ModLang.RES("SaveCaption")
            Dia.OverwritePrompt = True
            Dia.ValidateNames = True
            Dia.CheckPathExists = True
            ' Every filter after the first corresponds to a branch in SaveFile; the first uses
            ' DocExtName, which is expected to map to one of the native cases.
            Dia.Filter = OemInfo.AppTitle & "Files (*" & OemInfo.DocExtName & ")|*" & OemInfo.DocExtName & "|Powerpoint document(*.ppt)|*.ppt|Powerpoint document(*.pptx)|*.pptx|pdf document(*.pdf)|*.pdf|Word document(*.doc)|*.doc|Word document(*.docx)|*.docx"

            If OpenKeyB Then
                DoMenuItem("osk")
            End If
            ' The DialogResult is converted to Int16. Only Cancel stops here, so any other result
            ' goes on to use Dia.FileName.
            Dim Result As Int16 = Dia.ShowDialog

            If Result = Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            fname = Dia.FileName

        End If


        If fname <> "" Then
            ' This re-enters SaveFile with an explicit name, so the chosen extension selects the
            ' export format.
            SaveFile(fname)
        End If
    End Sub

#End Region

End Class
