Imports System.Reflection
Imports SecureIPChat

Friend NotInheritable Class HostServicesKit

    ''' <summary>
    ''' Stores the settings that the setup window will show before anything starts, so each test
    ''' begins with the same nick, 1024-bit keys, an empty auth type and status, and UPnP off. When
    ''' host is False, only the program and its setup window start, and the test starts the host
    ''' itself later. HostToolsTests does this, some of its tests after turning UPnP on.
    ''' </summary>
    Public Shared Sub Start(ByVal nick As String, Optional ByVal host As Boolean = True)
        With AppHost._settings
            .RSAKeySize = 1024 : .AuthType = "" : .NickName = nick : .MyStatus = "" : .UPnP = False
        End With
        If host Then StartHost() Else EnsureStarted()
    End Sub

    ''' <summary>CloseAll, after the other windows close one at a time, the newest (a modal one) first.</summary>
    Public Shared Sub EndHost()
        ' The server options window is kept out of the loop. CloseAll closes it and also exits the
        ' tray listener context's thread.
        Dim server As frmServerOptions = OpenForms().OfType(Of frmServerOptions)().FirstOrDefault()
        ' Reverse takes the open forms newest first. OnUi only posts each close, so the wait after
        ' each post is what keeps a modal dialog closing before the window beneath it.
        For Each f As Form In OpenForms().Where(Function(w) w.Visible AndAlso w IsNot server).Reverse()
            OnUi(f, Sub() f.Close())
            WaitUntil(Function() Not f.Visible, "windows to close")
        Next
        CloseAll()
    End Sub

    ''' <summary>AnswerMessageBox, returning the box's message.</summary>
    Public Shared Function Answer(ByVal button As String) As String
        ' Unlike AnswerMessageBox, which returns the title and every control's text joined by " |
        ' ", this returns only the box's message. It reads the message from the private
        ' msgbox_text field of the message box form.
        Dim box As Form = Nothing
        WaitUntil(Function()
                      box = OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
                      Return box IsNot Nothing
                  End Function, "a message box")
        ' The message is read before the button click is posted, while the box is still showing.
        Dim text As String = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        AnswerMessageBox(button)
        ' Waiting for the box to hide means a later Answer or AnswerMessageBox call cannot pick up
        ' this same box again.
        WaitUntil(Function() Not box.Visible, "the box to close")
        Return text
    End Function

End Class

