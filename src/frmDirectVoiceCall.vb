Public Class frmDirectVoiceCall

    ''' <summary>
    ''' While True the call is up and its length counts in CallTimeLabel; set False to stop
    ''' counting (the last length stays shown).
    ''' </summary>
    Public blnCountTime As Boolean = False

    Private callWatch As New Stopwatch

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        CallTimer.Enabled = True
    End Sub

    Public Sub New(ByVal ip As String)
        Me.New()
        Me.Text = "Direct Call - " & ip
    End Sub

    Private Sub CallTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CallTimer.Tick
        If blnCountTime Then
            callWatch.Start()
            Dim seconds As Integer = CInt(Math.Floor(callWatch.Elapsed.TotalSeconds))
            CallTimeLabel.Text = (seconds \ 60).ToString("00") & ":" & (seconds Mod 60).ToString("00")
        Else
            callWatch.Stop()
        End If
    End Sub

    ' The owners end the call in their FormClosing handlers; the window just closes.
    Private Sub EndCallButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndCallButton.Click
        Me.Close()
    End Sub

    Private Sub frmDirectVoiceCall_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CallTimer.Enabled = False
    End Sub
End Class
