Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

Public NotInheritable Class SocketHelper

    ''' <summary>
    ''' Reads the NetworkStream's non-public Socket property by reflection to reach RemoteEndPoint,
    ''' then splits its text at the last colon. Everything before that colon is the address, and the
    ''' final segment is the port.
    ''' </summary>
    Public Shared Function GetRemoteEndpoint(ByVal tcp As TcpClient) As HostEndpoint
        Dim socketProperty As PropertyInfo = tcp.GetStream().GetType().GetProperty("Socket", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim parts() As String
        Dim remoteSocket As Socket = CType(socketProperty.GetValue(tcp.GetStream(), Nothing), Socket)
        parts = remoteSocket.RemoteEndPoint.ToString().Split(":"c)
        Return New HostEndpoint(String.Join(":", parts, 0, parts.Length - 1), parts(parts.Length - 1)) ' an IPv6 address holds colons too
    End Function

    ''' <summary>
    ''' Holds an address and port as strings; the parameterless constructor leaves both empty, and
    ''' ToDisplayString joins them back with a colon.
    ''' </summary>
    Public NotInheritable Class HostEndpoint
        Private _address As String
        Private _port As String

        Public Sub New()
            _address = String.Empty
            _port = String.Empty
        End Sub

        Public Sub New(ByVal address As String, ByVal port As String)
            _address = address
            _port = port
        End Sub

        Public Function ToDisplayString() As String
            Return _address & ":" & _port
        End Function
    End Class
End Class
