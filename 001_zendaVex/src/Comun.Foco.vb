Imports System.Windows

Partial Public Class Comun

    ''' <summary>
    ''' Gives the first selectable control of a header-and-lines screen the keyboard focus once its
    ''' record is loaded and laid out, as tsUserControl.EstableceFocoPrimerControl does for its
    ''' screens, so typing starts in the first field (a text editor selects its text on keyboard
    ''' focus). A grid takes the focus in its visible search box, else in its view. Nothing, or an
    ''' object that takes no focus, is left alone.
    ''' </summary>
    Public Shared Sub CargarTextoSeguridadTextControls(Objeto As Object)
        Dim rejilla = TryCast(Objeto, tsGridControl)
        If rejilla IsNot Nothing Then
            Dim tv = TryCast(rejilla.View, DevExpress.Xpf.Grid.TableView)
            If tv IsNot Nothing AndAlso tv.SearchControl IsNot Nothing AndAlso tv.SearchControl.Visibility = Visibility.Visible Then
                tv.SearchControl.Focus()
            ElseIf rejilla.View IsNot Nothing Then
                rejilla.View.Focus()
            End If
        ElseIf TypeOf Objeto Is UIElement Then
            DirectCast(Objeto, UIElement).Focus()
        End If
    End Sub

End Class
