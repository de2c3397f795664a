' The encryption of StringCipher: AES with key and IV derived from the passphrase and salt; text as Base64.
Imports System.Security.Cryptography
Imports System.Text

Namespace RasterTools

    Partial Friend Class StringCipher

        Private Shared Function NewAlgorithm() As SymmetricAlgorithm
            If String.IsNullOrEmpty(_passphrase) Then Throw New CryptographicException(NoKeyMessage)
            Dim pAlgorithm As SymmetricAlgorithm = Aes.Create()
            Using kdf As New Rfc2898DeriveBytes(_passphrase, SaltBytes)
                pAlgorithm.Key = kdf.GetBytes(KeyBytes.Length)
                pAlgorithm.IV = kdf.GetBytes(pAlgorithm.BlockSize \ 8)
            End Using
            Return pAlgorithm
        End Function

        Private Shared Function EncryptContent(ByVal Content As String) As Byte()
            If String.IsNullOrEmpty(Content) Then Throw New CryptographicException(NoContentMessage)
            Dim data As Byte() = Encoding.UTF8.GetBytes(Content)
            Using pAlgorithm = NewAlgorithm(), pTransform = pAlgorithm.CreateEncryptor()
                Return pTransform.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Function

        Private Shared Function DecryptContent(ByVal Content As String) As Byte()
            If String.IsNullOrEmpty(Content) Then Throw New CryptographicException(NoContentMessage)
            Dim data As Byte() = Convert.FromBase64String(Content)
            Using pAlgorithm = NewAlgorithm(), pTransform = pAlgorithm.CreateDecryptor()
                Return pTransform.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Function

        Private Shared Function EncodeBytes(ByVal bytes As Byte()) As String
            Return Convert.ToBase64String(bytes)
        End Function

    End Class

End Namespace
