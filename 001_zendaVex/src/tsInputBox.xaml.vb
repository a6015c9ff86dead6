' A modal prompt showing a caption and a text editor prefilled with a default value; after an
' accepted dialog the caller reads the entered text from Valor.
Imports System.Windows

Public Class tsInputBox
    Private Sub dxwAgregar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Property Valor As String
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs) Handles btAceptar.Click
        Me.DialogResult = True
        Me.Valor = Me.teValor.EditValue
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs) Handles btCancelar.Click
        ' Cancelling leaves Valor unassigned.
        Me.DialogResult = False
        Me.Close()
    End Sub
    Public Sub New(Rotulo As String, ValorDefecto As String, Optional LongitudMaxima As Integer = 0)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.liRotulo.Label = Rotulo
        Me.teValor.EditValue = ValorDefecto
        ' Zero or a negative length keeps the editor's own limit.
        If LongitudMaxima > 0 Then
            Me.teValor.MaxLength = LongitudMaxima
        End If
    End Sub
End Class
