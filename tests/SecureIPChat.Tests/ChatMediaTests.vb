Imports System.IO
Imports System.Threading
Imports SecureIPChat

Public Class ChatFileTests
    Inherits ChatPair

    ''' <summary>The sample file's bytes: the same in both copies.</summary>
    Friend Shared Function Sample(ByVal size As Integer) As Byte()
        ' Dim data(size - 1) makes size elements, because the bound is the last index, so
        ' Sample(200000) gives 200000 bytes. The fixed seed 7 yields the same bytes on every call,
        ' so the copy the guest sends matches the copy checked here.
        Dim data(size - 1) As Byte
        Call New Random(7).NextBytes(data)
        Return data
    End Function

    ''' <summary>A new folder of its own (the file dialog then lists only what is put there).</summary>
    Friend Shared Function NewFolder() As String
        ' GetRandomFileName gives a fresh name under the temp folder, so each call returns an
        ' empty folder that nothing else writes into.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Public Sub FileArrivesWholeInTheChosenFolder()
        Dim folder As String = NewFolder()
        ' The transfer must replace the file of the same name already in the folder. The byte
        ' comparison below fails if the old text stays.
        File.WriteAllText(Path.Combine(folder, "sample.bin"), "an older file of that name")
        ' The name given to Connect matches the ChatPeers scenario whose steps mirror this test:
        ' each line one side sends is the line the other side waits for.
        Connect("SendFile")
        Dim incoming As frmIncomingFileTransfer = WaitForForm(Of frmIncomingFileTransfer)()
        Assert.Equal("[guest] is sending you a File!", incoming.InfoLabel.Text)
        ' 200000 bytes / 1024 = 195.3125, shown with two decimals as 195.31 KB.
        Assert.Equal("Size: 195.31 KB", incoming.FileSizeLabel.Text)
        SetText(incoming.SaveFolderTextBox, folder)
        Click(incoming.AcceptFileButton)

        Shows(host, "Transfer File: sample.bin Completed Successfully.")
        Assert.Equal(Sample(200000), File.ReadAllBytes(Path.Combine(folder, "sample.bin")))
        ' The guest waits on its own Send File button the same way before it reads "got it" and
        ' sends the file a second time.
        WaitUntil(Function() host.SendFileButton.Enabled, "Send File to be usable again")
        Send(host, "got it")
        ' Sent again, into a folder typed in that isn't there yet.
        incoming = WaitForForm(Of frmIncomingFileTransfer)()
        ' The typed folder does not exist yet, so accepting must create it, as the read of
        ' new/sample.bin below checks.
        SetText(incoming.SaveFolderTextBox, Path.Combine(folder, "new"))
        Click(incoming.AcceptFileButton)
        ' Counting matches tells the second completion apart from the first, whose line is still
        ' in the conversation.
        WaitUntil(Function() Text.RegularExpressions.Regex.Matches(host.ConversationBox.Text, "Completed Successfully").Count = 2, "the file sent again")
        Assert.Equal(Sample(200000), File.ReadAllBytes(Path.Combine(folder, "new", "sample.bin")))
        ' The guest pokes with its page button once its second transfer has completed.
        Shows(host, "You were Poked by: guest.")
    End Sub

    <Fact>
    Public Sub DeclinedFileIsNotSent()
        Connect("SendUnwantedFile")
        Dim incoming As frmIncomingFileTransfer = WaitForForm(Of frmIncomingFileTransfer)()
        ' The guest grows unwanted.txt to 3 × 1024³ = 3,221,225,472 bytes, and 3,221,225,472 /
        ' 1024³ = 3.00 GB.
        Assert.Equal("Size: 3.00 GB", incoming.FileSizeLabel.Text)
        Click(incoming.DeclineButton)
        ' The guest shows "host didn't accept the file transfer." for this same decline.
        Shows(host, "Your Declined the Transfer of File: unwanted.txt")
        WaitUntil(Function() host.SendFileButton.Enabled, "Send File to be usable after Decline")
        Send(host, "not wanted")
    End Sub

End Class

