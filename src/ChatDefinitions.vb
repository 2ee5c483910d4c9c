''' <summary>
''' The second part of ChatUtilities: the log subject, connection states, authentication modes and
''' window updates from other threads.
''' </summary>
Partial Friend Module ChatUtilities

    ''' <summary>
    ''' The subject of the error log (used in the log file name).
    ''' </summary>
    Public Const Logging As String = "ErrorLog"

    ''' <summary>
    ''' The stages of a connection.
    ''' </summary>
    Public Enum ConnectionState
        Disconnected
        Greeting
        Authenticating
        Connected
    End Enum

    ''' <summary>
    ''' AUTHREQUEST value asking for the password alone.
    ''' </summary>
    Public Const PublicKeyAuth As String = authtype.Password

    ''' <summary>
    ''' AUTHREQUEST value asking for nick and password.
    ''' </summary>
    Public Const PasswordAuth As String = authtype.Credentials

    ''' <summary>
    ''' Runs an update of a window on the thread that made it (under Mono a control may be touched only
    ''' from there): at once on that thread, else queued to it, and dropped once the window has gone.
    ''' </summary>
    Public Sub RunOnOwnThread(ByVal window As Control, ByVal update As MethodInvoker)
        If Not window.InvokeRequired Then
            update()
            Exit Sub
        End If
        Try
            window.BeginInvoke(update)
        Catch ex As Exception
            ' The window has closed.
        End Try
    End Sub

End Module
