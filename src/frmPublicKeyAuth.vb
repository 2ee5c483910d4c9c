''' <summary>
''' Dialog that collects an RSA public key, either typed in or loaded from a .key file. It closes
''' with OK only when AppHost._accounts.ValidateRSAPublicKey accepts the text, and Cancel closes it
''' with Cancel, so the caller reads DialogResult to tell the outcomes apart.
''' </summary>
Public Class frmPublicKeyAuth

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' A rejected key leaves the dialog open with DialogResult unset, so the user can correct
        ' the text and try again.
        If AppHost._accounts.ValidateRSAPublicKey(KeyTextBox.Text) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox("You have not entered a valid Public Key", MsgBoxStyle.Exclamation)
        End If
    End Sub
    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LoadKeyButton_Click(sender As Object, e As EventArgs) Handles LoadKeyButton.Click
        Dim openFile As New OpenFileDialog
        openFile.FileName = String.Empty
        openFile.Filter = "Key File|*.key"

        If openFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The file path is stored in settings only when the checkbox is ticked, and it is
            ' stored before the content is read or validated.
            If SavePathCheckBox.Checked Then AppHost._settings.PrivateKeyFilePath = openFile.FileName
            ' Loading only fills the text box; validation waits until OK is pressed.
            KeyTextBox.Text = My.Computer.FileSystem.ReadAllText(openFile.FileName)
        End If
    End Sub

    Private Sub SavePathCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles SavePathCheckBox.CheckedChanged

    End Sub

    Private Sub frmPublicKeyAuth_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Control.CheckForIllegalCrossThreadCalls = False

    End Sub
End Class
