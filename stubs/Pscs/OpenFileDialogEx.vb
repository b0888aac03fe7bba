' Stands in for Pscs.OpenFileDialogEx of the outside assembly Pscs: the project's own
' replacement, written from the program's callers. An open-file dialog.

Namespace Pscs

    Public Class OpenFileDialogEx

        Public InitialDirectory As String = ""
        Public FileName As String = ""
        Public Filter As String = ""
        Public Title As String = ""
        Public Multiselect As Boolean

        ' True when the user picked a file; FileName then holds it.
        Public Function ShowDialog() As Boolean?
            Dim dlg As New Microsoft.Win32.OpenFileDialog With {
                .InitialDirectory = InitialDirectory, .FileName = FileName, .Filter = Filter,
                .Title = Title, .Multiselect = Multiselect}
            Dim res As Boolean? = dlg.ShowDialog()
            If res = True Then FileName = dlg.FileName
            Return res
        End Function

    End Class

End Namespace
