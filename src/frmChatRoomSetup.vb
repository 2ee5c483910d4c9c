Public Class frmChatRoomSetup

    ''' <summary>
    ''' A new room needs a name no other room has (rooms are joined by name); an edited room comes
    ''' with its name read-only.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If NameTextBox.Text.Trim = String.Empty Then
            MsgBox("Please enter a name for the chat room.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If Not NameTextBox.ReadOnly AndAlso GroupStore.GetGroups().Any(Function(g) g.Name = NameTextBox.Text) Then
            MsgBox("A chat room with this name already exists.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
