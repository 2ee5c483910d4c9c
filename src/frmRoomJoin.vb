Public Class frmRoomJoin

    ''' <summary>
    ''' The server's message is shown only when the caller set tbServerDisplay.Text (it then also
    ''' made the window taller by tbServerDisplay.Height + 3): the box takes the top and the rest
    ''' moves down into the added height.
    ''' </summary>
    Private Sub frmRoomJoin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If tbServerDisplay.Text <> String.Empty Then
            Dim shift As Integer = tbServerDisplay.Height + 3
            For Each ctl As Control In Me.Controls
                If ctl IsNot tbServerDisplay Then ctl.Top += shift
            Next
            tbServerDisplay.Visible = True
        End If
        If RoomComboBox.Items.Count > 0 AndAlso RoomComboBox.Text = String.Empty Then RoomComboBox.SelectedIndex = 0
        RoomComboBox.Select()
    End Sub

End Class
