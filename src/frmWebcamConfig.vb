''' <summary>
''' Lists the capture drivers numbered 0 to 9 that answer a description request, and keeps each
''' line's driver number in deviceIndexes. It preselects the driver stored in WebCamIndex. OK saves
''' the chosen driver number, or -1 when nothing is selected.
''' </summary>
Public Class frmWebcamConfig

    ' The driver index of each line of DeviceListBox, in list order.
    Private deviceIndexes As New List(Of Integer)

    Private Sub frmWebcamConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DeviceListBox.Items.Clear()
        deviceIndexes.Clear()

        ' The capture API numbers its drivers 0 to 9.
        For i As Integer = 0 To 9
            Dim name As String = Space(80)
            Dim version As String = Space(80)
            If CaptureApi.capGetDriverDescriptionA(CShort(i), name, 80, version, 80) Then
                DeviceListBox.Items.Add(CleanText(name) & " " & CleanText(version))
                deviceIndexes.Add(i)
            End If
        Next

        If deviceIndexes.Count = 0 Then
            InfoLabel.Text = "No webcam was found."
        Else
            ' The stored driver number is mapped back to its list line. The result is -1 when that
            ' driver no longer answers, and the first line is selected instead.
            Dim current As Integer = deviceIndexes.IndexOf(AppHost._settings.WebCamIndex)
            If current >= 0 Then
                DeviceListBox.SelectedIndex = current
            Else
                DeviceListBox.SelectedIndex = 0
            End If
        End If
    End Sub

    ' The API fills fixed-length buffers; cut at the first null and trim the padding.
    Private Function CleanText(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        Dim nullAt As Integer = text.IndexOf(ChrW(0))
        ' For example, "Camera" followed by a null and padding becomes "Camera"; text without a
        ' null is only trimmed.
        If nullAt >= 0 Then text = text.Substring(0, nullAt)
        Return text.Trim
    End Function

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If DeviceListBox.SelectedIndex >= 0 Then
            AppHost._settings.WebCamIndex = deviceIndexes(DeviceListBox.SelectedIndex)
        Else
            ' This case arises when the list is empty, so -1 is stored to mean that no webcam is
            ' chosen.
            AppHost._settings.WebCamIndex = -1
        End If
    End Sub
End Class
