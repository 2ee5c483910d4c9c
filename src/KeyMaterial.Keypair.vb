Imports System.Security.Cryptography

Partial Public NotInheritable Class KeyMaterial
    ''' <summary>
    ''' Fills KeyPrivate from the key text.
    ''' </summary>
    ''' <returns>True if the text is an RSA key, otherwise false.</returns>
    Private Function CreateKeypair() As Boolean
        Try
            Using rsa As New RSACryptoServiceProvider()
                rsa.FromXmlString(KeyText)
                KeyPrivate = rsa.ExportCspBlob(Not rsa.PublicOnly)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
