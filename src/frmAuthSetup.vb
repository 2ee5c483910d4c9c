' Lets the user pick no authentication, a single reply password, or per-user credentials, and
' manage the accounts used by the credentials mode. Loading fills the user list and then checks
' the radio matching the stored type. That radio's CheckedChanged handler runs FillPanel, which
' enables the matching panel. Choices reach AppHost._settings only when OK passes SaveSettings.
' Account creation, editing and deletion go straight to AppHost._accounts as each dialog is
' confirmed.
Partial Public Class frmAuthSetup
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmAuthSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PasswordBox.UseSystemPasswordChar = True
        FillUsersListBox()
        SetupAuth()
    End Sub

    Private Sub SetupAuth()
        ' Any stored type other than Password or Credentials, including an empty one, shows as no
        ' authentication.
        Select Case AppHost._settings.AuthType()
            Case authtype.Password
                PasswordOnlyRadio.Checked = True
            Case authtype.Credentials
                CredentialsRadio.Checked = True
            Case Else
                NoAuthRadio.Checked = True
        End Select
        ' The stored phrase is loaded whatever the mode, so switching to password-only shows the
        ' earlier value.
        PasswordBox.Text = AppHost._settings.ReplyPhrase
    End Sub

    Private Sub FillUsersListBox()
        UserListBox.Items.Clear()
        For Each user As String In AppHost._accounts.GetUserList()
            UserListBox.Items.Add(user)
        Next
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' A False result keeps the form open so the user can correct the input.
        If SaveSettings() Then
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Function SaveSettings() As Boolean
        If NoAuthRadio.Checked Then
            ' No authentication is stored as an empty string, which SetupAuth's Case Else maps
            ' back to the no-auth radio.
            AppHost._settings.AuthType = String.Empty
        ElseIf PasswordOnlyRadio.Checked Then
            If PasswordBox.Text <> String.Empty Then
                AppHost._settings.AuthType = authtype.Password
                AppHost._settings.ReplyPhrase = PasswordBox.Text
            Else
                MsgBox("Password can't be empty", MsgBoxStyle.Exclamation)
                Return False
            End If
        ElseIf CredentialsRadio.Checked Then
            ' ReplyPhrase stays as it was, so only the password-only branch ever writes it.
            AppHost._settings.AuthType = authtype.Credentials
        End If
        Return True
    End Function

    Private Sub CreateButton_Click(sender As Object, e As EventArgs) Handles CreateButton.Click
        Dim frm As New frmUser
        ' The list is reloaded only after a successful save. On failure, the account store's last
        ' error is shown instead.
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Not AppHost._accounts.SaveCredentials(frm.UserNameBox.Text, frm.PasswordBox.Text, frm.KeyTextBox.Text, frm.UseKeyCheck.Checked) Then
                MsgBox("Error: " & AppHost._accounts.GetLastError, MsgBoxStyle.Critical)
            Else
                FillUsersListBox()
            End If
        End If
    End Sub

    Private Sub EditUser(sender As Object, e As EventArgs) Handles ChangePasswordButton.Click
        If UserListBox.SelectedItems.Count > 0 Then
            Dim frm As New frmUser
            Dim user As String = UserListBox.SelectedItems.Item(0).ToString
            ' The name is shown but locked and skipped in tab order, so the save goes to the
            ' existing account under that name.
            frm.UserNameBox.TabStop = False
            frm.UserNameBox.Text = user
            frm.NewUser = False
            frm.UseKeyCheck.Checked = AppHost._accounts.GetCredentialsUseKey(user, True)
            frm.KeyTextBox.Text = AppHost._accounts.GetCredentialsKey(user, True)
            frm.UserNameBox.ReadOnly = True
            ' The list is not reloaded here, because the name, the only listed value, cannot
            ' change.
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso _
            Not AppHost._accounts.SaveCredentials(frm.UserNameBox.Text, frm.PasswordBox.Text, frm.KeyTextBox.Text, frm.UseKeyCheck.Checked) Then
                MsgBox("Error: " & AppHost._accounts.GetLastError, MsgBoxStyle.Critical)
            End If
        End If
    End Sub

    Private Sub DeleteButton_Click(sender As Object, e As EventArgs) Handles DeleteButton.Click
        If UserListBox.SelectedItems.Count > 0 Then
            ' Confirmation is asked before the name is read. Only the first selected item is
            ' deleted.
            Dim res As DialogResult = MsgBox("Are you sure you want to delete the selected user?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
            Dim user As String = UserListBox.SelectedItems.Item(0).ToString
            If res = Windows.Forms.DialogResult.Yes Then
                If Not AppHost._accounts.DeleteCredentials(user) Then
                    MsgBox("Error: " & AppHost._accounts.GetLastError, MsgBoxStyle.Critical)
                Else
                    FillUsersListBox()
                End If
            End If
        End If
    End Sub

    Private Sub NoAuthRadio_CheckedChanged(sender As Object, e As EventArgs) Handles NoAuthRadio.CheckedChanged
        FillPanel()
    End Sub

    Private Sub PasswordOnlyRadio_CheckedChanged(sender As Object, e As EventArgs) Handles PasswordOnlyRadio.CheckedChanged
        FillPanel()
    End Sub

    Private Sub CredentialsRadio_CheckedChanged(sender As Object, e As EventArgs) Handles CredentialsRadio.CheckedChanged
        FillPanel()
    End Sub

    Private Sub FillPanel()
        ' FillPanel reads all three radios rather than the sender. It therefore gives the same
        ' result whether it is fired by the button being unchecked or the one being checked, and
        ' at most one panel is enabled.
        If NoAuthRadio.Checked Then
            CredentialsPanel.Enabled = False
            PasswordPanel.Enabled = False
        ElseIf PasswordOnlyRadio.Checked Then
            PasswordPanel.Enabled = True
            CredentialsPanel.Enabled = False
        ElseIf CredentialsRadio.Checked Then
            CredentialsPanel.Enabled = True
            PasswordPanel.Enabled = False
        End If
    End Sub

End Class
