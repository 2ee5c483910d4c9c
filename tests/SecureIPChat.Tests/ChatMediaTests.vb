Imports System.IO
Imports System.Threading
Imports SecureIPChat
' One test per class, and one file dialog per test: each class runs in a process of its own, and
' under Mono a second chat joined in one process, or a second file dialog, can crash it (the
' text caret left behind by the first one's windows is freed twice).

''' <summary>A host and a joiner ("guest") in a 1:1 chat, joined as ChatTests joins them, with "Flash" ticked.</summary>
Public MustInherit Class ChatPair
    Implements IDisposable

    Protected guest As frmChat, host As frmChat

    Protected Sub New(Optional ByVal noTyping As Boolean = False)
        AppHost._settings.NoTyping = noTyping
        AppHost._settings.RSAKeySize = 1024
        AppHost._settings.AuthType = String.Empty
        AppHost._settings.NickName = "host"
        AppHost._settings.MyStatus = String.Empty
        AppHost._settings.DoFlash = True ' every notice below also calls the FlashWindowEx stand-in
        AppHost._settings.WebCamIndex = 0
        StartHost()
        Dim chat As frmChat() = ChatTests.Connect()
        guest = chat(0) : host = chat(1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The guest leaves first, so what the host shows for it is on screen before CloseAll closes it.
        Try
            OnUi(guest, Sub() guest.Close())
            WaitUntil(Function() host.Text.EndsWith("(Disconnected)"), "the host to see the guest leave")
            Thread.Sleep(1000)
        Finally
            Try
                CloseAll()
            Catch ex As InvalidOperationException ' a window (the host's) went away while CloseAll was at it
                CloseAll()
            End Try
        End Try
    End Sub

    Protected Shared Sub Shows(ByVal chat As frmChat, ByVal text As String)
        WaitUntil(Function() chat.ConversationBox.Text.Contains(text), """" & text & """ in " & chat.Text)
    End Sub

    ''' <summary>Presses a dialog's button as a mouse click does, focus first (so Mono tears no text caret down as it closes).</summary>
    Protected Shared Sub Press(ByVal button As Button)
        OnUi(button, Sub() button.Focus())
        WaitUntil(Function() button.Focused, "the focus on " & button.Text)
        Thread.Sleep(300)
        Click(button)
    End Sub

    Protected Shared Function Ringing(ByVal video As Boolean) As frmIncomingCall
        Return WaitForForm(Of frmIncomingCall)(Function(f) f.Text = If(video, "Incoming Video Call", "Incoming Voice Call"))
    End Function

End Class

Public Class ChatFileTests
    Inherits ChatPair

    ''' <summary>Chooses the file in SendFileXThread's open-file dialog (Mono shows it as a CommonDialog+DialogForm).</summary>
    Friend Shared Sub ChooseFile(ByVal path As String)
        Dim dialog As Form = WaitForForm(Of Form)(Function(f) f.GetType().Name = "DialogForm")
        SetText(dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown), path)
        Press(dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open"))
    End Sub

    ''' <summary>A new folder of its own (the file dialog then lists only what is put there).</summary>
    Friend Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Public Sub FileArrivesWholeInTheChosenFolder()
        Dim folder As String = NewFolder(), source As String = Path.Combine(NewFolder(), "sample.bin")
        Dim data(19999) As Byte
        Call New Random(7).NextBytes(data)
        File.WriteAllBytes(source, data)

        Click(guest.SendFileButton)
        ChooseFile(source)
        Dim incoming As frmIncomingFileTransfer = WaitForForm(Of frmIncomingFileTransfer)()
        Assert.Equal("[guest] is sending you a File!", incoming.GetInfoLabel.Text)
        Assert.Equal("Size: 19.53 KB", incoming.FileSizeLabel.Text)
        SetText(incoming.SaveFolderTextBox, folder)
        Press(incoming.AcceptFileButton)

        Shows(host, "Transfer File: sample.bin Completed Successfully.")
        Shows(guest, "Transfer File: sample.bin Completed Successfully.")
        Assert.Equal(data, File.ReadAllBytes(Path.Combine(folder, "sample.bin")))
        WaitUntil(Function() guest.SendFileButton.Enabled AndAlso host.SendFileButton.Enabled, "Send File to be usable again")

        Click(guest.btnSendPage)
        Shows(host, "You were Poked by: guest.")
    End Sub

