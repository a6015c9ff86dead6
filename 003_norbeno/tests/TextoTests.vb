Imports norbeno.Extensiones
Imports norbeno.Datos

Public Class TextoTests

    <Fact>
    Public Sub Roman8_IdaYVueltaYSinAcentos()
        ' Ñ maps to ¶ and ú maps to Ç, and the reverse conversion restores the original.
        Assert.Equal("¶andÇ", "Ñandú".ConvierteDeWindowsARoman8)
        Assert.Equal("Ñandú", "¶andÇ".ConvierteDeRoman8AWindows)
        ' The accent-free variant turns ú into plain u, while Ñ still maps to ¶.
        Assert.Equal("¶andu", "Ñandú".ConvierteDeWindowsARoman8SinAcentos)
    End Sub

    <Theory>
    <InlineData("12345678Z", True, ValidarDocumentoIdentidad.TiposDocumentosEnum.NIF)>
    <InlineData("12345678A", False, ValidarDocumentoIdentidad.TiposDocumentosEnum.NIF)>
    <InlineData("X1234567L", True, ValidarDocumentoIdentidad.TiposDocumentosEnum.NIE)>
    <InlineData("Y7654321A", False, ValidarDocumentoIdentidad.TiposDocumentosEnum.NIE)>
    <InlineData("B12345674", True, ValidarDocumentoIdentidad.TiposDocumentosEnum.CIF)>
    <InlineData("B12345675", False, ValidarDocumentoIdentidad.TiposDocumentosEnum.CIF)>
    <InlineData("P1234567D", True, ValidarDocumentoIdentidad.TiposDocumentosEnum.CIF)>
    <InlineData(Nothing, False, ValidarDocumentoIdentidad.TiposDocumentosEnum.NIF)>
    Public Sub DocumentoIdentidad(Documento As String, Valido As Boolean, Tipo As ValidarDocumentoIdentidad.TiposDocumentosEnum)
        ' B12345675 fails because its control digit should be 4. P1234567D passes because a P-type
        ' CIF takes the letter for digit 4, which is D.
        Assert.Equal(Valido, Documento.EsDNIValido)
        Assert.Equal(Tipo, Documento.TipoDocumentoIdentidad)
    End Sub

    <Fact>
    Public Sub Extensiones_QueUsanLasOtrasPartes()
        Assert.Equal("", CType(Nothing, String).NothingAVacio)
        ' The text is trimmed before cutting to three characters. In "AB CD", the space left at
        ' the cut is removed as well.
        Assert.Equal("ABC", "  ABCDEF ".Acortar(3))
        Assert.Equal("AB", "AB CD".Acortar(3))
        ' Accents are removed, and & becomes a space, which leaves three spaces between the words.
        Assert.Equal("Perez   Cia.", "Pérez & Cía.".ConvierteAAlfanumerico)
    End Sub

    <Fact>
    Public Sub TelefonoMovil_ConPrefijoMiraElDigitoSiguiente()
        ' With the 34 prefix, with or without +, the digit after it decides: 6 and 7 are accepted
        ' and 9 is not.
        Assert.True("+34612345678".EsNumeroTelefonoMovilEspañolValido)
        Assert.True("34712345678".EsNumeroTelefonoMovilEspañolValido)
        Assert.False("34912345678".EsNumeroTelefonoMovilEspañolValido)
        Assert.False("+34912345678".EsNumeroTelefonoMovilEspañolValido)
    End Sub

    <Fact>
    Public Sub CargaConfiguracion_LeeElFicheroYFijaSuCarpeta()
        Using t As New CarpetaTemporal
            ' SegundosTimeout is absent from the file, and DirectorioConfiguraciones is set to
            ' "otra".
            File.WriteAllText(t.Fichero("conf.xml"),
                "<DatosConfiguracionServicio><NombreServicio>srv</NombreServicio><PuertoNR>81</PuertoNR>" &
                "<BasesDatos><BBDD><Tipo>SQLSERVER</Tipo><Servidor>bd1</Servidor></BBDD></BasesDatos>" &
                "<Directorios><Logs>l</Logs><DirectorioConfiguraciones>otra</DirectorioConfiguraciones></Directorios>" &
                "</DatosConfiguracionServicio>")
            Dim c As DatosConfiguracionServicio = DatosConfiguracionServicio.CargaConfiguracion(t.Fichero("conf.xml"), "")
            Assert.Equal(81, c.PuertoNR)
            Assert.Equal(norbeno.Enumeraciones.TipoBD.SQLSERVER, c.BasesDatos.Single.Tipo)
            Assert.Equal("bd1", c.BasesDatos(0).Servidor)
            ' The missing timeout comes back as 300.
            Assert.Equal(300, c.BasesDatos(0).SegundosTimeout)
            Assert.Equal("l", c.Directorios.Logs)
            ' The configured folder is replaced by the folder that holds the loaded file.
            Assert.Equal(t.Ruta, c.Directorios.DirectorioConfiguraciones)
        End Using
    End Sub

End Class
