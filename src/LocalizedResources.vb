''' <summary>
''' The sounds and the webcam preview picture, embedded in the program from the Resources folder.
''' </summary>
Friend Module LocalizedResources

    Private Function GetResource(ByVal name As String) As IO.Stream
        Return GetType(LocalizedResources).Assembly.GetManifestResourceStream("SecureIPChat." & name)
    End Function

    Public Function DisconnectedSound() As IO.Stream
        Return GetResource("disconnected.wav")
    End Function

    Public Function MessageSound() As IO.Stream
        Return GetResource("message.wav")
    End Function

    Public Function ConnectedSound() As IO.Stream
        Return GetResource("connected.wav")
    End Function

    Public Function PokeSound() As IO.Stream
        Return GetResource("poke.wav")
    End Function

    Public Function WebcamPreview() As Bitmap
        Return New Bitmap(GetResource("webcam.png"))
    End Function

End Module
