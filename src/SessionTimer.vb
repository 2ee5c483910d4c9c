Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SessionTimer

    ''' <summary>
    ''' Derives a 256-bit key from the pass phrase and salt (PBKDF2 with the named hash).
    ''' </summary>
    Public Function GenerateKey(ByVal iv As Byte(), ByVal passPhrase As String, ByVal salt As String, ByVal hashName As String, ByVal iterations As Integer) As Byte()
        Using keyDerivation As New Rfc2898DeriveBytes(passPhrase, Encoding.ASCII.GetBytes(salt), iterations, New HashAlgorithmName(hashName))
            Return keyDerivation.GetBytes(32)
        End Using
    End Function

End Class
