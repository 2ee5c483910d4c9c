Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Every method derives its key with Rfc2898DeriveBytes from the pass phrase, the ASCII salt bytes
''' and the iteration count. It uses the ASCII bytes of initVector as the IV and runs Rijndael in
''' CBC mode. Decryption succeeds only with the same five values used to encrypt.
''' </summary>
Public NotInheritable Class RijndaelCipher

    Public Sub New()
    End Sub

    Public Function Encrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal keySize As Integer, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal hashAlgorithm As String) As String
        Dim cipherTextBytes As Byte()
        Dim cryptStream As CryptoStream
        Dim encryptor As ICryptoTransform
        ' RijndaelManaged defaults to a 128-bit block, so the IV must be 16 bytes or
        ' CreateEncryptor throws.
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim keyBytes As Byte()
        Dim memStream As MemoryStream
        Dim keyDerivation As Rfc2898DeriveBytes
        Dim plainTextBytes As Byte()
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        plainTextBytes = Encoding.UTF8.GetBytes(plainText)
        keyDerivation = New Rfc2898DeriveBytes(passPhrase, saltValueBytes, passwordIterations)
        ' keySize is in bits: 256 / 8 gives a 32-byte key.
        keyBytes = keyDerivation.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
        memStream = New MemoryStream()
        cryptStream = New CryptoStream(memStream, encryptor, CryptoStreamMode.Write)
        cryptStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' FlushFinalBlock pads and writes the last block. Without it the output would miss that
        ' block.
        cryptStream.FlushFinalBlock()
        cipherTextBytes = memStream.ToArray()
        memStream.Close()
        cryptStream.Close()
        ' Base64 turns the cipher bytes into text for the text protocol.
        Return Convert.ToBase64String(cipherTextBytes)
    End Function

    Public Function DecryptString(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal keySize As Integer, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal hashAlgorithm As String) As String
        ' Restores any '+' that arrived as a space before Base64 decoding.
        cipherText = cipherText.Replace(" "c, "+"c)
        Dim cipherTextBytes As Byte()
        Dim cryptStream As CryptoStream
        Dim decryptedByteCount As Integer
        Dim decryptor As ICryptoTransform
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim keyBytes As Byte()
        Dim memStream As MemoryStream
        Dim keyDerivation As Rfc2898DeriveBytes
        Dim plainTextBytes As Byte()
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        cipherTextBytes = Convert.FromBase64String(cipherText)
        keyDerivation = New Rfc2898DeriveBytes(passPhrase, saltValueBytes, passwordIterations)
        keyBytes = keyDerivation.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        memStream = New MemoryStream(cipherTextBytes)
        cryptStream = New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)
        ' The VB bound makes the buffer one byte longer than the ciphertext, which is always
        ' enough, since padded plaintext never exceeds the ciphertext.
        plainTextBytes = New Byte(cipherTextBytes.Length) {}
        ' The result is taken from a single Read call. Its count decides how many bytes are
        ' decoded below.
        decryptedByteCount = cryptStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memStream.Close()
        cryptStream.Close()
        Return Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
    End Function

    ''' <summary>
    ''' This byte overload returns either a Base64 string or the raw bytes, as returnBase64 selects;
    ''' the result is typed As Object.
    ''' </summary>
    Public Function Encrypt(ByVal plainTextBytes As Byte(), ByVal passPhrase As String, ByVal saltValue As String, ByVal keySize As Integer, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal hashAlgorithm As String, ByVal returnBase64 As Boolean) As Object
        Dim cipherTextBytes As Byte()
        Dim cryptStream As CryptoStream
        Dim encryptor As ICryptoTransform
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim keyBytes As Byte()
        Dim memStream As MemoryStream
        Dim keyDerivation As Rfc2898DeriveBytes
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        keyDerivation = New Rfc2898DeriveBytes(passPhrase, saltValueBytes, passwordIterations)
        keyBytes = keyDerivation.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
        memStream = New MemoryStream()
        cryptStream = New CryptoStream(memStream, encryptor, CryptoStreamMode.Write)
        cryptStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        cryptStream.FlushFinalBlock()
        cipherTextBytes = memStream.ToArray()
        memStream.Close()
        cryptStream.Close()
        If returnBase64 Then
            Return Convert.ToBase64String(cipherTextBytes)
        Else
            Return cipherTextBytes
        End If
    End Function

    Public Function DecryptToBytes(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal keySize As Integer, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal hashAlgorithm As String) As Byte()
        cipherText = cipherText.Replace(" "c, "+"c)
        Dim cipherTextBytes As Byte()
        Dim cryptStream As CryptoStream
        Dim decryptedByteCount As Integer
        Dim decryptor As ICryptoTransform
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim keyBytes As Byte()
        Dim memStream As MemoryStream
        Dim keyDerivation As Rfc2898DeriveBytes
        Dim plainTextBytes As Byte()
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        cipherTextBytes = Convert.FromBase64String(cipherText)
        keyDerivation = New Rfc2898DeriveBytes(passPhrase, saltValueBytes, passwordIterations)
        keyBytes = keyDerivation.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        memStream = New MemoryStream(cipherTextBytes)
        cryptStream = New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)
        plainTextBytes = New Byte(cipherTextBytes.Length) {}
        decryptedByteCount = cryptStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memStream.Close()
        cryptStream.Close()
        ' Trims the buffer to the count read. A count of 0 gives an upper bound of -1, which is an
        ' empty array.
        ReDim Preserve plainTextBytes(decryptedByteCount - 1)
        Return plainTextBytes
    End Function

    ''' <summary>
    ''' Takes raw bytes, so there is no Base64 decoding and no space restore.
    ''' </summary>
    Public Function Decrypt(ByVal cipherBytes As Byte(), ByVal passPhrase As String, ByVal saltValue As String, ByVal keySize As Integer, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal hashAlgorithm As String) As Byte()
        Dim cryptStream As CryptoStream
        Dim decryptedByteCount As Integer
        Dim decryptor As ICryptoTransform
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim keyBytes As Byte()
        Dim memStream As MemoryStream
        Dim keyDerivation As Rfc2898DeriveBytes
        Dim plainTextBytes As Byte()
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        keyDerivation = New Rfc2898DeriveBytes(passPhrase, saltValueBytes, passwordIterations)
        keyBytes = keyDerivation.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        memStream = New MemoryStream(cipherBytes)
        cryptStream = New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)
        plainTextBytes = New Byte(cipherBytes.Length) {}
        decryptedByteCount = cryptStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memStream.Close()
        cryptStream.Close()
        ReDim Preserve plainTextBytes(decryptedByteCount - 1)
        Return plainTextBytes
    End Function

End Class
