' Extension methods for strings, plus one for DateTime, that validate identity documents, email
' lists and Spanish phone numbers, turn hour and date strings into TimeSpan or DateTime values and
' back, cut or pad text, and normalise characters. Several validators first pass input through
' NothingAVacio so that Nothing behaves as "". Most validators and parsers catch their own
' exceptions and return False, "" or Nothing, while the character-conversion helpers rethrow.
' FechaHoraStringADateTime delegates its date part to FechaStringADate, and the three
' Windows/Roman8 wrappers all route through ConvierteStrings and the Caracteres tables.
Imports System.Text.RegularExpressions
Imports norbeno.codificacion

Imports norbeno.ValidarDocumentoIdentidad
Namespace Extensiones
Public Module StringExtensions


    <Runtime.CompilerServices.Extension()>
    Public Function EsDNIValido(DNI As String) As Boolean
        Try
            ' Any exception raised while building or querying the validator is reported as False
            ' rather than propagated.
            Dim v As New ValidarDocumentoIdentidad(DNI)
            Return v.EsCorrecto
        Catch ex As Exception
            Return False
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function TipoDocumentoIdentidad(DNI As String) As TiposDocumentosEnum
        Try
            Dim v As New ValidarDocumentoIdentidad(DNI)
            Return v.TipoDocumento
        Catch ex As Exception
            ' When the validator throws, NIF is the fallback result, so this method alone cannot
            ' separate a failed check from a real NIF; EsDNIValido tells them apart.
            Return TiposDocumentosEnum.NIF
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function EsEmailValido(email As String) As Boolean
        Try
            ' Trimming and lower-casing first means the comparison below checks the normalised
            ' text; Nothing becomes "", which MailAddress rejects by throwing, giving False.
            email = NothingAVacio(email).Trim.ToLower
            Dim addr = New System.Net.Mail.MailAddress(email)
            ' MailAddress also accepts a display name followed by an address in angle brackets;
            ' its Address then differs from the input, so requiring equality accepts only a bare
            ' address.
            Return addr.Address = email
        Catch
            Return False
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function EsListaEmailsValida(Listaemail As String) As Boolean
        Try

            ' Only a list that is empty or Nothing as a whole is rejected here.
            If NothingAVacio(Listaemail) = "" Then
                Return False
            End If

            Dim emails As String() = Listaemail.Split(";")
            For Each email In emails
                email = NothingAVacio(email).Trim.ToLower
                If email <> "" Then
                    Dim addr = New System.Net.Mail.MailAddress(email)
                    If addr.Address <> email Then
                        ' Thrown only to reach the shared Catch, which also handles MailAddress
                        ' exceptions, so the first bad entry ends the check with False.
                        Throw New Exception("Email incorrecto")
                    End If
                End If

            Next
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' devuelve si es un numero español valido
    ''' </summary>
    ''' <param name="Telefono"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function EsNumeroTelefonoMovilEspañolValido(Telefono As String) As Boolean

        Telefono = Extensiones.StringExtensions.NothingAVacio(Telefono).Trim

        Dim ret As Boolean = True

        ' 9 digits must start with 6 or 7. With a 34 or +34 prefix, so must the digit after it.
        If Telefono.Length = 9 Then
            If Not (Telefono.StartsWith("6") Or Telefono.StartsWith("7")) Then
                ret = False
            End If
        ElseIf Telefono.Length = 11 Then
            If Not (Telefono.StartsWith("346") Or Telefono.StartsWith("347")) Then
                ret = False
            End If
        ElseIf Telefono.Length = 12 Then
            If Not (Telefono.StartsWith("+346") Or Telefono.StartsWith("+347")) Then
                ret = False
            End If
        Else
            ret = False
        End If

        If ret Then
            ' Index 0 is skipped because the prefix checks have already fixed the first character,
            ' which in the 12-character form is "+"; every later character must be a digit, so a
            ' 9-character value containing a space fails.
            For i As Integer = 1 To Telefono.Length - 1
                If "1234567890".Contains(Telefono.Substring(i, 1)) = False Then
                    ret = False
                    Exit For
                End If
            Next
        End If

        Return ret

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function EsNumeroTelefonoEspañolValido(Telefono As String) As Boolean

        Telefono = Extensiones.StringExtensions.NothingAVacio(Telefono).Trim

        Dim ret As Boolean = True

        If Telefono.Length = 9 Then
            ' 9 digits may start with 6, 7, 8 or 9. Prefixed forms have only their prefix checked.
            If Not (Telefono.StartsWith("6") Or Telefono.StartsWith("7") Or Telefono.StartsWith("8") Or Telefono.StartsWith("9")) Then
                ret = False
            End If
        ElseIf Telefono.Length = 11 Then
            If Not (Telefono.StartsWith("34")) Then
                ret = False
            End If
        ElseIf Telefono.Length = 12 Then
            If Not (Telefono.StartsWith("+34")) Then
                ret = False
            End If
        Else
            ret = False
        End If

        If ret Then
            ' Same digit scan as the mobile validator; for example "+34" followed by nine zeros
            ' passes, because only the prefix was checked.
            For i As Integer = 1 To Telefono.Length - 1
                If "1234567890".Contains(Telefono.Substring(i, 1)) = False Then
                    ret = False
                    Exit For
                End If
            Next
        End If

        Return ret

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function HoraDecimalASexagesimal(Cadena As String) As String
        ' Input is hours with a "." decimal fraction whatever the culture.
        If Cadena.Contains(".") Then
            ' Only the first two fraction digits count, right-padded: "7.5" gives "50" and "7.125"
            ' gives "12".
            Dim minutos As Integer = CInt(Cadena.Split(".")(1).PadRight(2, "0").Substring(0, 2))
            ' Hundredths of an hour become minutes: 50 * 60 / 100 = 30, so "7.5" returns "07:30";
            ' 12 gives 7.2, which rounds to 7. The result is capped at 59.
            Dim min2 As Double = Math.Min(59, Math.Round((minutos * 60) / 100, 0, MidpointRounding.AwayFromZero))
            Return Cadena.Split(".")(0).PadLeft(2, "0") & ":" & min2.ToString.PadLeft(2, "0")
        Else
            ' Whole hours: "8" returns "08:00"; PadLeft never shortens, so "123" returns "123:00".
            Return Cadena.PadLeft(2, "0") & ":00"
        End If
    End Function

    ''' <summary>
    ''' Convierte "HH:mm" o "HH:mm::ss" en TimeSpan
    ''' </summary>
    ''' <param name="Cadena"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function HoraStringATimeSpan(Cadena As String) As TimeSpan

        ' Other zero forms such as "0:00" also reach a zero TimeSpan through the parsing below.
        If Cadena = "00:00" Then
            Return New TimeSpan(0)
        End If

        Dim cadena2 As String = Cadena
        ' The sign is removed before parsing and applied at the end, because New TimeSpan(-1, 30,
        ' 0) would be minus 30 minutes; this way "-01:30" becomes minus one hour thirty.
        If Cadena.StartsWith("-") Then cadena2 = Cadena.Substring(1)

        Dim ts As TimeSpan
        ' Three parts are read as h:m:s, otherwise the first two as h:m. Input with no ":" makes
        ' index 1 throw, and non-numeric parts make CInt throw; neither is caught here. Minutes
        ' over 59 carry into hours, so "01:90" gives 2h30m.
        If cadena2.Split(":").Length = 3 Then
            ts = New TimeSpan(CInt(cadena2.Split(":")(0)), CInt(cadena2.Split(":")(1)), CInt(cadena2.Split(":")(2)))
        Else
            ts = New TimeSpan(CInt(cadena2.Split(":")(0)), CInt(cadena2.Split(":")(1)), 0)
        End If

        If Cadena.StartsWith("-") Then
            ts = -ts
        End If

        Return ts
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ATimeSpan(Cadena As String) As TimeSpan
        ' Input here is decimal hours, with "0" as a shortcut for zero.
        If Cadena = "0" Then
            Return New TimeSpan(0)
        End If

        Dim cadena2 As String = Cadena
        If Cadena.StartsWith("-") Then cadena2 = Cadena.Substring(1)


        Dim ts As TimeSpan
        If cadena2.Contains(".") Then
            ' The fraction is parsed invariantly and multiplied by 60: "1.5" gives 0.5 * 60 = 30
            ' minutes. The Double is rounded when it converts to the Integer minutes parameter, so
            ' "1.51" gives 30.6, which becomes 31.
            ts = New TimeSpan(CInt(cadena2.Split(".")(0)), Double.Parse("0." & cadena2.Split(".")(1), System.Globalization.CultureInfo.InvariantCulture) * 60, 0)
        Else
            ' With no ".", Split returns the whole string, which is read as whole hours.
            ts = New TimeSpan(CInt(cadena2.Split(".")(0)), 0, 0)
        End If

        If Cadena.StartsWith("-") Then
            ts = -ts
        End If

        Return ts

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function NothingAVacio(Cadena As String) As String
        ' The validators call this so that Nothing goes through Trim and length checks as "".
        If Cadena Is Nothing Then
            Return ""
        Else
            Return Cadena
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub ImprimirEnConsola(aString As String)
        Console.WriteLine(aString)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub ImprimirEnConsolaDeDepuracion(aString As String)
        ' Debug.WriteLine is conditional on the DEBUG symbol, so this prints nothing in builds
        ' without it.
        Debug.WriteLine(aString)
    End Sub

    ''' <summary>
    ''' Deja sólo la parte final del string
    ''' </summary>
    ''' <param name="aString"></param>
    ''' <param name="longitud"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function AcortarPorLaIzquierda(aString As String, longitud As Integer) As String
        If aString Is Nothing Then
            Return ""
        End If

        ' Length is measured after trimming: "  abcdef " with 3 gives "def". TrimEnd after the cut
        ' can return fewer than longitud characters, and a negative longitud makes Substring
        ' throw.
        aString = aString.Trim
        If aString.Length >= longitud Then
            Return aString.Substring(aString.Length - longitud, longitud).TrimEnd
        Else
            Return aString
        End If
    End Function


    ''' <summary>
    ''' Acorta el string a la longitud máxima especificada
    ''' </summary>
    ''' <param name="aString"></param>
    ''' <param name="longitud"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function Acortar(aString As String, longitud As Integer) As String
        If aString Is Nothing Then
            Return ""
        End If

        aString = aString.Trim
        ' For example "abc def" with 4 cuts to "abc " and TrimEnd leaves "abc".
        If aString.Length >= longitud Then
            Return aString.Substring(0, longitud).TrimEnd
        Else
            Return aString
        End If
    End Function

    ''' <summary>
    ''' La longitud será la indicada; si hay más letras por el final, se cortan y si son menos, se rellena con espacios
    ''' </summary>
    ''' <param name="aString"></param>
    ''' <param name="longitud"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function LongitudFija(aString As String, longitud As Integer) As String
        ' Nothing gives "" with no padding; any other input comes out exactly longitud characters,
        ' and since there is no TrimEnd, a cut result keeps its trailing spaces.
        If aString Is Nothing Then
            Return ""
        End If

        aString = aString.Trim
        If aString.Length >= longitud Then
            Return aString.Substring(0, longitud)
        Else
            Return aString.PadRight(longitud, " ")
        End If
    End Function

    ''' <summary>
    ''' Acorta el string a la longitud máxima especificada, si hay excepciones por longitud excesivas, devuelve ""
    ''' </summary>
    ''' <param name="aString"></param>
    ''' <param name="longitud"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function AcortarSinExcepciones(aString As String, longitud As Integer) As String
        Try

            ' Nothing makes Trim throw and a negative longitud makes Substring throw; both land in
            ' the Catch and give "".
            aString = aString.Trim
            If aString.Length >= longitud Then
                Return aString.Substring(0, longitud).TrimEnd
            Else
                Return aString
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function RecortarPorElFinal(aString As String, longitud As Integer) As String
        Dim ret As String = ""

        If Not aString Is Nothing Then
            ' Removes longitud characters from the end: "abcdef" with 2 gives "abcd". A string no
            ' longer than longitud, or Nothing, gives "".
            If aString.Length > longitud Then
                ret = aString.Substring(0, aString.Length - longitud)
            End If
        End If
        Return ret

    End Function


    ''' <summary>
    ''' convierte una fecha el formato de mysql
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ToMySql(d As DateTime) As String
        ' HH is the zero-padded 24-hour clock, matching the MySQL DATETIME literal layout.
        Return d.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ConvierteDeWindowsARoman8(CadenaAconvertir As String) As Object
        ' This wrapper and the two below it return Object, though the value is the String built by
        ' ConvierteStrings, so callers under Option Strict must cast it.
        Return ConvierteStrings(CadenaAconvertir, Caracteres.JuegoCaracteres.WINDOWS, Caracteres.JuegoCaracteres.ROMAN8)
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function ConvierteDeWindowsARoman8SinAcentos(CadenaAconvertir As String) As Object
        Return ConvierteStrings(CadenaAconvertir, Caracteres.JuegoCaracteres.WINDOWS, Caracteres.JuegoCaracteres.ROMAN8_SIN_ACENTOS)
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function ConvierteDeRoman8AWindows(CadenaAconvertir As String) As Object
        Return ConvierteStrings(CadenaAconvertir, Caracteres.JuegoCaracteres.ROMAN8, Caracteres.JuegoCaracteres.WINDOWS)
    End Function


    ''' <summary>
    ''' devuelve el string convertido a caracteres alfanumericos de A-Z / 0-9 / espacio / coma / punto
    ''' los acentos los cambia a mayusculas o minusculas sin tilde
    ''' el resto de caracteres los cambia por espacios.
    ''' </summary>
    ''' <param name="StringOrigen"></param>
    ''' <param name="cOrigen">Los caracteres que se reemplazan</param>
    ''' <param name="cDestino">lo que se reemplaza los caracteres de cOrigen</param>
    ''' <param name="cPermitidos">Los permitidos tal como vienen</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ConvierteAAlfanumerico(StringOrigen As String, Optional cOrigen As String = "ÁÉÍÓÚÜáéíóúü", Optional cDestino As String = "AEIOUUaeiouu", Optional cPermitidos As String = "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz0123456789,.") As String

        Try
            Dim indice As Integer
            Dim c As Object
            Dim ret As String

            ' Each input character yields exactly one output character, so the length is kept:
            ' "Él, ¿sí?" gives "El,  si ". Space is not in cPermitidos and comes out as a space
            ' through the fallback branch.
            Dim longitud As Integer = StringOrigen.Length - 1

            ret = ""
            For c = 0 To longitud
                If cOrigen.Contains(StringOrigen.Substring(c, 1)) Then
                    ' IndexOf picks the first occurrence in cOrigen, and the same position is read
                    ' from cDestino, so the two strings must stay aligned and cDestino must be at
                    ' least as long.
                    indice = cOrigen.IndexOf(StringOrigen(c))
                    ret = ret & cDestino.Substring(indice, 1)
                Else
                    If cPermitidos.Contains(StringOrigen.Substring(c, 1)) Then
                        ret = ret & StringOrigen.Substring(c, 1)
                    Else
                        ret = ret & " "
                    End If
                End If
            Next
            Return ret

        Catch ex As Exception
            ' Callers get a plain Exception carrying only the message, not the original exception
            ' type.
            Throw New Exception(ex.Message)
        End Try

    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function ConvierteStrings(StringOrigen As String, jcOrigen As Caracteres.JuegoCaracteres, jcDestino As Caracteres.JuegoCaracteres) As String
        Try
            Dim indice As Integer
            Dim ubicacion As Integer

            ' The tables are looked up by the enum value, and characters at the same index pair
            ' up, so juegoDestino must be at least as long as juegoOrigen.
            Dim juegoOrigen As Char() = Caracteres.juegos(jcOrigen)
            Dim juegoDestino As Char() = Caracteres.juegos(jcDestino)
            Dim longitudJuego = juegoOrigen.Length

            'Separamos el string en un Array de caracteres
            Dim cadena As Char() = CType(StringOrigen, Char())

            For indice = 0 To longitudJuego - 1
                ubicacion = 0
                Do
                    'Buscamos las coincidencias del caracter en el string
                    ubicacion = InStr(ubicacion + 1, StringOrigen, juegoOrigen(indice))

                    'Si hay alguna, hacemos el cambio a la misma posición del Array
                    If ubicacion > 0 Then
                        ' InStr is 1-based, hence the -1. Searching from ubicacion + 1 moves past
                        ' each match, and the loop ends when InStr returns 0.
                        cadena(ubicacion - 1) = juegoDestino(indice)
                    End If
                Loop Until ubicacion = 0
            Next
            Return New String(cadena)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Convers un string a datetime
    ''' </summary>
    ''' <param name="Fecha"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function FechaHoraStringADateTime(Fecha As String, Optional NuloSiInvalido As Boolean = True) As Nullable(Of DateTime)
        Try

            ' "0" is an explicit marker for no date; Nothing fails at Length below and goes to the
            ' Catch.
            If Fecha = "0" Then Return Nothing

            If Fecha.Length > 16 Then
                ' This branch reads an 11-character date parsed by FechaStringADate, such as
                ' dd-mmm-yyyy, then "/" and then H:m or H:m:s. If the date does not parse, .Value
                ' throws and the Catch decides the result.
                If Fecha.Substring(11, 1) = "/" Then
                    Dim f As Date = FechaStringADate(Fecha.Substring(0, 11)).Value
                    Dim HH As String = Fecha.Substring(12)
                    Dim hhmmss As String() = HH.Split(":")
                    Dim HoraH As Integer = CInt(hhmmss(0))
                    Dim HoraM As Integer = CInt(hhmmss(1))
                    Dim HoraS As Integer = 0
                    If hhmmss.Length > 2 Then HoraS = CInt(hhmmss(2))
                    Return New DateTime(f.Year, f.Month, f.Day, HoraH, HoraM, HoraS)
                End If
            End If

            If Fecha.Contains(".") Then
                ' Compact form yyyyMMdd.HHhh, where the last two digits are hundredths of an hour:
                ' ".0850" gives 850, so 8 hours and 50 → 30 minutes. Padding is on the right, so
                ' ".08" means 08:00, while ".8" pads to 8000, gives 80 hours and fails.
                Dim _minutosFinal As Integer = CInt(Fecha.Split(".")(1).PadRight(4, "0"))

                Dim minutos2 As Double = (_minutosFinal Mod 100) / 100 * 60
                Dim horas As Double = Math.Truncate(_minutosFinal / 100)
                ' The Double hours and minutes are rounded when they convert to Integer, so
                ' hundredths 33 give 19.8, which becomes 20 minutes.
                Return New Date(CInt(Fecha.Substring(0, 4)), CInt(Fecha.Substring(4, 2)), CInt(Fecha.Substring(6, 2)), horas, minutos2, 0)
            Else
                ' With no ".", the result is midnight of the yyyyMMdd in the first eight
                ' characters, and anything after them is ignored.
                Return New Date(CInt(Fecha.Substring(0, 4)), CInt(Fecha.Substring(4, 2)), CInt(Fecha.Substring(6, 2)), 0, 0, 0)
            End If

        Catch ex As Exception
            If NuloSiInvalido Then
                Return Nothing
            Else
                Throw ex
            End If
        End Try
    End Function
    ''' <summary>
    ''' Convers un string a datetime
    ''' </summary>
    ''' <param name="Fecha"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function FechaStringADate(Fecha As String, Optional NuloSiInvalido As Boolean = True) As Nullable(Of DateTime)
        Try
            If Fecha = "0" Then Return Nothing


            'detectamos el separador
            Dim separador As String = ""
            ' The long Spanish form "d de mes de yyyy" becomes "d-mes-yyyy". Only " de " with
            ' spaces is replaced, although any "de" enters the branch.
            If Fecha.Contains("de") Then
                Fecha = Fecha.Replace(" de ", "-")
            End If
            If Fecha.Contains("-") Then separador = "-"
            ' "/" overrides "-", and "." is the separator only when neither is present.
            If Fecha.Contains("/") Then separador = "/"
            If Fecha.Contains(".") And separador = "" Then separador = "."

            Dim MesString As Integer = 0
            ' Month names match as substrings anywhere in the text, and the checks run in order so
            ' a later match overrides an earlier one; a three-letter prefix is enough, so "sept"
            ' gives 9.
            If Fecha.ToLower.Contains("ene") Or Fecha.ToLower.Contains("enero") Then MesString = 1
            If Fecha.ToLower.Contains("feb") Or Fecha.ToLower.Contains("febrero") Then MesString = 2
            If Fecha.ToLower.Contains("mar") Or Fecha.ToLower.Contains("marzo") Then MesString = 3
            If Fecha.ToLower.Contains("abr") Or Fecha.ToLower.Contains("abril") Then MesString = 4
            If Fecha.ToLower.Contains("may") Or Fecha.ToLower.Contains("mayo") Then MesString = 5
            If Fecha.ToLower.Contains("jun") Or Fecha.ToLower.Contains("junio") Then MesString = 6
            If Fecha.ToLower.Contains("jul") Or Fecha.ToLower.Contains("julio") Then MesString = 7
            If Fecha.ToLower.Contains("ago") Or Fecha.ToLower.Contains("agosto") Then MesString = 8
            If Fecha.ToLower.Contains("sep") Or Fecha.ToLower.Contains("septiembre") Then MesString = 9
            If Fecha.ToLower.Contains("oct") Or Fecha.ToLower.Contains("octubre") Then MesString = 10
            If Fecha.ToLower.Contains("nov") Or Fecha.ToLower.Contains("noviembre") Then MesString = 11
            If Fecha.ToLower.Contains("dic") Or Fecha.ToLower.Contains("diciembre") Then MesString = 12

            If separador = "" Then
                ' With no separator the input is yyyyMMdd, and a 6-character yyMMdd gets "19" in
                ' front.
                If Fecha.Length = 6 Then
                    Fecha = "19" & Fecha
                End If
                Return New Date(Integer.Parse(Fecha.Substring(0, 4)), Integer.Parse(Fecha.Substring(4, 2)), Integer.Parse(Fecha.Substring(6, 2)))
            Else
                Dim fc As String() = Fecha.Split(separador)
                ' Fields are day, month and year in that order. A trailing "." on the year is
                ' dropped, and years under 100 get 2000 added, so "24" gives 2024; the compact
                ' 6-character form uses the 1900s instead.
                Dim _anno As Integer = Integer.Parse(fc(2).Replace(".", ""))
                If _anno < 100 Then
                    _anno = _anno + 2000
                End If
                If MesString > 0 Then
                    ' When a month name was found, the second field is not parsed, so "5-marzo-24"
                    ' works.
                    Return New Date(_anno, MesString, Integer.Parse(fc(0)))
                Else
                    Return New Date(_anno, Integer.Parse(fc(1)), Integer.Parse(fc(0)))
                End If

            End If
        Catch ex As Exception
            If NuloSiInvalido Then
                Return Nothing
            Else
                Throw ex
            End If
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function FechaHoraAstring(FechaHora As Date) As String
        Dim s As String
        ' Year is not padded and every other part is two digits, giving the 14-character
        ' yyyyMMddHHmmss for years of four digits.
        s = FechaHora.Year.ToString() '4 digitos años
        s = s & FechaHora.Month.ToString().PadLeft(2, "0")
        s = s & FechaHora.Day.ToString().PadLeft(2, "0")
        s = s & FechaHora.Hour.ToString().PadLeft(2, "0")
        s = s & FechaHora.Minute.ToString().PadLeft(2, "0")
        s = s & FechaHora.Second.ToString().PadLeft(2, "0")
        Return s

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function LevenshteinDistance(s As String, t As String) As Integer
        ' Nothing for s or t throws here.
        Dim n As Integer = s.Length
        Dim m As Integer = t.Length
        ' d(i, j) holds the edit distance between the first i characters of s and the first j of
        ' t.
        Dim d(n + 1, m + 1) As Integer

        ' Step 1
        If n = 0 Then
            Return m
        End If

        If m = 0 Then
            Return n
        End If

        Dim i As Integer
        ' Step 2
        For i = 0 To n
            ' Row and column 0 hold the distance from an empty prefix, which is the other prefix's
            ' length.
            d(i, 0) = i
        Next

        Dim j As Integer
        For j = 0 To m
            d(0, j) = j
        Next

        Dim cost As Integer

        ' Step 3
        For i = 1 To n
            ' Step 4
            For j = 1 To m
                ' Step 5
                If (t(j - 1) = s(i - 1)) Then
                    cost = 0
                Else
                    cost = 1
                End If

                ' Step 6
                d(i, j) = Math.Min(Math.Min(d(i - 1, j) + 1, d(i, j - 1) + 1), d(i - 1, j - 1) + cost)
            Next
        Next

        ' Step 7
        Return d(n, m)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function EliminarComillasTipograficas(s As String) As String
        If Not String.IsNullOrEmpty(s) Then
            ' Left and right single quotes become an apostrophe, and U+201C and U+201D become a
            ' straight double quote; null or empty input is returned unchanged.
            Return s.Replace("‘"c, "'"c).Replace("’"c, "'"c).Replace(ChrW(&H201C), """"c).Replace(ChrW(&H201D), """"c)
        End If
        Return s
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function PrimeraLetraMayusculas(s As String) As String
        ' "hOLA mUNDO" gives "Hola mundo". An empty string makes First throw, and both case
        ' changes follow the current culture.
        Return s.First().ToString().ToUpper() & String.Join("", s.Skip(1)).ToLower()
    End Function

    ''' <summary>
    ''' Devuelve la lista sin preposiciones
    ''' </summary>
    ''' <param name="palabras"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function EliminaPalabrasComunes(palabras As List(Of String)) As List(Of String)
        ' The list includes "", so blank entries are also removed.
        Dim stopWords = New String() {"a", "ante", "bajo", "cabe", "con", "contra", "de", "desde", "durante", "en", "entre", "hacia", "hasta", "mediante", "para", "por", "segun", "sin", "so", "sobre", "tras", "versus", "", "via", "el", "la", "lo", "los", "las", "un", "una", "uno", "unos", "al", "del", "que", "ya"}
        ' Except compares case-sensitively and yields distinct values in order of first
        ' appearance, so {"casa","de","casa","De"} gives {"casa","De"}.
        Return palabras.Except(stopWords).ToList()
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function SoloLetrasYNumeros(cadena As String) As String
        ' Accented letters are deleted rather than converted, so "Camión 3!" gives "Camin 3";
        ' calling ReemplazarAcentos first keeps them as plain vowels.
        Dim REGEX_ALPHA_NUMERIC As String = "[^a-zA-Z0-9ñÑ ]"
        Return Regex.Replace(cadena, REGEX_ALPHA_NUMERIC, String.Empty)
    End Function

    <Runtime.CompilerServices.Extension()>
    Function ReemplazarAcentos(value As String) As String

        ' The two strings align position by position, with 63 characters each. Spaces pair with
        ' spaces, so they only separate groups. The loop bound comes from replaceChars, so edits
        ' must keep replacements aligned and at least as long. ñ is not listed, so "Ñandú" gives
        ' "Ñandu".
        Dim replaceChars As Char() = "àèìòùÀÈÌÒÙ äëïöüÄËÏÖÜ âêîôûÂÊÎÔÛ áéíóúÁÉÍÓÚðÐýÝ ãõÃÕšŠžŽçÇåÅøØ".ToCharArray()
        Dim replacements As Char() = "aeiouAEIOU aeiouAEIOU aeiouAEIOU aeiouAEIOUdDyY aoAOsSzZcCaAoO".ToCharArray()

        For i As Integer = 0 To replaceChars.GetUpperBound(0)
            value = value.Replace(replaceChars(i), replacements(i))
        Next
        Return value
    End Function
End Module
End Namespace