Public Class ChatVoiceTests
    Inherits ChatPair

    <Fact>
    Public Sub VoiceFlowsBothWaysUntilStopped()
        ' Played is read through the type and can already hold audio from earlier tests, so only
        ' growth past this count is checked.
        Dim before As Integer = AudioPlayer.Played.Length
        Connect("Voice")
        Click(Ringing(False).AcceptCallButton)
        ' The status must name a byte count other than zero. "-> 0 Bytes" contains "> 0 Bytes" and
        ' is rejected, while "-> 10 Bytes" does not and passes.
        WaitUntil(Function() host.StatusLabel.Text.StartsWith("Receiving Voice Data -> ") AndAlso Not host.StatusLabel.Text.Contains("> 0 Bytes"), "voice played at the host")
        Send(host, "heard you")
        ' The guest stops the call after it sees "heard you".
        Shows(host, "Audio Transfer was stopped by: guest.")
        WaitUntil(Function() host.VoiceButton.Text = "StartVoice", "the host to stop")
        Assert.True(AudioPlayer.Played.Length > before)
        ' Half a second lets audio already received finish playing. The next second must then add
        ' nothing to Played.
        Thread.Sleep(500)
        Dim stopped As Integer = AudioPlayer.Played.Length
        Thread.Sleep(1000)
        Assert.Equal(stopped, AudioPlayer.Played.Length)
    End Sub

    <Fact>
    Public Sub BusyOrDeclinedCallSendsNoVoice()
        Dim before As Integer = AudioPlayer.Played.Length
        Connect("VoiceRefused")
        ' The guest calls twice: the first ring is answered Busy and the second Declined. Each
        ' time, the guest waits for StartVoice to come back before calling again.
        Dim first As frmIncomingCall = Ringing(False)
        Click(first.BusyButton)
        Click(Ringing(False, first).DeclineButton)
        Shows(host, "You Declined the Audio Call.")
        Thread.Sleep(500)
        ' Neither refused call may have played any audio here.
        Assert.Equal(before, AudioPlayer.Played.Length)
    End Sub

End Class

Public Class ChatScreenTests
    Inherits ChatPair

    <Fact>
    Public Sub SharedScreenArrivesAsAPicture()
        Connect("ShareScreen")
        ' The guest shares on "share" while the host's window thread is busy: the share's notice and first picture are read together.
        Send(host, "share")
        ' The guest clicks its Share Screen button as soon as it sees "share", so the share begins
        ' while this three-second block holds the host's window thread.
        OnUi(host, Sub() Thread.Sleep(3000))
        Dim picture As frmPicture = WaitForForm(Of frmPicture)()
        WaitUntil(Function() picture.PictureBox1.Image IsNot Nothing, "the shared screen")
        ' The picture must keep the full size of the primary screen, with no scaling.
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size, picture.PictureBox1.Image.Size)
        Send(host, "seen")
        ' The guest ends sharing after it reads "seen", and the picture window must close with it.
        WaitUntil(Function() Not picture.Visible AndAlso host.ShareScreenButton.Text = "StartScreenShare", "screen sharing to stop")
    End Sub

End Class

Public Class ChatWebcamTests
    Inherits ChatPair

    Friend Shared Function CamFrames(ByVal chat As frmChat) As Boolean
        ' Returns True when any visible webcam window among all open forms shows a remote picture
        ' exactly 640 pixels wide.
        Return OpenForms().OfType(Of frmWebcamShare)().Any(Function(f) f.Visible AndAlso f.pbRemotePicture.Image IsNot Nothing AndAlso f.pbRemotePicture.Image.Width = 640)
    End Function

    Friend Shared Function NoCamWindow() As Boolean
        ' Returns True only when no webcam window is visible, whether none exists or all of them
        ' are hidden.
        Return Not OpenForms().OfType(Of frmWebcamShare)().Any(Function(f) f.Visible)
    End Function

    <Fact>
    Public Sub WebcamPicturesArriveAtBothSides()
        Connect("Webcam")
        ' The video tests pass True to Ringing, while the voice tests pass False.
        Click(Ringing(True).AcceptCallButton)
        WaitUntil(Function() CamFrames(host), "camera frames (640 wide) at the host")
        Send(host, "seen")
        WaitUntil(Function() NoCamWindow() AndAlso host.VideoButton.Text = "StartCamming", "the webcam window to close")
    End Sub

    <Fact>
    Public Sub NoCameraChosenMeansNoVideo()
        ' -1 leaves the host with no camera chosen. The guest's NoWebcam scenario sets the same
        ' value for itself.
        AppHost._settings.WebCamIndex = -1
        Connect("NoWebcam")
        ' The guest cancels its camera choice and so never rings, which is why no incoming call
        ' window may be visible here.
        Shows(host, "no camera here")
        Assert.False(OpenForms().OfType(Of frmIncomingCall)().Any(Function(f) f.Visible))
        Send(host, "go on")

        ' The guest now has a camera, the host none, and it cancels choosing one.
        Click(Ringing(True).AcceptCallButton)
        ' Cancelling the host's own camera choice ends the call on both sides, and no webcam
        ' window remains open.
        Click(WaitForForm(Of frmWebcamConfig)().CancelButton)
        Shows(host, "Your Webcam is Not Configured Correctly in the Application.")
        Assert.True(NoCamWindow())
    End Sub

