Imports Xunit

''' <summary>
''' Undo and redo are driven through RecShpAdj records on one FakeShape whose single point starts at
''' 0. Each test checks the point after every step, so its value shows which record was last undone
''' or redone.
''' </summary>
Public Class ClsCommandTests

    ''' <summary>
    ''' Test double for a shape: the members ClsCommand reaches late-bound when it undoes a handle
    ''' change.
    ''' </summary>
    Public Class FakeShape
        ''' <summary>
        ''' The point starts at 0, so undoing every record must bring it back to 0.
        ''' </summary>
        Public pts As New ArrayList From {0}
        Public Sub InvalidateVisual()
        End Sub
        Public Sub ShowCtrlPoint(ByVal bolShow As Boolean)
        End Sub
    End Class

    ''' <summary>
    ''' Moves the shape's only point to v and records it, as Shp_CtrlChangeBegin/End do.
    ''' </summary>
    Private Sub Adjust(ByVal cmd As Paintshow.ClsCommand, ByVal shp As FakeShape, ByVal v As Integer)
        ' The before copy is taken before the point changes. Clone gives a separate list, so the
        ' write to pts(0) below does not alter it.
        Dim oPts As ArrayList = shp.pts.Clone
        shp.pts(0) = v
        cmd.RecShpAdj(shp, oPts, shp.pts.Clone)
    End Sub

    <Fact>
    Public Sub UndoTakesBackTheLastActionFirst()
        Dim cmd As New Paintshow.ClsCommand, shp As New FakeShape
        Adjust(cmd, shp, 1)
        Adjust(cmd, shp, 2)
        cmd.Undo()
        Assert.Equal(1, shp.pts(0))
        cmd.Undo()
        Assert.Equal(0, shp.pts(0))
        ' Both records are already undone, so a third Undo changes nothing and the point stays at
        ' 0.
        cmd.Undo()
        Assert.Equal(0, shp.pts(0))
    End Sub

    <Fact>
    Public Sub RedoPutsBackWhatUndoTookInOrder()
        Dim cmd As New Paintshow.ClsCommand, shp As New FakeShape
        Adjust(cmd, shp, 1)
        Adjust(cmd, shp, 2)
        cmd.GoFirst()
        Assert.Equal(0, shp.pts(0))
        cmd.Redo()
        Assert.Equal(1, shp.pts(0))
        ' The first Redo restores 2. The second finds nothing left to redo and leaves the point at
        ' 2.
        cmd.Redo()
        cmd.Redo()
        Assert.Equal(2, shp.pts(0))
    End Sub

    <Fact>
    Public Sub NewActionAfterUndoDropsTheRedoList()
        Dim cmd As New Paintshow.ClsCommand, shp As New FakeShape
        Adjust(cmd, shp, 1)
        Adjust(cmd, shp, 2)
        cmd.Undo()
        ' Recording 3 after undoing 2 drops 2 from the redo list. Redo then has nothing to do and
        ' the point stays 3, and two Undos go from 3 to 1 to 0.
        Adjust(cmd, shp, 3)
        cmd.Redo()
        Assert.Equal(3, shp.pts(0))
        cmd.Undo()
        Assert.Equal(1, shp.pts(0))
        cmd.Undo()
        Assert.Equal(0, shp.pts(0))
    End Sub

End Class
