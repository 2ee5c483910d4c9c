''' <summary>
''' Serves one incoming TCP connection as its own ApplicationContext. A BackgroundWorker reads the
''' socket, splits the ASCII stream into messages at the terminator and into fields at the
''' separator, and runs the handshake. The handshake sends a greeting with a fresh RSA public key,
''' takes the client's reply, checks a phrase or account password with an optional public-key
''' challenge, exchanges nicknames and sends the session cipher values. Timers, the chat window and
''' the call dialog are driven through ReportProgress codes, so that work runs on the thread the
''' worker was started from. _kind, taken from the greeting reply, selects the path: 0 hands the
''' socket to frmChat, 1 rings for a voice call, and any other value gets a group chat answer and
''' room messages. EndConnection tears everything down once from any thread and posts CloseContext
''' through a hidden form to end the message loop.
''' </summary>
Public NotInheritable Class ChatConnectionContext
    Inherits ApplicationContext

    ''' <summary>
    ''' The second constructor sets this socket. The first constructor leaves it Nothing and starts
    ''' no reader.
    ''' </summary>
    Public _client As Net.Sockets.TcpClient = Nothing
    Private _remoteEndpoint As SocketHelper.HostEndpoint
    Friend WithEvents SocketReader As ComponentModel.BackgroundWorker = New ComponentModel.BackgroundWorker()
    Private _firstMessage As Boolean = True
    Private _authenticated As Boolean = False
    Private _keypair As SecureIPChat.Keypair
    Private _remotePublicKey As String = String.Empty
    Private _keySize As Integer = 2048
    ''' <summary>
    ''' The greeting reply overwrites this with Integer.TryParse, which stores 0 when parts(3) is
    ''' not an integer.
    ''' </summary>
    Private _clientBuildNumber As Integer = 44
    ''' <summary>
    ''' This value, the salt and the iteration count are replaced by fresh ones at
    ''' NICKNAMESETRESPONSE and then sent to the client.
    ''' </summary>
    Private _initVector As String = StringLookup.GetString(-930268462)
    Private _saltValue As String = StringLookup.GetString(-930268519)
    Private _iterations As Integer = 1000
    ''' <summary>
    ''' This side's session key, used to encrypt what is sent. _remoteSessionKey is the client's key
    ''' and decrypts its audio and room messages, paired with this side's salt, iterations and init
    ''' vector.
    ''' </summary>
    Private _sessionKey As String = String.Empty
    Private _nickname As String = String.Empty
    Friend WithEvents tmrAuthTimeout As Timer = New Timer()
    Friend WithEvents tmrGreetingTimeout As Timer = New Timer()
    Private _receiveBuffer As String = String.Empty
    Private _status As ChatUtilities.ConnectionState = ChatUtilities.ConnectionState.Disconnected
    Public _statusText As String = String.Empty
    Private _chatWindow As SecureIPChat.frmChat
    Friend WithEvents snd As AudioPlayer = New AudioPlayer()
    Private _inCall As Boolean = False
    Private _callCounter As Integer = 0
    Friend WithEvents frmCall As SecureIPChat.frmDirectVoiceCall
    Private _fileName As String = String.Empty
    ''' <summary>
    ''' Taken from the greeting reply: 0 means a chat window, 1 means a voice call, and any other
    ''' value means a chat room client.
    ''' </summary>
    Private _kind As Integer = 0
    Private _remoteSessionKey As String = String.Empty
    ''' <summary>
    ''' Stays empty until a key-using account passes the password check. While it is empty, any
    ''' challenge response fails.
    ''' </summary>
    Private _challenge As String = String.Empty
    Private _group As Group
    ''' <summary>
    ''' Keeps socket writes from interleaving, and lets only one caller through EndConnection's
    ''' status check.
    ''' </summary>
    Private _writeLock As New Object
    Private _threadForm As Form

    Public Sub New()
        SocketReader.WorkerReportsProgress = True
    End Sub

    Public Sub New(ByVal client As Net.Sockets.TcpClient)
        SocketReader.WorkerReportsProgress = True
        _client = client
        SocketReader.RunWorkerAsync()
        frmCall = New SecureIPChat.frmDirectVoiceCall()
        ' EndConnection runs from any thread: this hidden form's handle is made here, on the thread of the
        ' host's windows, and CloseContext runs there through it.
        _threadForm = New Form()
        ' Reading Handle creates the window handle now. BeginInvoke in EndConnection throws on a
        ' control whose handle was never created.
        Dim handle As IntPtr = _threadForm.Handle
    End Sub

    ''' <summary>
    ''' Reads the socket and answers the handshake and every later message of a voice call or chat
    ''' room client. For a chat window client it stops right after NICKNAMESET, so frmChat's own
    ''' reader gets every byte that follows.
    ''' </summary>
    Private Sub SocketReader_DoWork(ByVal sender As Object, ByVal e As ComponentModel.DoWorkEventArgs) Handles SocketReader.DoWork
        ' A VB array bound of 1024 gives 1025 bytes.
        Dim buffer(1024) As Byte
        Dim count As Integer
        Dim index As Integer
        Dim parts() As String
        Dim code As MessageCodes
        Try
            _status = ChatUtilities.ConnectionState.Greeting
            _remoteEndpoint = SocketHelper.GetRemoteEndpoint(_client)
            _keypair = Keypair.CreateNewKeys()
            ' The greeting fields are this side's new public key, the RSA key size setting and the
            ' client version.
            SendData(MessageCodes.GREETING, _keypair.Publickey & ChatUtilities.FieldSeparator & AppHost._settings.RSAKeySize & ChatUtilities.FieldSeparator & AppHost._settings.GetClientVersion())
            ' Starts the 20-second greeting timer on the worker's starting thread.
            SocketReader.ReportProgress(1, tmrGreetingTimeout)

            While _status <> ChatUtilities.ConnectionState.Disconnected
                ' Read blocks until data arrives. A count of 0 means the peer closed the socket.
                count = _client.GetStream().Read(buffer, 0, buffer.Length)
                If count = 0 Then Exit While
                _receiveBuffer &= System.Text.Encoding.ASCII.GetString(buffer, 0, count)
                index = _receiveBuffer.IndexOf(ChatUtilities.MessageTerminator)
                ' Handles every complete message in the buffer. A partial message stays in
                ' _receiveBuffer until the next Read completes it.
                While index <> -1
                    parts = _receiveBuffer.Substring(0, index).Split(ChatUtilities.FieldSeparator)
                    _receiveBuffer = _receiveBuffer.Remove(0, index + ChatUtilities.MessageTerminator.Length)
                    ' An unknown code makes Enum.Parse throw, and the Catch then ends the
                    ' connection.
                    code = CType([Enum].Parse(GetType(MessageCodes), parts(0).ToUpper()), MessageCodes)

                    ' Handshake messages count only before authentication, all others only after it.
                    Dim handshake As Boolean = (code = MessageCodes.GREETINGRESPONSE OrElse code = MessageCodes.AUTHRESPONSE OrElse code = MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE)
                    ' Before authentication only the three handshake codes pass; after it, only
                    ' the others pass. NICKNAMESETRESPONSE is not a handshake code, so it is taken
                    ' only after SendNickname sets _authenticated.
                    If handshake <> _authenticated Then
                        Select Case code
                            Case MessageCodes.GREETINGRESPONSE
                                _remotePublicKey = parts(1)
                                ' CInt throws on a non-number, which ends the connection through
                                ' the Catch.
                                _keySize = CInt(parts(2))
                                Integer.TryParse(parts(3), _clientBuildNumber)
                                _kind = CInt(parts(4))
                                SocketReader.ReportProgress(0, tmrGreetingTimeout)
                                _status = ChatUtilities.ConnectionState.Authenticating
                                Select Case AppHost._settings.AuthType
                                    Case authtype.Password
                                        ' For _kind 2 a looked-up string is sent instead of the
                                        ' auth type value.
                                        SendData(MessageCodes.AUTHREQUEST, If(_kind = 2, StringLookup.GetString(-930268576), authtype.Password))
                                        SocketReader.ReportProgress(1, tmrAuthTimeout)
                                    Case authtype.Credentials
                                        SendData(MessageCodes.AUTHREQUEST, If(_kind = 2, StringLookup.GetString(-930268644), authtype.Credentials))
                                        SocketReader.ReportProgress(1, tmrAuthTimeout)
                                    ' Any other auth type skips authentication and goes straight
                                    ' to the nickname.
                                    Case Else
                                        SendNickname()
                                End Select

                            Case MessageCodes.AUTHRESPONSE
                                Dim answer As String = RsaDecrypt(parts(1))
                                If AppHost._settings.AuthType = authtype.Password Then
                                    If answer = AppHost._settings.ReplyPhrase Then
                                        SendNickname()
                                    Else
                                        FailAuthentication("FAILED AUTHENTICATION: " & _remoteEndpoint.ToDisplayString() & " Presented an Incorrect Challenge Phrase.")
                                    End If
                                Else
                                    ' The decrypted answer is name and password. Split always
                                    ' yields at least one field, so credentials(0) exists for the
                                    ' log even when the check fails.
                                    Dim credentials() As String = answer.Split(ChatUtilities.FieldSeparator)
                                    If credentials.Length < 2 OrElse Not AppHost._accounts.VerifyCredentials(credentials(0), credentials(1)) Then
                                        FailAuthentication("FAILED AUTHENTICATION: " & _remoteEndpoint.ToDisplayString() & " Presented an Incorrect Server Password: " & credentials(0))
                                    ElseIf AppHost._accounts.GetCredentialsUseKey(credentials(0), True) Then
                                        ' The challenge is encrypted with the account's stored
                                        ' public key, so only the holder of the matching private
                                        ' key can return it in plain text.
                                        _challenge = ChatUtilities.BuildSeedString(0, 1024)
                                        SendData(MessageCodes.PUBLICKEYAUTHCHALLENGE, RsaCrypto.EncryptText(_challenge, AppHost._accounts.GetCredentialsKey(credentials(0), True)).GetBase64())
                                    Else
                                        SendNickname()
                                    End If
                                End If

                            Case MessageCodes.PUBLICKEYAUTHCHALLENGERESPONSE
                                If _challenge <> String.Empty AndAlso RsaDecrypt(parts(1)) = _challenge Then
                                    SendNickname()
                                Else
                                    FailAuthentication("FAILED AUTHENTICATION: " & _remoteEndpoint.ToDisplayString() & " Failed the Public Key Challenge.")
                                End If

                            Case MessageCodes.NICKNAMESETRESPONSE
                                _nickname = RsaDecrypt(parts(1))
                                ' Each nickname reply draws a new init vector, salt, iteration
                                ' count and session key. The salt and key are sized from the
                                ' client's key size.
                                _initVector = ChatUtilities.BuildSeedString(16, 0)
                                _saltValue = ChatUtilities.BuildSeedString(0, _keySize)
                                _iterations = ChatUtilities.RandomInRange(1000, 1500)
                                _sessionKey = ChatUtilities.BuildSeedString(0, _keySize)
                                ' All four values are RSA-encrypted with the client's public key
                                ' and sent in this order.
                                SendRsa(MessageCodes.RIJNDAELINITVECTOR, _initVector)
                                SendRsa(MessageCodes.RIJNDAELSALT, _saltValue)
                                SendRsa(MessageCodes.RIJNDAELITERATIONS, CStr(_iterations))
                                SendRsa(MessageCodes.LASTENCRYPTIONKEY, _sessionKey)
                                ' A voice call client is rung; every other client gets the group
                                ' chat answer.
                                If _kind = 1 Then
                                    SocketReader.ReportProgress(3)
                                Else
                                    SendData(MessageCodes.GROUPCHATREQUESTRESPONSE, StringLookup.GetString(-930270117))
                                End If

                            Case MessageCodes.PUBLICKEYSET
                                _remotePublicKey = parts(1)

                            Case MessageCodes.LASTENCRYPTIONKEY
                                _remoteSessionKey = RsaDecrypt(parts(1))

                            Case MessageCodes.STATUSCHANGE
                                _statusText = RsaDecrypt(parts(1))

                            Case MessageCodes.AUDIOTRANSFER
                                ' Audio that arrives outside a call is dropped. The key size of
                                ' 256 gives a 32-byte derived key.
                                If _inCall Then snd.WriteData(AppHost._cipher.DecryptToBytes(parts(1), _remoteSessionKey, _saltValue, 256, _iterations, _initVector, "SHA1"))

                            Case MessageCodes.AUDIOTRANSFERSTOP, MessageCodes.DISCONNECTED
                                ' A stop or disconnect from the client ends the connection.
                                EndConnection()

                            Case MessageCodes.GROUPLISTGETREQUEST
                                Dim rooms As IEnumerable(Of String) = AppHost._groupDirectory.GetPublicGroups().Select(Function(g) g.Name)
                                ' The room names are joined and encrypted with this side's session
                                ' key.
                                SendData(MessageCodes.GROUPLISTGETRESPONSE, EncryptMessage(String.Join(ChatUtilities.FieldSeparator, rooms)))

                            Case MessageCodes.GROUPJOINREQUEST
                                ' The decrypted join fields are room name and password. Without a
                                ' separator join(1) throws, and the Catch ends the connection.
                                Dim join() As String = RsaDecrypt(parts(1)).Split(ChatUtilities.FieldSeparator)
                                ' The lookup runs over GroupStore.GetGroups(), not the public list
                                ' sent in GROUPLISTGETRESPONSE.
                                Dim room As Group = GroupStore.GetGroups().Find(Function(g) g.Name = join(0))
                                Dim result As Integer
                                ' The checks run in order: unknown room, wrong password, nickname
                                ' already present, otherwise join. Each result is a StringLookup
                                ' key that is sent as the looked-up text.
                                If room Is Nothing Then
                                    result = -930270164
                                ElseIf room.Password <> join(1) Then
                                    result = -930269706
                                ElseIf room.Members.MemberExists(_nickname) Then
                                    result = -930269734
                                Else
                                    room.Members.AddMember(_nickname, Me)
                                    _group = room
                                    result = -930267716
                                End If
                                SendData(MessageCodes.GROUPJOINREQUESTRESPONSE, StringLookup.GetString(result))

                            Case MessageCodes.GROUPMEMBERLISTGETREQUEST
                                ' Before a successful join _group is Nothing, so this throws and
                                ' the Catch ends the connection; the same holds for the send
                                ' below.
                                SendData(MessageCodes.GROUPMEMBERLISTGETREQUESTRESPONSE, EncryptMessage(String.Join(ChatUtilities.FieldSeparator, _group.Members.MemberList)))

                            Case MessageCodes.GROUPCHATMESSAGESENDREQUEST
                                _group.SendMessageToMembers(_nickname, AppHost._cipher.DecryptString(parts(1), _remoteSessionKey, _saltValue, 256, _iterations, _initVector, "SHA1"))
                        End Select
                    End If

                    ' A chat window client now belongs to frmChat: read nothing more.
                    If _kind = 0 AndAlso _authenticated Then Return
                    index = _receiveBuffer.IndexOf(ChatUtilities.MessageTerminator)
                End While
            End While
        Catch ex As Exception
            ' After EndConnection has closed the socket, the failing Read lands here, and that
            ' error is not logged.
            If _status <> ChatUtilities.ConnectionState.Disconnected Then
                ChatUtilities.AppendLogEntry(ChatUtilities.Logging, "Problem in ChatConnectionContext with " & _remoteEndpoint.ToDisplayString() & ": " & ex.Message)
            End If
        End Try
        ' This is reached when the peer closes, when the status turns Disconnected, or after any
        ' caught exception.
        EndConnection()
    End Sub

    ''' <summary>
    ''' Runs on this context's UI thread: 0 stops and 1 starts the timer in UserState, 2 hands the
    ''' socket to a chat window, 3 rings for a voice call.
    ''' </summary>
    Private Sub SocketReader_ProgressChanged(ByVal sender As Object, ByVal e As ComponentModel.ProgressChangedEventArgs) Handles SocketReader.ProgressChanged
        Select Case e.ProgressPercentage
            Case 0
                CType(e.UserState, Timer).Stop()
            Case 1
                ' Both timers get 20000 ms, which is 20 seconds.
                CType(e.UserState, Timer).Interval = 20000
                CType(e.UserState, Timer).Start()
            Case 2
                ' The chat window takes over the socket along with the keys and details learned in
                ' the handshake, so it does not repeat the handshake.
                _chatWindow = New SecureIPChat.frmChat(_client, AppHost._settings.NickName)
                _chatWindow.MyKeyPair = _keypair
                _chatWindow.OtherSidePublicKey = _remotePublicKey
                _chatWindow.OtherSidePublicKeySize = _keySize
                _chatWindow.OtherSideBuildNumber = _clientBuildNumber
                _chatWindow.blnConnectionFullyInitialized = True
                ' Closing the chat window ends this context.
                AddHandler _chatWindow.FormClosed, Sub() EndConnection()
                _chatWindow.Show()
            Case 3
                Dim ring As New frmIncomingCall(_nickname, False)
                ' ShowDialog waits for the user's answer; the reply is sent unencrypted as ACCEPT
                ' or DENIED.
                If ring.ShowDialog() = DialogResult.OK Then
                    SendData(MessageCodes.AUDIOREQUESTRESPONSE, "ACCEPT")
                    _inCall = True
                    ' This replaces the call form made in the constructor. Through WithEvents,
                    ' frmCall_FormClosed now follows the new form.
                    frmCall = New SecureIPChat.frmDirectVoiceCall()
                    frmCall.Text = "Direct Call with " & _nickname
                    frmCall.CallStateLabel.Text = "Call Accepted"
                    frmCall.blnCountTime = True
                    frmCall.Show()
                    ' Starts capturing. Each captured buffer reaches SendAudio through
                    ' AudioDataAvailable.
                    snd.RecordMonoSound()
                Else
                    SendData(MessageCodes.AUDIOREQUESTRESPONSE, "DENIED")
                End If
        End Select
    End Sub

    Private Sub tmrGreetingTimeout_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrGreetingTimeout.Tick
        tmrGreetingTimeout.Stop()
        ' A missed greeting is only logged to the general log, while an auth timeout goes through
        ' FailAuthentication.
        ChatUtilities.AppendLogEntry(ChatUtilities.Logging, "Connection from " & _remoteEndpoint.ToDisplayString() & " did not respond to the greeting in time.")
        EndConnection()
    End Sub

    Private Sub tmrAuthTimeout_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAuthTimeout.Tick
        tmrAuthTimeout.Stop()
        FailAuthentication("Connection from " & _remoteEndpoint.ToDisplayString() & " did not authenticate in time.")
    End Sub

    Private Sub SendNickname()
        ' The flag is set first, so every following message takes the post-handshake path.
        ' Stopping the auth timer does nothing if it never started.
        _authenticated = True
        _status = ChatUtilities.ConnectionState.Connected
        SocketReader.ReportProgress(0, tmrAuthTimeout)
        SendRsa(MessageCodes.NICKNAMESET, AppHost._settings.NickName)
        ' A chat window client gets the socket right after the nickname is sent.
        If _kind = 0 Then SocketReader.ReportProgress(2)
    End Sub

    Private Sub FailAuthentication(ByVal logText As String)
        ChatUtilities.AppendLogEntry("AuthenticationLog", logText)
        ' The client is told before the socket is closed.
        SendData(MessageCodes.DISCONNECTED, "Out-of-Band Traffic was Prevented to Avoid Brute Force... Goodbye!")
        EndConnection()
    End Sub

    Private Function RsaDecrypt(ByVal base64 As String) As String
        ' The field is Base64 of RSA ciphertext made with this side's public key from the
        ' greeting.
        Return RsaCrypto.DecryptData(Convert.FromBase64String(base64), _keypair.PrivateKey).GetText()
    End Function

    Private Sub SendRsa(ByVal code As MessageCodes, ByVal text As String)
        ' Uses the client's public key from the greeting reply or from a later PUBLICKEYSET.
        SendData(code, RsaCrypto.EncryptText(text, _remotePublicKey).GetBase64())
    End Sub

    ''' <summary>
    ''' Encrypts with this side's session key, salt, iterations and init vector, which the client
    ''' has been sent.
    ''' </summary>
    Public Function EncryptMessage(ByVal text As String) As String
        Return AppHost._cipher.Encrypt(text, _sessionKey, _saltValue, 256, _iterations, _initVector, "SHA1")
    End Function

    ''' <summary>
    ''' Writes one message; callable from any thread (Group calls it from other connections' threads).
    ''' A closed socket drops the message.
    ''' </summary>
    Public Sub SendData(ByVal code As Integer, ByVal data As String)
        ' The wire form is the code's enum name, the separator, the data and the terminator, which
        ' matches the Enum.Parse on the reading side.
        Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(CType(code, MessageCodes).ToString() & ChatUtilities.FieldSeparator & data & ChatUtilities.MessageTerminator)
        Try
            SyncLock _writeLock
                _client.GetStream().Write(bytes, 0, bytes.Length)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SendAudio(ByVal buffer() As Byte) Handles snd.AudioDataAvailable
        SendData(MessageCodes.AUDIOTRANSFER, CStr(AppHost._cipher.Encrypt(buffer, _sessionKey, _saltValue, 256, _iterations, _initVector, "SHA1", True)))
    End Sub

    Private Sub frmCall_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles frmCall.FormClosed
        SendData(MessageCodes.AUDIOTRANSFERSTOP, String.Empty)
        EndConnection()
    End Sub

    ''' <summary>
    ''' Ends the connection once, from any thread: stops the microphone, leaves the room, closes the
    ''' socket and closes the call window on the thread of the host's windows.
    ''' </summary>
    Private Sub EndConnection()
        ' The check and the status change happen under the lock, so only the first caller goes on,
        ' whether it comes from the reader, a timer or a form.
        SyncLock _writeLock
            If _status = ChatUtilities.ConnectionState.Disconnected Then Return
            _status = ChatUtilities.ConnectionState.Disconnected
        End SyncLock
        snd.StopRecordMono()
        If _group IsNot Nothing Then _group.Members.DeleteMember(_nickname)
        ' Closing the socket makes a blocked Read throw, which ends DoWork without a log entry.
        _client.Close()
        ' BeginInvoke only posts the call, so a caller on any thread does not wait for the
        ' windows' thread.
        _threadForm.BeginInvoke(New MethodInvoker(AddressOf CloseContext))
    End Sub

    Private Sub CloseContext()
        frmCall.Close()
        _threadForm.Dispose()
        ' Ends this context's message loop.
        ExitThread()
    End Sub

    ''' <summary>
    ''' Ends the connection as the host ends it (End Server): a client still connected is told first.
    ''' </summary>
    Public Sub Disconnect()
        ' This must come before EndConnection closes the socket, since SendData drops messages
        ' after that.
        SendData(MessageCodes.DISCONNECTED, "Peer has Disconnected...")
        EndConnection()
    End Sub
End Class
