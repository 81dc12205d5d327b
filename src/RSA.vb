' Encrypts and decrypts strings with RSA keys given as XML, turning UTF-8 text into Base64
' ciphertext and back. It also turns an XML public key into PEM text with BouncyCastle. Each
' method builds and disposes its own provider, so calls share no state.
Imports Org.BouncyCastle.Crypto.Parameters
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Crypto.Encodings
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.OpenSsl
Imports System.Security.Cryptography
Imports System.Text

Public Class RSA

    ''' <summary>
    ''' Encrypt string with Public Key
    ''' </summary>
    Public Function RSA_Encrypt(ByVal value As String, ByVal publicKey As String) As String
        Using rsaProvider = New RSACryptoServiceProvider(2048)
        Dim plainText As Byte() = Encoding.UTF8.GetBytes(value)
        ' The imported key replaces the 2048-bit key generated by the constructor, so the
        ' ciphertext length follows the imported modulus.
        rsaProvider.FromXmlString(publicKey)
        ' True selects OAEP padding, which limits input size; with a 2048-bit key and SHA-1, 256 −
        ' 2×20 − 2 = 214 bytes of UTF-8 at most.
        Dim cipher As Byte() = rsaProvider.Encrypt(plainText, True)
        rsaProvider.Clear()
        Return Convert.ToBase64String(cipher)
        End Using
    End Function

    ''' <summary>
    ''' Decrypt string with Private Key
    ''' </summary>
    Public Function RSA_Decrypt(ByVal value As String, ByVal privateKeyXML As String) As String
        Using rsaProvider = New RSACryptoServiceProvider(2048)
        Dim cipher As Byte() = Convert.FromBase64String(value)
        rsaProvider.FromXmlString(privateKeyXML)
        ' Padding must match RSA_Encrypt, and the XML must carry the private parameters, otherwise
        ' decryption throws.
        Dim text As Byte() = rsaProvider.Decrypt(cipher, True)
        rsaProvider.Clear()
        Return Encoding.UTF8.GetString(text)
        End Using
    End Function

    Public Function XmlPublicKeyToPem(xmlPublicKey As String) As String
        Using csp As RSACryptoServiceProvider = New RSACryptoServiceProvider()
        csp.FromXmlString(xmlPublicKey)

        ' False exports only modulus and exponent, so a private key given as input yields its
        ' public half.
        Dim rp As RSAParameters = csp.ExportParameters(False)

        ' Sign 1 reads the big-endian byte arrays as positive numbers even when their top bit is
        ' set.
        Dim key As New RsaKeyParameters(False, New BigInteger(1, rp.Modulus), New BigInteger(1, rp.Exponent))
        Dim sw As New IO.StringWriter()
        Dim pemWriter As New PemWriter(sw)
        pemWriter.WriteObject(key)

        Return sw.ToString()
        End Using
    End Function

End Class
