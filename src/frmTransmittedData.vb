Public Class frmTransmittedData

    ' What DisplayMessage is given, from any thread, waits here for ShowTimer to show it on this
    ' window's thread (the chat window's, which a host's other windows share). Under Mono the box takes
    ' about a tenth of a second to lay out a line of raw voice data, longer as it fills, and a call
    ' brings ten a second each way: each tick shows what it can in a twentieth of a second, and the next
    ' waits three times as long as it took, so that the other windows stay usable while this one catches up.
    Private ReadOnly waiting As New Queue(Of String)
    Private WithEvents ShowTimer As New Timer With {.Interval = 50}

    Private Sub frmTransmittedData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False
        ShowTimer.Start()
    End Sub

    ' ShowTimer is not one of the window's components: closing the window ends it and drops what waits.
    Private Sub frmTransmittedData_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ShowTimer.Dispose()
        SyncLock waiting
            waiting.Clear()
        End SyncLock
    End Sub

    Public Sub DisplayMessage(msg As String)
        SyncLock waiting
            waiting.Enqueue("[" & DateTime.Now.ToShortTimeString & "]: " & msg) ' stamped as it is sent or received
        End SyncLock
    End Sub

    Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
        Dim tickStart As Date = Date.Now
        Do While Date.Now < tickStart.AddMilliseconds(50)
            Dim msg As String
            SyncLock waiting
                If waiting.Count = 0 Then Exit Do
                msg = waiting.Dequeue()
            End SyncLock
            ShowMessage(msg)
        Loop
        ShowTimer.Interval = Math.Max(50, CInt(3 * (Date.Now - tickStart).TotalMilliseconds))
    End Sub

    Private Sub ShowMessage(msg As String)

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

        RtbConversation.SelectedText = vbNewLine & msg & vbNewLine

        RtbConversation.ScrollToCaret()

    End Sub
End Class
