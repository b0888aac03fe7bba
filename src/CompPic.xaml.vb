''' <summary>
''' Splash window that loads StartPic.bmp from the application folder, sizes itself to the bitmap,
''' shows it in oGrid as a WPF image and centers itself on screen. Any load failure is swallowed and
''' leaves the window empty.
''' </summary>
Class CompPic

    Private Sub CompPic_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        Try
            Dim imageCtrl As New System.Windows.Controls.Image
            Dim p As System.Drawing.Image
            Dim ms As System.IO.MemoryStream
            Dim bi As System.Windows.Media.ImageSourceConverter
            p = New System.Drawing.Bitmap(My.Application.Info.DirectoryPath & "\StartPic.bmp", True)
            ms = New System.IO.MemoryStream
            bi = New System.Windows.Media.ImageSourceConverter
            ' Re-encoding to PNG in memory lets ImageSourceConverter build a WPF source from the
            ' stream.
            p.Save(ms, System.Drawing.Imaging.ImageFormat.Png)

            Me.Height = p.Height
            Me.Width = p.Width
            ' The PNG copy in ms is all that is needed now: the bitmap lets go of the file.
            p.Dispose()


            imageCtrl.Source = bi.ConvertFrom(ms)
            oGrid.Children.Add(imageCtrl)

            Me.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
        Catch ex As Exception

        End Try
    End Sub
End Class
