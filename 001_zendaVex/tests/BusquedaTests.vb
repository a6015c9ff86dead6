Imports zendaVex.Utilidades

''' <summary>
''' The quick-search filter of dxwInicioAplicacion, built from the words typed.
''' </summary>
Public Class BusquedaTests

    <Fact>
    Public Sub Literales_ComoLaBusquedaRapida()
        ' As dxwInicioAplicacion calls it: numeric, alphabetic and equality fields, no prefix ones.
        Dim r = Varias.GeneraExpresionBusqueda(" ana  12 ", {"Id"}, {"Nombre", "Poblacion"}, {"Codigo"}, Nothing, "and")
        Assert.Equal("Id=12 or (Nombre.Contains(""ana"") and Nombre.Contains(""12""))" &
                     " or (Poblacion.Contains(""ana"") and Poblacion.Contains(""12""))" &
                     " or (Codigo=""ana"" or Codigo=""12"")", r)
    End Sub

    <Fact>
    Public Sub Literales_PorComienzoYSinNumeros()
        Dim r = Varias.GeneraExpresionBusqueda("ana luis", {"Id"}, Nothing, Nothing, {"Ref"}, "or")
        Assert.Equal("(Ref.StartsWith(""ana"") or Ref.StartsWith(""luis""))", r.Replace("( ", "("))
    End Sub

    <Fact>
    Public Sub Parametros_UnoPorPalabraYCampo()
        Dim p() As Object = Nothing
        Dim r = Varias.GeneraExpresionBusqueda("ana 12 1,5", {"Id"}, {"Importe"}, {"Nombre"}, {"Codigo"}, p, {"Ref"})
        Assert.StartsWith("Id=@0 or Importe=@1 or Importe=@2" &
                          " or (Nombre.Contains(@3) and Nombre.Contains(@4) and Nombre.Contains(@5))" &
                          " or (Codigo=@6 or Codigo=@7 or Codigo=@8) or (", r)
        Assert.EndsWith("Ref.StartsWith(@9) and Ref.StartsWith(@10) and Ref.StartsWith(@11))", r)
        ' "12" is a whole number for Id and a double for Importe; "1,5" only a double.
        Assert.Equal(New Object() {12, 12.0, 1.5, "ana", "12", "1,5", "ana", "12", "1,5", "ana", "12", "1,5"}, p)
    End Sub

    <Fact>
    Public Sub SinCamposQueCasen_Vacia()
        Assert.Equal("", Varias.GeneraExpresionBusqueda("ana", {"Id"}, Nothing, Nothing))
    End Sub

End Class
