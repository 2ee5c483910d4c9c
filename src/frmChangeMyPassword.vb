Public Class frmChangeMyPassword

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If txtChangeSignupPassword.Text = String.Empty Then
            MsgBox("Please enter the new password.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
