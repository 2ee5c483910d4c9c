Public Class frmUser

    ''' <summary>
    ''' True when the dialog creates an account; the caller sets False to edit an existing one.
    ''' </summary>
    Public NewUser As Boolean = True

    Private Sub frmUser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If NewUser Then
            Me.Text = "New User"
        Else
            Me.Text = "Edit User"
            PasswordLabel.Text = "New password:"
            PasswordBox.Select()
        End If
    End Sub

    ' The stored password is replaced by what is entered here, so one is needed either way.
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If UserNameBox.Text.Trim = String.Empty Then
            MsgBox("Please enter a user name.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If NewUser AndAlso AppHost._services.GetUserList().Contains(UserNameBox.Text) Then
            MsgBox("A user with this name already exists.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If PasswordBox.Text = String.Empty Then
            MsgBox("Please enter a password.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If UseKeyCheck.Checked AndAlso Not AppHost._services.ValidateRSAPublicKey(KeyTextBox.Text) Then
            MsgBox("You have not entered a valid Public Key", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
