Public Class frmWebcamShare
  Public ChatWindow As frmChat
  Private camIndex As Integer
  Private hVideo As Integer

  Private Sub frmWebcamShare_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    WebcamStop()
  End Sub


  ''' <summary>
  ''' Opens the camera first, because the preview passes camIndex both as the capture window's name and
  ''' as the message argument.
  ''' </summary>
  Private Sub frmWebcamShare_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

    camIndex = AppHost._settings.WebCamIndex()

    WebcamStart()
  End Sub

  Private Sub WebcamStart()
    On Error Resume Next

    hVideo = CaptureApi.capCreateCaptureWindowA(CStr(camIndex), &H50000000, _
                                0, 0, 640, 480, _
                                pview.Handle.ToInt32, 0)

    ' Only a nonzero reply to this first message leads to the rest of the set-up and the resize.
    ' Otherwise the capture window is destroyed and the preview box is left blank and black.
    If CaptureApi.SendMessage(hVideo, 1034, camIndex, 0) <> 0 Then
      CaptureApi.SendMessage(hVideo, 1077, -1, 0)
      CaptureApi.SendMessage(hVideo, 1076, 66, 0)
      CaptureApi.SendMessage(hVideo, 1074, -1, 0)
      CaptureApi.SetWindowPos(hVideo, 1, 0, 0, pview.Width, pview.Height, 6)

    Else
      CaptureApi.DestroyWindow(hVideo)
      pview.Image = Nothing
      pview.SizeMode = PictureBoxSizeMode.StretchImage
      pview.BackColor = Color.Black
      pview.BackgroundImage = Nothing
      pview.BackgroundImageLayout = ImageLayout.None
      pview.Refresh()

    End If

  End Sub

  ''' <summary>
  ''' Errors are ignored, so this also runs quietly after a failed start.
  ''' </summary>
  Private Sub WebcamStop()
    On Error Resume Next
    CaptureApi.SendMessage(hVideo, 1035, camIndex, 0)
    CaptureApi.DestroyWindow(hVideo)
    pview.Image = Nothing
    pview.SizeMode = PictureBoxSizeMode.StretchImage
    pview.BackColor = Color.Black
    pview.BackgroundImage = Nothing
    pview.BackgroundImageLayout = ImageLayout.None
    pview.Refresh()

  End Sub

  Public Function GetWebcamImage() As Image
    On Error Resume Next
    Dim retimg As Image = Nothing

    ' The capture window and the clipboard are used on this window's thread; a caller on another
    ' thread waits for the frame, at most 5 seconds (the window may be closing).
    If InvokeRequired Then
      Dim asked As IAsyncResult = BeginInvoke(New Func(Of Image)(AddressOf GetWebcamImage))
      If asked.AsyncWaitHandle.WaitOne(5000) Then retimg = EndInvoke(asked)
      Return retimg
    End If

    Dim ClipImage As System.Windows.Forms.IDataObject

    ' The frame is read back through the clipboard. Nothing is returned when no bitmap is there.
    CaptureApi.SendMessage(hVideo, 1054, 0, 0)

    ClipImage = Clipboard.GetDataObject


    If (ClipImage.GetDataPresent(GetType(System.Drawing.Bitmap))) Then

      retimg = ClipImage.GetData(GetType(System.Drawing.Bitmap))

    End If

    ClipImage = Nothing
    Return retimg
  End Function

End Class