End Class

Public Class ChatFileDeclineTests
    Inherits ChatPair

    <Fact>
    Public Sub DeclinedFileIsNotSent()
        Dim source As String = Path.Combine(ChatFileTests.NewFolder(), "unwanted.txt")
        File.WriteAllText(source, "not wanted")
        Click(guest.SendFileButton)
        ChatFileTests.ChooseFile(source)
        Press(WaitForForm(Of frmIncomingFileTransfer)().DeclineButton)
        Shows(guest, "host didn't accept the file transfer.")
        Shows(host, "Your Declined the Transfer of File: unwanted.txt")
        WaitUntil(Function() guest.SendFileButton.Enabled AndAlso host.SendFileButton.Enabled, "Send File to be usable after Decline")
        Assert.DoesNotContain("Please Wait", guest.ConversationBox.Text)
    End Sub

End Class

Public Class ChatVoiceTests
    Inherits ChatPair

    <Fact>
    Public Sub VoiceFlowsBothWaysUntilStopped()
        Dim before As Integer = AudioPlayer.Played.Length
        Click(guest.VoiceButton)
        Click(Ringing(False).AcceptCallButton)
        For Each side As frmChat In {guest, host}
            WaitUntil(Function() side.StatusLabel.Text.StartsWith("Receiving Voice Data -> ") AndAlso Not side.StatusLabel.Text.Contains("> 0 Bytes"), "voice played at " & side.Text)
        Next
        Assert.True(AudioPlayer.Played.Length > before)

        WaitUntil(Function() guest.VoiceButton.Enabled AndAlso guest.VoiceButton.Text = "Stop", "the guest's Stop")
        Click(guest.VoiceButton)
        Shows(host, "Audio Transfer was stopped by: guest.")
        WaitUntil(Function() host.VoiceButton.Text = "StartVoice" AndAlso guest.VoiceButton.Text = "StartVoice", "both sides to stop")
        Thread.Sleep(500)
        Dim stopped As Integer = AudioPlayer.Played.Length
        Thread.Sleep(1000)
        Assert.Equal(stopped, AudioPlayer.Played.Length)
    End Sub

End Class

Public Class ChatVoiceRefusedTests
    Inherits ChatPair

    <Fact>
    Public Sub BusyOrDeclinedCallSendsNoVoice()
        Dim before As Integer = AudioPlayer.Played.Length
        Click(guest.VoiceButton)
        Click(Ringing(False).BusyButton)
        Shows(guest, "(Audio Call Transfer was Busied.)")
        WaitUntil(Function() guest.VoiceButton.Enabled AndAlso guest.VoiceButton.Text = "StartVoice", "StartVoice after Busy")

        Click(guest.VoiceButton)
        Click(Ringing(False).DeclineButton)
        Shows(guest, "(Audio Call Transfer was Declined.)")
        WaitUntil(Function() guest.VoiceButton.Enabled AndAlso guest.VoiceButton.Text = "StartVoice", "StartVoice after Decline")
        Thread.Sleep(500)
        Assert.Equal(before, AudioPlayer.Played.Length)
    End Sub

End Class

Public Class ChatScreenTests
    Inherits ChatPair

    <Fact>
    Public Sub SharedScreenArrivesAsAPicture()
        Click(guest.ShareScreenButton)
        Dim picture As frmPicture = WaitForForm(Of frmPicture)()
        WaitUntil(Function() picture.PictureBox1.Image IsNot Nothing, "the shared screen")
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size, picture.PictureBox1.Image.Size)
        Click(guest.ShareScreenButton)
        WaitUntil(Function() Not picture.Visible AndAlso host.ShareScreenButton.Text = "StartScreenShare", "screen sharing to stop")
    End Sub

End Class

