Module AppHost
    Public _mainContext As TrayListenerContext

    Public _cipher As New RijndaelCipher
    Public _settings As New AppSettings
    Public _accounts As New AppDataPaths
    Public _registry As New RegistryStore
    Public _networkHub As New LicenseValidator
    Public _logger As New ReservedMarker
    Public _upnpGateway As New UpnpGateway
    Public _groupDirectory As New GroupDirectory
    Public _sessionTimer As New SessionTimer

    Public _isStarted As Boolean = False

    ' The main entry point for the application. Each session runs on the thread of the program's
    ' windows (the setup window's): under Mono a copy's windows are safe only on one thread (the X11
    ' driver's one text caret is freed and drawn by every window thread). The copy ends when its last
    ' window closes.
    Public Sub StartMainContext()
        _isStarted = True

        _mainContext = New TrayListenerContext
    End Sub

    Public Sub StartByMode()
        Select Case _settings.SelectedConnectionMode()
            Case 1
                Dim session As New ChatSession(_settings.RemoteHostname())
            Case 2
                Dim groupClient As New ChatClientContext(_settings.RemoteHostname())
            Case Else

                ' Create the chat form with the given receiver name
                Dim client As New frmChat(_settings.RemoteHostname(), _settings.NickName())
                client.Show()
        End Select
    End Sub

    Public Sub CloseOpenForms()
        On Error Resume Next
        Dim iForm As Object

        For Each iForm In My.Application.OpenForms
            iForm.NewStatusCallback()
        Next iForm
    End Sub
End Module
