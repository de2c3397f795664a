' The content steps of StringCipher. Its key material is not part of the sources, so no content is
' encrypted or decrypted: both steps refuse with NoKeyMessage.
Imports System.Security.Cryptography

Namespace RasterTools

    Partial Friend Class StringCipher

        Private Shared Function EncryptContent(ByVal Content As String) As Byte()
            Throw New CryptographicException(NoKeyMessage)
        End Function

        Private Shared Function DecryptContent(ByVal Content As String) As Byte()
            Throw New CryptographicException(NoKeyMessage)
        End Function

        Private Shared Function EncodeBytes(ByVal bytes As Byte()) As String
            Return Convert.ToBase64String(bytes)
        End Function

    End Class

End Namespace
