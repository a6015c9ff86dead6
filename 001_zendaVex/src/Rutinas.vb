''' <summary>
''' Helpers for the parameter strings the host passes to the screens (OtrosParametros).
''' </summary>
Public Class Rutinas

    ' Characters that end a parameter's value: entries are separated by ";", "&", "|" or blanks.
    Private Shared ReadOnly Separadores As Char() = {";"c, "&"c, "|"c, " "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}

    ''' <summary>
    ''' The value written after "Tag=" in Texto, up to the next separator, e.g. "Clientes" for
    ''' tag "idap" in "nomayusculizar;idap=Clientes". "" when the tag is not there. The tag must
    ''' start an entry, so "xidap=1" is not read as "idap". Matching is exact as to case: the
    ''' callers lower-case the text first.
    ''' </summary>
    Public Shared Function Ttagi(Texto As String, Tag As String) As String
        If String.IsNullOrEmpty(Texto) OrElse String.IsNullOrEmpty(Tag) Then Return ""
        Dim clave = Tag & "="
        Dim pos = Texto.IndexOf(clave, StringComparison.Ordinal)
        Do While pos > 0 AndAlso Array.IndexOf(Separadores, Texto(pos - 1)) < 0
            pos = Texto.IndexOf(clave, pos + 1, StringComparison.Ordinal)
        Loop
        If pos < 0 Then Return ""
        Dim inicio = pos + clave.Length
        Dim fin = Texto.IndexOfAny(Separadores, inicio)
        If fin < 0 Then fin = Texto.Length
        Return Texto.Substring(inicio, fin - inicio)
    End Function

End Class
