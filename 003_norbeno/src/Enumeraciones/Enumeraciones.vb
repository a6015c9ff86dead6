Imports norbeno.Enumeraciones.LocalizacionesEnum
Imports System.Runtime.Serialization

Namespace Enumeraciones
''' <summary>
''' Ubicaciones en las que se recogen los datos, local o remoto (web service)
''' </summary>
''' <remarks></remarks>
Public Enum LocalizacionesEnum As Integer
    Local = 0
    Remoto = 1
End Enum

''' <summary>
''' Tipo de operación que se solicita en la web page asp.net o php, para obtener los datos, informes, listados.
''' </summary>
Public Enum TiposOperacionesEnum
    ObtieneFichero
    ObtieneString
End Enum

''' <summary>
''' Tipos de Bases de Datos soportadas.
''' </summary>
<DataContract(IsReference:=True)>
<Serializable>
Public Enum TipoBD As Integer
    ''' <summary>
    ''' Values are implicit, from MYSQL = 0 to ORACLE = 3, so reordering changes the integer each
    ''' database kind converts to.
    ''' </summary>
    MYSQL
    LOCALDB
    SQLSERVER
    ORACLE
End Enum

''' <summary>
''' Tipos de entradas del log.
''' </summary>
Public Enum TipoLog As Integer
    InicioServicio = 0
    Fallo = 1
    Advertencia = 2
    ErroresEnFtp = 3
    Otros = 4
    Informacion = 5
    Depuracion = 6
    ''' <summary>
    ''' FinServicio sits at 99, apart from the 0 to 6 run. New kinds with values from 7 to 98 keep
    ''' every existing value unchanged.
    ''' </summary>
    FinServicio = 99
End Enum

End Namespace

''' <summary>
''' Formatos posibles de Fechas en entradas de ficheros de la Norma 43
''' </summary>
''' <remarks></remarks>
Public Enum FormatoFechasEnum As Integer
    FECHA_HORA
    FECHA_SEPARADO_POR_BARRAS
    FECHA_ESPACIADO_GRANDE
    FECHA_ESPACIADO_PEQUEÑO
End Enum
