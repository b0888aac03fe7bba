' Stores per-user toolbar profiles in an XML file and applies them to this window's toolbar. Each
' user is a Node element under the User root, keyed by its UserName attribute, with 22 child
' elements holding 1 or 0 in a fixed order. AddUser writes that order, and LoadUserInfo and
' ModefyUserInfo read and overwrite the children by position, so the three must stay in step. The
' four XML methods share the cached oXmlDocument field. LoadUserInfo and DelUser read the file
' only when that cache is empty, while AddUser and ModefyUserInfo reload it from disk whenever the
' file exists, and each change is saved as a whole document. SetUserTB turns a loaded UserInfo
' into Visible or Collapsed states for the toolbar controls.
Imports System
Imports System.IO.Ports
Imports System.Windows.Threading
Imports Microsoft.Ink
Imports pscp
Imports System.Drawing.Drawing2D

Imports System.Collections
Imports System.Runtime.InteropServices




Partial Public Class WinMain
    Inherits System.Windows.Window

    ''' <summary>
    ''' 根据传入的用户名和XML配置文件加载用户信息，如果没有找到则返回空
    ''' </summary>
    ''' <param name="UserName">用户名（不可以重名，32字符）</param>
    ''' <param name="XmlPath">XML文件路径</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadUserInfo(ByVal UserName As String, ByVal XmlPath As String) As UserInfo
        ' The file is read only on the first call that loads it. Later calls search the document in
        ' memory, including changes made by the other methods, without rereading XmlPath.
        If oXmlDocument Is Nothing Then
            ' On first use the cache is filled from XmlPath, and a missing file makes Load throw
            ' here.
            Dim doc As New System.Xml.XmlDocument
            doc.Load(XmlPath)
            oXmlDocument = doc
        End If
        '遍历XmlDox
        Dim oXn As System.Xml.XmlNode
        Dim xe As System.Xml.XmlElement
        ' Precondition: the document's root element is named User and each of its children is an
        ' element, since every child is cast to XmlElement. The first child whose UserName
        ' attribute equals UserName wins.
        Dim nodelist As System.Xml.XmlNodeList = oXmlDocument.SelectSingleNode("User").ChildNodes
        For Each oXn In nodelist
            xe = oXn
            If xe.GetAttribute("UserName") = UserName Then
                Dim oUserInfo As New UserInfo(xe.GetAttribute("UserName"))
                ' Children are read by position, not by tag name, so indexes 0 to 21 must match
                ' the order in which AddUser appends them, and each profile needs all 22 children.
                ' The text read is the 1 or 0 that AddUser and ModefyUserInfo write.
                oUserInfo.NewPage = xe.ChildNodes.Item(0).InnerText
                oUserInfo.PrevPage = xe.ChildNodes.Item(1).InnerText
                oUserInfo.NextPage = xe.ChildNodes.Item(2).InnerText
                oUserInfo.Pen = xe.ChildNodes.Item(3).InnerText
                oUserInfo.SoftPen = xe.ChildNodes.Item(4).InnerText
                oUserInfo.SmartPen = xe.ChildNodes.Item(5).InnerText
                oUserInfo.Shape = xe.ChildNodes.Item(6).InnerText
                oUserInfo.Video = xe.ChildNodes.Item(7).InnerText
                oUserInfo.Text = xe.ChildNodes.Item(8).InnerText
                oUserInfo.Fill = xe.ChildNodes.Item(9).InnerText
                oUserInfo.SelStroke = xe.ChildNodes.Item(10).InnerText
                oUserInfo.SelObj = xe.ChildNodes.Item(11).InnerText
                oUserInfo.Rotate = xe.ChildNodes.Item(12).InnerText
                oUserInfo.PenColor = xe.ChildNodes.Item(13).InnerText
                oUserInfo.FillColor = xe.ChildNodes.Item(14).InnerText
                oUserInfo.PenWidth = xe.ChildNodes.Item(15).InnerText
                oUserInfo.Earse = xe.ChildNodes.Item(16).InnerText
                oUserInfo.Undo = xe.ChildNodes.Item(17).InnerText
                oUserInfo.Redo = xe.ChildNodes.Item(18).InnerText
                oUserInfo.Move = xe.ChildNodes.Item(19).InnerText
                oUserInfo.GoBack = xe.ChildNodes.Item(20).InnerText
                oUserInfo.MultiPen = xe.ChildNodes.Item(21).InnerText
                Return oUserInfo
            End If
        Next
        ' Nothing means no child carried the name, which includes an empty User root.
        Return Nothing
    End Function

    ''' <summary>
    ''' 添加一个用户信息到XML文件，如果文件不存在则创建，如果已经存在用户名则返回FALSE
    ''' </summary>
    ''' <param name="ClsUserInfo"></param>
    ''' <param name="XmlPath"></param>
    ''' <returns>返回FALSE表示没有成功</returns>
    ''' <remarks></remarks>
    Public Function AddUser(ByVal ClsUserInfo As UserInfo, ByVal XmlPath As String) As Boolean
        ' A document is created only if none is cached. Its content is then either replaced by the
        ' file or built from scratch below.
        If oXmlDocument Is Nothing Then
            oXmlDocument = New System.Xml.XmlDocument
        End If
        ' When the file exists it is reloaded, replacing whatever the cached document held, so the
        ' duplicate check and the save below work on the disk contents.
        If My.Computer.FileSystem.FileExists(XmlPath) Then
            oXmlDocument.Load(XmlPath)
        Else
            ' A new file starts with an XML declaration and an empty User root, the shape that
            ' every method selects with SelectSingleNode("User").
            Dim xn As System.Xml.XmlNode = oXmlDocument.CreateNode(System.Xml.XmlNodeType.XmlDeclaration, "", "")
            oXmlDocument.AppendChild(xn)
            Dim root As System.Xml.XmlElement = oXmlDocument.CreateElement("", "User", "")
            oXmlDocument.AppendChild(root)
        End If
        Dim oXn As System.Xml.XmlNode
        Dim xe As System.Xml.XmlElement
        Dim nodelist As System.Xml.XmlNodeList = oXmlDocument.SelectSingleNode("User").ChildNodes
        For Each oXn In nodelist
            xe = oXn
            ' A duplicate name shows the text looked up under UserExist and returns False before
            ' anything is built or saved. This keeps names unique, so the first-match lookups in
            ' the other methods are unambiguous.
            If xe.GetAttribute("UserName") = ClsUserInfo.UserName Then
                MessageBox.Show(RES("UserExist"), 0, MessageBoxButton.OK, MessageBoxImage.Information)
                Return False
            End If
        Next
        oXn = oXmlDocument.SelectSingleNode("User")
        ' Each profile is a Node element keyed by its UserName attribute, and its settings are
        ' child elements.
        xe = oXmlDocument.CreateElement("Node")
        xe.SetAttribute("UserName", ClsUserInfo.UserName)
        Dim newpag As System.Xml.XmlElement = oXmlDocument.CreateElement("NewPage")
        ' IIf yields an Integer that InnerText receives as text, so True is stored as 1 and False
        ' as 0. For example, a profile allowing only NewPage gives a 1 followed by twenty-one 0
        ' children.
        newpag.InnerText = IIf(ClsUserInfo.NewPage = True, 1, 0)

        Dim prevp As System.Xml.XmlElement = oXmlDocument.CreateElement("PrevPage")
        prevp.InnerText = IIf(ClsUserInfo.PrevPage = True, 1, 0)


        Dim nextp As System.Xml.XmlElement = oXmlDocument.CreateElement("NextPage")
        nextp.InnerText = IIf(ClsUserInfo.NextPage = True, 1, 0)


        Dim pen As System.Xml.XmlElement = oXmlDocument.CreateElement("Pen")
        pen.InnerText = IIf(ClsUserInfo.Pen = True, 1, 0)

        Dim softpen As System.Xml.XmlElement = oXmlDocument.CreateElement("SoftPen")
        softpen.InnerText = IIf(ClsUserInfo.SoftPen = True, 1, 0)

        Dim smartpen As System.Xml.XmlElement = oXmlDocument.CreateElement("SmartPen")
        smartpen.InnerText = IIf(ClsUserInfo.SmartPen = True, 1, 0)

        Dim shape As System.Xml.XmlElement = oXmlDocument.CreateElement("Shape")
        shape.InnerText = IIf(ClsUserInfo.Shape = True, 1, 0)

        Dim vedio As System.Xml.XmlElement = oXmlDocument.CreateElement("Video")
        vedio.InnerText = IIf(ClsUserInfo.Video = True, 1, 0)

        Dim text As System.Xml.XmlElement = oXmlDocument.CreateElement("Text")
        text.InnerText = IIf(ClsUserInfo.Text = True, 1, 0)

        Dim fill As System.Xml.XmlElement = oXmlDocument.CreateElement("Fill")
        fill.InnerText = IIf(ClsUserInfo.Fill = True, 1, 0)

        Dim selstroke As System.Xml.XmlElement = oXmlDocument.CreateElement("SelStroke")
        selstroke.InnerText = IIf(ClsUserInfo.SelStroke = True, 1, 0)


        Dim selobj As System.Xml.XmlElement = oXmlDocument.CreateElement("SelObj")
        selobj.InnerText = IIf(ClsUserInfo.SelObj = True, 1, 0)

        Dim rotate As System.Xml.XmlElement = oXmlDocument.CreateElement("Rotate")
        rotate.InnerText = IIf(ClsUserInfo.Rotate = True, 1, 0)

        Dim pencolor As System.Xml.XmlElement = oXmlDocument.CreateElement("PenColor")
        pencolor.InnerText = IIf(ClsUserInfo.PenColor = True, 1, 0)

        Dim fillcolor As System.Xml.XmlElement = oXmlDocument.CreateElement("FillColor")
        fillcolor.InnerText = IIf(ClsUserInfo.FillColor = True, 1, 0)

        Dim penwidth As System.Xml.XmlElement = oXmlDocument.CreateElement("PenWidth")
        penwidth.InnerText = IIf(ClsUserInfo.PenWidth = True, 1, 0)

        Dim earse As System.Xml.XmlElement = oXmlDocument.CreateElement("Earse")
        earse.InnerText = IIf(ClsUserInfo.Earse = True, 1, 0)

        Dim undo As System.Xml.XmlElement = oXmlDocument.CreateElement("Undo")
        undo.InnerText = IIf(ClsUserInfo.Undo = True, 1, 0)

        Dim redo As System.Xml.XmlElement = oXmlDocument.CreateElement("Redo")
        redo.InnerText = IIf(ClsUserInfo.Redo = True, 1, 0)

        Dim move As System.Xml.XmlElement = oXmlDocument.CreateElement("Move")
        move.InnerText = IIf(ClsUserInfo.Move = True, 1, 0)

        Dim goback As System.Xml.XmlElement = oXmlDocument.CreateElement("GoBack")
        goback.InnerText = IIf(ClsUserInfo.GoBack = True, 1, 0)

        Dim mpen As System.Xml.XmlElement = oXmlDocument.CreateElement("MultiPen")
        mpen.InnerText = IIf(ClsUserInfo.MultiPen = True, 1, 0)

        ' This append order defines positions 0 to 21, which LoadUserInfo and ModefyUserInfo rely
        ' on. Reordering these lines or inserting an element shifts every later index in both
        ' methods.
        xe.AppendChild(newpag)
        xe.AppendChild(prevp)
        xe.AppendChild(nextp)
        xe.AppendChild(pen)
        xe.AppendChild(softpen)
        xe.AppendChild(smartpen)
        xe.AppendChild(shape)
        xe.AppendChild(vedio)
        xe.AppendChild(text)

        xe.AppendChild(fill)
        xe.AppendChild(selstroke)

        xe.AppendChild(selobj)
        xe.AppendChild(rotate)

        xe.AppendChild(pencolor)
        xe.AppendChild(fillcolor)
        xe.AppendChild(penwidth)
        xe.AppendChild(earse)
        xe.AppendChild(undo)
        xe.AppendChild(redo)

        xe.AppendChild(move)
        xe.AppendChild(goback)
        xe.AppendChild(mpen)
        oXn.AppendChild(xe)
        ' The whole document is written back, overwriting XmlPath, and True reports that the
        ' profile was added.
        oXmlDocument.Save(XmlPath)
        Return True
    End Function

    ''' <summary>
    ''' 传入用户信息，修改并保存回XML文件
    ''' </summary>
    ''' <param name="ClsUserInfo"></param>
    ''' <param name="XmlPath"></param>
    ''' <remarks></remarks>
    Public Sub ModefyUserInfo(ByVal ClsUserInfo As UserInfo, ByVal XmlPath As String)
        If oXmlDocument Is Nothing Then
            oXmlDocument = New System.Xml.XmlDocument
        End If
        ' As in AddUser, an existing file is reloaded, so edits apply to the disk contents rather
        ' than to earlier in-memory state.
        If My.Computer.FileSystem.FileExists(XmlPath) Then
            oXmlDocument.Load(XmlPath)
        Else
            ' With no file yet, AddUser creates one with this profile as its only Node and saves
            ' it. The following Save writes the same document again.
            AddUser(ClsUserInfo, XmlPath)
            oXmlDocument.Save(XmlPath)
            Exit Sub
        End If


        Dim oXn As System.Xml.XmlNode
        Dim xe As System.Xml.XmlElement
        Dim nodelist As System.Xml.XmlNodeList = oXmlDocument.SelectSingleNode("User").ChildNodes
        For Each oXn In nodelist
            xe = oXn
            ' Only the first Node with a matching name is updated. Its children are overwritten by
            ' position with 1 or 0, in the same order AddUser wrote them.
            If xe.GetAttribute("UserName") = ClsUserInfo.UserName Then
                xe.ChildNodes.Item(0).InnerText = IIf(ClsUserInfo.NewPage = True, 1, 0)
                xe.ChildNodes.Item(1).InnerText = IIf(ClsUserInfo.PrevPage = True, 1, 0)
                xe.ChildNodes.Item(2).InnerText = IIf(ClsUserInfo.NextPage = True, 1, 0)
                xe.ChildNodes.Item(3).InnerText = IIf(ClsUserInfo.Pen = True, 1, 0)
                xe.ChildNodes.Item(4).InnerText = IIf(ClsUserInfo.SoftPen = True, 1, 0)
                xe.ChildNodes.Item(5).InnerText = IIf(ClsUserInfo.SmartPen = True, 1, 0)
                xe.ChildNodes.Item(6).InnerText = IIf(ClsUserInfo.Shape = True, 1, 0)
                xe.ChildNodes.Item(7).InnerText = IIf(ClsUserInfo.Video = True, 1, 0)
                xe.ChildNodes.Item(8).InnerText = IIf(ClsUserInfo.Text = True, 1, 0)
                xe.ChildNodes.Item(9).InnerText = IIf(ClsUserInfo.Fill = True, 1, 0)
                xe.ChildNodes.Item(10).InnerText = IIf(ClsUserInfo.SelStroke = True, 1, 0)
                xe.ChildNodes.Item(11).InnerText = IIf(ClsUserInfo.SelObj = True, 1, 0)
                xe.ChildNodes.Item(12).InnerText = IIf(ClsUserInfo.Rotate = True, 1, 0)
                xe.ChildNodes.Item(13).InnerText = IIf(ClsUserInfo.PenColor = True, 1, 0)
                xe.ChildNodes.Item(14).InnerText = IIf(ClsUserInfo.FillColor = True, 1, 0)
                xe.ChildNodes.Item(15).InnerText = IIf(ClsUserInfo.PenWidth = True, 1, 0)
                xe.ChildNodes.Item(16).InnerText = IIf(ClsUserInfo.Earse = True, 1, 0)
                xe.ChildNodes.Item(17).InnerText = IIf(ClsUserInfo.Undo = True, 1, 0)
                xe.ChildNodes.Item(18).InnerText = IIf(ClsUserInfo.Redo = True, 1, 0)
                xe.ChildNodes.Item(19).InnerText = IIf(ClsUserInfo.Move = True, 1, 0)
                xe.ChildNodes.Item(20).InnerText = IIf(ClsUserInfo.GoBack = True, 1, 0)
                xe.ChildNodes.Item(21).InnerText = IIf(ClsUserInfo.MultiPen = True, 1, 0)
                Exit For
            End If
        Next
        ' The document is saved even when no name matched, in which case the stored profiles stay
        ' as they were.
        oXmlDocument.Save(XmlPath)
    End Sub

    ''' <summary>
    ''' 删除一个用户配置
    ''' </summary>
    ''' <param name="UserName"></param>
    ''' <param name="XmlPath"></param>
    ''' <remarks></remarks>
    Public Sub DelUser(ByVal UserName As String, ByVal XmlPath As String)
        ' The name is dropped from oNameList first, whether or not a matching XML profile exists.
        oNameList.Remove(UserName)
        ' Unlike AddUser, this method reads the file only when no document is cached. Deletion
        ' therefore acts on the in-memory state shared with LoadUserInfo, and that state is what
        ' gets saved.
        If oXmlDocument Is Nothing Then
            Dim doc As New System.Xml.XmlDocument
            doc.Load(XmlPath)
            oXmlDocument = doc
        End If
        '遍历XmlDox
        Dim oXn As System.Xml.XmlNode
        Dim xe As System.Xml.XmlElement
        Dim nodelist As System.Xml.XmlNodeList = oXmlDocument.SelectSingleNode("User").ChildNodes
        For Each oXn In nodelist
            xe = oXn
            If xe.GetAttribute("UserName") = UserName Then
                ' RemoveAll strips the element's attributes and children but leaves the empty Node
                ' element under User. That element no longer matches any non-empty user name, so
                ' later lookups pass over it.
                xe.RemoveAll()
                Exit For
            End If
        Next
        oXmlDocument.Save(XmlPath)
    End Sub

    '设置不同的用户显示不同的工具栏
    '0全部显示    其他以用户信息为基础显示工具栏
    Public Sub SetUserTB(ByVal oUserInfo As UserInfo, ByVal flag As Short)
        ' Exceptions are swallowed. If one assignment throws, for example when oUserInfo is
        ' Nothing and flag is not 0, the controls set before it keep their new state and the rest
        ' keep their old one.
        Try
            ' A flag of 0 shows every toolbar control and ignores oUserInfo, so oUserInfo may be
            ' Nothing in that case. Any other flag value uses the profile.
            If flag = 0 Then
                cbNew.Visibility = Visibility.Visible
                cbPrev.Visibility = Visibility.Visible
                cbNext.Visibility = Visibility.Visible
                cbPencil.Visibility = Visibility.Visible
                cbPen.Visibility = Visibility.Visible
                cbzineng.Visibility = Visibility.Visible
                cbShape.Visibility = Visibility.Visible
                cbImport.Visibility = Visibility.Visible
                cbText.Visibility = Visibility.Visible
                cbFill.Visibility = Visibility.Visible
                cbSelect.Visibility = Visibility.Visible
                cbArrow.Visibility = Visibility.Visible
                cbZoom.Visibility = Visibility.Visible
                CanColor.Visibility = Visibility.Visible
                CanColorF.Visibility = Visibility.Visible
                cbPWidth.Visibility = Visibility.Visible
                cbErase.Visibility = Visibility.Visible
                cbUndo.Visibility = Visibility.Visible
                cbRedo.Visibility = Visibility.Visible
                cbMove.Visibility = Visibility.Visible
                cbWindows.Visibility = Visibility.Visible
                cbMultiPen.Visibility = Visibility.Visible
            Else
                ' Each profile flag chooses Visible or Collapsed, and Collapsed also removes the
                ' control from layout so the remaining buttons close up. Some pairs differ in
                ' name, such as cbPencil from Pen, cbPen from SoftPen, cbImport from Video, cbZoom
                ' from Rotate and cbWindows from GoBack.
                cbNew.Visibility = IIf(oUserInfo.NewPage, Visibility.Visible, Visibility.Collapsed)
                cbPrev.Visibility = IIf(oUserInfo.PrevPage, Visibility.Visible, Visibility.Collapsed)
                cbNext.Visibility = IIf(oUserInfo.NextPage, Visibility.Visible, Visibility.Collapsed)
                cbPencil.Visibility = IIf(oUserInfo.Pen, Visibility.Visible, Visibility.Collapsed)
                cbPen.Visibility = IIf(oUserInfo.SoftPen, Visibility.Visible, Visibility.Collapsed)
                cbzineng.Visibility = IIf(oUserInfo.SmartPen, Visibility.Visible, Visibility.Collapsed)
                cbShape.Visibility = IIf(oUserInfo.Shape, Visibility.Visible, Visibility.Collapsed)
                cbImport.Visibility = IIf(oUserInfo.Video, Visibility.Visible, Visibility.Collapsed)
                cbText.Visibility = IIf(oUserInfo.Text, Visibility.Visible, Visibility.Collapsed)
                cbFill.Visibility = IIf(oUserInfo.Fill, Visibility.Visible, Visibility.Collapsed)
                cbSelect.Visibility = IIf(oUserInfo.SelStroke, Visibility.Visible, Visibility.Collapsed)
                cbArrow.Visibility = IIf(oUserInfo.SelObj, Visibility.Visible, Visibility.Collapsed)
                cbZoom.Visibility = IIf(oUserInfo.Rotate, Visibility.Visible, Visibility.Collapsed)
                CanColor.Visibility = IIf(oUserInfo.PenColor, Visibility.Visible, Visibility.Collapsed)
                CanColorF.Visibility = IIf(oUserInfo.FillColor, Visibility.Visible, Visibility.Collapsed)
                cbPWidth.Visibility = IIf(oUserInfo.PenWidth, Visibility.Visible, Visibility.Collapsed)
                cbErase.Visibility = IIf(oUserInfo.Earse, Visibility.Visible, Visibility.Collapsed)
                cbUndo.Visibility = IIf(oUserInfo.Undo, Visibility.Visible, Visibility.Collapsed)
                cbRedo.Visibility = IIf(oUserInfo.Redo, Visibility.Visible, Visibility.Collapsed)
                cbMove.Visibility = IIf(oUserInfo.Move, Visibility.Visible, Visibility.Collapsed)
                cbWindows.Visibility = IIf(oUserInfo.GoBack, Visibility.Visible, Visibility.Collapsed)

                cbMultiPen.Visibility = IIf(oUserInfo.MultiPen, Visibility.Visible, Visibility.Collapsed)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
