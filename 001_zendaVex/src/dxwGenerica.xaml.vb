''' <summary>
''' Code-behind for dxwGenerica that adds no members beyond its XAML part.
''' </summary>
Public Class dxwGenerica
End Class
