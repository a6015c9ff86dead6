' Adds per-column settings to a DevExpress grid column and range-checks each edited cell when the
' grid validates it. A value outside the optional minimum or maximum is marked invalid, and the
' error message names the bound that was crossed.
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors

Public Class tsGridColumn
    Inherits GridColumn
    Public Sub New()
        Me.Imprimible = True
        Me.MayusculasMinusculas = Nothing
    End Sub
    Property SoloLectura As Boolean
    Property Imprimible As Boolean
    Property ValorMinimo As Double?
    Property ValorMaximo As Double?
    Property MayusculasMinusculas As CharacterCasing?
    Property CapturarEnter As Boolean
    Private Sub tsGridColumn_Validate(sender As Object, e As GridCellValidationEventArgs) Handles MyBase.Validate
        If Me.ValorMinimo IsNot Nothing Then
            ' The comparison is strict, so a value equal to the bound passes. For example, with a
            ' minimum of 5, a value of 3 fails with "Valor Mínimo=5".
            If Me.ValorMinimo > e.Value Then
                e.IsValid = False
                e.SetError("Valor Mínimo=" & Me.ValorMinimo.ToString)
            End If
        End If
        If Me.ValorMaximo IsNot Nothing Then
            If Me.ValorMaximo < e.Value Then
                e.IsValid = False
                e.SetError("Valor Máximo=" & Me.ValorMaximo.ToString)
            End If
        End If
    End Sub
End Class
