' Gives keyboard focus to the first entry of ObjetosSeleccionables, sending grids to their visible
' search box instead.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports DevExpress.Mvvm.UI
Imports DevExpress.Mvvm

Partial Public MustInherit Class tsUserControl
    Inherits System.Windows.Controls.UserControl

    Friend Sub EstableceFocoPrimerControl()
        ' An empty ObjetosSeleccionables leaves focus unchanged.
        If Me.ObjetosSeleccionables.Count > 0 Then
            Dim objeto = Me.ObjetosSeleccionables(0).Objeto
            ' This is an exact type match, so a subclass of tsGridControl falls to the Else
            ' branch.
            If objeto.GetType() Is GetType(tsGridControl) Then
                Dim TableView As DevExpress.Xpf.Grid.TableView = TryCast(objeto.View, DevExpress.Xpf.Grid.TableView)
                ' A grid whose view is not a TableView, or whose search box is missing or hidden,
                ' gets no focus.
                If (TableView IsNot Nothing _
                    AndAlso TableView.SearchControl IsNot Nothing _
                        AndAlso TableView.SearchControl.Visibility = Windows.Visibility.Visible) Then

                    TableView.SearchControl.Focus()
                End If
            Else
                objeto.focus()
            End If
        End If
    End Sub

End Class