Public Class ChatWebcamTests
    Inherits ChatPair

    <Fact>
    Public Sub WebcamPicturesArriveAtBothSides()
        AppHost._settings.WebCamIndex = -1
        Click(guest.VideoButton)
        Dim config As frmWebcamConfig = WaitForForm(Of frmWebcamConfig)()
        WaitUntil(Function() CStr(config.DeviceListBox.SelectedItem).StartsWith("Stand-in Camera"), "the stand-in camera to be offered")
        Click(config.OkButton)
        Click(Ringing(True).AcceptCallButton)
        WaitUntil(Function() OpenForms().OfType(Of frmWebcamShare)().Count(Function(f) f.Visible AndAlso f.pbRemotePicture.Image IsNot Nothing AndAlso f.pbRemotePicture.Image.Width = 640) = 2, "camera frames (640 wide) at both sides")
        Assert.Equal(0, AppHost._settings.WebCamIndex)

        Click(guest.VideoButton)
        WaitUntil(Function() Not OpenForms().OfType(Of frmWebcamShare)().Any(Function(f) f.Visible), "the webcam windows to close")
        WaitUntil(Function() host.VideoButton.Text = "StartCamming" AndAlso guest.VideoButton.Text = "StartCamming", "StartCamming again")
    End Sub

End Class

Public Class ChatNoWebcamTests
    Inherits ChatPair

    <Fact>
    Public Sub NoCameraChosenMeansNoVideo()
        AppHost._settings.WebCamIndex = -1
        Click(guest.VideoButton)
        Click(WaitForForm(Of frmWebcamConfig)().CancelButton)
        Thread.Sleep(1000)
        Assert.False(OpenForms().OfType(Of frmIncomingCall)().Any(Function(f) f.Visible))
        Assert.Equal("StartCamming", guest.VideoButton.Text)

        ' The callee has no camera set (the setting is shared in this process) and cancels choosing one.
        AppHost._settings.WebCamIndex = 0
        Click(guest.VideoButton)
        Dim incoming As frmIncomingCall = Ringing(True)
        AppHost._settings.WebCamIndex = -1
        Click(incoming.AcceptCallButton)
        Click(WaitForForm(Of frmWebcamConfig)().CancelButton)
        Shows(guest, "(Video Call Transfer Not Initiated, Your Webcam is Unusable!)")
        Shows(host, "Your Webcam is Not Configured Correctly in the Application.")
        WaitUntil(Function() guest.VideoButton.Enabled AndAlso guest.VideoButton.Text = "StartCamming", "StartCamming after the error")
        Assert.False(OpenForms().OfType(Of frmWebcamShare)().Any(Function(f) f.Visible))
    End Sub

End Class

Public Class ChatKeysTests
    Inherits ChatPair

    <Fact>
    Public Sub RegeneratedKeysStillReadBothWays()
        Dim old As String = guest.MyKeyPair.Publickey
        OnUi(guest, Sub() guest.RegenerateEncryptionItem.PerformClick())
        WaitUntil(Function() guest.MyKeyPair.Publickey <> old AndAlso host.OtherSidePublicKey = guest.MyKeyPair.Publickey, "the new key at the host")
        WaitUntil(Function() guest.StatusLabel.Text = String.Empty, "the regeneration to end")
        ChatTests.Send(guest, "after new keys")
        Shows(host, "after new keys")
        ChatTests.Send(host, "read here too")
        Shows(guest, "read here too")
    End Sub

End Class

Public Class ChatRawDataTests
    Inherits ChatPair

    Public Sub New()
        MyBase.New(noTyping:=True) ' fewer lines written into the raw data box from other threads
    End Sub

    <Fact>
    Public Sub TransmittedDataShowsRawTrafficOnlyWhenAgreed()
        OnUi(guest, Sub() guest.ViewTransmittedDataItem.PerformClick())
        AnswerMessageBox("No")
        Thread.Sleep(1000)
        Assert.False(OpenForms().OfType(Of frmTransmittedData)().Any(Function(f) f.Visible))

        OnUi(guest, Sub() guest.ViewTransmittedDataItem.PerformClick())
        AnswerMessageBox("Yes")
        Dim raw As frmTransmittedData = WaitForForm(Of frmTransmittedData)()
        ChatTests.Send(guest, "plain words")
        Shows(host, "plain words")
        ChatTests.Send(host, "more plain words")
        Shows(guest, "more plain words")
        WaitUntil(Function() raw.RtbConversation.Text.Contains("SENDING:TEXT: ") AndAlso raw.RtbConversation.Text.Contains("RECEIVED:TEXT: "), "both directions in the raw data")
        Assert.DoesNotContain("plain words", raw.RtbConversation.Text)

        OnUi(guest, Sub() guest.ViewTransmittedDataItem.PerformClick()) ' the item closes the raw data again
        WaitUntil(Function() Not raw.Visible, "the raw data window to close")
    End Sub

End Class
