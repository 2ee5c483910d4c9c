' Holds an RSA key pair as two XML strings and creates new pairs. CreateNewKeys builds a provider
' with the key size from the settings, exports both forms of the key, and disposes of the provider
' before it returns.
Imports System.Security.Cryptography
Public Class Keypair
    Private _Publickey As String = String.Empty
    Private _privatekey As String = String.Empty

    Public Property Publickey() As String
        Get
            Return _Publickey
        End Get
        Set(ByVal Value As String)
            _Publickey = Value
        End Set
    End Property

    Public Property PrivateKey() As String
        Get
            Return _privatekey
        End Get
        Set(ByVal Value As String)
            _privatekey = Value
        End Set
    End Property

    Public Shared Function CreateNewKeys() As Keypair
        Try
            Dim rcsp As New RSACryptoServiceProvider(AppHost._settings.RSAKeySize())
            Try
                Dim rtn As New Keypair

                ' ToXmlString(True) includes the private parameters, while False exports only the
                ' public modulus and exponent.
                rtn.PrivateKey = rcsp.ToXmlString(True)
                rtn.Publickey = rcsp.ToXmlString(False)

                Return rtn
            Finally
                CType(rcsp, IDisposable).Dispose()
            End Try
        Catch ex As Exception
            ' Any failure, including one from reading the settings, is rethrown with its message
            ' appended and the original exception kept as the inner exception.
            Throw New Exception("Error creating new keys - " & ex.Message, ex)
        End Try
    End Function
End Class
