' Collects unrelated static helpers for WPF and data work. They toggle a WPF control tree between
' editable and read-only, build BitmapImage objects from bytes or streams, and detect another
' running copy of the process. Others turn free search text into a filter expression over several
' field groups, or export lists to Excel workbooks with ClosedXML. Both GeneraExpresionBusqueda
' overloads split the text into words and let each field group add a piece joined by "or". The
' first writes values as literals, while the second writes @N placeholders and fills Parametros.
Imports System.IO
Imports System.Windows.Threading
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Security.Cryptography
Imports System.Windows.Media.Animation
Imports norbeno.Extensiones

Namespace Utilidades
Public Class Varias
    ''' <summary>
    ''' Objeto is late-bound and must expose Children. Every child that is a Control (any editor)
    ''' is toggled, and only a child whose type is exactly LayoutGroup or Grid is walked into.
    ''' </summary>
    Public Shared Sub EstableceSoloLecturaRecursivo(Objeto As Object, SoloLectura As Boolean)
        For Each Hijo In Objeto.Children
            If TypeOf Hijo Is Controls.Control Then
                ' Read-only here means disabled: IsEnabled is set late-bound to the inverse of
                ' SoloLectura.
                Hijo.isEnabled = Not SoloLectura
            ElseIf Hijo.GetType Is GetType(DevExpress.Xpf.LayoutControl.LayoutGroup) _
            Or Hijo.GetType Is GetType(System.Windows.Controls.Grid) Then
                EstableceSoloLecturaRecursivo(Hijo, SoloLectura)
            End If
        Next

    End Sub

    Public Shared Function ByteArraytoBitmapImage(ByVal byteArray As Byte()) As Media.Imaging.BitmapImage
        ' The MemoryStream is never closed; the image keeps it as its source.
        Dim _Memory = New MemoryStream(byteArray)
        Dim _BitmapImage As New Media.Imaging.BitmapImage()
        _BitmapImage.BeginInit()
        _BitmapImage.StreamSource = _Memory
        _BitmapImage.EndInit()
        Return _BitmapImage
    End Function

    Public Shared Function StreamToBitmapImage(ByVal st As Stream) As Media.Imaging.BitmapImage
        Dim _BitmapImage As New Media.Imaging.BitmapImage()
        _BitmapImage.BeginInit()
        ' The caller's stream becomes the image source and is neither rewound nor closed here.
        _BitmapImage.StreamSource = st
        _BitmapImage.EndInit()
        Return _BitmapImage
    End Function

    Public Shared Function PrevInstance() As Boolean
        Dim returnValue As Boolean
        Try
            ' UBound is the count minus one, so the test is true only when at least two processes
            ' share this process's name, this one included; two running copies give UBound 1. Any
            ' error counts as no previous instance.
            If UBound(Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)) > 0 Then returnValue = True Else returnValue = False
        Catch ex As Exception
            returnValue = False
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Example with TextoAbuscar "12 ana", numeric field Id, alphabetic field Nombre, equality
    ''' field Codigo and the default "and": the result is Id=12 or (Nombre.Contains("12") and
    ''' Nombre.Contains("ana")) or (Codigo="12" or Codigo="ana"). Within the alphabetic and
    ''' starts-with groups the words are joined by TipoBusqueda; the groups themselves are joined by
    ''' or.
    ''' </summary>
    Public Shared Function GeneraExpresionBusqueda(TextoAbuscar As String, CamposBusquedaNumericos() As String, CamposBusquedaAlfabeticos() As String, CamposBusquedaAlfabeticosPorIgualdad() As String,
                                                   Optional CamposBusquedaAlfabeticosPorComienzo() As String = Nothing, Optional TipoBusqueda As String = "and") As String
        Dim Expresion As String = ""

        ' Splitting on single spaces yields empty entries for repeated spaces, which the query
        ' drops; the query is re-run each time it is enumerated below.
        Dim Palabras = TextoAbuscar.Trim.Split(" ")
        Dim filteredListOfWords = From x In Palabras
                                  Where x.Trim <> ""
                                  Select x
        Dim Referencias As Double


        If CamposBusquedaNumericos IsNot Nothing Then
            For Each Palabra In filteredListOfWords
                ' A comma is accepted as the decimal mark; TrimEnd then drops a trailing dot, so
                ' "5," becomes 5 in the expression.
                Dim NuevaPalabra = Palabra.Replace(",", ".")
                If CamposBusquedaNumericos.Count > 0 AndAlso Double.TryParse(NuevaPalabra, Referencias) Then
                    For Each Campo In CamposBusquedaNumericos
                        Expresion &= " or " & Campo & "=" & NuevaPalabra.TrimEnd(".")
                    Next

                End If
            Next
        End If

        If CamposBusquedaAlfabeticos IsNot Nothing Then
            For Each Campo In CamposBusquedaAlfabeticos
                Dim SubExpresion As String = ""
                For Each Palabra In filteredListOfWords
                    ' Double quotes are removed so that a word cannot end the quoted literal
                    ' early.
                    Palabra = Palabra.Replace(Chr(34), "")
                    SubExpresion &= " " & TipoBusqueda & " " & Campo & ".Contains(" & Chr(34) & Palabra & Chr(34) & ")"
                Next
                ' The leading separator is one space, TipoBusqueda and one space, so 2 + Length
                ' characters are cut: five with "and".
                SubExpresion = "(" & SubExpresion.Substring(2 + TipoBusqueda.Length) & ")"
                Expresion &= " or " & SubExpresion
            Next
        End If

        If CamposBusquedaAlfabeticosPorIgualdad IsNot Nothing Then
            Dim ExpresionPorIgualdad As String = ""
            For Each Palabra In filteredListOfWords
                If CamposBusquedaAlfabeticosPorIgualdad.Count > 0 Then
                    For Each Campo In CamposBusquedaAlfabeticosPorIgualdad
                        ExpresionPorIgualdad &= " or " & Campo & "=" & Chr(34) & Palabra.Replace(Chr(34), "") & Chr(34)
                    Next
                End If
            Next
            ' Substring(4) cuts the leading " or "; the same cut at the end of the method removes
            ' the first group's separator.
            ExpresionPorIgualdad = "(" & ExpresionPorIgualdad.Substring(4) & ")"
            Expresion &= " or " & ExpresionPorIgualdad
        End If

        If CamposBusquedaAlfabeticosPorComienzo IsNot Nothing Then
            Dim ExpresionPorComienzo As String = ""
            For Each palabra In filteredListOfWords
                If CamposBusquedaAlfabeticosPorComienzo.Count > 0 Then
                    For Each Campo In CamposBusquedaAlfabeticosPorComienzo
                        ExpresionPorComienzo &= " " & TipoBusqueda & " " & Campo & ".StartsWith(" & Chr(34) & palabra.Replace(Chr(34), "") & Chr(34) & ")"
                    Next
                End If
            Next
            ' Only 1 + Length characters are cut here, so one space stays after the opening
            ' parenthesis, as in "( Campo.StartsWith(...))".
            ExpresionPorComienzo = "(" & ExpresionPorComienzo.Substring(1 + TipoBusqueda.Length) & ")"
            Expresion &= " or " & ExpresionPorComienzo
        End If


        If Expresion <> "" Then
            GeneraExpresionBusqueda = Expresion.Substring(4)
        Else
            GeneraExpresionBusqueda = ""
        End If

    End Function

    Public Shared Function GeneraExpresionBusqueda(TextoAbuscar As String, CamposBusquedaIntegers() As String, CamposBusquedaDoubles() As String, CamposBusquedaAlfabeticos() As String, CamposBusquedaAlfabeticosPorIgualdad() As String,
                                                   ByRef Parametros() As Object, Optional CamposBusquedaAlfabeticosPorComienzo() As String = Nothing, Optional TipoBusqueda As String = "and") As String
        Dim Expresion As String = ""

        Dim Palabras = TextoAbuscar.Trim.Split(" ")
        Dim filteredListOfWords = From x In Palabras
                                  Where x.Trim <> ""
                                  Select x
        Dim Referencias As Integer
        Dim NumParametro As Integer = 0

        If CamposBusquedaIntegers IsNot Nothing Then
            For Each Palabra In filteredListOfWords
                Dim NuevaPalabra = Palabra.Replace(",", ".")
                ' Words containing a decimal mark are left to the double group.
                If Not NuevaPalabra.Contains(".") AndAlso CamposBusquedaIntegers.Count > 0 AndAlso Integer.TryParse(NuevaPalabra, Referencias) Then
                    For Each Campo In CamposBusquedaIntegers
                        Expresion &= " or " & Campo & "=" & "@" & NumParametro.ToString
                        ReDim Preserve Parametros(NumParametro)
                        ' Parsed again with the invariant culture so that the stored value is an
                        ' Integer, not the string.
                        Parametros(NumParametro) = Integer.Parse(NuevaPalabra, System.Globalization.CultureInfo.InvariantCulture)
                        NumParametro += 1
                    Next

                End If
            Next
        End If

        If CamposBusquedaDoubles IsNot Nothing Then
            Dim ReferenciasDobles As Double
            For Each Palabra In filteredListOfWords
                Dim NuevaPalabra = Palabra.Replace(",", ".")
                If CamposBusquedaDoubles.Count > 0 AndAlso Double.TryParse(NuevaPalabra, ReferenciasDobles) Then
                    For Each Campo In CamposBusquedaDoubles
                        Expresion &= " or " & Campo & "=" & "@" & NumParametro.ToString
                        ReDim Preserve Parametros(NumParametro)
                        ' After the comma replacement, "3,5" is stored as the Double 3.5.
                        Parametros(NumParametro) = Double.Parse(NuevaPalabra, System.Globalization.CultureInfo.InvariantCulture)
                        NumParametro += 1
                    Next

                End If
            Next
        End If

        If CamposBusquedaAlfabeticos IsNot Nothing Then
            For Each Campo In CamposBusquedaAlfabeticos
                Dim SubExpresion As String = ""
                For Each Palabra In filteredListOfWords
                    Palabra = Palabra.Replace(Chr(34), "")
                    SubExpresion &= " " & TipoBusqueda & " " & Campo & ".Contains(" & "@" & NumParametro.ToString & ")"
                    ReDim Preserve Parametros(NumParametro)
                    ' The stored value is the word with double quotes removed; the equality and
                    ' starts-with groups store the word as typed.
                    Parametros(NumParametro) = Palabra
                    NumParametro += 1
                Next
                SubExpresion = "(" & SubExpresion.Substring(2 + TipoBusqueda.Length) & ")"
                Expresion &= " or " & SubExpresion
            Next
        End If

        If CamposBusquedaAlfabeticosPorIgualdad IsNot Nothing Then
            Dim ExpresionPorIgualdad As String = ""
            For Each Palabra In filteredListOfWords
                If CamposBusquedaAlfabeticosPorIgualdad.Count > 0 Then
                    For Each Campo In CamposBusquedaAlfabeticosPorIgualdad
                        ExpresionPorIgualdad &= " or " & Campo & "=" & "@" & NumParametro.ToString

                        ReDim Preserve Parametros(NumParametro)
                        Parametros(NumParametro) = Palabra
                        NumParametro += 1

                    Next
                End If
            Next
            ExpresionPorIgualdad = "(" & ExpresionPorIgualdad.Substring(4) & ")"
            Expresion &= " or " & ExpresionPorIgualdad
        End If

        If CamposBusquedaAlfabeticosPorComienzo IsNot Nothing Then
            Dim ExpresionPorComienzo As String = ""
            For Each palabra In filteredListOfWords
                If CamposBusquedaAlfabeticosPorComienzo.Count > 0 Then
                    For Each Campo In CamposBusquedaAlfabeticosPorComienzo
                        ExpresionPorComienzo &= " " & TipoBusqueda & " " & Campo & ".StartsWith(" & "@" & NumParametro.ToString & ")"
                        ReDim Preserve Parametros(NumParametro)
                        Parametros(NumParametro) = palabra
                        NumParametro += 1
                    Next
                End If
            Next
            ExpresionPorComienzo = "(" & ExpresionPorComienzo.Substring(1 + TipoBusqueda.Length) & ")"
            Expresion &= " or " & ExpresionPorComienzo
        End If


        If Expresion <> "" Then
            GeneraExpresionBusqueda = Expresion.Substring(4)
        Else
            GeneraExpresionBusqueda = ""
        End If

    End Function

    ''' <summary>
    ''' Converts the list with the CopyToDataTable extension and saves it as a one-sheet workbook at
    ''' Fichero.
    ''' </summary>
    Public Shared Sub IEnumerableAExcel(Of t)(Datos As List(Of t), Fichero As String)
        Dim wb As New ClosedXML.Excel.XLWorkbook
        Dim dt = Datos.CopyToDataTable
        wb.AddWorksheet(dt)
        wb.SaveAs(Fichero)
    End Sub

    ''' <summary>
    ''' Builds the same one-sheet workbook and returns the bytes of the saved file instead of
    ''' writing it to disk.
    ''' </summary>
    Public Shared Function IEnumerableAExcel(Of t)(Datos As List(Of t)) As Byte()
        Dim wb As New ClosedXML.Excel.XLWorkbook
        Dim dt = Datos.CopyToDataTable
        wb.AddWorksheet(dt)
        Dim ms As New IO.MemoryStream
        wb.SaveAs(ms)
        ms.Position = 0
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Adds one sheet per inner list, named by the entry of NombreTablas at the same index, so
    ''' NombreTablas needs at least as many entries as Datos.
    ''' </summary>
    Public Shared Function ListaIEnumerableAExcel(Of t)(Datos As List(Of List(Of t)), NombreTablas As List(Of String)) As Byte()
        Dim wb As New ClosedXML.Excel.XLWorkbook
        For Contador = 0 To Datos.Count - 1
            Dim Lista As List(Of t) = Datos(Contador)
            Dim dt = Lista.CopyToDataTable
            wb.AddWorksheet(dt, NombreTablas(Contador))
        Next

        Dim ms As New IO.MemoryStream
        wb.SaveAs(ms)
        ms.Position = 0
        Return ms.ToArray
    End Function

End Class
End Namespace
