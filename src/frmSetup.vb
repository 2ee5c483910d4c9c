Public Class frmSetup

    Private advancedShown As Boolean = False

    Private Sub OkButton_Click(sender As System.Object, e As System.EventArgs) Handles OkButton.Click
        AppHost._settings.NickName = NickNameBox.Text
        AppHost._settings.PortNumber = Convert.ToInt32(PortNumberBox.Value)
        ' KeySizeBox is a DropDownList, so Text is "1024", "2048" or "4096", and Load always
        ' selects one of them.
        AppHost._settings.RSAKeySize = CType(KeySizeBox.Text, Integer)
        If HostRadio.Checked = True Then
            AppHost._settings.UPnP = UpnpCheckBox.Checked 'Gets whether to open the port with UPnP
            ' The host path saves only the UPnP choice. The connection mode, remote host and
            ' password are left as previously saved.
            AppHost.StartMainContext() 'Starts the host server on the thread of the program's windows
        Else
            ' The saved value is the item index: 0 Direct, 1 UPnP, 2 NAT Traversal. Reordering the
            ' items changes what stored settings mean.
            AppHost._settings.SelectedConnectionMode = ConnectionModeBox.SelectedIndex 'Sets the current connection mode
            AppHost._settings.RemoteHostname = RemoteHostBox.Text
            AppHost._settings.UserPassword = PasswordBox.Text
            AppHost.StartByMode()
        End If
        ' The session's windows are open and do not depend on this form staying open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(sender As System.Object, e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmSetup_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Application.Info.ProductName & " v" & AppHost._settings.GetClientVersion() & " Config"
        NickNameBox.Text = AppHost._settings.NickName
        PortNumberBox.Value = CType(AppHost._settings.PortNumber, Decimal)
        RemoteHostBox.Text = AppHost._settings.RemoteHostname
        PasswordBox.UseSystemPasswordChar = True
        PasswordBox.Text = AppHost._settings.UserPassword
        If AppHost._settings.RSAKeySize = 1024 Then
            KeySizeBox.SelectedIndex = 0
        ElseIf AppHost._settings.RSAKeySize = 2048 Then
            KeySizeBox.SelectedIndex = 1
        ElseIf AppHost._settings.RSAKeySize = 4096 Then
            KeySizeBox.SelectedIndex = 2
        Else
            ' Any stored size other than 1024, 2048 or 4096 shows as 2048.
            KeySizeBox.SelectedIndex = 1
        End If
        ' The stored mode must be -1 to 2, or setting SelectedIndex throws.
        ConnectionModeBox.SelectedIndex = AppHost._settings.SelectedConnectionMode
        UpnpCheckBox.Checked = AppHost._settings.UPnP
        Dim IV() As Byte = {255, 254}
        AppHost._sessionTimer.GenerateKey(IV, "YOUR_PASSPHRASE_HERE", "YOUR_SALT_HERE", "SHA384", 1000)
    End Sub

    Private Sub NickNameBox_TextChanged(sender As System.Object, e As System.EventArgs) Handles NickNameBox.TextChanged
        If NickNameBox.Text <> String.Empty Then
            OkButton.Enabled = True
        Else
            OkButton.Enabled = False
        End If
    End Sub

    Private Sub HostRadio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles HostRadio.CheckedChanged
        HostModeChange()
    End Sub

    Private Sub HostModeChange()
        If HostRadio.Checked Then
            ' This matches the text in PortNumberBox_ValueChanged, so keep the two the same.
            InfoLabel.Text = "Waiting for remote client to make connection on port " & CStr(PortNumberBox.Value) & "."
            JoinServerPanel.Visible = False
            ' Both radios call this on one switch, each time seeing the same Checked state. Each
            ' run moves by half the panel height (52 / 2 = 26), so the total shift is 52.
            Me.Height = CType(Me.Height - JoinServerPanel.Height / 2, Integer)
            With UserConfigPanel
                .Top = CType(.Top - JoinServerPanel.Height / 2, Integer)
            End With
            With OptionsPanel
                .Top = CType(.Top - JoinServerPanel.Height / 2, Integer)
            End With
            PasswordBox.Visible = False
            AuthSetupButton.Visible = True
            PasswordLabel.Visible = False
            UpnpCheckBox.Enabled = True
            ConnectionModeBox.Enabled = False
        Else
            InfoLabel.Text = "Waiting for connection information to establish a connection with a remote host."
            JoinServerPanel.Visible = True
            Me.Height = CType(Me.Height + JoinServerPanel.Height / 2, Integer)
            With UserConfigPanel
                .Top = CType(.Top + JoinServerPanel.Height / 2, Integer)
            End With
            With OptionsPanel
                .Top = CType(.Top + JoinServerPanel.Height / 2, Integer)
            End With
            PasswordBox.Visible = True
            AuthSetupButton.Visible = False
            PasswordLabel.Visible = True
            UpnpCheckBox.Enabled = False
            ConnectionModeBox.Enabled = True
        End If
    End Sub

    Private Sub JoinRadio_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles JoinRadio.CheckedChanged
        HostModeChange()
    End Sub

    Private Sub AuthSetupButton_Click(sender As System.Object, e As System.EventArgs) Handles AuthSetupButton.Click
        Dim theForm As New frmAuthSetup
        theForm.Owner = Me
        theForm.ShowDialog()
    End Sub

    Private Sub AdvancedButton_Click(sender As System.Object, e As System.EventArgs) Handles AdvancedButton.Click
        If advancedShown Then
            ' Each toggle adds or removes the whole OptionsPanel height (163). advancedShown is True while
            ' the panel is shown.
            Me.Height = Me.Height - OptionsPanel.Height
            OptionsPanel.Visible = False
            advancedShown = False
            AdvancedButton.Text = "Advanced"
        Else
            Me.Height = Me.Height + OptionsPanel.Height
            OptionsPanel.Visible = True
            advancedShown = True
            AdvancedButton.Text = "Advanced <<"
        End If
    End Sub

    Private Sub PortNumberBox_ValueChanged(sender As System.Object, e As System.EventArgs) Handles PortNumberBox.ValueChanged
        If HostRadio.Checked Then
            InfoLabel.Text = "Waiting for remote client to make connection on port " & CStr(PortNumberBox.Value) & "."
        End If
    End Sub

End Class
