''' <summary>
''' The older sound control: the same player as CTRLMP3New, its file given through Fname.
''' </summary>
Public Class CtrlMp3
    Inherits CTRLMP3New

    Public Sub New()
        MyBase.New("")
    End Sub
End Class
