Imports System.Text.RegularExpressions

''' <summary>
''' An exception carrying a code the screens act on, e.g. "PERMISO_DENEGADO" or codes starting
''' "ERROR_SIMPLE", shown with their message only.
''' </summary>
Public Class tsException
    Inherits Exception

    Public ReadOnly Property Codigo As String

    Public Sub New(Mensaje As String, Codigo As String, Optional Interna As Exception = Nothing)
        MyBase.New(Mensaje, Interna)
        Me.Codigo = Codigo
    End Sub

    ''' <summary>
    ''' True when ex, or an exception inside it, is a tsException whose whole code matches the
    ''' regular expression Patron, e.g. "ERROR_SIMPLE.*".
    ''' </summary>
    Public Shared Function Es(ex As Exception, Patron As String) As Boolean
        Do While ex IsNot Nothing
            Dim tse = TryCast(ex, tsException)
            If tse IsNot Nothing AndAlso tse.Codigo IsNot Nothing AndAlso Regex.IsMatch(tse.Codigo, "^(?:" & Patron & ")$") Then Return True
            ex = ex.InnerException
        Loop
        Return False
    End Function

End Class
