Imports System.Security.Cryptography
Imports norbeno

Public Class CryptTests

    <Fact>
    Public Sub FEncS_CifraYDescifraConLaMismaClave()
        ' The same alphabet tag is given for source and target. The length stays at 15, and the
        ' negated key decrypts.
        Dim cifrado As String = crypt.FEncS("Hola Mundo 2024", "[AN] ", "[AN] ", 123456789)
        Assert.NotEqual("Hola Mundo 2024", cifrado)
        Assert.Equal(15, cifrado.Length)
        Assert.Equal("Hola Mundo 2024", crypt.FEncS(cifrado, "[AN] ", "[AN] ", -123456789))
    End Sub

    <Fact>
    Public Sub FEncS_ClaveDeDoceDigitosCifraYDescifra()
        ' Con esta clave el generador queda negativo y el índice salía del alfabeto.
        Dim cifrado As String = crypt.FEncS("Hola Mundo 2024", "[AN] ", "[AN] ", 318699999271)
        ' Negating the twelve-digit key must restore the plain text, just as with the nine-digit
        ' key.
        Assert.Equal("Hola Mundo 2024", crypt.FEncS(cifrado, "[AN] ", "[AN] ", -318699999271))
        ' Una clave larga que ya cifraba sigue dando el mismo texto.
        Assert.Equal("F97ry DFYGXvvcs", crypt.FEncS("Hola Mundo 2024", "[AN] ", "[AN] ", 102699999991))
    End Sub

    <Fact>
    Public Sub FEncS_ExpandeEtiquetasDelPrincipio()
        ' With key 0 and empty alphabets, the leading [N][AM] tags expand to digits and capital
        ' letters. The [N] after "xy" is left as written.
        Assert.Equal("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZxy[N]", crypt.FEncS("[N][AM]xy[N]", "", "", 0))
    End Sub

    <Fact>
    Public Sub FEncS_CaracterFueraDelAlfabetoOClaveCortaDanError11()
        ' Without the trailing space in the alphabet, '!' is not in the alphabet. Both that case
        ' and the eight-digit key surface as DivideByZeroException, which is VB error 11.
        Assert.Throws(Of DivideByZeroException)(Function() crypt.FEncS("abc!", "[AN]", "[AN]", 123456789))
        Assert.Throws(Of DivideByZeroException)(Function() crypt.FEncS("abc", "[AN]", "[AN]", 99999999))
    End Sub

    <Fact>
    Public Sub Hashes_DanLosValoresConocidos()
        Dim abc As Byte() = Encoding.ASCII.GetBytes("abc")
        ' These are the well-known SHA-1 and SHA-256 digests of ASCII "abc". The String overloads
        ' give other values, so they hash different bytes from the ASCII ones.
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", crypt.SHA1ASCII("abc"))
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", crypt.SHA1(abc))
        Assert.Equal("9F04F41A848514162050E3D68C1A7ABB441DC2B5", crypt.SHA1("abc"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", crypt.SHA256(abc))
        Assert.Equal("13E228567E8249FCE53337F25D7970DE3BD68AB2653424C7B8F9FD05E33CAEDF", crypt.SHA256("abc"))
        ' La cadena y la sal se recortan y se unen: "abc" & "def" en UTF-8.
        Assert.Equal("BEF57EC7F53A6D40BEB640A780A639C83BC29AC8A9816F1FC6C5C6DCD93C4721", crypt.ObtenerCadenaHashSHA256AportandoSal(" abc ", " def"))
    End Sub

    <Fact>
    Public Sub AESyTripleDES_VanYVuelven()
        Dim datos As Byte() = Encoding.UTF8.GetBytes("veinte bytes exactos")
        Dim claveAES As Byte() = crypt.ArrayAleatorio(32), ivAES As Byte() = crypt.ArrayAleatorio(16)
        Dim cifradoAES As Byte() = crypt.AES(datos, True, claveAES, ivAES)
        ' The 20 bytes are padded to two 16-byte AES blocks, which gives 32.
        Assert.Equal(32, cifradoAES.Length)
        Assert.Equal(datos, crypt.AES(cifradoAES, False, claveAES, ivAES))

        Dim claveDES As Byte() = crypt.ArrayAleatorio(24), ivDES As Byte() = crypt.ArrayAleatorio(8)
        Dim cifradoDES As Byte() = crypt.TripleDES(datos, True, claveDES, ivDES)
        ' Triple DES works in 8-byte blocks, so the 20 bytes become three blocks, which gives 24.
        Assert.Equal(24, cifradoDES.Length)
        Assert.Equal(datos, crypt.TripleDES(cifradoDES, False, claveDES, ivDES))
        ' Una clave de longitud no válida llega envuelta con el prefijo del algoritmo.
        Dim ex = Assert.Throws(Of Exception)(Function() crypt.AES(datos, True, New Byte(4) {}, ivAES))
        ' A 5-byte key is not a valid AES key length.
        Assert.StartsWith("Calculando AES.", ex.Message)
    End Sub

End Class
