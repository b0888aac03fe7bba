''' <summary>
''' The attached flag IsMoniterClose that WinMain.xaml sets on its list boxes. Nothing reads it; it
''' is kept as a plain attached value.
''' </summary>
Public Class AttacheProperty
    Public Shared ReadOnly IsMoniterCloseProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsMoniterClose", GetType(Boolean), GetType(AttacheProperty), New PropertyMetadata(False))

    Public Shared Function GetIsMoniterClose(ByVal o As DependencyObject) As Boolean
        Return CBool(o.GetValue(IsMoniterCloseProperty))
    End Function

    Public Shared Sub SetIsMoniterClose(ByVal o As DependencyObject, ByVal value As Boolean)
        o.SetValue(IsMoniterCloseProperty, value)
    End Sub
End Class
