''' <summary>
''' Holds the character sets that the JuegoCaracteres values name, as a shared jagged array with one
''' Char row built from each string literal.
''' </summary>
Public Class Caracteres
    Public Enum JuegoCaracteres
        WINDOWS
        ROMAN8
        ROMAN8_SIN_ACENTOS
    End Enum

    ''' <summary>
    ''' The field is Public Shared and not ReadOnly, so any caller can replace the array or its
    ''' rows; ChrW(173) is added by code point rather than typed into the literal.
    ''' </summary>
    Public Shared juegos As Char()() = New Char()() { _
        CType("ñÑºªçÇáéíóúÁÉÍÓÚàèìòùÀÈÌÒÙâêîôûÂÊÎÔÛäëïöüÄËÏÖÜ", Char()), _
        CType("·¶úùµ´ÄÅÕÆÇàÜåçíÈÉÙÊË¡£æè" & ChrW(173) & "ÀÁÑÂÃ¢¤¦ß®ÌÍÝÎÏØ¥§ÚÛ", Char()), _
        CType("·¶úùµ´aeiouAEIOUÈÉÙÊË¡£æè" & ChrW(173) & "ÀÁÑÂÃ¢¤¦ß®ÌÍÝÎÏØ¥§ÚÛ", Char())}
End Class
