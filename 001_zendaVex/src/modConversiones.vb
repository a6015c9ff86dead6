Imports System.Reflection
Imports System.Runtime.CompilerServices

Public Module modConversiones

    ''' <summary>
    ''' "" for Nothing, else the object's text; for tags and cells read late-bound.
    ''' </summary>
    Public Function ObjetoNothingAVacio(Objeto As Object) As String
        If Objeto Is Nothing Then Return ""
        Return Objeto.ToString()
    End Function

    ''' <summary>
    ''' A table with a column per public readable property of T and a row per item (Nothing as
    ''' DBNull). It is named after T, cut to what a worksheet name allows, so ClosedXML can add it
    ''' as a sheet.
    ''' </summary>
    <Extension()>
    Public Function CopyToDataTable(Of T)(Lista As List(Of T)) As DataTable
        Dim Propiedades = GetType(T).GetProperties(BindingFlags.Public Or BindingFlags.Instance) _
                          .Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0).ToList()
        Dim dt As New DataTable(NombreHoja(GetType(T).Name))
        For Each p In Propiedades
            dt.Columns.Add(p.Name, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType))
        Next
        For Each item In Lista
            dt.Rows.Add(Propiedades.Select(Function(p) If(p.GetValue(item), DBNull.Value)).ToArray())
        Next
        Return dt
    End Function

    Private Function NombreHoja(Nombre As String) As String
        For Each c In ":\/?*[]'"
            Nombre = Nombre.Replace(c, "_"c)
        Next
        Return If(Nombre.Length > 31, Nombre.Substring(0, 31), Nombre)
    End Function

End Module
