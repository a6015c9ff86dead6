' Shows a start dialog where the user runs a quick text search, picks advanced search, creates a
' new record or chooses other options. The constructor sets the captions, keeps the search field
' lists and hides the links the caller disallows. Each choice sets Respuesta and closes with
' DialogResult True, and a quick search also fills ExpresionBusqueda, so the caller reads both
' after the dialog closes. Cancelling closes with False and sets neither field.
Imports System.Windows

Public Class dxwInicioAplicacion
    Public Respuesta As RespuestaInicioAplicacion
    Public ExpresionBusqueda As String
    Private _CamposBusquedaAlfabeticos() As String
    Private _CamposBusquedaAlfabeticosPorIgualdad() As String
    Private _CamposBusquedaNumericos() As String

    Sub New(Titulo As String, TituloCamposBusqueda As String, CamposBusquedaAlfabeticos() As String, CamposBusquedaAlfabeticosPorIgualdad() As String, CamposBusquedaNumericos() As String, TextoABuscar As String, PermitirNuevos As Boolean, PermitirBusquedaAvanzada As Boolean, Optional TextoNuevos As String = "", Optional TextoOtrasOpciones As String = "")
        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        Me._CamposBusquedaAlfabeticos = CamposBusquedaAlfabeticos
        Me._CamposBusquedaAlfabeticosPorIgualdad = CamposBusquedaAlfabeticosPorIgualdad
        Me._CamposBusquedaNumericos = CamposBusquedaNumericos
        Me.tbCamposBusqueda.Text = TituloCamposBusqueda
        Me.teBusqueda.Text = TextoABuscar
        If PermitirBusquedaAvanzada = False Then
            Me.tbBusquedaAvanzada.Visibility = Visibility.Collapsed
        End If
        If PermitirNuevos = False Then
            Me.tbNuevo.Visibility = Visibility.Collapsed
        End If
        ' The whole options group is hidden only when both flags are false; with just one false,
        ' only that link collapses.
        If PermitirBusquedaAvanzada = False And PermitirNuevos = False Then
            Me.lgOtrasOpciones.Visibility = Visibility.Collapsed
        End If
        If TextoNuevos <> "" Then
            Me.tbNuevo.Text = TextoNuevos
        End If
        ' Non-empty text both relabels and reveals the other-options entry, which otherwise keeps
        ' its XAML state.
        If TextoOtrasOpciones <> "" Then
            Me.tbOtrasOpciones.Text = TextoOtrasOpciones
            Me.tbcOtrasOpciones.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub HlBusquedaAvanzada_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
        Me.Respuesta = RespuestaInicioAplicacion.BUSQUEDA_AVANZADA
        Me.Close()
    End Sub

    Private Sub HlNuevoRegistro_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
        Me.Respuesta = RespuestaInicioAplicacion.NUEVO_REGISTRO
        Me.Close()
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' Blank or whitespace-only text does nothing, so the dialog stays open with no response
        ' set.
        If Me.teBusqueda.Text.Trim <> "" Then
            ' The trimmed text and the three field lists stored by the constructor go to
            ' GeneraExpresionBusqueda with Nothing and "and", and the result is kept for the
            ' caller.
            Me.ExpresionBusqueda = Utilidades.Varias.GeneraExpresionBusqueda(Me.teBusqueda.Text.Trim, Me._CamposBusquedaNumericos, Me._CamposBusquedaAlfabeticos, Me._CamposBusquedaAlfabeticosPorIgualdad, Nothing, "and")
            Me.Respuesta = RespuestaInicioAplicacion.BUSQUEDA_RAPIDA
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' On cancel, Respuesta keeps whatever it held and ExpresionBusqueda stays unset.
    ''' </summary>
    Private Sub CommandBinding_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwInicioAplicacion_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.teBusqueda.Focus()
    End Sub

    Private Sub HlOtrasOpciones_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
        Me.Respuesta = RespuestaInicioAplicacion.OTRAS_OPCIONES
        Me.Close()
    End Sub
End Class
