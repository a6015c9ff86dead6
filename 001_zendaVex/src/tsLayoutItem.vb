' A LayoutItem subclass that carries its own PropiedadesTS instance and declares a parameterless
' cargado event.
Imports DevExpress.Xpf.LayoutControl
Public Class tsLayoutItem : Inherits LayoutItem

    ''' <summary>
    ''' Content serialization makes the designer write the properties of the existing instance
    ''' rather than replace it.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)>
    Public Property PropiedadesTS As New PropiedadesTS

    Public Event cargado()

End Class
