''' <summary>
''' The UPnP action names, service types and log subject used by UpnpGateway.
''' </summary>
Public NotInheritable Class UPnP_Definitions
    Public Const GetExternalIPAddress As String = "GetExternalIPAddress"
    Public Const AddPortMapping As String = "AddPortMapping"
    Public Const DeletePortMapping As String = "DeletePortMapping"
    Public Const WANIPConnectionService As String = "urn:schemas-upnp-org:service:WANIPConnection:1"
    Public Const WANPPPConnectionService As String = "urn:schemas-upnp-org:service:WANPPPConnection:1"
    Public Const WANIPConnection2Service As String = "urn:schemas-upnp-org:service:WANIPConnection:2"
    Public Const Logging As String = "UPnPLog"
End Class