''' <summary>A voice call client (ChatSession, mode 1) calling the host.</summary>
Public Class VoiceCallTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own host, started with the
    ''' nick "caller", and Dispose ends it afterwards.
    ''' </summary>
    Public Sub New()
        HostServicesKit.Start("caller")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServicesKit.EndHost()
    End Sub

    ''' <summary>
    ''' Dial sets these three fields, and the test that called it uses them.
    ''' </summary>
    Private session As ChatSession, caller As frmDirectVoiceCall, ring As frmIncomingCall

    ''' <summary>Calls as StartByMode does in mode 1, on the program's thread.</summary>
    Private Sub Dial()
        ' The server options window only lends its thread, so the session is built on the
        ' program's thread as the program itself would build it.
        OnUi(WaitForForm(Of frmServerOptions)(), Sub() session = New ChatSession("127.0.0.1"))
        ' Both ends run in this one process, so two direct call windows will exist. The caller's
        ' window is the one whose title carries the dialled address.
        caller = WaitForForm(Of frmDirectVoiceCall)(Function(f) f.Text.StartsWith("Direct Call - 127.0.0.1"))
        ring = WaitForForm(Of frmIncomingCall)()
        ' Caller and host share one process and one nick, so the host's ring shows the nick set in
        ' Start.
        Assert.StartsWith("[caller] is calling", ring.CallerLabel.Text)
    End Sub

    <Fact>
    Public Sub AcceptedCallCountsCarriesAudioBothWaysAndHangUpEndsIt()
        Dial()
        Click(ring.AcceptCallButton)
        ' Once the call is accepted, the host's call window is the one direct call window that is
        ' not the caller's.
        Dim host As frmDirectVoiceCall = WaitForForm(Of frmDirectVoiceCall)(Function(f) f IsNot caller)
        WaitUntil(Function() caller.CallStateLabel.Text = "Call Accepted" AndAlso caller.CallTimeLabel.Text <> "00:00" AndAlso host.CallTimeLabel.Text <> "00:00", "both call times")

        ' One speaker: the caller counts what it played, the rest is the host's.
        Dim heard As Func(Of Integer) = Function() CInt(GetType(ChatSession).GetField("totalBytes", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(session))
        ' The baselines are taken after both call times have moved, so audio from before this
        ' point is not counted.
        Dim played0 As Integer = AudioPlayer.Played.Length, heard0 As Integer = heard()
        ' The first term is the caller's growth, and the second is the host's share of the shared
        ' player. For example, if Played grew by 20000 bytes and totalBytes by 9000, the host
        ' played 11000, and both counts are above 8000.
        WaitUntil(Function() heard() - heard0 > 8000 AndAlso AudioPlayer.Played.Length - played0 - (heard() - heard0) > 8000, "audio both ways")

        ' Closing the caller's window ends the call and the caller; both microphones stop.
        OnUi(caller, Sub() caller.Close())
        ' Closing the caller's window must hide the host's window and dispose the caller's window.
        WaitUntil(Function() Not host.Visible AndAlso caller.IsDisposed, "the call to end")
        ' Audio already queued is given half a second to play out. After that, the shared player
        ' must not grow at all over the next 1.5 seconds.
        Threading.Thread.Sleep(500)
        Dim played1 As Integer = AudioPlayer.Played.Length
        Threading.Thread.Sleep(1500)
        Assert.Equal(played1, AudioPlayer.Played.Length)
    End Sub

    <Fact>
    Public Sub HostHangingUpEndsTheCaller()
        Dial()
        Click(ring.AcceptCallButton)
        Dim host As frmDirectVoiceCall = WaitForForm(Of frmDirectVoiceCall)(Function(f) f IsNot caller)
        WaitUntil(Function() caller.CallTimeLabel.Text <> "00:00", "the caller's call time")
        Dim closed As Boolean = False ' as a window is closed, so that the copy ends with its last window
        ' The handler is attached before the host hangs up, so the caller's close cannot happen
        ' before it is being watched.
        AddHandler caller.FormClosed, Sub() closed = True
        Click(host.EndCallButton)
        WaitUntil(Function() closed AndAlso Not host.Visible AndAlso caller.IsDisposed, "the caller to close")
    End Sub

    <Fact>
    Public Sub DeclinedCallIsToldToTheCallerAndCarriesNoAudio()
        Dial()
        Dim played0 As Integer = AudioPlayer.Played.Length
        Click(ring.DeclineButton)
        ' The refusal names the host's nick, which is "caller" because both sides share one
        ' process.
        WaitUntil(Function() caller.CallStateLabel.Text = "caller denied your request.", "the refusal")
        ' A second's wait gives any late audio or timer tick a chance to show before the check.
        Threading.Thread.Sleep(1000)
        Assert.True(caller.CallTimeLabel.Text = "00:00" AndAlso AudioPlayer.Played.Length = played0)
        ' Only the caller's call window is visible; declining opened no call window on the host's
        ' side.
        Assert.Single(OpenForms().OfType(Of frmDirectVoiceCall)().Where(Function(f) f.Visible))
    End Sub

End Class

''' <summary>The host's chat rooms and room clients (ChatClientContext, mode 2).</summary>
Public Class ChatRoomTests
    Implements IDisposable

    Public Sub New()
        ' "host" is the owner nick written into each line of rooms.txt.
        HostServicesKit.Start("host")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServicesKit.EndHost()
    End Sub

    Private Shared Function OpenRooms() As frmManageChatRooms
        Click(WaitForForm(Of frmServerOptions)().ManageRoomsButton)
        Return WaitForForm(Of frmManageChatRooms)()
    End Function

    ''' <summary>
    ''' An empty name leaves the name box untouched, which is what editing needs, since the box is
    ''' read-only there. The password is always set. Waiting for the setup window to hide keeps the
    ''' next search for a setup window from finding this one.
    ''' </summary>
    Private Shared Sub FillSetup(ByVal name As String, ByVal password As String, ByVal isPublic As Boolean)
        Dim setup As frmChatRoomSetup = WaitForForm(Of frmChatRoomSetup)()
        If name <> "" Then SetText(setup.NameTextBox, name)
        SetText(setup.PasswordTextBox, password)
        OnUi(setup, Sub() setup.PublicRoomCheckBox.Checked = isPublic)
        Click(setup.OkButton)
        WaitUntil(Function() Not setup.Visible, "the setup to close")
    End Sub

    ''' <summary>
    ''' The list item is chosen by its text on the window's thread before the button is clicked.
    ''' </summary>
    Private Shared Sub Pick(ByVal rooms As frmManageChatRooms, ByVal name As String, ByVal button As Button)
        OnUi(rooms, Sub() rooms.ListBox1.SelectedItem = name)
        Click(button)
    End Sub

    Private Shared Sub Shut(ByVal form As Form)
        OnUi(form, Sub() form.Close())
        WaitUntil(Function() Not form.Visible, form.Text & " to close")
    End Sub

    <Fact>
    Public Sub RoomsAreCreatedEditedDeletedAndSurviveAReload()
        Dim rooms As frmManageChatRooms = OpenRooms()
        ' Each password is the room name followed by "1", and "secret" is the only room that is
        ' not public.
        For Each room As String In {"lobby", "secret", "tmp"}
            Click(rooms.btnNew)
            FillSetup(room, room & "1", room <> "secret")
            WaitUntil(Function() rooms.ListBox1.Items.Contains(room), room & " listed")
        Next

        Pick(rooms, "secret", rooms.btnEdit)
        Dim edit As frmChatRoomSetup = WaitForForm(Of frmChatRoomSetup)()
        ' The edit window must show the stored values for "secret", with its name box read-only.
        Assert.True(edit.NameTextBox.Text = "secret" AndAlso edit.NameTextBox.ReadOnly AndAlso edit.PasswordTextBox.Text = "secret1" AndAlso Not edit.PublicRoomCheckBox.Checked)
        ' The edit keeps the name, changes the password to "s2" and makes the room public.
        FillSetup("", "s2", True)
        Pick(rooms, "tmp", rooms.btnDelete)
        WaitUntil(Function() Not rooms.ListBox1.Items.Contains("tmp"), "tmp to go")
        Shut(rooms)

        ' Each room is stored on one line as tab-separated fields: name, password, owner and
        ' public flag.
        Dim lines As String() = IO.File.ReadAllLines(IO.Path.Combine(AppHost._accounts.DataFolder, "rooms.txt"))
        Assert.Contains(String.Join(vbTab, "lobby", "lobby1", "host", "True"), lines)
        Assert.Contains(String.Join(vbTab, "secret", "s2", "host", "True"), lines)
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("tmp"))

        ' A fresh read of the file, as a new run of the host makes.
        GetType(GroupStore).GetField("_groups", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        ' With the cached list cleared, GroupStore has to read rooms.txt again when the rooms
        ' window opens.
        rooms = OpenRooms()
        WaitUntil(Function() rooms.ListBox1.Items.Contains("lobby") AndAlso rooms.ListBox1.Items.Contains("secret"), "the reloaded list")
        Dim secret As Group = GroupStore.GetGroups().Find(Function(g) g.Name = "secret")
        Assert.True(secret.Password = "s2" AndAlso secret.PublicGroup AndAlso Not rooms.ListBox1.Items.Contains("tmp"))
    End Sub

    Friend Shared Sub Say(ByVal chat As frmGroupChat, ByVal text As String)
        SetText(chat.MessageTextBox, text)
        Click(chat.SendButton)
    End Sub

    Friend Shared Function Shows(ByVal text As String, ByVal ParamArray chats As frmGroupChat()) As Boolean
        ' Returns True only when every given view contains the text. With no views at all, All
        ' returns True.
        Return chats.All(Function(c) c.ConversationBox.Text.Contains(text))
    End Function

    ''' <summary>Room clients ann and bob each run in a copy of their own (RoomPeers), as users run them.</summary>
    <Fact>
    Public Sub RoomClientsJoinChatWithTheHostAndAreToldWhoLeaves()
        GroupStore.NewChatRoom("hall", "open", "host", True)
        ' "vault" is private, so the room list in Ann's join dialog must leave it out.
        GroupStore.NewChatRoom("vault", "v", "host", False)
        Dim hall As Group = GroupStore.GetGroups().Find(Function(g) g.Name = "hall")

        ' The host's port is the peer's only value, and StartJoiner reads it as PeerValues()(0).
        Dim ann As Process = StartPeer("RoomPeers.Ann", AppHost._settings.PortNumber)
        ' Ann is seen in the room before Bob starts, so she sees his arrival. Sixty seconds allows
        ' for a second mono process to start.
        WaitUntil(Function() hall.Members.MemberExists("ann"), "ann in the room", 60)
        Dim bob As Process = StartPeer("RoomPeers.Bob", AppHost._settings.PortNumber)
        WaitUntil(Function() hall.MessageLog.Contains("bob: hi all"), "bob's message", 60)

        Dim rooms As frmManageChatRooms = OpenRooms()
        Pick(rooms, "hall", rooms.btnViewChat)
        ' The host's view of the room is the group chat window that has a current group.
        Dim view As frmGroupChat = WaitForForm(Of frmGroupChat)(Function(f) f.CurrentGroup IsNot Nothing)
        WaitUntil(Function() Shows("bob: hi all", view), "the room's log")
        For i As Integer = 1 To 25 ' enough for the view to scroll, while the host's user scrolls back
            Say(view, "note " & i)
            ' Button 4 scrolls up, three steps after each message.
            Wheel(view.ConversationBox, 4, 3)
        Next
        Say(view, "welcome")
        WaitUntil(Function() Shows("host: welcome", view), "the host's message")

        PeerPassed(bob) ' bob leaves once it has the host's message
        WaitUntil(Function() Shows("[bob] has disconnected!", view) AndAlso Not hall.Members.MemberExists("bob"), "bob's leaving")
        ' Ann leaves only after she has seen Bob go, so she is waited for last.
        PeerPassed(ann)
        Shut(rooms)
    End Sub

    ''' <summary>A room client pointed where no host listens tells its user, and ends once told (RoomPeers.NoHost).</summary>
    <Fact>
    Public Sub RoomClientFindingNoHostIsToldAndEnds()
        ' FreePort returns a port that was just released, so nothing listens there.
        PeerPassed(StartPeer("RoomPeers.NoHost", FreePort()))
    End Sub

    ''' <summary>
    ''' The host's room view while lines arrive from the room: a selection (Ctrl+A, then Shift+Up), a line, a
    ''' click in the view; the host lives, and the view shows every line in order.
    ''' </summary>
    <Fact>
    Public Sub RoomViewTakesClicksAfterASelectionAndANewLine()
        GroupStore.NewChatRoom("vip", "v", "host", True)
        Dim vip As Group = GroupStore.GetGroups().Find(Function(g) g.Name = "vip")
        For i As Integer = 1 To 30 ' more than the view shows
            ' Thirty lines are posted straight to the room as "joe" before the view opens.
            vip.SendMessageToMembers("joe", "line " & i)
        Next
        Dim rooms As frmManageChatRooms = OpenRooms()
        Pick(rooms, "vip", rooms.btnViewChat)
        Dim view As frmGroupChat = WaitForForm(Of frmGroupChat)(Function(f) f.CurrentGroup Is vip)
        Dim box As RichTextBox = view.ConversationBox
        ClickAt(box, New Point(20, 20))
        ' Ctrl+A is sent as a real key event to the box that was just clicked.
        Process.Start("xdotool", "key ctrl+a").WaitForExit()
        vip.SendMessageToMembers("amy", "line 31") ' as a client's connection posts to the room
        WaitUntil(Function() Shows("amy: line 31", view), "the new line")
        ClickAt(box, New Point(200, 250)) ' then a selection upwards, which Mono anchors at its end
        Process.Start("xdotool", "key shift+Up shift+Up shift+Up").WaitForExit()
        vip.SendMessageToMembers("joe", "line 32")
        WaitUntil(Function() Shows("joe: line 32", view), "the next line")
        ' Button 5 scrolls down five steps.
        Wheel(box, 4, 5)
        ' The box must hold the room's whole log, character for character.
        Assert.Equal(vip.MessageLog, box.Text) ' every line, in order
        Shut(rooms)
    End Sub

    ''' <summary>End Server tells a room client, whose copy ends once its user has read the notice.</summary>
    <Fact>
    Public Sub EndServerTellsRoomClients()
        ' GroupStore keeps its rooms across tests in one run, so "hall" is created only when it is
        ' missing.
        If GroupStore.GetGroups().Find(Function(g) g.Name = "hall") Is Nothing Then GroupStore.NewChatRoom("hall", "open", "host", True)
        Dim ann As Process = StartPeer("RoomPeers.Told", AppHost._settings.PortNumber)
        WaitUntil(Function() GroupStore.GetGroups().Find(Function(g) g.Name = "hall").Members.MemberExists("ann"), "ann in the room", 60)
        ' "End Server" asks for confirmation. Once "Yes" is clicked, every window must hide, and
        ' Ann's copy must then pass on its own side.
        Click(WaitForForm(Of frmServerOptions)().EndButton)
        HostServicesKit.Answer("Yes")
        WaitUntil(Function() Not OpenForms().Any(Function(f) f.Visible), "the host to end")
        PeerPassed(ann)
    End Sub

End Class

''' <summary>The room clients of ChatRoomTests, each run in a copy of its own.</summary>
Public Class RoomPeers

    ''' <summary>
    ''' This is the program thread that StartJoiner returns. The program runs until its last window
    ''' closes, so the thread ending shows the room client is gone.
    ''' </summary>
    Private Shared client As Threading.Thread

    ''' <summary>Starts a room client as the setup window's Join does in mode 2; returns its room dialog.</summary>
    Private Shared Function StartClient(ByVal nick As String) As frmRoomJoin
        client = StartJoiner(nick, 2)
        ' Sixty seconds, because the dialog waits on the connection to the host in the other
        ' process.
        Return WaitForForm(Of frmRoomJoin)(Nothing, 60)
    End Function

    ''' <summary>
    ''' When joins is False, the attempt is expected to be refused: the method returns once the
    ''' dialog closes, without waiting for a room window.
    ''' </summary>
    Private Shared Function Join(ByVal dialog As frmRoomJoin, ByVal password As String, Optional ByVal joins As Boolean = True) As frmGroupChat
        SetText(dialog.RoomComboBox, "hall")
        SetText(dialog.PasswordTextBox, password)
        Click(dialog.OkButton)
        WaitUntil(Function() Not dialog.Visible, "the dialog to close")
        If Not joins Then Return Nothing
        Return WaitForForm(Of frmGroupChat)()
    End Function

    ''' <summary>Leaves the room: the client's thread, and with it the copy, ends.</summary>
    Private Shared Sub Leave(ByVal chat As frmGroupChat)
        OnUi(chat, Sub() chat.Close())
        WaitUntil(Function() Not client.IsAlive, "the room client to end")
    End Sub

    <PeerFact>
    Public Sub Ann()
        Dim dialog As frmRoomJoin = StartClient("ann")
        ' Only public rooms are offered, so "hall" appears and "vault" does not.
        Assert.True(dialog.RoomComboBox.Items.Contains("hall") AndAlso Not dialog.RoomComboBox.Items.Contains("vault"))
        ' After the wrong password, a fresh join dialog opens, and its server display must show
        ' the refusal text from StringLookup.
        Join(dialog, "wrong", False)
        Dim again As frmRoomJoin = WaitForForm(Of frmRoomJoin)(Function(f) f IsNot dialog)
        WaitUntil(Function() again.tbServerDisplay.Visible AndAlso again.tbServerDisplay.Text = StringLookup.GetString(-930281488), "the refusal")
        Dim ann As frmGroupChat = Join(again, "open")
        ' The member list that the room window shows includes Ann's own nick.
        WaitUntil(Function() ChatRoomTests.Shows("ann", ann), "members at ann")
        ' These waits follow the order of the host's test: Bob arrives, Bob and the host speak,
        ' then Bob leaves.
        WaitUntil(Function() ChatRoomTests.Shows("[bob] has connected!", ann), "bob's arrival", 60)
        WaitUntil(Function() ChatRoomTests.Shows("hi all", ann) AndAlso ChatRoomTests.Shows("welcome", ann), "bob's and the host's messages", 60)
        WaitUntil(Function() ChatRoomTests.Shows("[bob] has disconnected!", ann), "bob's leaving", 60)
        Leave(ann)
    End Sub

    <PeerFact>
    Public Sub Told()
        Dim ann As frmGroupChat = Join(StartClient("ann"), "open")
        WaitUntil(Function() ChatRoomTests.Shows("ann", ann), "the members at ann")
        ' The box's text must be the looked-up text followed by "Peer has Disconnected...".
        ' Answering OK is what lets the room window and the thread end.
        Assert.Equal(StringLookup.GetString(-930283490) & "Peer has Disconnected...", HostServicesKit.Answer("OK"))
        WaitUntil(Function() ann.IsDisposed AndAlso Not client.IsAlive, "the room window and the copy to end")
    End Sub

    <PeerFact>
    Public Sub NoHost()
        client = StartJoiner("ann", 2)
        ' The first button of the message box form is taken as its OK.
        Dim ok As Button = WaitForForm(Of Form)(Function(f) f.GetType().Name = "MessageBoxForm").Controls.OfType(Of Button)().First()
        ClickAt(ok, New Point(ok.Width \ 2, ok.Height \ 2)) ' as its user does, so only a box on screen is answered
        WaitUntil(Function() Not client.IsAlive, "the room client to end")
    End Sub

    <PeerFact>
    Public Sub Bob()
        Dim bob As frmGroupChat = Join(StartClient("bob"), "open")
        ' Ann joined first, so Bob's member list must show both nicks.
        WaitUntil(Function() ChatRoomTests.Shows("ann", bob) AndAlso ChatRoomTests.Shows("bob", bob), "the members at bob")
        ChatRoomTests.Say(bob, "hi all")
        WaitUntil(Function() ChatRoomTests.Shows("hi all", bob), "bob's message")
        WaitUntil(Function() ChatRoomTests.Shows("welcome", bob), "the host's message", 60)
        Leave(bob)
    End Sub

End Class

''' <summary>The host's tray tools: UPnP port forwarding and the licence window.</summary>
Public Class HostToolsTests
    Implements IDisposable

    Public Sub New()
        ' The host is not started here, because each test starts it itself, some of them after
        ' changing settings.
        HostServicesKit.Start("host", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServicesKit.EndHost()
    End Sub

    Private Shared Function Mapped(ByVal port As Integer) As Boolean
        ' A mapping is keyed by protocol and port, as in "TCP 5000".
        Return ManagedUPnP.Service.PortMappings.ContainsKey("TCP " & port)
    End Function

    Private Shared Sub Forward()
        Dim server As frmServerOptions = WaitForForm(Of frmServerOptions)()
        ' The menu item's click is posted to the window's thread, because it opens a message box.
        OnUi(server, Sub() server.ForwardPortsMenuItem.PerformClick())
    End Sub

    <Fact>
    Public Sub TrayMenuAndSettingForwardThePortUntilTheHostEnds()
        StartHost()
        Dim port As Integer = AppHost._settings.PortNumber, server As frmServerOptions = WaitForForm(Of frmServerOptions)()
        WaitUntil(Function() server.InfoLabel.Text.Contains("Port #: " & port), "the port shown")
        ' The address is checked only when a local IP address is found.
        If ChatUtilities.GetLocalIPAddress() <> "" Then Assert.Contains("IP: " & ChatUtilities.GetLocalIPAddress(), server.InfoLabel.Text)

        Forward()
        Assert.Equal("Port " & port & " (TCP) was forwarded via UPnP.", HostServicesKit.Answer("OK"))
        ' The mapping's value is the client address and port followed by the description
        ' "SecureIPChat".
        Assert.EndsWith(":" & port & " SecureIPChat", ManagedUPnP.Service.PortMappings("TCP " & port))
        HostServicesKit.EndHost()
        ' Ending the host must remove the mapping that the menu item added.
        WaitUntil(Function() Not Mapped(port), "the mapping to go")

        ' With UPnP on, starting the host must add the mapping itself, without showing any box.
        AppHost._settings.UPnP = True
        StartHost()
        port = AppHost._settings.PortNumber
        WaitUntil(Function() Mapped(port), "the mapping at start")
        Assert.DoesNotContain(OpenForms(), Function(f) f.GetType().Name = "MessageBoxForm")

        ' "End Server" and "Yes", as a user ends the host: the mapping is removed, once.
        Dim logged As Integer = LogText(UPnP_Definitions.Logging).Length
        Click(WaitForForm(Of frmServerOptions)().EndButton)
        HostServicesKit.Answer("Yes")
        WaitUntil(Function() Not Mapped(port) AndAlso Not OpenForms().Any(Function(f) f.Visible), "the host to end")
        Threading.Thread.Sleep(500)
        ' Only the log text written after the baseline is searched, and the half-second wait lets
        ' late entries arrive.
        Assert.DoesNotContain("Failure", LogText(UPnP_Definitions.Logging).Substring(logged))
    End Sub

    <Fact>
    Public Sub RefusedForwardingIsToldAndLeavesTheGatewayAlone()
        StartHost()
        Dim port As Integer = AppHost._settings.PortNumber ' another machine holds it:
        ManagedUPnP.Discovery.FindServices("urn:schemas-upnp-org:service:WANIPConnection:1")(0).InvokeAction("AddPortMapping", New Object() {"", port, "TCP", port, "10.99.99.99", True, "other", 0})
        Forward()
        ' 718 is the UPnP error for a mapping entry that conflicts with an existing one.
        Assert.Matches("^Port forwarding via UPnP failed: .*Error 718", HostServicesKit.Answer("OK"))
        HostServicesKit.EndHost()
        Threading.Thread.Sleep(500)
        ' Ending the host must leave the other machine's entry as it was.
        Assert.Equal("10.99.99.99:" & port & " other", ManagedUPnP.Service.PortMappings("TCP " & port))
    End Sub

    <Fact>
    Public Sub RegisterWindowShowsTheHardwareIdAndRefusesAMadeUpCode()
        StartHost()
        Dim server As frmServerOptions = WaitForForm(Of frmServerOptions)()
        ' The menu item is found by its text "Register...".
        OnUi(server, Sub() server.TrayMenu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Register...").PerformClick())
        Dim register As frmRegisterOffline = WaitForForm(Of frmRegisterOffline)()
        Assert.True(register.HwidTextBox.Text <> "" AndAlso register.HwidTextBox.Text = AppHost._networkHub.GetMachineId())

        SetText(register.CodeTextBox, "ABCDE-12345-FGHIJ-67890")
        Click(register.RegisterButton)
        Assert.Equal("Unable to register certificate. Certificate not valid.", HostServicesKit.Answer("OK"))
        ' A refused code leaves the window open and stores nothing, and the program stays
        ' unregistered.
        Assert.True(register.Visible AndAlso AppHost._settings.hd() = "" AndAlso AppHost._settings.hc() = "" AndAlso Not AppHost._networkHub.IsActivated())
    End Sub

End Class
