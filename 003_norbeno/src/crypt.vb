Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

''' <summary>
''' Codificaciones realizadas por la empresa.
''' </summary>
Public Class crypt

    ''' <summary>
    ''' Cifra o descifra un texto sustituyendo cada carácter mediante desplazamientos
    ''' pseudoaleatorios sobre un alfabeto
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Jco0">Alfabeto del texto original</param>
    ''' <param name="Jcd0">Alfabeto del texto cifrado</param>
    ''' <param name="Xs0">Clave: mayor que 0 cifra, menor que 0 descifra, 0 expande las etiquetas de alfabeto</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FEncS(X As String,
                                 Jco0 As String, Jcd0 As String,
                                 Xs0 As Long) As String

        ' Entradas:
        ' . El parámetro Xs0 determina cifrado -> Xs0>0
        '                           o descifrado -> Xs0<0
        '     o expansión de etiquetas de alfabeto -> Xs0=0
        ' Condiciones para el parámetro Xs0:
        ' . el valor absoluto Xs0 debe ser como mínimo de 9 dígitos
        '       100000000 <= |Xs0|
        ' Observaciones:
        ' . Una mala elección de los parámetros puede ocasionar
        '   que el descifrado no devuelva el texto original.
        ' ---------------------------------------------------------------------------
        ' Etiquetas de alfabeto (Xs0=0): [V], [AM], [Am], [N], [AN], [JO1], [JD1]
        '
        ' Proceso de cifrado [descifrado]:
        ' . Cada carácter se sustituye por el del alfabeto destino, desplazado
        '   mediante una secuencia pseudoaleatoria que depende de Xs0 y de los
        '   caracteres anteriores.
        '
        ' Nota:
        ' Si un carácter no existe en el alfabeto origen se produce el error 11.
        ' Si un alfabeto está vacío se utilizan los 256 códigos ASCII.
        ' ---------------------------------------------------------------------------

        Dim Alfabeto As String
        Dim Lc_ As Long
        Dim Lcd, Lco, Lcj As Long
        Dim Ls_ As Long
        Dim Jo_, Jp, Js, Jct, Jck As Long
        Dim x1_ As Long
        Dim i_, Sentido As Long
        Dim C_, Co_, Cc_, Ch_, Cd As String
        Dim E_ As String
        Dim Cambio As Long

        ' Casos referentes a los parámetros
        If Xs0 = 0 Then
            ' Expandir las etiquetas de alfabeto
            E_ = X
            ' Tags are recognised only at the start of the string. One pass can consume several
            ' tags, and the loop repeats until a pass matches none.
            Alfabeto = ""
            Do
                Cambio = 0
                If Left(E_, 3) = "[V]" Then
                    ' [V] consumes its tag and adds no characters, so "[V]" alone expands to an
                    ' empty alphabet, which selects the 256-code mode below.
                    Alfabeto = Alfabeto & ""
                    E_ = Mid(E_, 4)
                    Cambio = 1
                End If
                If Left(E_, 4) = "[AM]" Then
                    Alfabeto = Alfabeto & "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
                    E_ = Mid(E_, 5)
                    Cambio = 1
                End If
                If Left(E_, 4) = "[Am]" Then
                    Alfabeto = Alfabeto & "abcdefghijklmnopqrstuvwxyz"
                    E_ = Mid(E_, 5)
                    Cambio = 1
                End If
                If Left(E_, 3) = "[N]" Then
                    Alfabeto = Alfabeto & "0123456789"
                    E_ = Mid(E_, 4)
                    Cambio = 1
                End If
                If Left(E_, 4) = "[AN]" Then
                    Alfabeto = Alfabeto & "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
                    E_ = Mid(E_, 5)
                    Cambio = 1
                End If
                If Left(E_, 5) = "[JO1]" Then
                    Alfabeto = Alfabeto & "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789ÁÉÍÓÚáéíóúÄËÏÖÜäëïöüÂÊÎÔÛâêîôûºªÑñÇç'.,+-_@/\* =#|!:;$%&"
                    E_ = Mid(E_, 6)
                    Cambio = 1
                End If
                If Left(E_, 5) = "[JD1]" Then
                    Alfabeto = Alfabeto & "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789ÁÉÍÓÚáéíóúÄËÏÖÜäëïöüÂÊÎÔÛâêîôûºªÑñÇç'.,+-_@/\*)=#|!:;$%&"
                    E_ = Mid(E_, 6)
                    Cambio = 1
                End If
            Loop While Cambio <> 0
            ' Text after the last tag is kept literally: "[N]XYZ" gives "0123456789XYZ". A tag
            ' that follows other text is not expanded.
            FEncS = Alfabeto + E_
            Exit Function
        End If

        ' This check runs only after the Xs0 = 0 branch has returned. A smaller key raises runtime
        ' error 11 before any output is built.
        If Math.Abs(Xs0) < 100000000 Then
            Error 11
        End If

        ' Obtener los valores de inicio de las variables
        Sentido = Math.Sign(Xs0)

        ' Fijar alfabeto origen
        If Sentido > 0 Then
            ' Decryption swaps the roles: characters are looked up in Jcd0 and written from Jco0.
            C_ = Jco0
            Co_ = Jcd0
        Else
            C_ = Jcd0
            Co_ = Jco0
        End If

        ' Expandir los alfabetos
        ' ---------------------
        C_ = FEncS(C_, "", "", 0)
        ' Both alphabets are expanded through the Xs0 = 0 path, so tags work in either parameter.
        Co_ = FEncS(Co_, "", "", 0)

        ' Si un alfabeto está vacío se utiliza módulo 256
        Lcd = Len(C_)
        Lco = Len(Co_)
        ' CInt(True) is -1, so an empty alphabet counts as 256 characters: Lcd = 0 gives 0 - 256 *
        ' -1 = 256, while Lcd = 62 stays 62.
        Lc_ = Lcd - 256 * CInt(Lcd = 0)
        Ls_ = Lco - 256 * CInt(Lco = 0)
        ' In both directions Lcj is the length of the expanded Jcd0, so encryption and decryption
        ' use the same modulus. Jco0 characters past position Lcj wrap around and do not decrypt
        ' back.
        If Sentido > 0 Then Lcj = Ls_ Else Lcj = Lc_

        ' The seed depends on the text length, which decryption can rebuild because the output has
        ' one character per input character. Example: Xs0 = 123456789 and length 5 give 123456789
        ' + 3059785 = 126516574.
        x1_ = Math.Abs(Xs0) + 611957 * (Len(X) Mod 1000)
        ' Lcj is never 0 here, because an empty alphabet counts as 256.
        Jp = Math.Abs(Xs0) Mod Lcj

        Cd = ""
        For i_ = 1 To Len(X)
            ' Tratar siguiente carácter de origen
            Ch_ = Mid(X, i_, 1)

            ' InStr returns the first occurrence, so a character repeated in the lookup alphabet
            ' always maps to its first position. With an empty alphabet the index is the character
            ' code plus one.
            If Lcd <> 0 Then Js = InStr(C_, Ch_) Else Js = Asc(Ch_) + 1
            ' Si no existe en el alfabeto origen, error
            If Js = 0 Then
                ' A missing character aborts the whole call, and no partial result is returned.
                Cd = ""
                Error 11
            End If

            ' Park-Miller step (multiplier 16807, modulus 2147483647) in Schrage's form, with
            ' 127773 and 2836, which keeps intermediate products within range.
            x1_ = 16807 * (x1_ Mod 127773) - 2836 * (x1_ \ 127773)
            If x1_ < 0 Then x1_ = x1_ + 2147483647
            ' Scales x1_ to an offset over the cipher alphabet.
            Jct = Int((x1_ / 2147483647) * Lcj)

            ' Calcular el carácter transformado
            Jck = ((Js - 1) + Sentido * (Jct + Jp) + 2 * Lcj) Mod Lcj + 1
            ' A key of 11 or more digits can leave x1_, and so Jct, negative even after the
            ' correction above; the index is then brought back into 1 to Lcj. An index already in
            ' that range is left as it was, so what such keys ciphered before is read the same.
            If Jck < 1 Then Jck = Jck + Lcj
            ' Jo_ is the plaintext index in both directions, so Jp evolves identically when
            ' encrypting and decrypting.
            If Sentido > 0 Then Jo_ = Js Else Jo_ = Jck

            ' Actualizar valor de variables
            Jp = (Jp + Jo_ * 17) Mod Lcj
            ' With an empty output alphabet, Jck - 1 is a character code from 0 to 255.
            If Lco <> 0 Then Cc_ = Mid(Co_, Jck, 1) Else Cc_ = Chr(Jck - 1)

            Cd = Cd & Cc_
        Next i_

        FEncS = Cd

    End Function
    ''' <summary>
    ''' Retorna una cadena hash, resumen del parámetro entrada
    ''' Codificación ASCII
    ''' 40 caracteres
    ''' </summary>
    ''' <param name="strToHash"></param>
    ''' <returns></returns>
    Public Shared Function SHA1ASCII(strToHash As String) As String

        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        ' ASCII encoding replaces characters outside ASCII with "?" before hashing. The result
        ' differs from SHA1(String), which hashes UTF-16 bytes.
        Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)
        Dim SHA1Hash As String = ""


        bytesToHash = sha1Obj.ComputeHash(bytesToHash)

        For Each b As Byte In bytesToHash
            SHA1Hash += b.ToString("x2")
        Next

        ' 20 hash bytes become 40 uppercase hex characters.
        Return SHA1Hash.ToUpper

    End Function

    ''' <summary>
    ''' Retorna una cadena hash, resumen el parámetro entrada
    ''' Codificación Unicode
    ''' 40 caracteres
    ''' </summary>
    ''' <param name="strToHash"></param>
    ''' <returns></returns>
    Public Shared Function SHA1(strToHash As String) As String

        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        ' UTF-16 little-endian bytes, so even plain ASCII text hashes differently than in
        ' SHA1ASCII.
        Dim bytesToHash() As Byte = System.Text.Encoding.Unicode.GetBytes(strToHash)
        Dim SHA1Hash As String = ""


        bytesToHash = sha1Obj.ComputeHash(bytesToHash)

        For Each b As Byte In bytesToHash
            SHA1Hash += b.ToString("x2")
        Next

        Return SHA1Hash.ToUpper

    End Function
    ''' <summary>
    ''' Retorna una cadena hash, resumen el parámetro entrada
    ''' 40 caracteres
    ''' </summary>
    ''' <param name="Datos"></param>
    ''' <returns></returns>
    Public Shared Function SHA1(Datos() As Byte) As String

        Dim sha1Obj As New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim bytesToHash() As Byte = Datos
        Dim SHA1Hash As String = ""


        ' A Nothing array makes ComputeHash throw.
        bytesToHash = sha1Obj.ComputeHash(bytesToHash)

        For Each b As Byte In bytesToHash
            SHA1Hash += b.ToString("x2")
        Next

        Return SHA1Hash.ToUpper

    End Function
    ''' <summary>
    ''' Retorna una cadena hash, resumen el parámetro entrada
    ''' 64 caracteres
    ''' </summary>
    ''' <param name="Datos"></param>
    ''' <returns></returns>
    Public Shared Function SHA256(Datos() As Byte) As String

        Dim sha256Obj As New System.Security.Cryptography.SHA256CryptoServiceProvider
        Dim bytesToHash() As Byte = Datos
        Dim sha256Hash As String = ""


        bytesToHash = sha256Obj.ComputeHash(bytesToHash)

        For Each b As Byte In bytesToHash
            sha256Hash += b.ToString("x2")
        Next

        ' 32 hash bytes become 64 uppercase hex characters.
        Return sha256Hash.ToUpper

    End Function
    ''' <summary>
    ''' Retorna una cadena hash, resumen el parámetro entrada
    ''' 64 caracteres
    ''' </summary>
    ''' <param name="Cadena">Parámetro entrada</param>
    ''' <returns></returns>
    Public Shared Function SHA256(Cadena As String) As String

        Dim sha256Obj As New System.Security.Cryptography.SHA256CryptoServiceProvider
        ' UTF-16 bytes, unlike ObtenerCadenaHashSHA256AportandoSal, which trims and uses UTF-8, so
        ' the same text gives different hashes.
        Dim bytesToHash() As Byte = System.Text.Encoding.Unicode.GetBytes(Cadena)

        bytesToHash = sha256Obj.ComputeHash(bytesToHash)
        Dim sha256Hash As String = ""
        For Each b As Byte In bytesToHash
            sha256Hash += b.ToString("x2")
        Next

        Return sha256Hash.ToUpper
    End Function

    ' 0 a 9 = 48 a 57
    ' A a Z = 65 a 90
    ' a a z = 97 a 122

    ''' <summary>
    '''  Obtiene el hash de la cadena de entrada y lo devuelve en formato hexadecimal
    ''' </summary>
    ''' <remarks>
    '''  Para dificultar el "rainbow tables attack", se debería aportar "sal", que es cualquier cadena aleatoria
    ''' que se anteponen o se postponen a las cadenas que se quieran hacer hash, de modo que el resumen hash se calcule
    ''' considerando la sal. Nota: La sal debe ser única para una determinada cadena. La sal puede ser almacenada
    ''' junto al hash en la tabla de base de datos. La longitud de la sal debería ser como mínimo tan grande como
    ''' el resumen hash del algoritmo.
    ''' </remarks>
    Public Shared Function ObtenerCadenaHashSHA256AportandoSal(cadenaQueQuieroHashear As String, sal As String)

        Dim hashInHexadecimal As New System.Text.StringBuilder
        Dim arrayDeBytes As Byte() = GetHashSHA256(cadenaQueQuieroHashear, sal)

        For Each hashedByte As Byte In arrayDeBytes
            ' "X2" already yields uppercase, the same format as the other hash functions.
            hashInHexadecimal.Append(hashedByte.ToString("X2"))
        Next

        Return hashInHexadecimal.ToString

    End Function

    ''' <summary>
    '''  A la cadena origen se le puede aportar una "sal", como el nombre de usuario, para dificultar
    ''' el "rainbow tables attack".
    ''' </summary>
    Private Shared Function GetHashSHA256(cadenaQueQuieroHashear As String, sal As String) As Byte()

        Using hash As System.Security.Cryptography.HashAlgorithm =
                                                        System.Security.Cryptography.SHA256.Create()

            ' Both inputs are trimmed before joining, so surrounding whitespace does not change
            ' the hash. A Nothing argument throws on Trim.
            Return hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(String.Format("{0}{1}", cadenaQueQuieroHashear.Trim, sal.Trim)))

        End Using

    End Function

    ''' <summary>
    ''' Algoritmo simétrico, con clave de longitud variable. Los Blocks tienen longitud de 128 bits para todas las clave
    ''' </summary>
    ''' <param name="streamOrigen">El stream se reposiciona a partir del primer byte</param>
    ''' <param name="encriptar">Si true encripta, si false desencripta el Stream</param>
    ''' <param name="clave">Clave con longitud de 128, 192 o 256 bits (16, 24 ó 32 bytes)</param>
    ''' <param name="IV">Vector de inicialización. Longitud de 16 bytes (igual que el tamaño del Block)</param>
    ''' <param name="streamDestino">Una vez realizada la encriptación o desencriptación se deja el Position en último byte</param>
    ''' <param name="padding">Tipo de relleno. Por defecto se utiliza el PKCS7</param>
    ''' <returns>Número de bytes escritos en streamDestino</returns>
    ''' <remarks>Una vez realizada la encriptación o desencriptación se deja el Position en último byte</remarks>
    Public Shared Function AES(streamOrigen As System.IO.Stream, encriptar As Boolean, clave() As Byte, IV() As Byte, streamDestino As System.IO.Stream, Optional padding As PaddingMode = PaddingMode.PKCS7) As Long
        Dim AlgorithmAES As System.Security.Cryptography.AesCryptoServiceProvider = Nothing
        Dim crypto As System.Security.Cryptography.ICryptoTransform = Nothing
        Try
            If streamOrigen Is Nothing Then Throw New System.Exception("'streamOrigen' es Nothing.")
            If clave Is Nothing Then Throw New System.Exception("'clave' es Nothing.")
            If IV Is Nothing Then Throw New System.Exception("'IV' es Nothing.")
            If streamDestino Is Nothing Then Throw New System.Exception("'streamDestino' es Nothing.")

            ' Set up the crypto provider.
            AlgorithmAES = New System.Security.Cryptography.AesCryptoServiceProvider
            AlgorithmAES.Padding = padding
            ' Mode is always CBC. The key length alone selects AES-128, 192 or 256.
            AlgorithmAES.Mode = System.Security.Cryptography.CipherMode.CBC
            AlgorithmAES.Key = clave
            AlgorithmAES.IV = IV

            ' Determina si encripta o desencripta
            If encriptar = True Then
                crypto = AlgorithmAES.CreateEncryptor()
            Else
                crypto = AlgorithmAES.CreateDecryptor()
            End If

            ' Encripta o desencripta
            Dim cs As New System.Security.Cryptography.CryptoStream(streamDestino, crypto,
            System.Security.Cryptography.CryptoStreamMode.Write)

            ' The source must be seekable. It is always read from its first byte, whatever its
            ' current position.
            streamOrigen.Position = 0

            Dim num_bytes As Integer
            Dim buff(4095) As Byte ' Bloque de 4k
            ' The count covers only bytes written by this call, so streamDestino need not start
            ' empty.
            Dim iniPosRelleno As Long = streamDestino.Position
            Do
                num_bytes = streamOrigen.Read(buff, 0, 4096)
                If num_bytes = 0 Then Exit Do
                cs.Write(buff, 0, num_bytes)
            Loop
            ' Writes the final padded block. When decrypting, a wrong key, IV or padding usually
            ' throws here.
            cs.FlushFinalBlock()

            Dim finPosRelleno As Long = streamDestino.Position
            ' With PKCS7, encryption output is the input rounded up to the next multiple of 16 and
            ' always adds padding: 20 bytes give 32, and 32 give 48.
            Return finPosRelleno - iniPosRelleno
        Catch ex As Exception
            ' Every failure, including the Nothing checks, is rethrown with a prefixed message and
            ' the original as InnerException.
            Throw New System.Exception("Calculando AES." & vbCrLf & ex.Message, ex)
        Finally
            ' The CryptoStream is not disposed, as that would close streamDestino.
            If crypto IsNot Nothing Then crypto.Dispose()
            If AlgorithmAES IsNot Nothing Then AlgorithmAES.Dispose()
        End Try
    End Function

    ''' <param name="bytesOrigen"></param>
    ''' <param name="encriptar">Si true encripta, si false desencripta el Stream</param>
    ''' <param name="padding">Tipo de relleno. Por defecto se utiliza el PKCS7</param>
    ''' <returns></returns>
    Public Shared Function AES(bytesOrigen() As Byte, encriptar As Boolean, clave() As Byte, IV() As Byte, Optional padding As PaddingMode = PaddingMode.PKCS7) As Byte()
        If bytesOrigen Is Nothing Then Throw New System.Exception("Calculando AES: 'bytesOrigen' es Nothing.")
        Dim entrada As New System.IO.MemoryStream(bytesOrigen)
        Dim salida As New System.IO.MemoryStream
        ' The byte count returned by the stream version is not needed, because the whole output
        ' stream is returned.
        AES(entrada, encriptar, clave, IV, salida, padding)
        Return salida.ToArray
    End Function

    ''' <summary>
    ''' Algoritmo simétrico. El tamaño del Block es de 64 bits.
    ''' </summary>
    ''' <param name="streamOrigen">El stream se reposiciona a partir del primer byte</param>
    ''' <param name="encriptar">Si true encripta, si false desencripta el Stream</param>
    ''' <param name="clave">Longitud en bytes de clave: 16 ó 24</param>
    ''' <param name="IV">Vector de inicialización. Longitud de 8 bytes (igual que el tamaño del Block)</param>
    ''' <param name="streamDestino">Una vez realizada la encriptación o desencriptación se deja el Position en último byte</param>
    ''' <param name="padding">Tipo de relleno. Por defecto se utiliza el PKCS7</param>
    ''' <returns></returns>
    ''' <remarks>Una vez realizada la encriptación o desencriptación se deja el Position en último byte</remarks>
    Public Shared Function TripleDES(streamOrigen As System.IO.Stream, encriptar As Boolean, clave() As Byte, IV() As Byte, streamDestino As System.IO.Stream, Optional padding As System.Security.Cryptography.PaddingMode = System.Security.Cryptography.PaddingMode.PKCS7) As Long
        Dim AlgorithmDES As System.Security.Cryptography.TripleDESCryptoServiceProvider = Nothing
        Dim crypto As System.Security.Cryptography.ICryptoTransform = Nothing
        Try
            If streamOrigen Is Nothing Then Throw New System.Exception("'streamOrigen' es Nothing.")
            If clave Is Nothing Then Throw New System.Exception("'clave' es Nothing.")
            If IV Is Nothing Then Throw New System.Exception("'IV' es Nothing.")
            If streamDestino Is Nothing Then Throw New System.Exception("'streamDestino' es Nothing.")

            ' Set up the crypto provider.
            AlgorithmDES = New System.Security.Cryptography.TripleDESCryptoServiceProvider
            AlgorithmDES.Padding = padding
            ' As with AES, the mode is always CBC.
            AlgorithmDES.Mode = System.Security.Cryptography.CipherMode.CBC
            AlgorithmDES.Key = clave
            AlgorithmDES.IV = IV

            ' Determina si encripta o desencripta
            If encriptar = True Then
                crypto = AlgorithmDES.CreateEncryptor()
            Else
                crypto = AlgorithmDES.CreateDecryptor()
            End If

            ' Encripta o desencripta
            Dim cs As New System.Security.Cryptography.CryptoStream(streamDestino, crypto,
            System.Security.Cryptography.CryptoStreamMode.Write)

            streamOrigen.Position = 0

            Dim num_bytes As Integer
            Dim buff(4095) As Byte ' Bloque de 4k
            Dim iniPosRelleno As Long = streamDestino.Position
            Do
                num_bytes = streamOrigen.Read(buff, 0, 4096)
                If num_bytes = 0 Then Exit Do
                cs.Write(buff, 0, num_bytes)
            Loop
            cs.FlushFinalBlock()

            Dim finPosRelleno As Long = streamDestino.Position
            ' With PKCS7 the block is 8 bytes: 20 bytes give 24, and 16 give 24.
            Return finPosRelleno - iniPosRelleno
        Catch ex As Exception
            Throw New System.Exception("Calculando TripleDES." & vbCrLf & ex.Message, ex)
        Finally
            ' As in AES, the CryptoStream is not disposed, as that would close streamDestino.
            If crypto IsNot Nothing Then crypto.Dispose()
            If AlgorithmDES IsNot Nothing Then AlgorithmDES.Dispose()
        End Try
    End Function

    ''' <param name="bytesOrigen"></param>
    ''' <returns></returns>
    Public Shared Function TripleDES(bytesOrigen() As Byte, encriptar As Boolean, clave() As Byte, IV() As Byte, Optional padding As System.Security.Cryptography.PaddingMode = System.Security.Cryptography.PaddingMode.PKCS7) As Byte()
        If bytesOrigen Is Nothing Then Throw New System.Exception("Calculando TripleDES: 'bytesOrigen' es Nothing.")
        Dim entrada As New System.IO.MemoryStream(bytesOrigen)
        Dim salida As New System.IO.MemoryStream
        TripleDES(entrada, encriptar, clave, IV, salida, padding)
        Return salida.ToArray
    End Function

    Public Shared Function ArrayAleatorio(numBytes As Integer) As Byte()
        Dim GeneradorAleatorios As New System.Security.Cryptography.RNGCryptoServiceProvider
        ' numBytes = 0 gives an empty array.
        Dim a(numBytes - 1) As Byte : GeneradorAleatorios.GetBytes(a)
        Return a
    End Function


    Public Shared Function ArraysIguales(a1() As Byte, a2() As Byte, Optional longitudMin As Integer = -1) As Boolean
        ' -1 means no minimum length.
        If longitudMin < -1 Then Throw New System.Exception("ArraysIguales(): Parámetro longitudMin < -1")
        If a1 Is Nothing Or a2 Is Nothing Then
            ' When either array is Nothing, the result is True only if both are Nothing and no
            ' minimum was given.
            Return longitudMin = -1 And a1 Is Nothing And a2 Is Nothing
        End If
        If a1.Length <> a2.Length Then Return False
        ' The minimum is checked only after the lengths match, so two empty arrays pass only with
        ' longitudMin 0 or -1.
        If a1.Length < longitudMin Then Return False
        For i As Integer = 0 To a1.Length - 1
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Transforma un Array de bytes en una cadena hexadecimal, represantando cada byte con 2 caracteres
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    Public Shared Function ArrayToHex(a() As Byte, Optional separador As String = "") As String
        Dim cad As String = ""
        ' Nothing and an empty array both give "". The separator goes only between bytes: {10,
        ' 255} with "-" gives "0A-FF".
        If Not (a Is Nothing OrElse a.Length = 0) Then
            For i As Integer = 0 To a.Length - 2
                cad &= String.Format("{0:X2}", a(i)) & separador
            Next
            cad &= String.Format("{0:X2}", a(a.Length - 1))
        End If
        Return cad
    End Function

End Class
