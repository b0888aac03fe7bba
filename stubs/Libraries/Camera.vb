' Stands in for the camera device: the camera picture of the program's camera view. Instead of a
' live image it shows a generated one (a bar that sweeps across once every 10 s and the time), so
' the view runs without a camera.
Imports System.Drawing

Namespace VideoCapture

    Public Class CameraControl
        Inherits System.Windows.Forms.UserControl

        Private WithEvents tmFrame As New System.Windows.Forms.Timer With {.Interval = 100}

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.Black
        End Sub

        ' Starts the pictures.
        Public Sub OpenInterfaces()
            tmFrame.Start()
        End Sub

        ' Stops the pictures; the view turns black.
        Public Sub CloseInterfaces()
            tmFrame.Stop()
            Invalidate()
        End Sub

        ' The current picture, the size of the control.
        Public Function GetFrame() As Bitmap
            Dim bmp As New Bitmap(If(Width > 1, Width, 320), If(Height > 1, Height, 240))
            Dim t As DateTime = DateTime.Now
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.DimGray)
                g.FillRectangle(Brushes.SteelBlue, CInt(bmp.Width * ((t.Second Mod 10) * 1000 + t.Millisecond) / 10000), 0, 8, bmp.Height)
                g.DrawString(t.ToString("HH:mm:ss.f"), Font, Brushes.White, 8, 8)
            End Using
            Return bmp
        End Function

        Private Sub tmFrame_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmFrame.Tick
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If Not tmFrame.Enabled Then Return
            Using bmp As Bitmap = GetFrame()
                e.Graphics.DrawImage(bmp, 0, 0)
            End Using
        End Sub
    End Class

End Namespace
