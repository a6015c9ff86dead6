' Pairs any object with a tab order and a numeric key, keeping the PropiedadesTS instance it was
' built from alongside.
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Public Class ObjetoSeleccionable

    'Propiedades
    Friend [Objeto] As New Object
    Friend TabIndex, Clave As Integer
    Friend PropiedadesTS As PropiedadesTS

#Region "Constructores"


    ''' <summary>
    ''' Constructor normal
    ''' </summary>
    Sub New(objeto As Object, tabindex As Integer, PropiedadesTS As PropiedadesTS)
        Me.Objeto = objeto
        Me.TabIndex = tabindex
        ' The key is copied once from NumeroObjeto, so later changes to it do not update Clave,
        ' and a Nothing PropiedadesTS fails here.
        Me.Clave = PropiedadesTS.NumeroObjeto
        Me.PropiedadesTS = PropiedadesTS
    End Sub

#End Region





End Class
