Namespace Bancos.SEPA
''' <summary>
''' Un fichero de adeudos SEPA 19.14: su referencia, la fecha de cargo, quien lo presenta y los
''' acreedores con sus recibos.
''' </summary>
Public Class DatosFichero

    Public Property ReferenciaIdentificativa As String
    Public Property FechaCargo As Date
    ''' <summary>Del presentador se usan Nombre, NIF y Sufijo.</summary>
    Public Property Presentador As New DatosAcreedor
    Public Property Acreedores As New List(Of DatosAcreedor)

End Class
End Namespace
