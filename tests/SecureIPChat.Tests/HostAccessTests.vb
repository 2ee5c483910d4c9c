Imports System.Net.Sockets
Imports System.Text
Imports SecureIPChat

''' <summary>
''' Drives the chat program end to end: the setup window's load and save, the host's sign-in modes,
''' its account store, its message reader, and how joiners stop when the connection drops. The
''' joining side of most tests runs in a copy of its own, started with StartPeer and checked with
''' PeerPassed. Each test class first sets AppHost._settings, then starts the host, so every later
''' step reads those values. Each Dispose ends the host through EndHostThenCloseAll. Welcome pairs
''' with the guest's wait for "welcome", so a guest copy leaves only after the host's chat window
''' knows it.
''' </summary>
Friend Module HostAccessKit

    ' Ends the host and closes its window in one call on the program's thread, then the rest.
    Public Sub EndHostThenCloseAll()
        ' The context and the server window are both needed; if either is missing, only CloseAll
        ' runs.
        Dim context As TrayListenerContext = AppHost._mainContext
        Dim server As frmServerOptions = OpenForms().OfType(Of frmServerOptions)().FirstOrDefault()
        If context IsNot Nothing AndAlso server IsNot Nothing Then
            AppHost._mainContext = Nothing
            ' ExitThread and Close run in one queued call on the server window's thread, so no
            ' other work on that thread runs between them.
            OnUi(server, Sub()
                             context.ExitThread()
                             server.Close()
                         End Sub)
            ' Close is polled through IsDisposed, so CloseAll only starts once the host window is
            ' gone.
            WaitUntil(Function() server.IsDisposed, "the host to end")
        End If
        CloseAll()
    End Sub

    ' Tells the guest, whose copy waits for it, that the host's chat window knows it.
    Public Sub Welcome(ByVal host As frmChat)
        Threading.Thread.Sleep(2000) ' the host sends its cipher settings twice after the hand-over
        ' AccessPeers.JoinFromSetup and AccessPeers.Join wait for this line with ChatPair.Shows
        ' before they leave.
        ChatPair.Send(host, "welcome")
    End Sub

    ' Waits until the window's thread has run what was queued before (its Load, say).
    Public Sub Settle(ByVal form As Form)
        Dim done As Boolean = False
        ' The flag flips only when the window's thread reaches this call, which comes after
        ' everything queued before it.
        OnUi(form, Sub() done = True)
        WaitUntil(Function() done, "the window's thread")
    End Sub

    Public Function MessageBoxText() As String
        ' First throws if no message box is visible, so callers poll this or call it once a box is
        ' known to be up.
        Dim box As Form = OpenForms().First(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
        ' The box's text is read from its non-public instance field msgbox_text by reflection.
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

End Module

''' <summary>The setup window: loads what is stored, saves what is entered, starts the host or a chat.</summary>
Public Class SetupWindowTests
    Implements IDisposable

    ''' <summary>
    ''' The stored values differ from what the test later enters, so a loaded value and a saved
    ''' value can be told apart.
    ''' </summary>
    Public Sub New()
        EnsureStarted()
        With AppHost._settings
            .AuthType = String.Empty
            .NickName = "stored"
            .PortNumber = 4321
            .RSAKeySize = 4096
            .RemoteHostname = "stored.example"
            .UserPassword = "storedpw"
            .SelectedConnectionMode = 2
            .UPnP = True
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EndHostThenCloseAll()
    End Sub

    <Fact>
    Public Sub SetupLoadsSavesAndStartsHostThenJoiner()
        ' The form is opened only after EnsureStarted and the stored settings, so its Load sees
        ' them.
        Dim setup As frmSetup = OpenForm(Function() New frmSetup())
        Settle(setup)
        ' The order is nick, port, key size, remote host, password, connection mode index and
        ' UPnP, compared as text.
        Assert.Equal({"stored", "4321", "4096", "stored.example", "storedpw", "2", "True"},
                     {setup.NickNameBox.Text, CStr(setup.PortNumberBox.Value), setup.KeySizeBox.Text, setup.RemoteHostBox.Text,
                      setup.PasswordBox.Text, CStr(setup.ConnectionModeBox.SelectedIndex), CStr(setup.UpnpCheckBox.Checked)})

        Dim port As Integer = FreePort()
        SetText(setup.NickNameBox, "host")
        OnUi(setup, Sub()
                        setup.PortNumberBox.Value = port
                        setup.KeySizeBox.SelectedIndex = 0
                        setup.HostRadio.Checked = True
                        setup.UpnpCheckBox.Checked = False
                    End Sub)
        ' Settle lets the changes queued above apply before OK reads the form.
        Settle(setup)
        Click(setup.OkButton)
        WaitForForm(Of frmServerOptions)()
        WaitToListen(port, "the host to listen on the entered port")
        With AppHost._settings ' the host path keeps the stored join values
            ' The remote host "stored.example" and mode 2 stay as stored, while nick, port, key
            ' size and UPnP take the entered values.
            Assert.Equal({"host", CStr(port), "1024", "False", "stored.example", "2"}, {.NickName, CStr(.PortNumber), CStr(.RSAKeySize), CStr(.UPnP), .RemoteHostname, CStr(.SelectedConnectionMode)})
        End With

        ' The guest gets the port as peer value 0 and joins through its own setup window.
        Dim guest As Process = StartPeer("AccessPeers.JoinFromSetup", port)
        Welcome(WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: guest", 60))
        PeerPassed(guest)
    End Sub

End Class

''' <summary>A joiner's chat window against the host in each sign-in mode.</summary>
Public Class HostAuthTests
    Implements IDisposable

    ''' <summary>
    ''' AuthType is left to each test, which sets it before its first Join.
    ''' </summary>
    Public Sub New()
        With AppHost._settings
            .RSAKeySize = 1024
            .NickName = "host"
        End With
        StartHost()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EndHostThenCloseAll()
    End Sub

    ' A guest joins as nick with password (and key file) in a copy of its own: True when the host's
    ' chat window knows it, False when the host refused and logged why. The guest checks its side.
    Private Shared Function Join(ByVal nick As String, ByVal password As String, ByVal refusal As String, Optional ByVal keyFile As String = "") As Boolean
        ' Only log text after this length is searched, so a refusal logged by an earlier Join
        ' can't satisfy the wait.
        Dim before As Integer = LogText("AuthenticationLog").Length
        ' The last value tells the guest whether to expect acceptance (True) or a hang-up (False).
        Dim guest As Process = StartPeer("AccessPeers.Join", AppHost._settings.PortNumber, nick, password, keyFile, refusal Is Nothing)
        If refusal Is Nothing Then
            Dim host As frmChat = WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: " & nick, 60)
            Welcome(host)
            PeerPassed(guest)
            ' The host's chat window is closed and disposed, so the next Join finds only its own
            ' window, and Assert.Empty holds on a refusal.
            OnUi(host, Sub() host.Close())
            WaitUntil(Function() host.IsDisposed, "the host's chat window to close")
            Return True
        End If
        WaitUntil(Function() LogText("AuthenticationLog").Substring(before).Contains(refusal), "the refusal in the log", 60)
        PeerPassed(guest)
        Assert.Empty(OpenForms().OfType(Of frmChat)())
        Return False
    End Function

    <Fact>
    Public Sub PasswordModeRefusesWrongPasswordAcceptsRight()
        AppHost._settings.AuthType = authtype.Password
        AppHost._settings.ReplyPhrase = "secret"
        ' Both joins run against the same host, first with the wrong phrase and then with the
        ' right one.
        Assert.False(Join("guest", "wrong", "Presented an Incorrect Challenge Phrase."))
        Assert.True(Join("guest", "secret", Nothing))
    End Sub

    <Fact>
    Public Sub CredentialsModeAcceptsAccountRefusesUnknownUser()
        AppHost._settings.AuthType = authtype.Credentials
        ' The account is saved without a key and with the key flag off, so only the password is
        ' checked.
        Assert.True(AppHost._accounts.SaveCredentials("guest", "pw", String.Empty, False))
        Assert.True(Join("guest", "pw", Nothing))
        ' The refusal text carries the unknown nick after the colon.
        Assert.False(Join("nobody", "pw", "Presented an Incorrect Server Password: nobody"))
    End Sub

    <Fact>
    Public Sub PublicKeyChallengeAnsweredFromKeyFile()
        AppHost._settings.AuthType = authtype.Credentials
        Dim keys As Keypair = Keypair.CreateNewKeys()
        ' The public key is stored with the key flag on. The private key goes to a temp file,
        ' whose path the guest uses as PrivateKeyFilePath.
        Assert.True(AppHost._accounts.SaveCredentials("keyed", "pw", keys.Publickey, True))
        Dim keyFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(keyFile, keys.PrivateKey)
        Assert.True(Join("keyed", "pw", Nothing, keyFile))
    End Sub

End Class

''' <summary>The host's accounts: kept from the Authentication setup window, changed by a user from a chat.</summary>
Public Class AccountTests
    Implements IDisposable

    Public Sub New()
        With AppHost._settings
            .RSAKeySize = 1024
            .NickName = "host"
            .AuthType = authtype.Credentials
        End With
        ' EnsureStarted does not start the host; UserChangesOwnPasswordFromChat calls StartHost
        ' itself after saving its account.
        EnsureStarted()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EndHostThenCloseAll()
    End Sub

    ' Selects the user (if any) and presses the button; returns the account dialog it opens.
    Private Shared Function Press(ByVal auth As frmAuthSetup, ByVal button As Button, ByVal user As String) As frmUser
        If user IsNot Nothing Then
            ' The selection is set on the form's thread, and the test waits for it before the
            ' button is pressed.
            OnUi(auth, Sub() auth.UserListBox.SelectedItem = user)
            WaitUntil(Function() auth.UserListBox.SelectedItems.Count = 1, "the user to be selected")
        End If
        Click(button)
        ' Delete opens a yes/no box instead of a dialog; the caller answers it.
        If button Is auth.DeleteButton Then Return Nothing
        ' NewUser tells the Create dialog (no user given) from the dialog for an existing account.
        Dim dialog As frmUser = WaitForForm(Of frmUser)(Function(f) f.NewUser = (user Is Nothing))
        Settle(dialog)
        Return dialog
    End Function

    <Fact>
    Public Sub CreateEditAndDeleteAccountsFromAuthSetup()
        Dim auth As frmAuthSetup = OpenForm(Function() New frmAuthSetup())
        Dim dialog As frmUser = Press(auth, auth.CreateButton, Nothing)
        SetText(dialog.UserNameBox, "alice")
        SetText(dialog.PasswordBox, "pw1")
        Click(dialog.OkButton)
        WaitUntil(Function() auth.UserListBox.Items.Contains("alice"), "alice in the list")
        ' A fresh AppDataPaths checks what was stored, not what the form holds.
        Assert.True(New AppDataPaths().VerifyCredentials("alice", "pw1"))

        Dim key As String = Keypair.CreateNewKeys().Publickey
        dialog = Press(auth, auth.ChangePasswordButton, "alice")
        ' Alice was created without a key, so the name is read-only, the key flag is off and the
        ' key box is empty.
        Assert.Equal({"alice", "True", "False", ""}, {dialog.UserNameBox.Text, CStr(dialog.UserNameBox.ReadOnly), CStr(dialog.UseKeyCheck.Checked), dialog.KeyTextBox.Text})
        SetText(dialog.PasswordBox, "pw2")
        SetText(dialog.KeyTextBox, key)
        OnUi(dialog, Sub() dialog.UseKeyCheck.Checked = True)
        Settle(dialog)
        Click(dialog.OkButton)
        Dim reloaded As New AppDataPaths() ' reads the same file
        ' The save follows the click on the form's thread, so the stored flag is polled rather
        ' than read once.
        WaitUntil(Function() reloaded.GetCredentialsUseKey("alice", True), "the key flag to be stored")
        Assert.Equal(key, reloaded.GetCredentialsKey("alice", True))
        Assert.True(reloaded.VerifyCredentials("alice", "pw2"))
        Assert.False(reloaded.VerifyCredentials("alice", "pw1"))
        dialog = Press(auth, auth.ChangePasswordButton, "alice") ' only the key flag changes: the password box is left empty
        OnUi(dialog, Sub() dialog.UseKeyCheck.Checked = False)
        Settle(dialog)
        Click(dialog.OkButton)
        WaitUntil(Function() Not reloaded.GetCredentialsUseKey("alice", True), "the key flag to be cleared")
        ' With the password box left empty, the stored password stays pw2.
        Assert.True(reloaded.VerifyCredentials("alice", "pw2"))

        Press(auth, auth.DeleteButton, "alice")
        ' No keeps the account; Settle lets that answer finish before the stored list is read.
        AnswerMessageBox("No")
        Settle(auth)
        Assert.Contains("alice", New AppDataPaths().GetUserList())
        ' Alice is still selected, so a second Delete with Yes removes her.
        Click(auth.DeleteButton)
        AnswerMessageBox("Yes")
        WaitUntil(Function() auth.UserListBox.Items.Count = 0, "alice to leave the list")
        Assert.DoesNotContain("alice", New AppDataPaths().GetUserList())
    End Sub

    <Fact>
    Public Sub UserChangesOwnPasswordFromChat()
        ' The account exists before the host starts; the guest copy signs in with "old" and
        ' changes it to "new".
        Assert.True(AppHost._accounts.SaveCredentials("guest", "old", String.Empty, False))
        StartHost()
        PeerPassed(StartPeer("AccessPeers.ChangePassword", AppHost._settings.PortNumber))
        Assert.True(AppHost._accounts.VerifyCredentials("guest", "new"))
        Assert.False(AppHost._accounts.VerifyCredentials("guest", "old"))
    End Sub

End Class

''' <summary>The host's reader takes messages however the bytes arrive.</summary>
Public Class FramingTests
    Implements IDisposable

    ''' <summary>
    ''' The separator and terminator come from ChatUtilities, so the test frames messages as the
    ''' host does. Pending keeps the bytes after a terminator for the next Receive.
    ''' </summary>
    Private ReadOnly sep As String = ChatUtilities.FieldSeparator, fin As String = ChatUtilities.MessageTerminator
    Private pending As String = String.Empty

    Public Sub New()
        With AppHost._settings
            .RSAKeySize = 1024
            .NickName = "host"
            .AuthType = String.Empty
        End With
        StartHost()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EndHostThenCloseAll()
    End Sub

    ''' <summary>
    ''' The method reads until pending holds a terminator, then returns the first message's fields
    ''' and keeps the rest. For example, "A"&amp;sep&amp;"B"&amp;fin&amp;"C" returns {"A","B"} and
    ''' leaves "C".
    ''' </summary>
    Private Function Receive(ByVal stream As NetworkStream) As String()
        Dim buffer(4095) As Byte
        ' A read that waits 20000 ms throws, so a silent host fails the test instead of hanging
        ' it.
        stream.ReadTimeout = 20000
        While pending.IndexOf(fin) = -1
            Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
            ' A read of 0 bytes means the host closed the connection, and no terminator can come.
            If count = 0 Then Throw New IO.EndOfStreamException()
            pending &= Encoding.ASCII.GetString(buffer, 0, count)
        End While
        Dim message As String = pending.Substring(0, pending.IndexOf(fin))
        pending = pending.Substring(message.Length + fin.Length)
        Return message.Split(sep)
    End Function

    Private Shared Sub Write(ByVal stream As NetworkStream, ByVal text As String)
        ' ASCII gives one byte per character, so text.Length is also the byte count.
        stream.Write(Encoding.ASCII.GetBytes(text), 0, text.Length)
    End Sub

    <Fact>
    Public Sub HostReadsSplitAndJoinedMessages()
        Dim mine As Keypair = Keypair.CreateNewKeys()
        Dim greetingResponse As String = String.Join(sep, {ChatUtilities.MessageCodes.GREETINGRESPONSE.ToString(), mine.Publickey, "1024", "65", "1"}) & fin
        ' Integer division binds before subtraction. With a two-character terminator, cut is
        ' Length - 1, which splits the terminator after its first character.
        Dim cut As Integer = greetingResponse.Length - fin.Length \ 2 ' inside the end marker
        Using client As New TcpClient("127.0.0.1", AppHost._settings.PortNumber)
            Dim greeting As String() = Receive(client.GetStream())
            Assert.Equal({"GREETING", "1024", "65"}, {greeting(0), greeting(2), greeting(3)})
            Write(client.GetStream(), greetingResponse.Substring(0, cut))
            ' The pause makes the two halves arrive as separate reads on the host's side.
            Threading.Thread.Sleep(500)
            Write(client.GetStream(), greetingResponse.Substring(cut))
            Dim nick As String() = Receive(client.GetStream())
            Assert.Equal("NICKNAMESET", nick(0))
            ' The host encrypts its nick with the public key sent in the response, so the test's
            ' private key decrypts it.
            Assert.Equal("host", RsaCrypto.DecryptData(Convert.FromBase64String(nick(1)), mine.PrivateKey).GetText())
        End Using

        AppHost._settings.AuthType = authtype.Password
        AppHost._settings.ReplyPhrase = "pw"
        ' Leftover bytes from the first connection must not be read as the second one's messages.
        pending = String.Empty
        Using client As New TcpClient("127.0.0.1", AppHost._settings.PortNumber)
            ' Field 1 of the host's greeting is its public key, which encrypts the answer phrase.
            Dim hostKey As String = Receive(client.GetStream())(1)
            Dim answer As String = ChatUtilities.MessageCodes.AUTHRESPONSE.ToString() & sep & RsaCrypto.EncryptText("pw", hostKey).GetBase64() & fin
            ' The host must split two messages that arrive in one read.
            Write(client.GetStream(), greetingResponse & answer) ' two messages in one write
            Assert.Equal({"AUTHREQUEST", authtype.Password}, Receive(client.GetStream()))
            Assert.Equal("NICKNAMESET", Receive(client.GetStream())(0))
        End Using
    End Sub

    ''' <summary>
    ''' Each kind of joiner whose host closes the connection stops reading: the chat shows that it is
    ''' disconnected, the caller is told the host's reason and its call window closes, the room client
    ''' is told and its room window closes.
    ''' </summary>
    <Fact>
    Public Sub JoinersStopWhenTheHostClosesTheConnection()
        ' Port 0 lets the system pick a free port; the test plays the host on it.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        AppHost._settings.PortNumber = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        AppHost._settings.RemoteHostname = "127.0.0.1"
        ' Modes 0, 1 and 2 are the chat, the direct voice call and the room, as the cases below
        ' check.
        For mode As Integer = 0 To 2
            AppHost._settings.SelectedConnectionMode = mode
            StartFromSetup(False)
            Dim joiner As TcpClient = listener.AcceptTcpClient()
            Select Case mode
                Case 0
                    Dim chat As frmChat = WaitForForm(Of frmChat)()
                    joiner.Close()
                    WaitUntil(Function() chat.Text.EndsWith("(Disconnected)"), "the chat to show it is disconnected")
                Case 1
                    Dim caller As frmDirectVoiceCall = WaitForForm(Of frmDirectVoiceCall)()
                    ' Only the caller gets a reason before the close, and it shows that reason as
                    ' "Disconnected: Goodbye!".
                    Write(joiner.GetStream(), ChatUtilities.MessageCodes.DISCONNECTED.ToString() & sep & "Goodbye!" & fin)
                    joiner.Close()
                    Assert.Equal("Disconnected: Goodbye!", HostServicesKit.Answer("OK"))
                    WaitUntil(Function() caller.IsDisposed, "the call window to close")
                Case 2
                    joiner.Close()
                    Assert.Equal(StringLookup.GetString(-930283475), HostServicesKit.Answer("OK"))
                    WaitUntil(Function() Not OpenForms().OfType(Of frmGroupChat)().Any(), "the room window to close")
            End Select
        Next
        listener.Stop()
    End Sub

End Class

''' <summary>The joining side of the setup, sign-in and account tests, each run in a copy of its own.</summary>
Public Class AccessPeers

    <PeerFact>
    Public Sub JoinFromSetup()
        EnsureStarted()
        ' The stored mode 2 is changed to 0 through the box, so the assert below shows that the
        ' entered value was saved.
        AppHost._settings.SelectedConnectionMode = 2
        Dim setup As frmSetup = OpenForm(Function() New frmSetup())
        Settle(setup)
        SetText(setup.NickNameBox, "guest")
        SetText(setup.RemoteHostBox, "127.0.0.1")
        SetText(setup.PasswordBox, "")
        OnUi(setup, Sub()
                        setup.PortNumberBox.Value = CInt(PeerValues()(0))
                        setup.KeySizeBox.SelectedIndex = 0
                        setup.JoinRadio.Checked = True
                        setup.ConnectionModeBox.SelectedIndex = 0
                    End Sub)
        Settle(setup)
        Click(setup.OkButton)
        Dim chat As frmChat = WaitForForm(Of frmChat)(Function(f) f.Text = "Chat with: host", 60)

        ' The stored settings are read again before the values are compared.
        Global.SecureIPChat.My.Settings.Reload()
        With AppHost._settings
            ' The port is compared as text, because peer values arrive as strings.
            Assert.Equal({"guest", PeerValues()(0), "1024", "127.0.0.1", "", "0"}, {.NickName, CStr(.PortNumber), CStr(.RSAKeySize), .RemoteHostname, .UserPassword, CStr(.SelectedConnectionMode)})
        End With
        ChatPair.Shows(chat, "welcome")
        Leave(chat)
    End Sub

    ''' <summary>Joins as nick with password (and key file); the host either knows the guest or hangs up.</summary>
    <PeerFact>
    Public Sub Join()
        ' In the order HostAuthTests.Join passes them, the values are port, nick, password, key
        ' file and whether to expect acceptance.
        Dim values As String() = PeerValues()
        AppHost._settings.UserPassword = values(2)
        AppHost._settings.PrivateKeyFilePath = values(3)
        StartJoiner(values(1), 0)
        Dim chat As frmChat = WaitForForm(Of frmChat)()
        ' The wait ends on either outcome; the assert below checks which outcome was expected.
        WaitUntil(Function() chat.Text = "Chat with: host" OrElse chat.Text.EndsWith("(Disconnected)"), "the host to answer", 60)
        Assert.Equal(CBool(values(4)), chat.Text = "Chat with: host")
        If CBool(values(4)) Then ChatPair.Shows(chat, "welcome")
        Leave(chat)
    End Sub

    <PeerFact>
    Public Sub ChangePassword()
        ' "old" matches the account that UserChangesOwnPasswordFromChat saves before the host
        ' starts.
        AppHost._settings.UserPassword = "old"
        Dim guest As frmChat = JoinChat("guest")
        OnUi(guest, Sub() guest.ChangePasswordItem.PerformClick())
        Dim change As frmChangeMyPassword = WaitForForm(Of frmChangeMyPassword)()
        SetText(change.txtChangeSignupPassword, "new")
        SetText(change.txtChangeSignupEmailAddress, "guest@example.org")
        Click(change.OkButton)
        ' MessageBoxText throws until a box is visible, so it is polled until the host's answer
        ' shows.
        WaitUntil(Function() MessageBoxText() = "Server Password was Accepted and Changed.", "the host's answer")
        AnswerMessageBox("OK")
        Leave(guest)
    End Sub

End Class
