' Stand-in for the ManagedUPnP library (UPnP discovery and control of the internet gateway).
' There is no UPnP router here: this is a stand-in internet gateway on this machine. It answers
' only the WANIPConnection:1 service type, records AddPortMapping, removes on DeletePortMapping
' (failing for a mapping it does not hold) and answers GetExternalIPAddress with an address of
' this machine. Service.PortMappings shows what it holds.
Imports System.Collections.ObjectModel
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace Global.ManagedUPnP

    Public NotInheritable Class Discovery

        Private Const GatewayServiceType As String = "urn:schemas-upnp-org:service:WANIPConnection:1"

        Private Sub New()
        End Sub

        ' The stand-in gateway offers one service of one type; other types find nothing.
        Public Shared Function FindServices(ByVal serviceType As String) As Services
            Dim found As New List(Of Service)
            If String.Equals(serviceType, GatewayServiceType, StringComparison.OrdinalIgnoreCase) Then
                found.Add(New Service(serviceType, New Device(AdapterAddresses())))
            End If
            Return New Services(found)
        End Function

        ' This machine's IPv4 adapter addresses, those of interfaces that are up first; loopback
        ' when there is no other.
        Private Shared Function AdapterAddresses() As IPAddress()
            Dim result As New List(Of IPAddress)
            Try
                For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    If nic.OperationalStatus <> OperationalStatus.Up Then Continue For
                    If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
                    For Each unicast As UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                        If unicast.Address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(unicast.Address) Then
                            result.Add(unicast.Address)
                        End If
                    Next
                Next
            Catch ex As NetworkInformationException
            End Try
            If result.Count = 0 Then result.Add(IPAddress.Loopback)
            Return result.ToArray()
        End Function

    End Class

    Public NotInheritable Class Services

        Private ReadOnly _items As List(Of Service)

        Friend Sub New(ByVal items As List(Of Service))
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Service
            Get
                Return _items(index)
            End Get
        End Property

    End Class

    Public NotInheritable Class Device

        Private ReadOnly _addresses As IPAddress()

        Friend Sub New(ByVal addresses As IPAddress())
            _addresses = addresses
        End Sub

        Public ReadOnly Property AdapterIPAddresses As IPAddress()
            Get
                Return CType(_addresses.Clone(), IPAddress())
            End Get
        End Property

    End Class

    Public NotInheritable Class Service

        ' The gateway's mapping table, shared by every Service found in this process:
        ' key "PROTOCOL externalPort", value "internalClient:internalPort description".
        Private Shared ReadOnly _mappings As New Dictionary(Of String, String)

        Private ReadOnly _serviceType As String
        Private ReadOnly _device As Device
        Private _lastStatus As String = String.Empty

        Friend Sub New(ByVal serviceType As String, ByVal device As Device)
            _serviceType = serviceType
            _device = device
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _serviceType.Split(":"c)(3) & " (stand-in gateway on " & Environment.MachineName & ")"
            End Get
        End Property

        Public ReadOnly Property Device As Device
            Get
                Return _device
            End Get
        End Property

        ' How the last action ended: "OK" or "Error <code>: <description>".
        Public ReadOnly Property LastTransportStatus As String
            Get
                Return _lastStatus
            End Get
        End Property

        ' A copy of the mappings the gateway holds now, keyed "TCP 50000" (protocol, external port),
        ' each valued "internalClient:internalPort description".
        Public Shared ReadOnly Property PortMappings As ReadOnlyDictionary(Of String, String)
            Get
                SyncLock _mappings
                    Return New ReadOnlyDictionary(Of String, String)(New Dictionary(Of String, String)(_mappings))
                End SyncLock
            End Get
        End Property

        ' GetExternalIPAddress: args receives the address as text.
        ' AddPortMapping: args = {remoteHost, externalPort, protocol, internalPort, internalClient,
        '                        enabled, description, leaseDuration}.
        ' DeletePortMapping: args = {remoteHost, externalPort, protocol}.
        Public Sub InvokeAction(ByVal actionName As String, ByRef args As Object)
            _lastStatus = String.Empty
            Try
                Select Case actionName
                    Case "GetExternalIPAddress"
                        args = _device.AdapterIPAddresses(0).ToString()
                    Case "AddPortMapping"
                        Dim values As Object() = Arguments(args, 8)
                        Dim key As String = MappingKey(values(2), values(1))
                        Dim internalPort As Integer = PortNumber(values(3))
                        Dim client As IPAddress = Nothing
                        If Not IPAddress.TryParse(CStr(values(4)), client) Then Fail(402, "Invalid Args (internal client " & CStr(values(4)) & ")")
                        SyncLock _mappings
                            Dim existing As String = Nothing
                            If _mappings.TryGetValue(key, existing) AndAlso Not existing.StartsWith(client.ToString() & ":") Then
                                Fail(718, "ConflictInMappingEntry (" & key & " is mapped to " & existing & ")")
                            End If
                            _mappings(key) = client.ToString() & ":" & internalPort & " " & CStr(values(6))
                        End SyncLock
                    Case "DeletePortMapping"
                        Dim values As Object() = Arguments(args, 3)
                        Dim key As String = MappingKey(values(2), values(1))
                        SyncLock _mappings
                            If Not _mappings.Remove(key) Then Fail(714, "NoSuchEntryInArray (" & key & ")")
                        End SyncLock
                    Case Else
                        Fail(401, "Invalid Action (" & actionName & ")")
                End Select
                _lastStatus = "OK"
            Catch ex As Exception
                If _lastStatus = String.Empty Then _lastStatus = "Error 501: " & ex.Message
                Throw
            End Try
        End Sub

        Private Sub Fail(ByVal code As Integer, ByVal description As String)
            _lastStatus = "Error " & code & ": " & description
            Throw New InvalidOperationException(description)
        End Sub

        Private Function Arguments(ByVal args As Object, ByVal count As Integer) As Object()
            Dim values As Object() = TryCast(args, Object())
            If values Is Nothing OrElse values.Length <> count Then
                Fail(402, "Invalid Args (" & count & " expected)")
            End If
            Return values
        End Function

        Private Function MappingKey(ByVal protocol As Object, ByVal externalPort As Object) As String
            Dim proto As String = CStr(protocol).ToUpperInvariant()
            If proto <> "TCP" AndAlso proto <> "UDP" Then Fail(402, "Invalid Args (protocol " & CStr(protocol) & ")")
            Return proto & " " & PortNumber(externalPort)
        End Function

        Private Function PortNumber(ByVal value As Object) As Integer
            Dim port As Integer
            If Not Integer.TryParse(CStr(value), port) OrElse port < 1 OrElse port > 65535 Then
                Fail(402, "Invalid Args (port " & CStr(value) & ")")
            End If
            Return port
        End Function

    End Class

End Namespace
