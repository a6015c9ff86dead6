Option Strict Off
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Docking
Imports System.Data.Objects
Imports System.Windows.Interop
Imports System.Xaml
Imports zendaVex.FuncionesExtension
Imports zendaVex.Utilidades

<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Partial Public Class ApCabLin
    ''' <summary>
    ''' Shared: every ApCabLin instance uses this one DockLayoutManager, so assigning it from one
    ''' screen affects all of them.
    ''' </summary>
    Public Shared WithEvents dm As DockLayoutManager

    Public uc As System.Windows.Controls.UserControl
    Public IApCL As IApCabLin
    Public TagsApARefrescar() As String
    Public dcfg As norbeno.Datos.DatosConfiguracionCliente
    Public dcn As norbeno.Datos.DatosConexionCliente
    Public NumeroBD As Integer
    Public dsc As norbeno.Datos.DatosSesionCliente
    Public OtrosParametros As String
    Public Titulo As String
    Public ValidarControles As Boolean
    Public PermisosConcedidos As Permisos

    Private _Refrescar As Boolean
    Private _Estado As EstadosCablin
    Friend DiseñoOriginal() As Byte
#Region " Propiedades y eventos "

    ''' <summary>
    ''' Plain wrapper around _Refrescar; setting it raises no event.
    ''' </summary>
    Public Property Refrescar As Boolean
        Get
            Return _Refrescar

        End Get
        Set(value As Boolean)
            _Refrescar = value
        End Set
    End Property
    Public Property DeshabilitarRefrescarOtrasPestañas As Boolean

    Public Property DeshabilitarRefresco As Boolean
    Public Property RefrescoSolicitado As Boolean
    Friend DatosCambiados As Boolean

    ''' <summary>
    ''' Declared WithEvents so its events can be handled with Handles clauses. Assigning another
    ''' context moves those handlers to the new instance.
    ''' </summary>
    Public WithEvents bdEntidad As ObjectContext
    Public Event AntesGuardar As AntesGuardarEventHandler
    Public Event AntesEliminar As AntesEliminarEventHandler
    Public Event DespuesEliminar As DespuesEliminarEventHandler
    Public Event DespuesGuardar As DespuesGuardarEventHandler

    Public Event DespuesObtenerControlesTS As DespuesObtenerControlesTSEventHandler
    Public Event CampoActualizado As CampoActualizadoEventHandler
    Public Event ValidarControl As ValidarControlEventHandler

    Public Event Cargado As CargadoEventHandler
    Public GridCabeceraApSinIndice As tsGridControl
    Public Event Enlazar As EnlazarEventHandler
    Public Event ImprimirPlantilla As ImprimirPlantillaEventHandler
    Public Event EjecutarAccion As EjecutarAccionEventHandler

    Public Property ControlesTS() As New List(Of tsLayoutItem)  'Controles administrados por Torvinor
    Public Property ObjetosContenedores() As New List(Of Object)
    Public Property Lineas() As New List(Of tsGridControl)  'Lista de grids (unos visibles otros porque contiene las cabeceras de los grids visibles) que por tanto se cargan con el enlace de datos codeprovider
    Public Property ObjetosSeleccionables() As New List(Of ObjetoSeleccionable)  'Lista de objetos que pueden ser seleccionados o desplazados (grid, subgrid...)
    Public Property ObjetoActual() As Object    'Control que tiene el foco actualmente
    Public Property ContenedorCL() As ContenedorCabLin  'Contenedor en el que está el control objetoActual
    Public Property DataContext() As Object 'Clase de datos que se enlaza
    Public Property NombreTablaBase As String
    Public Property ErroresValidacion As ErroresValidacion  'Estados de los fields para ver si son correctos, usado para la validacion de campos

    Public GrupoDocumentos As DocumentGroup
    Dim AperturaAutomatica As Boolean
    Friend Property DelegadoAyuda As Ayuda
    Friend Property DelegadoDiseño As Diseño
    Friend Property DelegadoErrorNoControlado As ErrorNoControlado
    Private DiseñoCargado As Boolean

    Public Event EstadoCambiado As EstadoCambiadoEventHandler
    ''' <summary>
    ''' Assign through this property rather than _Estado, otherwise the transition check and the
    ''' EstadoCambiado event are skipped.
    ''' </summary>
    Public Property Estado() As EstadosCablin
        Get
            Return _Estado
        End Get
        Set(ByVal value As EstadosCablin)
            ' Captured before assignment so handlers receive both the previous and the new state.
            Dim EstadoAnterior As EstadosCablin = _Estado
            ' The new state is stored and EstadoCambiado raised only when CambiarEstado accepts
            ' the transition. A refused change leaves the state as it was and raises nothing.
            If CambiarEstado(EstadoAnterior, value, False) Then
                _Estado = value
                RaiseEvent EstadoCambiado(EstadoAnterior, _Estado)
            End If
        End Set
    End Property

#End Region

End Class
