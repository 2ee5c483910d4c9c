''' <summary>
''' Wraps a byte array from the RSA helper and returns it as raw bytes, as text decoded as UTF-16
''' (UnicodeEncoding), or as Base64 for sending.
''' </summary>
Public NotInheritable Class EncryptedPayload
    Private iData As Byte()
    Public Sub New(ByVal iData As Byte())
        Me.iData = iData
    End Sub

    ' Return raw bytes
    Public Function GetBytes() As Byte()
        Return Me.iData
    End Function

    ' Return unicode string
    Public Function GetText() As String
        Return New System.Text.UnicodeEncoding().GetString(iData)
    End Function

    ' Return base64 string
    Public Function GetBase64() As String
        Return Convert.ToBase64String(Me.iData)
    End Function

End Class
