Imports DevExpress.XtraEditors.DXErrorProvider

''' <summary>
''' The rules the screens lean on: error codes, parameter tags, list selection, validation errors.
''' </summary>
Public Class ReglasTests

    <Fact>
    Public Sub tsException_Es_BuscaElCodigoDentro()
        ' The message comes first and the code second.
        Dim permiso As New tsException("No tiene permiso", "PERMISO_DENEGADO")
        Dim envuelta As New Exception("fuera", New tsException("simple", "ERROR_SIMPLE_VALIDACION", New Exception("causa")))
        ' Es reads the code as a pattern. "ERROR_SIMPLE.*" misses "PERMISO_DENEGADO" and finds
        ' "ERROR_SIMPLE_VALIDACION" inside an outer plain Exception. It also misses
        ' "NO_ERROR_SIMPLE", so the match must start at the code's beginning.
        Assert.True(tsException.Es(permiso, "PERMISO_DENEGADO"))
        Assert.False(tsException.Es(permiso, "ERROR_SIMPLE.*"))
        Assert.True(tsException.Es(envuelta, "ERROR_SIMPLE.*"))
        Assert.False(tsException.Es(New tsException("x", "NO_ERROR_SIMPLE"), "ERROR_SIMPLE.*"))
        ' A plain Exception whose message equals the code does not count; only a tsException's
        ' code is checked.
        Assert.False(tsException.Es(New Exception("PERMISO_DENEGADO"), "PERMISO_DENEGADO"))
    End Sub

    ''' <summary>
    ''' The value runs from after "idap=" to the next ";" or space. "xidap=1" is not the tag, so the
    ''' 2 after the real tag wins, and a text without the tag gives "".
    ''' </summary>
    <Theory>
    <InlineData("idap=clientes", "clientes")>
    <InlineData("nomayusculizar;idap=ucclientes.42;otro=1", "ucclientes.42")>
    <InlineData("xidap=1 idap=2", "2")>
    <InlineData("nomayusculizar", "")>
    Public Sub Ttagi_ValorTrasLaEtiqueta(Texto As String, Valor As String)
        Assert.Equal(Valor, Rutinas.Ttagi(Texto, "idap"))
    End Sub

    <Fact>
    Public Sub SelectionHelper_PorClaveConSuFila()
        ' As ApLineas's check column stores a row under its CampoIndice value.
        Dim s As New SelectionHelper(Of Integer)
        ' The arguments are row, key and state. Key 42, marked at rows 0 and 5, counts once, and
        ' the later row replaces the earlier one, so only 5 comes back.
        s.SetIsSelected(0, 42, True)
        s.SetIsSelected(3, 7, True)
        s.SetIsSelected(5, 42, True)
        Assert.Equal(2, s.GetSelectionCount())
        s.SetIsSelected(3, 7, False)
        Assert.False(s.GetIsSelected(7))
        Assert.True(s.GetIsSelected(42))
        Assert.Equal({5}, s.GetSelectedrwh())
    End Sub

    <Fact>
    Public Sub ErroresValidacion_AgregaSustituyeYLimpia()
        Dim ev As New ErroresValidacion(Nothing)
        ev.AgregaError(New ErrorValidacion(3, Nothing, "Obligatorio", Nothing, ErrorType.Critical))
        ' Integer 3 and text "3" name the same error, so "Repetido" replaces "Obligatorio" and
        ' five additions leave four.
        ev.AgregaError(New ErrorValidacion("3", Nothing, "Repetido", Nothing, ErrorType.Warning))
        ev.AgregaError(New ErrorValidacion("TSGC-1:0:Importe", Nothing, "Importe", Nothing, ErrorType.Critical))
        ' With no text given, ErrorContent comes from the exception's message.
        ev.AgregaError(New ErrorValidacion("TSGC-1:0:VR", Nothing, Nothing, New Exception("Fila"), ErrorType.Critical))
        ev.AgregaError(New ErrorValidacion("TSGC-12:0:Importe", Nothing, "Otra", Nothing, ErrorType.Critical))
        Assert.Equal(4, ev.Count)
        Assert.Equal("Repetido", ev.Errores.Single(Function(e) e.Id = "3").ErrorContent)
        Assert.Equal("Fila", ev.Errores.Single(Function(e) e.Id.EndsWith(":VR")).ErrorContent)

        ' The prefix includes the colon, so both TSGC-1 errors go but TSGC-12 stays.
        ev.LimpiarErrores("TSGC-1:")
        Assert.Equal({"3", "TSGC-12:0:Importe"}, ev.Errores.Select(Function(e) e.Id))
        ev.EliminaError(3)
        Assert.Equal({"TSGC-12:0:Importe"}, ev.Errores.Select(Function(e) e.Id))
        ' True clears every remaining error.
        ev.LimpiarErrores(True)
        Assert.Equal(0, ev.Count)
    End Sub

End Class
