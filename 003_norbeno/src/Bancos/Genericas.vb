Namespace Bancos
''' <summary>
''' Identificadores bancarios SEPA: el identificador de acreedor y la comprobación del IBAN.
''' </summary>
Public Class Genericas

    ''' <summary>
    ''' Identificador de acreedor SEPA: país, dos dígitos de control, sufijo y NIF. Los dígitos de
    ''' control son los de ISO 7064 (mod 97-10) sobre NIF &amp; país &amp; "00", con las letras como
    ''' números (A=10 ... Z=35); el sufijo no entra en el cálculo.
    ''' </summary>
    Public Shared Function CalcularIdentificadorSEPA(NIF As String, Pais As String, Sufijo As String) As String
        Dim control As Integer = 98 - Resto97(NIF & Pais & "00")
        Return Pais & control.ToString("00") & Sufijo & NIF
    End Function

    ''' <summary>
    ''' Comprobación ISO 13616 del IBAN: los cuatro primeros caracteres pasan al final y el número
    ''' que resulta, con las letras como números, da resto 1 al dividirlo por 97. El IBAN se
    ''' juzga tal como se escribe en el fichero, sin espacios.
    ''' </summary>
    Public Shared Function IBANCorrecto(IBAN As String) As Boolean
        If IBAN Is Nothing Then Return False
        Dim i As String = IBAN.ToUpperInvariant
        If Not Text.RegularExpressions.Regex.IsMatch(i, "^[A-Z]{2}[0-9]{2}[A-Z0-9]{11,30}$") Then Return False
        Return Resto97(i.Substring(4) & i.Substring(0, 4)) = 1
    End Function

    ''' <summary>Resto de dividir por 97 el número que forma Texto con A=10 ... Z=35.</summary>
    Private Shared Function Resto97(Texto As String) As Integer
        Dim resto As Integer = 0
        For Each c As Char In Texto.ToUpperInvariant
            ' Cada letra aporta dos cifras, cada dígito una.
            If c >= "0"c AndAlso c <= "9"c Then
                resto = (resto * 10 + AscW(c) - AscW("0"c)) Mod 97
            ElseIf c >= "A"c AndAlso c <= "Z"c Then
                resto = (resto * 100 + AscW(c) - AscW("A"c) + 10) Mod 97
            End If
        Next
        Return resto
    End Function

End Class
End Namespace
