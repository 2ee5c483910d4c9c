''' <summary>
''' Lets the user list, create, edit, delete and open chat rooms held in GroupStore, using
''' frmChatRoomSetup as a modal dialog for entering room details. LoadList fills ListBox1 from
''' GroupStore.GetGroups in order, and the edit and view handlers depend on that order by using
''' ListBox1.SelectedIndex as a position in GetGroups, while delete passes the selected name
''' instead. Each change is followed by LoadList so the list matches the store.
''' </summary>
Public Class frmManageChatRooms
    Private Sub btnNew_Click(sender As System.Object, e As System.EventArgs) Handles btnNew.Click
        Dim form As New frmChatRoomSetup
        form.Owner = Me
        If form.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Only runs on OK; the current settings nickname is passed alongside the dialog's
            ' name, password and public flag.
            GroupStore.NewChatRoom(form.NameTextBox.Text, form.PasswordTextBox.Text, AppHost._settings.NickName, form.PublicRoomCheckBox.Checked)
            LoadList()
        End If
    End Sub

    Private Sub frmManageChatRooms_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LoadList()
    End Sub


    ''' <summary>
    ''' Clears first so repeated calls leave no duplicate entries, and list positions end up
    ''' matching GetGroups positions.
    ''' </summary>
    Private Sub LoadList()
        ListBox1.Items.Clear()
        For Each chatRoom As Group In GroupStore.GetGroups
            ListBox1.Items.Add(chatRoom.Name)
        Next
    End Sub

    Private Sub btnEdit_Click(sender As System.Object, e As System.EventArgs) Handles btnEdit.Click
        If ListBox1.SelectedIndex >= 0 Then
            Dim form As New frmChatRoomSetup
            form.Owner = Me
            form.NameTextBox.Text = ListBox1.SelectedItem
            ' The name is read-only while editing, so only the public flag and password can
            ' change.
            form.NameTextBox.ReadOnly = True
            form.PublicRoomCheckBox.Checked = GroupStore.GetGroups(ListBox1.SelectedIndex).PublicGroup
            form.PasswordTextBox.Text = GroupStore.GetGroups(ListBox1.SelectedIndex).Password
            If form.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                GroupStore.GetGroups(ListBox1.SelectedIndex).PublicGroup = form.PublicRoomCheckBox.Checked
                GroupStore.GetGroups(ListBox1.SelectedIndex).Password = form.PasswordTextBox.Text
                GroupStore.ChangePassword(GroupStore.GetGroups(ListBox1.SelectedIndex))
            End If
            ' Runs whether or not the dialog was accepted.
            LoadList()
        Else
            MsgBox("Please select a Chat Room to edit.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub btnDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnDelete.Click
        If ListBox1.SelectedIndex >= 0 Then
            GroupStore.DeleteChatRoom(Me.ListBox1.SelectedItem)
            LoadList()
        Else
            MsgBox("Please select a Chat Room to delete.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub btnViewChat_Click(sender As System.Object, e As System.EventArgs) Handles btnViewChat.Click
        If ListBox1.SelectedIndex >= 0 Then
            Dim form As New frmGroupChat
            form.Text = "SecureIPChat - " & GroupStore.GetGroups(ListBox1.SelectedIndex).Name
            form.CurrentGroup = GroupStore.GetGroups(ListBox1.SelectedIndex)
            form.Show()
        Else
            MsgBox("Please select a Chat Room to view.", MsgBoxStyle.Exclamation)
        End If
    End Sub
End Class
