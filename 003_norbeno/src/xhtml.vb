' Builds an XHTML file from a template. The leading text of the template is copied out first. Each
' block found between a "<!--TSL4:#" line and a "<!--TSL4:FIN-#" line is stored by name. The
' caller's blocks are then written in array order with their placeholders filled in, and the rest
' of the template follows them. The byte and path overloads only open a TextReader and delegate to
' the third overload.
Imports System.IO

Public Class xhtml

    Public Shared Sub CrearXHTML(ByVal FicheroPlantilla() As Byte, ByVal FicheroDestino As String, _
                                 ByVal Bloques() As BloquesXHTML)
        Dim tr As TextReader = New StreamReader(New MemoryStream(FicheroPlantilla))
        xhtml.CrearXHTML(tr, FicheroDestino, Bloques)
        tr.Close()
    End Sub

    Public Shared Sub CrearXHTML(ByVal FicheroPlantilla As String, ByVal FicheroDestino As String, _
                                 ByVal Bloques() As BloquesXHTML)
        Using tr As TextReader = IO.File.OpenText(FicheroPlantilla)
            xhtml.CrearXHTML(tr, FicheroDestino, Bloques)
        End Using
    End Sub

    Public Shared Sub CrearXHTML(ByVal tr As TextReader, ByVal FicheroDestino As String, _
                                 ByVal Bloques() As BloquesXHTML)
        Dim tw As TextWriter = Nothing
        Dim Textos As Hashtable
        Dim b As BloquesXHTML

        Try
            tw = IO.File.CreateText(FicheroDestino)
            Textos = New Hashtable


            'Busca los bloques de la plantilla y los guarda en la tabla de textos
            Dim l As String = tr.ReadLine & vbCrLf
            Dim ini As String = ""
            Do Until l.Contains("<!--TSL4:#")
                ini &= l
                l = tr.ReadLine
                If l Is Nothing Then Throw New Exception("La plantilla no tiene ningún bloque <!--TSL4:#")
                l &= vbCrLf
            Loop
            tw.Write(ini)
            Dim x As String
            Do
                ' The block name is the trimmed marker line without its first 10 and last 4
                ' characters, so "<!--TSL4:#CAB#-->" (17 characters) gives "CAB".
                x = l.Trim.Substring(10, l.Trim.Length - 14)

                Dim p As String = ""
                Do
                    p &= l
                    l = tr.ReadLine
                    If l Is Nothing Then Throw New Exception("El bloque " & x & " no tiene la línea <!--TSL4:FIN-#")
                    l &= vbCrLf
                Loop Until l.Contains("<!--TSL4:FIN-#")
                p &= l

                ' Each block keeps both of its marker lines, and Hashtable.Add throws if a block
                ' name appears twice.
                Textos.Add(x, p)
                l = tr.ReadLine & vbCrLf
            Loop While l.Contains("<!--TSL4:#")
            ' The first line after the blocks that is not a start marker begins the tail. At end
            ' of input this line is just vbCrLf.
            Dim RestoString As String = l
            RestoString &= tr.ReadToEnd

            'Escribe los bloques con sus parámetros
            For Each b In Bloques
                Dim val As String = Textos(b.NombreBloque)
                Dim i As Integer
                For i = 0 To b.Parametros.Length - 1
                    Dim p As ParametroXHTML = b.Parametros(i)

                    ' A parameter without a code takes its position, so the third parameter
                    ' replaces "$003".
                    If p.Codigo = "" Then
                        p.Codigo = "$" & (i + 1).ToString.PadLeft(3, "0"c)
                    End If

                    val = val.Replace(p.Codigo, p.Valor)
                Next

                ' Any placeholder from $001 to $300 still left becomes four spaces.
                For i = 1 To 300
                    val = val.Replace("$" & i.ToString.PadLeft(3, "0"c), "    ")
                Next

                tw.Write(val)
            Next

            tw.Write(RestoString)

            tw.Close()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If tw IsNot Nothing Then tw.Close()
        End Try

    End Sub


End Class

''' <summary>
''' A block can be listed more than once, and it is written once for each entry.
''' </summary>
Public Class BloquesXHTML
    Public NombreBloque As String
    Public Parametros() As ParametroXHTML
End Class
Public Class ParametroXHTML
    Public Codigo As String
    Public Valor As String
End Class
