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

End Class
