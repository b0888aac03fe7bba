''' <summary>
''' The picture list of the main window (Listbox2); a plain ListBox.
''' </summary>
Public Class SelectedImageList
    Inherits ListBox
End Class
