''' <summary>
''' A print-preview tab's content: Visualizador shows the document, and Resources hold the page
''' header and footer templates that the grid exports print with.
''' </summary>
Public Class ucVisualizadorInformes

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
