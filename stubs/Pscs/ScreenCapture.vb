' Stands in for Pscs.ScreenCapture of the outside assembly Pscs: the project's own replacement,
' written from the program's callers. Captures the primary screen.
Imports System.Drawing

Namespace Pscs

    Public Class ScreenCapture

        ' A bitmap of the whole primary screen as it is now.
        Public Function CaptureScreen() As Image
            Dim r As Rectangle = System.Windows.Forms.Screen.PrimaryScreen.Bounds
            Dim bmp As New Bitmap(r.Width, r.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.CopyFromScreen(r.Left, r.Top, 0, 0, r.Size)
            End Using
            Return bmp
        End Function

    End Class

End Namespace
