''' <summary>
''' The UPnP action names, service types and log subject used by UpnpGateway.
''' </summary>
Public NotInheritable Class UPnP_Definitions
    Public Const GetDeviceIP As String = "GetExternalIPAddress"
    Public Const AddNewPort As String = "AddPortMapping"
    Public Const DeletePortMapping As String = "DeletePortMapping"
    Public Const WANConnectionDevice As String = "urn:schemas-upnp-org:service:WANIPConnection:1"
    Public Const WANDeviceDevice As String = "urn:schemas-upnp-org:service:WANPPPConnection:1"
    Public Const Router2WANConnectionDevice As String = "urn:schemas-upnp-org:service:WANIPConnection:2"
    Public Const Logging As String = "UPnPLog"
End Class
