''' <summary>
''' Declares the contracts and constants for windows with a header and lines, for a lines grid, and
''' for a progress window. The header and lines contracts each supply a title, a base table name, an
''' index field, an Entity Framework ObjectContext built from client connection data, and a Permisos
''' object. The progress contract drives a BackgroundWorker. Serializable classes store grid layouts
''' as bytes, each tagged with a version and a name.
''' </summary>
Public Interface ItsObjectContext

    Function GuardarCambios() As Integer

End Interface

Public Interface IApCabLin
    ReadOnly Property Titulo As String
    ReadOnly Property CampoIndice As String
    ReadOnly Property NombreTablaBase As String
    Function ObtieneContexto(ByVal dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext
    ''' <summary>
    ''' The index value and the result are untyped Object, so implementers must cast them.
    ''' Background defaults to False.
    ''' </summary>
    Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal Background As Boolean = False) As Object
    Sub EstableceOrigenDatosAuxiliares(Optional ByVal Background As Boolean = False)
    Function ObtieneTituloPestaña() As String
    Sub EstableceApCabLin(ByVal ApCabLin As ApCabLin)
    Function ObtienePermisos() As Permisos
End Interface

Public Interface IApLineas
    Function ObtieneRejilla() As tsGridControl
    ReadOnly Property Titulo As String
    ReadOnly Property NombreTablaBase As String
    Function ObtieneContexto(ByVal dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext
    Function ObtieneCampoIndice() As String
    ''' <summary>
    ''' DataContext is passed ByRef, so an implementer can replace the caller's variable as well as
    ''' read it.
    ''' </summary>
    Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal Background As Boolean = False)
    Sub EstableceApLin(ByVal ApLin As ApLineas)
    Sub Nuevo()
    Function ObtienePermisos() As Permisos
End Interface

Public Interface IVentanaProgreso
    Sub IniciarTareas(ByVal Worker As System.ComponentModel.BackgroundWorker)
    Function Cancelar() As Boolean
End Interface


Public Enum RespuestaInicioAplicacion
    BUSQUEDA_AVANZADA
    BUSQUEDA_RAPIDA
    NUEVO_REGISTRO
    OTRAS_OPCIONES
End Enum

Public Enum TiposTareaProgresoEnum
    LIMPIAR_FILAS
    NUEVA_FILA
    CAMBIO_TITULO
    EXCEPCION
    FINALIZAR
End Enum

Public Enum EstadosAplicacion
    SinDatos
    Nuevo
    ModificandoRegistro
    AplicacionSinIndice
    Consultando
    ''' <summary>
    ''' Only Cancelado has an explicit value, so the members above keep their implicit values 0 to
    ''' 4.
    ''' </summary>
    Cancelado = 100
End Enum

''' <summary>
''' Members and values match the first five of EstadosAplicacion, but there is no Cancelado.
''' </summary>
Public Enum EstadosCablin
    SinDatos
    Nuevo
    ModificandoRegistro
    AplicacionSinIndice
    Consultando
End Enum

Public Enum TiposModificacion
    Modificable
    ModificableEnNuevos
    ModificableEnExistentes
    NoModificable
End Enum

Public Enum TiposPermisosEnum
    Consultar
    Nuevos
    Eliminar
    Modificar
    Otros
End Enum

Public Enum OperacionDiseñoEnum
    ABRIR
    ABRIR_DISEÑO_GUARDADO
    GUARDAR
    GUARDAR_COMO
    RESTAURAR_ORIGINAL
End Enum

Public Enum ModoContextoSavingChangesEnum
    EventoSavingChanges
    SoloDespuesGuardar
End Enum


''' <summary>
''' Rejillas starts as an empty list, so a new instance never holds Nothing there before
''' deserialization or assignment.
''' </summary>
<Serializable>
Public Class DiseñoRejillas

    Public Property Rejillas As New List(Of DiseñoRejilla)
    Public Property Version As String

End Class

<Serializable>
Public Class DiseñoRejilla
    ''' <summary>
    ''' Public fields, not properties, so the layout bytes, version and name serialize as plain
    ''' fields.
    ''' </summary>
    Public Diseño() As Byte
    Public Version As String
    Public Nombre As String
End Class
