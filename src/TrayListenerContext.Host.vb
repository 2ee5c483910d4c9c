Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Partial Public NotInheritable Class TrayListenerContext

    Private _mappedPort As Integer = 0
    Private _serverWindow As frmServerOptions
    Private _windowThread As SynchronizationContext

    Private Sub InitializeTrayContext()
        _windowThread = SynchronizationContext.Current
        _serverWindow = New frmServerOptions()
        _serverWindow.Show()

        Tray.Icon = _serverWindow.Icon
        Tray.Text = My.Application.Info.ProductName
        Tray.ContextMenuStrip = _serverWindow.TrayMenu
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
    ''' Each client is handled on the thread of the host's windows, where ChatConnectionContext's
    ''' BackgroundWorker reports and its windows are made: under Mono a copy's windows are safe only on
    ''' one thread (the X11 driver's one text caret is freed and drawn by every window thread).
    ''' </summary>
    Private Sub ListenForClients()
        Try
            Do
                _windowThread.Post(AddressOf RunConnection, tcpListener.AcceptTcpClient())
            Loop
        Catch ex As Exception
            'tcpListener.Stop() ends AcceptTcpClient.
        End Try
    End Sub

    Private Sub RunConnection(ByVal client As Object)
        Dim connection As New ChatConnectionContext(CType(client, TcpClient))
    End Sub

    Public Sub ForwardPortsViaUPnP(ByVal showResult As Boolean)
        AppHost._dataCache.DiscoverServices()
        Dim mapped As Boolean = AppHost._dataCache.AddPortMapping(AppHost._settings.PortNumber, "TCP", My.Application.Info.ProductName)
        If mapped Then _mappedPort = AppHost._settings.PortNumber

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
        ' Each connection ends as its own close ends it: Application.Exit closes windows without FormClosed.
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If window IsNot _serverWindow AndAlso window.Visible Then ChatUtilities.RunOnOwnThread(window, AddressOf window.Close)
        Next
        ' This runs twice when the host ends (End Server calls ExitThread, then Application.Exit).
        If _mappedPort <> 0 AndAlso AppHost._dataCache.DeletePortMapping(_mappedPort, "TCP") Then _mappedPort = 0
        ' Mono ends this thread's Application.Run only through a MainForm made on this thread.
        MainForm = _serverWindow
        MyBase.ExitThreadCore()
    End Sub

End Class