End Class

Public Class ChatKeysTests
    Inherits ChatPair

    <Fact>
    Public Sub RegeneratedKeysStillReadBothWays()
        Connect("RegenerateKeys")
        ' The guest regenerates its key pair and then sends this line, so the line is read with
        ' the new keys. The reply checks the other direction.
        Shows(host, "after new keys")
        Send(host, "read here too")
    End Sub

End Class

Public Class ChatRawDataTests
    Inherits ChatPair

    <Fact>
    Public Sub TransmittedDataShowsRawTrafficOnlyWhenAgreed()
        AppHost._settings.NoTyping = True ' fewer lines in the raw data
        Connect("RawData")
        ' Clicking the menu item asks first, and answering Yes opens the raw data window.
        OnUi(host, Sub() host.ViewTransmittedDataItem.PerformClick())
        AnswerMessageBox("Yes")
        Dim raw As frmTransmittedData = WaitForForm(Of frmTransmittedData)()
        Shows(host, "plain words")
        Send(host, "more plain words")

        ' Voice while both sides show their raw data, scrolled back by the host's user, who closes it during the call.
        Click(Ringing(False).AcceptCallButton)
        ' The guest starts voice with its own raw window open, so both sides log audio sent and
        ' received.
        WaitUntil(Function() raw.RtbConversation.Text.Contains("RECEIVED:AUDIOTRANSFER: ") AndAlso raw.RtbConversation.Text.Contains("SENDING:AUDIOTRANSFER: "), "voice in the raw data")
        Wheel(raw.RtbConversation, 4, 20)
        ' A second click on the same menu item closes the raw data window during the call.
        OnUi(host, Sub() host.ViewTransmittedDataItem.PerformClick())
        WaitUntil(Function() Not raw.Visible, "the raw data window to close")
        Shows(host, "Audio Transfer was stopped by: guest.")
        ' The words of the earlier messages never appear, as typed, among the raw lines.
        Assert.DoesNotContain("plain words", raw.RtbConversation.Text)

        ' A line given to it as it closed is laid out no more.
        Dim shown As Integer = raw.RtbConversation.TextLength
        ' This line is given after the window closed, so it must not change the text length within
        ' half a second.
        raw.DisplayMessage("RECEIVED:AUDIOTRANSFER: late")
        Threading.Thread.Sleep(500)
        Assert.Equal(shown, raw.RtbConversation.TextLength)
    End Sub

End Class

