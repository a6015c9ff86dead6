Imports DevExpress.XtraEditors.DXErrorProvider

''' <summary>
''' One validation error of a screen, kept in its ErroresValidacion under Id: a field's
''' NumeroObjeto, "TSGC-&lt;grid&gt;:&lt;row&gt;:&lt;field&gt;" for a grid row, or "Almacenar-..." for a save.
''' </summary>
Public Class ErrorValidacion

    ''' <summary>
    ''' Numbers given here are kept as their text ("3"), the form the screens look them up by.
    ''' </summary>
    Public Property Id As String
    ''' <summary>The editor, grid or container the error belongs to.</summary>
    Public Property Control As Object
    Public Property Mensaje As String
    Public Property Excepcion As Exception
    Public Property Tipo As ErrorType

    Public Sub New(Id As String, Control As Object, Mensaje As String, Excepcion As Exception, Tipo As ErrorType)
        Me.Id = Id
        Me.Control = Control
        Me.Mensaje = Mensaje
        Me.Excepcion = Excepcion
        Me.Tipo = Tipo
    End Sub

    ''' <summary>
    ''' The text shown for the error: its message, or the exception's when it has none.
    ''' </summary>
    Public ReadOnly Property ErrorContent As Object
        Get
            If String.IsNullOrEmpty(Mensaje) AndAlso Excepcion IsNot Nothing Then Return Excepcion.Message
            Return Mensaje
        End Get
    End Property

End Class
