' Plain stand-in for tbRecorder.exe, the screen recorder that Tools > Recorder (DoMenuItem
' "recond") starts from the program's folder. The recorder is another program and is not
' rebuilt: this one records nothing and only shows a window that says what it stands in for.
Imports System.Windows.Forms

Module tbRecorder

    Sub Main()
        Dim frm As New Form With {.Text = "Screen recorder (stand-in)", .Width = 380, .Height = 120}
        frm.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter,
            .Text = "This stands in for the screen recorder tbRecorder.exe. It records nothing."})
        Application.Run(frm)
    End Sub

End Module
