''' <summary>
''' ChatUtilities' log subject, connection states and window updates from other threads.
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

    ''' <summary>
    ''' Shows a message box on the thread that made window, and waits until it is answered: a reader
    ''' thread makes no windows of its own (all of a copy's windows share one thread under Mono).
    ''' </summary>
    Public Sub MsgBoxOn(ByVal window As Control, ByVal prompt As String, ByVal style As MsgBoxStyle)
        window.Invoke(New MethodInvoker(Sub() MsgBox(prompt, style)))
    End Sub

End Module
