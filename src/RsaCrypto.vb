Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The public methods take keys as RSA XML strings, import them, and work through private overloads
''' that take RSAParameters, wrapping results in EncryptedPayload. Errors are rethrown with a
''' looked-up prefix added to the original message, and the original kept as the inner exception.
''' </summary>
Public NotInheritable Class RsaCrypto

    Public Sub New()
    End Sub

    Public Shared Function EncryptText(ByVal plainText As String, ByVal publicKeyXml As String) As EncryptedPayload
        Dim result As EncryptedPayload
        Try
            ' UnicodeEncoding gives two bytes per character, which counts against the RSA limit.
            ' With PKCS#1 v1.5 and a 2048-bit key, 256 − 11 = 245 bytes, which is 122 characters.
            Dim unicode As New UnicodeEncoding()
            result = EncryptData(unicode.GetBytes(plainText), publicKeyXml)
        Catch ex As Exception
            Throw New Exception(StringLookup.GetString(-930252706) & ex.Message, ex)
        End Try
        Return result
    End Function

    Public Shared Function EncryptData(ByVal data As Byte(), ByVal publicKeyXml As String) As EncryptedPayload
        Dim result As EncryptedPayload
        Try
            Using rsa As New RSACryptoServiceProvider()
                rsa.FromXmlString(publicKeyXml)
                ' False exports only the public parts.
                result = New EncryptedPayload(EncryptData(data, rsa.ExportParameters(False), False))
            End Using
        Catch ex As Exception
            Throw New Exception(StringLookup.GetString(-930252682) & ex.Message, ex)
        End Try
        Return result
    End Function

    Public Shared Function DecryptData(ByVal data As Byte(), ByVal privateKeyXml As String) As EncryptedPayload
        Dim result As EncryptedPayload
        Try
            Using rsa As New RSACryptoServiceProvider()
                rsa.FromXmlString(privateKeyXml)
                ' True exports the private parts as well. The XML must contain them, or the export
                ' throws.
                result = New EncryptedPayload(DecryptData(data, rsa.ExportParameters(True), False))
            End Using
        Catch ex As Exception
            Throw New Exception(StringLookup.GetString(-930252691) & ex.Message, ex)
        End Try
        Return result
    End Function

    Private Shared Function EncryptData(ByVal data As Byte(), ByVal key As RSAParameters, ByVal useOaep As Boolean) As Byte()
        Dim result As Byte()
        Try
            Using rsa As New RSACryptoServiceProvider()
                rsa.ImportParameters(key)
                ' useOaep False selects PKCS#1 v1.5 padding.
                result = rsa.Encrypt(data, useOaep)
            End Using
        Catch ex As CryptographicException
            Throw New Exception(StringLookup.GetString(-930252769) & ex.Message, ex)
        End Try
        Return result
    End Function

    Private Shared Function DecryptData(ByVal data As Byte(), ByVal key As RSAParameters, ByVal useOaep As Boolean) As Byte()
        Dim result As Byte()
        Try
            Using rsa As New RSACryptoServiceProvider()
                rsa.ImportParameters(key)
                result = rsa.Decrypt(data, useOaep)
            End Using
        Catch ex As CryptographicException
            Throw New Exception(StringLookup.GetString(-930252748) & ex.Message, ex)
        End Try
        Return result
    End Function

End Class
