Public Class frmIncomingCall

    ''' <summary>
    ''' Accept closes with OK, Busy with Ignore, Decline (or closing the window) with Cancel.
    ''' </summary>
    Public Sub New(ByVal nick As String, ByVal isVideo As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        If isVideo Then
            Me.Text = "Incoming Video Call"
            CallerLabel.Text = "[" & nick & "] is calling you (video call)."
        Else
            Me.Text = "Incoming Voice Call"
            CallerLabel.Text = "[" & nick & "] is calling you (voice call)."
        End If
    End Sub
End Class
