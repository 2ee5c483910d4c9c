Imports SecureIPChat

''' <summary>
''' The host's side of a 1:1 chat with a joiner ("guest") that runs in a copy of its own, as two users
''' run the program: the guest's side of each test is the ChatPeers test that the host's side names.
''' </summary>
Public MustInherit Class ChatPair
    Implements IDisposable

    Protected guest As Process, host As frmChat

    Protected Sub New()
        With AppHost._settings
            .RSAKeySize = 1024
            .AuthType = String.Empty
            .NickName = "host"
            .MyStatus = String.Empty
            .DoFlash = True ' every notice also calls the FlashWindowEx stand-in
            .WebCamIndex = 0
        End With
        StartHost()
    End Sub

    ''' <summary>Starts the guest's copy running ChatPeers.[peer]; waits until the host's chat window knows it.</summary>
    Protected Sub Connect(ByVal peer As String, ByVal ParamArray values() As Object)
        guest = StartPeer("ChatPeers." & peer, {CObj(AppHost._settings.PortNumber)}.Concat(values).ToArray())
        host = WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: guest", 60)
        Threading.Thread.Sleep(2000) ' the host sends its cipher settings twice after the hand-over
    End Sub

    ''' <summary>The guest's side must pass too; then the host closes what is left.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If guest IsNot Nothing Then PeerPassed(guest)
        Finally
            CloseAll()
        End Try
    End Sub

    Friend Shared Sub Send(ByVal from As frmChat, ByVal text As String)
        WaitUntil(Function() from.SendMessageButton.Enabled AndAlso from.MessageToSendBox.Text = String.Empty, "the last message to be sent")
        SetText(from.MessageToSendBox, text)
        Click(from.SendMessageButton)
    End Sub

    Friend Shared Sub Shows(ByVal chat As frmChat, ByVal text As String)
        WaitUntil(Function() chat.ConversationBox.Text.Contains(text), """" & text & """ in " & chat.Text)
    End Sub

    ''' <summary>True once the conversation box (default size) has scrolled off its first line.</summary>
    Friend Shared Function Scrolled(ByVal chat As frmChat) As Boolean
        Return chat.ConversationBox.GetCharIndexFromPosition(Point.Empty) > 0
    End Function

    Friend Shared Function Ringing(ByVal video As Boolean, Optional ByVal previous As Form = Nothing) As frmIncomingCall
        Return WaitForForm(Of frmIncomingCall)(Function(f) f IsNot previous AndAlso f.Text = If(video, "Incoming Video Call", "Incoming Voice Call"))
    End Function

End Class

Public Class ChatTests
    Inherits ChatPair

    <Fact>
    Public Sub ChatBothWaysWithTypingPokeStatusAndDisconnect()
        Connect("Chat")
        ' Enough lines both ways for both conversation boxes to scroll, while the host's user scrolls back.
        For i As Integer = 1 To 10
            Shows(host, "hello host " & i & ".")
            Wheel(host.ConversationBox, 4 + i Mod 2, 6)
            Send(host, "hello guest " & i & ".")
        Next
        WaitUntil(Function() host.StatusLabel.Text.StartsWith("Typing: "), "typing notice")
        Shows(host, "You were Poked by: guest.")
        Assert.True(Scrolled(host))

        AppHost._settings.MyStatus = "away"
        AppHost.CloseOpenForms()
        WaitUntil(Function() host.Text.EndsWith("(Disconnected)") AndAlso host.ConversationBox.Text.Contains("Peer has Disconnected..."), "disconnect notice")
    End Sub

End Class

''' <summary>The guest's side of the 1:1 chat tests, each run in a copy of its own by the test that names it.</summary>
Partial Public Class ChatPeers

    ''' <summary>Joins as "guest" with "Flash" ticked, as the setup window's Join does.</summary>
    Private Shared Function Join() As frmChat
        AppHost._settings.DoFlash = True
        Return JoinChat("guest")
    End Function

    <PeerFact>
    Public Sub Chat()
        Dim guest As frmChat = Join()
        For i As Integer = 1 To 10
            ChatPair.Send(guest, "hello host " & i & ".")
            ChatPair.Shows(guest, "hello guest " & i & ".")
        Next
        Assert.True(ChatPair.Scrolled(guest))
        SetText(guest.MessageToSendBox, "typ")
        Click(guest.btnSendPage)
        ChatPair.Shows(guest, "host has Changed Their Status to: away")
        Leave(guest)
    End Sub

End Class
