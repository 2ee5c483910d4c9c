Public Class frmTransmittedData

    Private Sub frmRemoteConnection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False
    End Sub

    Public Sub DisplayMessage(msg As String)
        If InvokeRequired Then ChatUtilities.RunOnOwnThread(Me, Sub() DisplayMessage(msg)) : Exit Sub

        Dim colour As Color

        ' Connection notices are black, other data green.
        If msg.Contains("connected to:") Then
            colour = Color.Black
        Else
            colour = Color.Green
        End If

        ' Put the caret at the end so the colour and text apply only to the new entry.
        RtbConversation.SelectionStart = RtbConversation.TextLength
        RtbConversation.SelectionColor = colour

        SyncLock ChatUtilities.ScrollLock()
            RtbConversation.SelectedText = vbNewLine & "[" & DateTime.Now.ToShortTimeString & "]: " & msg & vbNewLine

            RtbConversation.ScrollToCaret()
        End SyncLock

    End Sub
End Class
