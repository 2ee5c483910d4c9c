Imports System.Security.Cryptography

''' <summary>
''' Represents an encryption/decryption keypair.
''' </summary>
Partial Public NotInheritable Class KeyMaterial
    ''' <summary>
    ''' A byte array containing the encryption/decryption keypair.
    ''' </summary>
    Private KeyPrivate As Byte()

    ''' <summary>
    ''' Determines whether this keypair is valid or not.
    ''' </summary>
    Private Valid As Boolean

    ''' <summary>
    ''' The text the keypair is created from.
    ''' </summary>
    Private KeyText As String = String.Empty

    ''' <summary>
    ''' Initiates a new instance of the KeyMaterial class.  Do not call this method directly, use the KeyMaterial(string) overload.
    ''' </summary>
    Private Sub New()
        Valid = False
    End Sub

    ''' <summary>
    ''' Initiates a new instance of the KeyMaterial class.
    ''' </summary>
    ''' <param name="TEXT">The key text.</param>
    Public Sub New(ByVal [TEXT] As String)
        Valid = False
        KeyText = [TEXT]
        Valid = CreateKeypair()
    End Sub
End Class
