''' <summary>
''' Watches the mouse while a running Office document is annotated and tells the owner when the
''' annotation layer should switch. A click in place (press and release without moving) means the
''' user wants to click the document: the callback gets True (the layer lets the mouse through).
''' A drag while the mouse goes through means the user wants to draw: the callback gets False (the
''' layer takes the pen again). The callback runs only when the state changes; the machine starts
''' in the drawing state.
''' </summary>
Public Class CMouseDrivedStateMachine
    Public Delegate Sub AlterCallback(ByVal toComp As Boolean)

    ' Pixels the pointer may move while pressed and still count as a click.
    Const MOVE_MIN As Integer = 4
    Private mCallback As AlterCallback
    Private WithEvents tmMouse As New System.Windows.Forms.Timer With {.Interval = 30}
    Private mToComp As Boolean
    Private mWasDown As Boolean
    Private mMoved As Boolean
    Private mDownPt As System.Drawing.Point

    Public Sub StartMachine(ByVal cb As AlterCallback)
        mCallback = cb
        mToComp = False
        mWasDown = False
        tmMouse.Start()
    End Sub

    Public Sub StopMachine()
        tmMouse.Stop()
    End Sub

    Private Sub tmMouse_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmMouse.Tick
        MouseState((System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Left) <> 0, System.Windows.Forms.Control.MousePosition)
    End Sub

    ''' <summary>
    ''' One look at the mouse: whether the left button is down and where the pointer is (screen).
    ''' </summary>
    Friend Sub MouseState(ByVal isDown As Boolean, ByVal pt As System.Drawing.Point)
        If isDown And Not mWasDown Then
            mDownPt = pt
            mMoved = False
        ElseIf isDown Then
            If Math.Abs(pt.X - mDownPt.X) > MOVE_MIN Or Math.Abs(pt.Y - mDownPt.Y) > MOVE_MIN Then mMoved = True
            If mMoved And mToComp Then Alter(False)
        ElseIf mWasDown And Not mMoved And Not mToComp Then
            Alter(True)
        End If
        mWasDown = isDown
    End Sub

    Private Sub Alter(ByVal toComp As Boolean)
        mToComp = toComp
        mCallback(toComp)
    End Sub
End Class
