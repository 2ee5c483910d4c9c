Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Partial Public NotInheritable Class TrayListenerContext

    Private _portMapped As Boolean = False

    Private Sub InitializeTrayContext()
        Dim serverWindow As New frmServerOptions()
        serverWindow.Show()

        Tray.Icon = serverWindow.Icon
        Tray.Text = My.Application.Info.ProductName
        Tray.ContextMenuStrip = serverWindow.TrayMenu
        Tray.ContextMenuStrip.Items.Add("Register...", Nothing, AddressOf RegisterItem_Click)
        Tray.Visible = True

        tcpListener = New TcpListener(IPAddress.Any, AppHost._settings.PortNumber)
        tcpListener.Start()
        tcpListenerThread = New Thread(AddressOf ListenForClients)
        tcpListenerThread.IsBackground = True
        tcpListenerThread.Start()

        If AppHost._settings.UPnP Then ForwardPortsViaUPnP(False)
    End Sub

    ''' <summary>
    ''' Each client gets its own STA thread with its own message loop; the synchronization context is
    ''' installed before ChatConnectionContext starts its BackgroundWorker, which captures it.
    ''' </summary>
    Private Sub ListenForClients()
        Try
            Do
                Dim client As TcpClient = tcpListener.AcceptTcpClient()
                Dim connectionThread As New Thread(AddressOf RunConnection)
                connectionThread.SetApartmentState(ApartmentState.STA)
                connectionThread.IsBackground = True
                connectionThread.Start(client)
            Loop
        Catch ex As Exception
            'tcpListener.Stop() ends AcceptTcpClient.
        End Try
    End Sub

    Private Sub RunConnection(ByVal client As Object)
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Application.Run(New ChatConnectionContext(CType(client, TcpClient)))
    End Sub

    Public Sub ForwardPortsViaUPnP(ByVal showResult As Boolean)
        AppHost._dataCache.DiscoverServices()
        Dim mapped As Boolean = AppHost._dataCache.AddPortMapping(AppHost._settings.PortNumber, "TCP", My.Application.Info.ProductName)
        If mapped Then _portMapped = True

        If showResult Then
            If mapped Then
                MsgBox("Port " & AppHost._settings.PortNumber & " (TCP) was forwarded via UPnP.", MsgBoxStyle.Information)
            Else
                MsgBox("Port forwarding via UPnP failed: " & AppHost._dataCache.GetLastError(), MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    Private Sub RegisterItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim registerWindow As New frmRegisterOffline()
        registerWindow.ShowDialog()
    End Sub

    Protected Overrides Sub ExitThreadCore()
        tcpListener.Stop()
        Tray.Visible = False
        If _portMapped Then AppHost._dataCache.DeletePortMapping(AppHost._settings.PortNumber, "TCP")
        MyBase.ExitThreadCore()
    End Sub

End Class
