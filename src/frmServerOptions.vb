' Server options window that shows where the server is listening and lets the operator change its
' password, status and room setup, or shut it down. Each handler reads or writes the shared
' AppHost settings, main context and UPnP gateway, so changes made here reach the rest of the
' server. The status label is filled when the form is first shown and again after a UPnP port
' forwarding attempt from the tray menu.
Imports System.ComponentModel

Public Class frmServerOptions

    Private Sub frmServerOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This is a shared property, so it turns off cross-thread checks for every control in the
        ' process, not just this form.
        Control.CheckForIllegalCrossThreadCalls = False

        Me.Text = My.Application.Info.ProductName & vbTab & vbTab & AppHost._settings.GetClientVersion()

        PlaceAtBottomRight()
    End Sub

    Private Sub PlaceAtBottomRight()
        'set the servers position to the bottom right
        Dim NewX As Integer = My.Computer.Screen.WorkingArea.Width - Me.Width - 3
        Dim NewY As Integer = My.Computer.Screen.WorkingArea.Height - Me.Height - 3
        Me.Location = New Point(NewX, NewY)
    End Sub


    ''' <summary>
    ''' Used by ForwardPortsMenuItem_Click to queue InitUpnp on this form's thread.
    ''' </summary>
    Private Delegate Sub RefreshStatusCallback()

    Private Sub ConfirmAuthButton_Click(sender As System.Object, e As System.EventArgs) Handles ConfirmAuthButton.Click
        'configure client authentication
        Dim NewClassAuthSetup As New frmAuthSetup()
        NewClassAuthSetup.Owner = Me
        NewClassAuthSetup.ShowDialog()
    End Sub
    Private Sub ChangePasswordButton_Click(sender As System.Object, e As System.EventArgs) Handles ChangePasswordButton.Click
        ' change server password
        Dim NewServerPW As String = InputBox("Enter new server password  ", , AppHost._settings.ReplyPhrase(), Me.Location.X, Me.Location.Y)

        ' InputBox returns an empty string when cancelled or cleared, so the old password is kept.
        If NewServerPW <> String.Empty Then
            AppHost._settings.ReplyPhrase = NewServerPW
        End If
    End Sub


    Private Sub EndButton_Click(sender As System.Object, e As System.EventArgs) Handles EndButton.Click
        'exit the server
        On Error Resume Next

        Dim response As DialogResult
        response = MsgBox("This will disconnect all connected clients and shut down the server." & vbNewLine _
        & "Exit server?", vbQuestion + vbYesNo)

        ' MsgBox returns a MsgBoxResult, and its Yes value is numerically equal to
        ' DialogResult.Yes.
        If response = DialogResult.Yes Then

            ' The tray icon is hidden first, and DoEvents lets that be processed before the
            ' message loop is ended and all forms close.
            AppHost._mainContext.Tray.Visible = False

            Application.DoEvents()

            AppHost._mainContext.ExitThread()

            Application.Exit()
        End If

    End Sub

    Private Sub ChangeStatusButton_Click(sender As System.Object, e As System.EventArgs) Handles ChangeStatusButton.Click
        'change server status information
        Dim NewStatus As String = InputBox("Enter new server status.  ", , AppHost._settings.MyStatus(), Me.Location.X, Me.Location.Y)

        If NewStatus <> String.Empty Then
            AppHost._settings.MyStatus = NewStatus
            AppHost.CloseOpenForms()
        End If
    End Sub

    Private Sub SetupButton_Click(sender As System.Object, e As System.EventArgs) Handles SetupButton.Click
        Dim NewSetup As New frmSetup()
        ' Once the server has started, the host choice is disabled in the setup form.
        If AppHost._isStarted Then
            NewSetup.HostRadio.Enabled = False
        End If
        NewSetup.Show()
    End Sub

    Private Sub frmServerOptions_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        UpdateServerStatus()
    End Sub

    Private Sub UpdateServerStatus()
        ' An empty address means no network interface is ready, so only the port is shown,
        ' labelled differently when advanced settings are in use.
        If ChatUtilities.GetLocalIPAddress() <> String.Empty Then
            Me.InfoLabel.Text = "Server running on IP: " & ChatUtilities.GetLocalIPAddress() & "  Port #: " & _
                AppHost._settings.PortNumber()

        ElseIf Not AppHost._settings.IsUsingAdvancedSettings() Then
            InfoLabel.Text = "Server running on Port #: " & AppHost._settings.PortNumber() &
                vbNewLine & "Can't bind to IP. No NIC ready."
        Else
            'means we are using advanced settings
            InfoLabel.Text = "Server running on SIP  Port #: " & AppHost._settings.PortNumber() &
                vbNewLine & "Can't bind to IP. No NIC ready."
        End If
    End Sub

    Private Sub CopyIpMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyIpMenuItem.Click
        My.Computer.Clipboard.SetText(ChatUtilities.GetLocalIPAddress())
    End Sub

    Private Sub CopyPortMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyPortMenuItem.Click
        My.Computer.Clipboard.SetText(AppHost._settings.PortNumber())
    End Sub

    Private Sub UpdateRightClickMenus(sender As Object, e As CancelEventArgs) Handles TrayMenu.Opening

        ' In VB And binds tighter than Or, so this enables the item when advanced settings are
        ' off, or when discovery is not complete and a service exists.
        If Not AppHost._settings.IsUsingAdvancedSettings() Or Not AppHost._upnpGateway.IsDiscoveryComplete() And AppHost._upnpGateway.HasService() Then
            ForwardPortsMenuItem.Enabled = True
        Else
            ForwardPortsMenuItem.Enabled = False
        End If

    End Sub

    Private Sub ForwardPortsMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ForwardPortsMenuItem.Click
        ' BeginInvoke lets the click handler return, so the menu closes before the UPnP work
        ' starts.
        Me.BeginInvoke(New RefreshStatusCallback(AddressOf InitUpnp))
    End Sub

    Private Sub InitUpnp()
        Me.Cursor = Cursors.WaitCursor
        InfoLabel.Text = "Server running on IP: " & ChatUtilities.GetLocalIPAddress() & "  Port #: " & _
            AppHost._settings.PortNumber() & vbNewLine & ". Attempting to init UPnP ..."

        ' Forwarding runs on the UI thread, so the wait cursor stays up until it returns, and then
        ' the label is rebuilt from the current state.
        AppHost._mainContext.ForwardPortsViaUPnP(True)
        UpdateServerStatus()
        Me.Cursor = Cursors.Arrow


    End Sub

    Private Sub ManageRoomsButton_Click(sender As Object, e As EventArgs) Handles ManageRoomsButton.Click
        Dim NewManageChatRoom As New frmManageChatRooms()
        NewManageChatRoom.Owner = Me
        NewManageChatRoom.ShowDialog()
    End Sub
End Class
