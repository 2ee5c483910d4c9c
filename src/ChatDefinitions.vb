''' <summary>
''' The second part of ChatUtilities: the log subject, connection states and authentication modes.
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

End Module
