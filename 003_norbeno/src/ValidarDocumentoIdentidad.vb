Imports System.Text.RegularExpressions

''' <summary>
''' Valida un documento de identidad español (DNI/NIF, NIE o CIF) por su letra o dígito de control.
''' </summary>
Public Class ValidarDocumentoIdentidad

    Public Enum TiposDocumentosEnum
        NIF
        NIE
        CIF
    End Enum

    ''' <summary>
    ''' Indexed by the number modulo 23, so each remainder from 0 to 22 has its letter: 12345678 mod
    ''' 23 = 14, which picks Z.
    ''' </summary>
    Private Const LetrasNIF As String = "TRWAGMYFPDXBNJZSQVHLCKE"
    ''' <summary>
    ''' Indexed by the CIF control digit: 0 gives J, and 1 to 9 give A to I.
    ''' </summary>
    Private Const LetrasControlCIF As String = "JABCDEFGHI"

    Public ReadOnly Property EsCorrecto As Boolean
    Public ReadOnly Property TipoDocumento As TiposDocumentosEnum

    Public Sub New(Documento As String)
        ' Upper-casing and dropping hyphens and spaces lets forms such as "12345678-z" match the
        ' patterns below.
        Dim d As String = Documento.Trim.ToUpper.Replace("-", "").Replace(" ", "")
        If Regex.IsMatch(d, "^[XYZ]\d{7}[A-Z]$") Then
            TipoDocumento = TiposDocumentosEnum.NIE
            ' The NIE prefix X, Y or Z becomes the digit 0, 1 or 2 ahead of the seven digits. For
            ' X1234567L the number 01234567 leaves remainder 19, which gives L.
            EsCorrecto = LetraNIF("XYZ".IndexOf(d(0)) & d.Substring(1, 7)) = d(8)
        ElseIf Regex.IsMatch(d, "^\d{8}[A-Z]$") Then
            TipoDocumento = TiposDocumentosEnum.NIF
            EsCorrecto = LetraNIF(d.Substring(0, 8)) = d(8)
        ElseIf Regex.IsMatch(d, "^[ABCDEFGHJNPQRSUVW]\d{7}[0-9A-J]$") Then
            TipoDocumento = TiposDocumentosEnum.CIF
            EsCorrecto = ControlCIFCorrecto(d)
        Else
            ' Any other shape is reported as an invalid NIF rather than raising an error.
            TipoDocumento = TiposDocumentosEnum.NIF
            EsCorrecto = False
        End If
    End Sub

    Private Shared Function LetraNIF(Numero As String) As Char
        Return LetrasNIF(CInt(CLng(Numero) Mod 23))
    End Function

    Private Shared Function ControlCIFCorrecto(d As String) As Boolean
        Dim suma As Integer = 0
        For i As Integer = 1 To 7
            Dim n As Integer = CInt(d(i).ToString)
            ' Las posiciones impares (1, 3, 5, 7) se doblan y se suman sus cifras.
            If i Mod 2 = 1 Then n = (n * 2) \ 10 + (n * 2) Mod 10
            suma += n
        Next
        ' For B12345674 the sum is 2+2+6+4+1+6+5 = 26, so the digit is 4. The outer Mod 10 turns a
        ' sum ending in 0 into 0 rather than 10.
        Dim digito As Integer = (10 - suma Mod 10) Mod 10
        Dim control As Char = d(8)
        ' P, Q, R, S, N and W require the letter, and A, B, E and H require the digit. Any other
        ' first letter accepts either form.
        If "PQRSNW".IndexOf(d(0)) >= 0 Then Return control = LetrasControlCIF(digito)
        If "ABEH".IndexOf(d(0)) >= 0 Then Return control = CChar(digito.ToString)
        Return control = CChar(digito.ToString) OrElse control = LetrasControlCIF(digito)
    End Function

End Class
