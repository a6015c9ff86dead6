''' <summary>
''' The rows checked in a list screen, keyed by each record's index value so a check follows
''' its record through sorting and filtering; each key keeps the list-source index it was
''' checked at, for acting on that row.
''' </summary>
Public Class SelectionHelper(Of T)

    Private ReadOnly Seleccionados As New Dictionary(Of T, Integer)

    Public Sub SetIsSelected(IndiceLista As Integer, Clave As T, Valor As Boolean)
        If Valor Then
            Seleccionados(Clave) = IndiceLista
        Else
            Seleccionados.Remove(Clave)
        End If
    End Sub

    Public Function GetIsSelected(Clave As T) As Boolean
        Return Seleccionados.ContainsKey(Clave)
    End Function

    Public Function GetSelectionCount() As Integer
        Return Seleccionados.Count
    End Function

    Public Function GetSelectedrwh() As List(Of Integer)
        Return Seleccionados.Values.ToList()
    End Function

End Class
