Imports System.Windows

Partial Public NotInheritable Class TrayListenerContext : Inherits ApplicationContext

    Private tcpListenerThread As System.Threading.Thread = Nothing
    Private tcpListener As Net.Sockets.TcpListener = Nothing

    Friend WithEvents Tray As NotifyIcon

    Public Sub New()
        Tray = New NotifyIcon()

        Try
            ' A setup failure is shown in a message box and logged, and the constructor still
            ' returns normally.
            InitializeTrayContext()
        Catch ex As Exception
            MsgBox(StringLookup.GetString(-930268082) & ex.Message, MsgBoxStyle.Critical)
            Call AppendLogEntry(StringLookup.GetString(-930268131), StringLookup.GetString(-930268159) & ex.Message)
        End Try

    End Sub

End Class
