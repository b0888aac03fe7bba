' Plain stand-in for hsxls.exe, the handwriting program that Tools > Handwriting (DoMenuItem
' "write") starts from the program's folder. The handwriting program is another program and is
' not rebuilt: this one recognises nothing and only shows a window that says what it stands in for.
Imports System.Windows.Forms

Module hsxls

    Sub Main()
        Dim frm As New Form With {.Text = "Handwriting (stand-in)", .Width = 380, .Height = 120}
        frm.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter,
            .Text = "This stands in for the handwriting program hsxls.exe. It recognises nothing."})
        Application.Run(frm)
    End Sub

End Module
