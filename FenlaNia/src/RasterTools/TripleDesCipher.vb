' Sets up a Triple DES provider whose key and IV come from HashToLength.
Imports System.Security.Cryptography

Namespace RasterTools
Partial Friend NotInheritable Class TripleDesCipher

    Private desProvider As New TripleDESCryptoServiceProvider

    Friend Sub New(ByVal key As String)
        ' Sizes are in bits, so \ 8 gives bytes.
        desProvider.Key = HashToLength(key, desProvider.KeySize \ 8)
        desProvider.IV = HashToLength("", desProvider.BlockSize \ 8)
    End Sub

End Class
End Namespace
