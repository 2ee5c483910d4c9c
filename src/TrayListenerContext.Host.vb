Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Partial Public NotInheritable Class TrayListenerContext

    ''' <summary>
    ''' A value of 0 means no UPnP mapping is held. It is set only after a mapping succeeds and
    ''' cleared only after that mapping is deleted at exit.
    ''' </summary>
    Private _mappedPort As Integer = 0
    Private _serverWindow As frmServerOptions
    Private _windowThread As SynchronizationContext
    Private ReadOnly _connections As New List(Of ChatConnectionContext)

    Private Sub InitializeTrayContext()
        ' This must run on the window thread, which has a SynchronizationContext. If Current were
        ' Nothing, the first Post in ListenForClients would throw and the catch there would end
        ' listening.
        _windowThread = SynchronizationContext.Current
        _serverWindow = New frmServerOptions()
        _serverWindow.Show()

        Tray.Icon = _serverWindow.Icon
        Tray.Text = My.Application.Info.ProductName
        Tray.ContextMenuStrip = _serverWindow.TrayMenu
        Tray.ContextMenuStrip.Items.Add("Register...", Nothing, AddressOf RegisterItem_Click)
        Tray.Visible = True

        ' The listener binds to every interface at the port read now, so changing PortNumber later
        ' does not move it.
        tcpListener = New TcpListener(IPAddress.Any, AppHost._settings.PortNumber)
        tcpListener.Start()
        tcpListenerThread = New Thread(AddressOf ListenForClients)
        ' As a background thread, the listener cannot keep the process alive after the windows
        ' close.
        tcpListenerThread.IsBackground = True
        tcpListenerThread.Start()

        ' Passing False forwards the port at start-up without showing a result box.
        If AppHost._settings.UPnP Then ForwardPortsViaUPnP(False)
    End Sub

    ''' <summary>
    ''' Each client is handled on the thread of the program's windows, where ChatConnectionContext's
    ''' BackgroundWorker reports and its windows are made.
    ''' </summary>
    Private Sub ListenForClients()
        Try
            Do
                ' AcceptTcpClient blocks until a client arrives. Each client is then posted to the
                ' window thread, so ChatConnectionContext is always constructed there and never on
                ' this thread.
                _windowThread.Post(AddressOf RunConnection, tcpListener.AcceptTcpClient())
            Loop
        Catch ex As Exception
            'tcpListener.Stop() ends AcceptTcpClient.
        End Try
    End Sub

    Private Sub RunConnection(ByVal client As Object)
        Dim connection As New ChatConnectionContext(CType(client, TcpClient))
        ' The connection is added on the window thread. The handler removes it when it raises
        ' ThreadExit, so ExitThreadCore disconnects only connections still listed.
        _connections.Add(connection)
        AddHandler connection.ThreadExit, Sub() _connections.Remove(connection)
    End Sub

    Public Sub ForwardPortsViaUPnP(ByVal showResult As Boolean)
        AppHost._upnpGateway.DiscoverServices()
        Dim mapped As Boolean = AppHost._upnpGateway.AddPortMapping(AppHost._settings.PortNumber, "TCP", My.Application.Info.ProductName)
        ' The port is remembered only when mapping succeeds, so exit tries to delete only a
        ' mapping that was actually made.
        If mapped Then _mappedPort = AppHost._settings.PortNumber

        If showResult Then
            If mapped Then
                MsgBox("Port " & AppHost._settings.PortNumber & " (TCP) was forwarded via UPnP.", MsgBoxStyle.Information)
            Else
                MsgBox("Port forwarding via UPnP failed: " & AppHost._upnpGateway.GetLastError(), MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    Private Sub RegisterItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim registerWindow As New frmRegisterOffline()
        registerWindow.ShowDialog()
    End Sub

    Protected Overrides Sub ExitThreadCore()
        ' Stopping first makes the blocked AcceptTcpClient throw, which ends ListenForClients, so
        ' no new client is posted while shutting down.
        tcpListener.Stop()
        Tray.Visible = False
        ' Each connection with a window ends as its own close ends it: Application.Exit closes windows
        ' without FormClosed. Every other one (a room client, a client in its handshake) is told.
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            ' The ToArray snapshot keeps the loop valid while Close removes forms from OpenForms.
            ' The server window and hidden forms are skipped.
            If window IsNot _serverWindow AndAlso window.Visible Then window.Close()
        Next
        ' The snapshot is needed because Disconnect can raise ThreadExit, and its handler removes
        ' the connection from _connections during the loop.
        For Each connection As ChatConnectionContext In _connections.ToArray()
            connection.Disconnect()
        Next
        If _mappedPort <> 0 AndAlso AppHost._upnpGateway.DeletePortMapping(_mappedPort, "TCP") Then _mappedPort = 0
        ' The base call runs last, after the listener, the windows, the connections and the port
        ' mapping have been dealt with.
        MyBase.ExitThreadCore()
    End Sub

End Class
