Imports ManagedUPnP

''' <summary>
''' Finds a router's WAN connection service through ManagedUPnP and invokes port-mapping actions on
''' it. DiscoverServices must run first. Until it finds a service, HasService is False, the address
''' getters return empty strings, and the mapping methods return False with errorMessage set.
''' </summary>
Public NotInheritable Class UpnpGateway
    ''' <summary>
    ''' Set True when DiscoverServices finishes, whether or not a service was found or an error
    ''' occurred, so callers polling IsDiscoveryComplete stop waiting.
    ''' </summary>
    Private discoveryComplete As Boolean
    ''' <summary>
    ''' Text of the last failure, read through GetLastError; a later success does not clear it.
    ''' </summary>
    Private errorMessage As String
    Private upnpServices As Services
    ''' <summary>
    ''' First service found; Nothing means none, and a later discovery that finds nothing keeps the
    ''' earlier value.
    ''' </summary>
    Private upnpService As Service

    Public Sub New()
        discoveryComplete = False
        errorMessage = String.Empty
        upnpService = Nothing
    End Sub
    Public Function GetLastError() As String
        GetLastError = errorMessage
    End Function
    Public Function HasService() As Boolean
        HasService = Not upnpService Is Nothing
    End Function
    Public Function IsDiscoveryComplete() As Boolean
        IsDiscoveryComplete = discoveryComplete
    End Function
    Public Function GetExternalIpAddress() As String
        If upnpService Is Nothing = False Then
            Dim externalIP As String
            externalIP = String.Empty
            upnpService.InvokeAction(UPnP_Definitions.GetExternalIPAddress, externalIP)
            Return externalIP
        End If
        Return String.Empty
    End Function
    Public Function GetLocalIpAddress() As String
        If upnpService Is Nothing = False Then
            ' Uses the device's first adapter address as the internal client for port mappings.
            Return upnpService.Device.AdapterIPAddresses(0).ToString
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Maps the same port number externally and internally. The arguments follow the UPnP
    ''' AddPortMapping action: remote host (empty for any), external port, protocol, internal port,
    ''' internal client, enabled, description and a lease duration of 0.
    ''' </summary>
    Public Function AddPortMapping(ByVal PortToMap As Integer, ByVal protocol As String, ByVal Description As String) As Boolean
        If HasService() = True Then
            Try
                upnpService.InvokeAction(UPnP_Definitions.AddPortMapping,
                                         New Object() {String.Empty,
                                                       PortToMap,
                                                       protocol, PortToMap,
                                                       GetLocalIpAddress(),
                                                       True, Description, 0})
                Return True
            Catch ex As Exception
                ' The failure text combines the exception message with the transport status and is
                ' logged with the port and local address.
                errorMessage = String.Format("{0} : {1}", ex.Message, upnpService.LastTransportStatus)
                ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: MapRes Failure: " & PortToMap & ", " & GetLocalIpAddress() & ", " & errorMessage)
                Return False
            End Try
        Else
            errorMessage = "No available UPnP Service."
            Return False
        End If
    End Function
    ''' <summary>
    ''' Remote host, external port and protocol must match those of the mapping to remove.
    ''' </summary>
    Public Function DeletePortMapping(ByVal PortToMap As Integer, ByVal protocol As String) As Boolean
        If HasService() = True Then
            Try
                upnpService.InvokeAction(UPnP_Definitions.DeletePortMapping,
                                         New Object() {String.Empty,
                                                       PortToMap, protocol})
                Return True
            Catch ex As Exception
                errorMessage = String.Format("{0} : {1}", ex.Message, upnpService.LastTransportStatus)
                ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: RemoveMapp Failure: " & PortToMap & ", " & errorMessage)
                Return False
            End Try
        Else
            errorMessage = "No available UPnP Service."
            Return False
        End If
    End Function
    ''' <summary>
    ''' Tries WANIPConnection, then WANPPPConnection, then WANIPConnection2, taking the first
    ''' service from the first search that returns any.
    ''' </summary>
    Public Sub DiscoverServices()
        'OK UPnP Started, lets see us of it is able to find the device.
        Try
            ' Reset so pollers see discovery as in progress.
            discoveryComplete = False
            upnpServices = Discovery.FindServices(UPnP_Definitions.WANIPConnectionService)
            If upnpServices.Count >= 1 Then
                upnpService = upnpServices(0)
                ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: Found: " & upnpService.Name)
            Else
                upnpServices = Discovery.FindServices(UPnP_Definitions.WANPPPConnectionService)
                If upnpServices.Count >= 1 Then
                    upnpService = upnpServices(0)
                    ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: Found: " & upnpService.Name)
                Else
                    upnpServices = Discovery.FindServices(UPnP_Definitions.WANIPConnection2Service)
                    If upnpServices.Count >= 1 Then
                        upnpService = upnpServices(0)
                        ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: Found: " & upnpService.Name)
                    Else
                        ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: No Valid UPnP Service Found")
                    End If
                End If
            End If
            discoveryComplete = True
        Catch ex As Exception
            ChatUtilities.AppendLogEntry(UPnP_Definitions.Logging, "UPnPPortMap: Error: " & ex.Message)
            errorMessage = ex.Message
            ' An error still marks discovery complete, with the reason left in errorMessage.
            discoveryComplete = True
        End Try
    End Sub
End Class
