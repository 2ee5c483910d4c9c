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

    ''' <summary>
    ''' Asserts that the chats run on the thread of owner: Mono's X11 driver keeps one text caret for a
    ''' copy, which a focus move frees and every window thread draws, so a copy's windows live on one thread.
    ''' </summary>
    Friend Shared Sub OnOneThread(ByVal owner As Control, ByVal ParamArray chats As frmChat())
        Dim oneThread As Boolean? = Nothing
        OnUi(owner, Sub() oneThread = Not chats.Any(Function(c) c.InvokeRequired))
        WaitUntil(Function() oneThread.HasValue, "the thread of " & owner.Text)
        Assert.True(oneThread.Value, "a chat runs on a thread of its own")
        Threading.Thread.Sleep(2000) ' the hosts send their cipher settings twice after the hand-over
    End Sub

    ''' <summary>
    ''' Five rounds, as a user uses two chats at once, each chat typed in in turn: click into its message box,
    ''' type half of "to [name] [round].", a line arrives in the other chat (its peer's answer to a line sent
    ''' there), type the rest and Enter; the peer answers "from [name] [round]."; then the wheel in the other chat.
    ''' </summary>
    Friend Shared Sub ChatInTurn(ByVal chats As IList(Of frmChat), ByVal names As String())
        For i As Integer = 1 To 5
            Dim c As Integer = i Mod 2, other As frmChat = chats(1 - c)
            ClickAt(chats(c).MessageToSendBox, New Point(5, 5))
            TypeKeys("to " & names(c) & " ")
            Send(other, "to " & names(1 - c) & " " & i & ".")
            Shows(other, "from " & names(1 - c) & " " & i & ".")
            TypeKeys(i & ".", True)
            Shows(chats(c), "from " & names(c) & " " & i & ".")
            Assert.Equal(String.Empty, other.MessageToSendBox.Text)
            Wheel(other.ConversationBox, 4 + c, 3)
        Next
    End Sub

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

''' <summary>
''' A host with two chats at once (ann and bob, each in a copy of their own), used as its user uses it:
''' clicking and typing in turn in each chat while lines arrive, a message box from a chat, End Server.
''' </summary>
Public Class HostTwoChatsTests
    Inherits ChatPair

    <Fact>
    Public Sub TwoChatsBesideTheServerWindowUntilEndServer()
        Dim server As frmServerOptions = WaitForForm(Of frmServerOptions)()
        Dim boxUp As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()) ' bob types once it is there
        guest = StartPeer("ChatPeers.Pal", AppHost._settings.PortNumber, "ann", boxUp)
        Dim bobsCopy As Process = StartPeer("ChatPeers.Pal", AppHost._settings.PortNumber, "bob", boxUp)
        Dim chats As frmChat() = {WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: ann", 60), WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: bob", 60)}
        Dim closed As Integer = 0
        For Each chat As frmChat In chats
            AddHandler chat.FormClosed, Sub() Threading.Interlocked.Increment(closed)
        Next
        OnOneThread(server, chats)
        ChatInTurn(chats, {"ann", "bob"})

        ' A link the chat cannot open: while its box is up, no lock is held and the other chat goes on.
        Send(chats(0), "see ftp://nowhere")
        Shows(chats(0), "ftp://nowhere")
        Dim link As Point? = Nothing
        OnUi(chats(0), Sub()
                           chats(0).ConversationBox.Update() ' the box finds its links as it paints
                           link = chats(0).ConversationBox.GetPositionFromCharIndex(chats(0).ConversationBox.Text.LastIndexOf("ftp://nowhere") + 3)
                       End Sub)
        WaitUntil(Function() link.HasValue, "the link's place")
        ClickAt(chats(0).ConversationBox, link.Value + New Size(1, 4))
        WaitUntil(Function() OpenForms().Any(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible), "the box")
        IO.File.WriteAllText(boxUp, "")
        Shows(chats(1), "pong 2.")
        Assert.Equal("Unable to Open: ftp://nowhere", HostServicesKit.Answer("OK"))
        Send(chats(1), "stop")
        Shows(chats(1), "done.")

        ' End Server, first answered No: nothing ends; then Yes: each chat closes as a user closes it.
        Click(server.EndButton)
        HostServicesKit.Answer("No")
        Threading.Thread.Sleep(1000)
        Assert.Equal(0, closed)
        Click(server.EndButton)
        HostServicesKit.Answer("Yes")
        WaitUntil(Function() closed = 2 AndAlso Not OpenForms().Any(Function(f) f.Visible), "the host to end")
        PeerPassed(bobsCopy)
    End Sub

End Class

''' <summary>
''' A copy with two chats of its own, used as its user uses it: it joins host h1, then h2 from the chat's
''' "New Chat" (each host a copy of its own), clicks and types in turn in each, and closes them.
''' </summary>
Public Class CopyWithTwoChatsTests
    Implements IDisposable

    Private ReadOnly hosts As New List(Of Process)

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            hosts.ForEach(Sub(h) PeerPassed(h))
        Finally
            CloseAll()
        End Try
    End Sub

    ' Joins the host name, started in a copy of its own, from the setup window.
    Private Function Join(ByVal name As String, ByVal setup As frmSetup) As frmChat
        Dim port As Integer = FreePort()
        hosts.Add(StartPeer("ChatPeers.Host", port, name))
        WaitToListen(port, name & " to listen", 60)
        OnUi(setup, Sub()
                        setup.PortNumberBox.Value = port
                        setup.RemoteHostBox.Text = "127.0.0.1"
                        setup.OkButton.PerformClick()
                    End Sub)
        Return WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: " & name, 60)
    End Function

    <Fact>
    Public Sub NewChatJoinsASecondHostOnTheThreadOfTheFirstChat()
        With AppHost._settings
            .RSAKeySize = 1024 : .NickName = "guest" : .UserPassword = "" : .MyStatus = "" : .SelectedConnectionMode = 0
        End With
        Dim chats As New List(Of frmChat) From {Join("h1", OpenSetup())}
        WaitUntil(Function() chats(0).NewChatButton.Enabled, "the chat to be ready")
        Click(chats(0).NewChatButton)
        chats.Add(Join("h2", WaitForForm(Of frmSetup)()))
        ChatPair.OnOneThread(chats(0), chats(1))
        ChatPair.ChatInTurn(chats, {"h1", "h2"})

        ' Closing one chat leaves the other chatting; closing the last one ends the copy (CloseAll waits).
        Leave(chats(0))
        ChatPair.Send(chats(1), "to h2 6.")
        ChatPair.Shows(chats(1), "from h2 6.")
        Leave(chats(1))
    End Sub

End Class

''' <summary>The guest's side of the 1:1 chat tests, each run in a copy of its own by the test that names it.</summary>
Partial Public Class ChatPeers

    ''' <summary>A host (port and nick in the peer values) that answers each line of its guest until the guest leaves.</summary>
    <PeerFact>
    Public Sub Host()
        Dim name As String = PeerValues()(1)
        With AppHost._settings
            .RSAKeySize = 1024 : .AuthType = "" : .NickName = name : .MyStatus = "" : .UPnP = False
            .PortNumber = CInt(PeerValues()(0))
        End With
        StartFromSetup(True)
        Dim chat As frmChat = WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: guest", 60)
        Dim i As Integer = 1
        WaitUntil(Function()
                      If chat.ConversationBox.Text.Contains("to " & name & " " & i & ".") Then
                          ChatPair.Send(chat, "from " & name & " " & i & ".")
                          i += 1
                      End If
                      Return chat.ConversationBox.Text.Contains("Peer has Disconnected...")
                  End Function, "the guest to leave", 180)
    End Sub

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

    ''' <summary>One of a host's two guests: answers each line; bob then sends, once the host's box is up, until told to stop.</summary>
    <PeerFact>
    Public Sub Pal()
        Dim nick As String = PeerValues()(1)
        Dim chat As frmChat = JoinChat(nick)
        For i As Integer = 1 To 5
            ChatPair.Shows(chat, "to " & nick & " " & i & ".")
            ChatPair.Send(chat, "from " & nick & " " & i & ".")
        Next
        If nick = "bob" Then
            WaitUntil(Function() IO.File.Exists(PeerValues()(2)), "the host's message box", 60)
            For i As Integer = 1 To 200
                ChatPair.Send(chat, "pong " & i & ".")
                If chat.ConversationBox.Text.Contains("stop") Then Exit For
            Next
            ChatPair.Send(chat, "done.") ' once the last pong has gone; the host ends once this arrives
        End If
        ChatPair.Shows(chat, "Peer has Disconnected...")
        WaitUntil(Function() chat.MessageToSendBox.Text = String.Empty, "the last message to be sent")
        Leave(chat)
    End Sub

End Class
