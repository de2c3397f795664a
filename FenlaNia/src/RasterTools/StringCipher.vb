Imports System.Security.Cryptography
Imports System.Text

Namespace RasterTools

    ''' <summary>
    ''' Encrypts and decrypts strings with the built-in key material.
    ''' </summary>
    Partial Friend Class StringCipher

#Region "Instance Data"
        ''' <summary>
        ''' New Byte(15) allocates 16 elements, because Visual Basic array bounds give the upper
        ''' index rather than the length.
        ''' </summary>
        Private Shared KeyBytes As Byte() = New Byte(15) {}
        ''' <summary>
        ''' This array holds 11 bytes, indices 0 through 10.
        ''' </summary>
        Private Shared SaltBytes As Byte() = New Byte(10) {}
#End Region

#Region "Constants"
        Private Const NoKeyMessage As String = "!!!No encryption key was provided"
        Private Const NoAlgorithmMessage As String = "!!!No algorithm was specified"
        Private Const NoContentMessage As String = "!!!No content was provided"
        Private Const InvalidProviderMessage As String = "!!!An invalid cryptographic provider was specified for this method"
#End Region

#Region "Properties"
        Public Shared Property Passphrase() As String
            Get
                Return _passphrase
            End Get
            Set(ByVal value As String)
                _passphrase = value
            End Set
        End Property
        Private Shared _passphrase As String

        Public Shared Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
            End Set
        End Property
        Private Shared _text As String

        Public Shared ReadOnly Property LastError() As CryptographicException
            Get
                Return _lastError
            End Get
        End Property
        Private Shared _lastError As CryptographicException
#End Region

#Region "Methods"
        ''' <summary>
        ''' Encrypts the supplied string and puts the encrypted result into Text.
        ''' </summary>
        ''' <returns>True/False Encryption successful/failed</returns>
        Public Shared Function EncryptString(ByVal Content As String) As Boolean
            Dim Encrypted As Byte()
            ' Only CryptographicException is caught here; any other exception from encryption
            ' reaches the caller.
            Try
                Encrypted = EncryptContent(Content)
            Catch ex As CryptographicException
                ' The copy keeps the message and inner exception but not the original stack trace.
                ' Text keeps its previous value on failure.
                _lastError = New CryptographicException(ex.Message, ex.InnerException)
                Return False
            End Try
            _text = EncodeBytes(Encrypted)
            Return True
        End Function

        ''' <summary>
        ''' Decrypts the string held in Text, placing the result back in Text.
        ''' </summary>
        ''' <returns>True/False Decryption successful/failed</returns>
        Public Shared Function DecryptString() As Boolean
            Dim DecryptedText As String
            Dim DecryptedBytes() As Byte = Nothing
            Dim ContentBytes() As Byte = Nothing
            ' Every exception type is caught here and wrapped, so LastError always holds a
            ' CryptographicException.
            Try
                ContentBytes = DecryptContent(_text)
            Catch ex As Exception

                _lastError = New CryptographicException(ex.Message, ex.InnerException)
                ' On failure Text still holds the undecrypted input.
                Return False
            End Try

            ' The decrypted bytes are read as UTF-8.
            DecryptedText = Encoding.UTF8.GetString(ContentBytes)
            _text = DecryptedText
            Return True
        End Function

        ''' <summary>
        ''' Clears all values of the cipher
        ''' </summary>
        Public Shared Sub Clear()
            _text = String.Empty
            _passphrase = String.Empty
            _lastError = Nothing
        End Sub

#End Region

    End Class
End Namespace
