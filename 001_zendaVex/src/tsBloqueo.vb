''' <summary>
''' Plain data holder that pairs a session, user and ip with the HaBloqueado flag and a
''' TipoBloqueoEnum value, whose only member is BLOQUEAR_EN_CAMBIOESTADO.
''' </summary>
Public Class tsBloqueo
    Public Property idBloqueo As Integer
    Public Property idSesion As Integer
    Public Property Usuario As String
    Public Property ip As String
    Public Property HaBloqueado As Boolean
    Public Property Tipobloqueo As TipoBloqueoEnum
    Public Enum TipoBloqueoEnum
        BLOQUEAR_EN_CAMBIOESTADO
    End Enum
End Class
