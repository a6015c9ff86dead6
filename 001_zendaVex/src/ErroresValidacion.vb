Imports System.Collections.ObjectModel

''' <summary>
''' The validation errors of one screen, at most one per Id, mirrored in the grid of the
''' container's "Mensajes" panel. The panel is held as Object and only touched when it is
''' there, so the list also works without one.
''' </summary>
Public Class ErroresValidacion

    Private ReadOnly _Errores As New List(Of ErrorValidacion)
    Private ReadOnly PanelMensajes As Object

    ''' <param name="lpMensajes">The container's "Mensajes" LayoutPanel, whose content is the
    ''' grid that lists the errors, or Nothing.</param>
    Public Sub New(lpMensajes As Object)
        PanelMensajes = lpMensajes
    End Sub

    Public ReadOnly Property Errores As ReadOnlyCollection(Of ErrorValidacion)
        Get
            Return _Errores.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Errores.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds the error, replacing the one with the same Id. With the editor's or row's
    ''' ValidationEventArgs, that editor or row is marked invalid with the error's text and type.
    ''' </summary>
    Public Sub AgregaError(Err As ErrorValidacion, Optional e As Object = Nothing)
        _Errores.RemoveAll(Function(x) MismoId(x.Id, Err.Id))
        _Errores.Add(Err)
        If e IsNot Nothing Then MarcaNoValido(e, Err)
        RellenaErrores()
    End Sub

    ''' <summary>
    ''' Removes the error with this Id; a field's NumeroObjeto may be given as a number.
    ''' </summary>
    Public Sub EliminaError(Id As String)
        If _Errores.RemoveAll(Function(x) MismoId(x.Id, Id)) > 0 Then RellenaErrores()
    End Sub

    ''' <summary>
    ''' Removes the errors whose Id starts with Prefijo, e.g. "TSGC-3:" for every row of grid 3.
    ''' </summary>
    Public Sub LimpiarErrores(Prefijo As String)
        If _Errores.RemoveAll(Function(x) x.Id IsNot Nothing AndAlso x.Id.StartsWith(Prefijo, StringComparison.OrdinalIgnoreCase)) > 0 Then RellenaErrores()
    End Sub

    ''' <summary>
    ''' Removes every error; the panel is refilled when ActualizarPanel is True.
    ''' </summary>
    Public Sub LimpiarErrores(ActualizarPanel As Boolean)
        _Errores.Clear()
        If ActualizarPanel Then RellenaErrores()
    End Sub

    ''' <summary>
    ''' Shows the current errors in the panel's grid.
    ''' </summary>
    Public Sub RellenaErrores()
        If PanelMensajes IsNot Nothing Then MuestraEnPanel()
    End Sub

    Private Sub MuestraEnPanel()
        Dim rejilla = TryCast(DirectCast(PanelMensajes, System.Windows.Controls.ContentControl).Content, DevExpress.Xpf.Grid.DataControlBase)
        ' A new list each time, so the grid rebinds and shows the change.
        If rejilla IsNot Nothing Then rejilla.ItemsSource = _Errores.ToList()
    End Sub

    Private Shared Sub MarcaNoValido(e As Object, Err As ErrorValidacion)
        DirectCast(e, DevExpress.Xpf.Editors.ValidationEventArgs).SetError(Err.ErrorContent, Err.Tipo)
    End Sub

    Private Shared Function MismoId(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