Partial Public Class ChatPeers

    ''' <summary>Chooses the file in SendFileXThread's open-file dialog (Mono shows it as a CommonDialog+DialogForm).</summary>
    Private Shared Sub SendFile(ByVal guest As frmChat, ByVal file As String)
        Click(guest.SendFileButton)
        ' The dialog is found by its type name, because it is not one of the program's own form
        ' types.
        Dim dialog As Form = WaitForForm(Of Form)(Function(f) f.GetType().Name = "DialogForm")
        ' Of the dialog's combo boxes, the editable one (DropDown rather than DropDownList) takes
        ' the file path.
        SetText(dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown), file)
        Click(dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open"))
    End Sub

    <PeerFact>
    Public Sub SendFile()
        ' The file is written from Sample with the same size, so it matches what the host
        ' compares.
        Dim source As String = Path.Combine(ChatFileTests.NewFolder(), "sample.bin")
        File.WriteAllBytes(source, ChatFileTests.Sample(200000))
        Dim guest As frmChat = Join()
        SendFile(guest, source)
        ChatPair.Shows(guest, "Transfer File: sample.bin Completed Successfully.")
        WaitUntil(Function() guest.SendFileButton.Enabled, "Send File to be usable again")
        ChatPair.Shows(guest, "got it")
        ' The file is sent a second time after "got it", when the host accepts it into a folder
        ' that must be created.
        SendFile(guest, source)
        WaitUntil(Function() Text.RegularExpressions.Regex.Matches(guest.ConversationBox.Text, "Completed Successfully").Count = 2, "the file sent again")
        ' The page button sends the poke that the host waits for.
        Click(guest.btnSendPage)
        ChatPair.Shows(guest, "You Poked: host.")
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub SendUnwantedFile()
        Dim source As String = Path.Combine(ChatFileTests.NewFolder(), "unwanted.txt")
        File.WriteAllText(source, "not wanted")
        ' SetLength grows the file to 3 × 1024³ = 3,221,225,472 bytes. That is more than
        ' Int32.MaxValue (2,147,483,647), so the size does not fit an Integer.
        Using sparse As New FileStream(source, FileMode.Open) ' above 2 GB
            sparse.SetLength(3L * 1024 * 1024 * 1024)
        End Using
        Dim guest As frmChat = Join()
        SendFile(guest, source)
        ChatPair.Shows(guest, "host didn't accept the file transfer.")
        WaitUntil(Function() guest.SendFileButton.Enabled, "Send File to be usable after Decline")
        ' A declined transfer must not leave a "Please Wait" line in the guest's conversation.
        Assert.DoesNotContain("Please Wait", guest.ConversationBox.Text)
        ChatPair.Shows(guest, "not wanted")
        Leave(guest)
    End Sub

    ''' <summary>Calls by voice and waits until voice from the host is played here.</summary>
    Private Shared Sub StartVoice(ByVal guest As frmChat)
        Click(guest.VoiceButton)
        ' The host accepts the ring. The same nonzero-byte rule as on the host side applies here.
        WaitUntil(Function() guest.StatusLabel.Text.StartsWith("Receiving Voice Data -> ") AndAlso Not guest.StatusLabel.Text.Contains("> 0 Bytes"), "voice played at the guest")
        ' Stop must be usable before the caller clicks it to end the call.
        WaitUntil(Function() guest.VoiceButton.Enabled AndAlso guest.VoiceButton.Text = "Stop", "the guest's Stop")
    End Sub

    <PeerFact>
    Public Sub Voice()
        Dim guest As frmChat = Join()
        StartVoice(guest)
        ChatPair.Shows(guest, "heard you")
        ' Clicking Stop here is what the host reports as "Audio Transfer was stopped by: guest."
        Click(guest.VoiceButton)
        WaitUntil(Function() guest.VoiceButton.Text = "StartVoice", "the guest to stop")
        Thread.Sleep(500)
        Dim stopped As Integer = AudioPlayer.Played.Length
        Thread.Sleep(1000)
        ' stopped > 0 proves that audio was played here at all, and the equal count a second later
        ' proves that it ended.
        Assert.True(stopped > 0 AndAlso AudioPlayer.Played.Length = stopped)
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub VoiceRefused()
        Dim guest As frmChat = Join()
        Click(guest.VoiceButton)
        ChatPair.Shows(guest, "(Audio Call Transfer was Busied.)")
        WaitUntil(Function() guest.VoiceButton.Enabled AndAlso guest.VoiceButton.Text = "StartVoice", "StartVoice after Busy")
        Click(guest.VoiceButton)
        ChatPair.Shows(guest, "(Audio Call Transfer was Declined.)")
        WaitUntil(Function() guest.VoiceButton.Enabled AndAlso guest.VoiceButton.Text = "StartVoice", "StartVoice after Decline")
        Thread.Sleep(500)
        ' Played is expected to be empty here, with no earlier count to compare against.
        Assert.Equal(0, AudioPlayer.Played.Length)
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub ShareScreen()
        Dim guest As frmChat = Join()
        ChatPair.Shows(guest, "share")
        ' Sharing starts once "share" has arrived and stops after "seen".
        Click(guest.ShareScreenButton)
        ChatPair.Shows(guest, "seen")
        Click(guest.ShareScreenButton)
        WaitUntil(Function() guest.ShareScreenButton.Text = "StartScreenShare", "screen sharing to stop")
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub Webcam()
        ' -1 makes the first Video click open the camera choice instead of calling.
        AppHost._settings.WebCamIndex = -1
        Dim guest As frmChat = Join()
        Click(guest.VideoButton)
        Dim config As frmWebcamConfig = WaitForForm(Of frmWebcamConfig)()
        ' The test waits until the dialog has selected the offered device before OK is clicked.
        WaitUntil(Function() CStr(config.DeviceListBox.SelectedItem).StartsWith("Stand-in Camera"), "the stand-in camera to be offered")
        Click(config.OkButton)
        WaitUntil(Function() ChatWebcamTests.CamFrames(guest), "camera frames (640 wide) at the guest")
        ' Choosing OK stores the selected device's index, 0, in the settings.
        Assert.Equal(0, AppHost._settings.WebCamIndex)
        ChatPair.Shows(guest, "seen")
        Click(guest.VideoButton)
        WaitUntil(Function() ChatWebcamTests.NoCamWindow() AndAlso guest.VideoButton.Text = "StartCamming", "the webcam window to close")
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub NoWebcam()
        AppHost._settings.WebCamIndex = -1
        Dim guest As frmChat = Join()
        Click(guest.VideoButton)
        Click(WaitForForm(Of frmWebcamConfig)().CancelButton)
        ' A cancelled choice starts no call, so after a second the button still offers
        ' StartCamming.
        Thread.Sleep(1000)
        Assert.Equal("StartCamming", guest.VideoButton.Text)
        ChatPair.Send(guest, "no camera here")
        ChatPair.Shows(guest, "go on")

        ' With index 0 set, the next click calls straight away. The host then cancels its own
        ' camera choice, and this side shows the unusable-webcam notice.
        AppHost._settings.WebCamIndex = 0
        Click(guest.VideoButton)
        ChatPair.Shows(guest, "(Video Call Transfer Not Initiated, Your Webcam is Unusable!)")
        WaitUntil(Function() guest.VideoButton.Enabled AndAlso guest.VideoButton.Text = "StartCamming", "StartCamming after the error")
        Assert.True(ChatWebcamTests.NoCamWindow())
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub RegenerateKeys()
        Dim guest As frmChat = Join()
        Dim old As String = guest.MyKeyPair.Publickey
        OnUi(guest, Sub() guest.RegenerateEncryptionItem.PerformClick())
        ' The test waits for both a new public key and an empty status label, so the exchange
        ' below uses keys whose regeneration has finished.
        WaitUntil(Function() guest.MyKeyPair.Publickey <> old AndAlso guest.StatusLabel.Text = String.Empty, "the regeneration to end")
        ChatPair.Send(guest, "after new keys")
        ChatPair.Shows(guest, "read here too")
        Leave(guest)
    End Sub

    <PeerFact>
    Public Sub RawData()
        AppHost._settings.NoTyping = True
        Dim guest As frmChat = Join()
        OnUi(guest, Sub() guest.ViewTransmittedDataItem.PerformClick())
        ' Answering No must open no raw data window, as the check after one second shows.
        AnswerMessageBox("No")
        Thread.Sleep(1000)
        Assert.False(OpenForms().OfType(Of frmTransmittedData)().Any(Function(f) f.Visible))

        OnUi(guest, Sub() guest.ViewTransmittedDataItem.PerformClick())
        AnswerMessageBox("Yes")
        Dim raw As frmTransmittedData = WaitForForm(Of frmTransmittedData)()
        ChatPair.Send(guest, "plain words")
        ChatPair.Shows(guest, "more plain words")
        ' Text lines appear tagged SENDING:TEXT and RECEIVED:TEXT once both messages have passed.
        WaitUntil(Function() raw.RtbConversation.Text.Contains("SENDING:TEXT: ") AndAlso raw.RtbConversation.Text.Contains("RECEIVED:TEXT: "), "both directions in the raw data")

        StartVoice(guest)
        WaitUntil(Function() raw.RtbConversation.Text.Contains("RECEIVED:AUDIOTRANSFER: ") AndAlso raw.RtbConversation.Text.Contains("SENDING:AUDIOTRANSFER: "), "voice in the raw data")
        ' Three seconds of voice give the host time to scroll its raw window and close it while
        ' the call runs.
        Thread.Sleep(3000)
        Click(guest.VoiceButton)
        Assert.DoesNotContain("plain words", raw.RtbConversation.Text)

        Leave(guest) ' with the raw data open: it closes with the chat, and the copy ends with its last window
        ' Both conditions are waited for, so a raw window left undisposed or any other form still
        ' open keeps the wait going.
        WaitUntil(Function() raw.IsDisposed AndAlso Not OpenForms().Any(), "the copy to end")
    End Sub

End Class
