Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports Org.BouncyCastle.Crypto.Parameters
Imports Org.BouncyCastle.Security

''' <summary>
''' Lee llaves privadas cifradas (PKCS#8 en DER, como los .KEY del SAT). El descifrado lo hace
''' Portable.BouncyCastle.
''' </summary>
Public Class opensslkey

    ''' <summary>
    ''' Descifra la llave con la clave dada y la entrega como proveedor RSA. Con una clave
    ''' incorrecta o un archivo que no es una llave RSA cifrada devuelve Nothing.
    ''' </summary>
    Public Shared Function DecodeEncryptedPrivateKeyInfo(ByVal encpkcs8 As Byte(), ByVal secpswd As SecureString) As RSACryptoServiceProvider
        Dim ptr As IntPtr = Marshal.SecureStringToGlobalAllocUnicode(secpswd)
        Try
            Dim llave As RsaPrivateCrtKeyParameters = TryCast(PrivateKeyFactory.DecryptKey(Marshal.PtrToStringUni(ptr).ToCharArray(), encpkcs8), RsaPrivateCrtKeyParameters)
            If llave Is Nothing Then
                Return Nothing
            End If
            Dim rsa As New RSACryptoServiceProvider()
            rsa.ImportParameters(DotNetUtilities.ToRSAParameters(llave))
            Return rsa
        Catch
            Return Nothing
        Finally
            Marshal.ZeroFreeGlobalAllocUnicode(ptr)
        End Try
    End Function
End Class
