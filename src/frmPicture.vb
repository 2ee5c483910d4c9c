''' <summary>
''' On load, turns off cross-thread call checks for all Windows Forms controls.
''' </summary>
Public Class frmPicture

    Private Sub frmPicture_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
    End Sub

End Class
