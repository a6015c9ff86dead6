Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Controles

    ''' <summary>
    ''' The caption of a print-preview tab: its name, and while the preview model given is still
    ''' building the document's pages, a running progress bar beside it.
    ''' </summary>
    Public Class TabHeaderPrintInfoControl
        Inherits UserControl

        Private ReadOnly Nombre As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center}
        Private ReadOnly Progreso As New ProgressBar With {.IsIndeterminate = True, .Width = 40, .Height = 8,
                                                           .Margin = New Thickness(6, 0, 0, 0), .Visibility = Visibility.Collapsed}
        Private _LinkPreviewModel As DevExpress.Xpf.Printing.LinkPreviewModel

        Public Sub New()
            Dim panel As New StackPanel With {.Orientation = Orientation.Horizontal}
            panel.Children.Add(Nombre)
            panel.Children.Add(Progreso)
            Content = panel
        End Sub

        Public Property TabName As String
            Get
                Return Nombre.Text
            End Get
            Set(value As String)
                Nombre.Text = value
            End Set
        End Property

        Public Property LinkPreviewModel As DevExpress.Xpf.Printing.LinkPreviewModel
            Get
                Return _LinkPreviewModel
            End Get
            Set(value As DevExpress.Xpf.Printing.LinkPreviewModel)
                _LinkPreviewModel = value
                ' The model reports IsCreating while CreateDocument(True) builds the pages.
                Progreso.SetBinding(VisibilityProperty, New Binding("IsCreating") With {.Source = value, .Converter = New BooleanToVisibilityConverter(), .FallbackValue = Visibility.Collapsed})
            End Set
        End Property

    End Class

End Namespace
