Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Serialización XML de objetos y utilidades de ficheros y directorios.
''' </summary>
Public Class Utilidades

    ''' <summary>Escribe obj como XML en FicheroXML.</summary>
    Public Shared Sub Serializar(obj As Object, FicheroXML As String)
        Using sw As New StreamWriter(FicheroXML)
            Dim xs As New XmlSerializer(obj.GetType)
            xs.Serialize(sw, obj)
        End Using
    End Sub

    ''' <summary>Devuelve obj como texto XML.</summary>
    Public Shared Function Serializar(obj As Object) As String
        Using sw As New StringWriter
            Dim xs As New XmlSerializer(obj.GetType)
            xs.Serialize(sw, obj)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>Reconstruye un objeto del tipo Tipo a partir de su texto XML.</summary>
    Public Shared Function deserializar(xml As String, Tipo As Type) As Object
        Using sr As New StringReader(xml)
            Return New XmlSerializer(Tipo).Deserialize(sr)
        End Using
    End Function

    ''' <summary>Lee un objeto del tipo Tipo de un fichero escrito con Serializar.</summary>
    Public Shared Function DeserializaFichero(Fichero As String, Tipo As Type) As Object
        Using sr As New StreamReader(Fichero)
            Return New XmlSerializer(Tipo).Deserialize(sr)
        End Using
    End Function

    ''' <summary>Crea el directorio y los que le faltan por encima.</summary>
    Public Shared Sub CreaEstructuraDirectorio(Ruta As String)
        Directory.CreateDirectory(Ruta)
    End Sub

    ''' <summary>Ruta completa de un fichero aún inexistente del directorio temporal.</summary>
    Public Shared Function ObtieneFicheroAleatorio(Extension As String) As String
        Return ObtieneFicheroAleatorio(Path.GetTempPath, Extension)
    End Function

    ''' <summary>Ruta completa de un fichero aún inexistente de Directorio.</summary>
    Public Shared Function ObtieneFicheroAleatorio(Directorio As String, Extension As String) As String
        Dim Fichero As String
        Do
            Fichero = Path.Combine(Directorio, Guid.NewGuid.ToString("N") & "." & Extension.TrimStart("."c))
        Loop While File.Exists(Fichero)
        Return Fichero
    End Function

End Class
