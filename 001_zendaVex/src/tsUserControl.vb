' Serves as the abstract WPF user-control base for data screens, holding the state that derived
' screens share: the current object, its Entity Framework ObjectContext, the application state,
' the granted permissions and lists of grids, layout items and selectable objects. Each derived
' class must supply how its main and secondary data contexts are set, the title, the record
' description, the database, the base table name and the permissions. Events expose the save and
' delete lifecycle, validation, state changes and actions to handlers.
Partial Public MustInherit Class tsUserControl
    Inherits System.Windows.Controls.UserControl

    Private _ContenedorAplicacion As ContenedorAplicacion

    Friend DiseñoOriginal() As Byte

    ''' <summary>
    ''' The auto-property initializers give each instance its own empty list, so these start
    ''' non-null and are never shared between instances.
    ''' </summary>
    Public Property ObjetosContenedores() As New List(Of Object)

    Public Property Lineas() As New List(Of tsGridControl)
    Public Property ControlesTS() As New List(Of tsLayoutItem)

    Public Property ObjetosSeleccionables() As New List(Of ObjetoSeleccionable)
    Public Property ObjetoActual As Object

    ''' <summary>
    ''' ContextoOc is typed as an ObjectContext, while Contexto is typed as Object and can hold any
    ''' context.
    ''' </summary>
    Public Property ContextoOc As System.Data.Objects.ObjectContext
    Public Property Contexto As Object

    Public _Estado As EstadosAplicacion
    Public PermisosConcedidos As Permisos

    ''' <summary>
    ''' Both refresh flags start False.
    ''' </summary>
    Public Property RefrescoSolicitado As Boolean = False
    Public Property HabilitarRefresco As Boolean = False

    ''' <summary>
    ''' All three optional flags default to False, so a bare call sets the main data context in the
    ''' foreground without forcing a new one or refreshing.
    ''' </summary>
    Public MustOverride Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
    Public MustOverride Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    Public MustOverride ReadOnly Property idRegistroAplicacionActual() As String
    Public MustOverride Sub EstableceTitulo()
    Public MustOverride ReadOnly Property DescripcionRegistro() As String
    Public MustOverride Sub Cargado()
    Public MustOverride Function ObtieneBD() As Object
    Public MustOverride ReadOnly Property NombreTablaBase() As String
    Public MustOverride Function ObtienePermisos() As Permisos

    Public Property docpanel As DevExpress.Xpf.Docking.DocumentPanel
    Public Property OtrosParametros As String
    Public Property ErroresValidacion As ErroresValidacion
    Public Property DelegadoErrorNoControlado As ErrorNoControlado

    Public GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup

    Public Tipo_ucControlBusqueda As Type
    Public GridSeleccion As tsGridControl
    Public GridBusqueda As Object
    Private TieneBotonDefecto As Boolean

    Friend ValidarControles As Boolean
    Private FuerzaValidacion As Boolean = False

    Public Event AntesGuardar As AntesGuardarEventHandler
    Public Event AntesEliminar As AntesEliminarEventHandler
    Public Event DespuesEliminar As DespuesEliminarEventHandler
    Public Event DespuesGuardar As DespuesGuardarEventHandler
    Public Event ErrorGuardando As ErrorGuardandoEventHandler
    Public Event DespuesCancelarGuardar As DespuesCancelarGuardarEventHandler
    Public Event CampoActualizado As CampoActualizadoEventHandler
    Public Event OtrosParametrosEstablecido As OtrosParametrosEstablecidoEventHandler
    Public Event ContenedorAplicacionEstablecido As ContenedorAplicacionEstablecidoEventHandler
    Public Event ValidarControl As ValidarControlEventHandler
    Public Event EstadoCambiado As EstadoCambiadoEventHandler
    Public Event Enlazar As EnlazarEventHandler
    Public Event EjecutarAccion As EjecutarAccionEventHandler

    ''' <summary>
    ''' VB allows RaiseEvent only inside the declaring class, so this Friend method lets other code
    ''' in the same assembly raise BotonNuevoPulsado.
    ''' </summary>
    Friend Sub LanzaBotonNuevoPulsado()
        RaiseEvent BotonNuevoPulsado()
    End Sub

    Private _DelegadoBloqueo As DelegadoBloqueo

End Class
