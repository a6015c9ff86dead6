' Asks for a date range, prefilling both date editors and remembering which ends are mandatory.
' Accepting checks the mandatory dates, copies the editor values into FechaInicial and FechaFinal,
' and closes with DialogResult True. A missing mandatory date shows an error box and keeps the
' dialog open. Cancelling closes with False and leaves both properties unset.
Imports System.Windows

Public Class dxwIntervaloFechas
    Public NombreFichero As String
    Public FechaInicial As Date?
    Public FechaFinal As Date?
    Private _fiObligatoria As Boolean
    Private _ffObligatoria As Boolean

    Sub New(Optional FechaInicio As Date? = Nothing, Optional FechaFin As Date? = Nothing, Optional Titulo As String = "Introduzca intervalo de Fechas", Optional FechaInicioObligatoria As Boolean = False, Optional FechaFinObligatoria As Boolean = False)

        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        Me.deFechaInicial.EditValue = FechaInicio
        Me.deFechaFinal.EditValue = FechaFin
        Me._fiObligatoria = FechaInicioObligatoria
        Me._ffObligatoria = FechaFinObligatoria
    End Sub
    ''' <summary>
    ''' With this constructor both dates are optional, and the title and editors keep their XAML
    ''' values.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' These exceptions only carry the validation message to the Catch below, so neither
            ' date is copied when a check fails.
            If Me.deFechaInicial.EditValue Is Nothing AndAlso Me._fiObligatoria Then
                Throw New Exception("La fecha inicial es obligatoria")
            End If
            If Me.deFechaFinal.EditValue Is Nothing AndAlso Me._ffObligatoria Then
                Throw New Exception("La fecha final es obligatoria")
            End If
            Me.FechaInicial = Me.deFechaInicial.EditValue
            Me.FechaFinal = Me.deFechaFinal.EditValue
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
