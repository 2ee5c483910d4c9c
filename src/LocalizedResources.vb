''' <summary>
''' The sounds and the webcam preview picture, embedded in the program from the Resources folder.
''' </summary>
Friend Module LocalizedResources

    Private Function GetResource(ByVal name As String) As IO.Stream
        Return GetType(LocalizedResources).Assembly.GetManifestResourceStream("SecureIPChat." & name)
    End Function

    ' Disconnected
    Public Function GetStream1() As IO.Stream
        Return GetResource("disconnected.wav")
    End Function

    ' Message
    Public Function GetStream2() As IO.Stream
        Return GetResource("message.wav")
    End Function

    ' Connected
    Public Function GetStream3() As IO.Stream
        Return GetResource("connected.wav")
    End Function

    ' Poke
    Public Function GetStream4() As IO.Stream
        Return GetResource("poke.wav")
    End Function

    ' Webcam preview
    Public Function GetBitmap4() As Bitmap
        Return New Bitmap(GetResource("webcam.png"))
    End Function

End Module
