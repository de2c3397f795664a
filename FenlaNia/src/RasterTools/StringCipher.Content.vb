' The content steps of StringCipher. Its key material is not part of the sources, so no content is
' encrypted or decrypted: both steps refuse with NoKeyMessage.
Imports System.Security.Cryptography

Namespace RasterTools

    Partial Friend Class StringCipher

        Private Shared Function EncryptContent(ByVal sContent As String) As Byte()
            Throw New CryptographicException(NoKeyMessage)
        End Function

        Private Shared Function DecryptContent(ByVal sContent As String) As Byte()
            Throw New CryptographicException(NoKeyMessage)
        End Function

        Private Shared Function EncodeBytes(ByVal arrBytes As Byte()) As String
            Return Convert.ToBase64String(arrBytes)
        End Function

    End Class

End Namespace
