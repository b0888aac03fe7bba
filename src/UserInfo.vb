''' <summary>
''' A user's toolbar profile: which toolbar buttons the user sees. The flags are stored in
''' UserInfo.xml in this order by WinMain.AddUser.
''' </summary>
Public Class UserInfo
    Public UserName As String
    Public NewPage, PrevPage, NextPage, Pen, SoftPen, SmartPen, Shape, Video, Text, Fill As Boolean
    Public SelStroke, SelObj, Rotate, PenColor, FillColor, PenWidth, Earse, Undo, Redo, Move As Boolean
    Public GoBack, MultiPen As Boolean

    Public Sub New(ByVal sName As String)
        UserName = sName
    End Sub
End Class
