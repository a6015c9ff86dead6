' Defines a Button subclass whose constructor calls a private SetDefaultStyleKey with an empty
' body.
Imports System.Windows
Imports System.Windows.Controls
Namespace Plantillas
Public Class SendEmailButton : Inherits Button


    Sub New()
        SetDefaultStyleKey(GetType(SendEmailButton))
    End Sub

    Private Sub SetDefaultStyleKey(type As Type)
    End Sub

End Class
End Namespace
